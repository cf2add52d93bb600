Option Strict Off
Option Explicit On
Imports System.Math

Partial Public Class frmFixit4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reports one join from At to Target, appends its plot lines to PlanLines and writes its
    ''' results to txtOut. eAt, nAt, hAt, eTar, nTar and hTar are row numbers in Qxx. A row number
    ''' of 0 leaves that covariance term at zero. The 2D and 3D options stop with a message when the
    ''' horizontal distance is zero.
    ''' </summary>
    Private Sub Joiner(ByVal At As Short, ByVal Target As Short, ByVal ato As Short, ByVal targeto As Short, ByVal Ee() As Double, ByVal N() As Double, ByVal H() As Double, ByVal Qxx(,) As Double,
ByVal eAt As Short, ByVal nAt As Short, ByVal hAt As Short, ByVal eTar As Short, ByVal nTar As Short, ByVal hTar As Short, ByVal X() As Single,
ByVal Y() As Single, ByVal mmtopixel As Single, ByRef numPLines As Integer, ByRef PlanLines() As String)
        'Calculates values for orientation parameters and their standard deviation
        'based on the least squares results.
        '
        ' ato and targeto are for display only
        Dim sd As Double, sigma As Single, theta As Single, sigmamaj As Single, sigmamin As Single
        Dim dmsText As String = ""
        Dim bearing As Double
        'Adjusted Vcv Joiner At and Target from the least squares analysis
        Dim e1e1 As Single, n1e1 As Single, n1n1 As Single, e2e1 As Single, e2n1 As Single, e2e2 As Single, n2e1 As Single, n2n1 As Single, n2e2 As Single, n2n2 As Single
        Dim h1h1 As Single, h2h1 As Single, h2h2 As Single, h1e1 As Single, h1n1 As Single, e2h1 As Single, n2h1 As Single, h2e1 As Single, h2n1 As Single, h2e2 As Single, h2n2 As Single
        Dim qee As Single, qnn As Single, qen As Single
        Dim dE As Double, dN As Double, dH As Double, dtemp As Double, sdslope As Double
        Dim C As Single, S As Single, T As Single
        'Coefficients for coordinate differences jacobian

        Dim txtObj As TextBox
        Dim dms1 As String = ""
        Dim sigmah As Single, sigmahtmp As Single, sigmasd As Single
        Dim mtmp As Single, rtmp As Single

        'copy the E and N components from qxx where at and tar are not 0
        If eAt <> 0 Then e1e1 = Qxx(eAt, eAt)
        If eAt <> 0 And nAt <> 0 Then n1e1 = Qxx(nAt, eAt)
        If nAt <> 0 Then n1n1 = Qxx(nAt, nAt)
        If eTar <> 0 And eAt <> 0 Then e2e1 = Qxx(eTar, eAt)
        If eTar <> 0 And nAt <> 0 Then e2n1 = Qxx(eTar, nAt)
        If eTar <> 0 Then e2e2 = Qxx(eTar, eTar)
        If nTar <> 0 And eAt <> 0 Then n2e1 = Qxx(nTar, eAt)
        If nTar <> 0 And nAt <> 0 Then n2n1 = Qxx(nTar, nAt)
        If eTar <> 0 And nTar <> 0 Then n2e2 = Qxx(nTar, eTar)
        If nTar <> 0 Then n2n2 = Qxx(nTar, nTar)

        ' Height terms are read only for the 1D and 3D options, so the 2D results never include
        ' height.
        If opt1D.Checked Or opt3D.Checked Then
            'copy the H components from qxx where at and tar are not 0
            If hAt <> 0 Then h1h1 = Qxx(hAt, hAt)
            If hAt <> 0 And hTar <> 0 Then h2h1 = Qxx(hAt, hTar)
            If hTar <> 0 Then h2h2 = Qxx(hTar, hTar)
        End If

        ' Cross terms between plan and height are needed only by the slope distance Jacobian.
        If opt3D.Checked Then
            If eAt <> 0 And hAt <> 0 Then h1e1 = Qxx(eAt, hAt)
            If nAt <> 0 And hAt <> 0 Then h1n1 = Qxx(nAt, hAt)
            If hAt <> 0 And eTar <> 0 Then e2h1 = Qxx(hAt, eTar)
            If hAt <> 0 And nTar <> 0 Then n2h1 = Qxx(hAt, nTar)
            If eAt <> 0 And hTar <> 0 Then h2e1 = Qxx(eAt, hTar)
            If nAt <> 0 And hTar <> 0 Then h2n1 = Qxx(nAt, hTar)
            If eTar <> 0 And hTar <> 0 Then h2e2 = Qxx(eTar, hTar)
            If nTar <> 0 And hTar <> 0 Then h2n2 = Qxx(nTar, hTar)
        End If

        'Display the VCV on request
        If chkDump.Checked Then
            txtObj = txtOut
            txtObj.Text &= " INPUT VCV in Joiner is" + vbCrLf & e1e1 & vbCrLf &
                n1e1 & n1n1 & vbCrLf &
                h1e1 & h1n1 & h1h1 & vbCrLf &
                e2e1 & e2n1 & e2h1 & e2e2 & vbCrLf &
                n2e1 & n2n1 & n2h1 & n2e2 & n2n2 & vbCrLf &
                h2e1 & h2n1 & h2h1 & h2e2 & h2n2 & h2h2 & vbCrLf
        End If

        'Compute and display the results
        dE = Ee(Target) - Ee(At)
        dN = N(Target) - N(At)
        dH = H(Target) - H(At)
        If opt2D.Checked Or opt3D.Checked Then
            'Calculate 2-D and if needed slope distances first
            dtemp = dE * dE + dN * dN
            sd = Sqrt(dtemp)
            ' A zero distance would divide by zero in both Jacobians below.
            If sd = 0 Then
                MsgBox(" H DISTANCE FROM " & ato & " TO " & targeto & " IS ZERO so Join not calculated")
                Exit Sub
            End If
            sdslope = Sqrt(dtemp + dH * dH)
            If sdslope = 0 Then
                MsgBox(" SLOPE DISTANCE FROM " & ato & " TO " & targeto & " IS ZERO so Join not calculated")
                Exit Sub
            End If
            bearing = atan2d(dE, dN)
            dmsText = dms(bearing, 1)

            ' These are the variances and covariance of dE = E2 - E1 and dN = N2 - N1, so the
            ' At-Target cross terms are subtracted.
            qee = e1e1 - 2 * e2e1 + e2e2   '(1,1) term in sub-matrix
            qnn = n1n1 - 2 * n2n1 + n2n2     '(2,2) term in sub-matrix
            qen = n2e2 + n1e1 - n2e1 - e2n1  '(1,2) term in sub-matrix
            If chkDump.Checked Then
                txtObj = txtOut
                txtObj.Text &= " VCV in Joiner for de dn is" + vbCrLf & qee & vbCrLf &
                    qen & qnn & vbCrLf
            End If

            'compute variance of horizontal distance
            C = -dE / sd
            S = -dN / sd
            sigmahtmp = (Sqrt(C * C * qee + 2 * C * S * qen + S * S * qnn))
            If chkDump.Checked Then
                txtObj = txtOut
                txtObj.Text &= " JACOBIAN FOR H Dist is" + vbCrLf & C & S & vbCrLf
            End If
            'compute variance of bearing
            C = -dN / dtemp
            S = dE / dtemp

            ' 206.2648 is 206264.8 seconds per radian divided by 1000. This matches a Qxx in mm
            ' squared with coordinates in metres.
            sigma = (Sqrt((C * C * qee + 2 * C * S * qen + S * S * qnn)) * 206.2648)    'convert from radians to seconds
            dms1 = FN(sigma, 5, 1)
            ' At 10000 seconds or more, the value is shown in degrees instead.
            If sigma >= 10000 Then dms1 = FN(sigma / 3600, 4, 0) & Chr(176)
            Chr(167)
            If chkDump.Checked Then
                txtObj = txtOut
                txtObj.Text &= " JACOBIAN FOR Bearing is" + vbCrLf & C & S & vbCrLf
            End If
            ' These are the eigenvalues of the 2x2 matrix. For example, qee=4, qnn=1, qen=0 gives
            ' rtmp=3 and mtmp=5, so the semi-axes are 2 and 1.
            rtmp = Sqrt((qee - qnn) ^ 2 + 4 * qen ^ 2) 'radical
            mtmp = qee + qnn  'trace
            sigmamaj = Sqrt((mtmp + rtmp) / 2)
            sigmamin = Sqrt((mtmp - rtmp) / 2)
            If qee = 0 Or sigmamaj = 0 Then
                theta = 0.0
            Else
                ' (qen, lambda - qee) is the major-axis eigenvector as east and north components,
                ' so theta is the bearing of the major axis.
                theta = atan2d(qen, sigmamaj * sigmamaj - qee)
                ' An axis at theta and at theta+180 is the same line, so only one half-turn is
                ' kept.
                If theta > 180 Then theta = theta - 180
            End If
            ' With no covariance and the larger variance in east, that vector is zero, so the
            ' major axis is set east.
            If qen = 0 And qee > qnn Then theta = 90

            If opt2D.Checked Then
                If sigmahtmp < 100.0 Then       'OK to work in mm
                    txtObj = txtOut
                    txtObj.Text &= FN(ato, 5, 0) & FN(targeto, 5, 0) & FN(sd, 13, 4) & FN(sigmahtmp, 7, 3) & "    " & dmsText & " " & dms1 + FN(sigmamaj, 8, 2) & FN(sigmamin, 8, 2) & FN(theta, 10, 0) & vbCrLf
                Else                            'too big for 3 decimals so only display 2
                    txtObj = txtOut
                    txtObj.Text &= FN(ato, 5, 0) & FN(targeto, 5, 0) & FN(sd, 13, 4) & FN(sigmahtmp, 7, 2) & "    " & dmsText & " " & dms1 + FN(sigmamaj, 8, 1) & FN(sigmamin, 8, 1) & FN(theta, 10, 0) & vbCrLf
                End If
            End If
        End If

        If opt2D.Checked And Checkee.Checked Then
            ' The ellipse is centred midway between the two plotted points. Its axes in mm are
            ' scaled to pixels by mmtopixel.
            plotell((X(At) + X(Target)) / 2, (Y(At) + Y(Target)) / 2, sigmamaj * mmtopixel, sigmamin * mmtopixel, theta, numPLines, PlanLines)
        End If

        If opt1D.Checked Then
            ' This is the standard deviation of H2 - H1.
            sigmah = Sqrt(h1h1 - 2 * h2h1 + h2h2)
            txtObj = txtOut
            txtObj.Text &= FN(ato, 5, 0) & FN(targeto, 5, 0) & FN(dH, 11, 4) & " m " & FN(sigmah, 10, 2) & " mm" + vbCrLf
        End If

        If opt3D.Checked Then
            sigmah = Sqrt(h1h1 - 2 * h2h1 + h2h2)

            'JACOBIAN FOR SLOPE DISTANCE
            C = dE / sdslope
            S = dN / sdslope
            T = dH / sdslope
            If chkDump.Checked Then
                txtObj = txtOut
                txtObj.Text &= " JACOBIAN FOR slope Dist is" + vbCrLf
                txtObj = txtOut
                txtObj.Text &= -C & -S & -T & C & S & T & vbCrLf
            End If

            ' The Jacobian is (-C,-S,-T,C,S,T) over (E1,N1,H1,E2,N2,H2). The negative cross terms
            ' pair an At component with a Target component.
            sigmasd = Sqrt((C * C * (e1e1 + e2e2) + S * S * (n1n1 + n2n2) + T * T * (h1h1 + h2h2) + 2 * (C * S * n1e1 + C * T * h1e1 - C * C * e2e1 - C * S * n2e1 - C * T * h2e1 + S * T * h1n1 - C * S * e2n1 - S * S * n2n1 - S * T * h2n1 - C * T * e2h1 - S * T * n2h1 - T * T * h2h1 + C * S * n2e2 + C * T * h2e2 + S * T * h2n2)))
            ' The 3D output uses a limit of 50, while the 2D output uses 100. Both tests are on
            ' the horizontal sigma.
            If sigmahtmp < 50.0 Then       'OK to work in mm
                txtObj = txtOut
                txtObj.Text &= FN(ato, 5, 0) & FN(targeto, 5, 0) & FN(sd, 13, 6) & FN(sigmahtmp, 7, 3) & "    " & dmsText & " " & dms1 + FN(sigmamaj, 8, 2) & FN(sigmamin, 8, 2) & FN(theta, 10, 0) & vbCrLf
                txtObj = txtOut
                txtObj.Text &= "Slope Dist" + FN(sdslope, 13, 6) & FN(sigmasd, 7, 3) & "      Height Difference" + FN(dH, 11, 4) & " m +/- " & FN(sigmah, 6, 3) & " mm" + vbCrLf
            Else                        'too big for 3 decimals so only display 2
                txtObj = txtOut
                txtObj.Text &= FN(ato, 5, 0) & FN(targeto, 5, 0) & FN(sd, 13, 4) & FN(sigmahtmp, 7, 2) & "    " & dmsText & " " & dms1 + FN(sigmamaj, 8, 1) & FN(sigmamin, 8, 1) & FN(theta, 10, 0) & vbCrLf
                txtObj = txtOut
                txtObj.Text &= "Slope Dist" + FN(sdslope, 13, 4) & FN(sigmasd, 7, 2) & "      Height Difference" + FN(dH, 11, 4) & " m +/- " & FN(sigmah, 6, 2) & " mm" + vbCrLf
            End If
        End If

        'draw a plan line for height difference if its less than 1 dm
        If opt1D.Checked And Math.Abs(dH) < 0.1 Then
            ' numPLines is incremented before storing, so entries start at index 1. The caller's
            ' array must reach the final count.
            numPLines += 1
            ' dH is turned into mm and then pixels. Up is negative Y here, as in plotell.
            PlanLines(numPLines) = "L7 " & FN(X(At), 10, 3) & FN(Y(At), 10, 3) & FN(X(At), 10, 3) & FN(Y(At) - (dH * 1000) * mmtopixel, 10, 3)
        End If

        'Now plot a line for the case where the distance is less than 1 dm
        If opt2D.Checked And sd < 0.1 Then
            numPLines += 1
            ' The join itself is drawn at the error scale so that a short join is visible next to
            ' its ellipse.
            PlanLines(numPLines) = "L7 " & FN(X(At), 10, 3) & FN(Y(At), 10, 3) & FN(X(At) + (dE * 1000) * mmtopixel, 10, 3) & FN(Y(At) - (dN * 1000) * mmtopixel, 10, 3)
        End If

        If opt3D.Checked And sdslope < 0.1 Then
            numPLines += 1
            PlanLines(numPLines) = "L7 " & FN(X(At), 10, 3) & FN(Y(At), 10, 3) & FN(X(At) + (dE * 1000) * mmtopixel, 10, 3) & FN(Y(At) - (dN * 1000) * mmtopixel, 10, 3)
        End If

    End Sub

    ''' <summary>
    ''' Each call adds two axis lines and up to 181 outline segments, or 183 lines in all when step1
    ''' is 2. PlanLines must have room for these.
    ''' </summary>
    Private Sub plotell(ByVal Xcent As Single, ByVal Ycent As Single, ByVal Maj As Single, ByVal Min As Single, ByVal brg As Single, ByRef numPLines As Integer, ByRef PlanLines() As String)
        'plotell draws an ellipse of semimajor axis maj, semiminor axis min
        'and ellipse orientation brg, clockwise from grid north
        'at coordinates Xcent, Ycent, as lines added to PlanLines
        'Just the parameters for the outline are passed in.  It calculates the string for
        'the ellipse and its axes

        Dim b As Single, c As Single, mult As Single
        Dim i As Short, degfact As Double, step1 As Short
        ' Atan(1)/45 is pi/180.
        degfact = Atan(1) / 45          'multiply by this to convert degrees to radians

        Dim x2 As Single, y2 As Single, x3 As Single, y3 As Single
        'set up terminae for major axis and draw it
        x3 = Maj * Sin(brg * degfact)
        y3 = Maj * Cos(brg * degfact)
        numPLines += 1
        PlanLines(numPLines) = "L2 " & FN(Xcent + x3, 10, 3) & FN(Ycent - y3, 10, 3) & FN(Xcent - x3, 10, 3) & FN(Ycent + y3, 10, 3)

        'set up terminae for minor axis and draw it
        x3 = Min * Sin((brg + 90) * degfact)
        y3 = Min * Cos((brg + 90) * degfact)
        numPLines += 1
        PlanLines(numPLines) = "L2 " & FN(Xcent + x3, 10, 3) & FN(Ycent - y3, 10, 3) & FN(Xcent - x3, 10, 3) & FN(Ycent + y3, 10, 3)


        ' With Min or Maj at zero, the radius formula below divides by zero at i=0 or i=90. Only
        ' the axes are drawn in that case.
        If Maj > 0 And Min > 0 Then

            ' Maj here is in pixels, so smaller ellipses get coarser steps. Every step1 value
            ' divides 120, so the coarse loops end exactly on 150 and 330, where the next loops
            ' resume.
            step1 = 2
            If Maj < 90 Then step1 = 5
            If Maj < 36 Then step1 = 15
            If Maj < 18 Then step1 = 30
            ' Lines every 2 degrees from 0 thru 30, 150 thru 210 and 330 thru 360
            ' and every step1 degrees from 30 thru 150 and 210 thru 330

            c = Cos(brg * degfact)
            b = Sin(brg * degfact)
            ' The first point, at angle 0 from the major axis, lies at radius Maj.
            mult = Maj
            'find coords of first point and save it
            x2 = Xcent + mult * b
            y2 = Ycent - mult * c

            'do ellipse segment from 0 to 30
            For i = 0 To 30 Step 2
                c = Cos(i * degfact)
                b = Sin(i * degfact)
                ' This is the polar radius of the ellipse at angle i from the major axis. For
                ' example, Maj=20, Min=10, i=90 gives 200/Sqrt(400) = 10.
                mult = Maj * Min / Sqrt((Maj * b) ^ 2 + (Min * c) ^ 2)
                ' Points are placed clockwise from north, with Y increasing downward.
                x3 = Xcent + mult * Sin((brg + i) * degfact)
                y3 = Ycent - mult * Cos((brg + i) * degfact)
                numPLines += 1
                PlanLines(numPLines) = "L9 " & FN(x2, 10, 3) & FN(y2, 10, 3) & FN(x3, 10, 3) & FN(y3, 10, 3)
                x2 = x3 : y2 = y3
            Next i

            'do for 30 to 150
            For i = 30 + step1 To 150 Step step1
                c = Cos(i * degfact)
                b = Sin(i * degfact)
                mult = Maj * Min / Sqrt((Maj * b) ^ 2 + (Min * c) ^ 2)
                x3 = Xcent + mult * Sin((brg + i) * degfact)
                y3 = Ycent - mult * Cos((brg + i) * degfact)
                numPLines += 1
                PlanLines(numPLines) = "L9 " & FN(x2, 10, 3) & FN(y2, 10, 3) & FN(x3, 10, 3) & FN(y3, 10, 3)
                x2 = x3 : y2 = y3
            Next i

            'do segment 150 to 210
            For i = 152 To 210 Step 2
                c = Cos(i * degfact)
                b = Sin(i * degfact)
                mult = Maj * Min / Sqrt((Maj * b) ^ 2 + (Min * c) ^ 2)
                x3 = Xcent + mult * Sin((brg + i) * degfact)
                y3 = Ycent - mult * Cos((brg + i) * degfact)
                numPLines += 1
                PlanLines(numPLines) = "L9 " & FN(x2, 10, 3) & FN(y2, 10, 3) & FN(x3, 10, 3) & FN(y3, 10, 3)
                x2 = x3 : y2 = y3
            Next i

            'do segment 210 to 330
            For i = 210 + step1 To 330 Step step1
                c = Cos(i * degfact)
                b = Sin(i * degfact)
                mult = Maj * Min / Sqrt((Maj * b) ^ 2 + (Min * c) ^ 2)
                x3 = Xcent + mult * Sin((brg + i) * degfact)
                y3 = Ycent - mult * Cos((brg + i) * degfact)
                numPLines += 1
                PlanLines(numPLines) = "L9 " & FN(x2, 10, 3) & FN(y2, 10, 3) & FN(x3, 10, 3) & FN(y3, 10, 3)
                x2 = x3 : y2 = y3
            Next i

            'do segment 330 to 360
            For i = 332 To 360 Step 2
                c = Cos(i * degfact)
                b = Sin(i * degfact)
                mult = Maj * Min / Sqrt((Maj * b) ^ 2 + (Min * c) ^ 2)
                x3 = Xcent + mult * Sin((brg + i) * degfact)
                y3 = Ycent - mult * Cos((brg + i) * degfact)
                numPLines += 1
                PlanLines(numPLines) = "L9 " & FN(x2, 10, 3) & FN(y2, 10, 3) & FN(x3, 10, 3) & FN(y3, 10, 3)
                x2 = x3 : y2 = y3
            Next i
        End If

        lblStatus.Text = "numPLines" & numPLines

    End Sub

    Private Sub btnRePlot_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRePlot.Click
        rePlot()
    End Sub


End Class
