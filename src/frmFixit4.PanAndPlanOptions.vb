' Handles the plan view's pan buttons, display checkboxes and resizing, and provides matrix and
' error-ellipse routines. Each pan handler moves the view limit (MinE or MaxN) by half the picture
' size. It then shifts the coordinates held in PlanLines by the same half size, in unconverted
' units, and calls rePlot. The checkbox handlers only redraw. SizeChanged refreshes Xmax and Ymax,
' so the next pan step matches the current picture size.
Option Explicit On
Imports Microsoft.VisualBasic
Imports Microsoft.Win32.Registry
Imports System.Math
Partial Public Class frmFixit4
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Pans left by half the picture width. MinE drops by that width divided by sfpixperm times the
    ''' scale text, and every stored easting rises by the unconverted half width.
    ''' </summary>
    Private Sub btnL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnL.Click
        'WHEN click left button, decrease min easting value to move image left
        Dim typ As String
        Dim ii As Integer
        Dim LN As String
        Dim E1, N, E2, N2 As Single
        ' Example: if Xmax is 800, HalfWidth is 400. With sfpixperm times the scale at 2, MinE
        ' falls by 200, and an L easting of 100.000 becomes 500.000.
        Dim HalfWidth As Single = Xmax / 2
        On Error GoTo 1000
        Me.Cursor = Cursors.WaitCursor
        ' txtnPl and txtsf are used as numbers. Empty or non-numeric text raises an error, which
        ' jumps to the handler at label 1000.
        numPLines = txtnPl.Text
        MinE = MinE - HalfWidth / (sfpixperm * txtsf.Text)
        ' Entries 1 to 3 are skipped and stay unchanged. Lines whose first character is not L, N,
        ' P or C are left as they are.
        For ii = 4 To numPLines
            LN = PlanLines(ii)
            typ = Microsoft.VisualBasic.Left(LN, 1)
            If typ = "L" Then             'POSITION LINE
                ' An L record holds four 10-character fields (E1, N, E2, N2) at columns 4, 14, 24
                ' and 34, after a 3-character prefix.
                E1 = Mid(LN, 4, 10) + HalfWidth
                N = Mid(LN, 14, 10)
                E2 = Mid(LN, 24, 10) + HalfWidth
                N2 = Mid(LN, 34, 10)
                ' The rebuilt line keeps only the prefix and the four rewritten fields, each
                ' passed to FN with width 10 and 3 decimals. Any characters after column 43 are
                ' dropped.
                PlanLines(ii) = Mid(LN, 1, 3) + FN(E1, 10, 3) + FN(N, 10, 3) + FN(E2, 10, 3) + FN(N2, 10, 3)
            End If
            If typ = "N" Then             'POSITION ANNOTATION
                ' An N record has a 7-character prefix, with easting and northing at columns 8 and
                ' 18.
                E1 = Mid(LN, 8, 10) + HalfWidth
                N = Mid(LN, 18, 10)
                PlanLines(ii) = Mid(LN, 1, 7) + FN(E1, 10, 3) + FN(N, 10, 3)
            End If
            If typ = "P" Then             'POSITION POINT
                ' A P record has a 17-character prefix, with easting and northing at columns 18
                ' and 28.
                E1 = Mid(LN, 18, 10) + HalfWidth
                N = Mid(LN, 28, 10)
                PlanLines(ii) = Mid(LN, 1, 17) + FN(E1, 10, 3) + FN(N, 10, 3)
            End If
            If typ = "C" Then             'POSITION CAMERA STATION
                ' A C record uses the same first two fields as an L record, at columns 4 and 14.
                E1 = Mid(LN, 4, 10) + HalfWidth
                N = Mid(LN, 14, 10)
                PlanLines(ii) = Mid(LN, 1, 3) + FN(E1, 10, 3) + FN(N, 10, 3)
            End If
        Next
        Me.Cursor = Cursors.Default
        rePlot()
        Exit Sub
