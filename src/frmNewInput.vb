''' <summary>
''' Builds a fixed-column text input file in the multi-line box txtNOut, one keyword line per
''' observation, from values typed into the form's boxes or from whole files read from an RTK export
''' and from two kinds of raw instrument data. The entry buttons read their boxes, treat empty or
''' non-numeric entries as zero (the arc number defaults to 1), format numbers into right-aligned
''' fixed-width fields through FN and FNS, append a line ending in CR LF and clear most of their
''' boxes. The three file readers append the same kinds of lines, and since every producer only
''' appends, typed and imported lines can be mixed in any order. Nothing reaches disk until
''' btnSavetoFile_Click writes the whole text, and the Saved flag it sets decides whether
''' btnExit_Click asks before hiding the form.
''' </summary>
Public Class frmNewInput
    'This takes a group of data from the textboxes and turns it into .inp lines for fixit

    Dim ManOutfile As String
    ''' <summary>
    ''' Set only by btnSavetoFile_Click and never set back to False, so after one save btnExit_Click
    ''' hides the form without asking.
    ''' </summary>
    Dim Saved As Boolean = False
    ''' <summary>
    ''' Path of the last file chosen in btnRTKread_Click; SokFile and FOIFFile hold the same for the
    ''' other two readers, and being public they can be read from outside the form.
    ''' </summary>
    Public RTKFile As String
    Public SokFile As String
    Public FOIFFile As String

    Private Sub frmNewInput_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Starts with an empty output box, so the first appended line is the first line of the
        ' saved file.
        txtNOut.Text = Nothing
    End Sub


    ''' <summary>
    ''' Builds a custom .NET format string from width and places, then left-pads with spaces to
    ''' right-align the number in its column. For width 14 and places 3 the loop gives nine "#",
    ''' then "0", "." and "000", so 123.4567 formats as "123.457" and gets seven leading spaces to
    ''' reach 14 characters; the single "0" keeps a leading zero, as in "0.250".
    ''' </summary>
    Private Function FN(ByVal value As Double, ByVal width As Short, ByVal places As Short) As String
        'This takes a double value and converts to a string of width with decimal places
        Dim i As Short
        Dim temp, fmt As String
        ' The check only warns; formatting still goes ahead with whatever format the loop builds.
        If width < places + 1 Then
            MessageBox.Show("Error in FN, not enough width")
        End If
        fmt = ""
        For i = 1 To width
            If i < width - places - 1 Then fmt = fmt & "#"
            If i = width - places - 1 Then fmt = fmt & "0"
            If i = width - places Then fmt = fmt & "."
            If i > width - places Then fmt = fmt & "0"
        Next i
        temp = value.ToString(fmt)
        ' Pads at most width - places times and never truncates, so a number too large for its
        ' field comes back longer than width and pushes every later column of the line to the
        ' right.
        If Len(temp) < width Then
            For i = 1 To width - places
                If Len(temp) < width Then
                    temp = " " & temp
                End If
            Next i
        End If
        Return temp
    End Function

    ''' <summary>
    ''' Same layout rules as FN, for Single values; Integer point and arc numbers are passed here
    ''' with places 0, so point 12 at width 5 gives "   12".
    ''' </summary>
    Private Function FNS(ByVal value As Single, ByVal width As Short, ByVal places As Short) As String
        'This takes a single value and converts to a string of width with decimal places
        Dim i As Short
        Dim temp, fmt As String
        If width < places + 1 Then
            MessageBox.Show("Error in FN, not enough width")
        End If
        fmt = ""
        For i = 1 To width
            If i < width - places - 1 Then fmt = fmt & "#"
            If i = width - places - 1 Then fmt = fmt & "0"
            If i = width - places Then fmt = fmt & "."
            If i > width - places Then fmt = fmt & "0"
        Next i
        temp = value.ToString(fmt)
        If Len(temp) < width Then
            For i = 1 To width - places
                If Len(temp) < width Then
                    temp = " " & temp
                End If
            Next i
        End If
        Return temp
    End Function


    ''' <summary>
    ''' Every keyword fills the first ten columns, so data fields start at column 11 on all lines;
    ''' the title text itself is appended as typed, with no width limit.
    ''' </summary>
    Private Sub btnTitle_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTitle.Click
        'The user enters the title
        txtNOut.Text &= "TITLE     " & txtTitle.Text & Chr(13) & Chr(10)
    End Sub

    ''' <summary>
    ''' Writes a column-label comment and then the five default standard deviations, each a 10-wide
    ''' field with one decimal, so a distance value of 3 appears as "       3.0" under its label.
    ''' </summary>
    Private Sub btnDSD_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDSD.Click
        'This is the single line of default standard deviations
        Dim ddis, ddir, dcen, dhsd, dppm As Single
        ' An empty or non-numeric box gives 0, as in the other Add buttons.
        If txtdis.Text <> Nothing And IsNumeric(txtdis.Text) Then ddis = CSng(txtdis.Text)
        If txtppm.Text <> Nothing And IsNumeric(txtppm.Text) Then dppm = CSng(txtppm.Text)
        If txtdir.Text <> Nothing And IsNumeric(txtdir.Text) Then ddir = CSng(txtdir.Text)
        If txtcen.Text <> Nothing And IsNumeric(txtcen.Text) Then dcen = CSng(txtcen.Text)
        If txthsd.Text <> Nothing And IsNumeric(txthsd.Text) Then dhsd = CSng(txthsd.Text)

        'this makes sure the DSD comment stays with the data lines
        txtNOut.Text &= "COMMENT          Dis       ppm       Dir      cent      H " & Chr(13) & Chr(10)
        ' The field order here must match the labels of the COMMENT line just written, ten columns
        ' per label, or values end up under the wrong heading.
        txtNOut.Text &= "DSD       " & FNS(ddis, 10, 1) & FNS(dppm, 10, 1) & FNS(ddir, 10, 1) & FNS(dcen, 10, 1) & FNS(dhsd, 10, 1) & Chr(13) & Chr(10)
    End Sub

    ''' <summary>
    ''' Produces one coordinate line: keyword, 5-wide point number, three flag letters, a
    ''' 15-character name and three 14-wide values with three decimals, each field after the point
    ''' number preceded by a space.
    ''' </summary>
    Private Sub btnCOORD_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCOORD.Click
        'This turns the point data into the coordinate line
        Dim dE, dN, dH As Double
        Dim Line, COO As String
        Dim Pt As Integer

        If txtPt.Text <> Nothing Then
            ' A non-numeric point number only warns; Pt stays 0 and the line is still written with
            ' point 0.
            If Not IsNumeric(txtPt.Text) Then
                MessageBox.Show("Point numbers must be integers", "Warning")
            End If
            If IsNumeric(txtPt.Text) Then Pt = CInt(txtPt.Text)
        End If

        ' Empty or non-numeric coordinate boxes leave the value at 0, so an omitted value still
        ' fills its column as "0.000".
        If txtE.Text <> Nothing And IsNumeric(txtE.Text) Then dE = CDbl(txtE.Text)
        If txtN.Text <> Nothing And IsNumeric(txtN.Text) Then dN = CDbl(txtN.Text)
        If txtH.Text <> Nothing And IsNumeric(txtH.Text) Then dH = CDbl(txtH.Text)

        ' Appending 15 spaces before Mid(Line, 1, 15) makes the name exactly 15 characters: short
        ' names are space-filled and long ones are cut.
        Line = txtname.Text & "               "

        ' Each checked box sets its own position in the three-character flag field, so checking E
        ' and H gives "E H" and no checks leave three spaces.
        COO = "   "
        If CheckE.Checked Then Mid(COO, 1, 1) = "E"
        If CheckN.Checked Then Mid(COO, 2, 1) = "N"
        If CheckH.Checked Then Mid(COO, 3, 1) = "H"

        ' With point 7, only E checked and an easting of 1000, the line begins "COORDINATE    7 E
        ' " followed by the name, and the easting field reads "      1000.000".
        txtNOut.Text &= "COORDINATE" & FNS(Pt, 5, 0) & " " & Mid(COO, 1, 3) & " " & Mid(Line, 1, 15) & " " & FN(dE, 14, 3) & " " & FN(dN, 14, 3) & " " & FN(dH, 14, 3) & Chr(13) & Chr(10)
        txtPt.Text = Nothing
        txtE.Text = Nothing
        txtN.Text = Nothing
        txtH.Text = Nothing
        ' The name box is reset to spaces rather than emptied; the padding above gives 15 blank
        ' columns either way.
        txtname.Text = "               "
        CheckE.Checked = False
        CheckN.Checked = False
        CheckH.Checked = False
    End Sub


    ''' <summary>
    ''' Writes from-point, to-point and arc number as 5-wide fields, then degrees (4 wide), minutes
    ''' (3) and seconds (6, two decimals); for 45 degrees 7 minutes 3.5 seconds the angle part reads
    ''' "  45  7  3.50".
    ''' </summary>
    Private Sub btnDir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDir.Click
        'Writes a Direction line
        Dim arc As Integer = 1
        Dim farc, tarc As Integer
        Dim deg, min As Integer
        Dim sec As Single
        If txtdirf.Text <> Nothing And IsNumeric(txtdirf.Text) Then farc = CInt(txtdirf.Text)
        If txtdirt.Text <> Nothing And IsNumeric(txtdirt.Text) Then tarc = CInt(txtdirt.Text)
        If txtArc.Text <> Nothing And IsNumeric(txtArc.Text) Then arc = CInt(txtArc.Text)
        If txtdeg.Text <> Nothing And IsNumeric(txtdeg.Text) Then deg = CInt(txtdeg.Text)
        If txtmin.Text <> Nothing And IsNumeric(txtmin.Text) Then min = CInt(txtmin.Text)
        If txtsec.Text <> Nothing And IsNumeric(txtsec.Text) Then sec = CSng(txtsec.Text)

        txtNOut.Text &= "DIRECTION " & FNS(farc, 5, 0) & FNS(tarc, 5, 0) & FNS(arc, 5, 0) & FNS(deg, 4, 0) & FNS(min, 3, 0) & FNS(sec, 6, 2) & Chr(13) & Chr(10)
        ' txtArc is not cleared with the other boxes, so the arc number carries over to the next
        ' direction line until the user changes it.
        txtdirf.Text = ""
        txtdirt.Text = ""
        txtdeg.Text = ""
        txtmin.Text = ""
        txtsec.Text = ""

    End Sub

    ''' <summary>
    ''' Point numbers take columns 11 to 20 and six spaces fill the arc field and one separator; the
    ''' distance follows as a 14-wide field with four decimals.
    ''' </summary>
    Private Sub btnDis_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDis.Click
        'Writes a H Distance line
        Dim fr As Integer
        Dim dist As Double
        Dim tp As Integer
        If txtdisf.Text <> Nothing And IsNumeric(txtdisf.Text) Then fr = CInt(txtdisf.Text)
        If txtdisto.Text <> Nothing And IsNumeric(txtdisto.Text) Then tp = CInt(txtdisto.Text)
        If txtdism.Text <> Nothing And IsNumeric(txtdism.Text) Then dist = CDbl(txtdism.Text)
        txtNOut.Text &= "H DISTANCE" & FNS(fr, 5, 0) & FNS(tp, 5, 0) & "      " & FN(dist, 14, 4) & Chr(13) & Chr(10)
        txtdisf.Text = ""
        txtdisto.Text = ""
        txtdism.Text = ""
    End Sub

    ''' <summary>
    ''' Uses the same layout as btnDis_Click with only the keyword changed; a negative difference
    ''' keeps its minus sign inside the field, as "-1.2345" right-aligned in 14 columns.
    ''' </summary>
    Private Sub btnHt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHt.Click
        'Writes a Height Difference line
        Dim fr As Integer
        Dim dist As Double
        Dim tp As Integer
        If txthf.Text <> Nothing And IsNumeric(txthf.Text) Then fr = CInt(txthf.Text)
        If txtht.Text <> Nothing And IsNumeric(txtht.Text) Then tp = CInt(txtht.Text)
        If txthm.Text <> Nothing And IsNumeric(txthm.Text) Then dist = CDbl(txthm.Text)
        txtNOut.Text &= "HEIGHT DIF" & FNS(fr, 5, 0) & FNS(tp, 5, 0) & "      " & FN(dist, 14, 4) & Chr(13) & Chr(10)
        txthf.Text = ""
        txtht.Text = ""
        txthm.Text = ""
    End Sub


    ''' <summary>
    ''' Until a save has happened the user must confirm; Hide keeps the form object, so its text box
    ''' content is not disposed here.
    ''' </summary>
    Private Sub btnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExit.Click
        'exit form
        If Not Saved Then
            If MessageBox.Show("The text box data will be lost unless you SAVE to FILE before exiting." & Chr(13) & Chr(10) & "Are you sure you want to exit?", "About to Exit", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                Me.Hide()
            End If
        End If
        ' The two checks run in turn; when the user answers No to the question the form simply
        ' stays open.
        If Saved Then Me.Hide()
    End Sub

    ''' <summary>
    ''' Writes the text box exactly as shown, CR LF line ends included, replacing any existing file
    ''' at the chosen path because append is False; cancelling the dialog leaves Saved unchanged.
    ''' </summary>
    Private Sub btnSavetoFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSavetoFile.Click
        'Saves current txtNOut.Text to an input file for Fixit
        Dim outfilestream As System.IO.StreamWriter
        If SaveFileDialog1.ShowDialog() <> Windows.Forms.DialogResult.OK Then Exit Sub
        ManOutfile = SaveFileDialog1.FileName
        'this declares the output file
        outfilestream = New System.IO.StreamWriter(ManOutfile, False)
        outfilestream.Write(txtNOut.Text)
        outfilestream.Close()
        outfilestream.Dispose()
        Saved = True
    End Sub

    ''' <summary>
    ''' Treats each line as name,E,N,H and appends four lines per point: a COORDINATE line with
    ''' blank fix flags, then EPP, NPP and HPP lines that repeat the coordinate with the default
    ''' standard deviation asked for once at the start.
    ''' </summary>
    Private Sub btnRTKread_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRTKread.Click
        'This reads a basestation GNSSRTK type data file of format name,E,N,H and turns it
        'into a series of coordinate lines and Eos and Nos epp  npp and hpp
        Dim RTKstream As System.IO.StreamReader
        Dim Line As String
        Dim DataLine(4) As String
        Dim EOS, HOS, NOS As Double
        Dim EOFF As Boolean
        Dim sdEPP, sdNPP, sdHPP As Double
        Dim ptNumber As Integer

        If OpenRTKFileDialog1.ShowDialog() <> Windows.Forms.DialogResult.OK Then Exit Sub
        RTKFile = OpenRTKFileDialog1.FileName
        'this opens the input file stream for reading
        RTKstream = New System.IO.StreamReader(RTKFile)

        ' Any conversion failure from here on jumps to Errhand, including a cancelled prompt
        ' (InputBox then returns an empty string, which CDbl rejects) or a line with fewer than
        ' four fields; lines already appended stay in the text box.
        On Error GoTo Errhand

        'Get default values to use for all standard deviations
        sdEPP = CDbl(InputBox("Default Standard Deviations of RTK Eastings (EPP) in mm", "sd EPP?", "20"))
        sdNPP = CDbl(InputBox("Default Standard Deviations of RTK Northings (NPP) in mm", "sd NPP?", "20"))
        sdHPP = CDbl(InputBox("Default Standard Deviations of RTK Heights (HPP) in mm", "sd HPP?", "30"))
        txtNOut.Text &= "COMMENT   Default standard deviations for EPP NPP HPP are: " & FN(sdEPP, 8, 1) & FN(sdNPP, 8, 1) & FN(sdHPP, 8, 1) & " mm" & Chr(13) & Chr(10)
        txtNOut.Text &= "COMMENT    <pt> ENH <point name   > <E m         > <N m         > <H m         >" & Chr(13) & Chr(10)
        txtNOut.Text &= "COMMENT    POIN FIX POINT NAME..... EEEEEEEEEEEEEE NNNNNNNNNNNNNN HHHHHHHHHHHHHH" & Chr(13) & Chr(10)
        txtNOut.Text &= "COM EPP    POIN          EEEEEEEEEEEEEE <sdv mm  >" & Chr(13) & Chr(10)

        ' Counts on from the last numbered point whenever a name is not a number.
        ptNumber = 0


        While Not EOFF 'until end of file

            Line = RTKstream.ReadLine() 'read a line

            'Tests if end of File
            If Line Is Nothing Then
                EOFF = True
                Exit While
            End If
            DataLine = Split(Line, ",")

            'read in a four element comma delimited set of data for each point
            Me.Name = DataLine(0)
            Me.Name = Me.Name & "               "
            EOS = CDbl(DataLine(1))
            NOS = CDbl(DataLine(2))
            HOS = CDbl(DataLine(3))

            ' A numeric name becomes the point number; other names take one more than the previous
            ' number, so names "12", "A", "B" get 12, 13 and 14, and a non-numeric first name gets
            ' 1.
            If IsNumeric(Me.Name) Then
                ptNumber = CInt(Me.Name)
            Else
                ptNumber = ptNumber + 1
            End If
            ' Five spaces after the point number cover the separator and the three flag columns,
            ' so no fix flags are set; E, N and H each get a space and 14 columns with three
            ' decimals.
            txtNOut.Text &= "COORDINATE" & FNS(ptNumber, 5, 0) & "     " & Mid(Me.Name, 1, 15) & " " & FN(EOS, 14, 3) & " " & FN(NOS, 14, 3) & " " & FN(HOS, 14, 3) & Chr(13) & Chr(10)
            ' Each EPP, NPP and HPP line gives the read coordinate itself as the observed value,
            ' followed by the standard deviation in a 10-wide field with one decimal.
            txtNOut.Text &= "EPP       " & FNS(ptNumber, 5, 0) & "          " & FN(EOS, 14, 3) & " " & FN(sdEPP, 10, 1) & Chr(13) & Chr(10)
            txtNOut.Text &= "NPP       " & FNS(ptNumber, 5, 0) & "          " & FN(NOS, 14, 3) & " " & FN(sdNPP, 10, 1) & Chr(13) & Chr(10)
            txtNOut.Text &= "HPP       " & FNS(ptNumber, 5, 0) & "          " & FN(HOS, 14, 3) & " " & FN(sdHPP, 10, 1) & Chr(13) & Chr(10)
        End While

        RTKstream.Close()
        RTKstream.Dispose()
        Exit Sub
