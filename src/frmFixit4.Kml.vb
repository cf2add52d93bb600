' Builds a Google Earth KML file from a fixed-column survey input file, using the input's starting
' coordinates rather than adjusted ones. The click handler first asks for line mode, projection,
' zone and optional shifts, then reads every COO line into parallel arrays indexed from 1 to
' NumPts and writes a placemark for each point that converts to a plausible latitude and
' longitude. Optionally it re-reads the same file and draws each observation as a two-point line,
' looking up both ends in the arrays filled by the first pass. The coordinate pass must therefore
' finish before either line pass. Any runtime error jumps to ErrorHandler, which closes whatever
' streams are open.
Option Explicit On
Imports System.IO
Partial Public Class frmFixit4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The order is: prompts, header and styles, a Waypoints folder from COO lines, then at most
    ''' one line folder ("1" or "2"), and finally the closing Document and kml tags. Only to_geo, FN
    ''' and IntN come from outside this method.
    ''' </summary>
    Private Sub btnkml_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnkml.Click
        Dim Lati, Longi, EShift, NShift As Double
        Dim I, LineNum, NumPts, fromNo, toNo, ITo As Short
        Dim zone As Integer
        Dim keyword, Ans, kmlout As String
        ' Pntk holds each point's label, EPntNo its numeric ID, and EP/NP/ELht/LatP/LonP its
        ' shifted grid and geographic values. All of these share the index NumPts, counted from 1,
        ' so slot 0 is never filled.
        Dim Pntk(1000) As String
        Dim EPntNo(1000) As Short
        Dim instreamOpen, HasHead, SDF, Xout, FileDone As Boolean
        Dim KmlObs As String
        Dim plotIdNumbers, roundLabels As Boolean
        Dim EP(1000), NP(1000), ELht(1000), LatP(1000), LonP(1000) As Double
        Dim lineText As String
        Dim Ellipsoid As String
        Dim instream2 As StreamReader

        ' ***********************  INP to KML file  *********************

        On Error GoTo ErrorHandler

        '       Set up output file

        If InFile = "" Then MessageBox.Show("Select an input data file before using this button", "kml Writer") : Exit Sub

        ' Replaces the last four characters of the input path, so "job\net.inp" becomes
        ' "job\net.kml" in the same folder. This only works when the extension is a dot plus three
        ' letters.
        kmlout = Strings.Left(InFile, Len(InFile) - 4) & ".kml"

        Ans = "0"
        ' The answer is compared later as the text "1" or "2". Any other reply, including an empty
        ' string from Cancel, writes the points only.
        Ans = InputBox("Do you want points and lines? Enter:" & vbCrLf & vbCrLf & "0 for no observation lines (smaller kml file)" & vbCrLf & "1 for distance lines or " & vbCrLf & _
       "2 for all obs lines", "Create kml from input file, not adjusted coords", "0")
        zone = 56
        Ellipsoid = "MGA"
        ' Upper-casing lets "mga" or "isg" through, while "local" or anything else ends the
        ' handler before any file is opened.
        Ellipsoid = InputBox("Are your coordinates on MGA or ISG, or local", "MGA or ISG?", "MGA")
        Ellipsoid = UCase(Ellipsoid)
        If Ellipsoid <> "MGA" And Ellipsoid <> "ISG" Then
            MsgBox("Sorry FIXIT4 kml generator will not work for your data") : Exit Sub
        End If
        ' The InputBox text is converted to Integer on assignment. A non-numeric or cancelled
        ' answer raises an error, which On Error sends to ErrorHandler.
        If Ellipsoid = "ISG" Then zone = InputBox("What zone number is your data? Enter eg 56/1 as 561", "Zone", "561")
        If Ellipsoid = "MGA" Then zone = InputBox("What zone number is your data?", "Zone", "56")
        ' Unless StaffV is set or ISG is chosen, EShift and NShift stay 0 and coordinates go to
        ' to_geo unshifted.
        If StaffV = True Or Ellipsoid = "ISG" Then
            EShift = InputBox("How many metres East do you want to shift the coords to match the photos?", "Shift E", "0")
            NShift = InputBox("How many metres North do you want to shift the coords to match the photos?", "Shift N", "0")
        End If
        MessageBox.Show("This kml file uses input file starting coordinates not adjusted coordinates", "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Xout = False
        roundLabels = False


        ' plotIdNumbers and roundLabels can only become True here, so non-StaffV users always get
        ' names and unrounded labels.
        If StaffV = True Then
            If MessageBox.Show("Do you want to round off ENH coordinates in labels to nearest metre for kml file?", "Round off labels?", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then roundLabels = True
            If MessageBox.Show("Do you want to plot point ID numbers (yes) or point names (no) for kml file?", "Plot point ID numbers?", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then plotIdNumbers = True
        End If

        '   Set up kml output file
        Dim instream As New StreamReader(InFile)

        ' The error handler tests this flag to know whether instream exists before closing it.
        instreamOpen = True

        ' False overwrites any existing kml file of the same name.
        Dim kmlWriter As New StreamWriter(kmlout, False) ' write to kml file
        kmlWriter.WriteLine("<?xml version=""1.0"" encoding=""UTF-8""?>" & _
                      vbCrLf & "<kml xmlns=""http://earth.google.com/kml/2.2"">" & vbCrLf)
        kmlWriter.WriteLine("<Document xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"">" & vbCrLf)
        ' The XML comment records the projection and block shift used, so a reader of the kml file
        ' can tell how the positions were produced.
        kmlWriter.WriteLine("<!-- This kml file produced by FIXIT4 from input starting coordinates on " & Ellipsoid & " projection with a block shift of " & EShift & " metres East and " & NShift & " metres North -->" & vbCrLf)
        kmlWriter.WriteLine(vbTab & "<Folder>" & vbCrLf & vbTab & vbTab & "<name>Waypoints</name>" & vbCrLf)
        ' Placemarks select one of these styles through styleUrl: FM (triangle) or SM (donut).
        kmlWriter.WriteLine("<Style id=""SM"">" & _
            "  <IconStyle> " & _
            " <Icon> " & _
            " <href>http://maps.google.com/mapfiles/kml/shapes/donut.png</href> " & _
            " </Icon>  " & _
            " </IconStyle>  " & _
            " </Style>")
        kmlWriter.WriteLine("<Style id=""FM"">" & _
            "  <IconStyle> " & _
            " <Icon> " & _
            " <href>http://maps.google.com/mapfiles/kml/shapes/triangle.png</href> " & _
            " </Icon>  " & _
            " </IconStyle>   </Style>")
        FileDone = False

        ' building a string for an output txt file off screen
        If Xout Then
            txtOut.Text = txtOut.Text & " " & vbCrLf & " <?xml version=""1.0"" encoding=""UTF-8"" standalone=""no"" ?> " & vbCrLf
            txtOut.Text = txtOut.Text & " " & vbCrLf & " <gpx xmlns=""http://www.topografix.com/GPX/1/1"" creator=""MapSource 6.16.3"" version=""1.1"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xsi:schemaLocation=""http://www.topografix.com/GPX/1/1 http://www.topografix.com/GPX/1/1/gpx.xsd"">" & vbCrLf
            txtOut.Text = txtOut.Text & " " & vbCrLf & " <metadata>"
            txtOut.Text = txtOut.Text & " " & vbCrLf & "  <link href=""http://www.garmin.com"">"
            txtOut.Text = txtOut.Text & " " & vbCrLf & "    <text>Garmin International</text>"
            txtOut.Text = txtOut.Text & " " & vbCrLf & "  </link>"
            txtOut.Text = txtOut.Text & " " & vbCrLf & "   <time>2015-08-31T07:20:19Z</time>"
            txtOut.Text = txtOut.Text & " " & vbCrLf & "   <bounds maxlat=""-35.40289169177413"" maxlon=""150.36529242061079"" minlat=""-35.40289169177413"" minlon=""150.36529242061079""/>"
            txtOut.Text = txtOut.Text & " " & vbCrLf & "  </metadata>"
        End If


        ' First read the coordinates

        Do Until FileDone = True
            ' ReadLine returns Nothing at end of file. FileDone only stops the loop after the rest
            ' of this pass has run.
            lineText = instream.ReadLine   ' read the line of data
            If lineText Is Nothing Then FileDone = True
            lineText = RTrim(lineText)
            keyword = UCase(Strings.Left(lineText, 3))
            ' Reading to the end makes the next ReadLine return Nothing, so anything after an END
            ' line is ignored and the loop finishes.
            If keyword = "END" Then lineText = instream.ReadToEnd : lineText = ""
            lblStatus.Text = "Reading coordinates" + vbCrLf
            ' Only the first three characters, upper-cased, pick the record type, so "coord" and
            ' "COORDINATE" both match.
            If keyword = "COO" Then

                'Next get the points

                NumPts = NumPts + 1
                ' The arrays stop at index 1000, so the 1001st coordinate line aborts the export
                ' and leaves an unfinished kml file behind.
                If NumPts > 1000 Then
                    MessageBox.Show("TOO MANY POINTS for this program" + vbCrLf & lineText, "Problem:", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    instream.Close()
                    kmlWriter.Close()
                    Exit Sub
                End If
                If IsNumeric(Mid(lineText, 11, 5)) = False Then
                    MessageBox.Show("Point numbers must be integers, problem with: " & Mid(lineText, 11, 5) & vbCrLf & "In line: " & lineText, "Problem with input file", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    instream.Close() : kmlWriter.Close() : Exit Sub
                End If
                ' Columns 11-15 are converted to Short here. A number outside the Short range
                ' raises an error that goes to ErrorHandler.
                EPntNo(NumPts) = Mid(lineText, 11, 5)
                ' A duplicate only triggers a warning, and both copies stay in the arrays.
                For I = 1 To NumPts - 1
                    If EPntNo(NumPts) = EPntNo(I) Then MessageBox.Show("More than one COORDINATE line in INP file for point " & EPntNo(NumPts), "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Next I
                ' The line layout is: point number in 11-15, blank 16, 17-19 marks a heading
                ' (HasHead), 20 a flag (SDF), name in 21-35, blank 36, East in 37-50, blank 51,
                ' North in 52-65, height from 67.
                If Mid(lineText, 16, 1) <> " " Then MessageBox.Show(lineText & "Probable error in this line, column 16 should be blank") : instream.Close() : kmlWriter.Close() : Exit Sub
                HasHead = False
                SDF = False
                ' When SDF is set, neither placemark branch below runs, but the point is still
                ' stored so observation lines can reach it.
                If Mid(lineText, 17, 3) <> "   " Then HasHead = True
                If Mid(lineText, 20, 1) <> " " Then SDF = True
                Pntk(NumPts) = Mid(lineText, 21, 15)
                ' A blank name, or the user choosing ID numbers, makes the label the point number
                ' itself.
                If Pntk(NumPts) = "               " Or plotIdNumbers Then Pntk(NumPts) = EPntNo(NumPts)
                ' This is only a warning, and the line is still written with the & in it.
                If InStr(Pntk(NumPts), "&") > 0 Then MessageBox.Show("Point name " & Pntk(NumPts) & "contains an invalid & character for kml use, remove the & symbol")
                Pntk(NumPts) = Trim(Pntk(NumPts))
                If Len(lineText) < 36 Then MessageBox.Show("Coordinate values are blank. " & vbCrLf & "You need to enter approx or known coordinates for all points." & vbCrLf & "Line: " & lineText, "Problem with input file", MessageBoxButtons.OK, MessageBoxIcon.Error) : instream.Close() : kmlWriter.Close() : Exit Sub
                If Mid(lineText, 36, 1) <> " " Then MessageBox.Show(lineText & "Probable error in this line, column 36 should be blank") : instream.Close() : kmlWriter.Close() : Exit Sub
                ' The String plus Double is evaluated as numeric addition. For example,
                ' "300123.456" with EShift 10 stores 300133.456.
                If Mid(lineText, 37, 14) <> "              " Then EP(NumPts) = Mid(lineText, 37, 14) + EShift
                If Mid(lineText, 51, 1) <> " " Then MessageBox.Show(lineText & "Probable error in this line, column 51 should be blank") : instream.Close() : kmlWriter.Close() : Exit Sub
                If Mid(lineText, 52, 14) <> "              " Then NP(NumPts) = Mid(lineText, 52, 14) + NShift
                ' If either East or North is blank, both are forced to 0. The point then skips
                ' to_geo and keeps latitude and longitude 0.
                If Mid(lineText, 37, 14) = "              " Or Mid(lineText, 52, 14) = "              " Then EP(NumPts) = 0 : NP(NumPts) = 0
                ' The height is rounded to whole metres, so 123.6 becomes 124. Lines no longer
                ' than 66 characters leave it at the array default of 0.
                If Len(lineText) > 66 Then ELht(NumPts) = Math.Round(CDbl(Mid(lineText, 67, 14)), 0)
                KmlObs = EPntNo(NumPts) & " " & Pntk(NumPts) & " " & EP(NumPts) & " " & NP(NumPts) & " " & ELht(NumPts)
                ' Rounding affects only the description text. The placemark position still uses
                ' the unrounded values.
                If roundLabels = True Then
                    KmlObs = EPntNo(NumPts) & " " & Pntk(NumPts) & " " & Math.Round(EP(NumPts), 0) & " " & Math.Round(NP(NumPts), 0) & " " & ELht(NumPts)
                End If

                '   if the East is greater than 200000 then
                '   need to convert to Lat and longi for writing to KML file

                Lati = 0 : Longi = 0
                ' Only an East above 200000 is passed to to_geo as projected. Otherwise Lati and
                ' Longi stay 0 and the point is stored at 0,0.
                If EP(NumPts) > 200000 Then to_geo(Lati, Longi, zone, Ellipsoid, EP(NumPts), NP(NumPts))

                '*************************************************************
                '
                '   Generate the kml file Placemark output commands
                '
                '**************************************************************************

                LatP(NumPts) = Lati
                LonP(NumPts) = Longi

                ' Points whose result is not longitude over 100 and latitude over -50, including
                ' the 0,0 case, get no placemark. They are still counted in NumPts.
                If Longi > 100 And Lati > -50 Then

                    ' When HasHead and SDF are both True, neither branch runs, so the point is not
                    ' drawn.
                    If HasHead = True And SDF = False Then
                        kmlWriter.WriteLine("<Placemark> <name>" & _
                                  Pntk(NumPts) & "</name> <description> " & KmlObs & _
                                  " </description> <styleUrl>FM</styleUrl> <Point> <coordinates>" & FN(Longi, 9, 5) & "," & FN(Lati, 9, 5) & "," & ELht(NumPts).ToString & "</coordinates> </Point> </Placemark>")
                    End If

                    If HasHead = False And SDF = False Then
                        kmlWriter.WriteLine("<Placemark> <name>" & _
                                  Pntk(NumPts) & "</name> <description> " & KmlObs & _
                                  " </description> <styleUrl>SM</styleUrl> <Point> <coordinates>" & FN(Longi, 9, 5) & "," & FN(Lati, 9, 5) & "," & ELht(NumPts).ToString & "</coordinates> </Point> </Placemark>")
                    End If


                End If
            End If

            ' Building a string for a screen txtOut.txt file that cat do gpx style writing
            If Xout Then
                txtOut.Text = txtOut.Text & " " & vbCrLf & " <wpt lat=" & Chr(34) & FN(Lati, 14, 10) & Chr(34) & " lon=" & Chr(34) & FN(Longi, 14, 10) & Chr(34) & "> "
                If ELht(NumPts) > 0 Then txtOut.Text = txtOut.Text & " " & vbCrLf & "<ele>" & ELht(NumPts).ToString & "</ele> "
                txtOut.Text = txtOut.Text & " " & vbCrLf & " <name>" & Pntk(NumPts) & "</name>"
                txtOut.Text = txtOut.Text & " " & vbCrLf & " <sym>Waypoint</sym>"
                txtOut.Text = txtOut.Text & " " & vbCrLf & " <extensions> <gpxx:WaypointExtension xmlns:gpxx=" & Chr(34) & "http://www.garmin.com/xmlschemas/GpxExtensions/v3" & Chr(34) & "> <gpxx:DisplayMode>SymbolAndName</gpxx:DisplayMode> </gpxx:WaypointExtension>  </extensions>"
                txtOut.Text = txtOut.Text & " " & vbCrLf & " </wpt>" & vbCrLf

            End If

        Loop
        ' This closes the Waypoints folder opened before the styles. The line folders that follow
        ' are siblings of it inside Document.
        kmlWriter.WriteLine("</Folder>" & vbCrLf)
        ' NumPts counts every COO line read, including points that were not drawn.
        lblStatus.Text = lblStatus.Text & NumPts & " points read, converted and written to kml file" + vbCrLf

        ' The first reader is closed before the same file is reopened as instream2 for a line
        ' pass.
        instream.Close()
        instream.Dispose()

        ' In mode 1 the file is read again and only distance observations are drawn.
        If Ans = "1" Then
            lblStatus.Text = lblStatus.Text & vbCrLf & "Reading dist obs" : lblStatus.Refresh()

            'Re read the input file to draw the obs rays for distances only

            kmlWriter.WriteLine("<Folder>" & vbCrLf & "<name>Distance Lines</name>" & vbCrLf)
            instream2 = New StreamReader(InFile)
            FileDone = False

            Do Until FileDone = True
                lineText = instream2.ReadLine   ' read the line of data
                If lineText Is Nothing Then FileDone = True
                lineText = RTrim(lineText)
                keyword = UCase(Strings.Left(lineText, 3))
                If keyword = "END" Then lineText = instream2.ReadToEnd : lineText = ""


                ' The keywords "H D" and "S D" each include the space, because keyword is always
                ' exactly three characters.
                If keyword = "H D" Or keyword = "S D" Then
                    If IsNumeric(Mid(lineText, 11, 5)) = False Then
                        MessageBox.Show("Point numbers must be integers, problem with: " & Mid(lineText, 11, 5) & vbCrLf & "In line: " & lineText, "Problem with input file", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        instream2.Close() : kmlWriter.Close() : Exit Sub
                    End If
                    If IsNumeric(Mid(lineText, 16, 5)) = False Then
                        MessageBox.Show("Point numbers must be integers, problem with: " & Mid(lineText, 16, 5) & vbCrLf & "In line: " & lineText, "Problem with input file", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        instream2.Close()
                        kmlWriter.Close()
                        Exit Sub
                    End If
                    ' The from-point number is in columns 11-15 and the to-point in 16-20,
                    ' matching the COO point-number columns.
                    fromNo = Mid(lineText, 11, 5)
                    toNo = Mid(lineText, 16, 5)
                    ' A line from a point to itself stops the whole export, so the kml file is
                    ' left without its closing tags.
                    If fromNo = toNo Then MessageBox.Show(" From and To are the same point ! " & vbCrLf & lineText, "Problem", MessageBoxButtons.OK, MessageBoxIcon.Error) : instream2.Close() : kmlWriter.Close() : Exit Sub
                    LineNum = LineNum + 1
                    ' IntN turns each observed point number into the shared array index. An end
                    ' point stored at 0,0 makes the line run to 0,0.
                    I = IntN(EPntNo, fromNo, NumPts)
                    ITo = IntN(EPntNo, toNo, NumPts)
                    kmlWriter.WriteLine(" <Placemark> <LineString> <coordinates> " & FN(LonP(I), 9, 5) & "," & FN(LatP(I), 9, 5) & "," & ELht(I).ToString & " " & _
                                  FN(LonP(ITo), 9, 5) & "," & FN(LatP(ITo), 9, 5) & "," & ELht(ITo).ToString & _
                               " </coordinates> </LineString> </Placemark>")

                End If
            Loop
            ' LineNum starts from 0 here, since only one of the two line passes can run.
            lblStatus.Text = lblStatus.Text & vbCrLf & LineNum & " distances written to file"
            kmlWriter.WriteLine(vbCrLf & "</Folder>")
            instream2.Close()
            instream2.Dispose()
        End If

        ' Mode 2 repeats the distance pass logic but draws a line for every observation type
        ' listed below.
        If Ans = "2" Then
            lblStatus.Text = lblStatus.Text & vbCrLf & "Reading obs" : lblStatus.Refresh()

            'Re read the input file to draw the obs rays for all observations

            kmlWriter.WriteLine("<Folder>" & vbCrLf & "<name>Observed Lines</name>" & vbCrLf)
            instream2 = New StreamReader(InFile)
            FileDone = False


            Do Until FileDone = True
                lineText = instream2.ReadLine   ' read the line of data
                If lineText Is Nothing Then FileDone = True
                lineText = RTrim(lineText)
                keyword = UCase(Strings.Left(lineText, 3))
                If keyword = "END" Then lineText = instream2.ReadToEnd : lineText = ""


                ' "ZA " has a trailing space because a two-letter keyword is padded to three
                ' characters by the line text after it.
                If keyword = "DIR" Or keyword = "ANG" Or keyword = "ZA " Or keyword = "ZEN" Or keyword = "AZI" Or keyword = "HEI" Or _
                keyword = "H D" Or keyword = "HOR" Or keyword = "S D" Or keyword = "PBG" Then
                    If IsNumeric(Mid(lineText, 11, 5)) = False Then
                        MessageBox.Show("Point numbers must be integers, problem with: " & Mid(lineText, 11, 5) & vbCrLf & "In line: " & lineText, "Problem with input file", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        instream2.Close() : kmlWriter.Close() : Exit Sub
                    End If
                    If IsNumeric(Mid(lineText, 16, 5)) = False Then
                        MessageBox.Show("Point numbers must be integers, problem with: " & Mid(lineText, 16, 5) & vbCrLf & "In line: " & lineText, "Problem with input file", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        instream2.Close()
                        kmlWriter.Close()
                        Exit Sub
                    End If
                    fromNo = Mid(lineText, 11, 5)
                    toNo = Mid(lineText, 16, 5)
                    If fromNo = toNo Then MessageBox.Show(" From and To are the same point ! " & vbCrLf & lineText, "Problem", MessageBoxButtons.OK, MessageBoxIcon.Error) : instream2.Close() : kmlWriter.Close() : Exit Sub
                    LineNum = LineNum + 1
                    I = IntN(EPntNo, fromNo, NumPts)
                    ITo = IntN(EPntNo, toNo, NumPts)
                    kmlWriter.WriteLine(" <Placemark> <LineString> <coordinates> " & FN(LonP(I), 9, 5) & "," & FN(LatP(I), 9, 5) & "," & ELht(I).ToString & " " & _
                                  FN(LonP(ITo), 9, 5) & "," & FN(LatP(ITo), 9, 5) & "," & ELht(ITo).ToString & _
                               " </coordinates> </LineString> </Placemark>")

                End If
            Loop
            lblStatus.Text = lblStatus.Text & vbCrLf & LineNum & " obs written to file"
            kmlWriter.WriteLine(vbCrLf & "</Folder>")
            instream2.Close()
            instream2.Dispose()
        End If

        ' The closing tags come after all the folders, so they are written only when the handler
        ' reaches this point without an abort.
        kmlWriter.WriteLine(" </Document>")

        kmlWriter.WriteLine("</kml>")


        If Xout Then

            kmlWriter.WriteLine("  ")
            kmlWriter.WriteLine("<!--  -----------------   GPX follows, delete any pts at 0 lat 0 lon, the real points are further below -------------------- -->")
            kmlWriter.WriteLine("  ")


            kmlWriter.Write(txtOut.Text)
            kmlWriter.WriteLine("  </gpx>")
        End If

        lblStatus.Text = lblStatus.Text & vbCrLf & " Finished"
        ' Closing the writer flushes the buffered text. Until then the kml file on disk may be
        ' incomplete.
        kmlWriter.Close()  ' close the kml file
        kmlWriter.Dispose()

        Exit Sub

' This handler is reached from any runtime error after On Error, including bad prompt answers and
' failed number conversions.
ErrorHandler:
        ' lineText holds the line being read when the error happened, so the message shows where in
        ' the input file to look.
        MessageBox.Show("Possible error in input file or error with parameters or datum" & vbCrLf & "Current input file line: " & vbCrLf & lineText & vbCrLf & "If you can find no errors in input file close FIXIT and try again" & vbCrLf & "Perhaps try SIM mode, or seek help :-) ", "LS sub error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        ' The flag stops the handler from touching instream when the error happened before it was
        ' opened.
        If instreamOpen Then instream.Close()
        If instreamOpen Then instream.Dispose()
        ' The Nothing checks cover errors raised before kmlWriter was created, such as a failed
        ' zone or shift conversion.
        If kmlWriter IsNot Nothing Then kmlWriter.Close()
        If kmlWriter IsNot Nothing Then kmlWriter.Dispose()
        If instream2 IsNot Nothing Then instream2.Close()
        Exit Sub
    End Sub

End Class
