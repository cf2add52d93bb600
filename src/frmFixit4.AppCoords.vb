Imports VB = Microsoft.VisualBasic
Partial Public Class frmFixit4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads coordinates in one pass and directions and distances in a second. It solves a linear
    ''' least-squares system for point corrections and orientation terms, then writes the
    ''' coordinates and a distance check to the .prn file.
    ''' </summary>
    Public Sub AppCoords() ' Generates approximate coordinates of all points
        ' This sub does the computations to generate approximate coordinates of all points from the directions
        '   after being read from the input file.
        Dim a(), CCC(), NNN(), HHH(), T(), CB(), DoL(), OBS() As Double, NORM(,) As Double
        Dim PrevPnt(), OldPnt(), SimFrom(), SimTo() As Integer, ORTN(,) As Integer
        Dim PointNumber(), TBS() As Short, W() As Boolean, DoTitle(), PointName() As String
        Dim NewP, OldP, Arc, NumPnts, NumDis, NOPT, Num, CP, I, J, PntOut As Integer
        Dim dirA As Integer, MinA As Integer, Secs As Double
        Dim NoOfNamesX, NoOfNamesY, NoOfNamesH As Integer, Nparams As Short
        Dim TD, TS, TPS, DL, DP, dE, dd1, DiffDist, XDiff, AvX, AvY, AvH As Double
        Dim Line, TitleOut, NOW As String
        Dim D1 As Double = Math.Atan(1) / 45  ' D1 is atn(1)/45 which is 1 degree in radians, which is .017453329
        ' Index 0 is never used because every count starts at 1. Limits are 400 points, 5000
        ' observations and 25 arcs.
        PointNumber = New Short(400) {} : TBS = New Short(5000) {} : DoL = New Double(5000) {} : OBS = New Double(5000) {}
        ORTN = New Integer(25, 400) {}
        PrevPnt = New Integer(5000) {} : OldPnt = New Integer(5000) {} : SimFrom = New Integer(5000) {} : SimTo = New Integer(5000) {}
        CCC = New Double(400) {} : NNN = New Double(400) {} : a = New Double(400) {} : NORM = New Double(400, 400) {}
        CB = New Double(400) {} : HHH = New Double(400) {} : T = New Double(400) {} : W = New Boolean(400) {}
        DoTitle = New String(400) {} : PointName = New String(400) {}
        ''''
        '  Notes:
        ' DoL() will contain the observed PBG or direction in Radians
        ' PrevPnt() will be set to the point name from which we solve
        ' OldPnt() will be set to the point name to which we solve (point name is a short integer to allow names as large as 32767
        '   internal numbers compared with the PointNumber() list.  
        '    If a new point is found (not already existing) then the point number is stored beyond
        '   the last one known from the previously known points.  NumPnts is incremented so that the list stores the points from 
        '   which we can solve.  (Including new ones for which we dont know coordinates
        ' DoTitle() is the same as for the SOLVE sub
        On Error GoTo ENDEROS
        lblStatus.Text = "Inside APP "
        If InFile = "" Then
            MessageBox.Show("Select an input data file before using this button", "Approx coordinate generator")
            Exit Sub
        End If
        ' The last four characters of the input name are replaced. For example, net.dat becomes
        ' net.prn.
        OutFile = VB.Left(InFile, Len(InFile) - 4) + ".prn"
        Dim InputFile As System.IO.StreamReader = New System.IO.StreamReader(InFile)

        Dim outputfile As System.IO.StreamWriter = New System.IO.StreamWriter(OutFile, False)
        outputfile.WriteLine("Approximate coordinate generator. FIXIT4 software version: 13 Dec 2023 For Student Learning *** NOT for commercial use.")
        outputfile.WriteLine("Date and Time of solution: " & Date.Now)
        outputfile.WriteLine("Input file: " & InFile)
        outputfile.WriteLine(" ")

        Dim EndOfFile As Boolean = False
        While Not EndOfFile
            Line = InputFile.ReadLine() '  <<<<<< record read here <<<<<<<<<<
            ' At end of file Line is Nothing. RTrim turns it into an empty string, so this last
            ' pass matches no record type.
            If Line Is Nothing Then
                EndOfFile = True
            End If
            Line = RTrim(Line)
            TitleOut = UCase(VB.Left(Line, 3))
            ' ReadToEnd consumes the rest of the file, so the next ReadLine returns Nothing and
            ' the loop ends.
            If TitleOut = "END" Then
                Line = InputFile.ReadToEnd  'not interested in anything after END
                Line = ""
            End If

            lblStatus.Text = "Reading coordinates" & vbCrLf
            If TitleOut = "TIT" Then outputfile.WriteLine(Line)

            If TitleOut = "COO" Then
                NumPnts = NumPnts + 1
                If NumPnts > 400 Then
                    MessageBox.Show("TOO MANY POINTS for this program" & vbCrLf & Line, "Problem:",
                  MessageBoxButtons.OK, MessageBoxIcon.Error)
                    InputFile.Close()
                    outputfile.Close()
                    Exit Sub
                End If
                If IsNumeric(Mid(Line, 11, 5)) = False Then
                    MessageBox.Show("Point numbers must be integers, problem with: " & Mid(Line, 11, 5) &
                    vbCrLf & "In line: " & Line, "Problem with input file", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    InputFile.Close() : outputfile.Close() : Exit Sub
                End If
                PointNumber(NumPnts) = CShort(Mid(Line, 11, 5))
                DoTitle(NumPnts) = Mid(Line, 17, 3)
                ' W marks given points. The adjustment never moves them.
                If DoTitle(NumPnts) <> "   " Then W(NumPnts) = True 'points with a title have given coordinates
                PointName(NumPnts) = Mid(Line, 21, 15)

                If Mid(Line, 37, 14) <> "              " Then CCC(NumPnts) = CDbl(Mid(Line, 37, 14)) 'Read approxs
                If Mid(Line, 52, 14) <> "              " Then NNN(NumPnts) = CDbl(Mid(Line, 52, 14))
                ' If either coordinate is blank, both are zeroed, so a half-given point starts
                ' from the origin.
                If Mid(Line, 37, 14) = "              " Or Mid(Line, 52, 14) = "              " Then
                    CCC(NumPnts) = 0 : NNN(NumPnts) = 0
                End If
                ' The height field is read only when the line reaches column 67.
                If Len(Line) > 66 Then HHH(NumPnts) = CDbl(Mid(Line, 67, 14))
            End If
        End While

        lblStatus.Text = NumPnts & " points read" & vbCrLf
        InputFile.Close()     ' close the file ready to open it again and read the obs.
        InputFile.Dispose()
        If chkDump.Checked Then
            outputfile.WriteLine("COORDINATE LINES ENTERED FROM INPUT FILE")
            For I = 1 To NumPnts
                outputfile.WriteLine("COORDINATE" & FN(PointNumber(I), 5, 0) & " " & DoTitle(I) & " " & PointName(I) & FN(CCC(I), 14, 3) & FN(NNN(I), 14, 3) & FN(HHH(I), 14, 3) & "    Internal point number: " & I)
            Next
        End If
        ' Find mean coords
        AvX = 0 : AvY = 0 : AvH = 0
        For I = 1 To NumPnts
            AvX = AvX + CCC(I) : AvY = AvY + NNN(I) : AvH = AvH + HHH(I)
            If CCC(I) <> 0 Then NoOfNamesX = NoOfNamesX + 1
            If NNN(I) <> 0 Then NoOfNamesY = NoOfNamesY + 1
            If HHH(I) <> 0 Then NoOfNamesH = NoOfNamesH + 1
        Next I
        If NoOfNamesX > 0 Then AvX = AvX / NoOfNamesX
        If NoOfNamesY > 0 Then AvY = AvY / NoOfNamesY
        If NoOfNamesH > 0 Then AvH = AvH / NoOfNamesH
        lblStatus.Text = lblStatus.Text + vbCrLf + "Reading obs"
        lblStatus.Refresh()
        Nparams = 0 ' Nparams will be the cumulative total of the number of orientation parameters
        NOPT = 0
        ' This second pass reads observations only after every coordinate line is known, so IntN
        ' can match their point numbers.
        InputFile = New System.IO.StreamReader(InFile)
        EndOfFile = False ' Only need to read the direction obs from the master file
        WarnedIntN = True  ' Allow just the next warning.
        While Not EndOfFile
            Line = InputFile.ReadLine() '  <<<<<< record read here <<<<<<<<<<
            If Line Is Nothing Then
                EndOfFile = True
            End If
            Line = RTrim(Line)
            TitleOut = UCase(VB.Left(Line, 3))
            If TitleOut = "END" Then
                Line = InputFile.ReadToEnd  'not interested in anything after END
                Line = ""
            End If
            If TitleOut = "DIR" Or TitleOut = "AZI" Or TitleOut = "PBG" Then
                NOPT = NOPT + 1
                If IsNumeric(Mid(Line, 11, 5)) = False Then
                    MessageBox.Show("Point numbers must be integers, problem with: " & Mid(Line, 11, 5) &
                    vbCrLf & "In line: " & Line, "Problem with input file", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    InputFile.Close()
                    outputfile.Close()
                    Exit Sub
                End If
                If IsNumeric(Mid(Line, 16, 5)) = False Then
                    MessageBox.Show("Point numbers must be integers, problem with: " & Mid(Line, 16, 5) &
                    vbCrLf & "In line: " & Line, "Problem with input file", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    InputFile.Close() : outputfile.Close() : Exit Sub
                End If
                NewP = CShort(Mid(Line, 11, 5))
                OldP = CShort(Mid(Line, 16, 5))
                If NewP = OldP Then
                    MessageBox.Show(" From and To are the same point ! " & vbCrLf & Line, "Problem", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    InputFile.Close() : outputfile.Close() : Exit Sub
                End If
                ' A result of 0 is taken as not found. The point is then appended with zero
                ' coordinates and no title, so it is solved for.
                PrevPnt(NOPT) = IntN(PointNumber, NewP, NumPnts)
                If PrevPnt(NOPT) = 0 Then  ' here we add a point to the end of the input list.
                    NumPnts = NumPnts + 1
                    PointNumber(NumPnts) = NewP
                    CCC(NumPnts) = 0 : NNN(NumPnts) = 0 : HHH(NumPnts) = 0
                    PrevPnt(NOPT) = NumPnts  ' We may solve from a newly created point so we must store PrevPnt 
                    PointName(NumPnts) = "               " : DoTitle(NumPnts) = "   "
                End If
                OldPnt(NOPT) = IntN(PointNumber, OldP, NumPnts)
                If OldPnt(NOPT) = 0 Then
                    NumPnts = NumPnts + 1
                    PointNumber(NumPnts) = OldP
                    CCC(NumPnts) = 0 : NNN(NumPnts) = 0 : HHH(NumPnts) = 0
                    OldPnt(NOPT) = NumPnts ' We may solve to a newly created point so we must store OldPnt
                    PointName(NumPnts) = "               " : DoTitle(NumPnts) = "   "
                End If

                ' Always have an Arc number for justification - that is the description of which point the 
                ' instrument was set  up on to give the obs in this line of the input file

                Arc = 1
                ' If Line is too short, there are no spaces after direction and before the ARC number
                If Len(Line) < 21 Then Arc = 1
                ' Another possibility is that the arc column contains spaces and no number
                If Len(Line) > 21 And Mid(Line, 21, 5) = "     " Then Arc = 1
                ' If not blank, read Arc and check that it is between 1 and 25
                If Len(Line) > 21 And Mid(Line, 21, 5) <> "     " Then Arc = CShort(Mid(Line, 21, 5))
                ' A zero or blank arc counts as arc 1. Arcs outside 1 to 25 would fall outside the
                ' first dimension of ORTN.
                If Arc = 0 Then Arc = 1
                If Arc < 1 Or Arc > 25 Then MessageBox.Show(" ARCs must be between 1 and 25: " & vbCrLf &
                "Line: " & Line & vbCrLf & "Arc: " & Mid(Line, 21, 5), "Error",
                MessageBoxButtons.OK, MessageBoxIcon.Error) : InputFile.Close() : outputfile.Close() : Exit Sub
                ' One orientation parameter is created per pair of arc and instrument point, on
                ' its first occurrence. Later directions from the same set-up share it. For
                ' example, point 2 on arc 1 and then on arc 2 gives parameters 1 and 2.
                If ORTN(Arc, PrevPnt(NOPT)) = 0 Then
                    Nparams = Nparams + 1
                    If Nparams > 900 Then
                        MessageBox.Show("Too many orientation parameters " & Nparams, "Problem", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                    ORTN(Arc, PrevPnt(NOPT)) = Nparams
                End If
                TBS(NOPT) = Arc
                ''' the direction observed is read from the input file and converted into radians in DoL()
                If Mid(Line, 26, 1) <> " " Or Mid(Line, 30, 1) <> " " Or Mid(Line, 33, 1) <> " " Then
                    MessageBox.Show("Columns 26, 30 and 33 in direction obs should be blank, check the formatting of line " & vbCrLf & Line, "Input format error", MessageBoxButtons.OK, MessageBoxIcon.Error) : InputFile.Close() : outputfile.Close() : Exit Sub
                End If
                If IsNumeric(Mid(Line, 27, 3)) = False Then
                    MessageBox.Show(" DIR deg should be a number " & vbCrLf & "In line: " & Line, "Problem with input file", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
                dirA = CShort(Mid(Line, 27, 3))
                If IsNumeric(Mid(Line, 31, 2)) = False Then
                    MessageBox.Show(" DIR min should be a number " & vbCrLf & "In line: " & Line, "Problem with input file", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
                MinA = CShort(Mid(Line, 31, 2))
                If MinA >= 60 Then MessageBox.Show(" Minutes should be < 60 " & vbCrLf & "In line: " & Line, "Problem with input file", MessageBoxButtons.OK, MessageBoxIcon.Error) : InputFile.Close() : outputfile.Close() : Exit Sub
                If IsNumeric(Mid(Line, 34, 7)) = False Then
                    MessageBox.Show(" DIR Seconds should be a number " & vbCrLf & "In line: " & Line, "Problem with input file", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
                Secs = CDbl(Mid(Line, 34, 7))
                If Secs >= 60 Then MessageBox.Show(" Seconds should be < 60 did you forget the decimal point?" & vbCrLf & "In line: " & Line, "Problem with input file", MessageBoxButtons.OK, MessageBoxIcon.Error) : InputFile.Close() : outputfile.Close() : Exit Sub
                ' Degrees, minutes and seconds become decimal degrees, then radians. For example,
                ' 30 15 36 gives 30.26 degrees, or about 0.52814 rad.
                DoL(NOPT) = (dirA + (MinA / 60) + (Secs / 3600)) * D1
                If chkDump.Checked Then
                    outputfile.WriteLine("dir num " & NOPT & " from internal " & PrevPnt(NOPT) & " To " & OldPnt(NOPT) & " is radians = " & DoL(NOPT) & " arc " & Arc &
                                         " nort " & Nparams)
                End If

            End If
            If TitleOut = "H D" Or TitleOut = "HOR" Or TitleOut = "S D" Then ' Now read all the Horizontal distances
                ' Read all the distances and convert to Obs() array, store from and to in SimFrom() and SimTo()
                NumDis = NumDis + 1  ' just indicates that we have a distance obs
                ' The distance is in columns 26-40 and its ends are in columns 11-15 and 16-20, as
                ' for directions.
                OBS(NumDis) = CDbl(Mid(Line, 26, 15))
                ' The point numbers are kept here and turned into indices after the last
                ' direction line, which may name a new point after this line.
                SimFrom(NumDis) = CShort(Mid(Line, 11, 5))
                SimTo(NumDis) = CShort(Mid(Line, 16, 5)) ' Need these 2 points stored in SimFrom() and SimTo()
            End If
        End While
        For I = 1 To NumDis
            NewP = SimFrom(I) : OldP = SimTo(I)
            SimFrom(I) = IntN(PointNumber, NewP, NumPnts)
            SimTo(I) = IntN(PointNumber, OldP, NumPnts)
            ' An end met in neither coordinates nor directions gets index 0. A line at the
            ' mean coordinates is written for it instead.
            If SimFrom(I) = 0 Then
                outputfile.WriteLine(vbCrLf & "COMMENT" & "   CANNOT SOLVE FOR " & NewP & " NO DIRECTIONS FOR IT, Mean of given coords used")
                outputfile.WriteLine(vbCrLf & "COORDINATE" & FN(NewP, 5, 0) & "                   " & FN(AvX, 14, 3) & FN(AvY, 14, 3) & FN(AvH, 14, 3))
            End If
            If SimTo(I) = 0 Then
                outputfile.WriteLine(vbCrLf & "COMMENT" & "   CANNOT SOLVE FOR " & OldP & " NO DIRECTIONS FOR IT, Mean of given coords used")
                outputfile.WriteLine(vbCrLf & "COORDINATE" & FN(OldP, 5, 0) & "                   " & FN(AvX, 14, 3) & FN(AvY, 14, 3) & FN(AvH, 14, 3))
            End If
        Next I

        lblStatus.Text = lblStatus.Text & vbCrLf & (NumDis + NOPT) & " obs read"
        outputfile.WriteLine(NumDis & " distances read " & NOPT & " direction obs read")
        If NOPT = 0 Then outputfile.WriteLine(" No direction obs read so FIXIT4 cannot generate approximate coordinates")
        outputfile.WriteLine(vbCrLf & " ")
        '  Finished reading the direction and distance data, so close the file
        InputFile.Close() : InputFile.Dispose()
        ' The parameters are 2 coordinates per point followed by 2 orientation terms for each orientation parameter,
        '  ORTN() points from the Arc and the instrument point to the orientation parameter.
        Num = 2 * NumPnts + 2 * Nparams
        ' NORM, a, CB and T hold indices up to 400. For example, 150 points and 50 orientation
        ' parameters exactly fill them. End stops the whole application, not just this sub.
        If Num > 400 Then
            MessageBox.Show("There are " & NumPnts & " points and " & Num & " parameters in APPROX" & vbCrLf &
                "TOO MANY PARAMETERS, RECOMPILE OR SPLIT INPUT")
            End
        End If
        ' need to set the Normals matrix to zero.
        For I = 1 To Num
            CB(I) = 0
            For J = 1 To Num
                NORM(I, J) = 0
            Next J
        Next I
        '  all set to 0 so its safe to form the normals
        For CP = 1 To NOPT
            NewP = PrevPnt(CP)
            OldP = OldPnt(CP)
            Arc = TBS(CP)
            TD = CCC(OldP) - CCC(NewP)
            TS = NNN(OldP) - NNN(NewP)
            TPS = 0
            ' A join from coordinates is used only when both ends are given points. Any measured
            ' distance between the two points, in either direction, overrides it, and the last
            ' match in the list wins.
            If W(NewP) And W(OldP) Then TPS = Math.Sqrt(TD ^ 2 + TS ^ 2)
            For I = 1 To NumDis
                If SimFrom(I) = PrevPnt(CP) And SimTo(I) = OldPnt(CP) Then TPS = OBS(I)
                If SimFrom(I) = OldPnt(CP) And SimTo(I) = PrevPnt(CP) Then TPS = OBS(I)
            Next I
            ' now check if TPS (The H dist just found) is <> 0, if it is then we have a non-zero distance to the point.
            ' If not, we have no HOR dist between 2 points, no chance of getting more out of it.
            If TPS = 0 Then
                outputfile.WriteLine(vbCrLf & "COMMENT" & "   NO DIST BETWEEN " & PointNumber(NewP) & " and " & PointNumber(OldP) & " Consider temporarily adding an estimated distance to the input file for this line")
            End If
            '  Now DoL(CP) is the observation, NewP is the internal pt no for From, OldP the one we observed to,
            '                Arc says the Arc number, TPS is the dist.
            If chkDump.Checked Then outputfile.WriteLine("dir num " & FN(CP, 4, 0) & " from internal " & FN(PrevPnt(CP), 4, 0) & " To " & FN(OldPnt(CP), 4, 0) & " is radians = " & FN(DoL(CP), 5, 2) & " dist = " & FN(TPS, 9, 3))
            ' Set up DL and DP, NORM for a OMC with L first:
            DL = TPS * Math.Sin(DoL(CP))
            DP = TPS * Math.Cos(DoL(CP))
            ' The partials must be cleared for every equation, or columns from the previous
            ' direction would carry over.
            For I = 1 To Num
                a(I) = 0
            Next I  ' must set all partials to 0 each time
            ' Point k owns column 2k-1 for Easting and 2k for Northing. Points with given
            ' coordinates (W true) get no partials, so their columns stay empty and are fixed
            ' later.
            If Not W(NewP) Then a(NewP * 2 - 1) = 1  '  NewP here is a pointer to a posn in the PointNumber array
            If Not W(OldP) Then a(OldP * 2 - 1) = -1
            ' Orientation unknowns sit after the 2*NumPnts coordinate columns, two per parameter.
            ' For example, with NumPnts = 3 and ORTN = 1 the Easting equation puts DL in column 7
            ' and DP in column 8.
            a(2 * NumPnts + 2 * ORTN(Arc, NewP) - 1) = DL
            a(2 * NumPnts + 2 * ORTN(Arc, NewP)) = DP
            ' Misclosure for the Easting equation: the coordinate difference minus the component
            ' derived from the observation.
            dE = TD - DL
            If chkDump.Checked Then
                outputfile.WriteLine("OMC, L, M  AND 20 PARTIALS FOR DIFF E " & FN(dE, 10, 3) & FN(DL, 10, 3) & FN(DP, 10, 3) & FN(a(1), 5, 1) & FN(a(2), 5, 1) & FN(a(3), 5, 1) & FN(a(4), 5, 1) & FN(a(5), 5, 1) & FN(a(6), 5, 1) & FN(a(7), 5, 1) & FN(a(8), 5, 1) & FN(a(9), 5, 1) & FN(a(10), 5, 1) & FN(a(11), 5, 1) & FN(a(12), 5, 1) & FN(a(13), 5, 1) & FN(a(14), 5, 1) & FN(a(15), 5, 1) & FN(a(16), 5, 1) & FN(a(17), 5, 1) & FN(a(18), 5, 1) & FN(a(19), 5, 1) & FN(a(20), 5, 1))
            End If
            ' with all the equations for this direction being formed, add them into the N matrix and t vector:
            For I = 1 To Num
                For J = 1 To Num
                    NORM(I, J) = NORM(I, J) + a(I) * a(J)
                Next
                CB(I) = CB(I) + a(I) * dE
            Next
            ' Here we think of the Easting as one eqn, then the Northing as the 2nd:
            For I = 1 To Num
                a(I) = 0
            Next I  ' must set all partials to 0 each time
            If Not W(NewP) Then a(NewP * 2) = 1
            If Not W(OldP) Then a(OldP * 2) = -1
            ' The same two orientation unknowns take DP and -DL here, against DL and DP in the
            ' Easting equation. That swapped, sign-changed pattern makes the pair act as one
            ' rotation with a scale.
            a(2 * NumPnts + 2 * ORTN(Arc, NewP) - 1) = DP
            a(2 * NumPnts + 2 * ORTN(Arc, NewP)) = -DL
            If chkDump.Checked Then
                outputfile.WriteLine("NPT = " & NumPnts & " atpt " & NewP & " arc= " & Arc & " ORTN(ARC, AtPt)= " & ORTN(Arc, NewP) &
                " p 2 * NPT + 2 * ORTN(ARC, AtPt) - 1 " & 2 * NumPnts + 2 * ORTN(Arc, NewP) - 1)
            End If
            dE = TS - DP
            If chkDump.Checked Then
                outputfile.WriteLine("OMC, -M, L AND 40 PARTIALS FOR DIFF N " & FN(dE, 10, 3) & FN(DP, 10, 3) & FN(-DL, 10, 3) & FN(a(1), 5, 1) & FN(a(2), 5, 1) & FN(a(3), 5, 1) & FN(a(4), 5, 1) & FN(a(5), 5, 1) & FN(a(6), 5, 1) & FN(a(7), 5, 1) & FN(a(8), 5, 1) & FN(a(9), 5, 1) & FN(a(10), 5, 1) & FN(a(11), 5, 1) & FN(a(12), 5, 1) & FN(a(13), 5, 1) & FN(a(14), 5, 1) & FN(a(15), 5, 1) & FN(a(16), 5, 1) & FN(a(17), 5, 1) & FN(a(18), 5, 1) & FN(a(19), 5, 1) & FN(a(20), 5, 1) & FN(a(21), 5, 1) & FN(a(22), 5, 1) & FN(a(23), 5, 1) & FN(a(24), 5, 1) & FN(a(25), 5, 1) & FN(a(26), 5, 1) & FN(a(27), 5, 1) & FN(a(28), 5, 1) & FN(a(29), 5, 1) & FN(a(30), 5, 1) & FN(a(31), 5, 1) & FN(a(32), 5, 1) & FN(a(33), 5, 1) & FN(a(34), 5, 1) & FN(a(35), 5, 1) & FN(a(36), 5, 1) & FN(a(37), 5, 1) & FN(a(38), 5, 1) & FN(a(39), 5, 1) & FN(a(40), 5, 1))
            End If

            ' with all the equations for this direction being formed, add them into the N matrix and t vector:
            For I = 1 To Num
                For J = 1 To Num
                    NORM(I, J) = NORM(I, J) + a(I) * a(J)
                Next
                CB(I) = CB(I) + a(I) * dE
            Next
        Next CP
        If chkDump.Checked Then
            outputfile.WriteLine("Normals matrix ")
            For I = 1 To Num
                NOW = ""
                For J = 1 To Num
                    NOW = NOW + FN(NORM(I, J), 6, 2)
                Next
                outputfile.WriteLine(NOW)
            Next
            outputfile.WriteLine("t vector")
            For J = 1 To Num
                outputfile.WriteLine(FN(CB(J), 6, 2))
            Next
        End If
        ' A parameter with nothing on its diagonal has no obs, so it is held fixed at zero correction.
        For I = 1 To Num
            ' Given points and unused orientation slots end up here. Clearing the row and column
            ' and setting the diagonal to 1 keeps NORM invertible. CB = 0 forces a zero correction
            ' for that parameter.
            If NORM(I, I) = 0 Then
                For J = 1 To Num
                    NORM(I, J) = 0 : NORM(J, I) = 0
                Next J
                NORM(I, I) = 1 : CB(I) = 0
            End If
        Next I
        If chkDump.Checked Then
            outputfile.WriteLine("Normals matrix constrained for fixed parameters")
            For I = 1 To Num
                NOW = ""
                For J = 1 To Num
                    NOW = NOW + FN(NORM(I, J), 6, 2)
                Next
                outputfile.WriteLine(NOW)
            Next
            outputfile.WriteLine("t vector")
            For J = 1 To Num
                outputfile.WriteLine(FN(CB(J), 6, 2))
            Next
        End If
        lblStatus.Text = "SOLVING NORMAL EQNS in App"
        ' From here on NORM is used as the inverse of the normals matrix.
        INVERT(NORM, Num)
        If chkDump.Checked Then
            outputfile.WriteLine("Normals matrix after inversion")
            For I = 1 To Num
                NOW = ""
                For J = 1 To Num
                    NOW = NOW + FN(NORM(I, J), 6, 2)
                Next
                outputfile.WriteLine(NOW)
            Next
        End If
        'find coord corrections, t = inv N . CB

        For I = 1 To Num
            T(I) = 0
            For J = 1 To Num
                T(I) = T(I) + NORM(I, J) * CB(J)
            Next J
        Next I
        outputfile.WriteLine("COMMENT" & "  APPROX COORDINATES GENERATED BY APPROX OPTION IN FIXIT4:")
        For I = 1 To NumPnts
            ' Fixed parameters get T = 0, so given coordinates come out unchanged. Only points
            ' without a title move.
            CCC(I) = CCC(I) + T(2 * I - 1)
            NNN(I) = NNN(I) + T(2 * I)
            outputfile.WriteLine("COORDINATE" & FN(PointNumber(I), 5, 0) & " " & DoTitle(I) & " " & PointName(I) & FN(CCC(I), 14, 3) & FN(NNN(I), 14, 3) & FN(HHH(I), 14, 3))
        Next I

        '  To compare coordinates
        lblStatus.Text = "Comparing Coords to dist obs"
        ' output a check, comparing the distance computed from the new coords to the measured dist.

        XDiff = 0
        outputfile.WriteLine(vbCrLf & "Comparison of calculated coordinates and " & NumDis & " distance observations")
        For I = 1 To NumDis
            NewP = PointNumber(SimFrom(I)) : OldP = PointNumber(SimTo(I))
            TD = CCC(SimTo(I)) - CCC(SimFrom(I))
            TS = NNN(SimTo(I)) - NNN(SimFrom(I))
            dd1 = Math.Sqrt(TD * TD + TS * TS)
            DiffDist = Math.Abs(dd1 - OBS(I))
            outputfile.WriteLine("From " & FN(NewP, 4, 0) & " To " & FN(OldP, 4, 0) & " Diff " & FN(DiffDist, 8, 3))
            ' J is reused here to hold the To point of the worst line.
            If DiffDist > XDiff Then XDiff = DiffDist : PntOut = NewP : J = OldP
        Next
        ' The message box appears only above 20 m. The report line below is always written.
        If XDiff > 20 Then MessageBox.Show(" MAX DIFF between measured distance and joins from generated coords is " & FN(XDiff, 10, 3) &
                      "m" & vbCrLf & "If this is large check all obs, both ways, on the line " & PntOut & " - " & J)
        ' Find worst point
        outputfile.WriteLine(" MAX DIFF between measured distance and joins from generated coords is " & FN(XDiff, 10, 3) &
                      "m" & vbCrLf & "If this is large check all obs, both ways, on the line " & PntOut & " - " & J)
        outputfile.Close()
        outputfile.Dispose()
        lblStatus.Text = "Finished. "
        Beep()

        Exit Sub
ENDEROS:
        ' The output file is closed on any error so the partial report is flushed. Either file
        ' is Nothing when opening it failed.
        If outputfile IsNot Nothing Then outputfile.Close() : outputfile.Dispose()
        If InputFile IsNot Nothing Then InputFile.Close()

        MessageBox.Show(" Problem encountered in App sub ")

    End Sub


End Class
