Partial Public Class frmFixit4
    Inherits System.Windows.Forms.Form


    Private Sub picPlan_MouseLeave(sender As Object, e As System.EventArgs) Handles picPlan.MouseLeave
        lblCursor.Text = "Cursor Coordinates: E ="
        lblCursorN.Text = "N ="
    End Sub

    Private Sub picPlan_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles picPlan.MouseMove
        ' sfpixperm times the zoom in txtsf converts metres to pixels, and txtsf must hold a
        ' number. Screen Y grows downward, so N is taken from MaxN at the top edge. With MinE
        ' 1000, sfpixperm 2, zoom 1 and X = 100, E = 1050.
        If sfpixperm <> 0 Then lblCursor.Text = "Cursor Coordinates: E =" & FN(MinE + e.X / (sfpixperm * CSng(txtsf.Text)), 7, 0)
        If sfpixperm <> 0 Then lblCursorN.Text = "N =" & FN(MaxN - e.Y / (sfpixperm * CSng(txtsf.Text)), 7, 0)

    End Sub

    ''' <summary>
    ''' In-place Gauss-Jordan inversion on 1-based indices, with row and column 0 unused. The
    ''' caller's matrix is overwritten by its inverse. There are no row swaps, so every diagonal
    ''' pivot must be nonzero when it is reached.
    ''' </summary>
    Private Sub INVERT(ByRef NORM(,) As Double, ByVal N As Short)
        ' INVERSION OF SYMMETRIC POSITIVE DIFINITE MATRIX
        ' NORM  : Normals matrix to be inverted
        ' N     : Order of matrix  (ie it is N x N)
        Dim I As Integer
        Dim J As Integer
        Dim K As Integer
        Dim temp As Double
        On Error GoTo ERRORINVERT
        For K = 1 To N
            temp = NORM(K, K)
            ' A zero pivot means the normals are singular: a datum not held fixed, or a point
            ' short of observations.
            If temp = 0 Then
                MessageBox.Show("Error in Inversion of Normals matrix" & vbCrLf & "Check enough parameters are held fixed" & vbCrLf & "Check there are enough obs to each point." & vbCrLf & "Perhaps try 0 iterations to compare obs with approx coords" & vbCrLf & "Other options to consider are EIGEN and L1R" & vbCrLf & "Good luck", "FIXIT4 about to CRASH!", MessageBoxButtons.OK, MessageBoxIcon.Error)
                If StaffV Then MsgBox("Diagonal = 0 during INVERT, I = " & K & vbCrLf & "Consider add a line to input file: NOISE 9.0D-11")
            End If
            ' The diagonal is set to 1 before the column is divided, so it ends up holding
            ' 1/pivot, the inverse element.
            NORM(K, K) = 1
            For I = 1 To N
                NORM(I, K) = NORM(I, K) / temp
            Next I
            For J = 1 To N
                If K <> J Then
                    temp = NORM(K, J)
                    ' Zeroed before the update so this cell ends as -temp/pivot, its inverse
                    ' value.
                    NORM(K, J) = 0
                    For I = 1 To N
                        NORM(I, J) = NORM(I, J) - NORM(I, K) * temp
                    Next I
                End If
            Next J
        Next K
        Exit Sub

ERRORINVERT:    '********** Change for repeat points *******************
        MessageBox.Show("Check your input file", "Error in Inversion of N", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    Private Function atan2d(ByVal DE As Double, ByVal DN As Double) As Double
        ' Atan(1) is pi/4, so rad is 180/pi.
        Dim rad As Double = 45 / Math.Atan(1)
        Dim A, B As Double
        ' Gives a whole-circle bearing, clockwise from north, from 0 to under 360. DE = -1, DN = 1
        ' gives 315. DE = 0 with DN < 0 gives 180. DE = DN = 0 gives 0.
        If DN <> 0 Then A = Math.Atan(Math.Abs(DE) / Math.Abs(DN)) * rad           'A is in degrees
        If DE >= 0 And DN > 0 Then B = A                                           'Quadrant 1
        If DE >= 0 And DN < 0 Then B = 180 - A                                     'quad 2
        If DE < 0 And DN < 0 Then B = 180 + A                                      'Q3
        If DE < 0 And DN > 0 Then B = 360 - A                                      'Q4
        If DN = 0 And DE > 0 Then B = 90
        If DN = 0 And DE < 0 Then B = 270
        atan2d = B                                                                'atan2D is in degrees
    End Function

    ''' <summary>
    ''' Builds a custom .NET format string, then left-pads with spaces to width. Width 11 with 6
    ''' places gives "###0.000000". The value is rounded to places by ToString.
    ''' </summary>
    Private Function FN(ByVal value As Double, ByVal width As Short, ByVal places As Short) As String
        Dim i As Short
        Dim temp As String
        If width < places + 1 Then
            MessageBox.Show("Error in FN, not enough width")
        End If
        FN = ""
        For i = 1 To width
            If i < width - places - 1 Then FN = FN & "#"
            If i = width - places - 1 Then FN = FN & "0"
            If i = width - places Then FN = FN & "."
            If i > width - places Then FN = FN & "0"
        Next
        temp = value.ToString(FN)

        If Len(temp) < width Then
            For i = 1 To width - places
                If Len(temp) < width Then temp = " " & temp
            Next
        End If
        Return temp
    End Function

    Private Function dms(ByVal brg As Double, ByVal places As Short) As String
        'function dms gives a string showing deg min sec of angle brg (decimal degrees)
        'assume brg cannot be negative
        'places is the number of decimal places for seconds of arc
        Dim t As String = ""
        Dim deg As Short
        Dim min As Short
        Dim sec As Double
        dms = t
        If brg >= 0 Then
            sec = 3600 * brg
            deg = Fix(brg)
            min = Fix(brg * 60 - Fix(brg) * 60)
            sec = ((brg * 60) - Fix(brg) * 60 - min) * 60
            ' Seconds that would print as 60 at the given places are carried into minutes, and
            ' minutes into degrees below.
            If Math.Round(sec, places) >= 60 Then
                If StaffV Then MessageBox.Show("Found a secs = 60 in dms " & brg & vbCrLf & " deg " & deg & " min " & min & " secs " & sec)
                sec = 0
                min = min + 1
            End If
            If min = 60 Then
                If StaffV Then MessageBox.Show("Found a min = 60 in dms " & brg)
                min = 0
                deg = deg + 1
            End If
            t = FN(deg, 3, 0) & FN(min, 3, 0) & FN(sec, 4 + places, places)
            ' Column 5 is the tens of minutes and column 8 the tens of seconds. A blank there
            ' becomes 0, so 5 minutes reads 05.
            If Mid(t, 5, 1) = " " Then Mid(t, 5, 1) = "0"
            If Mid(t, 8, 1) = " " Then Mid(t, 8, 1) = "0"
            dms = t
        End If

        ' brg is ByVal, so taking Abs and restoring it does not touch the caller's value.
        If brg < 0 Then
            brg = Math.Abs(brg)
            sec = 3600 * brg ' this should never be used in MSB
            deg = Fix(brg)
            min = Fix(brg * 60 - deg * 60)
            sec = ((brg * 60) - deg * 60 - min) * 60
            If Math.Round(sec, places) >= 60 Then
                If StaffV Then MessageBox.Show("Found a secs = 60 in dms, neg brg")
                sec = 0
                min = min + 1
            End If
            If min = 60 Then
                If StaffV Then MessageBox.Show("Found a min = 60 in dms, neg brg")
                min = 0
                deg = deg + 1
            End If
            brg = -brg
            t = "-" & FN(deg, 3, 0) & FN(min, 3, 0) & FN(sec, 4 + places, places)
            ' The leading "-" moves the tens columns of minutes and seconds one place right.
            If Mid(t, 6, 1) = " " Then Mid(t, 6, 1) = "0"
            If Mid(t, 9, 1) = " " Then Mid(t, 9, 1) = "0"
            dms = t
        End If
    End Function

    ''' <summary>
    ''' Linear search that returns the index into OrgPt, or 0 if Num is absent. With duplicates the
    ''' last match wins. The warning is shown only while WarnedIntN is still False.
    ''' </summary>
    Private Function IntN(ByVal OrgPt() As Short, ByVal Num As Short, ByVal NPT As Short) As Short
        ' Converts point Name as text to cardinal number through OrgPt() array
        Dim i As Short
        Dim temp As Short
        temp = 0
        For i = 1 To NPT
            If Num = OrgPt(i) Then temp = i
        Next
        If temp = 0 And Not WarnedIntN Then    ' we cannot find the point
            MessageBox.Show("Cannot find point " & Num & " are there coordinates for it?" & vbCrLf & vbCrLf & "Check the input file for similar errors in other lines", "Check input file")
            WarnedIntN = True
        End If
        Return temp
    End Function


    Private Function acos(ByVal X As Double) As Double
        ' Uses acos(x) = atan(-x / sqrt(1 - x^2)) + pi/2, in radians. At x = 1 the Double division
        ' gives -Infinity and the result is 0; at x = -1 it is pi. Outside [-1, 1] the square root
        ' yields NaN.
        acos = Math.Atan(-X / Math.Sqrt(-X * X + 1)) + 2 * Math.Atan(1)
    End Function

    ''' <summary>
    ''' Returns r = 1 - a Qxx a' for one observation. Aind maps local unknowns 1..8 to rows of Qxx.
    ''' An Aind entry of 0 leaves that unknown out of the product.
    ''' </summary>
    Private Function RNUMC(ByVal Qxx(,) As Double, ByVal Asub() As Double, ByVal Aind() As Short) As Double
        ' Procedure RNUM calculates r multiplying Asub  by Qxx on Right-hand side

        ' Qxx(,)      Qxx matrix of Folks 8.05.02
        ' Asub()      Vector A of Folks 8.05.09
        ' Aind()      Index for Qxx & Asub

        Const NN As Integer = 9      'Max Number of ObsEqns per pointhte
        Const NNN As Integer = 8      'Max Number of Unknowns per pointhte
        Dim I, J As Integer
        Dim dum As Double
        Dim M(NN) As Double
        For I = 1 To NNN
            dum = 0
            For J = 1 To NNN
                If Aind(I) > 0 And Aind(J) > 0 Then
                    dum = dum + Qxx(Aind(I), Aind(J)) * Asub(J)

                End If

            Next J
            M(I) = dum
        Next I
        dum = 0
        For J = 1 To NNN
            dum = dum + Asub(J) * M(J)
        Next J
        RNUMC = 1 - dum
    End Function

    Private Function VFuplim(ByVal NU As Short) As Double
        'VFuplim gets the upper limit on the one-tail 5% T for NU degrees of freedom
        'for use in the Variance Factor test which uses normalized residuals
        'this is a complex function because of the sticky data from the
        'Rothamsted Experimental Station (During the 1920's when stats expert Student worked there)
        VFuplim = 0
        ' Select Case takes the first matching case. NU below 2, zero and negative included, gives
        ' 5.
        Select Case NU
            Case Is < 2
                VFuplim = 5
            Case Is = 2
                VFuplim = 3.7
            Case Is = 3
                VFuplim = 3.1
            Case Is = 4
                VFuplim = 2.8
            Case Is = 5
                VFuplim = 2.6
            Case Is = 6
                VFuplim = 2.4
            Case Is = 7
                VFuplim = 2.3
            Case Is = 8
                VFuplim = 2.2
            Case Is = 9
                VFuplim = 2.1
            Case 10 To 11
                VFuplim = 2.0
            Case 12 To 14
                VFuplim = 1.9
            Case 15 To 18
                VFuplim = 1.8
            Case 19 To 23
                VFuplim = 1.7
            Case 24 To 31
                VFuplim = 1.6
            Case 32 To 45
                VFuplim = 1.5
            Case 46 To 72
                VFuplim = 1.4
            Case 73 To 137
                VFuplim = 1.3
            Case 138 To 365
                VFuplim = 1.2
            Case Is > 365
                VFuplim = 1.1
        End Select
    End Function

    Private Function VFlowlim(ByVal NU As Short) As Double
        'VFlowlim gets the lower limit on the one-tail 5% T for NU degrees of freedom
        'for use in the Variance Factor test which uses normalized residuals
        'this is a complex function because of the sticky data from the
        'Rothamsted Experimental Station (During the 1920's when stats expert Student worked there)
        VFlowlim = 0
        Select Case NU
            Case Is < 2
                VFlowlim = 0  'we should never reject if NU=1
            Case Is = 2
                VFlowlim = 0.03
            Case 3 To 4
                VFlowlim = 0.1
            Case 5 To 7
                VFlowlim = 0.2
            Case 8 To 11
                VFlowlim = 0.3
            Case 12 To 17
                VFlowlim = 0.4
            Case 18 To 28
                VFlowlim = 0.5
            Case 29 To 50
                VFlowlim = 0.6
            Case 51 To 106
                VFlowlim = 0.7
            Case 107 To 315
                VFlowlim = 0.8
            Case Is > 315
                VFlowlim = 0.9
        End Select
    End Function

    Private Function PopeTau(ByVal N As Short, ByVal R As Short) As Double
        'PopeTau gets Pope's tau critical value for the largest |v/sv| at an overall 5% level
        'for N observations and R degrees of freedom: two-tailed at 0.05/N per observation
        If R <= 1 Then Return 1
        Dim T As Double = MathNet.Numerics.Distributions.StudentT.InvCDF(0, 1, R - 1, 1 - 0.05 / N / 2)
        PopeTau = T * Math.Sqrt(R) / Math.Sqrt(R - 1 + T * T)
    End Function

    Private Function Fvalue1(ByVal NU As Short) As Double
        'Fvalue1 gets the required value of F .05 given NU degrees of freedom
        'for use in Variance Factor estimation in MSB
        'this is a complex function because of the sticky data from the
        'Rothamsted Experimental Station (During the 1920's when stats expert Student worked there)
        Fvalue1 = 0
        ' NU 1 to 10 are read straight from the table. Above 10 the result is linearly
        ' interpolated between table nodes. NU = 11 gives 2.2281 - 0.0677/3 = 2.2055. Shared
        ' endpoints such as 13 match the lower range first, which already yields the node value.
        ' NU of 0 or less returns 0.
        Select Case NU
            Case 1
                Fvalue1 = 12.7062
            Case 2
                Fvalue1 = 4.3027
            Case 3
                Fvalue1 = 3.1824
            Case 4
                Fvalue1 = 2.7764
            Case 5
                Fvalue1 = 2.5706
            Case 6
                Fvalue1 = 2.4469
            Case 7
                Fvalue1 = 2.3646
            Case 8
                Fvalue1 = 2.306
            Case 9
                Fvalue1 = 2.2622
            Case 10
                Fvalue1 = 2.2281
            Case 10 To 13
                Fvalue1 = 2.2281 - (2.2281 - 2.1604) * (NU - 10) / (13 - 10)
            Case 13 To 16
                Fvalue1 = 2.1604 - (2.1604 - 2.1199) * (NU - 13) / (16 - 13)
            Case 16 To 20
                Fvalue1 = 2.1199 - (2.1199 - 2.086) * (NU - 16) / (20 - 16)
            Case 20 To 30
                Fvalue1 = 2.086 - (2.086 - 2.0423) * (NU - 20) / (30 - 20)
            Case 30 To 40
                Fvalue1 = 2.0423 - (2.0423 - 2.0211) * (NU - 30) / (40 - 30)
            Case 40 To 50
                Fvalue1 = 2.0211 - (2.0211 - 2.0086) * (NU - 40) / (50 - 40)
            Case 50 To 60
                Fvalue1 = 2.0086 - (2.0086 - 2.0003) * (NU - 50) / (60 - 50)
            Case 60 To 100
                Fvalue1 = 2.0003 - (2.0003 - 1.984) * (NU - 60) / (100 - 60)
            Case 100 To 120
                Fvalue1 = 1.984 - (1.984 - 1.9799) * (NU - 100) / (120 - 100)
            Case 120 To 300
                Fvalue1 = 1.9799 - (1.9799 - 1.967) * (NU - 120) / (300 - 120)
            Case Is > 300
                Fvalue1 = 1.967
        End Select
    End Function

    Private Function Fvalue2(ByVal NU As Short) As Double
        'Fvalue2 gets the required value of F .05 given NU degrees of freedom
        'for use in Variance Factor estimation in MSB
        'this is a complex function because of the sticky data from the
        'Rothamsted Experimental Station (During the 1920's when stats expert Student worked there)
        Fvalue2 = 0
        ' Same layout as Fvalue1: exact values up to 10, linear interpolation between nodes above,
        ' and 0 for NU of 0 or less.
        Select Case NU
            Case 1
                Fvalue2 = 19.975
            Case 2
                Fvalue2 = 6.1644
            Case 3
                Fvalue2 = 4.3708
            Case 4
                Fvalue2 = 3.7267
            Case 5
                Fvalue2 = 3.4018
            Case 6
                Fvalue2 = 3.2073
            Case 7
                Fvalue2 = 3.0781
            Case 8
                Fvalue2 = 2.9863
            Case 9
                Fvalue2 = 2.9177
            Case 10
                Fvalue2 = 2.8645
            Case 10 To 13
                Fvalue2 = 2.8645 - (2.8645 - 2.7588) * (NU - 10) / (13 - 10)
            Case 13 To 16
                Fvalue2 = 2.7588 - (2.7588 - 2.6958) * (NU - 13) / (16 - 13)
            Case 16 To 20
                Fvalue2 = 2.6958 - (2.6958 - 2.643) * (NU - 16) / (20 - 16)
            Case 20 To 30
                Fvalue2 = 2.643 - (2.643 - 2.5752) * (NU - 20) / (30 - 20)
            Case 30 To 40
                Fvalue2 = 2.5752 - (2.5752 - 2.5423) * (NU - 30) / (40 - 30)
            Case 40 To 50
                Fvalue2 = 2.5423 - (2.5423 - 2.5229) * (NU - 40) / (50 - 40)
            Case 50 To 60
                Fvalue2 = 2.5229 - (2.5229 - 2.5101) * (NU - 50) / (60 - 50)
            Case 60 To 100
                Fvalue2 = 2.5101 - (2.5101 - 2.4849) * (NU - 60) / (100 - 60)
            Case 100 To 120
                Fvalue2 = 2.4849 - (2.4849 - 2.4786) * (NU - 100) / (120 - 100)
            Case 120 To 300
                Fvalue2 = 2.4786 - (2.4786 - 2.46) * (NU - 120) / (300 - 120)
            Case Is > 300
                Fvalue2 = 2.46
        End Select
    End Function

    Private Sub HeightMisc(ByVal MiscPts() As Short, ByVal numMiscpts As Short, ByVal NPT As Short, ByVal ObType() As String, ByVal OBS() As Double, ByVal AtPt() As Short, ByVal TargetPt() As Short, ByVal OrgPt() As Short, ByVal nObs As Short, ByVal H() As Double)
        Dim DelH As Double
        Dim j As Integer
        Dim Hstart, Hend As Double
        Dim startendflag As Boolean = False
        Dim HeightMisclose As Double = 0
        Dim UsedPts As String = "Points used:"


        For j = 1 To numMiscpts
            UsedPts = UsedPts & FN(MiscPts(j), 5, 0)
        Next
        ' A sequence that starts and ends on the same point is a loop and should sum to zero.
        ' Otherwise the known heights of its ends are compared.
        If MiscPts(1) = MiscPts(numMiscpts) Then
            ' not a pointtopoint sequence
        Else
            startendflag = True
            Hstart = H(IntN(OrgPt, MiscPts(1), NPT))
            Hend = H(IntN(OrgPt, MiscPts(numMiscpts), NPT))
            ' Seeding with Hstart - Hend means that adding the observed rises gives (Hstart + sum
            ' of dH) - Hend. With Hstart 10.000, Hend 12.010 and a sum of 2.000, the result is
            ' -0.010, reported as -10.0mm.
            HeightMisclose = Hstart - Hend
            If chkDump.Checked Then
                txtOut.Text = txtOut.Text & " SUM OF DEL H from input H of start and end= " & FN(HeightMisclose, 11, 6) & "m" & vbCrLf
            End If

        End If
        ' MiscPts is 1-based. Each step sums the observed rise from one listed point to the next.
        For j = 1 To numMiscpts - 1
            RDELH(MiscPts(j), MiscPts(j + 1), DelH, NPT, ObType, OBS, AtPt, TargetPt, OrgPt, nObs)  ' Gets change in height for one step in the line
            HeightMisclose = HeightMisclose + DelH
            If chkDump.Checked Then txtOut.Text = txtOut.Text & " SUM OF DEL H SO FAR= " & FN(HeightMisclose, 11, 6) & "m" & vbCrLf
        Next
        ' The two tests are exclusive. A misclosure of 1 m or more prints in metres, anything
        ' else, negatives included, prints in millimetres.
        If HeightMisclose >= 1 Then
            If startendflag Then
                UsedPts = "Height Pt-Pt Misclose = " & FN(HeightMisclose, 6, 3) & " m " & UsedPts & " using input heights of start and end points"
            Else
                UsedPts = "Height Loop Misclose = " & FN(HeightMisclose, 7, 3) & " m " & UsedPts
            End If

        End If
        If HeightMisclose < 1 Then
            If startendflag Then
                UsedPts = "Height Pt-Pt Misclose = " & FN(HeightMisclose * 1000, 6, 1) & "mm " & UsedPts & " using input heights of start and end points"
            Else
                UsedPts = "Height Loop Misclose = " & FN(HeightMisclose * 1000, 7, 1) & "mm " & UsedPts
            End If

        End If
        txtOut.Text = txtOut.Text & UsedPts & vbCrLf

    End Sub

    Private Sub btnVEinput_Click(sender As System.Object, e As System.EventArgs) Handles btnVEinput.Click
        If InFile <> "" Then
            ' StaffV opens the file with its associated program; everyone else gets Notepad.
            If StaffV = False Then Process.Start("notepad.exe", InFile)
            If StaffV Then Process.Start(InFile)
        Else
            MessageBox.Show("Open and Select a File first")
        End If
    End Sub

    Private Sub btnVEoutput_Click(sender As System.Object, e As System.EventArgs) Handles btnVEoutput.Click
        If OutFile <> "" Then
            If StaffV = False Then Process.Start("notepad.exe", OutFile)
            If StaffV Then Process.Start(OutFile)

        Else
            MessageBox.Show("Output file not found ", "Problem", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub
End Class
