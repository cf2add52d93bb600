' Renders the survey plan held in the form's PlanLines array onto a fresh bitmap shown in picPlan,
' and adds arrowhead records to that array. rePlot walks the records from index 4 up to the count
' typed in txtnPl, reads each record's two-character type and its fixed-width coordinate columns,
' and draws only the types whose checkbox is ticked. Error-ellipse records are drawn first, then
' distance lines, then all other types, so each later pass is painted over the earlier ones.
' plotarrow appends two L8 records to the array, so its arrowheads appear only on the next rePlot.
Imports System
Imports System.Math
Imports System.Drawing
Imports System.Drawing.Image
Imports System.Drawing.Bitmap
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging


Partial Public Class frmFixit4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Plan size above which rePlot warns the user; the warning does not stop drawing.
    ''' </summary>
    Const maxnumplanlines As Integer = 40000
    ''' <summary>
    ''' Redraws the whole plan from scratch, and optionally saves it as a JPEG. Coordinates in the
    ''' records are used directly as pixel positions, with no scaling here.
    ''' </summary>
    Private Sub rePlot()
        Dim Xfrom, Yfrom, Xto, Yto As Single
        Dim LineString, linetype As String
        Dim k As Integer

        ' Any runtime error, such as a non-numeric field failing its implicit conversion to
        ' Single, jumps to pcout.
        On Error GoTo pcout
        Cursor = Cursors.WaitCursor
        ' Implicit conversion of the textbox text to a number; this count sets the last record
        ' index read by every loop below.
        numPLines = txtnPl.Text
        If numPLines >= maxnumplanlines Then
            MessageBox.Show("Too many lines in plan. " & vbNewLine & _
            "Recompile program or turn off error ellipse plotting")
        End If
        Dim fs As Single = txtmmpixel.Text
        Dim greenpen As Pen = Pens.Green
        Dim bluepen As Pen = Pens.Blue
        Dim blkPen As Pen = Pens.Black
        Dim Redpen As Pen = Pens.Red
        Dim brownpen As Pen = Pens.Brown
        Dim Redbrush As Brush = Brushes.Red
        Dim Harrowbrush As Brush = Brushes.Black
        Dim bluebrush As Brush = Brushes.Blue
        Dim Azipen As Pen = New Pen(Color.Cyan, 2)
        Dim AQVpen As Pen = New Pen(Color.Red, 3)
        Dim HARVpen As Pen = New Pen(Color.Black, 3)
        Dim MAXpen As Pen = New Pen(Color.Maroon, 3)
        Dim ZApen As Pen = New Pen(Color.Purple, 1)
        ZApen.DashStyle = Drawing2D.DashStyle.Custom
        Dim Font18 As Font = New Font("Arial", 18)
        ZApen.DashPattern = New Single() {12, 12}
        ZApen.EndCap = LineCap.ArrowAnchor
        ' A new bitmap the size of the picture box is built on each call, and the previous image
        ' is disposed before it is replaced.
        Dim imgPlan As Bitmap = New Bitmap(picPlan.Width, picPlan.Height)
        If picPlan.Image IsNot Nothing Then picPlan.Image.Dispose()
        picPlan.Image = imgPlan
        Dim g As Graphics = Graphics.FromImage(imgPlan)
        g.SmoothingMode = SmoothingMode.AntiAlias
        g.Clear(picPlan.BackColor)
        LineString = " "
        Dim FPoint As Short = 0

        '
        'NOTE the input plan file is produced by fixit4 that yields a record count of 10 digits.
        '
        LineString = Mid(PlanLines(1), 13, 70)
        g.DrawString(LineString, Font, Harrowbrush, 20, 12)
        If Checkee.Checked Then
            ' Scale bar width in pixels is txtsf × 10 × fs; for example, txtsf = 2 and fs = 3 give
            ' a bar 60 pixels wide, which is labelled as 10 mm.
            g.DrawRectangle(greenpen, 30, 30, CInt(CSng(txtsf.Text) * 10 * fs), 4)
            g.DrawString("Error ellipse scale bar 10 mm", Font, Harrowbrush, 20, 40)
            ' Records 1 to 3 are header records and are skipped by every loop.
            For k = 4 To numPLines Step 1
                LineString = PlanLines(k)
                linetype = Microsoft.VisualBasic.Left(LineString, 2)
                If linetype = "L2" Or linetype = "L9" Then
                    ' L records hold four 10-character fields starting at columns 4, 14, 24 and
                    ' 34: from X, from Y, to X and to Y.
                    Xfrom = Mid(LineString, 4, 10)
                    Yfrom = Mid(LineString, 14, 10)
                    Xto = Mid(LineString, 24, 10)
                    Yto = Mid(LineString, 34, 10)
                End If
                If linetype = "L2" And Checkee.Checked Then g.DrawLine(greenpen, Xfrom, Yfrom, Xto, Yto)
                If linetype = "L9" And Checkee.Checked Then g.DrawLine(greenpen, Xfrom, Yfrom, Xto, Yto)
            Next
        End If


        If Checkdis.Checked Then
            For k = 4 To numPLines Step 1
                LineString = PlanLines(k)
                linetype = Microsoft.VisualBasic.Left(LineString, 2)
                If linetype = "L1" Then
                    Xfrom = Mid(LineString, 4, 10)
                    Yfrom = Mid(LineString, 14, 10)
                    Xto = Mid(LineString, 24, 10)
                    Yto = Mid(LineString, 34, 10)
                    g.DrawLine(bluepen, Xfrom, Yfrom, Xto, Yto)
                End If
            Next
        End If

        For k = 4 To numPLines Step 1
            LineString = PlanLines(k)
            linetype = Microsoft.VisualBasic.Left(LineString, 2)

            ' Every record whose type starts with "L" is parsed here. For any other type, Xfrom to
            ' Yto keep the values from the last L record; the point branches below overwrite only
            ' Xto and Yto.
            If Microsoft.VisualBasic.Left(LineString, 1) = "L" Then
                Xfrom = Mid(LineString, 4, 10)
                Yfrom = Mid(LineString, 14, 10)
                Xto = Mid(LineString, 24, 10)
                Yto = Mid(LineString, 34, 10)
            End If

            ' L0 and L8 share the direction checkbox and the black pen; plotarrow writes its
            ' arrowheads as L8.
            If linetype = "L0" And checkdir.Checked Then g.DrawLine(blkPen, Xfrom, Yfrom, Xto, Yto)

            If linetype = "L3" And Checkazi.Checked Then g.DrawLine(Azipen, Xfrom, Yfrom, Xto, Yto)

            If linetype = "LR" And CheckLowr.Checked Then g.DrawLine(MAXpen, Xfrom, Yfrom, Xto, Yto)

            If linetype = "L4" And Checkout.Checked Then
                g.DrawLine(AQVpen, Xfrom, Yfrom, Xto, Yto)

            End If
            If linetype = "L5" And Checkza.Checked Then g.DrawLine(ZApen, Xfrom, Yfrom, Xto, Yto)


            If linetype = "L6" And Checkhei.Checked Then g.DrawLine(brownpen, Xfrom, Yfrom, Xto, Yto)
            If linetype = "L7" And Checkee.Checked Then g.DrawLine(HARVpen, Xfrom, Yfrom, Xto, Yto)

            If linetype = "L8" And checkdir.Checked Then g.DrawLine(blkPen, Xfrom, Yfrom, Xto, Yto)

            If linetype = "NS" And checkSpts.Checked Then
                ' A blank number field keeps the previous point's number, so consecutive records
                ' without a number get the same label.
                If Mid(LineString, 3, 5) <> "     " Then
                    FPoint = Mid(LineString, 3, 5)
                End If

                ' Point records use columns 8 and 18 for X and Y, which differs from the L layout;
                ' the sample line after the loop shows these positions.
                Xto = Mid(LineString, 8, 10)
                Yto = Mid(LineString, 18, 10)

                ' A 2×2 dot is centred on the point, and the label is offset 2 pixels to the
                ' right.
                g.FillRectangle(bluebrush, Xto - 1, Yto - 1, 2, 2)
                If chkLF.Checked Then
                    g.DrawString(FPoint, Font18, bluebrush, Xto + 2, Yto)
                Else
                    g.DrawString(FPoint, Font, bluebrush, Xto + 2, Yto)
                End If

            End If
            If linetype = "NF" And checkFpts.Checked Then
                If Mid(LineString, 3, 5) <> "     " Then
                    FPoint = Mid(LineString, 3, 5)
                End If

                Xto = Mid(LineString, 8, 10)
                Yto = Mid(LineString, 18, 10)

                g.FillRectangle(Harrowbrush, Xto - 1, Yto - 1, 2, 2)
                If chkLF.Checked Then
                    g.DrawString(FPoint, Font18, Harrowbrush, Xto + 2, Yto)
                Else
                    g.DrawString(FPoint, Font, Harrowbrush, Xto + 2, Yto)
                End If

            End If
            ' PN records carry a 15-character name in columns 3 to 17, followed by X at 18 and Y
            ' at 28. They are drawn whenever present, with no checkbox.
            If linetype = "PN" Then
                Xto = Mid(LineString, 18, 10)
                Yto = Mid(LineString, 28, 10)

                g.FillRectangle(Harrowbrush, Xto - 1, Yto - 1, 2, 2)
                If chkLF.Checked Then
                    g.DrawString(Trim(Mid(LineString, 3, 15)), Font18, Harrowbrush, Xto + 2, Yto)
                Else
                    g.DrawString(Trim(Mid(LineString, 3, 15)), Font, Harrowbrush, Xto + 2, Yto)
                End If

            End If

            ' CH draws an outlined 8×8 red square and CF a filled one, both centred on the point.
            ' Either is shown when any of the three point or ellipse checkboxes is ticked.
            If linetype = "CH" And (checkFpts.Checked Or checkSpts.Checked Or Checkee.Checked) Then
                Xfrom = Mid(LineString, 4, 10)
                Yfrom = Mid(LineString, 14, 10)
                g.DrawRectangle(Redpen, Xfrom - 4, Yfrom - 4, 8, 8)
            End If
            If linetype = "CF" And (checkFpts.Checked Or checkSpts.Checked Or Checkee.Checked) Then
                Xfrom = Mid(LineString, 4, 10)
                Yfrom = Mid(LineString, 14, 10)
                g.FillRectangle(Redbrush, Xfrom - 4, Yfrom - 4, 8, 8)
            End If

        Next

        '      "NF_101 3,3      109666.68        20000.00 0"
        '       0  2 3  7 8 9            18            28



        If StaffV Then
            ' Drops the last four characters of InFile, assumed to be the extension; for example,
            ' "site.pln" becomes "site.jpg".
            JPGFile = Microsoft.VisualBasic.Left(InFile, Len(InFile) - 4) & ".jpg"
            imgPlan.Save(JPGFile, ImageFormat.Jpeg)
        End If
        g.Dispose()
        ' Only the pens and font created here are disposed; the Pens and Brushes values are shared
        ' system objects.
        Azipen.Dispose() : AQVpen.Dispose() : HARVpen.Dispose() : MAXpen.Dispose() : ZApen.Dispose() : Font18.Dispose()
        Cursor = Cursors.Default


        Exit Sub
' The error path disposes the graphics and reports the failure. For StaffV it also shows the
' offending record and its index k.
pcout:
        If g IsNot Nothing Then g.Dispose()

        If numPLines >= maxnumplanlines Then
            MessageBox.Show("Too many plan lines. " & vbNewLine & _
            "Recompile program or turn off error ellipse plotting")

        End If
        MsgBox("There was a problem drawing plan, perhaps the error ellipses are too big." & vbNewLine & _
         "Don't zoom or pan so far, or turn off plot ellipses, or change the EE scale textbox to a lower number")
        If StaffV Then MsgBox("Active / error in plotting at Line:" & vbNewLine & LineString & vbNewLine & _
        " num plan line = " & k)
        Cursor = Cursors.Default

    End Sub
    ''' <summary>
    ''' Adds an arrowhead at (Xto, Yto) as two short L8 line records appended to PlanLines.
    ''' numPLines is advanced by 2, so the caller's array needs room for two more entries.
    ''' </summary>
    Private Sub plotarrow(ByVal Xfrom As Single, ByVal Yfrom As Single, ByVal Xto As Single, ByVal Yto As Single, _
                          ByRef numPLines As Integer, ByRef PlanLines() As String)
        ' draws an arrowhead at end of a line on the plan
        Dim barlength, harrowangle As Single
        Dim Xang As Double
        Dim X1, Y1, X2, Y2 As Single
        barlength = 10
        harrowangle = 15
        ' Angle, in degrees, of the direction from the tip back toward the line's start. It is
        ' used below with Sin for X and Cos for Y.
        Xang = atan2d(Xfrom - Xto, Yfrom - Yto)
        ' find co-ord of bar with angle harrowangle
        Dim d2r As Double = Math.Atan(1) / 45
        ' Each barb is 10 pixels long, at ±15° from the back direction. For example, with Xang = 0
        ' the barbs end at (Xto+2.59, Yto+9.66) and (Xto−2.59, Yto+9.66).
        X1 = Xto + barlength * Math.Sin((Xang + harrowangle) * d2r)
        Y1 = Yto + barlength * Math.Cos((Xang + harrowangle) * d2r)
        X2 = Xto + barlength * Math.Sin((Xang - harrowangle) * d2r)
        Y2 = Yto + barlength * Math.Cos((Xang - harrowangle) * d2r)
        numPLines += 1
        ' Each barb runs from its outer end to the tip, in the L-record field order that rePlot
        ' parses.
        PlanLines(numPLines) = "L8 " & FN(X1, 10, 3) & FN(Y1, 10, 3) & FN(Xto, 10, 3) & FN(Yto, 10, 3)
        numPLines += 1
        PlanLines(numPLines) = "L8 " & FN(X2, 10, 3) & FN(Y2, 10, 3) & FN(Xto, 10, 3) & FN(Yto, 10, 3)
    End Sub


End Class
