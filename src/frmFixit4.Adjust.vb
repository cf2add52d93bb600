' Performs an iterated, linearised least squares adjustment of a survey network, or an L1
' adjustment, then writes residuals, redundancy numbers and variance statistics to txtOut. The
' network can hold directions, angles, distances, zenith angles, height differences and coordinate
' observations. On each pass every observation gives a weighted row of partials with their unknown
' indices, plus a misclosure. These are added into the normals and the t vector, or copied into
' Amat and Bvect for L1_adjust. Passes 0 to MAXiter − 1 solve for DX and move coordinates,
' orientations and EDM constants. Pass MAXiter only recomputes residuals, using Qxx saved on the
' last solving pass, and writes the report and plot lines.
Imports System.Math

Partial Public Class frmFixit4
    Inherits Form

    ''' <summary>
    ''' Arrays passed ByVal are still reference types, so changes to Ee, N, H, OAng, OFlag, DX, t,
    ''' Qxx, Amat, Bvect, X and Y reach the caller. The ByRef N_U, VF, numPLines, maxv_sid, maxv_s,
    ''' Normals and PlanLines are the outputs. AtPt, TargetPt and BSPt give point indices into Ee, N
    ''' and H. EPrm, NPrm, HPrm and OrtN map a point or arc to its unknown's column, where 0 means
    ''' there is no unknown. With EDMcard the last two unknowns, NX − 1 and NX, are the additive
    ''' constant and the scale factor.
    ''' </summary>
    Private Sub ADJUST(ByVal nObs As Short, ByVal NPT As Short, ByVal NX As Short, ByRef N_U As Short, ByVal NOrt As Short, _
            ByVal OrgPt() As Short, ByVal AtPt() As Short, ByVal TargetPt() As Short, ByVal BSPt() As Short, ByVal OrtN(,) As Short, _
            ByVal ObType() As String, ByVal Ee() As Double, ByVal N() As Double, ByVal H() As Double, ByVal OBS() As Double, _
            ByVal HtHid() As Double, ByVal HtHiM() As Double, ByVal SDev() As Double, ByRef Normals(,) As Double, ByVal t() As Double, _
            ByVal OAng(,) As Double, ByVal DX() As Double, ByVal FixPt() As String, ByVal FixE() As Boolean, ByVal FixN() As Boolean, _
            ByVal FixH() As Boolean, ByVal OFlag(,) As Boolean, ByVal ArcN() As Short, ByVal Qxx(,) As Double, _
            ByVal X() As Single, ByVal Y() As Single, ByVal MinE As Single, ByVal MaxN As Single, ByVal s As Single, _
            ByVal ptname() As String, ByVal ptcomm() As String, ByVal OBScomm() As String, ByVal EDMcard As Boolean, _
            ByVal EPrm() As Short, ByVal NPrm() As Short, ByVal HPrm() As Short, ByVal numCoordParam As Short, _
            ByVal DIFcard As Boolean, ByVal numPBg As Short, ByVal Eigen As Boolean, ByVal Noisek As Double, ByVal L1R As Boolean, _
            ByRef VF As Double, ByVal CADcard As Boolean, ByRef numPLines As Integer, ByRef PlanLines() As String, _
            ByVal Amat(,) As Double, ByVal Bvect() As Double, ByVal numHDis As Short, ByVal numTransParams As Short, _
            ByRef maxv_sid As Short, ByRef maxv_s As Single)
        'performs the least squares adjustment iterations.

        Dim a(8) As Short
        ' Slots for one observation's equation row. c holds each partial already divided by the
        ' observation's standard deviation, and a holds the column of the unknown it belongs to. A
        ' slot with a = 0 is skipped when the normals are built. Eight slots cover the largest
        ' row, a slope distance with EDM unknowns: six coordinates, the additive constant and the
        ' scale.
        Dim c(8) As Double
        Dim ArcNum As Short
        Dim N1 As Short, N2 As Short, N3 As Short
        Dim i As Short
        Dim ObsNo As Short
        Dim iteration As Short, MAXiter As Short
        Dim x1 As Double, y1 As Double, z1 As Double, x2 As Double, y2 As Double
        Dim x3 As Double, y3 As Double, z3 As Double
        Dim A1 As Double, B1 As Double
        ' V1 is observed minus computed, in mm or arc seconds. TTT = −V1/BH is the standardised
        ' residual v/s, rho is the redundancy number and w = TTT/√rho is v/sv. Vi is a direction
        ' residual turned into a sideways offset in mm.
        Dim V1 As Double, TTT As Double, rho As Double, w As Double, Vi As Double
        Dim EV As Double, BH As Double
        Dim DirnPart As Double, dip1 As Double, RTVPart As Double
        Dim MinT As String, TT As String, AST As String
        Dim s1 As String, scalefactor As String
        ' Atan(1) is π/4, so dividing by 45 gives π/180, the factor used to turn the Acos result
        ' for zenith angles back into degrees.
        Dim d2r As Double = Math.Atan(1.0#) / 45.0#
        ' Running EDM additive constant in mm and scale factor in ppm. Both start at zero and grow
        ' by DX(NX − 1) and DX(NX) after each pass, so later passes compare distances against the
        ' corrected model.
        Dim distancek As Double, dismm As Double
        Dim dodjmr As Boolean, freeNet As Boolean
        Dim TRANDA As Double, TRANDAA As Double, MinTT As Double
        ' Sum collects Σ(v/s)² over all observations of the current pass. MAXratio and
        ' MAXratioValue hold the observation and size of the largest |v/sv| on the reporting pass.
        Dim Sum As Double, MAXratioValue As Single, MAXratio As Short
        Dim VFkk As Double
        Dim AC As Short
        Dim inDatum As Short
        ' Histogram counters for v/s on the reporting pass, one per unit bin. AP counts values
        ' below −4, AO to AG cover −4 up to 0, AH to AK cover 0 up to 4, and AL counts 4 and
        ' above.
        Dim AP, AO, AN, AM, AG, AH, AI, AJ, AK, AL As Double
        ' Per-type sums: each …V collects TTT² and each …R collects redundancy numbers, so V / R
        ' gives the group variance factor printed in the summary.
        Dim DirV, DirR, PbgV, PbgR, AziV, AziR, AngV, AngR As Double
        Dim HDV, HDR, SDV, SDR, ZAV, ZAR, HeiV, HeiR As Double
        Dim EppV, EppR, NppV, NppR, HppV, HppR As Double
        ' maxx and freetx record the largest horizontal shift from the starting coordinates and
        ' the point that made it, for the DIFF report.
        Dim maxx As Single, shift2D As Single, freetx As Integer
        Dim NP As Double, shiftSum As Double
        Dim sumE, sumN, sumH, sumE0, sumN0, sumH0 As Double
        ' Starting coordinates, filled only when the DIFF report, the dump or a free-net datum
        ' needs them. VB sizes these 0 to NPT, and the code uses 1 to NPT.
        Dim startE(NPT) As Double, startN(NPT) As Double, startH(NPT) As Double
        ' Holds DDᵀ, then N + DDᵀ, then its inverse for the free-net solution. It is allocated
        ' fresh on each call.
        Dim Dmat(NX, NX) As Double
        ' Scratch product for the free-net cofactor matrix, holding (N + DDᵀ)⁻¹·N before the
        ' second multiply.
        Dim sumNN(NX, NX) As Double
        ' Datum matrix D, with one row per unknown and one column per datum parameter. Rows for
        ' unknowns that are not point coordinates are set to zero, so the datum acts only on
        ' coordinates.
        Dim r(NX, numTransParams) As Double

        ' Any runtime error in the routine jumps to L0, which reports the current ObsNo and
        ' restores the cursor. This includes a non-numeric iteration count and a cancelled or
        ' non-numeric datum prompt.
        On Error GoTo L0

        If L1R Then Checkee.Checked = False
        ' tip follows Checktip and gates every Tip line written below.
        If Checktip.Checked Then tip = True
        If Checktip.Checked = False Then tip = False
        Cursor = Cursors.WaitCursor
        ' Passes run from 0 to MAXiter. MAXiter = 3 gives three solving passes and one reporting
        ' pass; MAXiter = 0 gives only the reporting pass, on the starting coordinates.
        MAXiter = CShort(txtMaxIter.Text)
        distancek = 0.0#
        dismm = 0.0#
        ' The JMR reduction is offered only for 3D runs with EDM unknowns. Answering No leaves the
        ' slope distances unreduced.
        If EDMcard And opt3D.Checked Then
            dodjmr = True
            If MessageBox.Show("Apply JMR's correction for slope and elevation to distances?", "JMR Reduction", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then dodjmr = False
        End If
        freeNet = False
        AST = ""
        'did they enter enough points to trigger a free-net solution?
        If ((opt1D.Checked = True And NX = NPT) Or (opt2D.Checked = True And numCoordParam = 2 * NPT) Or (opt3D.Checked = True And numCoordParam = 3 * NPT)) And Not L1R Then
            freeNet = True
            ' A datum parameter count of zero cancels the free net even when every point is free.
            If numTransParams = 0 Then freeNet = False
        End If

        'keep the starting coordinates
        If DIFcard Or chkDump.Checked Or freeNet Then
            For i = 1 To NPT
                startE(i) = Ee(i)
                startN(i) = N(i)
                startH(i) = H(i)
            Next
        End If

        ' In 2D each point gives two rows of D: row 2i − 1 for its E unknown and row 2i for its N
        ' unknown. Coordinates are divided by 1000 because DX is in mm while coordinates are in m.
        If opt2D.Checked And freeNet Then
            If numTransParams = 3 Then
                If chkDump.Checked Then txtOut.Text = txtOut.Text & " Matrix D for Free net solution " & vbCrLf
                For i = 1 To NPT
                    ' With three datum parameters, column 1 is a small rotation (E moves with N, N
                    ' moves with −E), and columns 2 and 3 are shifts in E and N. For a point at E
                    ' = 2000, N = 5000, the E row is (5, 1, 0) and the N row is (−2, 0, 1).
                    r(2 * i - 1, 1) = startN(i) / 1000.0#
                    r(2 * i - 1, 2) = 1.0#
                    r(2 * i - 1, 3) = 0.0#
                    If chkDump.Checked Then txtOut.Text = txtOut.Text & i & " " & r(2 * i - 1, 1) & "  " & r(2 * i - 1, 2) & "  " & r(2 * i - 1, 3) & vbCrLf
                    r(2 * i, 1) = -startE(i) / 1000.0#
                    r(2 * i, 2) = 0.0#
                    r(2 * i, 3) = 1.0#
                    If chkDump.Checked Then txtOut.Text = txtOut.Text & i & " " & r(2 * i, 1) & "  " & r(2 * i, 2) & "  " & r(2 * i, 3) & vbCrLf
                Next
                ' Unknowns after the coordinates, such as orientations or EDM constants, get zero
                ' rows, so the datum does not constrain them.
                If NX > 2 * NPT Then
                    For i = 2 * NPT + 1 To NX
                        r(i, 1) = 0.0#
                        r(i, 2) = 0.0#
                        r(i, 3) = 0.0#
                        If chkDump.Checked Then txtOut.Text = txtOut.Text & i & " " & r(i, 1) & "  " & r(i, 2) & "  " & r(i, 3) & vbCrLf
                    Next
                End If
            End If
            ' With four datum parameters, column 1 is scale (E row E/1000, N row N/1000), column 2
            ' is rotation, and columns 3 and 4 are the E and N shifts.
            If numTransParams = 4 Then
                If chkDump.Checked Then txtOut.Text = txtOut.Text & " Matrix D for Free net solution " & vbCrLf
                For i = 1 To NPT
                    r(2 * i - 1, 1) = startE(i) / 1000.0#
                    r(2 * i - 1, 2) = startN(i) / 1000.0#
                    r(2 * i - 1, 3) = 1.0#
                    r(2 * i - 1, 4) = 0.0#
                    If chkDump.Checked Then txtOut.Text = txtOut.Text & i & " " & r(2 * i - 1, 1) & "  " & r(2 * i - 1, 2) & "  " & r(2 * i - 1, 3) & "  " & r(2 * i - 1, 4) & "  " & vbCrLf
                    r(2 * i, 1) = startN(i) / 1000.0#
                    r(2 * i, 2) = -startE(i) / 1000.0#
                    r(2 * i, 3) = 0.0#
                    r(2 * i, 4) = 1.0#
                    If chkDump.Checked Then txtOut.Text = txtOut.Text & i & " " & r(2 * i, 1) & "  " & r(2 * i, 2) & "  " & r(2 * i, 3) & "  " & r(2 * i, 4) & "  " & vbCrLf
                Next
                If NX > 2 * NPT Then
                    For i = 2 * NPT + 1 To NX
                        r(i, 1) = 0.0#
                        r(i, 2) = 0.0#
                        r(i, 3) = 0.0#
                        r(i, 4) = 0.0#
                        If chkDump.Checked Then txtOut.Text = txtOut.Text & i & " " & r(i, 1) & "  " & r(i, 2) & "  " & r(i, 3) & "  " & r(i, 4) & vbCrLf
                    Next
                End If
            End If
        End If
        ' In 3D, the rows for point i are 3i − 2, 3i − 1 and 3i, for its E, N and H unknowns.
        If opt3D.Checked And freeNet Then
            ' Three datum parameters are pure shifts: each coordinate row has a single 1, in the
            ' column of its own axis.
            If numTransParams = 3 Then
                For i = 1 To NPT
                    r(3 * i - 2, 1) = 1.0#
                    r(3 * i - 2, 2) = 0.0#
                    r(3 * i - 2, 3) = 0.0#
                    r(3 * i - 1, 1) = 0.0#
                    r(3 * i - 1, 2) = 1.0#
                    r(3 * i - 1, 3) = 0.0#
                    r(3 * i, 1) = 0.0#
                    r(3 * i, 2) = 0.0#
                    r(3 * i, 3) = 1.0#
                Next
                If NX > 3 * NPT Then
                    For i = 3 * NPT + 1 To NX
                        r(i, 1) = 0.0#
                        r(i, 2) = 0.0#
                        r(i, 3) = 0.0#
                    Next
                End If
            End If
            If numTransParams = 4 Then
                For i = 1 To NPT
                    ' With four 3D datum parameters, column 1 rotates about the vertical, columns
                    ' 2 and 3 shift E and N, and column 4 shifts H. When StaffV is set the user is
                    ' asked for each point. An answer of 0 empties that point's datum entries, so
                    ' the point is adjusted without defining the datum. Any answer other than 0 or
                    ' 1 also leaves those entries at their initial zero.
                    inDatum = 1
                    If StaffV = True Then inDatum = CShort(InputBox("Is point " & OrgPt(i) & " part of the datum? 0 = no, 1 = yes", "partial datum", "1"))

                    If StaffV = True And inDatum = 0 Then txtOut.Text = txtOut.Text & "Point " & OrgPt(i) & " is not part of the datum in the Freenet adjustment" & vbCrLf
                    If inDatum = 0 Then r(3 * i - 2, 1) = 0.0#
                    If inDatum = 1 Then r(3 * i - 2, 1) = startN(i) / 1000.0#
                    If inDatum = 0 Then r(3 * i - 2, 2) = 0.0#
                    If inDatum = 1 Then r(3 * i - 2, 2) = 1.0#
                    r(3 * i - 2, 3) = 0.0#
                    r(3 * i - 2, 4) = 0.0#
                    If inDatum = 0 Then r(3 * i - 1, 1) = 0.0#
                    If inDatum = 1 Then r(3 * i - 1, 1) = -startE(i) / 1000.0#
                    r(3 * i - 1, 2) = 0.0#
                    If inDatum = 0 Then r(3 * i - 1, 3) = 0.0#
                    If inDatum = 1 Then r(3 * i - 1, 3) = 1.0#
                    r(3 * i - 1, 4) = 0.0#
                    r(3 * i, 1) = 0.0#
                    r(3 * i, 2) = 0.0#
                    r(3 * i, 3) = 0.0#
                    If inDatum = 0 Then r(3 * i, 4) = 0.0#
                    If inDatum = 1 Then r(3 * i, 4) = 1.0#
                Next
                If NX > 3 * NPT Then
                    For i = 3 * NPT + 1 To NX
                        r(i, 1) = 0.0#
                        r(i, 2) = 0.0#
                        r(i, 3) = 0.0#
                        r(i, 4) = 0.0#
                    Next
                End If
            End If
            ' Five datum parameters: column 1 scales all three coordinates together, column 2
            ' rotates about the vertical, and columns 3 to 5 shift E, N and H.
            If numTransParams = 5 Then
                For i = 1 To NPT
                    r(3 * i - 2, 1) = startE(i) / 1000.0#
                    r(3 * i - 2, 2) = startN(i) / 1000.0#
                    r(3 * i - 2, 3) = 1.0#
                    r(3 * i - 2, 4) = 0.0#
                    r(3 * i - 2, 5) = 0.0#
                    r(3 * i - 1, 1) = startN(i) / 1000.0#
                    r(3 * i - 1, 2) = -startE(i) / 1000.0#
                    r(3 * i - 1, 3) = 0.0#
                    r(3 * i - 1, 4) = 1.0#
                    r(3 * i - 1, 5) = 0.0#
                    r(3 * i, 1) = startH(i) / 1000.0#
                    r(3 * i, 2) = 0.0#
                    r(3 * i, 3) = 0.0#
                    r(3 * i, 4) = 0.0#
                    r(3 * i, 5) = 1.0#
                Next
                If NX > 3 * NPT Then
                    For i = 3 * NPT + 1 To NX
                        r(i, 1) = 0.0#
                        r(i, 2) = 0.0#
                        r(i, 3) = 0.0#
                        r(i, 4) = 0.0#
                        r(i, 5) = 0.0#
                    Next
                End If
            End If
            ' Seven datum parameters give a full similarity. Column 1 is scale, and columns 5 to 7
            ' are the E, N and H shifts. Columns 2 to 4 are small rotations: column 2 ties N to H
            ' and H to −N, column 3 ties E to −H and H to E, and column 4 ties E to N and N to −E.
            If numTransParams = 7 Then
                For i = 1 To NPT
                    r(3 * i - 2, 1) = startE(i) / 1000.0#
                    r(3 * i - 2, 2) = 0.0#
                    r(3 * i - 2, 3) = -startH(i) / 1000.0#
                    r(3 * i - 2, 4) = startN(i) / 1000.0#
                    r(3 * i - 2, 5) = 1.0#
                    r(3 * i - 2, 6) = 0.0#
                    r(3 * i - 2, 7) = 0.0#
                    r(3 * i - 1, 1) = startN(i) / 1000.0#
                    r(3 * i - 1, 2) = startH(i) / 1000.0#
                    r(3 * i - 1, 3) = 0.0#
                    r(3 * i - 1, 4) = -startE(i) / 1000.0#
                    r(3 * i - 1, 5) = 0.0#
                    r(3 * i - 1, 6) = 1.0#
                    r(3 * i - 1, 7) = 0.0#
                    r(3 * i, 1) = startH(i) / 1000.0#
                    r(3 * i, 2) = -startN(i) / 1000.0#
                    r(3 * i, 3) = startE(i) / 1000.0#
                    r(3 * i, 4) = 0.0#
                    r(3 * i, 5) = 0.0#
                    r(3 * i, 6) = 0.0#
                    r(3 * i, 7) = 1.0#
                Next
                If NX > 3 * NPT Then
                    For i = 3 * NPT + 1 To NX
                        r(i, 1) = 0.0#
                        r(i, 2) = 0.0#
                        r(i, 3) = 0.0#
                        r(i, 4) = 0.0#
                        r(i, 5) = 0.0#
                        r(i, 6) = 0.0#
                        r(i, 7) = 0.0#
                    Next
                End If
            End If
        End If
        ' Each pass re-linearises at the current coordinates. Passes below MAXiter solve and
        ' update; the pass equal to MAXiter computes final residuals, redundancy numbers, plot
        ' lines and statistics without moving anything.
        For iteration = 0 To MAXiter
            Sum = 0.0#
            maxv_s = 0.0F
            MAXratioValue = 0.0F
            ' For L1, the design rows and misclosures are rebuilt from scratch on each pass. The
            ' two extra rows and columns receive the rank, objective, exit code and simplex
            ' iteration count that are printed after L1_adjust.
            If L1R Then
                For i = 1 To nObs + 2 'the extra equations
                    For N1 = 1 To NX + 2
                        Amat(i, N1) = 0
                    Next
                Next
                For i = 1 To nObs 'the vector
                    Bvect(i) = 0
                Next
            End If
            ' Normals and t are zeroed so that each pass accumulates only its own linearisation.
            If L1R = False Then
                For i = 1 To NX
                    t(i) = 0.0#
                    For N1 = 1 To NX
                        Normals(N1, i) = 0.0#
                    Next
                Next
            End If
            ' Reporting pass only. The headers depend on the dimension, on plan bearings and on
            ' L1, which drops the redundancy and v/sv columns.
            If iteration = MAXiter Then
                txtOut.Text = txtOut.Text & " " & vbCrLf
                txtOut.Text = txtOut.Text & " RESIDUALS AFTER ADJUSTMENT (" & MAXiter & " iterations) " & vbCrLf
                If dodjmr Then txtOut.Text = txtOut.Text & " Slope distance measurements have been corrected for slope and elevation (JMR formula)" & vbCrLf
                If Not opt1D.Checked Then txtOut.Text = txtOut.Text & " For directions Off column is the equivalent |offset| of the line in mm, based on v and length of line " & vbCrLf
                If opt1D.Checked Then txtOut.Text = txtOut.Text & "OBS  TYPE      FROM   TO     MEASUREMENT    STD DEV        v        v/s  Redun  v/Sv  " & vbCrLf
                If Not opt1D.Checked And numPBg = 0 And L1R = False Then txtOut.Text = txtOut.Text & "OBS  TYPE      FROM   TO Arc MEASUREMENT    STD DEV        v        v/s  Redun  v/Sv  Off" & vbCrLf
                If Not opt1D.Checked And numPBg = 0 And L1R Then txtOut.Text = txtOut.Text & "OBS  TYPE      FROM   TO Arc MEASUREMENT    STD DEV        v        v/s  Off" & vbCrLf
                If numPBg > 0 Then txtOut.Text = txtOut.Text & "OBS  TYPE      FROM   TO Pln MEASUREMENT    STD DEV        v        v/s  Redun  v/Sv  Off" & vbCrLf

                'initialise these for use in plotting
                For i = 1 To NPT
                    ' Plot coordinates are taken from the final adjusted values and scaled by s. E
                    ' is offset by MinE, and N is flipped against MaxN so that north points up on
                    ' a screen whose Y grows downward. They must be set before the observation
                    ' loop, which writes them into PlanLines.
                    X(i) = (Ee(i) - MinE) * s
                    Y(i) = (MaxN - N(i)) * s
                Next
            End If

            ' One equation per observation. N1 and N2 hold the from and to points here and are
            ' reused as loop counters once the row is built.
            For ObsNo = 1 To nObs
                lblStatus.Text = "Forming A b N t for Obs: " & ObsNo
                lblStatus.Refresh()
                'initialize partial derivatives array & redundancy number
                For N1 = 1 To 8
                    c(N1) = 0.0#
                    a(N1) = 0
                Next
                ' rho stays 0 on solving passes, so dump lines from those passes show a zero
                ' redundancy.
                rho = 0.0#

                'the measurement is read from the input file
                N1 = AtPt(ObsNo)
                N2 = TargetPt(ObsNo)
                ' EV is a copy of the observation, so changes made to it below (zenith folding,
                ' JMR) are redone from OBS on every pass and never accumulate.
                EV = OBS(ObsNo)
                BH = SDev(ObsNo)
                ArcNum = ArcN(ObsNo)
                MinT = ObType(ObsNo)

                ' Point-position observations have no second point, so the coordinate differences
                ' are skipped for them. z1 includes HtHid, which is added to the height
                ' difference.
                If Not MinT = "EPP" And Not MinT = "NPP" And Not MinT = "HPP" Then
                    x1 = Ee(N2) - Ee(N1)
                    y1 = N(N2) - N(N1)
                    z1 = H(N2) - H(N1) + HtHid(ObsNo)
                    y2 = x1 * x1 + y1 * y1
                    x2 = y2 + z1 * z1
                    ' In 1D only heights matter, so coincident plan positions are not flagged
                    ' there. Otherwise a zero squared distance is replaced by 1 m² to keep the
                    ' partials finite.
                    If y2 = 0 And Not opt1D.Checked Then
                        txtOut.Text = txtOut.Text & "Two points have same starting coords. So horiz dist = 0, FIXIT used dis = 1m to avoid divide by 0 for partials. Improve your starting coords." & vbCrLf
                        y2 = 1.0#
                    End If
                    If x2 = 0 And Not opt1D.Checked Then
                        txtOut.Text = txtOut.Text & "Two points have same starting coords. So slope dist = 0, FIXIT used dis = 1m to avoid divide by 0 for partials. Improve your starting coords." & vbCrLf
                        x2 = 1.0#
                    End If
                    'x1, y1, z1 are the coordinate differences, y2 and x2 the squared horizontal and slope distances
                    B1 = Sqrt(y2)
                    ' A1 and B1 are also the computed slope and horizontal distances that the
                    ' distance residuals compare against.
                    A1 = Sqrt(x2)
                    'A1 is the slope dist, B1 is the horiz dist
                End If

                If MinT = "DIR" Or MinT = "AZI" Or MinT = "PBG" Then
                    ' On the first pass, each arc at a station gets its orientation from the
                    ' starting coordinates: bearing minus observed direction, wrapped into (−180,
                    ' 180]. A bearing of 90° with a reading of 30° starts the orientation at 60°.
                    ' OFlag stops later observations in the same arc from resetting it.
                    If MinT = "DIR" And iteration = 0 And Not OFlag(ArcNum, N1) Then
                        OAng(ArcNum, N1) = atan2d(x1, y1) - EV
                        If OAng(ArcNum, N1) > 180.0# Then OAng(ArcNum, N1) = OAng(ArcNum, N1) - 360.0#
                        If OAng(ArcNum, N1) <= -180.0# Then OAng(ArcNum, N1) = OAng(ArcNum, N1) + 360.0#
                        OFlag(ArcNum, N1) = True
                    End If

                    ' Plan bearings keep one swing per plan, stored in column 1 of OAng, OFlag and
                    ' OrtN, whatever the station.
                    If MinT = "PBG" And iteration = 0 And Not OFlag(ArcNum, 1) Then
                        OAng(ArcNum, 1) = atan2d(x1, y1) - EV 'initial swing for plan bearings
                        If OAng(ArcNum, 1) > 180.0# Then OAng(ArcNum, 1) = OAng(ArcNum, 1) - 360.0#
                        If OAng(ArcNum, 1) <= -180.0# Then OAng(ArcNum, 1) = OAng(ArcNum, 1) + 360.0#
                        OFlag(ArcNum, 1) = True
                    End If

                    'partial derivatives for Direction, Azimuths and Plan Bearings
                    DirnPart = y1 * 206.264806247096 / y2 / BH
                    dip1 = x1 * 206.264806247096 / y2 / BH

                    ' A fixed coordinate keeps its c at 0, so it adds nothing to the normals even
                    ' if its index is nonzero. The index is stored either way.
                    If Not FixE(N1) Then c(1) = -DirnPart
                    a(1) = EPrm(N1)
                    If Not FixN(N1) Then c(2) = dip1
                    a(2) = NPrm(N1)
                    If Not FixE(N2) Then c(3) = DirnPart
                    a(3) = EPrm(N2)
                    If Not FixN(N2) Then c(4) = -dip1
                    a(4) = NPrm(N2)

                    ' A direction is modelled as bearing minus arc orientation. Its orientation
                    ' unknown therefore has partial −1/BH and column OrtN(ArcNum, N1).
                    If MinT = "DIR" Then
                        'V1 is observed - computed, in sec
                        V1 = (EV - (atan2d(x1, y1) - OAng(ArcNum, N1))) * 3600.0#
                        'partial derivative for orientation
                        c(5) = -1 / BH
                        a(5) = OrtN(ArcNum, N1)
                    End If
                    ' Azimuths are compared with the bearing directly and carry no orientation
                    ' unknown.
                    If MinT = "AZI" Then
                        V1 = (EV - atan2d(x1, y1)) * 3600.0#
                    End If
                    If MinT = "PBG" Then
                        'V1 is observed - computed, in sec
                        V1 = (EV - (atan2d(x1, y1) - OAng(ArcNum, 1))) * 3600.0#
                        'partial derivative for orientation
                        c(5) = -1 / BH
                        a(5) = OrtN(ArcNum, 1)
                    End If

                    If chkDump.Checked Then txtOut.Text = txtOut.Text & "Dirn partials " & c(1) & " " & c(2) & " " & c(3) & " " & c(4) & " " & c(5) & vbCrLf
                    ' Wraps the misclosure into (−648000, 648000] seconds, that is ±180°. A
                    ' computed bearing of 359°59'50" against an observation of 0°00'10" gives
                    ' −1295980, which becomes +20 seconds.
                    If V1 > 648000.0# Then V1 = V1 - 1296000.0#
                    If V1 <= -648000.0# Then V1 = V1 + 1296000.0#
                    ' v is computed minus observed, so the standardised residual is −V1/BH.
                    TTT = -V1 / BH
                    If chkDump.Checked And iteration < MAXiter Then
                        If MinT = "DIR" Then
                            txtOut.Text = txtOut.Text & FN(ObsNo, 3, 0) & " Direction " & FN(OrgPt(N1), 5, 0) & FN(OrgPt(N2), 5, 0) & FN(ArcNum, 4, 0) & " " & dms(EV, 1) & FN(BH, 9, 1) & "sec" & FN(-V1, 8, 1) & "sec" & FN(TTT, 8, 1) & FN(rho, 6, 1) & vbCrLf
                        End If
                        If MinT = "PBG" Then
                            txtOut.Text = txtOut.Text & FN(ObsNo, 3, 0) & " Plan Brg  " & FN(OrgPt(N1), 5, 0) & FN(OrgPt(N2), 5, 0) & FN(ArcNum, 4, 0) & " " & dms(EV, 1) & FN(BH, 9, 1) & "sec" & FN(-V1, 8, 1) & "sec" & FN(TTT, 8, 1) & FN(rho, 6, 1) & vbCrLf
                        End If
                        If MinT = "AZI" Then
                            txtOut.Text = txtOut.Text & FN(ObsNo, 3, 0) & " Azimuth   " & FN(OrgPt(N1), 5, 0) & FN(OrgPt(N2), 5, 0) & "     " & dms(EV, 1) & FN(BH, 9, 1) & "sec" & FN(-V1, 8, 1) & "sec" & FN(TTT, 8, 1) & FN(rho, 6, 1) & vbCrLf
                        End If
                    End If
                    'Generate plotting arrows for the network in directions only 1 arrow per obs
                    If iteration = MAXiter Then
                        ' Turns the angular residual into the sideways offset at the far end, in
                        ' mm: seconds × metres / 206.2648. Ten seconds over a 500 m line gives
                        ' about 24 mm, printed in the Off column.
                        Vi = (Abs(V1) / 206.264806247) * B1
                        ' rho comes from RNUMC, using the weighted row and the Qxx saved on the
                        ' last solving pass. For L1 it stays 0.
                        If Not L1R Then rho = RNUMC(Qxx, c, a)
                        ' A redundancy near zero means the observation is barely checked, so w is
                        ' set to 0 rather than dividing by √rho.
                        If rho < 1.0E-13 Then
                            w = 0.0#
                        Else
                            w = TTT / Sqrt(rho)
                        End If
                        ' AST appends an asterisk to lines whose |v/s| exceeds 3.5, but only when
                        ' StaffV is set.
                        If Abs(TTT) > 3.5 And StaffV Then
                            AST = " *"
                        Else
                            AST = ""
                        End If
                        ' Directions add their TTT² and rho to the direction group. Lines with rho
                        ' below 0.05 print it with two decimals, so small redundancies stay
                        ' visible.
                        If MinT = "DIR" Then
                            DirV = DirV + TTT * TTT
                            DirR = DirR + rho
                            If L1R Then
                                txtOut.Text = txtOut.Text & FN(ObsNo, 3, 0) & " Direction " & FN(OrgPt(N1), 5, 0) & FN(OrgPt(N2), 5, 0) & FN(ArcNum, 4, 0) & " " & dms(EV, 1) & FN(BH, 9, 1) & "sec" & FN(-V1, 8, 1) & "sec" & FN(TTT, 8, 1) & " " & FN(Vi, 3, 0) & AST & vbCrLf
                            ElseIf rho < 0.05 Then
                                txtOut.Text = txtOut.Text & FN(ObsNo, 3, 0) & " Direction " & FN(OrgPt(N1), 5, 0) & FN(OrgPt(N2), 5, 0) & FN(ArcNum, 4, 0) & " " & dms(EV, 1) & FN(BH, 9, 1) & "sec" & FN(-V1, 8, 1) & "sec" & FN(TTT, 8, 1) & FN(rho, 7, 2) & FN(w, 6, 1) & " " & FN(Vi, 3, 0) & AST & " " & OBScomm(ObsNo) & vbCrLf
                            ElseIf rho >= 0.05 Then
                                txtOut.Text = txtOut.Text & FN(ObsNo, 3, 0) & " Direction " & FN(OrgPt(N1), 5, 0) & FN(OrgPt(N2), 5, 0) & FN(ArcNum, 4, 0) & " " & dms(EV, 1) & FN(BH, 9, 1) & "sec" & FN(-V1, 8, 1) & "sec" & FN(TTT, 8, 1) & FN(rho, 6, 1) & FN(w, 7, 1) & " " & FN(Vi, 3, 0) & AST & " " & OBScomm(ObsNo) & vbCrLf
                            End If
                            ' Each direction adds an L0 line from the station to one third of the
                            ' way to the target. plotarrow then adds the arrow head through the
                            ' same shared counter numPLines.
                            numPLines = numPLines + 1
                            PlanLines(numPLines) = "L0 " & FN(X(N1), 10, 3) & FN(Y(N1), 10, 3) & FN((2.0F * X(N1) + X(N2)) / 3.0F, 10, 3) & FN((2.0F * Y(N1) + Y(N2)) / 3.0F, 10, 3)
                            plotarrow(X(N1), Y(N1), (2.0F * X(N1) + X(N2)) / 3.0F, (2.0F * Y(N1) + Y(N2)) / 3.0F, numPLines, PlanLines)
                        End If
                        ' Plan bearings draw a full L0 line between the two points and always
                        ' print the redundancy columns.
                        If MinT = "PBG" Then
                            PbgV = PbgV + TTT * TTT
                            PbgR = PbgR + rho
                            numPLines = numPLines + 1
                            PlanLines(numPLines) = "L0 " & FN(X(N1), 10, 3) & FN(Y(N1), 10, 3) & FN(X(N2), 10, 3) & FN(Y(N2), 10, 3)
                            txtOut.Text = txtOut.Text & FN(ObsNo, 3, 0) & " Plan Brg  " & FN(OrgPt(N1), 5, 0) & FN(OrgPt(N2), 5, 0) & FN(ArcNum, 4, 0) & " " & dms(EV, 1) & FN(BH, 9, 1) & "sec" & FN(-V1, 8, 1) & "sec" & FN(TTT, 8, 1) & FN(rho, 6, 1) & FN(w, 7, 1) & " " & FN(Vi, 3, 0) & AST & " " & OBScomm(ObsNo) & vbCrLf
                        End If
                        ' Azimuth lines run to the midpoint as L3, so they differ from the
                        ' one-third direction arrows.
                        If MinT = "AZI" Then
                            'Plot Azimuths as lines L3
                            AziV = AziV + TTT * TTT
                            AziR = AziR + rho
                            If L1R = False Then txtOut.Text = txtOut.Text & FN(ObsNo, 3, 0) & " Azimuth   " & FN(OrgPt(N1), 5, 0) & FN(OrgPt(N2), 5, 0) & "     " & dms(EV, 1) & FN(BH, 9, 1) & "sec" & FN(-V1, 8, 1) & "sec" & FN(TTT, 8, 1) & FN(rho, 6, 1) & FN(w, 7, 1) & " " & FN(Vi, 3, 0) & AST & " " & OBScomm(ObsNo) & vbCrLf
                            If L1R Then txtOut.Text = txtOut.Text & FN(ObsNo, 3, 0) & " Azimuth   " & FN(OrgPt(N1), 5, 0) & FN(OrgPt(N2), 5, 0) & "     " & dms(EV, 1) & FN(BH, 9, 1) & "sec" & FN(-V1, 8, 1) & "sec" & FN(TTT, 8, 1) & " " & FN(Vi, 3, 0) & AST & " " & OBScomm(ObsNo) & vbCrLf
                            numPLines = numPLines + 1
                            PlanLines(numPLines) = "L3 " & FN(X(N1), 10, 3) & FN(Y(N1), 10, 3) & FN((X(N1) + X(N2)) / 2.0F, 10, 3) & FN((Y(N1) + Y(N2)) / 2.0F, 10, 3)
                        End If
                        ' Outliers with |v/s| above 3.5 get an L4 overlay on the same one-third
                        ' segment, and observations with redundancy below 0.1 get an LR overlay,
                        ' so the plot shows both.
                        If Abs(TTT) > 3.5 Then
                            numPLines = numPLines + 1
                            PlanLines(numPLines) = "L4 " & FN(X(N1), 10, 3) & FN(Y(N1), 10, 3) & FN((2.0F * X(N1) + X(N2)) / 3.0F, 10, 3) & FN((2.0F * Y(N1) + Y(N2)) / 3.0F, 10, 3)
                        End If
                        If L1R = False And rho < 0.1 Then
                            numPLines = numPLines + 1
                            PlanLines(numPLines) = "LR " & FN(X(N1), 10, 3) & FN(Y(N1), 10, 3) & FN((2.0F * X(N1) + X(N2)) / 3.0F, 10, 3) & FN((2.0F * Y(N1) + Y(N2)) / 3.0F, 10, 3)
                        End If
                        ' The bins are half-open: −1 ≤ TTT < 0 counts in AG, exactly 0 goes to AH
                        ' and exactly 4 goes to AL.
                        If TTT < -4.0 Then AP = AP + 1
                        If TTT >= -4.0 And TTT < -3.0 Then AO = AO + 1
                        If TTT >= -3.0 And TTT < -2.0 Then AN = AN + 1
                        If TTT >= -2.0 And TTT < -1.0 Then AM = AM + 1
                        If TTT >= -1.0 And TTT < 0.0 Then AG = AG + 1
                        If TTT >= 0.0 And TTT < 1.0 Then AH = AH + 1
                        If TTT >= 1.0 And TTT < 2.0 Then AI = AI + 1
                        If TTT >= 2.0 And TTT < 3.0 Then AJ = AJ + 1
                        If TTT >= 3.0 And TTT < 4.0 Then AK = AK + 1
                        If TTT >= 4.0 Then AL = AL + 1
                    End If
                End If

                ' An angle is measured at N1 from the backsight N3 to the target N2, so the
                ' computed value is bearing(N1→N2) − bearing(N1→N3).
                If MinT = "ANG" Then
                    N3 = BSPt(ObsNo)
                    x3 = Ee(N3) - Ee(N1)
                    y3 = N(N3) - N(N1)
                    z3 = x3 * x3 + y3 * y3
                    ' z3 is the squared backsight distance. It is replaced by 1 when the two
                    ' points coincide, to keep the partials finite.
                    If z3 = 0 Then z3 = 1.0#
                    'assumes that atan2d takes care of coordinates being the same
                    V1 = atan2d(x1, y1) - atan2d(x3, y3)
                    ' The difference is moved into [0, 360). Bearings of 30° to the target and
                    ' 300° to the backsight give −270°, which becomes 90°.
                    If V1 < 0.0# Then V1 = V1 + 360.0#
                    V1 = (EV - V1) * 3600.0#
                    If V1 > 648000.0# Then V1 = V1 - 1296000.0#
                    If V1 <= -648000.0# Then V1 = V1 + 1296000.0#
                    TTT = -V1 / BH
                    ' The partials follow the two bearings. The backsight enters with the opposite
                    ' sign to the target, and the station's coefficients combine both terms, so N1
                    ' uses slots 3 and 4 only.
                    If Not FixE(N3) Then c(1) = -y3 * 206.264806247096 / (z3 * BH)
                    a(1) = EPrm(N3)
                    If Not FixN(N3) Then c(2) = x3 * 206.264806247096 / (z3 * BH)
                    a(2) = NPrm(N3)
                    If Not FixE(N1) Then c(3) = (-y1 / y2 + y3 / z3) * 206.264806247096 / BH
                    a(3) = EPrm(N1)
                    If Not FixN(N1) Then c(4) = (x1 / y2 - x3 / z3) * 206.264806247096 / BH
                    a(4) = NPrm(N1)
                    If Not FixE(N2) Then c(5) = y1 * 206.264806247096 / (y2 * BH)
                    a(5) = EPrm(N2)
                    If Not FixN(N2) Then c(6) = -x1 * 206.264806247096 / (y2 * BH)
                    a(6) = NPrm(N2)
                    ' For angles, w is computed on every pass; before the reporting pass rho is 0,
                    ' so w is 0. The row is printed on the reporting pass, or on every pass when
                    ' the dump is on.
                    If iteration = MAXiter Then
                        If Not L1R Then rho = RNUMC(Qxx, c, a)
                        AngV = AngV + TTT * TTT
                        AngR = AngR + rho
                    End If
                    If rho < 1.0E-13 Then
                        w = 0.0#
                    Else
                        w = TTT / Sqrt(rho)
                    End If

                    If iteration = MAXiter Or chkDump.Checked Then
                        If Not L1R Then txtOut.Text = txtOut.Text & FN(ObsNo, 3, 0) & " Angle     " & FN(OrgPt(N3), 5, 0) & FN(OrgPt(N1), 5, 0) & FN(OrgPt(N2), 4, 0) & " " & dms(EV, 1) & FN(BH, 9, 1) & "sec" & FN(-V1, 8, 1) & "sec" & FN(TTT, 8, 1) & FN(rho, 6, 1) & FN(w, 7, 1) & AST & " " & OBScomm(ObsNo) & vbCrLf
                        If L1R Then txtOut.Text = txtOut.Text & FN(ObsNo, 3, 0) & " Angle     " & FN(OrgPt(N3), 5, 0) & FN(OrgPt(N1), 5, 0) & FN(OrgPt(N2), 4, 0) & " " & dms(EV, 1) & FN(BH, 9, 1) & "sec" & FN(-V1, 8, 1) & "sec" & FN(TTT, 8, 1) & " " & OBScomm(ObsNo) & vbCrLf
                    End If
                    If iteration = MAXiter Then
                        If TTT < -4.0 Then AP = AP + 1
                        If TTT >= -4.0 And TTT < -3.0 Then AO = AO + 1
                        If TTT >= -3.0 And TTT < -2.0 Then AN = AN + 1
                        If TTT >= -2.0 And TTT < -1.0 Then AM = AM + 1
                        If TTT >= -1.0 And TTT < 0.0 Then AG = AG + 1
                        If TTT >= 0.0 And TTT < 1.0 Then AH = AH + 1
                        If TTT >= 1.0 And TTT < 2.0 Then AI = AI + 1
                        If TTT >= 2.0 And TTT < 3.0 Then AJ = AJ + 1
                        If TTT >= 3.0 And TTT < 4.0 Then AK = AK + 1
                        If TTT >= 4.0 Then AL = AL + 1
                    End If
                End If
                ' Horizontal distance residual in mm: observed minus computed, both in metres,
                ' times 1000.
                If MinT = "H D" Then
                    'residual in mm
                    V1 = (EV - B1) * 1000.0#
                    ' With EDM unknowns, the computed distance is reduced by the additive constant
                    ' (mm to m) and by the scale factor (ppm). With B1 = 500 m, distancek = 3 mm
                    ' and dismm = 10 ppm, it becomes 500 − 0.003 − 0.005 = 499.992 m.
                    If EDMcard Then V1 = (EV - (B1 - distancek / 1000.0# - B1 * dismm / 1000000.0#)) * 1000.0#
                    TTT = -V1 / BH
                    ' With chkobsdisPtl checked, the partials use the observed distance instead of
                    ' the computed one. B1 is changed only after the residual has been taken.
                    If chkobsdisPtl.Checked = True Then B1 = EV
                    ' The partials are the direction cosines Δx/d and Δy/d, which are unitless, so
                    ' dividing by BH in mm gives a weighted row per mm.
                    DirnPart = x1 / B1 / BH
                    dip1 = y1 / B1 / BH
                    If Not FixE(N1) Then c(1) = -DirnPart
                    a(1) = EPrm(N1)
                    If Not FixN(N1) Then c(2) = -dip1
                    a(2) = NPrm(N1)
                    If Not FixE(N2) Then c(3) = DirnPart
                    a(3) = EPrm(N2)
                    If Not FixN(N2) Then c(4) = dip1
                    a(4) = NPrm(N2)
                    ' derivative for Add Const
                    If EDMcard Then c(5) = -1 / BH
                    ' The additive constant and the scale are the last two unknowns. The
                    ' constant's partial is −1 mm per mm, and the scale's is −B1/1000 mm per ppm,
                    ' matching the distance model above.
                    If EDMcard Then a(5) = NX - 1
                    ' derivative for scale factor
                    If EDMcard Then c(6) = -B1 / 1000.0# / BH
                    If EDMcard Then a(6) = NX
                    If chkDump.Checked Then txtOut.Text = txtOut.Text & "Dist partials / sd " & c(1) & " " & c(2) & " " & c(3) & " " & c(4) & vbCrLf
                    If iteration < MAXiter And chkDump.Checked Then
                        txtOut.Text = txtOut.Text & FN(ObsNo, 3, 0) & " H Distance" & FN(OrgPt(N1), 5, 0) & FN(OrgPt(N2), 5, 0) & FN(EV, 16, 4) & FN(BH, 9, 1) & "mm " & FN(-V1, 8, 1) & "mm " & FN(TTT, 8, 1) & FN(rho, 6, 1) & vbCrLf
                    End If
                    If iteration = MAXiter Then
                        If L1R = False Then rho = RNUMC(Qxx, c, a)
                        If rho < 1.0E-13 Then
                            w = 0.0#
                        Else
                            w = TTT / Sqrt(rho)
                        End If
                        HDV = HDV + TTT * TTT
                        HDR = HDR + rho

                        ' Distances plot as a full L1 line. Their outlier and low-redundancy
                        ' overlays use the middle third of the line, between one third and two
                        ' thirds, so the end points stay clear.
                        numPLines = numPLines + 1
                        PlanLines(numPLines) = "L1 " & FN(X(N1), 10, 3) & FN(Y(N1), 10, 3) & FN(X(N2), 10, 3) & FN(Y(N2), 10, 3)
                        If L1R Then txtOut.Text = txtOut.Text & FN(ObsNo, 3, 0) & " H Distance" & FN(OrgPt(N1), 5, 0) & FN(OrgPt(N2), 5, 0) & FN(EV, 16, 4) & FN(BH, 9, 1) & "mm " & FN(-V1, 8, 1) & "mm " & FN(TTT, 8, 1) & AST & vbCrLf
                        If L1R = False Then
                            If rho < 0.05 Then txtOut.Text = txtOut.Text & FN(ObsNo, 3, 0) & " H Distance" & FN(OrgPt(N1), 5, 0) & FN(OrgPt(N2), 5, 0) & FN(EV, 16, 4) & FN(BH, 9, 1) & "mm " & FN(-V1, 8, 1) & "mm " & FN(TTT, 8, 1) & FN(rho, 7, 2) & FN(w, 6, 1) & AST & " " & OBScomm(ObsNo) & vbCrLf
                            If rho >= 0.05 Then txtOut.Text = txtOut.Text & FN(ObsNo, 3, 0) & " H Distance" & FN(OrgPt(N1), 5, 0) & FN(OrgPt(N2), 5, 0) & FN(EV, 16, 4) & FN(BH, 9, 1) & "mm " & FN(-V1, 8, 1) & "mm " & FN(TTT, 8, 1) & FN(rho, 6, 1) & FN(w, 7, 1) & AST & " " & OBScomm(ObsNo) & vbCrLf
                        End If
                        If Abs(TTT) > 3.5 Then
                            numPLines = numPLines + 1
                            PlanLines(numPLines) = "L4 " & FN((2.0F * X(N1) + X(N2)) / 3.0F, 10, 3) & FN((2.0F * Y(N1) + Y(N2)) / 3.0F, 10, 3) & FN((2.0F * X(N2) + X(N1)) / 3.0F, 10, 3) & FN((2.0F * Y(N2) + Y(N1)) / 3.0F, 10, 3)
                        End If
                        If L1R = False And rho < 0.1 Then
                            numPLines = numPLines + 1
                            PlanLines(numPLines) = "LR " & FN((2.0F * X(N1) + X(N2)) / 3.0F, 10, 3) & FN((2.0F * Y(N1) + Y(N2)) / 3.0F, 10, 3) & FN((2.0F * X(N2) + X(N1)) / 3.0F, 10, 3) & FN((2.0F * Y(N2) + Y(N1)) / 3.0F, 10, 3)
                        End If
                        If TTT < -4.0 Then AP = AP + 1
                        If TTT >= -4.0 And TTT < -3.0 Then AO = AO + 1
                        If TTT >= -3.0 And TTT < -2.0 Then AN = AN + 1
                        If TTT >= -2.0 And TTT < -1.0 Then AM = AM + 1
                        If TTT >= -1.0 And TTT < 0.0 Then AG = AG + 1
                        If TTT >= 0.0 And TTT < 1.0 Then AH = AH + 1
                        If TTT >= 1.0 And TTT < 2.0 Then AI = AI + 1
                        If TTT >= 2.0 And TTT < 3.0 Then AJ = AJ + 1
                        If TTT >= 3.0 And TTT < 4.0 Then AK = AK + 1
                        If TTT >= 4.0 Then AL = AL + 1
                    End If
                End If
                ' Slope distances use the same EDM model as horizontal ones, but with three
                ' coordinate differences and the slope distance A1.
                If MinT = "S D" Then
                    'residual in mm
                    V1 = (EV - A1) * 1000.0#
                    If EDMcard Then V1 = (EV - (A1 - distancek / 1000.0# - A1 * dismm / 1000000.0#)) * 1000.0#
                    ' JMR reduction: the observed slope distance is reduced to horizontal, scaled
                    ' by two terms in 6370100, and then compared with the computed horizontal
                    ' distance B1 instead of A1.
                    If dodjmr Then
                        TRANDA = HtHiM(ObsNo) + (H(N2) + H(N1)) / 2.0#
                        ' MinTT is the series for √(S² − z²) − S up to the z⁶ term. For S = 100 m
                        ' and z = 10 m it gives −0.5 − 0.00125 − 0.00000625 ≈ −0.501256 m, which
                        ' matches √9900 − 100.
                        MinTT = -(z1 * z1) / (2.0# * EV) - Pow(z1, 4.0#) / (8.0# * Pow(EV, 3.0#)) - Pow(z1, 6.0#) / (16.0# * Pow(EV, 5.0#))
                        ' TRANDA is the mean height of the two points plus HtHiM. TRANDAA is a
                        ' correction proportional to it and to the horizontal length MinTT + EV.
                        TRANDAA = -TRANDA / 6370100.0# * (MinTT + EV)
                        ' The horizontal length is then multiplied by 1 + H(1)/6370100, using the
                        ' height of point 1 for every observation.
                        EV = (EV + MinTT + TRANDAA) * (1.0# + H(1) / 6370100.0#)
                        V1 = (EV - (B1 - distancek / 1000.0# - B1 * dismm / 1000000.0#)) * 1000.0#
                        c(8) = -B1 / 1000.0#
                    End If

                    ' The observed-distance option again replaces A1 only after the residual has
                    ' been formed.
                    If chkobsdisPtl.Checked = True Then A1 = EV
                    DirnPart = x1 / (A1 * BH)
                    dip1 = y1 / (A1 * BH)
                    ' Slope partials are the three direction cosines Δx/S, Δy/S and Δz/S divided
                    ' by BH. The to point gets the positive signs.
                    RTVPart = z1 / (A1 * BH)
                    If Not FixE(N1) Then c(1) = -DirnPart
                    a(1) = EPrm(N1)
                    If Not FixN(N1) Then c(2) = -dip1
                    a(2) = NPrm(N1)
                    If Not FixH(N1) Then c(3) = -RTVPart
                    a(3) = HPrm(N1)
                    If Not FixE(N2) Then c(4) = DirnPart
                    a(4) = EPrm(N2)
                    If Not FixN(N2) Then c(5) = dip1
                    a(5) = NPrm(N2)
                    If Not FixH(N2) Then c(6) = RTVPart
                    a(6) = HPrm(N2)
                    ' derivative for Add Const
                    If EDMcard Then c(7) = -1 / BH
                    ' The same EDM columns as for horizontal distances, placed in slots 7 and 8
                    ' because six coordinate slots are in use.
                    If EDMcard Then a(7) = NX - 1
                    ' derivative for scale factor
                    If EDMcard Then c(8) = -A1 / (1000.0# * BH)
                    If EDMcard Then a(8) = NX
                    TTT = -V1 / BH

                    If chkDump.Checked And EDMcard Then
                        txtOut.Text = txtOut.Text & "add const partial" & FN(c(7), 5, 1) & " scale factor partial " & FN(c(8), 10, 6) & vbCrLf
                    End If

                    If iteration < MAXiter And chkDump.Checked Then
                        txtOut.Text = txtOut.Text & FN(ObsNo, 3, 0) & " S Distance" & FN(OrgPt(N1), 5, 0) & FN(OrgPt(N2), 5, 0) & FN(EV, 16, 4) & FN(BH, 9, 1) & "mm " & FN(-V1, 8, 1) & "mm " & FN(TTT, 8, 1) & FN(rho, 6, 1) & vbCrLf
                    End If
                    If iteration = MAXiter Then
                        If L1R = False Then rho = RNUMC(Qxx, c, a)
                        If rho < 1.0E-13 Then
                            w = 0.0#
                        Else
                            w = TTT / Sqrt(rho)
                        End If
                        SDV = SDV + TTT * TTT
                        SDR = SDR + rho

                        numPLines = numPLines + 1
                        PlanLines(numPLines) = "L1 " & FN(X(N1), 10, 3) & FN(Y(N1), 10, 3) & FN(X(N2), 10, 3) & FN(Y(N2), 10, 3)
                        If L1R Then txtOut.Text = txtOut.Text & FN(ObsNo, 3, 0) & " S Distance" & FN(OrgPt(N1), 5, 0) & FN(OrgPt(N2), 5, 0) & FN(EV, 16, 4) & FN(BH, 9, 1) & "mm " & FN(-V1, 8, 1) & "mm " & FN(TTT, 8, 1) & AST & vbCrLf
                        If L1R = False Then
                            ' With submm, the observed distance is printed with six decimals
                            ' instead of four.
                            If submm Then
                                If rho < 0.05 Then txtOut.Text = txtOut.Text & FN(ObsNo, 3, 0) & " S Distance" & FN(OrgPt(N1), 5, 0) & FN(OrgPt(N2), 5, 0) & FN(EV, 16, 6) & FN(BH, 9, 1) & "mm " & FN(-V1, 8, 1) & "mm " & FN(TTT, 8, 1) & FN(rho, 7, 2) & FN(w, 6, 1) & AST & " " & OBScomm(ObsNo) & vbCrLf
                                If rho >= 0.05 Then txtOut.Text = txtOut.Text & FN(ObsNo, 3, 0) & " S Distance" & FN(OrgPt(N1), 5, 0) & FN(OrgPt(N2), 5, 0) & FN(EV, 16, 6) & FN(BH, 9, 1) & "mm " & FN(-V1, 8, 1) & "mm " & FN(TTT, 8, 1) & FN(rho, 6, 1) & FN(w, 7, 1) & AST & " " & OBScomm(ObsNo) & vbCrLf
                            Else
                                If rho < 0.05 Then txtOut.Text = txtOut.Text & FN(ObsNo, 3, 0) & " S Distance" & FN(OrgPt(N1), 5, 0) & FN(OrgPt(N2), 5, 0) & FN(EV, 16, 4) & FN(BH, 9, 1) & "mm " & FN(-V1, 8, 1) & "mm " & FN(TTT, 8, 1) & FN(rho, 7, 2) & FN(w, 6, 1) & AST & " " & OBScomm(ObsNo) & vbCrLf
                                If rho >= 0.05 Then txtOut.Text = txtOut.Text & FN(ObsNo, 3, 0) & " S Distance" & FN(OrgPt(N1), 5, 0) & FN(OrgPt(N2), 5, 0) & FN(EV, 16, 4) & FN(BH, 9, 1) & "mm " & FN(-V1, 8, 1) & "mm " & FN(TTT, 8, 1) & FN(rho, 6, 1) & FN(w, 7, 1) & AST & " " & OBScomm(ObsNo) & vbCrLf
                            End If
                        End If
                        If Abs(TTT) > 3.5 Then
                            numPLines = numPLines + 1
                            PlanLines(numPLines) = "L4 " & FN((2.0F * X(N1) + X(N2)) / 3.0F, 10, 3) & FN((2.0F * Y(N1) + Y(N2)) / 3.0F, 10, 3) & FN((2.0F * X(N2) + X(N1)) / 3.0F, 10, 3) & FN((2.0F * Y(N2) + Y(N1)) / 3.0F, 10, 3)
                        End If
                        If L1R = False And rho < 0.1 Then
                            numPLines = numPLines + 1
                            PlanLines(numPLines) = "LR " & FN((2.0F * X(N1) + X(N2)) / 3.0F, 10, 3) & FN((2.0F * Y(N1) + Y(N2)) / 3.0F, 10, 3) & FN((2.0F * X(N2) + X(N1)) / 3.0F, 10, 3) & FN((2.0F * Y(N2) + Y(N1)) / 3.0F, 10, 3)
                        End If
                        If TTT < -4.0 Then AP = AP + 1
                        If TTT >= -4.0 And TTT < -3.0 Then AO = AO + 1
                        If TTT >= -3.0 And TTT < -2.0 Then AN = AN + 1
                        If TTT >= -2.0 And TTT < -1.0 Then AM = AM + 1
                        If TTT >= -1.0 And TTT < 0.0 Then AG = AG + 1
                        If TTT >= 0.0 And TTT < 1.0 Then AH = AH + 1
                        If TTT >= 1.0 And TTT < 2.0 Then AI = AI + 1
                        If TTT >= 2.0 And TTT < 3.0 Then AJ = AJ + 1
                        If TTT >= 3.0 And TTT < 4.0 Then AK = AK + 1
                        If TTT >= 4.0 Then AL = AL + 1
                    End If
                End If

                ' Zenith angle rows use 3D geometry and have no orientation unknown.
                If MinT = "ZA " Then
                    ' Readings beyond 180° are folded back, so 275° becomes 85°.
                    If EV > 180.0# Then EV = 360.0# - EV
                    ' Partials of the zenith angle acos(Δz/S). The horizontal terms go with Δx·Δz
                    ' and Δy·Δz over S²·d, and the height term with −d/S². All are in seconds per
                    ' mm through the same 206.2648 factor.
                    DirnPart = x1 * z1 * 206.264806247096 / (x2 * B1 * BH)
                    dip1 = y1 * z1 * 206.264806247096 / (x2 * B1 * BH)
                    RTVPart = -B1 * 206.264806247096 / (x2 * BH)
                    If Not FixE(N1) Then c(1) = -DirnPart
                    a(1) = EPrm(N1)
                    If Not FixN(N1) Then c(2) = -dip1
                    a(2) = NPrm(N1)
                    If Not FixH(N1) Then c(3) = -RTVPart
                    a(3) = HPrm(N1)
                    If Not FixE(N2) Then c(4) = DirnPart
                    a(4) = EPrm(N2)
                    If Not FixN(N2) Then c(5) = dip1
                    a(5) = NPrm(N2)
                    If Not FixH(N2) Then c(6) = RTVPart
                    a(6) = HPrm(N2)
                    'V1 is observed - computed, in sec
                    V1 = (EV - acos(z1 / A1) / d2r) * 3600.0#
                    ' The computed zenith angle comes from Acos in radians and is put into degrees
                    ' with d2r before differencing. The result is then wrapped like the
                    ' directions.
                    If V1 > 648000.0# Then V1 = V1 - 1296000.0#
                    If V1 <= -648000.0# Then V1 = V1 + 1296000.0#
                    TTT = -V1 / BH
                    If chkDump.Checked And iteration < MAXiter Then txtOut.Text = txtOut.Text & FN(ObsNo, 3, 0) & " ZA        " & FN(OrgPt(N1), 5, 0) & FN(OrgPt(N2), 5, 0) & "     " & dms(EV, 1) & FN(BH, 9, 1) & "sec" & FN(-V1, 8, 1) & "sec" & FN(TTT, 8, 1) & FN(rho, 6, 1) & " " & OBScomm(ObsNo) & vbCrLf
                    If iteration = MAXiter Then
                        If L1R = False Then rho = RNUMC(Qxx, c, a)
                        If rho < 1.0E-13 Then
                            w = 0.0#
                        Else
                            w = TTT / Sqrt(rho)
                        End If
                        ZAV = ZAV + TTT * TTT
                        ZAR = ZAR + rho

                        numPLines = numPLines + 1
                        ' Zenith angles plot as L5 on the first third of the line.
                        PlanLines(numPLines) = "L5 " & FN(X(N1), 10, 3) & FN(Y(N1), 10, 3) & FN((2.0F * X(N1) + X(N2)) / 3.0F, 10, 3) & FN((2.0F * Y(N1) + Y(N2)) / 3.0F, 10, 3)

                        If L1R Then txtOut.Text = txtOut.Text & FN(ObsNo, 3, 0) & " ZA        " & FN(OrgPt(N1), 5, 0) & FN(OrgPt(N2), 5, 0) & "     " & dms(EV, 1) & FN(BH, 9, 1) & "sec" & FN(-V1, 8, 1) & "sec" & FN(TTT, 8, 1) & vbCrLf
                        If L1R = False Then
                            If rho < 0.05 Then txtOut.Text = txtOut.Text & FN(ObsNo, 3, 0) & " ZA        " & FN(OrgPt(N1), 5, 0) & FN(OrgPt(N2), 5, 0) & "     " & dms(EV, 1) & FN(BH, 9, 1) & "sec" & FN(-V1, 8, 1) & "sec" & FN(TTT, 8, 1) & FN(rho, 7, 2) & FN(w, 6, 1) & AST & " " & OBScomm(ObsNo) & vbCrLf
                            If rho >= 0.05 Then txtOut.Text = txtOut.Text & FN(ObsNo, 3, 0) & " ZA        " & FN(OrgPt(N1), 5, 0) & FN(OrgPt(N2), 5, 0) & "     " & dms(EV, 1) & FN(BH, 9, 1) & "sec" & FN(-V1, 8, 1) & "sec" & FN(TTT, 8, 1) & FN(rho, 6, 1) & FN(w, 7, 1) & AST & " " & OBScomm(ObsNo) & vbCrLf
                        End If
                        If Abs(TTT) > 3.5 Then
                            numPLines = numPLines + 1
                            PlanLines(numPLines) = "L4 " & FN(X(N1), 10, 3) & FN(Y(N1), 10, 3) & FN((2.0F * X(N1) + X(N2)) / 3.0F, 10, 3) & FN((2.0F * Y(N1) + Y(N2)) / 3.0F, 10, 3)
                        End If
                        If L1R = False And rho < 0.1 Then
                            numPLines = numPLines + 1
                            PlanLines(numPLines) = "LR " & FN(X(N1), 10, 3) & FN(Y(N1), 10, 3) & FN((2.0F * X(N1) + X(N2)) / 3.0F, 10, 3) & FN((2.0F * Y(N1) + Y(N2)) / 3.0F, 10, 3)
                        End If
                        If TTT < -4.0 Then AP = AP + 1
                        If TTT >= -4.0 And TTT < -3.0 Then AO = AO + 1
                        If TTT >= -3.0 And TTT < -2.0 Then AN = AN + 1
                        If TTT >= -2.0 And TTT < -1.0 Then AM = AM + 1
                        If TTT >= -1.0 And TTT < 0.0 Then AG = AG + 1
                        If TTT >= 0.0 And TTT < 1.0 Then AH = AH + 1
                        If TTT >= 1.0 And TTT < 2.0 Then AI = AI + 1
                        If TTT >= 2.0 And TTT < 3.0 Then AJ = AJ + 1
                        If TTT >= 3.0 And TTT < 4.0 Then AK = AK + 1
                        If TTT >= 4.0 Then AL = AL + 1
                    End If
                End If
                ' Height differences observe H2 − H1 + HtHid directly, so the partials are ±1/BH
                ' and only height unknowns are involved.
                If MinT = "HEI" Then
                    V1 = (EV - z1) * 1000.0#
                    TTT = -V1 / BH
                    If Not FixH(N1) Then c(1) = -1.0# / BH
                    a(1) = HPrm(N1)
                    If Not FixH(N2) Then c(2) = 1.0# / BH
                    a(2) = HPrm(N2)
                    If iteration < MAXiter And chkDump.Checked Then
                        txtOut.Text = txtOut.Text & FN(ObsNo, 3, 0) & " Height Df " & FN(OrgPt(N1), 5, 0) & FN(OrgPt(N2), 5, 0) & FN(EV, 16, 4) & FN(BH, 9, 1) & "mm " & FN(-V1, 8, 1) & "mm " & FN(TTT, 8, 1) & FN(rho, 6, 1) & vbCrLf
                    End If
                    If iteration = MAXiter Then
                        If L1R = False Then rho = RNUMC(Qxx, c, a)
                        If rho < 1.0E-13 Then
                            w = 0.0#
                        Else
                            w = TTT / Sqrt(rho)
                        End If
                        HeiV = HeiV + TTT * TTT
                        HeiR = HeiR + rho
                        numPLines = numPLines + 1
                        ' Height differences draw a full L6 line, and their overlays also cover
                        ' the whole line.
                        PlanLines(numPLines) = "L6 " & FN(X(N1), 10, 3) & FN(Y(N1), 10, 3) & FN(X(N2), 10, 3) & FN(Y(N2), 10, 3)
                        If L1R Then txtOut.Text = txtOut.Text & FN(ObsNo, 3, 0) & " Height Df " & FN(OrgPt(N1), 5, 0) & FN(OrgPt(N2), 5, 0) & FN(EV, 16, 4) & FN(BH, 9, 1) & "mm " & FN(-V1, 8, 1) & "mm " & FN(TTT, 8, 1) & AST & vbCrLf
                        If L1R = False Then
                            If rho < 0.05 Then txtOut.Text = txtOut.Text & FN(ObsNo, 3, 0) & " Height Df " & FN(OrgPt(N1), 5, 0) & FN(OrgPt(N2), 5, 0) & FN(EV, 16, 4) & FN(BH, 9, 1) & "mm " & FN(-V1, 8, 1) & "mm " & FN(TTT, 8, 1) & FN(rho, 7, 2) & FN(w, 6, 1) & AST & " " & OBScomm(ObsNo) & vbCrLf
                            If rho >= 0.05 Then txtOut.Text = txtOut.Text & FN(ObsNo, 3, 0) & " Height Df " & FN(OrgPt(N1), 5, 0) & FN(OrgPt(N2), 5, 0) & FN(EV, 16, 4) & FN(BH, 9, 1) & "mm " & FN(-V1, 8, 1) & "mm " & FN(TTT, 8, 1) & FN(rho, 6, 1) & FN(w, 7, 1) & AST & " " & OBScomm(ObsNo) & vbCrLf
                        End If
                        If Abs(TTT) > 3.5 Then
                            numPLines = numPLines + 1
                            PlanLines(numPLines) = "L4 " & FN(X(N1), 10, 3) & FN(Y(N1), 10, 3) & FN(X(N2), 10, 3) & FN(Y(N2), 10, 3)
                        End If
                        If L1R = False And rho < 0.1 Then
                            numPLines = numPLines + 1
                            PlanLines(numPLines) = "LR " & FN(X(N1), 10, 3) & FN(Y(N1), 10, 3) & FN(X(N2), 10, 3) & FN(Y(N2), 10, 3)
                        End If
                        If TTT < -4.0 Then AP = AP + 1
                        If TTT >= -4.0 And TTT < -3.0 Then AO = AO + 1
                        If TTT >= -3.0 And TTT < -2.0 Then AN = AN + 1
                        If TTT >= -2.0 And TTT < -1.0 Then AM = AM + 1
                        If TTT >= -1.0 And TTT < 0.0 Then AG = AG + 1
                        If TTT >= 0.0 And TTT < 1.0 Then AH = AH + 1
                        If TTT >= 1.0 And TTT < 2.0 Then AI = AI + 1
                        If TTT >= 2.0 And TTT < 3.0 Then AJ = AJ + 1
                        If TTT >= 3.0 And TTT < 4.0 Then AK = AK + 1
                        If TTT >= 4.0 Then AL = AL + 1
                    End If
                End If

                ' A point-position observation ties one coordinate to an observed value. The
                ' partial is +1/BH on that coordinate's unknown, and nothing is plotted.
                If MinT = "EPP" Then
                    c(1) = 1.0# / BH
                    a(1) = EPrm(N1)
                    'residual in mm
                    V1 = (EV - Ee(N1)) * 1000.0#
                    ' V1 is the observed value minus the current coordinate, in mm. EV = 1000.010
                    ' m against E = 1000.000 m gives V1 = 10 mm.
                    TTT = -V1 / BH
                    If iteration < MAXiter And chkDump.Checked Then
                        txtOut.Text = txtOut.Text & FN(ObsNo, 3, 0) & " EPP " & FN(OrgPt(N1), 5, 0) & FN(EV, 22, 4) & FN(BH, 9, 1) & "mm " & FN(-V1, 8, 1) & "mm " & FN(TTT, 8, 1) & FN(rho, 6, 1) & vbCrLf
                    End If
                    If iteration = MAXiter Then
                        If L1R = False Then rho = RNUMC(Qxx, c, a)
                        If rho < 1.0E-13 Then
                            w = 0.0#
                        Else
                            w = TTT / Sqrt(rho)
                        End If
                        EppV = EppV + TTT * TTT
                        EppR = EppR + rho

                        If L1R = False Then txtOut.Text = txtOut.Text & FN(ObsNo, 3, 0) & " EPP       " & FN(OrgPt(N1), 5, 0) & FN(EV, 21, 4) & FN(BH, 9, 1) & "mm " & FN(-V1, 8, 1) & "mm " & FN(TTT, 8, 1) & FN(rho, 6, 1) & FN(w, 7, 1) & " " & OBScomm(ObsNo) & vbCrLf
                        If L1R Then txtOut.Text = txtOut.Text & FN(ObsNo, 3, 0) & " EPP       " & FN(OrgPt(N1), 5, 0) & FN(EV, 21, 4) & FN(BH, 9, 1) & "mm " & FN(-V1, 8, 1) & "mm " & FN(TTT, 8, 1) & vbCrLf
                        If TTT < -4.0 Then AP = AP + 1
                        If TTT >= -4.0 And TTT < -3.0 Then AO = AO + 1
                        If TTT >= -3.0 And TTT < -2.0 Then AN = AN + 1
                        If TTT >= -2.0 And TTT < -1.0 Then AM = AM + 1
                        If TTT >= -1.0 And TTT < 0.0 Then AG = AG + 1
                        If TTT >= 0.0 And TTT < 1.0 Then AH = AH + 1
                        If TTT >= 1.0 And TTT < 2.0 Then AI = AI + 1
                        If TTT >= 2.0 And TTT < 3.0 Then AJ = AJ + 1
                        If TTT >= 3.0 And TTT < 4.0 Then AK = AK + 1
                        If TTT >= 4.0 Then AL = AL + 1
                    End If
                End If

                ' Same as EPP, applied to the northing.
                If MinT = "NPP" Then
                    c(1) = 1.0# / BH
                    a(1) = NPrm(N1)
                    'residual in mm
                    V1 = (EV - N(N1)) * 1000.0#
                    TTT = -V1 / BH
                    If iteration < MAXiter And chkDump.Checked Then
                        txtOut.Text = txtOut.Text & FN(ObsNo, 3, 0) & " NPP " & FN(OrgPt(N1), 5, 0) & FN(EV, 22, 4) & FN(BH, 9, 1) & "mm " & FN(-V1, 8, 1) & "mm " & FN(TTT, 8, 1) & FN(rho, 6, 1) & " " & OBScomm(ObsNo) & vbCrLf
                    End If
                    If iteration = MAXiter Then
                        If L1R = False Then rho = RNUMC(Qxx, c, a)
                        If rho < 1.0E-13 Then
                            w = 0.0#
                        Else
                            w = TTT / Sqrt(rho)
                        End If
                        NppV = NppV + TTT * TTT
                        NppR = NppR + rho

                        If L1R = False Then txtOut.Text = txtOut.Text & FN(ObsNo, 3, 0) & " NPP       " & FN(OrgPt(N1), 5, 0) & FN(EV, 21, 4) & FN(BH, 9, 1) & "mm " & FN(-V1, 8, 1) & "mm " & FN(TTT, 8, 1) & FN(rho, 6, 1) & FN(w, 7, 1) & " " & OBScomm(ObsNo) & vbCrLf
                        If L1R Then txtOut.Text = txtOut.Text & FN(ObsNo, 3, 0) & " NPP       " & FN(OrgPt(N1), 5, 0) & FN(EV, 21, 4) & FN(BH, 9, 1) & "mm " & FN(-V1, 8, 1) & "mm " & FN(TTT, 8, 1) & vbCrLf
                        If TTT < -4.0 Then AP = AP + 1
                        If TTT >= -4.0 And TTT < -3.0 Then AO = AO + 1
                        If TTT >= -3.0 And TTT < -2.0 Then AN = AN + 1
                        If TTT >= -2.0 And TTT < -1.0 Then AM = AM + 1
                        If TTT >= -1.0 And TTT < 0.0 Then AG = AG + 1
                        If TTT >= 0.0 And TTT < 1.0 Then AH = AH + 1
                        If TTT >= 1.0 And TTT < 2.0 Then AI = AI + 1
                        If TTT >= 2.0 And TTT < 3.0 Then AJ = AJ + 1
                        If TTT >= 3.0 And TTT < 4.0 Then AK = AK + 1
                        If TTT >= 4.0 Then AL = AL + 1
                    End If
                End If

                ' Same as EPP, applied to the height.
                If MinT = "HPP" Then
                    c(1) = 1.0# / BH
                    a(1) = HPrm(N1)
                    'residual in mm
                    V1 = (EV - H(N1)) * 1000.0#
                    TTT = -V1 / BH
                    If iteration < MAXiter And chkDump.Checked Then
                        txtOut.Text = txtOut.Text & FN(ObsNo, 3, 0) & " HPP " & FN(OrgPt(N1), 5, 0) & FN(EV, 22, 4) & FN(BH, 9, 1) & "mm " & FN(-V1, 8, 1) & "mm " & FN(TTT, 8, 1) & FN(rho, 6, 1) & vbCrLf
                    End If
                    If iteration = MAXiter Then
                        If L1R = False Then rho = RNUMC(Qxx, c, a)
                        If rho < 1.0E-13 Then
                            w = 0.0#
                        Else
                            w = TTT / Sqrt(rho)
                        End If
                        HppV = HppV + TTT * TTT
                        HppR = HppR + rho

                        If L1R = False Then txtOut.Text = txtOut.Text & FN(ObsNo, 3, 0) & " HPP       " & FN(OrgPt(N1), 5, 0) & FN(EV, 21, 4) & FN(BH, 9, 1) & "mm " & FN(-V1, 8, 1) & "mm " & FN(TTT, 8, 1) & FN(rho, 6, 1) & FN(w, 7, 1) & " " & OBScomm(ObsNo) & vbCrLf
                        If L1R Then txtOut.Text = txtOut.Text & FN(ObsNo, 3, 0) & " HPP       " & FN(OrgPt(N1), 5, 0) & FN(EV, 21, 4) & FN(BH, 9, 1) & "mm " & FN(-V1, 8, 1) & "mm " & FN(TTT, 8, 1) & vbCrLf
                        If TTT < -4.0 Then AP = AP + 1
                        If TTT >= -4.0 And TTT < -3.0 Then AO = AO + 1
                        If TTT >= -3.0 And TTT < -2.0 Then AN = AN + 1
                        If TTT >= -2.0 And TTT < -1.0 Then AM = AM + 1
                        If TTT >= -1.0 And TTT < 0.0 Then AG = AG + 1
                        If TTT >= 0.0 And TTT < 1.0 Then AH = AH + 1
                        If TTT >= 1.0 And TTT < 2.0 Then AI = AI + 1
                        If TTT >= 2.0 And TTT < 3.0 Then AJ = AJ + 1
                        If TTT >= 3.0 And TTT < 4.0 Then AK = AK + 1
                        If TTT >= 4.0 Then AL = AL + 1
                    End If
                End If
                ' Printed once for each observation whose redundancy is exactly 0 on the reporting
                ' pass of an L2 run.
                If iteration = MAXiter And rho = 0 And tip And L1R = False Then txtOut.Text = txtOut.Text & "Tip: Investigate the Redundancy numbers of the observations, zero redundancy number indicates no check on that measurement" & vbCrLf
                'search for maximum v and sum of vv used to get the VF
                'and for setting up the normals
                Sum = Sum + TTT * TTT
                ' The largest |v/s| and its observation are kept only on the reporting pass and
                ' returned through the ByRef arguments.
                If iteration = MAXiter Then
                    If Abs(TTT) > maxv_s Then
                        maxv_s = Abs(TTT)
                        maxv_sid = ObsNo
                    End If
                End If
                ' The largest |v/sv| is tracked only for L2 runs, since L1 runs compute no
                ' redundancy numbers.
                If iteration = MAXiter Then
                    If Abs(w) > MAXratioValue And Not L1R Then
                        MAXratioValue = Abs(w)
                        MAXratio = ObsNo
                    End If
                End If
                ' write eq at this stage n*n, n*1 normals matrix+right hand side t
                If Not L1R Then
                    ' Adds cᵀc into the normals at the rows and columns named in a, and c·V1/BH
                    ' into t. Because c is already divided by BH, both carry weight 1/BH². A row
                    ' with c = (−0.5, 0, 0.5, 0) at columns (1, 0, 3, 0) adds 0.25 at (1,1) and
                    ' (3,3), and −0.25 at (1,3) and (3,1).
                    For N1 = 1 To 8
                        For N2 = 1 To 8
                            If a(N1) > 0 And a(N2) > 0 Then
                                Normals(a(N2), a(N1)) = Normals(a(N2), a(N1)) + c(N1) * c(N2)
                            End If
                        Next
                        If a(N1) > 0 Then t(a(N1)) = t(a(N1)) + c(N1) * V1 / BH
                    Next
                End If
                ' The dump keeps the unweighted partials (c·BH) and V1, so the printed A matrix
                ' and b vector are in mm and seconds.
                If chkDump.Checked And Not L1R Then
                    For N1 = 1 To 8
                        If a(N1) > 0 Then Amat(ObsNo, a(N1)) = c(N1) * BH
                    Next
                    Bvect(ObsNo) = V1
                End If

                ' For L1, the weighted row and weighted misclosure go straight into Amat and
                ' Bvect, and L1_adjust reports the minimum sum of |v/s| over them.
                If L1R Then
                    For N1 = 1 To 8
                        If a(N1) > 0 Then Amat(ObsNo, a(N1)) = c(N1)
                    Next
                    Bvect(ObsNo) = V1 / BH
                End If

            Next 'move to the next observation

            ' 1D free net: adding 1 to every element adds DDᵀ, with D a single column of ones,
            ' before the inversion.
            If opt1D.Checked And freeNet Then
                For N1 = 1 To NX
                    For N2 = 1 To NX
                        Dmat(N1, N2) = Normals(N1, N2) + 1.0#
                    Next
                Next
                INVERT(Dmat, NX)
            End If

            If (opt2D.Checked Or opt3D.Checked) And freeNet Then
                ' DDᵀ is NX by NX. With three 2D datum parameters, its entry for E1 and E2 is
                ' N1·N2/10⁶ + 1.
                N1 = MATMUL(r, r, Dmat, NX, numTransParams, NX, numTransParams, NX, NX, 1)
                'form DDt
                If chkDump.Checked Then
                    txtOut.Text = txtOut.Text & " " & vbCrLf
                    txtOut.Text = txtOut.Text & " Matrix DDt for Free net solution, for " & NX & " parameters " & vbCrLf
                    For i = 1 To NX
                        TT = ""
                        For N1 = 1 To NX
                            TT = TT & FN(Dmat(i, N1), 8, 4)
                        Next
                        txtOut.Text = txtOut.Text & TT & vbCrLf
                    Next
                End If
                'form the N+DDt matrix
                For i = 1 To NX
                    ' Adding DDᵀ to the normals gives N + DDᵀ. Its inverse is used later to form
                    ' the free-net cofactor matrix.
                    For N1 = 1 To NX
                        Dmat(i, N1) = Normals(i, N1) + Dmat(i, N1)
                    Next
                Next
                If chkDump.Checked Then
                    txtOut.Text = txtOut.Text & " " & vbCrLf
                    txtOut.Text = txtOut.Text & " Augmented Normals matrix N+DDt for Free net solution, for " & NX & " parameters " & vbCrLf
                    For i = 1 To NX
                        TT = ""
                        For N1 = 1 To NX
                            TT = TT & FN(Dmat(i, N1), 8, 4)
                        Next
                        txtOut.Text = txtOut.Text & TT & vbCrLf
                    Next
                End If
                'form the N+DDt inverse
                INVERT(Dmat, NX)
            End If

            'compute the variance factor
            N_U = nObs - NX
            ' Degrees of freedom are observations minus unknowns, with the datum parameters added
            ' back in a free net. For example, 20 observations, 12 unknowns and 3 datum parameters
            ' give 11.
            If freeNet Then N_U = nObs - NX + numTransParams
            ' VF = Σ(v/s)² / (n − u); Sum = 24 with N_U = 12 gives VF = 2. With no redundancy VF
            ' is set to 0, which the reporting pass reports as no variance factor.
            If N_U > 0 Then
                VF = Sum / N_U
            Else
                VF = 0.0
            End If
            If chkDump.Checked Then
                txtOut.Text = txtOut.Text & "After iteration " & iteration & " the Variance Factor is " & FN(VF, 10, 2) & " vTPv is " & FormatNumber(Sum, 3) & vbCrLf
                txtOut.Text = txtOut.Text & "The max v/s of " & FormatNumber(maxv_s, 1) & " is in observation number " & maxv_sid & ": " & ObType(maxv_sid) & " " & OBS(maxv_sid) & " from " & OrgPt(AtPt(maxv_sid)) & " to " & OrgPt(TargetPt(maxv_sid)) & vbCrLf
            End If

            ' The reporting pass appends the variance factor summary, tips, group factors, the
            ' largest residuals and the histogram.
            If iteration = MAXiter Then
                If L1R Then txtOut.Text = txtOut.Text & " sum ((v/s)^2), ie vTPv is " & FormatNumber(Sum, 3) & vbCrLf
                If VF = 0 Then
                    MsgBox("No variance factor because no redundancy in adjustment")
                    txtOut.Text = txtOut.Text & "After iteration " & iteration & " No variance factor because no redundancy in adjustment" & vbCrLf
                Else
                    txtOut.Text = txtOut.Text & vbCrLf & "After iteration " & iteration & " the Variance Factor is " & FN(VF, 10, 2) & " [n-u =" & FN(N_U, 4, 0) & ", Ave redun = " & FN(N_U / nObs, 4, 2) & "]" & vbCrLf
                End If
                If tip Then txtOut.Text = txtOut.Text & " Tip: The 95% statistical test limits for VF are approx " & FN(VFlowlim(N_U), 3, 1) & " to " & FN(VFuplim(N_U), 3, 1) & vbCrLf
                ' The general VF tips need more than 30 observations and a VF outside 0.5 to 1.5.
                If nObs > 30 And (VF < 0.5 Or VF > 1.5) Then
                    If tip Then
                        txtOut.Text = txtOut.Text & " Tip: If the VF has NOT PASSED its test at the 95% confidence level, " & vbCrLf
                        txtOut.Text = txtOut.Text & " One or more of 4 things must be wrong:" & vbCrLf
                        txtOut.Text = txtOut.Text & " - the observations (modern instruments are pretty good, do you have a typo or wrong point number?)" & vbCrLf
                        txtOut.Text = txtOut.Text & " - the input standard deviations and correlations " & vbCrLf
                        txtOut.Text = txtOut.Text & " - the calculations. (bug in this program or mistake in preprocessing calcs?)" & vbCrLf
                        txtOut.Text = txtOut.Text & " - the equations, (eg sytematic errors or model or calibration corrections)" & vbCrLf
                        txtOut.Text = txtOut.Text & " Please, also have a look at a histogram of v/s and the variance factors for each group of obs. " & vbCrLf
                        txtOut.Text = txtOut.Text & " " & vbCrLf
                    End If
                End If
                If nObs > 30 And VF < 0.5 And tip Then txtOut.Text = txtOut.Text & "Tip: IF the VF is too small then possibly input sare too large." & vbCrLf
                If nObs > 30 And VF > 1.5 Then
                    If tip Then txtOut.Text = txtOut.Text & " Tip: IF the VF is too large then possibly input s are too small or gross errors in observations or systematic errors " & vbCrLf
                    If tip Then txtOut.Text = txtOut.Text & " (eg obs not properly corrected for map projection, atmospheric refraction or earth curvature)." & vbCrLf
                End If
                ' The large-VF tiers do not overlap: above 10²⁰, 10¹⁰ to 10²⁰, and 1000 to 10¹⁰.
                ' The orientation hint appears only when directions were present (DirR ≠ 0).
                If VF > 1.0E+20 Then
                    If tip Then txtOut.Text = txtOut.Text & "Tip: VF is extremely large! Could be a datum problem" & vbCrLf
                    If tip Then txtOut.Text = txtOut.Text & " Divide the network into separate (smaller) regions and adjust each separately." & vbCrLf
                    If tip Then txtOut.Text = txtOut.Text & " Are enough parameters held fixed?" & vbCrLf
                    If tip Then txtOut.Text = txtOut.Text & " Look at plot and check input file for typos and formatting errors." & vbCrLf
                End If
                If VF > 1.0E+10 And VF <= 1.0E+20 Then
                    If tip Then txtOut.Text = txtOut.Text & "Tip: VF is very large! Could be a datum or geometry problem." & vbCrLf
                    If tip Then txtOut.Text = txtOut.Text & " Perhaps you have a problem with units for the default std devs " & vbCrLf
                End If
                If VF > 1000.0 And VF <= 1.0E+10 Then
                    If tip Then txtOut.Text = txtOut.Text & "Tip: VF is much too large. Possible outliers, or standard deviations too small." & vbCrLf
                    If Not DirR = 0.0# And tip Then
                        txtOut.Text = txtOut.Text & " Check approx coordinates. If the bearing between approx coordinates is in" & vbCrLf
                        txtOut.Text = txtOut.Text & " the opposite quadrant to what it should be then orientation parameters for directions can be unstable." & vbCrLf
                    End If
                    If tip Then txtOut.Text = txtOut.Text & " Try a simulation run with the same data set. Is it stable? If not then you have a problem with the geometry, datum or std devs" & vbCrLf
                    If tip Then txtOut.Text = txtOut.Text & " If the simulation is well behaved but an adjustment with your measurements is not then the measurements are suspect." & vbCrLf
                End If
                If VF < 0.001 Then
                    If tip Then txtOut.Text = txtOut.Text & "Tip: VF is much too small. Possibly standard deviations too large. Check units." & vbCrLf
                End If
                ' Sums below 10⁻⁶ are zeroed, so rounding noise is not printed as a group variance
                ' factor.
                If DirV < 0.000001 Then DirV = 0.0#
                If PbgV < 0.000001 Then PbgV = 0.0#
                If ZAV < 0.000001 Then ZAV = 0.0#
                If AziV < 0.000001 Then AziV = 0.0#
                If AngV < 0.000001 Then AngV = 0.0#
                If HDV < 0.000001 Then HDV = 0.0#
                If SDV < 0.000001 Then SDV = 0.0#
                If HeiV < 0.000001 Then HeiV = 0.0#
                If EppV < 0.000001 Then EppV = 0.0#
                If NppV < 0.000001 Then NppV = 0.0#
                If HppV < 0.000001 Then HppV = 0.0#
                ' Each group VF is Σ(v/s)² / Σ redundancy for that type, printed only when that
                ' type's redundancy sum is nonzero. Directions with Σ 12.4 over Σr = 10 show 1.24.
                If DirR <> 0.0# Then txtOut.Text = txtOut.Text & "                Group VF for Directions  " & FN(DirV / DirR, 10, 2) & " [Sum r =" & FN(DirR, 6, 2) & "]" & vbCrLf
                If PbgR <> 0.0# Then txtOut.Text = txtOut.Text & "                Group VF for Plan Brgs   " & FN(PbgV / PbgR, 10, 2) & " [Sum r =" & FN(PbgR, 6, 2) & "]" & vbCrLf
                If ZAR <> 0.0# Then txtOut.Text = txtOut.Text & "                Group VF for Zenith Angles" & FN(ZAV / ZAR, 9, 2) & " [Sum r =" & FN(ZAR, 6, 2) & "]" & vbCrLf
                If AziR <> 0.0# Then txtOut.Text = txtOut.Text & "                Group VF for Azimuths    " & FN(AziV / AziR, 10, 2) & " [Sum r =" & FN(AziR, 6, 2) & "]" & vbCrLf
                If AngR <> 0.0# Then txtOut.Text = txtOut.Text & "                Group VF for Angles      " & FN(AngV / AngR, 10, 2) & " [Sum r =" & FN(AngR, 6, 2) & "]" & vbCrLf
                If HDR <> 0.0# Then txtOut.Text = txtOut.Text & "                Group VF for H Distances " & FN(HDV / HDR, 10, 2) & " [Sum r =" & FN(HDR, 6, 2) & "]" & vbCrLf
                If SDR <> 0.0# Then txtOut.Text = txtOut.Text & "                Group VF for S Distances " & FN(SDV / SDR, 10, 2) & " [Sum r =" & FN(SDR, 6, 2) & "]" & vbCrLf
                If HeiR <> 0.0# Then txtOut.Text = txtOut.Text & "                Group VF for Height Diffs" & FN(HeiV / HeiR, 10, 2) & " [Sum r =" & FN(HeiR, 6, 2) & "]" & vbCrLf
                If EppR <> 0.0# Then txtOut.Text = txtOut.Text & "                Group VF for EPP         " & FN(EppV / EppR, 10, 2) & " [Sum r =" & FN(EppR, 6, 2) & "]" & vbCrLf
                If NppR <> 0.0# Then txtOut.Text = txtOut.Text & "                Group VF for NPP         " & FN(NppV / NppR, 10, 2) & " [Sum r =" & FN(NppR, 6, 2) & "]" & vbCrLf
                If HppR <> 0.0# Then txtOut.Text = txtOut.Text & "                Group VF for HPP         " & FN(HppV / HppR, 10, 2) & " [Sum r =" & FN(HppR, 6, 2) & "]" & vbCrLf
                ' This average redundancy leaves the point-position types out of the sum but not
                ' out of nObs. A value below 0.25 triggers the weak-checking tip.
                If (DirR + PbgR + ZAR + AziR + HDR + SDR + HeiR + AngR) / nObs < 0.25 And tip And Not L1R Then
                    txtOut.Text = txtOut.Text & "Tip: Is the average redundancy number poor? if so then data is susceptible to gross errors, consider adding some more obs." & vbCrLf
                    txtOut.Text = txtOut.Text & " Look at all observations with rednum < 0.1 these observations are not strongly checked by the network and any errors in them will probably not be detected." & vbCrLf
                    txtOut.Text = txtOut.Text & " " & vbCrLf
                End If
                If chkDump.Checked Then
                    txtOut.Text = txtOut.Text & " dir vtpv " & FN(DirV, 10, 1) & " sum red num " & FN(DirR, 7, 4) & vbCrLf
                    txtOut.Text = txtOut.Text & " pbg vtpv " & FN(PbgV, 10, 1) & " sum red num " & FN(PbgR, 7, 4) & vbCrLf
                    txtOut.Text = txtOut.Text & "H dis vtpv " & FN(HDV, 10, 1) & " sum red num " & FN(HDR, 7, 4) & vbCrLf
                    txtOut.Text = txtOut.Text & "S dis vtpv " & FN(SDV, 10, 1) & " sum red num " & FN(SDR, 7, 4) & vbCrLf
                    txtOut.Text = txtOut.Text & " azi vtpv " & FN(AziV, 10, 1) & " sum red num " & FN(AziR, 7, 4) & vbCrLf
                    txtOut.Text = txtOut.Text & " ang vtpv " & FN(AngV, 10, 1) & " sum red num " & FN(AngR, 7, 4) & vbCrLf
                    txtOut.Text = txtOut.Text & " hei vtpv " & FN(HeiV, 10, 1) & " sum red num " & FN(HeiR, 7, 4) & vbCrLf
                    txtOut.Text = txtOut.Text & " za vtpv " & FN(ZAV, 10, 1) & " sum red num " & FN(ZAR, 7, 4) & vbCrLf
                    txtOut.Text = txtOut.Text & " EPP vtpv " & FN(EppV, 10, 1) & " sum red num " & FN(EppR, 7, 4) & vbCrLf
                    txtOut.Text = txtOut.Text & " NPP vtpv " & FN(NppV, 10, 1) & " sum red num " & FN(NppR, 7, 4) & vbCrLf
                    txtOut.Text = txtOut.Text & " HPP vtpv " & FN(HppV, 10, 1) & " sum red num " & FN(HppR, 7, 4) & vbCrLf
                    txtOut.Text = txtOut.Text & " sum all red num " & FN(DirR + PbgR + ZAR + AziR + HDR + SDR + HeiR + AngR + EppR + NppR + HppR, 7, 4) & vbCrLf
                End If
                txtOut.Text = txtOut.Text & " " & vbCrLf
                ' Angular types print the observation through dms; directions and plan bearings
                ' also show their arc or plan number.
                If ObType(maxv_sid) = "DIR" Or ObType(maxv_sid) = "PBG" Then
                    txtOut.Text = txtOut.Text & "The max |v/s|  of " & FormatNumber(maxv_s, 1) & " is in observation number " & maxv_sid & ": " & ObType(maxv_sid) & " from " & OrgPt(AtPt(maxv_sid)) & " to " & OrgPt(TargetPt(maxv_sid)) & " arc " & ArcN(maxv_sid) & " obs = " & dms(OBS(maxv_sid), 1) & vbCrLf
                ElseIf ObType(maxv_sid) = "ZA " Or ObType(maxv_sid) = "AZI" Then
                    txtOut.Text = txtOut.Text & "The max |v/s|  of " & FormatNumber(maxv_s, 1) & " is in observation number " & maxv_sid & ": " & ObType(maxv_sid) & " from " & OrgPt(AtPt(maxv_sid)) & " to " & OrgPt(TargetPt(maxv_sid)) & " obs = " & dms(OBS(maxv_sid), 1) & vbCrLf
                Else
                    txtOut.Text = txtOut.Text & "The max |v/s|  of " & FormatNumber(maxv_s, 1) & " is in observation number " & maxv_sid & ": " & ObType(maxv_sid) & " from " & OrgPt(AtPt(maxv_sid)) & " to " & OrgPt(TargetPt(maxv_sid)) & " obs = " & OBS(maxv_sid) & vbCrLf
                End If
                ' v/sv and Pope's tau are printed only for L2 runs. PopeTau receives n and n − NX.
                If L1R = False Then
                    If ObType(MAXratio) = "ZA " Or ObType(MAXratio) = "DIR" Or ObType(MAXratio) = "AZI" Or ObType(MAXratio) = "PBG" Then
                        txtOut.Text = txtOut.Text & "The max |v/sv| of " & FormatNumber(MAXratioValue, 1) & " is in observation number " & MAXratio & ": " & ObType(MAXratio) & " from " & OrgPt(AtPt(MAXratio)) & " to " & OrgPt(TargetPt(MAXratio)) & " obs = " & dms(OBS(MAXratio), 1) & vbCrLf
                    Else
                        txtOut.Text = txtOut.Text & "The max |v/sv| of " & FormatNumber(MAXratioValue, 1) & " is in observation number " & MAXratio & ": " & ObType(MAXratio) & " from " & OrgPt(AtPt(MAXratio)) & " to " & OrgPt(TargetPt(MAXratio)) & " obs = " & OBS(MAXratio) & vbCrLf
                    End If
                    txtOut.Text = txtOut.Text & "Pope's Tau criterion at alpha 5% for v/sv is about " & FormatNumber(PopeTau(nObs, nObs - NX), 2) & vbCrLf
                End If
                ' Above 8, the general outlier tips are added; above 20, the further tips are
                ' added as well, so both sets can appear.
                If maxv_s > 8 Then
                    If tip Then txtOut.Text = txtOut.Text & "Tip: Check the observation with the largest |v/s|" & vbCrLf
                    If tip Then txtOut.Text = txtOut.Text & " If you can''t find any mistake, then rather than deleting the obs" & vbCrLf
                    If tip Then txtOut.Text = txtOut.Text & " consider giving it a large input std dev, so that it has little affect on" & vbCrLf
                    If tip Then txtOut.Text = txtOut.Text & " the solution. Then examine its new residual to get a better indication of the true size of the error. " & vbCrLf
                    If tip Then txtOut.Text = txtOut.Text & " " & vbCrLf
                    If tip Then txtOut.Text = txtOut.Text & " If many outlier obs. Consider:" & vbCrLf
                    If tip Then txtOut.Text = txtOut.Text & " Are the fixed coordinates correct? " & vbCrLf
                    If tip Then txtOut.Text = txtOut.Text & " Are approx and fixed coordinates in the correct format?" & vbCrLf
                    If tip Then txtOut.Text = txtOut.Text & " Have preprocessing corrections been applied correctly? " & vbCrLf
                    If tip Then txtOut.Text = txtOut.Text & " eg, grid scale factors, EDM additive constants and slope corrections." & vbCrLf
                    If tip Then txtOut.Text = txtOut.Text & " Divide the network into separate (smaller) regions and adjust each separately." & vbCrLf
                    If tip Then txtOut.Text = txtOut.Text & " Look at plot of network based on the input file. " & vbCrLf
                End If
                If maxv_s > 8 And ObType(maxv_sid) = "HEI" And tip Then txtOut.Text = txtOut.Text & "Tip: Check for wrong sign for a Delta Height measurement." & vbCrLf

                If maxv_s > 20.0 Then
                    If tip Then txtOut.Text = txtOut.Text & "Tip: If there are a few large residuals:" & vbCrLf
                    If tip Then txtOut.Text = txtOut.Text & " Check fieldbooks, preprocessing etc, then if no error found down weight" & vbCrLf
                    If tip Then txtOut.Text = txtOut.Text & " (increase the standard deviation or variance input) the relevant observations." & vbCrLf
                    If tip Then txtOut.Text = txtOut.Text & " OR Calculate loop miscloses; angular, traverse and heighting. " & vbCrLf
                    If tip Then txtOut.Text = txtOut.Text & " OR Divide the network into smaller regions and adjust each separately." & vbCrLf
                    If tip Then txtOut.Text = txtOut.Text & " " & vbCrLf
                    If tip Then txtOut.Text = txtOut.Text & " Is there equal numbers of positive and negative residuals?" & vbCrLf
                    If tip Then txtOut.Text = txtOut.Text & " Are the fixed coordinates correct? " & vbCrLf
                    If tip Then txtOut.Text = txtOut.Text & " Are coordinates in the correct columns?" & vbCrLf
                    If tip Then txtOut.Text = txtOut.Text & " Have preprocessing corrections been applied correctly (not with opposite sign). " & vbCrLf
                    If tip Then txtOut.Text = txtOut.Text & " eg, grid scale factors, EDM additive constants and slope corrections." & vbCrLf
                    If tip Then txtOut.Text = txtOut.Text & " " & vbCrLf
                    If tip Then txtOut.Text = txtOut.Text & " Check for wrong from or to point number for an observation with very large v/s" & vbCrLf
                    If tip Then txtOut.Text = txtOut.Text & " " & vbCrLf
                    If tip Then txtOut.Text = txtOut.Text & " Check for wrong arc number for directions. For example, directions from" & vbCrLf
                    If tip Then txtOut.Text = txtOut.Text & " one site in two different arcs should have different arc numbers." & vbCrLf
                End If
                txtOut.Text = txtOut.Text & " " & vbCrLf
                txtOut.Text = txtOut.Text & "Histogram details of v/s values" & vbCrLf
                txtOut.Text = txtOut.Text & "v/s range      <-4 |-4 to -3|-3 to -2|-2 to -1|-1 to 0 | 0 to 1 | 1 to 2 | 2 to 3 | 3 to 4 | > 4" & vbCrLf
                txtOut.Text = txtOut.Text & "Num obs" & FN(AP, 9, 0) & FN(AO, 9, 0) & FN(AN, 9, 0) & FN(AM, 9, 0) & FN(AG, 9, 0) & FN(AH, 9, 0) & FN(AI, 9, 0) & FN(AJ, 9, 0) & FN(AK, 9, 0) & FN(AL, 9, 0) & vbCrLf
                ' Expected counts per bin for normally distributed v/s. The ten fractions sum to 1
                ' (0.5 on each side), so 100 observations give about 34.1 in each of the ±1 bins.
                txtOut.Text = txtOut.Text & "NormalDistn" & FN(nObs * 0.000032, 6, 1) & FN(nObs * 0.001318, 9, 1) & FN(nObs * 0.0214, 9, 1) & FN(nObs * 0.135905, 9, 1) & FN(nObs * 0.341345, 9, 1) & FN(nObs * 0.341345, 9, 1) & FN(nObs * 0.135905, 9, 1) & FN(nObs * 0.0214, 9, 1) & FN(nObs * 0.001318, 9, 1) & FN(nObs * 0.000032, 9, 1) & vbCrLf
                txtOut.Text = txtOut.Text & " " & vbCrLf
            End If

            ' A nonzero Noisek is added to every diagonal term after the statistics, so it changes
            ' the inverse and DX but not VF. With Noisek = 0.01, a diagonal of 4 becomes 4.01.
            If Not Noisek = 0.0# Then
                'If noisek = 0 no noise is added to the diagonal of the normals
                For i = 1 To NX
                    Normals(i, i) = Normals(i, i) + Noisek
                Next
            End If

            ' The dump prints A and b, and for L2 runs also the normals before inversion.
            If chkDump.Checked Then
                txtOut.Text = txtOut.Text & " " & vbCrLf
                txtOut.Text = txtOut.Text & " Partials A matrix (units secs & mm)" & vbCrLf
                If EDMcard Then
                    txtOut.Text = txtOut.Text & " The last two columns represent the Add const and Scale Factor parameters resp." & vbCrLf
                End If
                For i = 1 To nObs
                    TT = ""
                    For N1 = 1 To NX
                        TT = TT & FN(Amat(i, N1), 8, 4)
                    Next
                    txtOut.Text = txtOut.Text & TT & vbCrLf
                Next
                txtOut.Text = txtOut.Text & " " & vbCrLf
                txtOut.Text = txtOut.Text & " b term in mm and secs" & vbCrLf
                For i = 1 To nObs
                    txtOut.Text = txtOut.Text & FN(Bvect(i), 14, 4) & vbCrLf
                Next
                If L1R = False Then
                    txtOut.Text = txtOut.Text & " " & vbCrLf
                    txtOut.Text = txtOut.Text & " Normals matrix" & vbCrLf
                    If EDMcard Then
                        txtOut.Text = txtOut.Text & " The last two lines of the normal matrix represent the Add const and Scale Factor parameters resp." & vbCrLf
                    End If
                    For i = 1 To NX
                        TT = ""
                        For N1 = 1 To NX
                            TT = TT & FN(Normals(i, N1), 8, 4)
                        Next
                        txtOut.Text = txtOut.Text & TT & vbCrLf
                    Next
                End If
            End If


            ' With Eigen set, the normals from pass 0 go to EigenCalc and the routine returns at
            ' once, so nothing is solved or updated.
            If Eigen Then
                EigenCalc(Normals, NX)
                Exit Sub
            End If


            ' L1 solves directly on Amat and Bvect on each pass. DX comes back from L1_adjust, and
            ' the extra rows and columns of Amat hold the figures printed here.
            If L1R Then
                lblStatus.Text = "L1 Adjustment"
                lblStatus.Refresh()
                ' lamda and IntPt are fresh work arrays sized by nObs, handed to L1_adjust.
                Dim lamda(nObs) As Double
                Dim IntPt(nObs) As Integer
                L1_adjust(Amat, Bvect, DX, nObs, NX, lamda, IntPt)
                txtOut.Text = txtOut.Text & " " & vbCrLf & "Rank of the N matrix: " & Amat(nObs + 1, NX + 2) & " Number of parameters = " & NX & " and n-u = " & nObs - NX & " Minimum Sum of |v/s|: " & FormatNumber(Amat(nObs + 1, NX + 1), 3) & vbCrLf
                ' The exit code is read from Amat(nObs + 2, NX + 1): 0 means possible multiple
                ' solutions, 1 good, 2 error, and any other value is reported as strange.
                If Amat(nObs + 2, NX + 1) = 0 Then txtOut.Text = txtOut.Text & "Number of Iterations by Simplex Method: " & Amat(nObs + 2, NX + 2) & " L1 Exit Code: Possible multiple solutions" & vbCrLf
                If Amat(nObs + 2, NX + 1) = 1 Then txtOut.Text = txtOut.Text & "Number of Iterations by Simplex Method: " & Amat(nObs + 2, NX + 2) & " L1 Exit Code: Good solution" & vbCrLf
                If Amat(nObs + 2, NX + 1) = 2 Then txtOut.Text = txtOut.Text & "Number of Iterations by Simplex Method: " & Amat(nObs + 2, NX + 2) & " L1 Exit Code: Error in solution." & vbCrLf
                If Amat(nObs + 2, NX + 1) < 0 Or Amat(nObs + 2, NX + 1) > 2 Then txtOut.Text = txtOut.Text & "Number of Iterations by Simplex Method: " & Amat(nObs + 2, NX + 2) & " Strange L1 Exit Code see author " & Amat(nObs + 2, NX + 1) & vbCrLf
                lblStatus.Text = "Finished L1 Adjust, iter: " & iteration
                lblStatus.Refresh()
            End If

            'next calculate the inverse of the normals matrix,
            'overwriting the original normals to save memory
            If Not L1R And iteration < MAXiter Then
                ' Solving passes replace Normals by its inverse in place. The reporting pass skips
                ' this because it needs no DX.
                lblStatus.Text = "Inverting Normals " & iteration + 1
                lblStatus.Refresh()
                If freeNet Then
                    ' Free net: Normals becomes (N + DDᵀ)⁻¹·N·(N + DDᵀ)⁻¹, built in two products
                    ' through sumNN from the inverse already held in Dmat.
                    N1 = MATMUL(Dmat, Normals, sumNN, NX, NX, NX, NX, NX, NX, 0)
                    N1 = MATMUL(sumNN, Dmat, Normals, NX, NX, NX, NX, NX, NX, 0)
                Else
                    ' Otherwise INVERT works on Normals directly, so the original normals are gone
                    ' after this call.
                    INVERT(Normals, NX)
                End If
                lblStatus.Text = "N-1 Done"
                lblStatus.Refresh()
            End If
            If chkDump.Checked And Not L1R Then
                txtOut.Text = txtOut.Text & " " & vbCrLf
                txtOut.Text = txtOut.Text & " VCV of parameters, Qx, inverse Normals matrix" & vbCrLf
                If EDMcard Then
                    txtOut.Text = txtOut.Text & " The last two lines of the Qx matrix represent the Add const and Scale Factor parameters resp." & vbCrLf
                End If
                For i = 1 To NX
                    TT = ""
                    For N1 = 1 To NX
                        TT = TT & FN(Normals(i, N1), 8, 2)
                    Next
                    txtOut.Text = txtOut.Text & TT & vbCrLf
                Next
            End If
            ' On the reporting pass, Normals is refilled from Qxx, the inverse saved on the last
            ' solving pass, and returned to the caller. The square roots of its diagonal give the
            ' ± figures below.
            If Not L1R And iteration = MAXiter Then
                'set up the correct size array to send back to main Fixit module
                For i = 1 To NX
                    For N1 = 1 To NX
                        Normals(i, N1) = Qxx(i, N1)
                    Next 'n1
                Next 'i
            End If
            If chkDump.Checked And Not L1R Then
                txtOut.Text = txtOut.Text & " " & vbCrLf
                txtOut.Text = txtOut.Text & " VCV of parameters, Qx, inverse Normals matrix" & vbCrLf
                If EDMcard Then
                    txtOut.Text = txtOut.Text & " The last two lines of the Qx matrix represent the Add const and Scale Factor parameters resp." & vbCrLf
                End If
                For i = 1 To NX
                    TT = ""
                    For N1 = 1 To NX
                        TT = TT & FN(Normals(i, N1), 8, 2)
                    Next
                    txtOut.Text = txtOut.Text & TT & vbCrLf
                Next
            End If

            If Not L1R And iteration < MAXiter Then
                'now solve for dX
                VFkk = 0.0#
                ' DX = N⁻¹t, in mm and seconds. On the last solving pass (iteration = MAXiter − 1)
                ' the inverse is also copied to Qxx for the redundancy numbers and the returned
                ' covariance. VFkk keeps the largest |DX| among the first numCoordParam unknowns.
                For i = 1 To NX
                    DX(i) = 0.0#
                    For N1 = 1 To NX
                        DX(i) = DX(i) + Normals(i, N1) * t(N1)
                        'from the second last iteration on keep the inverse normals as Qxx
                        If Not iteration < MAXiter - 1 Then Qxx(i, N1) = Normals(i, N1)
                    Next
                    If i <= numCoordParam Then
                        If Abs(DX(i)) > VFkk Then VFkk = Abs(DX(i)) 'max shift in a coordinate
                    End If
                Next
            ElseIf Not L1R Then
                ' The reporting pass solves nothing, so it moves nothing.
                For i = 1 To NX
                    ' With DX all zero, the coordinates, orientations, distancek and dismm keep
                    ' the values from the last solving pass.
                    DX(i) = 0.0#
                Next
            End If

            If chkDump.Checked Then
                txtOut.Text = txtOut.Text & " " & vbCrLf
                txtOut.Text = txtOut.Text & " t and dX vectors in mm and secs" & vbCrLf
                For i = 1 To NX
                    txtOut.Text = txtOut.Text & FN(t(i), 16, 2) & FN(DX(i), 12, 2) & vbCrLf
                Next
            End If

            ' VFkk goes from mm to m here. For example, 0.34 mm becomes 0.00034 m, which exceeds
            ' the convergence threshold below.
            VFkk = VFkk / 1000.0#
            'detect a shift of more than 0.1mm in the last iteration
            If VFkk > 0.0001 And iteration = MAXiter - 1 And Not L1R Then
                MsgBox(" A point has shifted by " & FN(VFkk, 13, 4) & " m in the last iteration" & vbCrLf & " Try more iterations, improving approx coords, or net geometry", , "Solution has not converged")
                txtOut.Text = txtOut.Text & " " & vbCrLf
                txtOut.Text = txtOut.Text & " **** Solution has NOT converged ****" & vbCrLf
                txtOut.Text = txtOut.Text & " A point has shifted by " & FN(VFkk, 13, 4) & " m in the last iteration" & vbCrLf
                txtOut.Text = txtOut.Text & " Try more iterations, or improve input coordinates, or improve network geometry," & vbCrLf
                txtOut.Text = txtOut.Text & " or try iterations = 0 to see if there are large inconsistencies between observations and starting coordinates" & vbCrLf
                txtOut.Text = txtOut.Text & " " & vbCrLf
                txtOut.Text = txtOut.Text & " **** The following output may be unreliable! ****" & vbCrLf
            End If
            ' The divergence tips need a shift of more than 1 m on the last solving pass.
            If VFkk > 1.0# And iteration = MAXiter - 1 And tip Then
                txtOut.Text = txtOut.Text & " Tip: If solution diverges (changes to coordinates increase after iteration)." & vbCrLf
                txtOut.Text = txtOut.Text & " Consider:" & vbCrLf
                txtOut.Text = txtOut.Text & " Divide the network into separate (smaller) regions and adjust each separately." & vbCrLf
                txtOut.Text = txtOut.Text & " Look at plot of the network based on the input file, is it OK?" & vbCrLf
                txtOut.Text = txtOut.Text & " Check the input file for typos and formatting errors." & vbCrLf
                txtOut.Text = txtOut.Text & " Also consider: Run an adjustment that allows only one iteration and choose debug." & vbCrLf
                txtOut.Text = txtOut.Text & " Look at the O-C residuals before any least squares adjustment iterations, by doing 0 iterations" & vbCrLf
                txtOut.Text = txtOut.Text & " Large residuals indicate that those observations do not agree with their approx coords." & vbCrLf
                txtOut.Text = txtOut.Text & " If you are confident that the approximate coordinates are reasonably accurate, " & vbCrLf
                txtOut.Text = txtOut.Text & " then run an adjustment holding them fixed. Then look for outliers." & vbCrLf
                txtOut.Text = txtOut.Text & " " & vbCrLf
                txtOut.Text = txtOut.Text & " " & vbCrLf
                txtOut.Text = txtOut.Text & "Tip: If solution does not converge or diverge, or converges slowly. Consider: " & vbCrLf
                txtOut.Text = txtOut.Text & " This may occur in networks with few distances and many intersections by " & vbCrLf
                txtOut.Text = txtOut.Text & " directions (and possibly zenith angles). Instability in orientation parameters due to poor" & vbCrLf
                txtOut.Text = txtOut.Text & " approx coords or weak geometry." & vbCrLf
                txtOut.Text = txtOut.Text & " If you are confident that the approximate coordinates are reasonably accurate, " & vbCrLf
                txtOut.Text = txtOut.Text & " then run an adjustment holding them fixed. Then look for outliers." & vbCrLf
                txtOut.Text = txtOut.Text & " Use adjusted coordinates from a previous solution as approx coords in input file, then run program again." & vbCrLf
            End If

            'Prepare message to display in txtout
            s1 = ""
            ' The shift is shown in mm below 2 m, in m from 2 m, in km above 999 m, and as text
            ' above 9999 m; each later test overrides the earlier ones. 0.0034 m prints as 3.4mm,
            ' or as 3.40mm with submm.
            If VFkk < 2 Then s1 = FN(VFkk * 1000.0#, 7, 1) & "mm"
            If VFkk >= 2 Then s1 = FN(VFkk, 7, 1) & "m"
            If VFkk > 999.0# Then s1 = FN(VFkk / 1000.0#, 7, 1) & "km"
            If VFkk > 9999.0# Then s1 = "On the moon?"
            If submm And VFkk < 2 Then s1 = FN(VFkk * 1000.0#, 7, 2) & "mm"
            ' The VF label on the form uses K for thousands above 999 and shows HUGE above 9999.
            scalefactor = FN(VF, 7, 2)
            If VF > 999.0# Then scalefactor = FN(VF / 1000.0#, 7, 0) & "K"
            If VF > 9999.0# Then scalefactor = " HUGE"

            txtOut.Text = txtOut.Text & "Iteration:" & FN(iteration + 1, 2, 0) & " had a max shift in a coordinate =" & s1 & vbCrLf
            lblStatus.Text = "Calculating adjusted coords"
            lblVF.Text = "VF = " & scalefactor
            ' Adjusted coordinates are listed after the last solving pass, or after every pass
            ' when the dump is on.
            If iteration = MAXiter - 1 Or chkDump.Checked Then
                txtOut.Text = txtOut.Text & " " & vbCrLf & "    Adjusted Coordinates after iteration " & iteration + 1 & vbCrLf
                If opt2D.Checked Then
                    txtOut.Text = txtOut.Text & "          Point Fixed Name                  E m           N m " & vbCrLf
                Else
                    txtOut.Text = txtOut.Text & "          Point Fixed Name                  E m           N m           H m" & vbCrLf
                End If
            End If
            ' AC sets the printed decimals: 4, or 5 with submm.
            AC = 4
            If submm Then AC = 5
            For i = 1 To NPT
                ' DX is in mm and coordinates are in m, so each shift is divided by 1000. A
                ' coordinate whose parameter index is 0 is not moved.
                If EPrm(i) <> 0 Then Ee(i) = Ee(i) + DX(EPrm(i)) / 1000.0#
                If NPrm(i) <> 0 Then N(i) = N(i) + DX(NPrm(i)) / 1000.0#
                If HPrm(i) <> 0 Then H(i) = H(i) + DX(HPrm(i)) / 1000.0#
                If iteration = MAXiter - 1 Or chkDump.Checked Then
                    If opt2D.Checked Then
                        txtOut.Text = txtOut.Text & "COORDINATE " & FN(OrgPt(i), 4, 0) & " " & FixPt(i) & ptname(i) & " " & FN(Ee(i), 14, AC) & FN(N(i), 14, AC) & " " & ptcomm(i) & vbCrLf
                    Else
                        txtOut.Text = txtOut.Text & "COORDINATE " & FN(OrgPt(i), 4, 0) & " " & FixPt(i) & ptname(i) & " " & FN(Ee(i), 14, AC) & FN(N(i), 14, AC) & FN(H(i), 14, AC) & " " & ptcomm(i) & vbCrLf
                    End If
                End If
            Next

            ' The CAD list always prints three coordinates with four decimals, even in 2D.
            If ((iteration = MAXiter - 1) Or chkDump.Checked) And CADcard Then
                txtOut.Text = txtOut.Text & vbCrLf & "Coordinates in XYZ format for CAD or spreadsheet use:" & vbCrLf
                For i = 1 To NPT
                    txtOut.Text = txtOut.Text & FN(OrgPt(i), 4, 0) & ", " & FN(Ee(i), 14, 4) & ", " & FN(N(i), 14, 4) & ", " & FN(H(i), 14, 4) & ", SM" & vbCrLf
                Next
            End If

            ' And binds tighter than Or, so this reads (DIFcard And last solving pass) Or chkDump.
            ' The starting coordinates in startE, startN and startH were kept for exactly these two
            ' cases.
            If DIFcard And iteration = MAXiter - 1 Or chkDump.Checked Then
                maxx = 0.0F
                sumE = 0.0# : sumN = 0.0# : sumH = 0.0# : sumE0 = 0.0# : sumN0 = 0.0# : sumH0 = 0.0#
                freetx = 0
                shiftSum = 0.0#
                txtOut.Text = txtOut.Text & " " & vbCrLf & " DIFF: Adjusted coordinates - Input coordinates" & vbCrLf
                txtOut.Text = txtOut.Text & "               DE        DN        DH      Total Distance (m)" & vbCrLf
                For i = 1 To NPT
                    ' NP is the 3D shift and shift2D the horizontal one. shiftSum collects NP² for
                    ' the ||coord shift|| figure.
                    NP = Sqrt((Ee(i) - startE(i)) ^ 2 + (N(i) - startN(i)) ^ 2 + (H(i) - startH(i)) ^ 2)
                    shiftSum = shiftSum + NP ^ 2
                    shift2D = Sqrt((Ee(i) - startE(i)) ^ 2 + (N(i) - startN(i)) ^ 2)
                    sumE = sumE + Ee(i)
                    sumN = sumN + N(i)
                    sumH = sumH + H(i)
                    sumE0 = sumE0 + startE(i)
                    sumN0 = sumN0 + startN(i)
                    sumH0 = sumH0 + startH(i)
                    If shift2D > maxx Then
                        maxx = shift2D
                        freetx = OrgPt(i)
                    End If
                    txtOut.Text = txtOut.Text & "Point" & FN(OrgPt(i), 5, 0) & FN(Ee(i) - startE(i), 10, 4) & FN(N(i) - startN(i), 10, 4) & FN(H(i) - startH(i), 10, 4) & FN(NP, 10, 4) & vbCrLf
                Next
                ' The means of the starting and adjusted coordinates show any drift of the
                ' network's centre; they are printed only with StaffV.
                If StaffV Then txtOut.Text = txtOut.Text & "||coord shift|| = " & FN(Sqrt(shiftSum), 8, 4) & " Mean of starting coords: " & FN(sumE0 / NPT, 14, 4) & FN(sumN0 / NPT, 16, 4) & FN(sumH0 / NPT, 14, 4) & vbCrLf & "                           Mean of adjusted coords: " & FN(sumE / NPT, 14, 4) & FN(sumN / NPT, 16, 4) & FN(sumH / NPT, 14, 4) & vbCrLf
                If Not opt1D.Checked Then txtOut.Text = txtOut.Text & "Point" & FN(freetx, 5, 0) & " has the largest 2D shift = " & FN(maxx, 10, 4) & vbCrLf
                If maxx > 10.0 And tip Then txtOut.Text = txtOut.Text & "Tip: Consider copy and pasteing the adjusted coordinates of points with large changes" & vbCrLf
                If maxx > 10.0 And tip Then txtOut.Text = txtOut.Text & " to their coordinates from prn file into the inp file. Also see plot of starting and final points" & vbCrLf
            End If
            ' Arcs 1 to 25 and plan numbers 0 to 100 are visited, so OrtN and OAng need 101 rows.
            ' The orientation DX is in seconds and is divided by 3600 to give degrees, then wrapped
            ' into (-180, 180].
            For i = 0 To 100
                For N1 = 1 To NPT
                    'if curious you can look at orientation parameter changes
                    If OrtN(i, N1) <> 0 Then
                        ' A DX of 36 seconds raises the orientation by 0.01°. The ± figure is the
                        ' square root of that unknown's diagonal term in Normals, which holds the
                        ' inverse after a solving pass.
                        OAng(i, N1) = OAng(i, N1) + DX(OrtN(i, N1)) / 3600.0#
                        If OAng(i, N1) > 180.0# Then OAng(i, N1) = OAng(i, N1) - 360.0#
                        If OAng(i, N1) <= -180.0# Then OAng(i, N1) = OAng(i, N1) + 360.0#
                        If chkDump.Checked Then
                            txtOut.Text = txtOut.Text & "Adj Orientation parameter at arc i, point j " & FN(i, 2, 0) & FN(N1, 5, 0) & dms(OAng(i, N1), 1) & " D M S  +/- " & FN(Sqrt(Normals(OrtN(i, N1), OrtN(i, N1))), 6, 3) & " secs" & vbCrLf
                        End If
                    End If
                Next
                ' Plan swings are printed on the last solving pass, with an explicit + for
                ' positive values. A swing of exactly 0 is not printed.
                If numPBg > 0 And iteration = MAXiter - 1 And OAng(i, 1) > 0.0# Then txtOut.Text = txtOut.Text & "Plan " & FN(i, 2, 0) & " orientation / swing +" & dms(OAng(i, 1), 1) & " D M S  +/- " & FN(Sqrt(Normals(OrtN(i, 1), OrtN(i, 1))), 4, 1) & " secs" & vbCrLf
                If numPBg > 0 And iteration = MAXiter - 1 And OAng(i, 1) < 0.0# Then txtOut.Text = txtOut.Text & "Plan " & FN(i, 2, 0) & " orientation / swing " & dms(OAng(i, 1), 1) & " D M S  +/- " & FN(Sqrt(Normals(OrtN(i, 1), OrtN(i, 1))), 4, 1) & " secs" & vbCrLf
            Next

            ' The EDM totals take the last two DX entries on every pass, and the next pass's
            ' distance model uses them.
            distancek = distancek + DX(NX - 1)
            dismm = dismm + DX(NX)

            If (iteration = MAXiter - 1 Or chkDump.Checked) And EDMcard Then
                ' The correlation is Q(NX, NX − 1) divided by the two standard deviations, taken
                ' from the current inverse normals. A covariance of 0.5 with σ values of 1 and 2
                ' gives 0.25.
                txtOut.Text = txtOut.Text & vbCrLf & "Additive Constant " & FN(distancek, 7, 2) & " mm +/-" & FN(Sqrt(Normals(NX - 1, NX - 1)), 5, 2) & " mm " & vbCrLf & "Scale Factor " & FN(dismm, 9, 2) & " ppm +/-" & FN(Sqrt(Normals(NX, NX)), 5, 2) & " ppm Correlation between AC and SF " & FN(Normals(NX, NX - 1) / (Sqrt(Normals(NX, NX)) * Sqrt(Normals(NX - 1, NX - 1))), 5, 2) & vbCrLf
            End If
        Next
        ' The normal exit restores the cursor; the error path below does the same.
        lblStatus.Text = "Finished main Adjust"
        lblStatus.Refresh()
        Cursor = Cursors.Default
        Exit Sub
L0:
        ' ObsNo holds whatever the loop last set, so an error outside the observation loop reports
        ' the last observation, or 0 before the loop starts.
        MessageBox.Show("Error in ADJUST sub at observation line " & ObsNo)
        Cursor = Cursors.Default
        Exit Sub
    End Sub
End Class