' Reached through On Error; the message shows the last line read, which is the failing one when
' the error came from inside the loop.
Errhand:
        RTKstream.Close()
        MsgBox("problem with RTK file reading at line: " & Line)
    End Sub

    Private Sub btnComHead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnComHead.Click
        'writes an annotated column to explain the comment layout
        txtNOut.Text &= "COMMENT    Enter values anywhere between the <> markers, do not move the < > markers" & Chr(13) & Chr(10)
        txtNOut.Text &= "COMMENT   <dist mm ><dist ppm><dir sec ><dircntmm><dH mm   ><ZA sec  ><Hi Ht mm>" & Chr(13) & Chr(10)
        txtNOut.Text &= "COMMENT    <pt> ENHX<point name   > < E m        > < N m        > < H m        >< optional comment >" & Chr(13) & Chr(10)
        txtNOut.Text &= "COMMENT    <fr> <to><arc> ddd mm <secs ><sdv sec >< optional comment >" & Chr(13) & Chr(10)
        txtNOut.Text &= "COMMENT    <fr> <to>     < dist        ><sdv mm  >< optional comment >" & Chr(13) & Chr(10)
        txtNOut.Text &= "COMMENT    <fr> <to>     < dH          ><sdv mm  >< optional comment >" & Chr(13) & Chr(10)
        txtNOut.Text &= "COMMENT    <  > <  > <  > <  > <  >   ' Miscloses around a loop, repeat first point at end. " & Chr(13) & Chr(10)
    End Sub

    ''' <summary>
    ''' Reads comma-separated records whose values follow an "=" in each field: STN sets the
    ''' instrument height, PT writes a coordinate line, and SS turns one observation into direction
    ''' and distance lines chosen by SokMan. Other record types are read and ignored.
    ''' </summary>
    Private Sub btnSokread_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSokread.Click
        'reads a Sokkia raw data file and puts it into an fixit .inp file
        Dim Sokstream As System.IO.StreamReader
        Dim Line, LineType As String
        Dim DataLine(6) As String
        Dim DirD As Double  'decimal degrees
        Dim InsH As Double
        Dim TarH As Double
        Dim DirType, DirTyp, DirDegStr, DirD1Str, ZAStr, ZA As String
        Dim DirD1, DirD1Deg, DirD1Min, DirD1Sec As Double
        Dim Dir180 As String
        Dim Dir180Deg, Dir180Min, Dir180Sec As Double
        Dim SD, HD, HE As Double
        Dim EOS, NOS, HOS As Double
        Dim StrPos, DotPos As Integer
        Dim EOFF As Boolean
        Dim Ptno, iline As Integer
        Dim SDMult, DtoR As Double

        Dim SokMan As Integer '1 = Dir/H Dist, 2= Dir/H Dist/deltaH, 3 = Dir/ZA/S Dist
        If OpenSokFileDialog1.ShowDialog() <> Windows.Forms.DialogResult.OK Then Exit Sub
        SokFile = OpenSokFileDialog1.FileName
        'this opens the input file stream for reading
        Sokstream = New System.IO.StreamReader(SokFile)

        ' Counts the lines read so the error message can point to the line that failed.
        iline = 0 'Tracking the line number of the sok file FOR BAD ERROR TRAPPING

        On Error GoTo Errhand
        SokMan = CInt(InputBox("Enter 1 for Dir, H Dist a 2D traverse" & Chr(13) & Chr(10) & "Enter 2 for Dir, H Dist, Delta Height a 3D control" & Chr(13) & Chr(10) & "Enter 3 for Dir, ZA, S Dist", "Output data type?", "1"))
        'deg to rad conversion factor
        DtoR = Math.Atan(1.0) / 45.0

        'initialise instrument and target heights to 0
        InsH = 0
        TarH = 0
        SDMult = 1

        ' The scale factor is asked for only in modes 1 and 2 and multiplies only horizontal
        ' distances, never heights or slope distances.
        If SokMan = 1 Or SokMan = 2 Then SDMult = CDbl(InputBox("Enter Scale Factor for grid distances", "SF?", "1.000000"))

        If SokMan = 1 Or SokMan = 2 Then txtNOut.Text &= "COMMENT   Scale Factor has been applied to grid distances: " & FN(SDMult, 10, 8) & Chr(13) & Chr(10)
        txtNOut.Text &= "COMMENT   Instrument and target point numbers need to be added by user later" & Chr(13) & Chr(10)
        txtNOut.Text &= "COMMENT   FR directions have had 180 degrees + or - from them " & Chr(13) & Chr(10)
        If SokMan = 2 Then txtNOut.Text &= "COMMENT   Check if Height diffs have corrected for Hi and Ht correctly" & Chr(13) & Chr(10)
        While Not EOFF 'until end of file

            Line = Sokstream.ReadLine() 'read a line

            'Tests if end of File
            If Line Is Nothing Then
                EOFF = True
            End If
            iline = iline + 1
            DataLine = Split(Line, ",")
            LineType = DataLine(0)

            ' InsH is kept across records, so every SS observation after a STN record uses that
            ' instrument height until the next STN.
            If Mid(LineType, 1, 3) = "STN" Then
                StrPos = InStr(DataLine(1), "=")
                InsH = CDbl(Mid(DataLine(1), StrPos + 1))
            End If

            ' The point number comes from the first field and E, N and H from the next three, each
            ' taken from the text after its "=".
            If Mid(LineType, 1, 2) = "PT" Then
                StrPos = InStr(DataLine(0), "=")
                Ptno = CInt(Mid(DataLine(0), StrPos + 1))
                StrPos = InStr(DataLine(1), "=")
                EOS = CDbl(Mid(DataLine(1), StrPos + 1))
                StrPos = InStr(DataLine(2), "=")
                NOS = CDbl(Mid(DataLine(2), StrPos + 1))
                StrPos = InStr(DataLine(3), "=")
                HOS = CDbl(Mid(DataLine(3), StrPos + 1))

                ' "COORDINATE " and a 4-wide number fill the same 15 columns as the keyword and
                ' 5-wide number in btnCOORD_Click, and the 21 spaces cover its separator, flag and
                ' name columns, so the easting starts in the same column.
                txtNOut.Text &= "COORDINATE " & FN(Ptno, 4, 0) & _
                                  "                     " & FN(EOS, 14, 3) & FN(NOS, 14, 3) & FN(HOS, 14, 3) & " " & Chr(13) & Chr(10)
            End If

            ' The rest of the first field after "SS", left-trimmed, goes into DirType and is
            ' appended to each output line as a label; the next fields are horizontal angle,
            ' zenith angle, slope distance and target height.
            If Mid(LineType, 1, 2) = "SS" Then
                DirType = Mid(LineType, 3)
                DirType = LTrim(DirType)
                'convert deg min sec to decimal degrees
                'first convert the angle string to a decimal degree value
                StrPos = InStr(DataLine(1), "=")
                Dir180 = LTrim(Mid(DataLine(1), StrPos + 1))
                ' Angles arrive as degrees, a dot, two minute digits and then the seconds, so the
                ' text before the dot is degrees, the next two characters minutes and everything
                ' after them seconds.
                DotPos = InStr(Dir180, ".")
                Dir180Deg = CDbl(Mid(Dir180, 1, DotPos - 1))
                Dir180Min = CDbl(Mid(Dir180, DotPos + 1, 2))
                Dir180Sec = CDbl(Mid(Dir180, DotPos + 3))

                StrPos = InStr(DataLine(2), "=")
                ZAStr = LTrim(Mid(DataLine(2), StrPos + 1))
                DotPos = InStr(ZAStr, ".")
                DirD1Deg = CDbl(Mid(ZAStr, 1, DotPos - 1))
                DirD1Min = CDbl(Mid(ZAStr, DotPos + 1, 2))
                DirD1Sec = CDbl(Mid(ZAStr, DotPos + 3))

                StrPos = InStr(DataLine(3), "=")
                SD = CDbl(Mid(DataLine(3), StrPos + 1))

                'target height
                StrPos = InStr(DataLine(4), "=")
                TarH = CDbl(Mid(DataLine(4), StrPos + 1))

                ' Both angles become decimal degrees; only DirD1, the zenith angle, decides the
                ' face.
                DirD = Dir180Deg + Dir180Min / 60 + Dir180Sec / 3600
                DirD1 = DirD1Deg + DirD1Min / 60 + DirD1Sec / 3600

                DirTyp = "FL"
                ' A zenith angle above 180 marks the observation FR: the horizontal direction
                ' loses 180 degrees, is wrapped into 0 to 360 and is split back into degrees,
                ' minutes and seconds, so 100.5 degrees becomes 280.5, giving 280, 30 and 0.
                If DirD1 > 180 Then
                    DirD = DirD - 180
                    If DirD < 0 Then DirD = DirD + 360
                    Dir180Sec = 3600 * DirD
                    Dir180Deg = Math.Truncate(DirD)
                    Dir180Min = Math.Truncate((DirD * 60) - (Math.Truncate((DirD)) * 60))
                    Dir180Sec = Dir180Sec - (Dir180Deg * 3600) - (Dir180Min * 60)
                    ' Both messages only report seconds or minutes reaching 60 through rounding;
                    ' processing continues with those values.
                    If Dir180Sec > 59.99999 Then MessageBox.Show("Found a secs = 60 in dms in sokkia read" & DirD & " deg " & Dir180Deg & " min " & Dir180Min & " secs " & Dir180Sec)
                    If Dir180Min = 60 Then MessageBox.Show("Found a min = 60 in dms " & DirD & " deg " & Dir180Deg & " min " & Dir180Min & " secs " & Dir180Sec)
                    DirTyp = "FR"
                End If
                ' Built from fields of 3, 3 and 5 characters, so positions 5 and 8 are the tens
                ' digits of minutes and seconds and a space there becomes "0": 160, 5 and 7.5 give
                ' "160  5  7.5", then "160 05 07.5". DirD1Str holds the horizontal direction.
                DirDegStr = FN(Dir180Deg, 3, 0) & FN(Dir180Min, 3, 0) & FN(Dir180Sec, 5, 1)
                'remove a space, if there is one, due to <degs mins secs than string format>
                If Mid(DirDegStr, 5, 1) = " " Then Mid(DirDegStr, 5, 1) = "0"
                If Mid(DirDegStr, 8, 1) = " " Then Mid(DirDegStr, 8, 1) = "0"
                DirD1Str = DirDegStr

                ' The zenith angle string gets the same zero filling; it is never reduced, so FR
                ' observations keep a value above 180.
                DirDegStr = FN(DirD1Deg, 3, 0) & FN(DirD1Min, 3, 0) & FN(DirD1Sec, 5, 1)
                If Mid(DirDegStr, 5, 1) = " " Then Mid(DirDegStr, 5, 1) = "0"
                If Mid(DirDegStr, 8, 1) = " " Then Mid(DirDegStr, 8, 1) = "0"

                ZA = DirDegStr
                'Insert instrument and target point numbers into Sokkia output here
                If SokMan = 3 Then
                    '<Dir>         <Tar Pt no>     <From pt><Instr Ht>  <Tar Ht>  <SdSec><SdMm><1_op><InstHt><TargetHt>
                    'PT ID 0             HA = 160.53508      ZA = 88.00629      SD = 79.068
                    '012345678901234567890123456789012345678901234567890123456789012345678
                    '0         1         2         3         4         5         6
                    'DIRECTION                 160.53508             ID       0

                    txtNOut.Text &= "DIRECTION                 " & DirD1Str & "             " & DirTyp & " " & DirType & Chr(13) & Chr(10)
                    txtNOut.Text &= "ZA                        " & ZA & "          " & FN(InsH, 10, 3) & FN(TarH, 10, 3) & " " & DirType & Chr(13) & Chr(10)
                    txtNOut.Text &= "S DISTANCE                " & FN(SD, 13, 3) & "          " & FN(InsH, 10, 3) & FN(TarH, 10, 3) & " " & DirType & Chr(13) & Chr(10)
                End If
                ' Horizontal distance is |SF × SD × sin(ZA)| and the height difference is SD ×
                ' cos(ZA) + InsH - TarH without the scale factor; SD 100, ZA 88 degrees, InsH 1.5
                ' and TarH 1.7 give 99.939 and 3.290.
                If SokMan = 2 Then
                    HE = SDMult * SD * Math.Sin(DirD1 * DtoR)
                    ' The absolute value is needed because the sine of a face-right zenith angle
                    ' above 180 is negative.
                    If HE < 0 Then
                        HE = -HE
                    End If
                    HD = SD * Math.Cos(DirD1 * DtoR) + InsH - TarH

                    txtNOut.Text &= "DIRECTION                 " & DirD1Str & "             " & DirTyp & " " & DirType & Chr(13) & Chr(10)
                    txtNOut.Text &= "H DISTANCE               " & FN(HE, 14, 3) & "           " & DirType & Chr(13) & Chr(10)
                    txtNOut.Text &= "HEI                      " & FN(HD, 14, 3) & "           " & DirType & " Hi=" & FN(InsH, 6, 3) & " Ht=" & FN(TarH, 6, 3) & Chr(13) & Chr(10)
                End If
                ' Mode 1 writes the same direction and horizontal distance as mode 2 but no height
                ' line; any mode number other than 1 to 3 writes nothing for SS records, though
                ' coordinates are still written.
                If SokMan = 1 Then
                    'calculate H dist data
                    HE = SDMult * SD * Math.Sin(DirD1 * DtoR)
                    If HE < 0 Then HE = -HE

                    txtNOut.Text &= "DIRECTION                 " & DirD1Str & "             " & DirTyp & " " & DirType & Chr(13) & Chr(10)
                    txtNOut.Text &= "H DISTANCE               " & FN(HE, 14, 3) & "           " & DirType & Chr(13) & Chr(10)
                End If
            End If
        End While

        ' On reaching end of file the reader is closed and disposed.
        Sokstream.Close()
        Sokstream.Dispose()
        Exit Sub
' Any failed conversion or missing field lands here; iline is the count of lines read, so it names
' the failing line when the error came from the loop.
Errhand:
        Sokstream.Close()
        MsgBox("problem with Sok file reading at point " & iline)
    End Sub

    ''' <summary>
    ''' Follows the same prompts, header comments and three output modes as btnSokread_Click, but
    ''' records are plain comma-separated values without keys: C and B records carry a point and a
    ''' height, E records carry one observation. Output lines are labelled "ID" plus the point
    ''' number instead of a text label.
    ''' </summary>
    Private Sub btnFOIFread_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFOIFread.Click
        'reads a FOIF raw data file and puts it into an fixit .inp file
        Dim FOIFstream As System.IO.StreamReader
        Dim Line, LineType As String
        Dim DataLine(6) As String
        Dim DirD, DirH, DirM, DirS As Double
        Dim InsH As Double
        Dim TarH As Double
        Dim DirType, DirDegStr, Dir1, ZA As String
        Dim DirD1 As Double
        Dim Dir180, Dir180Deg, Dir180Min As Double
        Dim SD, HD, DHD As Double
        Dim EOS, NOS, HOS As Double
        Dim EOFF As Boolean
        Dim Ptno, iline As Integer
        Dim SDMult, DtoR As Double

        Dim FOIFMan As Integer '1 = Dir/H Dist, 2= Dir/H Dist/deltaH, 3 = Dir/ZA/S Dist
        If OpenFOIFDialog1.ShowDialog() <> Windows.Forms.DialogResult.OK Then Exit Sub
        FOIFFile = OpenFOIFDialog1.FileName
        'this opens the input file stream for reading
        FOIFstream = New System.IO.StreamReader(FOIFFile)

        iline = 0 'Tracking the line number of the FOIF file FOR BAD ERROR TRAPPING

        On Error GoTo Errhand
        FOIFMan = CInt(InputBox("Enter 1 for Dir, H Dist a 2D traverse" & Chr(13) & Chr(10) & "Enter 2 for Dir, H Dist, Delta Height a 3D control" & Chr(13) & Chr(10) & "Enter 3 for Dir, ZA, S Dist", "Output data type?", "1"))
        'deg to rad conversion factor
        DtoR = Math.Atan(1.0) / 45.0

        'initialise instrument and target heights to 0
        InsH = 0
        TarH = 0
        SDMult = 1

        If FOIFMan = 1 Or FOIFMan = 2 Then SDMult = CDbl(InputBox("Enter Scale Factor for grid distances", "SF?", "1.000000"))

        If FOIFMan = 1 Or FOIFMan = 2 Then txtNOut.Text &= "COMMENT   Scale Factor has been applied to grid distances: " & FN(SDMult, 10, 8) & Chr(13) & Chr(10)
        txtNOut.Text &= "COMMENT   Instrument and target point numbers need to be added by user later" & Chr(13) & Chr(10)
        txtNOut.Text &= "COMMENT   FR directions have had 180 degrees + or - from them " & Chr(13) & Chr(10)
        If FOIFMan = 2 Then txtNOut.Text &= "COMMENT   Check if Height diffs have corrected for Hi and Ht correctly" & Chr(13) & Chr(10)
        While Not EOFF 'until end of file

            Line = FOIFstream.ReadLine() 'read a line

            'Tests if end of File
            If Line Is Nothing Then
                EOFF = True
            End If
            iline = iline + 1
            DataLine = Split(Line, ",")
            LineType = DataLine(0)

            ' Fields are point number, northing, easting, height and instrument height; the output
            ' still puts easting before northing. A point field of exactly fourteen spaces gives
            ' point 0.
            If Mid(LineType, 1, 1) = "C" Then
                If DataLine(1) <> "              " Then Ptno = CInt(DataLine(1)) Else Ptno = 0
                NOS = CDbl(DataLine(2))
                EOS = CDbl(DataLine(3))
                HOS = CDbl(DataLine(4))
                InsH = CDbl(DataLine(5))
                txtNOut.Text &= "COORDINATE " & FN(Ptno, 4, 0) & _
                                  "                     " & FN(EOS, 14, 3) & FN(NOS, 14, 3) & FN(HOS, 14, 3) & " " & Chr(13) & Chr(10)
            End If

            ' Same layout as a C record, except the last field sets the target height, which later
            ' E records replace with their own.
            If Mid(LineType, 1, 1) = "B" Then
                If DataLine(1) <> "              " Then Ptno = CInt(DataLine(1)) Else Ptno = 0
                NOS = CDbl(DataLine(2))
                EOS = CDbl(DataLine(3))
                HOS = CDbl(DataLine(4))
                TarH = CDbl(DataLine(5))
                txtNOut.Text &= "COORDINATE " & FN(Ptno, 4, 0) & _
                                  "                     " & FN(EOS, 14, 3) & FN(NOS, 14, 3) & FN(HOS, 14, 3) & " " & Chr(13) & Chr(10)
            End If

            ' Raw angle fields are divided by 7200 and the quotients are then used as decimal
            ' degrees for the face test and for Math.Sin and Math.Cos; field 6 is skipped and
            ' field 7 is the slope distance.
            If Mid(LineType, 1, 1) = "E" Then
                Ptno = CInt(DataLine(1))
                DirD = CDbl(DataLine(2)) / 7200
                DirD1 = CDbl(DataLine(3)) / 7200
                TarH = CDbl(DataLine(4))
                SD = CDbl(DataLine(6))

                'convert deg min sec first Backsight from decimal degrees
                DirH = 3600 * DirD
                DirM = Math.Truncate(DirD)
                DirS = Math.Truncate((DirD * 60) - (Math.Truncate((DirD)) * 60))
                DirH = DirH - (DirM * 3600) - (DirS * 60)

                'convert deg min sec next foresight from decimal degrees
                Dir180 = 3600 * DirD1
                Dir180Deg = Math.Truncate(DirD1)
                Dir180Min = Math.Truncate((DirD1 * 60) - (Math.Truncate((DirD1)) * 60))
                Dir180 = Dir180 - (Dir180Deg * 3600) - (Dir180Min * 60)


                DirType = "FL"

                ' Same FR reduction as in btnSokread_Click, redoing the split for the reduced
                ' direction so the earlier split is replaced.
                If DirD1 > 180 Then
                    DirD = DirD - 180
                    If DirD < 0 Then DirD = DirD + 360
                    DirH = 3600 * DirD
                    DirM = Math.Truncate(DirD)
                    DirS = Math.Truncate(DirD * 60 - Math.Truncate(DirD) * 60)
                    DirH = DirH - DirM * 3600 - DirS * 60
                    If DirH > 59.99999 Then
                        MessageBox.Show("Found a secs = 60 in dms in FOIFkia read" & DirD & " deg " & DirM & " min " & DirS & " secs " & DirH)
                    End If
                    If DirS = 60 Then
                        MessageBox.Show("Found a min = 60 in dms " & DirD & " deg " & DirM & " min " & DirS & " secs " & DirH)
                    End If
                    DirType = "FR"
                End If

                ' Same zero filling of positions 5 and 8 as in btnSokread_Click; Dir1 is the
                ' horizontal direction and ZA the zenith angle.
                DirDegStr = FN(DirM, 3, 0) & FN(DirS, 3, 0) & FN(DirH, 5, 1)
                'remove a space, if there is one, due to <degs mins secs than string format>
                If Mid(DirDegStr, 5, 1) = " " Then Mid(DirDegStr, 5, 1) = "0"
                If Mid(DirDegStr, 8, 1) = " " Then Mid(DirDegStr, 8, 1) = "0"
                Dir1 = DirDegStr

                DirDegStr = FN(Dir180Deg, 3, 0) & FN(Dir180Min, 3, 0) & FN(Dir180, 5, 1)
                If Mid(DirDegStr, 5, 1) = " " Then Mid(DirDegStr, 5, 1) = "0"
                If Mid(DirDegStr, 8, 1) = " " Then Mid(DirDegStr, 8, 1) = "0"
                ZA = DirDegStr


                'Insert instrument and target point numbers into FOIF output here
                If FOIFMan = 3 Then
                    ' InsH comes from the last C record and TarH from this E record.
                    txtNOut.Text &= "DIRECTION                 " & Dir1 & "             " & DirType & " ID" & CStr(Ptno) & Chr(13) & Chr(10)
                    txtNOut.Text &= "ZA                        " & ZA & "          " & FN(InsH, 10, 3) & FN(TarH, 10, 3) & " ID" & CStr(Ptno) & Chr(13) & Chr(10)
                    txtNOut.Text &= "S DISTANCE                " & FN(SD, 13, 3) & "          " & FN(InsH, 10, 3) & FN(TarH, 10, 3) & " ID" & CStr(Ptno) & Chr(13) & Chr(10)
                End If
                ' Same formulas as mode 2 of btnSokread_Click: the scale factor applies to the
                ' horizontal distance only and the height difference adds InsH and subtracts TarH.
                If FOIFMan = 2 Then
                    DHD = SDMult * SD * Math.Sin(DirD1 * DtoR)
                    If DHD < 0 Then
                        DHD = -DHD
                    End If
                    'HD = cos(H dist fwd)*Sdist + Instht on backsight - Tarheight on fwd sight
                    HD = SD * Math.Cos(DirD1 * DtoR) + InsH - TarH

                    txtNOut.Text &= "DIRECTION                 " & Dir1 & "             " & DirType & " ID" & CStr(Ptno) & Chr(13) & Chr(10)
                    txtNOut.Text &= "H DISTANCE               " & FN(DHD, 14, 3) & "            ID" & CStr(Ptno) & Chr(13) & Chr(10)
                    txtNOut.Text &= "HEI                      " & FN(HD, 14, 3) & "            ID" & CStr(Ptno) & " Hi=" & FN(InsH, 6, 3) & " Ht=" & FN(TarH, 6, 3) & Chr(13) & Chr(10)
                End If
                ' Mode 1 writes only the direction and the scaled horizontal distance.
                If FOIFMan = 1 Then
                    'calculate H dist data
                    DHD = SDMult * SD * Math.Sin(DirD1 * DtoR)
                    If DHD < 0 Then DHD = -DHD
                    txtNOut.Text &= "DIRECTION                 " & Dir1 & "             " & DirType & " ID" & CStr(Ptno) & Chr(13) & Chr(10)
                    txtNOut.Text &= "H DISTANCE               " & FN(DHD, 14, 3) & "            ID" & CStr(Ptno) & Chr(13) & Chr(10)
                End If
            End If
        End While

        FOIFstream.Close()
        FOIFstream.Dispose()
        Exit Sub
' The message reports iline, the count of lines read, which is the failing line when the error
' came from the loop.
Errhand:
        FOIFstream.Close()
        MsgBox("problem with FOIF file reading at point " & iline)
    End Sub
End Class
