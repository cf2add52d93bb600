' Compares every observation with the value implied by the starting coordinates, as a check just
' before the least squares adjustment. A single loop walks the observations in order. For
' geometric types it first derives coordinate differences and horizontal and slope distances. It
' then branches on the type code to form the misclosure (arcseconds for angles, millimetres for
' lengths), divides the residual by the standard deviation, accumulates squared ratios overall and
' per type, writes a report row, and appends plot records to PlanLines. Orientation parameters for
' directions and plan bearings are seeded into the ByRef OAng/OFlag arrays, so the caller's
' adjustment starts from them.
Imports Microsoft.VisualBasic.DateAndTime
Partial Public Class frmFixit4
    Inherits Form

    ''' <summary>
    ''' Arrays are indexed from 1 by observation (iOb) or by point index (nFrom, nTo); OrgPt maps a
    ''' point index back to its user point number for printing. numPLines is incremented before each
    ''' write, so PlanLines must have room past the caller's current count.
    ''' </summary>
    Private Sub OMC(ByVal nObs As Int16, ByVal NX As Int16, ByVal OrgPt() As Int16, ByVal AtPt() As Int16, ByVal TargetPt() As Int16, ByVal BSPt() As Int16, ByVal ObType() As String, ByVal Ee() As Double, ByVal N() As Double, ByVal H() As Double, ByVal OBS() As Double, ByVal HtHid() As Double, ByVal HtHiM() As Double, ByVal SDev() As Double, ByRef OAng(,) As Double, ByRef OFlag(,) As Boolean, ByVal ArcN() As Int16, ByVal X() As Single, ByVal Y() As Single, ByVal EDMcard As Boolean, ByVal numPBg As Int16, ByRef numPLines As Integer, ByRef PlanLines() As String)
        'Does OMC calcs just before the Least Squares Adjustment
        Dim Maxvs As Single 'Max |v/s| as percentage
        Dim Maxvslin As Int16 'Obs nunber with max |v/s|
        ' atan(1) is pi/4, so R = pi/180 radians per degree; dividing a radian result by R gives
        ' degrees.
        Dim R As Double = Math.Atan(1) / 45
        Const R1 As Double = 6370100 'Earth radius in metres
        Dim vTPv As Double
        Dim VR, VHR, VSR, VAR As Double 'Temporary vTPv before adding to overall vTPv
        Dim VANG As Double 'Temporary vTPv for angles
        Dim VPBR As Double
        Dim VZR As Double 'Temporary vTPv before adding to overall vTPv
        Dim VRAD As Double 'vTPv for radius offsets
        Dim VHPP As Double 'Temporary v TPv for height point coords
        Dim AZ As Double 'Temfile horizontal and slope distances
        Dim HD As Double
        Dim dDir As Double 'Azimuth difference
        Dim OBm As Double
        Dim nFrom, nTo, nBSFrom As Int16 'Temfile from and to points and Backsight from point
        Dim dx, dy As Double 'Temfile change in coordinates, horizontal distance etc
        Dim dHt As Double
        Dim dBSx, dBSy, HD1 As Double
        Dim HTB, DH, DJ As Double
        Dim EC, DE As Double
        Dim JMR As Boolean
        Dim Vratio As Double 'used to compute v/s ratio
        Dim nObID As Int16 'Temfile for observation number
        Dim iOb As Int16 'Observation counter
        Dim OMCval As Double
        Dim VarFac As Double

        ' Any runtime error jumps to L0, which reports the observation counter reached rather than
        ' a source line.
        On Error GoTo L0

            Cursor = Cursors.WaitCursor

            ' Form controls are reset here; tip mirrors Checktip and later decides whether the
            ' longer explanatory tips are printed.
            lblVF.Text = vbNullString
            Checkee.Checked = False
            checkSpts.Checked = True
            checkFpts.Checked = False
            If Checktip.Checked = True Then
                tip = True
            End If
            If Checktip.Checked = False Then
                tip = False
            End If
            ' JMR stays False unless an EDM card is in use and 3D mode is selected, so the
            ' slope-distance reduction is only offered in that combination.
            If EDMcard = True And opt3D.Checked = True Then
                If MessageBox.Show("Apply JMR's correction for slope and elevation to distances?", "JMR Reduction", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
                    JMR = False
                Else
                    JMR = True
                End If
            End If

            txtOut.Text &= " " & vbNewLine & " RESIDUALS BEFORE ADJUSTMENT ie comparison with starting coordinates " & vbNewLine
            txtOut.Text &= " Redundancy numbers are not calculated here, to get them do an adjustment or run in SIM mode" & vbNewLine
            txtOut.Text &= " Residual v shown below is value calculated from coordinates minus observed value" & vbNewLine
            txtOut.Text &= " Starting values of orientation parameter makes the residual v for the first listed direction from at point (for each arc) = 0" & vbNewLine & vbNewLine
            If JMR = True Then txtOut.Text &= " Slope distance measurements have been corrected for slope and elevation (JMR formula)" & vbNewLine

            ' The fifth column holds the arc number, or the plan-bearing group when plan bearings
            ' (numPBg > 0) are present.
            If numPBg = 0 Then txtOut.Text &= "OBS  TYPE      FROM  TO  Arc  MEASUREMENT    STD DEV      v=c-o        v/s" & vbNewLine
            If numPBg > 0 Then txtOut.Text &= "OBS  TYPE      FROM  TO  Pln  MEASUREMENT    STD DEV      v=c-o        v/s" & vbNewLine

            ' VarFac collects the sum of (v/s)^2 over all observations, including the coordinate
            ' types that have no per-type subtotal.
            VarFac = 0
            For iOb = 1 To nObs
                lblStatus.Text = "Forming b for Obs: " & iOb
                lblStatus.Refresh()
                nFrom = AtPt(iOb)
                nTo = TargetPt(iOb)
                OBm = OBS(iOb)
                VRAD = SDev(iOb)
                nObID = ArcN(iOb)
                ' Coordinate observations (EPP, NPP, HPP) compare against one point directly, so
                ' the two-point geometry is skipped for them.
                If ObType(iOb) <> "EPP" And ObType(iOb) <> "NPP" And ObType(iOb) <> "HPP" Then '2D measurements 
                    dx = (Ee(nTo) - Ee(nFrom))
                    dy = (N(nTo) - N(nFrom))
                    ' dHt is the height difference plus the per-observation offset HtHid, and it
                    ' feeds both the slope distance and the zenith angle.
                    dHt = H(nTo) - H(nFrom) + HtHid(iOb)
                    ' HD and AZ hold squared horizontal and slope distances until the square roots
                    ' below; a zero is replaced by 1 first so the root gives 1 m. In 1D mode the
                    ' zero check is skipped.
                    HD = dx * dx + dy * dy
                    AZ = HD + dHt * dHt
                    If HD = 0 And opt1D.Checked = False Then
                        txtOut.Text &= "Two points have same starting coords. So horiz dist = 0, FIXIT will use 1m to avoid divide by 0 for partials. Improve your starting coords." & vbNewLine
                        If tip = True Then
                            txtOut.Text &= "Tip: If two points have same approximate coordinates they will cause a calculated distance between the points to be zero. " & vbNewLine & " When calculating partial derivatives we often divide by the distance between two points. So program has assumed the" & vbNewLine & " distance between the points is 1m. Improve your approx coords." & vbNewLine
                        End If
                        HD = 1
                    End If
                    If AZ = 0 And opt1D.Checked = False Then
                        txtOut.Text &= "Two points have same starting coords. So slope dist = 0, FIXIT will use 1m to avoid divide by 0 for partials. Improve your starting coords." & vbNewLine
                        AZ = 1
                    End If
                    HD = Math.Sqrt(HD)
                    AZ = Math.Sqrt(AZ)
                End If
                'get vSDev and OMC
                If ObType(iOb) = "DIR" Or ObType(iOb) = "AZI" Or ObType(iOb) = "PBG" Then
                    ' The first direction met for each arc and at-point sets the orientation to
                    ' computed bearing minus observed, so that direction's OMC is exactly zero.
                    ' E.g. computed 50 deg, observed 10 deg gives OAng = 40; a later direction
                    ' observed 100 deg with computed 141 deg gives OMC = (100 - 101) * 3600 =
                    ' -3600 sec.
                    If ObType(iOb) = "DIR" And OFlag(nObID, nFrom) = False Then
                        OAng(nObID, nFrom) = atan2d(dx, dy) - OBm
                        ' Orientation is kept in (-180, 180].
                        If OAng(nObID, nFrom) > 180 Then OAng(nObID, nFrom) = OAng(nObID, nFrom) - 360
                        If OAng(nObID, nFrom) <= -180 Then OAng(nObID, nFrom) = OAng(nObID, nFrom) + 360
                        OFlag(nObID, nFrom) = True
                    End If
                    ' Plan bearings share one orientation per group, stored in column 1 regardless
                    ' of the at point.
                    If ObType(iOb) = "PBG" And OFlag(nObID, 1) = False Then
                        OAng(nObID, 1) = atan2d(dx, dy) - OBm
                        If OAng(nObID, 1) > 180 Then OAng(nObID, 1) = OAng(nObID, 1) - 360
                        If OAng(nObID, 1) <= -180 Then OAng(nObID, 1) = OAng(nObID, 1) + 360
                        OFlag(nObID, 1) = True
                    End If
                    ' OMC is observed minus computed in arcseconds; the printed residual v is its
                    ' negative (computed minus observed).
                    If ObType(iOb) = "DIR" Then OMCval = (OBm - (atan2d(dx, dy) - OAng(nObID, nFrom))) * 3600
                    If ObType(iOb) = "AZI" Then OMCval = (OBm - atan2d(dx, dy)) * 3600
                    If ObType(iOb) = "PBG" Then OMCval = (OBm - (atan2d(dx, dy) - OAng(nObID, 1))) * 3600
                    ' 648000 sec is 180 deg and 1296000 sec is 360 deg, so OMC is wrapped into
                    ' (-180, 180] deg. E.g. observed 359.99 deg against computed 0.01 deg gives
                    ' 1295928 sec, which becomes -72 sec.
                    If OMCval > 648000 Then OMCval -= 1296000
                    If OMCval <= -648000 Then OMCval += 1296000
                    ' Vratio is v/s, the residual in units of its standard deviation; SDev must be
                    ' non-zero and in seconds here.
                    Vratio = -OMCval / VRAD ' This value is the residual (written as OMC) divided by the standard deviation
                    If ObType(iOb) = "DIR" Then
                        VR = VR + Vratio * Vratio 'This value is added to the var fac number that is printed out
                        numPLines += 1
                        ' Directions are drawn as an L0 line from the at point to one third of the
                        ' way to the target, followed by an arrowhead.
                        PlanLines(numPLines) = "L0 " & FN(X(nFrom), 10, 3) & FN(Y(nFrom), 10, 3) & FN((2 * X(nFrom) + X(nTo)) / 3, 10, 3) & FN((2 * Y(nFrom) + Y(nTo)) / 3, 10, 3)
                        Call plotarrow(X(nFrom), Y(nFrom), (2 * X(nFrom) + X(nTo)) / 3, (2 * Y(nFrom) + Y(nTo)) / 3, numPLines, PlanLines)
                    End If
                    If ObType(iOb) = "PBG" Then
                        VPBR = VPBR + Vratio * Vratio
                        numPLines += 1
                        ' Plan bearings draw the full line between the two points.
                        PlanLines(numPLines) = "L0 " & FN(X(nFrom), 10, 3) & FN(Y(nFrom), 10, 3) & FN(X(nTo), 10, 3) & FN(Y(nTo), 10, 3) & vbNullString
                    End If
                    If ObType(iOb) = "AZI" Then
                        VAR = VAR + Vratio * Vratio
                        numPLines += 1
                        PlanLines(numPLines) = "L3 " & FN(X(nFrom), 10, 3) & FN(Y(nFrom), 10, 3) & FN((X(nFrom) + X(nTo)) / 2, 10, 3) & FN((Y(nFrom) + Y(nTo)) / 2, 10, 3) & vbNullString
                    End If
                    If ObType(iOb) = "DIR" Then
                        ' The display unit is picked by size: below 0.1 sec no unit is printed,
                        ' below 3600 sec it is in seconds, otherwise in degrees, so an OMC of 7200
                        ' sec prints as -2.0 DEG.
                        If Math.Abs(OMCval) < 0.1 Then
                            txtOut.Text &= FN(iOb, 3, 0) & " Direction " & FN(OrgPt(nFrom), 5, 0) & FN(OrgPt(nTo), 5, 0) & FN(nObID, 5, 0) & " " & dms(OBm, 1) & FN(VRAD, 9, 1) & "sec" & FN(-OMCval, 9, 1) & " " & FN(Vratio, 9, 1) & vbNewLine
                        Else
                            If Math.Abs(OMCval) < 3600 Then
                                txtOut.Text &= FN(iOb, 3, 0) & " Direction " & FN(OrgPt(nFrom), 5, 0) & FN(OrgPt(nTo), 5, 0) & FN(nObID, 5, 0) & " " & dms(OBm, 1) & FN(VRAD, 9, 1) & "sec" & FN(-OMCval, 9, 1) & "sec" & FN(Vratio, 9, 1) & vbNewLine
                            Else
                                txtOut.Text &= FN(iOb, 3, 0) & " Direction " & FN(OrgPt(nFrom), 5, 0) & FN(OrgPt(nTo), 5, 0) & FN(nObID, 5, 0) & " " & dms(OBm, 1) & FN(VRAD, 9, 1) & "sec" & FN(-OMCval / 3600, 9, 1) & "DEG" & FN(Vratio, 9, 1) & vbNewLine
                            End If

                        End If
                    End If
                    If ObType(iOb) = "PBG" Then
                        txtOut.Text &= FN(iOb, 3, 0) & " Plan Brg  " & FN(OrgPt(nFrom), 5, 0) & FN(OrgPt(nTo), 5, 0) & FN(nObID, 5, 0) & " " & dms(OBm, 1) & FN(VRAD, 9, 1) & "sec" & FN(-OMCval, 9, 1) & "sec" & FN(Vratio, 9, 1) & vbNewLine
                    End If
                    If ObType(iOb) = "AZI" Then
                        txtOut.Text &= FN(iOb, 3, 0) & " Azimuth   " & FN(OrgPt(nFrom), 5, 0) & FN(OrgPt(nTo), 5, 0) & "      " & dms(OBm, 1) & FN(VRAD, 9, 1) & "sec" & FN(-OMCval, 9, 1) & "sec" & FN(Vratio, 9, 1) & vbNewLine
                    End If
                    ' Angular observations beyond 3.5 sigma get an extra L4 line over the first
                    ' third of the sight.
                    If Math.Abs(Vratio) > 3.5 Then 'Puts in arrow if result more than 3.5 sigma
                        numPLines += 1
                        PlanLines(numPLines) = "L4 " & FN(X(nFrom), 10, 3) & FN(Y(nFrom), 10, 3) & FN((2 * X(nFrom) + X(nTo)) / 3, 10, 3) & FN((2 * Y(nFrom) + Y(nTo)) / 3, 10, 3) & vbNullString
                    End If
                End If
                If ObType(iOb) = "ANG" Then 'If observed angle, add in observed angle minus initial computed angle
                    ' Angles are measured from the backsight BSPt clockwise to the target; the
                    ' backsight distance guard only prevents a zero, since HD1 is not used
                    ' further.
                    nBSFrom = BSPt(iOb)
                    dBSx = (Ee(nBSFrom) - Ee(nFrom))
                    dBSy = (N(nBSFrom) - N(nFrom))
                    HD1 = dBSx * dBSx + dBSy * dBSy
                    If HD1 = 0 Then HD1 = 1
                    ' Bearing to target minus bearing to backsight, raised by 360 when negative so
                    ' it lies in [0, 360) like the observed angle.
                    dDir = atan2d(dx, dy) - atan2d(dBSx, dBSy)
                    If dDir < 0 Then dDir = dDir + 360
                    OMCval = (OBm - dDir) * 3600 'convRt into seconds 
                    If OMCval > 648000 Then OMCval -= 1296000
                    If OMCval <= -648000 Then OMCval += 1296000
                    Vratio = -OMCval / VRAD
                    VANG = VANG + Vratio * Vratio
                    txtOut.Text &= FN(iOb, 3, 0) & " Angle     " & FN(OrgPt(nBSFrom), 5, 0) & FN(OrgPt(nFrom), 5, 0) & FN(OrgPt(nTo), 5, 0) & " " & dms(OBm, 1) & FN(VRAD, 9, 1) & "sec" & FN(-OMCval, 9, 1) & "sec" & FN(Vratio, 9, 1) & vbNewLine
                End If
                If ObType(iOb) = "H D" Then
                    ' Horizontal distance misclosure in mm. With an EDM card the computed distance
                    ' is reduced by a constant EC/1000 m and a scale term HD*DE/1e6 before
                    ' comparing.
                    OMCval = (OBm - HD) * 1000
                    If EDMcard = True Then OMCval = (OBm - (HD - EC / 1000 - HD * DE / 1000000)) * 1000
                    Vratio = -OMCval / VRAD
                    VHR = VHR + Vratio * Vratio
                    numPLines += 1
                    PlanLines(numPLines) = "L1 " & FN(X(nFrom), 10, 3) & FN(Y(nFrom), 10, 3) & FN(X(nTo), 10, 3) & FN(Y(nTo), 10, 3) & vbNullString
                    txtOut.Text &= FN(iOb, 3, 0) & " H Distance" & FN(OrgPt(nFrom), 5, 0) & FN(OrgPt(nTo), 5, 0) & FN(OBm, 17, 4) & FN(VRAD, 9, 1) & "mm " & FN(-OMCval, 9, 1) & " mm" & FN(Vratio, 9, 1) & vbNewLine
                    If Math.Abs(Vratio) > 3.5 Then 'Puts in arrow if result more than 3.5 sigma
                        numPLines += 1
                        ' Distance outliers are marked on the middle third of the line, from one
                        ' third to two thirds along.
                        PlanLines(numPLines) = "L4 " & FN((2 * X(nFrom) + X(nTo)) / 3, 10, 3) & FN((2 * Y(nFrom) + Y(nTo)) / 3, 10, 3) & FN((2 * X(nTo) + X(nFrom)) / 3, 10, 3) & FN((2 * Y(nTo) + Y(nFrom)) / 3, 10, 3) & vbNullString
                    End If
                End If
                If ObType(iOb) = "HEI" Then
                    ' Height difference misclosure is in mm for v/s, but the printed residual is
                    ' divided back to metres.
                    OMCval = (OBm - dHt) * 1000
                    Vratio = -OMCval / VRAD
                    VHPP = VHPP + Vratio * Vratio
                    numPLines += 1
                    PlanLines(numPLines) = "L6 " & FN(X(nFrom), 10, 3) & FN(Y(nFrom), 10, 3) & FN(X(nTo), 10, 3) & FN(Y(nTo), 10, 3) & vbNullString
                    txtOut.Text &= FN(iOb, 3, 0) & " Height Df " & FN(OrgPt(nFrom), 5, 0) & FN(OrgPt(nTo), 5, 0) & FN(OBm, 17, 4) & FN(VRAD, 9, 1) & "mm " & FN(-OMCval / 1000, 9, 1) & " m " & FN(Vratio, 9, 1) & vbNewLine
                    If Math.Abs(Vratio) > 3.5 Then 'Puts in arrow if result more than 3.5 sigma
                        numPLines += 1
                        PlanLines(numPLines) = "L4 " & FN((2 * X(nFrom) + X(nTo)) / 3, 10, 3) & FN((2 * Y(nFrom) + Y(nTo)) / 3, 10, 3) & FN((2 * X(nTo) + X(nFrom)) / 3, 10, 3) & FN((2 * Y(nTo) + Y(nFrom)) / 3, 10, 3) & vbNullString
                    End If
                End If
                If ObType(iOb) = "S D" Then
                    ' Slope distance compares with the 3D length AZ, including the height offset
                    ' in dHt.
                    OMCval = (OBm - AZ) * 1000
                    If EDMcard = True Then OMCval = (OBm - (AZ - EC / 1000 - AZ * DE / 1000000)) * 1000
                    If JMR = True Then
                        ' HTB is the mean height of the two points plus the HtHiM offset, used for
                        ' the elevation term.
                        HTB = HtHiM(iOb) + (H(nTo) + H(nFrom)) / 2
                        ' Series reduction of slope to horizontal: -dh^2/(2S) - dh^4/(8S^3) -
                        ' dh^6/(16S^5). For S = 100, dh = 10 it gives about -0.50126, leaving
                        ' 99.49874, which matches sqrt(100^2 - 10^2).
                        DH = -(dHt * dHt) / (2 * OBm) - Math.Pow(dHt, 4) / (8 * Math.Pow(OBm, 3)) - Math.Pow(dHt, 6) / (16 * Math.Pow(OBm, 5)) 'horizontal distance to be added from JMR formula
                        DJ = -HTB / R1 * (DH + OBm) ' elevation correction can be added onto observed distance
                        ' OBm is replaced by the reduced horizontal value, scaled by point 1's
                        ' height over R1, so the printed measurement and the misclosure both use
                        ' it, now compared with HD rather than AZ.
                        OBm = (OBm + DH + DJ) * (1 + H(1) / R1)
                        OMCval = (OBm - (HD - EC / 1000 - HD * DE / 1000000)) * 1000
                    End If
                    Vratio = -OMCval / VRAD
                    VSR = VSR + Vratio * Vratio
                    numPLines += 1
                    PlanLines(numPLines) = "L1 " & FN(X(nFrom), 10, 3) & FN(Y(nFrom), 10, 3) & FN(X(nTo), 10, 3) & FN(Y(nTo), 10, 3) & vbNullString
                    ' submm selects six decimals for the printed slope distance instead of four.
                    If submm = True Then
                        txtOut.Text &= FN(iOb, 3, 0) & " S Distance" & FN(OrgPt(nFrom), 5, 0) & FN(OrgPt(nTo), 5, 0) & FN(OBm, 17, 6) & FN(VRAD, 9, 1) & "mm " & FN(-OMCval, 9, 1) & " mm" & FN(Vratio, 9, 1) & vbNewLine
                    Else
                        txtOut.Text &= FN(iOb, 3, 0) & " S Distance" & FN(OrgPt(nFrom), 5, 0) & FN(OrgPt(nTo), 5, 0) & FN(OBm, 17, 4) & FN(VRAD, 9, 1) & "mm " & FN(-OMCval, 9, 1) & " mm" & FN(Vratio, 9, 1) & vbNewLine
                    End If
                    If Math.Abs(Vratio) > 3.5 Then 'Puts in arrow if result more than 3.5 sigma
                        numPLines += 1
                        PlanLines(numPLines) = "L4 " & FN((2 * X(nFrom) + X(nTo)) / 3, 10, 3) & FN((2 * Y(nFrom) + Y(nTo)) / 3, 10, 3) & FN((2 * X(nTo) + X(nFrom)) / 3, 10, 3) & FN((2 * Y(nTo) + Y(nFrom)) / 3, 10, 3) & vbNullString
                    End If
                End If
                If ObType(iOb) = "ZA " Then
                    ' A zenith angle above 180 deg is folded to 360 - OBm so it can be compared
                    ' with the computed value in 0..180.
                    If OBm > 180 Then
                        OBm = 360 - OBm
                    End If
                    ' Computed zenith is acos(dHt/AZ) in degrees; level sights (dHt = 0) give 90
                    ' deg.
                    OMCval = (OBm - acos(dHt / AZ) / R) * 3600
                    If OMCval > 648000 Then OMCval -= 1296000
                    If OMCval <= -648000 Then OMCval += 1296000
                    Vratio = -OMCval / VRAD
                    VZR = VZR + Vratio * Vratio
                    numPLines += 1
                    PlanLines(numPLines) = "L5 " & FN(X(nFrom), 10, 3) & FN(Y(nFrom), 10, 3) & FN((2 * X(nFrom) + X(nTo)) / 3, 10, 3) & FN((2 * Y(nFrom) + Y(nTo)) / 3, 10, 3) & vbNullString
                    txtOut.Text &= FN(iOb, 3, 0) & " ZA        " & FN(OrgPt(nFrom), 5, 0) & FN(OrgPt(nTo), 5, 0) & "      " & dms(OBm, 1) & FN(VRAD, 9, 1) & "sec" & FN(-OMCval, 9, 1) & "sec" & FN(Vratio, 9, 1) & vbNewLine
                    If Math.Abs(Vratio) > 3.5 Then 'Puts in arrow if result more than 3.5 sigma
                        numPLines += 1
                        PlanLines(numPLines) = "L4 " & FN(X(nFrom), 10, 3) & FN(Y(nFrom), 10, 3) & FN((2 * X(nFrom) + X(nTo)) / 3, 10, 3) & FN((2 * Y(nFrom) + Y(nTo)) / 3, 10, 3) & vbNullString
                    End If
                End If
                If ObType(iOb) = "EPP" Then 'If observed original Ehat coord.
                    ' Coordinate observations compare the observed value with the point's current
                    ' starting coordinate, in mm.
                    OMCval = (OBm - Ee(nFrom)) * 1000
                    Vratio = -OMCval / VRAD
                    txtOut.Text &= FN(iOb, 3, 0) & " EPP " & FN(OrgPt(nFrom), 5, 0) & FN(OBm, 21, 4) & FN(VRAD, 9, 1) & "mm" & FN(-OMCval, 9, 1) & "mm " & FN(Vratio, 9, 1) & vbNewLine
                End If
                If ObType(iOb) = "NPP" Then 'If observed original Nhat coord.
                    OMCval = (OBm - N(nFrom)) * 1000
                    Vratio = -OMCval / VRAD
                    txtOut.Text &= FN(iOb, 3, 0) & " NPP " & FN(OrgPt(nFrom), 5, 0) & FN(OBm, 21, 4) & FN(VRAD, 9, 1) & "mm" & FN(-OMCval, 9, 1) & "mm " & FN(Vratio, 9, 1) & vbNewLine
                End If
                If ObType(iOb) = "HPP" Then 'If observed original H coord.
                    OMCval = (OBm - H(nFrom)) * 1000
                    Vratio = -OMCval / VRAD
                    txtOut.Text &= FN(iOb, 3, 0) & " HPP " & FN(OrgPt(nFrom), 5, 0) & FN(OBm, 21, 4) & FN(VRAD, 9, 1) & "mm" & FN(-OMCval, 9, 1) & "mm " & FN(Vratio, 9, 1) & vbNewLine
                End If
                ' The ratio left by whichever branch ran is squared into the overall sum.
                VarFac = VarFac + Vratio * Vratio 'Variance factor being acummulated
                ' Maxvslin remembers the observation with the largest |v/s| for the summary line.
                If Math.Abs(Vratio) > Maxvs Then 'Get maximum |v/s|
                    Maxvs = CSng(Math.Abs(Vratio))
                    Maxvslin = iOb
                End If
            Next 'next observation type

            ' The variance factor equivalent is the sum of squares over the redundancy n - u; e.g.
            ' VarFac 24 with 30 observations and 18 unknowns gives 2.00. With no redundancy it is
            ' set to 0 and a message is shown instead.
            If nObs - NX > 0 Then
                vTPv = VarFac / (nObs - NX)
                txtOut.Text &= " " & vbNewLine
                txtOut.Text &= "Before LS adjustment the equivalent of a Variance Factor is" & FN(vTPv, 10, 2) & " [The vTPv is " & FormatNumber(VarFac, 3) & "  and n-u =" & FN(nObs - NX, 4, 0) & "]" & vbNewLine
            Else
                MessageBox.Show("No variance factor because no redundancy in adjustment")
                vTPv = 0
            End If

            ' The per-type subtotals are printed only when chkDump is ticked, to show which
            ' observation type dominates the sum.
            If chkDump.Checked = True Then
                txtOut.Text &= " dir vtpv " & FN(VR, 10, 1) & vbNewLine
                txtOut.Text &= " pbg vtpv " & FN(VPBR, 10, 1) & vbNewLine
                txtOut.Text &= "H dis vtpv " & FN(VHR, 10, 1) & vbNewLine
                txtOut.Text &= "S dis vtpv " & FN(VSR, 10, 1) & vbNewLine
                txtOut.Text &= " azi vtpv " & FN(VAR, 10, 1) & vbNewLine
                txtOut.Text &= " ang vtpv " & FN(VANG, 10, 1) & vbNewLine
                txtOut.Text &= " hei vtpv " & FN(VHPP, 10, 1) & vbNewLine
                txtOut.Text &= " za vtpv " & FN(VZR, 10, 1) & vbNewLine
            End If
            txtOut.Text &= " " & vbNewLine
            ' Angular types print the measurement in degree-minute-second form; the rest print the
            ' raw value.
            If ObType(Maxvslin) = "ZA " Or ObType(Maxvslin) = "DIR" Or ObType(Maxvslin) = "AZI" Or ObType(Maxvslin) = "PBG" Or ObType(Maxvslin) = "ANG" Then
                txtOut.Text &= "The max |v/s| of " & FormatNumber(Maxvs, 1) & " is in observation number " & Maxvslin & ": " & ObType(Maxvslin) & " from " & OrgPt(AtPt(Maxvslin)) & " to " & OrgPt(TargetPt(Maxvslin)) & " " & dms(OBS(Maxvslin), 1) & vbNewLine
            Else
                txtOut.Text &= "The max |v/s| of " & FormatNumber(Maxvs, 1) & " is in observation number " & Maxvslin & ": " & ObType(Maxvslin) & " from " & OrgPt(AtPt(Maxvslin)) & " to " & OrgPt(TargetPt(Maxvslin)) & " " & OBS(Maxvslin) & vbNewLine
            End If
            lblStatus.Text = "Finished OMC calcs"
            lblStatus.Refresh()
            ' The wait cursor set at the start is restored on both the normal and the error exit.
            Cursor = Cursors.Default
            Exit Sub

L0:
            MessageBox.Show("Error in OMC sub at line " & iOb)
            Cursor = Cursors.Default

    End Sub


End Class