1000:
        ' The wait cursor is restored before the message, so it does not stay stuck after a
        ' failure.
        Me.Cursor = Cursors.Default
        MsgBox("Problem in PanL subroutine!  Ask Morgan for help")
    End Sub

    ''' <summary>
    ''' Pans up by half the picture height. MaxN rises by HalfHt divided by sfpixperm times the
    ''' scale, and each stored northing gains HalfHt while eastings are rewritten unchanged.
    ''' </summary>
    Private Sub btnUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUp.Click
        'WHEN click up button, increase max northing value to move image up
        Dim HalfHt As Single = Ymax / 2
        Dim typ, LN As String
        Dim ii As Integer
        Dim E1, N, E2, N2 As Single
        On Error GoTo 1000
        Me.Cursor = Cursors.WaitCursor
        numPLines = txtnPl.Text
        ' Only MaxN moves here; MinE and the eastings keep their values.
        MaxN = MaxN + HalfHt / (sfpixperm * txtsf.Text)
        For ii = 4 To numPLines
            LN = PlanLines(ii)
            typ = Microsoft.VisualBasic.Left(LN, 1)
            If typ = "L" Then             'POSITION LINE
                E1 = Mid(LN, 4, 10)
                N = Mid(LN, 14, 10) + HalfHt
                E2 = Mid(LN, 24, 10)
                N2 = Mid(LN, 34, 10) + HalfHt
                PlanLines(ii) = Mid(LN, 1, 3) + FN(E1, 10, 3) + FN(N, 10, 3) + FN(E2, 10, 3) + FN(N2, 10, 3)
            End If
            If typ = "N" Then             'POSITION ANNOTATION
                E1 = Mid(LN, 8, 10)
                N = Mid(LN, 18, 10) + HalfHt
                PlanLines(ii) = Mid(LN, 1, 7) + FN(E1, 10, 3) + FN(N, 10, 3)
            End If
            If typ = "P" Then             'POSITION POINT
                E1 = Mid(LN, 18, 10)
                N = Mid(LN, 28, 10) + HalfHt
                PlanLines(ii) = Mid(LN, 1, 17) + FN(E1, 10, 3) + FN(N, 10, 3)
            End If
            If typ = "C" Then             'POSITION CAMERA STATION
                E1 = Mid(LN, 4, 10)
                N = Mid(LN, 14, 10) + HalfHt
                PlanLines(ii) = Mid(LN, 1, 3) + FN(E1, 10, 3) + FN(N, 10, 3)
            End If
        Next
        Me.Cursor = Cursors.Default
        rePlot()
        Exit Sub
1000:
        Me.Cursor = Cursors.Default
        MsgBox("Problem in PanU subroutine!  Ask Morgan for help")
    End Sub

    ''' <summary>
    ''' Pans down, mirroring btnUp_Click with the signs reversed. MaxN falls by the converted half
    ''' height, and each stored northing loses HalfHt.
    ''' </summary>
    Private Sub btnDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDown.Click
        'WHEN click down button, decrease max northing value to move image down
        Dim HalfHt As Single = Ymax / 2
        Dim typ, LN As String
        Dim ii As Integer
        Dim E1, N, E2, N2 As Single
        On Error GoTo 1000
        Me.Cursor = Cursors.WaitCursor
        numPLines = txtnPl.Text
        MaxN = MaxN - HalfHt / (sfpixperm * txtsf.Text)
        For ii = 4 To numPLines
            LN = PlanLines(ii)
            typ = Microsoft.VisualBasic.Left(LN, 1)
            If typ = "L" Then
                ' Eastings are still re-parsed and reformatted through FN, so every L, N, P and C
                ' line is rewritten even though only northings change.
                E1 = Mid(LN, 4, 10)
                N = Mid(LN, 14, 10) - HalfHt
                E2 = Mid(LN, 24, 10)
                N2 = Mid(LN, 34, 10) - HalfHt
                PlanLines(ii) = Mid(LN, 1, 3) + FN(E1, 10, 3) + FN(N, 10, 3) + FN(E2, 10, 3) + FN(N2, 10, 3)
            End If
            If typ = "N" Then             'POSITION ANNOTATION
                E1 = Mid(LN, 8, 10)
                N = Mid(LN, 18, 10) - HalfHt
                PlanLines(ii) = Mid(LN, 1, 7) + FN(E1, 10, 3) + FN(N, 10, 3)
            End If
            If typ = "P" Then             'POSITION POINT
                E1 = Mid(LN, 18, 10)
                N = Mid(LN, 28, 10) - HalfHt
                PlanLines(ii) = Mid(LN, 1, 17) + FN(E1, 10, 3) + FN(N, 10, 3)
            End If
            If typ = "C" Then             'POSITION CAMERA STATION
                E1 = Mid(LN, 4, 10)
                N = Mid(LN, 14, 10) - HalfHt
                PlanLines(ii) = Mid(LN, 1, 3) + FN(E1, 10, 3) + FN(N, 10, 3)
            End If
        Next
        Me.Cursor = Cursors.Default
        rePlot()
        Exit Sub
