' Runs a pre-analysis simulation of a survey network by building a weighted design matrix and
' normal equations from the starting coordinates and the planned observations, and then deriving
' each observation's redundancy number. For every observation it fills up to eight slots of
' partial derivatives paired with parameter numbers from EPrm/NPrm/HPrm. It adds those slots into
' Normals and stores them as a row of Av. When every point coordinate is a parameter (a free
' network), it builds a datum matrix D and inverts N+DD'. It then forms the cofactor matrix Qx,
' writes it back into the ByRef Normals, and uses it for r = 1 − a·Qx·a'. Results go to txtOut,
' and plot records are appended to PlanLines/numPLines for the caller.
Partial Public Class frmFixit4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Arrays are indexed from 1, with point indices running 1..NPT and parameter numbers 1..NX. A
    ''' parameter number of 0 means the coordinate is not estimated. Normals must be at least NX by
    ''' NX; it is cleared here and ends holding Qx, unless Eigen is set. N_U returns the degrees of
    ''' freedom. PlanLines must have room for up to two new records per observation beyond
    ''' numPLines.
    ''' </summary>
    Private Sub SIMULATE(ByVal nObs As Short, ByVal NPT As Short, ByVal NX As Short, ByRef N_U As Short, ByVal OrgPt() As Short, ByVal AtPt() As Short, ByVal TargetPt() As Short, ByVal BSPt() As Short, ByVal OrtN(,) As Short, ByVal ObType() As String, ByVal Ee() As Double, ByVal N() As Double, ByVal H() As Double, ByVal OBS() As Double, ByVal HtHid() As Double, ByVal HtHiM() As Double, ByVal SDev() As Double, ByRef Normals(,) As Double, ByVal FixE() As Boolean, ByVal FixN() As Boolean, ByVal FixH() As Boolean, ByVal ArcN() As Short, ByVal X() As Single, ByVal Y() As Single, ByVal EDMcard As Boolean, ByVal EPrm() As Short, ByVal NPrm() As Short, ByVal HPrm() As Short, ByVal numCoordParam As Short, ByVal numPBg As Short, ByVal Eigen As Boolean, ByVal Noisek As Double, ByRef numPLines As Integer, ByRef PlanLines() As String, ByVal numTransParams As Short)

        ' Eight slots are the most any observation type needs: a slope distance with EDM constants
        ' uses all eight. ParNum holds the parameter number for each slot, and ParOb holds the
        ' weighted partial for that slot.
        Dim ParNum() As Integer, ParOb() As Double
        Dim len2, len, lenBS As Double
        Dim atPoint As Integer, tempStr As String
        Dim toPoint As Integer, arcNo As Integer, bsPoint, iParam, obscount As Integer
        Dim obsValue As Double
        Dim StdDev As Double, ObsType As String
        Dim DEY, TotalR, DEX, temp3, DEY1, DEX1, DEZ As Double
        Dim nXRed, nYRed, nYRow, nXCol, ind, ir, ic As Integer
        Dim ierr As Short
        Dim Av(,) As Double
        Dim sumDirections, sumPlanbrgs, sumAngles, sumAzimuths, sumZenithAngles, sumHDists, SumSDists, SumHeightDiffs As Double
        Dim ObsXFrom, ObsYFrom, ObsHFrom, Hdist, Sdist As Double
        ' Holds a copy of the final cofactor matrix, which the redundancy loop reads row by row.
        Dim Qx(NX, NX) As Double
        Dim DFReduce, Nreduce As Boolean
        Dim NormTemp(,) As Double
        ' Scratch product for the sandwich (N+DD')⁻¹·N·(N+DD')⁻¹ in the free network branch.
        Dim QxDDt(,) As Double 'used if free net solution is carried out
        ' Scratch vector that receives Qx times the current A row during the redundancy
        ' calculation.
        Dim AddC() As Double
        ' Copies of the starting E, N and H coordinates, used to build the rotation and scale
        ' columns of D.
        Dim OEE(), OH(), [ON]() As Double
        ' One row per parameter and one column per datum transformation parameter. Seven columns
        ' is the largest case handled below.
        Dim DDt(,) As Double ' used if free net solution is carried out

        ReDim ParOb(8)
        ReDim ParNum(8)
        ReDim AddC(NX)
        ReDim NormTemp(NX, NX)
        ReDim QxDDt(NX, NX)
        ReDim OEE(NPT)
        ReDim [ON](NPT)
        ReDim OH(NPT)
        ' Index 0 of every array is left unused, because all loops start at 1.
        ReDim DDt(NX, 7) ' used if free net solution is carried out
        ' Any runtime error from here on, such as an index out of range, jumps to the handler at
        ' the end. That handler reports obscount.
        On Error GoTo L0

        ' One row per observation and one column per parameter. Entries an observation does not
        ' touch stay zero, so each row is a full A row scaled by 1/σ.
        ReDim Av(nObs, NX)

        Cursor = Cursors.WaitCursor
        lblVF.Text = "Simulation"

        checkFpts.Checked = False
        checkSpts.Checked = True

        ' The tip flag follows the checkbox. At the end, it controls the advice printed when the
        ' average redundancy is below 0.25.
        If Checktip.Checked Then tip = True
        If Not Checktip.Checked Then tip = False

        DFReduce = False
        ' The user is asked this only in 3D with EDM constants. Answering Yes sets DFReduce, which
        ' replaces the scale partial of slope distances with one based on horizontal distance.
        If EDMcard And opt3D.Checked Then
            DFReduce = True
            If MessageBox.Show("Apply JMR's correction for slope and elevation to distances?", "JMR Reduction", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then DFReduce = False
        End If

        Nreduce = False
        ' Marks a free network: every point has all its coordinates as parameters, so nothing
        ' fixes the datum and N alone is singular. Example: 6 points in 2D with numCoordParam = 12
        ' sets Nreduce.
        If (opt1D.Checked And (NX = NPT)) Or (opt2D.Checked And numCoordParam = 2 * NPT) Or (opt3D.Checked And numCoordParam = 3 * NPT) Then Nreduce = True

        ' The coordinate copies are needed by the D rows below and by the dump. They are filled
        ' only when one of those will use them.
        If chkDump.Checked Or Nreduce Then
            'fill in holding matrices
            For atPoint = 1 To NPT

                OEE(atPoint) = Ee(atPoint)
                [ON](atPoint) = N(atPoint)
                OH(atPoint) = H(atPoint)
            Next
        End If

        '**************************************************************************************
        'Put rows of matrix D for free net solution in local array so MATMUL can be used.
        '**************************************************************************************


        If opt2D.Checked And Nreduce Then

            ' In 2D, row 2i−1 is point i's E parameter and row 2i its N parameter. The columns are
            ' rotation, E shift and N shift. Example: a point at E=300, N=100 gives E row (0.1, 1,
            ' 0) and N row (−0.3, 0, 1).
            If numTransParams = 3 Then

                If chkDump.Checked Then txtOut.Text = txtOut.Text + " Matrix D for Free net solution " + vbCrLf

                For atPoint = 1 To NPT
                    DDt(2 * atPoint - 1, 1) = [ON](atPoint) / 1000.0#
                    DDt(2 * atPoint - 1, 2) = 1.0#
                    DDt(2 * atPoint - 1, 3) = 0.0#
                    If chkDump.Checked Then txtOut.Text = txtOut.Text & atPoint & " " & DDt(2 * atPoint - 1, 1) & "  " & DDt(2 * atPoint - 1, 2) & "  " & DDt(2 * atPoint - 1, 3) & vbCrLf

                    DDt(2 * atPoint, 1) = -OEE(atPoint) / 1000.0#
                    DDt(2 * atPoint, 2) = 0.0#
                    DDt(2 * atPoint, 3) = 1.0#
                    If chkDump.Checked Then txtOut.Text = txtOut.Text & atPoint & " " & DDt(2 * atPoint, 1) & "  " & DDt(2 * atPoint, 2) & "  " & DDt(2 * atPoint, 3) & vbCrLf
                Next atPoint

                ' Parameters beyond the coordinates, such as orientation or EDM constants, get
                ' zero rows so that the datum constraint does not involve them.
                If (NX > 2 * NPT) Then
                    For iParam = 2 * NPT + 1 To NX
                        DDt(iParam, 1) = 0.0#
                        DDt(iParam, 2) = 0.0#
                        DDt(iParam, 3) = 0.0#
                        If chkDump.Checked Then txtOut.Text = txtOut.Text & iParam & " " & DDt(iParam, 1) & "  " & DDt(iParam, 2) & "  " & DDt(iParam, 3) & vbCrLf
                    Next iParam

                End If
            End If    '3 parameter transformation

            ' Adds a scale column before rotation. The E row gets (E/1000, N/1000, 1, 0) and the N
            ' row gets (N/1000, −E/1000, 0, 1). Example: E=300, N=100 gives (0.3, 0.1, 1, 0) and
            ' (0.1, −0.3, 0, 1).
            If numTransParams = 4 Then
                If chkDump.Checked Then txtOut.Text = txtOut.Text + " Matrix D for Free net solution " + vbCrLf

                For atPoint = 1 To NPT

                    DDt(2 * atPoint - 1, 1) = OEE(atPoint) / 1000.0#
                    DDt(2 * atPoint - 1, 2) = [ON](atPoint) / 1000.0#
                    DDt(2 * atPoint - 1, 3) = 1.0#
                    DDt(2 * atPoint - 1, 4) = 0.0#
                    If chkDump.Checked Then txtOut.Text = txtOut.Text & atPoint & " " & DDt(2 * atPoint - 1, 1) & "  " & DDt(2 * atPoint - 1, 2) & "  " & DDt(2 * atPoint - 1, 3) & "  " & DDt(2 * atPoint - 1, 4) & "  " & vbCrLf


                    DDt(2 * atPoint, 1) = [ON](atPoint) / 1000.0#
                    DDt(2 * atPoint, 2) = -OEE(atPoint) / 1000.0#
                    DDt(2 * atPoint, 3) = 0.0#
                    DDt(2 * atPoint, 4) = 1.0#
                    If chkDump.Checked Then txtOut.Text = txtOut.Text & atPoint & " " & DDt(2 * atPoint, 1) & "  " & DDt(2 * atPoint, 2) & "  " & DDt(2 * atPoint, 3) & "  " & DDt(2 * atPoint, 4) & vbCrLf
                Next atPoint


                If (NX > 2 * NPT) Then
                    For iParam = 2 * NPT + 1 To NX
                        DDt(iParam, 1) = 0.0#
                        DDt(iParam, 2) = 0.0#
                        DDt(iParam, 3) = 0.0#
                        DDt(iParam, 4) = 0.0#
                        If chkDump.Checked Then txtOut.Text = txtOut.Text & iParam & " " & DDt(iParam, 1) & "  " & DDt(iParam, 2) & "  " & DDt(iParam, 3) & "  " & DDt(iParam, 4) & vbCrLf
                    Next iParam
                End If

            End If  '4 parameter transformation
        End If

        ' In 3D, rows 3i−2, 3i−1 and 3i are point i's E, N and H parameters.
        If opt3D.Checked And Nreduce Then

            ' Three shifts only: each point contributes an identity block, so D has a 1 in the E,
            ' N and H columns respectively.
            If numTransParams = 3 Then

                For atPoint = 1 To NPT

                    DDt(3 * atPoint - 2, 1) = 1.0#
                    DDt(3 * atPoint - 2, 2) = 0.0#
                    DDt(3 * atPoint - 2, 3) = 0.0#

                    DDt(3 * atPoint - 1, 1) = 0.0#
                    DDt(3 * atPoint - 1, 2) = 1.0#
                    DDt(3 * atPoint - 1, 3) = 0.0#

                    DDt(3 * atPoint, 1) = 0.0#
                    DDt(3 * atPoint, 2) = 0.0#
                    DDt(3 * atPoint, 3) = 1.0#

                Next atPoint

                If (NX > 3 * NPT) Then
                    For iParam = 3 * NPT + 1 To NX

                        DDt(iParam, 1) = 0.0#
                        DDt(iParam, 2) = 0.0#
                        DDt(iParam, 3) = 0.0#

                    Next iParam
                End If

            End If    '3 parameter transformation

            ' Rotation about the vertical plus three shifts. The height row takes no rotation
            ' term.
            If numTransParams = 4 Then

                For atPoint = 1 To NPT

                    DDt(3 * atPoint - 2, 1) = [ON](atPoint) / 1000.0#
                    DDt(3 * atPoint - 2, 2) = 1.0#
                    DDt(3 * atPoint - 2, 3) = 0.0#
                    DDt(3 * atPoint - 2, 4) = 0.0#

                    DDt(3 * atPoint - 1, 1) = -OEE(atPoint) / 1000.0#
                    DDt(3 * atPoint - 1, 2) = 0.0#
                    DDt(3 * atPoint - 1, 3) = 1.0#
                    DDt(3 * atPoint - 1, 4) = 0.0#

                    DDt(3 * atPoint, 1) = 0.0#
                    DDt(3 * atPoint, 2) = 0.0#
                    DDt(3 * atPoint, 3) = 0.0#
                    DDt(3 * atPoint, 4) = 1.0#

                Next atPoint

                If (NX > 3 * NPT) Then
                    For iParam = 3 * NPT + 1 To NX

                        DDt(iParam, 1) = 0.0#
                        DDt(iParam, 2) = 0.0#
                        DDt(iParam, 3) = 0.0#
                        DDt(iParam, 4) = 0.0#

                    Next iParam
                End If
            End If  '4 parameter transformation


            ' Scale, rotation and three shifts. The scale column also carries H/1000 in each
            ' height row, so heights scale with plan coordinates.
            If numTransParams = 5 Then

                For atPoint = 1 To NPT

                    DDt(3 * atPoint - 2, 1) = OEE(atPoint) / 1000.0#
                    DDt(3 * atPoint - 2, 2) = [ON](atPoint) / 1000.0#
                    DDt(3 * atPoint - 2, 3) = 1.0#
                    DDt(3 * atPoint - 2, 4) = 0.0#
                    DDt(3 * atPoint - 2, 5) = 0.0#

                    DDt(3 * atPoint - 1, 1) = [ON](atPoint) / 1000.0#
                    DDt(3 * atPoint - 1, 2) = -OEE(atPoint) / 1000.0#
                    DDt(3 * atPoint - 1, 3) = 0.0#
                    DDt(3 * atPoint - 1, 4) = 1.0#
                    DDt(3 * atPoint - 1, 5) = 0.0#

                    DDt(3 * atPoint, 1) = OH(atPoint) / 1000.0#
                    DDt(3 * atPoint, 2) = 0.0#
                    DDt(3 * atPoint, 3) = 0.0#
                    DDt(3 * atPoint, 4) = 0.0#
                    DDt(3 * atPoint, 5) = 1.0#
                Next atPoint

                If (NX > 3 * NPT) Then
                    For iParam = 3 * NPT + 1 To NX

                        DDt(iParam, 1) = 0.0#
                        DDt(iParam, 2) = 0.0#
                        DDt(iParam, 3) = 0.0#
                        DDt(iParam, 4) = 0.0#
                        DDt(iParam, 5) = 0.0#

                    Next iParam
                End If

            End If  '5 parameter transformation


            ' Scale, three rotations and three shifts. Columns 2 to 4 pair the coordinates as in a
            ' small rotation about each axis, all divided by 1000 like the other coordinate terms.
            If numTransParams = 7 Then

                For atPoint = 1 To NPT

                    DDt(3 * atPoint - 2, 1) = OEE(atPoint) / 1000.0#
                    DDt(3 * atPoint - 2, 2) = 0.0#
                    DDt(3 * atPoint - 2, 3) = -OH(atPoint) / 1000.0#
                    DDt(3 * atPoint - 2, 4) = [ON](atPoint) / 1000.0#
                    DDt(3 * atPoint - 2, 5) = 1.0#
                    DDt(3 * atPoint - 2, 6) = 0.0#
                    DDt(3 * atPoint - 2, 7) = 0.0#

                    DDt(3 * atPoint - 1, 1) = [ON](atPoint) / 1000.0#
                    DDt(3 * atPoint - 1, 2) = OH(atPoint) / 1000.0#
                    DDt(3 * atPoint - 1, 3) = 0.0#
                    DDt(3 * atPoint - 1, 4) = -OEE(atPoint) / 1000.0#
                    DDt(3 * atPoint - 1, 5) = 0.0#
                    DDt(3 * atPoint - 1, 6) = 1.0#
                    DDt(3 * atPoint - 1, 7) = 0.0#

                    DDt(3 * atPoint, 1) = OH(atPoint) / 1000.0#
                    DDt(3 * atPoint, 2) = -[ON](atPoint) / 1000.0#
                    DDt(3 * atPoint, 3) = OEE(atPoint) / 1000.0#
                    DDt(3 * atPoint, 4) = 0.0#
                    DDt(3 * atPoint, 5) = 0.0#
                    DDt(3 * atPoint, 6) = 0.0#
                    DDt(3 * atPoint, 7) = 1.0#

                Next atPoint

                If (NX > 3 * NPT) Then

                    For iParam = 3 * NPT + 1 To NX
                        DDt(iParam, 1) = 0.0#
                        DDt(iParam, 2) = 0.0#
                        DDt(iParam, 3) = 0.0#
                        DDt(iParam, 4) = 0.0#
                        DDt(iParam, 5) = 0.0#
                        DDt(iParam, 6) = 0.0#
                        DDt(iParam, 7) = 0.0#
                    Next iParam
                End If

            End If  '7 parameter transformation

        End If

        ' The loop below adds into Normals, which arrives ByRef. Any values left from an earlier
        ' use would otherwise be summed into the new matrix.
        For iParam = 1 To NX ' zero out N
            For nYRow = 1 To NX
                Normals(nYRow, iParam) = 0.0#
            Next nYRow
        Next iParam

        ' Builds one weighted A row per observation and adds its outer product to N.
        For obscount = 1 To nObs

            lblStatus.Text = "Forming A b N t for Obs: " & obscount
            lblStatus.Refresh()


            ' Clears every slot, so slots not used by this observation type keep parameter number
            ' 0 and are skipped during accumulation.
            For iParam = 1 To 8 'zero ParOB()
                ParOb(iParam) = 0.0#
                ParNum(iParam) = 0
            Next iParam

            TotalR = 0.0#
            atPoint = AtPt(obscount)
            toPoint = TargetPt(obscount)
            StdDev = SDev(obscount)
            arcNo = ArcN(obscount)
            ObsType = ObType(obscount)

            ' Coordinate pseudo-observations concern one point and need no geometry. For the
            ' others, HtHid is added to the height difference. len2 is the squared horizontal
            ' distance and len the squared slope distance.
            If ObsType <> "EPP" And ObsType <> "NPP" And ObsType <> "HPP" Then

                ObsXFrom = Ee(toPoint) - Ee(atPoint)
                ObsYFrom = N(toPoint) - N(atPoint)
                ObsHFrom = H(toPoint) - H(atPoint) + HtHid(obscount)
                len2 = ObsXFrom * ObsXFrom + ObsYFrom * ObsYFrom
                len = len2 + ObsHFrom * ObsHFrom

                ' A zero distance would make the partials divide by zero. The value is forced to 1
                ' with a warning. In 1D only height partials are used, so the check is skipped
                ' there.
                If (len2 = 0.0#) And Not opt1D.Checked Then
                    txtOut.Text = txtOut.Text + "Two points have same starting coords. So horiz dist = 0, FIXIT will use horiz dist = 1m to avoid divide by 0 for partials. Improve your starting coords." & vbCrLf
                    len2 = 1.0#
                End If
                If (len = 0.0#) And Not opt1D.Checked Then
                    txtOut.Text = txtOut.Text + "Two points have same starting coords. So slope dist = 0, FIXIT will use slope dist = 1m to avoid divide by 0 for partials. Improve your starting coords." & vbCrLf
                    len = 1.0#
                End If

                Hdist = System.Math.Sqrt(len2)
                Sdist = System.Math.Sqrt(len)

            End If


            ' Bearing partials: the change of bearing per unit shift of each end is ±ΔN/d² and
            ' ∓ΔE/d². Multiplying by arc-seconds per radian divided by 1000 gives seconds per mm
            ' for coordinates in metres. Example: ΔN=100, ΔE=0, σ=2 gives DEY = 100·206.26/10000/2
            ' ≈ 1.03.
            If ObsType = "DIR" Or ObsType = "AZI" Or ObsType = "PBG" Then
                DEY = ObsYFrom * 206.264806247096 / len2 / StdDev
                DEX = ObsXFrom * 206.264806247096 / len2 / StdDev
                ParOb(1) = -DEY
                ParNum(1) = EPrm(atPoint)
                ParOb(2) = DEX
                ParNum(2) = NPrm(atPoint)
                ParOb(3) = DEY
                ParNum(3) = EPrm(toPoint)
                ParOb(4) = -DEX
                ParNum(4) = NPrm(toPoint)
                ' A direction also depends on the orientation unknown of its arc at the instrument
                ' point. A plan bearing uses the arc's orientation stored under point 1. An
                ' azimuth has no orientation term.
                If ObsType = "DIR" Then
                    ParOb(5) = -1.0# / StdDev
                    ParNum(5) = OrtN(arcNo, atPoint)
                End If
                If ObsType = "PBG" Then
                    ParOb(5) = -1.0# / StdDev
                    ParNum(5) = OrtN(arcNo, 1)
                End If
            End If

            ' An angle is the bearing to the target minus the bearing to the backsight. The
            ' instrument point's partials therefore combine both rays, and each end point takes
            ' only its own ray's terms.
            If ObsType = "ANG" Then
                bsPoint = BSPt(obscount)
                DEY1 = Ee(bsPoint) - Ee(atPoint)
                DEX1 = N(bsPoint) - N(atPoint)
                lenBS = DEY1 * DEY1 + DEX1 * DEX1
                ' A coincident backsight is treated as 1 m away, to keep the division defined.
                If (lenBS = 0.0#) Then lenBS = 1.0#
                ParOb(1) = -DEX1 * 206.264806247096 / (lenBS * StdDev)
                ParNum(1) = EPrm(bsPoint)
                ParOb(2) = DEY1 * 206.264806247096 / (lenBS * StdDev)
                ParNum(2) = NPrm(bsPoint)
                ParOb(3) = (-ObsYFrom * 206.264806247096 / len2 + DEX1 * 206.264806247096 / lenBS) / StdDev
                ParNum(3) = EPrm(atPoint)
                ParOb(4) = (ObsXFrom * 206.264806247096 / len2 - DEY1 * 206.264806247096 / lenBS) / StdDev
                ParNum(4) = NPrm(atPoint)
                ParOb(5) = ObsYFrom * 206.264806247096 / (len2 * StdDev)
                ParNum(5) = EPrm(toPoint)
                ParOb(6) = -ObsXFrom * 206.264806247096 / (len2 * StdDev)
                ParNum(6) = NPrm(toPoint)
            End If


            ' Distance partials are the unit vector components divided by σ, with opposite signs
            ' at the two ends. With EDM constants, the last two parameters NX−1 and NX take the
            ' additive constant and the scale term. Example: Hdist = 500 gives a scale partial of
            ' −0.5/σ.
            If ObsType = "H D" Then
                DEY = ObsXFrom / Hdist / StdDev
                DEX = ObsYFrom / Hdist / StdDev
                ParOb(1) = -DEY
                ParNum(1) = EPrm(atPoint)
                ParOb(2) = -DEX
                ParNum(2) = NPrm(atPoint)
                ParOb(3) = DEY
                ParNum(3) = EPrm(toPoint)
                ParOb(4) = DEX
                ParNum(4) = NPrm(toPoint)
                If EDMcard Then ParOb(5) = -1.0# / StdDev
                If EDMcard Then ParNum(5) = NX - 1
                If EDMcard Then ParOb(6) = -Hdist / 1000.0# / StdDev
                If EDMcard Then ParNum(6) = NX
            End If

            ' Same pattern in three dimensions, using the slope distance and the height
            ' difference.
            If ObsType = "S D" Then
                DEY = ObsXFrom / (Sdist * StdDev)
                DEX = ObsYFrom / (Sdist * StdDev)
                DEZ = ObsHFrom / (Sdist * StdDev)
                ParOb(1) = -DEY
                ParNum(1) = EPrm(atPoint)
                ParOb(2) = -DEX
                ParNum(2) = NPrm(atPoint)
                ParOb(3) = -DEZ
                ParNum(3) = HPrm(atPoint)
                ParOb(4) = DEY
                ParNum(4) = EPrm(toPoint)
                ParOb(5) = DEX
                ParNum(5) = NPrm(toPoint)
                ParOb(6) = DEZ
                ParNum(6) = HPrm(toPoint)
                If EDMcard Then ParOb(7) = -1.0# / StdDev
                If EDMcard Then ParNum(7) = NX - 1
                If EDMcard Then ParOb(8) = -Sdist / (1000.0# * StdDev)
                If EDMcard Then ParNum(8) = NX
                ' DFReduce can only be true together with EDMcard, so slot 8 already points at
                ' parameter NX. Only its value is replaced.
                If DFReduce Then ParOb(8) = -Hdist / (1000.0# * StdDev)
            End If


            ' Zenith-angle partials. Horizontal shifts act through ΔH·ΔE/(s²·d) and ΔH·ΔN/(s²·d),
            ' and height shifts through −d/s². All are converted to seconds per mm.
            If ObsType = "ZA " Then
                DEY = ObsXFrom * ObsHFrom * 206.264806247096 / (len * Hdist * StdDev)
                DEX = ObsYFrom * ObsHFrom * 206.264806247096 / (len * Hdist * StdDev)
                DEZ = -Hdist * 206.264806247096 / (len * StdDev)
                ParOb(1) = -DEY
                ParNum(1) = EPrm(atPoint)
                ParOb(2) = -DEX
                ParNum(2) = NPrm(atPoint)
                ParOb(3) = -DEZ
                ParNum(3) = HPrm(atPoint)
                ParOb(4) = DEY
                ParNum(4) = EPrm(toPoint)
                ParOb(5) = DEX
                ParNum(5) = NPrm(toPoint)
                ParOb(6) = DEZ
                ParNum(6) = HPrm(toPoint)
            End If

            If ObsType = "HEI" Then
                ParOb(1) = -1.0# / StdDev
                ParNum(1) = HPrm(atPoint)
                ParOb(2) = 1.0# / StdDev
                ParNum(2) = HPrm(toPoint)
            End If
            ' Coordinate pseudo-observations get a partial only when that coordinate is free. For
            ' a fixed coordinate, every slot stays 0, so its A row is all zero and its redundancy
            ' comes out as 1.
            If ObsType = "EPP" And Not FixE(atPoint) Then
                ParOb(1) = 1.0# / StdDev
                ParNum(1) = EPrm(atPoint)
            End If
            If ObsType = "NPP" And Not FixN(atPoint) Then
                ParOb(1) = 1.0# / StdDev
                ParNum(1) = NPrm(atPoint)
            End If
            If ObsType = "HPP" And Not FixH(atPoint) Then
                ParOb(1) = 1.0# / StdDev
                ParNum(1) = HPrm(atPoint)
            End If


            ' Each slot pairs a value in ParOb with a parameter number in ParNum. Number 0
            ' is skipped, so a coordinate whose EPrm/NPrm/HPrm is 0 drops out of N and A. Partials
            ' already carry 1/StdDev, so this sum is the weighted A'PA.
            For iParam = 1 To 8 ' normals matrix N added directly to the array Normals()

                For nXCol = 1 To 8

                    If ParNum(iParam) > 0 And ParNum(nXCol) > 0 Then
                        ' Both slot orders (i, j) and (j, i) are visited, so N stays symmetric.
                        ' Slots that name the same parameter add on its diagonal.
                        Normals(ParNum(nXCol), ParNum(iParam)) = Normals(ParNum(nXCol), ParNum(iParam)) + ParOb(iParam) * ParOb(nXCol)
                    End If

                Next nXCol

            Next iParam

            For iParam = 1 To 8 ' Part A matrix. 1 row per observation. Store each row in array Av()

                If ParNum(iParam) > 0 Then
                    ' Stores the weighted partial in this observation's row of A for the
                    ' redundancy step.
                    Av(obscount, ParNum(iParam)) = ParOb(iParam)
                End If

            Next iParam

        Next obscount

        '********************************************************************************
        'If there is a free net solution being done, now is the place to form D.Dt
        'in NormTemp. Then add N to this.
        '********************************************************************************


        If opt1D.Checked And Nreduce Then 'fix up 1Dnetwork
            ' In 1D the datum is a single height shift, so D is a column of ones and DD' adds 1 to
            ' every element. Example: a 3×3 N gets +1 in all nine entries.
            For nXCol = 1 To NX ' form N + 1
                For nYRow = 1 To NX
                    NormTemp(nXCol, nYRow) = Normals(nXCol, nYRow) + 1.0#
                Next nYRow
            Next nXCol
            ' From here on, NormTemp is used as the inverse of the augmented matrix.
            INVERT(NormTemp, NX)
        End If

        'NX is number of unknown parameters. nObs is number of observations.
        If (opt2D.Checked Or opt3D.Checked) And Nreduce Then 'fix up either 2D or 3D network

            ' Fills NormTemp with the NX-by-NX product of D with itself, which the dump below
            ' labels DDt.
            ierr = MATMUL(DDt, DDt, NormTemp, NX, numTransParams, NX, numTransParams, NX, NX, 1)

            If chkDump.Checked Then txtOut.Text = txtOut.Text + " " & vbCrLf
            If chkDump.Checked Then txtOut.Text = txtOut.Text + " Matrix DDt for Free net solution, for " & NX & " parameters " + vbCrLf

            If chkDump.Checked Then
                For ir = 1 To NX
                    tempStr = ""
                    For ic = 1 To NX
                        tempStr = tempStr + FN(NormTemp(ir, ic), 8, 4)
                    Next ic
                    txtOut.Text = txtOut.Text + tempStr & vbCrLf
                Next ir
            End If 'endif of dump

            ' Adds N element by element, giving the augmented matrix N+DD' that is no longer
            ' singular.
            For nXCol = 1 To NX ' form N+DDt
                For nYRow = 1 To NX
                    NormTemp(nXCol, nYRow) = Normals(nXCol, nYRow) + NormTemp(nXCol, nYRow)
                Next nYRow
            Next nXCol

            If chkDump.Checked Then txtOut.Text = txtOut.Text + " " & vbCrLf
            If chkDump.Checked Then txtOut.Text = txtOut.Text + " Augmented Normals matrix N+DDt for Free net solution, for " & NX & " parameters " + vbCrLf

            If chkDump.Checked Then
                For ir = 1 To NX
                    tempStr = ""
                    For ic = 1 To NX
                        tempStr = tempStr + FN(NormTemp(ir, ic), 8, 4)
                    Next ic
                    txtOut.Text = txtOut.Text + tempStr & vbCrLf
                Next ir
            End If 'endif of dump


            'Ready to invert modified N (actually N+DDt, but I am calling it N for convenience)
            INVERT(NormTemp, NX)

        End If    ' If free net solution --- One way or another we have Qx now

        ' Degrees of freedom are observations minus parameters. A free network adds back the datum
        ' defect. Example: 20 observations, 12 parameters and 3 transformation parameters give 11.
        N_U = nObs - NX
        If Nreduce Then
            N_U = nObs - NX + numTransParams
        End If

        ' Noisek is added to the diagonal of Normals after NormTemp is built. In the free-net case
        ' it enters Qx only through the middle factor of the sandwich product.
        If Noisek <> 0 Then 'sim include centering and scale errors
            For iParam = 1 To NX
                Normals(iParam, iParam) = Normals(iParam, iParam) + Noisek
            Next iParam
        End If

        If chkDump.Checked Then txtOut.Text = txtOut.Text + " " & vbCrLf
        If chkDump.Checked Then txtOut.Text = txtOut.Text + " Partials A matrix (units secs & mm) with terms in each row divided by the std dev of that obs " & vbCrLf
        If chkDump.Checked And EDMcard Then txtOut.Text = txtOut.Text + " The last two columns represent the Add const and Scale Factor parameters resp." & vbCrLf

        If chkDump.Checked Then
            For ir = 1 To nObs
                tempStr = ""
                For ic = 1 To NX
                    tempStr = tempStr + FN(Av(ir, ic), 6, 2)
                Next ic
                txtOut.Text = txtOut.Text + tempStr & vbCrLf
            Next ir
        End If

        If chkDump.Checked Then txtOut.Text = txtOut.Text + " " & vbCrLf
        If chkDump.Checked Then txtOut.Text = txtOut.Text + " Normals matrix" & vbCrLf
        If chkDump.Checked And EDMcard Then txtOut.Text = txtOut.Text + " The last two lines of the normal matrix represent the Add const and Scale Factor parameters resp." & vbCrLf
        If chkDump.Checked Then
            For ir = 1 To NX
                tempStr = ""
                For ic = 1 To NX
                    tempStr = tempStr + FN(Normals(ir, ic), 6, 2)
                Next ic
                txtOut.Text = txtOut.Text + tempStr & vbCrLf
            Next ir
        End If

        ' With Eigen set, the analysis stops after EigenCalc. Normals is not inverted and no
        ' redundancy table is written.
        If Eigen Then
            EigenCalc(Normals, NX)
            Exit Sub
        End If

        lblStatus.Text = "Inverting N"
        lblStatus.Refresh()

        ' For a free network, Qx = (N+DD')⁻¹·N·(N+DD')⁻¹ is formed in two products through QxDDt
        ' and written back into Normals. Otherwise Normals is inverted directly.
        If Nreduce Then
            ierr = MATMUL(NormTemp, Normals, QxDDt, NX, NX, NX, NX, NX, NX, 0)
            ierr = MATMUL(QxDDt, NormTemp, Normals, NX, NX, NX, NX, NX, NX, 0)
        Else 'not free net solution
            INVERT(Normals, NX)
        End If

        lblStatus.Text = "N-1 Done"
        lblStatus.Refresh()

        If chkDump.Checked Then txtOut.Text = txtOut.Text + " " & vbCrLf
        If chkDump.Checked Then txtOut.Text = txtOut.Text + " VCV of parameters, Qx, inverse Normals matrix" & vbCrLf
        If chkDump.Checked And EDMcard Then txtOut.Text = txtOut.Text + " The last two lines of the Qx matrix represent the Add const and ScaleFactor parameters resp." & vbCrLf

        If chkDump.Checked Then
            For ir = 1 To NX
                tempStr = ""
                For ic = 1 To NX
                    tempStr = tempStr + FN(Normals(ir, ic), 6, 2)
                Next ic
                txtOut.Text = txtOut.Text + tempStr & vbCrLf
            Next ir
        End If

        ' Copies the result so that the redundancy loop reads a local matrix, while Normals still
        ' returns Qx to the caller.
        For nXCol = 1 To NX ' Qx normals inverse
            For nYRow = 1 To NX
                Qx(nXCol, nYRow) = Normals(nXCol, nYRow)
            Next nYRow
        Next nXCol

        'summary of observations
        txtOut.Text = txtOut.Text + " Simulation results based on starting coordinates " & vbCrLf
        txtOut.Text = txtOut.Text + " Calc value for directions is the bearing from starting coordinates " & vbCrLf
        txtOut.Text = txtOut.Text + " STD DEV includes centring and ppm components " & vbCrLf
        txtOut.Text = txtOut.Text + " " & vbCrLf
        txtOut.Text = txtOut.Text + "OBS TYPE       FROM   TO  Arc   Calc          STD DEV Redun" & vbCrLf

        ' Redundancy number r = 1 − a·Qx·a', where a is the weighted A row. AddC first holds Qx·a.
        ' Values near 0 mean an observation is barely checked by the others. A value below 0
        ' raises a message only when the dump is on.
        For obscount = 1 To nObs
            lblStatus.Text = "Calculating redun num for Obs: " & obscount
            lblStatus.Refresh()

            For nXRed = 1 To NX

                temp3 = 0.0#
                For nYRed = 1 To NX
                    temp3 = temp3 + Qx(nXRed, nYRed) * Av(obscount, nYRed)
                Next nYRed
                AddC(nXRed) = temp3
            Next nXRed
            temp3 = 0.0#

            For ind = 1 To NX
                temp3 = temp3 + Av(obscount, ind) * AddC(ind)
            Next ind
            TotalR = 1.0# - temp3

            If chkDump.Checked And TotalR < 0.0# Then MsgBox("A redundancy number is less than 0 in obs " & obscount & " r = " & TotalR)

            ' The observation fields are read again because the first loop left these variables
            ' holding the last observation's values.
            atPoint = AtPt(obscount)
            toPoint = TargetPt(obscount)
            StdDev = SDev(obscount)
            arcNo = ArcN(obscount)
            ObsType = ObType(obscount)
            obsValue = OBS(obscount)

            ' An arc number of 0 prints blanks in the Arc column. The plot line runs from the
            ' instrument to one third of the way toward the target. Example: from (0,0) to (30,60)
            ' it ends at (10,20).
            If ObsType = "DIR" Then
                sumDirections = sumDirections + TotalR
                'plot any directions
                If (arcNo = 0) Then
                    txtOut.Text = txtOut.Text & FN(obscount, 3, 0) & " Direction " & FN(OrgPt(atPoint), 5, 0) & FN(OrgPt(toPoint), 5, 0) & "      " & dms(obsValue, 1) & FN(StdDev, 9, 1) & "sec" & FN(TotalR, 6, 2) & vbCrLf
                Else
                    txtOut.Text = txtOut.Text & FN(obscount, 3, 0) & " Direction " & FN(OrgPt(atPoint), 5, 0) & FN(OrgPt(toPoint), 5, 0) & FN(arcNo, 5, 0) & " " & dms(obsValue, 1) & FN(StdDev, 9, 1) & "sec" & FN(TotalR, 6, 2) & vbCrLf
                End If

                numPLines = numPLines + 1
                PlanLines(numPLines) = "L0 " + FN(X(atPoint), 10, 3) + FN(Y(atPoint), 10, 3) + FN((2.0! * X(atPoint) + X(toPoint)) / 3.0!, 10, 3) + FN((2.0! * Y(atPoint) + Y(toPoint)) / 3.0!, 10, 3)
                plotarrow(X(atPoint), Y(atPoint), (2.0! * X(atPoint) + X(toPoint)) / 3.0!, (2.0! * Y(atPoint) + Y(toPoint)) / 3.0!, numPLines, PlanLines)
                'plot any directions with redun < 0.1
                If TotalR < 0.1 Then
                    numPLines = numPLines + 1
                    PlanLines(numPLines) = "LR " + FN(X(atPoint), 10, 3) + FN(Y(atPoint), 10, 3) + FN((2.0! * X(atPoint) + X(toPoint)) / 3.0!, 10, 3) + FN((2.0! * Y(atPoint) + Y(toPoint)) / 3.0!, 10, 3)
                End If
            End If

            ' Plan bearings draw the full line between both points and get no LR record.
            If ObsType = "PBG" Then
                sumPlanbrgs = sumPlanbrgs + TotalR
                txtOut.Text = txtOut.Text & FN(obscount, 3, 0) & " Plan Brg  " & FN(OrgPt(atPoint), 5, 0) & FN(OrgPt(toPoint), 5, 0) & FN(arcNo, 5, 0) & " " & dms(obsValue, 1) & FN(StdDev, 9, 1) & "sec" & FN(TotalR, 6, 2) & vbCrLf
                numPLines = numPLines + 1
                PlanLines(numPLines) = "L0 " + FN(X(atPoint), 10, 3) + FN(Y(atPoint), 10, 3) + FN(X(toPoint), 10, 3) + FN(Y(toPoint), 10, 3)
            End If

            ' Azimuths draw to the midpoint, but their LR marker uses the one-third point like
            ' directions.
            If ObsType = "AZI" Then
                sumAzimuths = sumAzimuths + TotalR
                txtOut.Text = txtOut.Text & FN(obscount, 3, 0) & " Azimuth   " & FN(OrgPt(atPoint), 5, 0) & FN(OrgPt(toPoint), 5, 0) & "      " & dms(obsValue, 1) & FN(StdDev, 9, 1) & "sec" & FN(TotalR, 6, 2) & vbCrLf
                numPLines = numPLines + 1
                PlanLines(numPLines) = "L3 " + FN(X(atPoint), 10, 3) + FN(Y(atPoint), 10, 3) + FN((X(atPoint) + X(toPoint)) / 2.0!, 10, 3) + FN((Y(atPoint) + Y(toPoint)) / 2.0!, 10, 3)
                If TotalR < 0.1 Then
                    numPLines = numPLines + 1
                    PlanLines(numPLines) = "LR " + FN(X(atPoint), 10, 3) + FN(Y(atPoint), 10, 3) + FN((2.0! * X(atPoint) + X(toPoint)) / 3.0!, 10, 3) + FN((2.0! * Y(atPoint) + Y(toPoint)) / 3.0!, 10, 3)
                End If
            End If

            ' Angles are listed as backsight, instrument and target, and produce no plot records.
            If ObsType = "ANG" Then
                sumAngles = sumAngles + TotalR
                bsPoint = BSPt(obscount)
                txtOut.Text = txtOut.Text & FN(obscount, 3, 0) & " Angle     " & FN(OrgPt(bsPoint), 5, 0) & FN(OrgPt(atPoint), 5, 0) & FN(OrgPt(toPoint), 5, 0) & " " & dms(obsValue, 1) & FN(StdDev, 9, 1) & "sec" & FN(TotalR, 6, 2) & vbCrLf
            End If

            If ObsType = "H D" Then
                sumHDists = sumHDists + TotalR
                numPLines = numPLines + 1
                PlanLines(numPLines) = "L1 " + FN(X(atPoint), 10, 3) + FN(Y(atPoint), 10, 3) + FN(X(toPoint), 10, 3) + FN(Y(toPoint), 10, 3)
                txtOut.Text = txtOut.Text + FN(obscount, 3, 0) + " H Distance" + FN(OrgPt(atPoint), 5, 0) + FN(OrgPt(toPoint), 5, 0) + FN(obsValue, 17, 4) + FN(StdDev, 9, 1) + "mm " + FN(TotalR, 6, 2) + vbCrLf
                If TotalR < 0.1 Then
                    numPLines = numPLines + 1
                    PlanLines(numPLines) = "LR " + FN(X(atPoint), 10, 3) + FN(Y(atPoint), 10, 3) + FN(X(toPoint), 10, 3) + FN(Y(toPoint), 10, 3)
                End If
            End If

            If ObsType = "HEI" Then
                SumHeightDiffs = SumHeightDiffs + TotalR
                numPLines = numPLines + 1
                PlanLines(numPLines) = "L6 " + FN(X(atPoint), 10, 3) + FN(Y(atPoint), 10, 3) + FN(X(toPoint), 10, 3) + FN(Y(toPoint), 10, 3)
                txtOut.Text = txtOut.Text + FN(obscount, 3, 0) + " Height Df " + FN(OrgPt(atPoint), 5, 0) + FN(OrgPt(toPoint), 5, 0) + FN(obsValue, 17, 4) + FN(StdDev, 9, 1) + "mm " + FN(TotalR, 6, 2) + vbCrLf
                If TotalR < 0.1 Then
                    numPLines = numPLines + 1
                    PlanLines(numPLines) = "LR " + FN(X(atPoint), 10, 3) + FN(Y(atPoint), 10, 3) + FN(X(toPoint), 10, 3) + FN(Y(toPoint), 10, 3)
                End If
            End If

            If ObsType = "S D" Then
                SumSDists = SumSDists + TotalR
                numPLines = numPLines + 1
                PlanLines(numPLines) = "L1 " + FN(X(atPoint), 10, 3) + FN(Y(atPoint), 10, 3) + FN(X(toPoint), 10, 3) + FN(Y(toPoint), 10, 3)
                txtOut.Text = txtOut.Text + FN(obscount, 3, 0) + " S Distance" + FN(OrgPt(atPoint), 5, 0) + FN(OrgPt(toPoint), 5, 0) + FN(obsValue, 17, 4) + FN(StdDev, 9, 1) + "mm " + FN(TotalR, 6, 2) + vbCrLf
                If TotalR < 0.1 Then
                    numPLines = numPLines + 1
                    PlanLines(numPLines) = "LR " + FN(X(atPoint), 10, 3) + FN(Y(atPoint), 10, 3) + FN(X(toPoint), 10, 3) + FN(Y(toPoint), 10, 3)
                End If
            End If

            If ObsType = "ZA " Then
                sumZenithAngles = sumZenithAngles + TotalR
                numPLines = numPLines + 1
                PlanLines(numPLines) = "L5 " + FN(X(atPoint), 10, 3) + FN(Y(atPoint), 10, 3) + FN((2.0! * X(atPoint) + X(toPoint)) / 3.0!, 10, 3) + FN((2.0! * Y(atPoint) + Y(toPoint)) / 3.0!, 10, 3)
                txtOut.Text = txtOut.Text + FN(obscount, 3, 0) + " ZA        " + FN(OrgPt(atPoint), 5, 0) + FN(OrgPt(toPoint), 5, 0) + "      " + dms(obsValue, 1) + FN(StdDev, 9, 1) & "sec" & FN(TotalR, 6, 2) + vbCrLf
                If TotalR < 0.1 Then
                    numPLines = numPLines + 1
                    PlanLines(numPLines) = "LR " + FN(X(atPoint), 10, 3) + FN(Y(atPoint), 10, 3) + FN((2.0! * X(atPoint) + X(toPoint)) / 3.0!, 10, 3) + FN((2.0! * Y(atPoint) + Y(toPoint)) / 3.0!, 10, 3)
                End If
            End If

            ' Coordinate pseudo-observations are listed but added to no sum. The average below
            ' still divides by the full nObs, which includes them.
            If ObsType = "EPP" Then
                txtOut.Text = txtOut.Text + FN(obscount, 3, 0) + " EPP " + FN(OrgPt(atPoint), 5, 0) + FN(obsValue, 21, 4) + FN(StdDev, 9, 1) + "mm " + FN(TotalR, 6, 2) + vbCrLf
            End If
            If ObsType = "NPP" Then
                txtOut.Text = txtOut.Text + FN(obscount, 3, 0) + " NPP " + FN(OrgPt(atPoint), 5, 0) + FN(obsValue, 21, 4) + FN(StdDev, 9, 1) + "mm " + FN(TotalR, 6, 2) + vbCrLf
            End If
            If ObsType = "HPP" Then
                txtOut.Text = txtOut.Text + FN(obscount, 3, 0) + " HPP " + FN(OrgPt(atPoint), 5, 0) + FN(obsValue, 21, 4) + FN(StdDev, 9, 1) + "mm " + FN(TotalR, 6, 2) + vbCrLf
            End If
        Next obscount

        txtOut.Text = txtOut.Text + " " & vbCrLf
        ' A category appears only when its sum is nonzero, so types absent from the survey print
        ' nothing.
        If sumDirections <> 0.0# Then
            txtOut.Text = txtOut.Text + "Sum Redundancy Numbers for Directions  " & FN(sumDirections, 6, 2) & vbCrLf
        End If
        If sumPlanbrgs <> 0.0# Then
            txtOut.Text = txtOut.Text + "Sum Redundancy Numbers for Plan Brgs   " & FN(sumPlanbrgs, 6, 2) & vbCrLf
        End If
        If sumZenithAngles <> 0.0# Then
            txtOut.Text = txtOut.Text + "Sum Redundancy Numbers for Zenith Angles" & FN(sumZenithAngles, 6, 2) & vbCrLf
        End If
        If sumAzimuths <> 0.0# Then
            txtOut.Text = txtOut.Text + "Sum Redundancy Numbers for Azimuths    " & FN(sumAzimuths, 6, 2) & vbCrLf
        End If
        If sumAngles <> 0.0# Then
            txtOut.Text = txtOut.Text + "Sum Redundancy Numbers for Angles      " & FN(sumAngles, 6, 2) & vbCrLf
        End If
        If sumHDists <> 0.0# Then
            txtOut.Text = txtOut.Text + "Sum Redundancy Numbers for H Distances " & FN(sumHDists, 6, 2) & vbCrLf
        End If
        If SumSDists <> 0.0# Then
            txtOut.Text = txtOut.Text + "Sum Redundancy Numbers for S Distances " & FN(SumSDists, 6, 2) & vbCrLf
        End If
        If SumHeightDiffs <> 0.0# Then
            txtOut.Text = txtOut.Text + "Sum Redundancy Numbers for Height Diffs" & FN(SumHeightDiffs, 6, 2) & vbCrLf
        End If

        ' Average redundancy is the total of the category sums over nObs. Example: sums totalling
        ' 3 over 12 observations give 0.25, which does not trigger the tip because the test is
        ' strictly less than 0.25.
        txtOut.Text = txtOut.Text + "Average Redundancy Number for all observations" & FN((sumDirections + sumPlanbrgs + sumZenithAngles + sumAzimuths + sumAngles + sumHDists + SumSDists + SumHeightDiffs) / nObs, 6, 2) & vbCrLf
        If ((sumDirections + sumPlanbrgs + sumZenithAngles + sumAzimuths + sumAngles + sumHDists + SumSDists + SumHeightDiffs) / nObs < 0.25) And tip Then
            txtOut.Text = txtOut.Text + "Tip: Is the average redundancy number poor? if so then data is susceptible to gross errors,consider adding some more obs."
            txtOut.Text = txtOut.Text + " Look at all observations with rednum < 0.1 these observations are not strongly checked by the network and any errors in them will probably not be detected."
            txtOut.Text = txtOut.Text + " "
        End If

        lblStatus.Text = "Finished Sim Obs"
        lblStatus.Refresh()
        Cursor = Cursors.Default
        ' Leaves before the label, so a normal run does not fall into the error handler.
        Exit Sub
' Reached from any runtime error. The number shown is whatever obscount held, which is the index
' in the running loop or 0 before the first loop starts.
L0:
        MsgBox("Error in SIMULATE sub at line " & obscount)
        Cursor = Cursors.Default
    End Sub

End Class