1000:
        Me.Cursor = Cursors.Default
        MsgBox("Problem in PanD subroutine!  Ask Morgan for help")
    End Sub

    '   CONTROL TOOLTIP DISPLAY
    Private Sub chkScrnTip_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkScrnTip.CheckedChanged
        ' ToolTip1.Active simply follows the checkbox state, so tooltips turn on and off together.
        If chkScrnTip.Checked = True Then
            ToolTip1.Active = True
        End If
        If chkScrnTip.Checked = False Then
            ToolTip1.Active = False
        End If
    End Sub

    Private Sub checkSpts_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles checkSpts.CheckStateChanged
        ' A VB string comparison with Nothing treats an empty string as equal. So an empty txtnPl
        ' means nothing is replotted, and the same guard applies to every checkbox handler below.
        If txtnPl.Text <> Nothing Then rePlot()
    End Sub

    Private Sub checkFpts_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles checkFpts.CheckStateChanged
        If txtnPl.Text <> Nothing Then rePlot()
    End Sub

    Private Sub checkee_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Checkee.CheckStateChanged
        If txtnPl.Text <> Nothing Then rePlot()
    End Sub

    Private Sub checkdir_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles checkdir.CheckStateChanged
        If txtnPl.Text <> Nothing Then rePlot()
    End Sub

    Private Sub checkdis_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Checkdis.CheckStateChanged
        If txtnPl.Text <> Nothing Then rePlot()
    End Sub

    Private Sub checkhei_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Checkhei.CheckStateChanged
        If txtnPl.Text <> Nothing Then rePlot()
    End Sub

    Private Sub checkza_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Checkza.CheckStateChanged
        If txtnPl.Text <> Nothing Then rePlot()
    End Sub

    Private Sub checkazi_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Checkazi.CheckStateChanged
        If txtnPl.Text <> Nothing Then rePlot()
    End Sub

    Private Sub checkout_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Checkout.CheckStateChanged
        If txtnPl.Text <> Nothing Then rePlot()
    End Sub

    Private Sub checklowr_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckLowr.CheckStateChanged
        If txtnPl.Text <> Nothing Then rePlot()
    End Sub

    ''' <summary>
    ''' The pan handlers halve these sizes, so resizing the form changes the next pan step.
    ''' </summary>
    Private Sub frmFixit4_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        Xmax = picPlan.Width
        Ymax = picPlan.Height
    End Sub

    ''' <summary>
    ''' Arrays are used from index 1. A is I1 by I2, B is J1 by J2, and C must be K1 by K2. The
    ''' result is written into C, and 0 is returned when the sizes fit.
    ''' </summary>
    Private Function MATMUL(ByVal A(,) As Double, _
         ByVal B(,) As Double, ByRef C(,) As Double, _
         ByVal I1 As Integer, ByVal I2 As Integer, _
         ByVal J1 As Integer, ByVal J2 As Integer, _
         ByVal K1 As Integer, ByVal K2 As Integer, _
         ByVal MODE As Integer) As Integer
        '   matrix multiplication.
        '   calling program must dimension maxtrices appropriately.

        ' A * B = C for MODE = 0 
        ' A` * B = C for MODE < 0 
        ' A * B` = C for MODE > 0 

        ' returns 0 if dimensions were compatible, 
        ' 1 if they were not 
        Dim ok As Integer = 1
        Dim i, j, k, jlo As Integer
        Dim sum As Double

        ' For A' times B, A' is I2 by I1, so the rules are I1 = J1, K1 = I2 and K2 = J2. For A
        ' times B', B' is J2 by J1, so I2 = J2 and K1 = I1. Example: in mode 0, a 3x2 A times a
        ' 2x4 B needs a 3x4 C.
        If ((MODE < 0) And (I2 = K1) And (J2 = K2) And (I1 = J1)) Then ok = 0
        If ((MODE = 0) And (I1 = K1) And (J2 = K2) And (I2 = J1)) Then ok = 0
        If ((MODE > 0) And (I1 = K1) And (J1 = K2) And (I2 = J2)) Then ok = 0
        ' On a mismatch C is not touched, and 1 is returned.
        If ok = 1 Then GoTo bye

        ' jlo is the length of the shared dimension that is summed over: J1 (rows of B) for modes
        ' 0 and below, and J2 (columns of B) for mode above 0.
        jlo = J2
        If (MODE <= 0) Then jlo = J1

        For k = 1 To K1
            For j = 1 To K2
                sum = 0.0#
                For i = 1 To jlo
                    If (MODE = 0) Then sum = sum + A(k, i) * B(i, j)
                    If (MODE < 0) Then sum = sum + A(i, k) * B(i, j)
                    If (MODE > 0) Then sum = sum + A(k, i) * B(j, i)
                Next
                ' Each element of C is overwritten, not added to, so C does not need clearing
                ' first.
                C(k, j) = sum
            Next
        Next

bye:
        MATMUL = ok

    End Function

    ''' <summary>
    ''' Returns the semi-axes QA and QB, and an orientation QZ, from a 2x2 covariance given by QXX,
    ''' QYY and QXY.
    ''' </summary>
    Private Sub ELLIPS(ByVal QXX As Double, ByVal QYY As Double, _
            ByVal QXY As Double, _
            ByRef QA As Double, ByRef QB As Double, ByRef QZ As Double)
        ' radic and sum give the two eigenvalues as half of sum plus radic and half of sum minus
        ' radic. QA and QB are their square roots.
        Dim radic As Double = Sqrt((QXX - QYY) ^ 2 + 4 * (QXY ^ 2))
        Dim sum As Double = QXX + QYY
        '
        'COMPUTE SE ELLIPSE
        ' (from Mikhail/ Gracie/ Analysis of Control Data  pg.343)
        QA = Sqrt(0.5 * (sum + radic))  ' without scale factor
        ' When radic is at least sum, the smaller eigenvalue would be zero or negative, so QB is
        ' set to 0 instead of taking the root of a negative number.
        If radic >= sum Then
            QB = 0
        Else
            QB = Sqrt(0.5 * (sum - radic))
        End If

        '      -ORIENTATION OF ELLIPSE (CCW FROM GRID north
        If QXX <= 0 Or QA <= 0 Then
            QZ = 0
        Else
            ' The angle is folded back by 180 when it exceeds 180, since an ellipse axis repeats
            ' every 180.
            QZ = atan2d(QXY, (QA * QA - QXX))
            If QZ > 180 Then QZ = QZ - 180
        End If

        '   CHECKS FOR BLUNDER COVARIANCES
        If QYY = 0 And QXX <> 0 Then QZ = 90
        If QXY = 0 And QXX < QYY Then QZ = 0
        If QXY = 0 And QXX > QYY Then QZ = 90
    End Sub


End Class
