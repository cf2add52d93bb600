' Runs a complete survey network adjustment from a fixed-column text input file when the button is
' clicked, and writes the report to a .prn file with the same base name. The file is read in
' several separate passes. The first pass checks keywords, sets option flags, reads the DSD
' default standard deviations and counts each observation type; those counts choose a 1D, 2D or 3D
' model. The coordinate pass then numbers the free E, N and H parameters and builds the starting
' plan, and the observation pass turns each line into arrays of type, value, standard deviation,
' internal point indexes and orientation-parameter numbers. Optional MIS and JOI passes, and the
' ADJUST or SIMULATE call, hand these arrays to helper routines that write their text into
' txtOut.Text, which is copied into the report after each call. The resulting covariance matrix
' feeds the error ellipse and confidence tables, and every drawing instruction is appended to the
' shared PlanLines array for rePlot.
Partial Public Class frmFixit4
    Inherits System.Windows.Forms.Form

    Private Sub btnLS_Click( _
            ByVal sender As System.Object, _
            ByVal e As System.EventArgs) Handles btnLS.Click
        '
        ' Reads a .INP file, writes a .PRN file with the input observations,
        ' least squares results and coordinates, and fills the plan lines for plotting.
        '
        Dim arcNum, fromPtNum, backPtNum As Short
        Dim cadFlag, covFlag As Boolean
        Dim centringSd, dirSd, distSd, zaCentringSd, heightSd, distPpm, zaSd As Double
        Dim difFlag, dsdFound, edmFlag, eigFlag, atEnd As Boolean
        Dim idx As Short
        Dim joinFlag, l1Flag As Boolean
        Dim maxVs As Single
        Dim maxVsObs As Short
        Dim misFlag As Boolean
        ' Counters filled by the passes below. nObs counts stored observations, nCoordParams
        ' counts free coordinate unknowns, and nOrient counts orientation unknowns, which are
        ' numbered after all coordinate unknowns. nFixedE/N/H count held coordinates, and the
        ' per-keyword counts from the first pass decide which dimension is adjusted.
        Dim dof, nObs, nOrient, nPts, nAng, nAzi, nCoordParams, nHei, nDir, nEpp, nFixedE, nFixedH, nFixedN, nHorDist, nHpp, nNpp, nPbg, nSlope, nDatumParams, nZa As Short
        Dim simFlag As Boolean
        Dim toPtNum As Short
        Dim varFactor As Double
        Dim warnedSameCoords, warnedFormat, warnedLongZa As Boolean
        Dim dumpPlanCodes As Boolean = False
        Dim axisRoot As Single
        Dim designMatrix(,) As Double
        Dim obsArc() As Short
        Dim fromInt As Short
        Dim arcToChord As Double
        Dim obsFrom() As Short
        Dim varSum As Single
        Dim obsBack() As Short
        Dim misclosures() As Double
        Dim code As String
        Dim dirCount() As Short
        Dim covEN As Single
        Dim degrees As Short
        Dim slopeApprox, horDistSq As Double
        Dim decimals As Short
        Dim degToRad As Double
        Dim corrections(), eastings() As Double
        ' For each internal point, paramE, paramN and paramH give the parameter number of its free
        ' E, N or H coordinate. A value of 0 means the coordinate is held, so it has no row or
        ' column in covMatrix and its variance is reported as 0.
        Dim paramE() As Short
        Dim firstTitle As Boolean
        Dim fixedE(), fixedH(), fixedN() As Boolean
        Dim fixCode() As String
        Dim gridScale As Double
        Dim heights() As Double
        Dim lowHeight As Double
        Dim heightObsCount(), paramH() As Short
        Dim highHeight As Double
        Dim htOffset(), htMean() As Double
        Dim planIdx As Integer
        Dim firstReaderOpen, coordReaderOpen, obsReaderOpen, misReaderOpen, joinReaderOpen As Boolean
        Dim jdx, kdx As Short
        Dim lineText As String
        Dim makeCommentedFile As Boolean = False
        ' submm is form-level state that is reset for each run. A SUB line, or a default distance
        ' standard deviation between 0 and 0.5 mm, sets it again, and it adds decimal places to
        ' the coordinate and ellipse tables.
        submm = False
        Dim minutes As Short
        Dim pixelScale As Single = CSng(txtmmpixel.Text)
        Dim northings() As Double
        Dim rowText As String
        Dim noiseValue As Double
        Dim covMatrix(,) As Double
        Dim paramN() As Short
        Dim dimText As String
        Dim nPlanLines As Integer
        Dim nParams As Short
        Dim orientValues(,) As Double
        Dim firstReader, coordReader, obsReader As System.IO.StreamReader
        Dim outWriter As System.IO.StreamWriter
        Dim obsValue() As Double
        Dim obsLabel() As String
        Dim obsCount() As Short
        Dim obsType(750) As String 'Max number of observations
        ReDim fixCode(200) 'Max number of points
        Dim orientFlags(,) As Boolean
        Dim ptNum() As Short
        Dim ellBearing As Single
        Dim orientParam(,) As Short
        Dim outputOpened As Boolean
        Dim plotPoint() As Boolean
        Dim ptRemark() As String
        Dim ptLabel(200) As String
        ReDim ptRemark(200)
        ReDim obsLabel(750)
        ReDim ptNum(200)
        ReDim obsCount(200)
        ReDim obsFrom(750)
        Dim qxxMatrix(,) As Double
        Dim conf1D, conf2D As Double
        Dim obsSd() As Double
        Dim sd, seconds As Double
        Dim plotHeight As Single
        Dim sdH As Double
        Dim semiMajor, semiMinor As Single
        Dim startTime As Date
        Dim plotWidth, scaleX, scaleY As Single
        Dim rhsVector() As Double
        Dim toInt As Short
        Dim obsTo(750) As Short
        ReDim obsBack(750)
        ReDim heightObsCount(200)
        ' Indexed by arc (1-25), or plan number (0-100) in column 1, and internal point; the
        ' value is the orientation parameter number, or 0 if none has been assigned yet.
        ReDim orientParam(100, 200)
        ' Array capacities are fixed here at 750 observations and 200 points. The coordinate and
        ' observation passes check nPts and nObs against these limits before writing past them, so
        ' raising a limit means changing both the ReDim and its matching check.
        ReDim obsArc(750)
        ReDim dirCount(200)
        ReDim eastings(200)
        ReDim northings(200)
        ReDim heights(200)
        ReDim obsValue(750)
        ReDim htOffset(750)
        ReDim htMean(750)
        ReDim obsSd(750)
        ' The normal-equation arrays hold up to 400 parameters. The total is only known after the
        ' observation pass, where nParams above 400 produces a message.
        ReDim qxxMatrix(400, 400)
        ReDim covMatrix(400, 400)
        ReDim rhsVector(400)
        ReDim orientValues(100, 200)
        ReDim corrections(400)
        ' The design matrix has two more rows and columns than the observation and parameter
        ' limits. This leaves room for the two extra EDM parameters that are added to nParams when
        ' edmFlag is set.
        ReDim designMatrix(752, 402)
        ReDim misclosures(750)
        ReDim orientFlags(100, 200)
        ReDim plotPoint(200)
        ReDim fixedE(200)
        ReDim fixedN(200)
        ReDim fixedH(200)
        Dim titleText As String
        Dim varE, varN As Single
        Dim noObsFound As Boolean
        Dim plotX(200) As Single
        Dim plotY(200) As Single
        firstTitle = True
        ReDim paramE(200)
        ReDim paramN(200)
        ReDim paramH(200)
        ' From here on, any run-time error jumps to L0. That includes CDbl or CShort failing on a
        ' malformed field. L0 closes the report and any open readers and shows the input line
        ' being processed.
        On Error GoTo L0
        ' Atan(1) is pi/4, so dividing by 45 gives pi/180, the number of radians in one degree.
        degToRad = Math.Atan(1.0) / 45.0
        gridScale = 1.0
        noiseValue = 0
        nPlanLines = 0
        ' Shared flags are reset so that warnings shown once per run in the helper routines can
        ' appear again on this run.
        WarnedIntN = False
        If Checktip.Checked Then tip = True
        If Not Checktip.Checked Then tip = False
        txtOut.Text = Nothing
        lblVF.Text = Nothing
        txtsf.Text = 1.0#
        ' PlanLines is shared with the plotting code. Every entry is cleared so nothing from a
        ' previous run is redrawn, and nPlanLines starts again from 0.
        For planIdx = 1 To maxnumplanlines
            PlanLines(planIdx) = Nothing
        Next planIdx
        '
        ' Input file MUST have a name
        If InFile = "" Then
            MessageBox.Show("Select an input data file before using this button", "FIXIT4")
            Exit Sub
        End If
        ' The last four characters of InFile, which are assumed to be an extension such as .inp,
        ' are replaced with .prn. The DW file name under StaffV is built the same way.
        OutFile = Strings.Left(InFile, Len(InFile) - 4) & ".prn"
        If StaffV Then
            OutDWFile = Strings.Left(InFile, Len(InFile) - 4) & "DW.inp"
        End If
        firstReader = New System.IO.StreamReader(InFile)
        firstReaderOpen = True
        ' outputOpened stays False until the StreamWriter constructor returns. If opening fails,
        ' for example because the .prn file is locked by another program, L0 therefore shows the
        ' file-open message instead of the input-error message.
        outputOpened = False
        outWriter = New System.IO.StreamWriter(OutFile, False)
        outputOpened = True 'Output text file
        '
        outWriter.WriteLine("FIXIT4 software version: 13 Dec 2023 For Student Learning *** NOT for commercial use.")
        startTime = Date.Now   'Used to calculate elapsed time
        outWriter.WriteLine("Date and Time of solution: " & Date.Now)
        outWriter.WriteLine("Input file: " & InFile)
        outWriter.WriteLine(" ")
        titleText = " "
        If tip Then outWriter.WriteLine(" -------- Coach's Tips --------------------------------")
        If tip Then outWriter.WriteLine(" The suggestions labelled 'Tip' in this file are designed to help you learn and to improve your analysis.")
        If tip Then outWriter.WriteLine(" With experience you should be able to work without them. ")
        If tip Then outWriter.WriteLine(" These tips are offered without guarantee of relevance or accuracy. Do not rely on them. ")
        If tip Then outWriter.WriteLine(" ")
        Dim tolerance, curvatureErr As Double
        Dim commentFile As String
        Dim commentReader As System.IO.StreamReader
        Dim commentWriter As System.IO.StreamWriter
        Dim lineLen As Short
        Dim loopPts() As Short
        Dim nLoopPts As Short
        Dim misReader As System.IO.StreamReader
        Dim fromParamE, toParamE, fromParamH, toParamH, fromParamN, toParamN As Short
        Dim joinReader As System.IO.StreamReader
        ' First pass: the whole file is read only to validate keywords and characters, switch on
        ' option flags, read the DSD defaults and count each observation type. No point or
        ' observation is stored yet, so the flags are all known before any later pass starts.
        Do Until atEnd
            ' At end of file ReadLine returns Nothing. atEnd is set, but the loop body still runs
            ' once more, and RTrim turns Nothing into an empty string that every test below
            ' ignores.
            lineText = firstReader.ReadLine
            If lineText Is Nothing Then atEnd = True
            lineText = RTrim(lineText)
            code = UCase(Strings.Left(lineText, 3))
            ' An END line consumes the rest of the file with ReadToEnd, so the next ReadLine
            ' returns Nothing and the loop stops. Lines after END are never checked or counted,
            ' and every later pass stops at END in the same way.
            If code = "END" Then
                lineText = firstReader.ReadToEnd
                lineText = ""
            End If
            ' Comment lines may hold any symbols
            If code <> "COM" Then
                ' Only the first 100 columns are scanned. A character code below 32, such as a
                ' tab, or above 122, beyond lowercase z, raises a single warning for the whole run
                ' because warnedFormat is then set.
                For idx = 1 To 100
                    If idx <= Len(lineText) Then
                        If (Asc(Mid(lineText, idx, 1)) < 32 Or Asc(Mid(lineText, idx, 1)) > 122) And Not warnedFormat Then
                            MessageBox.Show("Input Line may contain a NON valid symbol in column " & idx & " TABs etc are not allowed." & vbCrLf & "It appears as: " & vbCrLf & lineText & vbCrLf & vbCrLf & "Check the input file for similar errors in other lines")
                            warnedFormat = True ' We warn the user after the first instance of an error of a given type
                        End If
                    End If
                Next idx
            End If
            ' Only the first three letters of a keyword are compared, so COORD, COORDINATE and COO
            ' all match. Blank lines and lines shorter than three characters are accepted. Any
            ' other keyword gives one message and sets warnedFormat, which also silences the
            ' character check and several later column warnings.
            If Len(lineText) < 3 Or code = "ERR" Or code = "DSD" Or code = "COO" Or code = "S D" Or
            code = "H D" Or code = "HEI" Or code = "NOI" Or code = "DIR" Or code = "ANG" Or
            code = "ZEN" Or code = "ZA " Or code = "EPP" Or code = "NPP" Or code = "HPP" Or
            code = "EIG" Or code = "SIM" Or code = "RED" Or code = "COV" Or code = "TIT" Or
            code = "PLA" Or code = "COM" Or code = "PBG" Or code = "GSF" Or code = "HOR" Or
            code = "DIF" Or code = "END" Or code = "AZI" Or code = "JOI" Or code = "EDM" Or code = "L1R" Or
            code = "MIS" Or code = "CAD" Or code = "APP" Or code = "SUB" Or code = "SLO" Or lineText = "" Then
            Else
                If Not warnedFormat Then MessageBox.Show(lineText & vbCrLf & "Contains an unknown or incorrect keyword" & vbCrLf & "Keywords occupy the first 10 columns, do not start rest of line before col 11" & vbCrLf & vbCrLf & "Check the input file for similar errors in other lines")
                warnedFormat = True ' We warn the user about this type of error only once.
            End If
            '
            If code = "APP" Then
                ' An APP line ends this handler at once. The report and the first reader are
                ' closed and AppCoords runs instead of an adjustment, so nothing later in the file
                ' is processed here.
                outWriter.Close()
                outWriter.Dispose()
                firstReader.Close()
                lblStatus.Text = "Generating App Coords"
                AppCoords()
                Exit Sub
            End If
            '
            If code = "TIT" Then
                ' Every TIT line is written to the report. Only the first one becomes
                ' PlanLines(1), the plot title, and the title text starts at column 11.
                outWriter.WriteLine(" Data Title: " & Mid(lineText, 11))
                titleText = Mid(lineText, 11)
                If firstTitle Then
                    PlanLines(1) = "Data Title: " & titleText
                End If
                firstTitle = False
            End If
            ' Each of these keywords only switches a flag on. Where it appears in the file does
            ' not matter, because all later passes begin after this loop has read the whole file.
            If code = "SIM" Then simFlag = True
            If code = "DIF" Then difFlag = True
            If code = "JOI" Then joinFlag = True
            If code = "MIS" Then misFlag = True
            If code = "COV" Then covFlag = True
            If code = "CAD" Then cadFlag = True
            If code = "EDM" Then edmFlag = True
            If code = "SUB" Then submm = True
            If code = "L1R" Then
                l1Flag = True
                outWriter.WriteLine(vbCrLf & " L1 Norm solution, NOT Least Squares. Minimises |v/s| ")
            End If
            ' The grid scale factor in columns 11-20 multiplies every observed H D distance in the
            ' observation pass. A blank field leaves it at 1.
            If code = "GSF" And Mid(lineText, 11, 10) <> "          " Then gridScale = CDbl(Mid(lineText, 11, 10))
            If code = "EIG" Then eigFlag = True
            ' The noise value is added to the normal-equation diagonal elsewhere; here it is only
            ' reported. The equivalent constraint is 1/(1000 × sqrt(noise)) metres, so a value of
            ' 0.000001 gives 1/(1000 × 0.001) = 1 m.
            If code = "NOI" Then
                noiseValue = CDbl(Mid(lineText, 11, 10))
                outWriter.WriteLine("")
                outWriter.WriteLine("Noise value added to diagonal terms of Normals matrix = " & noiseValue)
                outWriter.WriteLine("which is equivalent to a constraint on a coordinate of +/- " & FN(1 / (1000 * Math.Sqrt(noiseValue)), 7, 1) & " metres (standard deviation).")
            End If
            ' A later DSD or ERR line replaces all seven defaults, and fields it leaves blank are
            ' reset to 0. The fields are 10 columns wide from column 11: distance mm, ppm,
            ' direction seconds, centring mm, height difference mm, ZA seconds, and ZA
            ' height-of-instrument and target mm.
            If code = "ERR" Or code = "DSD" Then
                If dsdFound Then MessageBox.Show("WARNING: The file contains a duplicate DSD (or ERROR) card." & vbCrLf & "FIXIT4 allows only one line for default standard deviations")
                dsdFound = True
                distSd = 0
                distPpm = 0
                dirSd = 0
                centringSd = 0
                heightSd = 0
                zaSd = 0
                zaCentringSd = 0
                ' Each Len test needs the line to reach past the first column of its field. A
                ' one-character value sitting alone in column 11 at the very end of the line is
                ' therefore treated as blank.
                If Len(lineText) > 11 And Mid(lineText, 11, 10) <> "          " Then distSd = CDbl(Mid(lineText, 11, 10))  'millimetres
                If Len(lineText) > 21 And Mid(lineText, 21, 10) <> "          " Then distPpm = CDbl(Mid(lineText, 21, 10))  'ppm
                If Len(lineText) > 31 And Mid(lineText, 31, 10) <> "          " Then dirSd = CDbl(Mid(lineText, 31, 10))  'seconds
                If Len(lineText) > 41 And Mid(lineText, 41, 10) <> "          " Then centringSd = CDbl(Mid(lineText, 41, 10))  'millimetres
                If Len(lineText) > 51 And Mid(lineText, 51, 10) <> "          " Then heightSd = CDbl(Mid(lineText, 51, 10))  'millimetres
                If Len(lineText) > 61 And Mid(lineText, 61, 10) <> "          " Then zaSd = CDbl(Mid(lineText, 61, 10))  'seconds
                If Len(lineText) > 71 And Mid(lineText, 71, 10) <> "          " Then zaCentringSd = CDbl(Mid(lineText, 71, 10))  'millimetres
            End If
            '
            If distSd < 0.5 And distSd > 0 Then submm = True
            ' These counts decide the dimension and the report summary. H D and HOR, S D and SLO,
            ' and ZA and ZEN are synonyms counted together.
            If code = "DIR" Then nDir = nDir + 1
            If code = "ANG" Then nAng = nAng + 1
            If code = "PBG" Then nPbg = nPbg + 1
            If code = "ZA " Or code = "ZEN" Then nZa = nZa + 1
            If code = "S D" Or code = "SLO" Then nSlope = nSlope + 1
            If code = "H D" Or code = "HOR" Then nHorDist = nHorDist + 1
            If code = "HEI" Then nHei = nHei + 1
            If code = "AZI" Then nAzi = nAzi + 1
            If code = "EPP" Then nEpp = nEpp + 1
            If code = "NPP" Then nNpp = nNpp + 1
            If code = "HPP" Then nHpp = nHpp + 1
            ' A line starting with SD or SDI stops the run outright, closing the reader and the
            ' report, instead of giving only the unknown-keyword warning. The HD check below works
            ' the same way.
            If code = "SDI" Or code = "SD " Then
                MessageBox.Show(" You have an observation labelled SD if it is a slope distance it should be S D")
                firstReader.Close()
                outWriter.Close()
                Exit Sub
            End If
            If code = "HDI" Or code = "HD " Then
                MessageBox.Show(" You have an observation labelled HD if it is a distance it should be H D")
                firstReader.Close()
                outWriter.Close()
                Exit Sub
            End If
        Loop
        ' The model starts as 3D and the tests below may override it. These are radio buttons, so
        ' setting one Checked clears the others and the last true test wins. A file with none of
        ' the listed observation kinds passes both tests and ends up 2D.
        opt3D.Checked = True 'Default
        ' Display check boxes are cleared for observation kinds the file does not contain.
        If nDir = 0 Then checkdir.Checked = False
        If nZa = 0 Then Checkza.Checked = False
        If nHei = 0 Then Checkhei.Checked = False
        If nAzi = 0 Then Checkazi.Checked = False
        '
        If nDir = 0 And nHorDist = 0 And nSlope = 0 And nAzi = 0 And nZa = 0 And nEpp = 0 And nNpp = 0 Then
            opt1D.Checked = True
            If nEpp > 0 Then MessageBox.Show("Don't include EPP observations in a 1D network")
            If nNpp > 0 Then MessageBox.Show("Don't include NPP observations in a 1D network")
        End If
        ' 2D is chosen when there are no height-bearing observations: no HEI, ZA, S D or HPP. A
        ' file with directions and HEI but no ZA or S D therefore remains 3D.
        If nHei = 0 And nZa = 0 And nSlope = 0 And nHpp = 0 Then
            opt2D.Checked = True
            If nHpp > 0 Then MessageBox.Show("Don't include HPP observations in a 2D network")
        End If
        outWriter.WriteLine(" ")
        dimText = ""
        ' dimText is a one-line summary for the report. Extra kinds are appended in a fixed order
        ' whatever order they have in the file.
        If opt1D.Checked Then dimText = "1D - Heights only adjustment: " & nHei & " delta Height observations"
        If opt2D.Checked Then dimText = "2D adjustment: " & nDir & " directions, " & nHorDist & " distances"
        If opt3D.Checked Then dimText = "3D adjustment: " & nDir & " directions, " & nHorDist & " hor distances, " & nSlope & " slope distances, " & nZa & " ZA obs"
        If opt3D.Checked And nHei > 0 Then dimText = dimText & ", " & nHei & " delta Height observations"
        If nEpp > 0 Then dimText = dimText & ", " & nEpp & " Easting point position (EPP) observations"
        If nNpp > 0 Then dimText = dimText & ", " & nNpp & " Northing point position (NPP) observations"
        If nHpp > 0 Then dimText = dimText & ", " & nHpp & " Height point position (HPP) observations"
        If nPbg > 0 Then dimText = dimText & ", " & nPbg & " plan bearings"
        If nAzi > 0 Then dimText = dimText & ", " & nAzi & " azimuths"
        If nAng > 0 Then dimText = dimText & ", " & nAng & " angles"
        outWriter.WriteLine(dimText)
        ' This is only a warning; the run continues. Directions get one orientation unknown per
        ' arc and point, while plan bearings get one per plan number.
        If nPbg > 0 And nDir > 0 Then MessageBox.Show(" Don't mix plan bearings and directions in same input file, FIXIT orientation parameter problems!")
        ' With EDM set, two more parameters are added after the parameter-count check further
        ' down.
        If edmFlag Then outWriter.WriteLine("One additive constant and one scale factor will be determined for all distances")
        If gridScale <> 1 Then
            outWriter.WriteLine(vbCrLf & " All input distances have been multiplied by the grid scale factor: " & gridScale & vbCrLf & " H D measurements displayed below are the converted values.")
        End If
        '
        outWriter.WriteLine(" ")
        outWriter.WriteLine("Default standard deviations: (with apriori variance factor = 1)")
        '
        If Not dsdFound Then
            ' Without a DSD line, the distance, direction, height and ZA defaults become 1 and the
            ' ppm and centring terms become 0. This keeps every default standard deviation
            ' non-zero.
            MessageBox.Show(" No DSD (default standard deviation) line was entered, this solution will use 1 and 0. Add a DSD line in input file")
            distSd = 1
            distPpm = 0
            dirSd = 1
            centringSd = 0
            heightSd = 1
            zaSd = 1
            zaCentringSd = 0
        End If
        If opt2D.Checked Or opt3D.Checked Then
            outWriter.WriteLine("Distances " & distSd.ToString("F") & " mm + " & distPpm.ToString("F") & " ppm, the constant part includes centring errors")
            ' ppm is divided by 1000 so that multiplying by a distance in metres gives
            ' millimetres. For example, 3 ppm over 500 m gives 500 × 0.003 = 1.5 mm, which is
            ' added to the constant part.
            distPpm = distPpm / 1000
            If nDir > 0 Then outWriter.WriteLine("Directions " & dirSd.ToString("F") & " sec and " & centringSd.ToString("F") & " mm centring std dev at inst and at target")
            If nPbg > 0 Then outWriter.WriteLine("Plan Bearings " & dirSd.ToString("F") & " sec and " & centringSd.ToString("F") & " mm centring std dev at each end of line")
            ' Multiplying the centring error in mm by this factor gives arc seconds times metres.
            ' Dividing by the line length in metres later then yields seconds. For example, 1 mm
            ' becomes 206.26, and on a 100 m line sqrt(2 × 206.26² / 10000) is about 2.92 seconds.
            centringSd = centringSd * 206.264806247135
        End If
        If opt1D.Checked Or opt3D.Checked Then outWriter.WriteLine("Height Diff " & heightSd.ToString("F") & " mm ")
        If opt3D.Checked Then
            outWriter.WriteLine("ZA " & zaSd.ToString("F") & " sec and " & zaCentringSd.ToString("F") & " mm Hi and Ht std dev")
            ' The ZA height-of-instrument and target error is scaled the same way and is later
            ' divided by the approximate slope distance of each ZA line.
            zaCentringSd = zaCentringSd * 206.264806247135
        End If
        If nAng > 0 Then outWriter.WriteLine("Angles " & dirSd.ToString("F") & " sec ")
        firstReader.Close()
        firstReader.Dispose()
        '
        lblStatus.Text = "Reading coordinates"
        ' Second pass: only COO lines are read here. Every coordinate must be known before
        ' observations are read, because observation lines are resolved to internal point indexes
        ' and orientation parameters are numbered after the final coordinate-parameter count.
        coordReader = New System.IO.StreamReader(InFile)
        coordReaderOpen = True
        outWriter.WriteLine(" " & vbCrLf & " Input coordinates")
        If opt2D.Checked Then
            outWriter.WriteLine(" Pt  Fixed        E             N")
        Else
            outWriter.WriteLine(" Pt  Fixed        E             N             H")
        End If
        '
        decimals = 4
        ' The coordinate listing uses 4 decimals, or 5 when sub-millimetre work is flagged.
        If submm Then decimals = 5
        atEnd = False
        Do Until atEnd
            lineText = coordReader.ReadLine
            If lineText Is Nothing Then atEnd = True
            lineText = RTrim(lineText)
            code = UCase(Strings.Left(lineText, 3))
            If code = "END" Then
                lineText = coordReader.ReadToEnd
                lineText = ""
            End If
            '
            If code = "COO" Then 'Coordinate line of input file
                ' The limit of 200 points matches the ReDim sizes above. Exceeding it closes the
                ' reader and the report and ends the run.
                nPts = nPts + 1
                If nPts > 200 Then
                    MessageBox.Show("TOO MANY POINTS for this program" & vbCrLf & lineText, "Problem:", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    coordReader.Close()
                    outWriter.Close()
                    Exit Sub
                End If
                ' Point numbers are read from columns 11-15. A non-numeric value stops the run
                ' before CShort could fail.
                If Not IsNumeric(Mid(lineText, 11, 5)) Then
                    MessageBox.Show("Point numbers must be integers, problem with: " & Mid(lineText, 11, 5) & vbCrLf & "In line: " & lineText, "Problem with input file", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    coordReader.Close()
                    outWriter.Close()
                    Exit Sub
                End If
                ' The internal index nPts, not the user's point number, addresses every per-point
                ' array. ptNum maps the index back to the number for lookups and output.
                ptNum(nPts) = CShort(Mid(lineText, 11, 5))       'Point number read from input file
                ' Check there are no other coordinate lines for this point
                For idx = 1 To nPts - 1
                    ' A duplicate point number is only warned about. Both entries stay in the list
                    ' and each gets its own parameters.
                    If ptNum(nPts) = ptNum(idx) Then
                        MessageBox.Show("More than one COORDINATE line in INP file for point " & ptNum(nPts), "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If
                Next idx
                ' In 1D, E and N are held for every point so that only heights become unknowns; in
                ' 2D, heights are held. This is set before the fix letters are read, so a letter
                ' can only add fixing, never remove it.
                If opt1D.Checked Then fixedE(nPts) = True
                If opt1D.Checked Then fixedN(nPts) = True
                If opt2D.Checked Then fixedH(nPts) = True
                ' Column 16 separates the point number from the fix letters. Anything there
                ' suggests the fields are shifted, so the run stops.
                If Mid(lineText, 16, 1) <> " " Then
                    MessageBox.Show(lineText & "Probable error in this line, column 16 should be blank")
                    coordReader.Close()
                    outWriter.Close()
                    Exit Sub
                End If
                ' E, N or H may appear in any of columns 17-19, in any order and in either case.
                ' For example, NE in columns 17-18 holds both plan coordinates of the point.
                If UCase(Mid(lineText, 17, 1)) = "E" Then fixedE(nPts) = True
                If UCase(Mid(lineText, 18, 1)) = "E" Then fixedE(nPts) = True
                If UCase(Mid(lineText, 19, 1)) = "E" Then fixedE(nPts) = True
                '
                If UCase(Mid(lineText, 17, 1)) = "N" Then fixedN(nPts) = True
                If UCase(Mid(lineText, 18, 1)) = "N" Then fixedN(nPts) = True
                If UCase(Mid(lineText, 19, 1)) = "N" Then fixedN(nPts) = True
                '
                If UCase(Mid(lineText, 17, 1)) = "H" Then fixedH(nPts) = True
                If UCase(Mid(lineText, 18, 1)) = "H" Then fixedH(nPts) = True
                If UCase(Mid(lineText, 19, 1)) = "H" Then fixedH(nPts) = True
                ' An X in column 20 means the point is not plotted
                If UCase(Mid(lineText, 20, 1)) = "X" Then
                    plotPoint(nPts) = False
                Else
                    plotPoint(nPts) = True
                End If
                ' The label takes columns 21-35. When chkPtNames is set, it is later drawn in
                ' place of the point number unless it is all blank.
                ptLabel(nPts) = Mid(lineText, 21, 15)
                '
                If Len(lineText) < 36 Then
                    ' Easting starts at column 37, so a line shorter than 36 characters cannot
                    ' hold any coordinates and the run stops.
                    MessageBox.Show("Coordinate values are blank. " & vbCrLf & "You need to enter approx or known coordinates for all points." & vbCrLf & "Line: " & lineText, "Problem with input file", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    coordReader.Close()
                    outWriter.Close()
                    Exit Sub
                End If
                ' This check and the column 51 check are skipped once warnedFormat has been set by
                ' any earlier warning. In that case the value is read as it stands.
                If Mid(lineText, 36, 1) <> " " And Not warnedFormat Then
                    warnedFormat = True
                    MessageBox.Show(lineText & "Probable error in this line, column 36 should be blank")
                    coordReader.Close()
                    outWriter.Close()
                    Exit Sub
                End If
                ' Easting is in columns 37-50 and northing in 52-65. A blank field leaves the
                ' value at 0, and the test that follows rejects that outside 1D.
                If Mid(lineText, 37, 14) <> "              " Then eastings(nPts) = CDbl(Mid(lineText, 37, 14))
                If Mid(lineText, 51, 1) <> " " And Not warnedFormat Then
                    warnedFormat = True
                    MessageBox.Show(lineText & "Probable error in this line, column 51 should be blank")
                    coordReader.Close()
                    outWriter.Close()
                    Exit Sub
                End If
                If Mid(lineText, 52, 14) <> "              " Then northings(nPts) = CDbl(Mid(lineText, 52, 14))
                ' In 1D, blank E or N is allowed because plan position is used only for drawing.
                ' Elsewhere both are required as approximate or known values.
                If (Mid(lineText, 37, 14) = "              " Or Mid(lineText, 52, 14) = "              ") And Not opt1D.Checked Then
                    MessageBox.Show("E or N coordinate is blank/empty " & vbCrLf & "You need to enter approx or known coordinates for all points." & vbCrLf & "Line: " & lineText, "Problem with input file", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    coordReader.Close()
                    outWriter.Close()
                    Exit Sub
                End If
                ' Height is read from columns 67-80 only outside 2D, and only when the line
                ' reaches column 67. Otherwise it stays 0.
                If Not opt2D.Checked And Len(lineText) > 66 Then heights(nPts) = CDbl(Mid(lineText, 67, 14))
                ' fixCode is a four-character code: positions 1-3 hold E, N or H for held
                ' coordinates and position 4 holds X for an unplotted point. It is printed in the
                ' coordinate listing and passed to ADJUST.
                fixCode(nPts) = "    "
                ' Free coordinates get consecutive parameter numbers in point order, E then N then
                ' H. For example, in 3D a first point with no fix letters gets 1, 2 and 3, and a
                ' second point marked EN gets only H = 4.
                If fixedE(nPts) Then
                    Mid(fixCode(nPts), 1, 1) = "E"
                    nFixedE = nFixedE + 1
                Else
                    nCoordParams = nCoordParams + 1
                    paramE(nPts) = nCoordParams
                End If
                If fixedN(nPts) Then
                    Mid(fixCode(nPts), 2, 1) = "N"
                    nFixedN = nFixedN + 1
                Else
                    nCoordParams = nCoordParams + 1
                    paramN(nPts) = nCoordParams
                End If
                If fixedH(nPts) Then
                    Mid(fixCode(nPts), 3, 1) = "H"
                    nFixedH = nFixedH + 1
                Else
                    nCoordParams = nCoordParams + 1
                    paramH(nPts) = nCoordParams
                End If
                If Not plotPoint(nPts) Then
                    Mid(fixCode(nPts), 4, 1) = "X"
                End If
                ' The remark in columns 81-100 is echoed in the coordinate listing.
                If Len(lineText) > 80 Then ptRemark(nPts) = Mid(lineText, 81, 20)
                If opt2D.Checked Then
                    outWriter.WriteLine(FN(ptNum(nPts), 5, 0) & " " & fixCode(nPts).ToString & FN(eastings(nPts), 14, decimals) & FN(northings(nPts), 14, decimals) & " " & ptRemark(nPts))
                Else
                    outWriter.WriteLine(FN(ptNum(nPts), 5, 0) & " " & fixCode(nPts).ToString & FN(eastings(nPts), 14, decimals) & FN(northings(nPts), 14, decimals) & FN(heights(nPts), 14, decimals) & " " & ptRemark(nPts))
                End If
            End If
        Loop
        ' This is only a message. With no points, later steps index point 1 and may reach L0.
        If nPts < 1 Then
            MessageBox.Show("Your file has no COORDINATE lines!", "Check input file")
        End If
        outWriter.WriteLine(" ")
        If chkDump.Checked Then
            ' The dump lists each internal index beside the user's point number and its E, N and H
            ' parameter numbers. A 0 marks a held coordinate.
            outWriter.WriteLine(" Parameter numbers")
            outWriter.WriteLine(" There are " & nFixedE & " fixed E parameters, " & nFixedN & " fixed N parameters, and " & nFixedH & " fixed H parameters.")
            outWriter.WriteLine(" Internal pt num, Orig pt num, Parameter numbers for E N H ")
            For idx = 1 To nPts
                outWriter.WriteLine(" " & idx & "  " & ptNum(idx) & "  " & paramE(idx) & "  " & paramN(idx) & "  " & paramH(idx))
            Next idx
            outWriter.WriteLine(" Number of coordinate parameters: " & nCoordParams)
        End If
        ' Find and list points in nearly the same location
        If chkFindNear.Checked Then
            ' A reply that is not a number makes CDbl fail, which goes to L0.
            tolerance = 5
            tolerance = CDbl(InputBox("Enter search tolerance in metres", "Tol", "5"))
            outWriter.WriteLine("List of points with coordinates within " & tolerance & " metres of another point ")
            outWriter.WriteLine("Coordinates from input file NOT adjusted coordinates. ")
            For idx = 1 To nPts - 1
                For jdx = idx + 1 To nPts
                    ' The test is a square window: both |dE| and |dN| must be below the tolerance.
                    ' Two points 4 m apart in E and 4 m apart in N match a 5 m tolerance even
                    ' though they are about 5.66 m apart. Each pair is listed once because jdx
                    ' starts after idx.
                    If Math.Abs(eastings(idx) - eastings(jdx)) < tolerance And Math.Abs(northings(idx) - northings(jdx)) < tolerance Then
                        outWriter.WriteLine(FN(ptNum(idx), 5, 0) & " and " & FN(ptNum(jdx), 5, 0) & " are close to each other, del E " & FN(Math.Abs(eastings(idx) - eastings(jdx)), 6, 3) & " del N " & FN(Math.Abs(northings(idx) - northings(jdx)), 6, 3))
                    End If
                Next jdx
            Next idx
            outWriter.WriteLine(" Finished finding nearby points" & vbCrLf)
        End If

        ' Program needs to draw point 1 before lines to other points can be done
        If Not plotPoint(1) Then
            ' The extent search below starts from point 1 without checking plotPoint. Forcing it
            ' to be plotted keeps the plan extents tied to a drawn point.
            MessageBox.Show("Current version of Fixit requires you to plot the first point in the list, if you don't want to plot that point move it down the coord list")
            plotPoint(1) = True
        End If
        'Find the maximum and minimum values of approx coordinates so plan fits on screen
        MaxE = CSng(eastings(1))
        MinE = CSng(eastings(1))
        MaxN = CSng(northings(1))
        MinN = CSng(northings(1))
        ' Only plotted points can widen the extents, so points marked X in column 20 may fall
        ' outside the drawn area.
        For kdx = 2 To nPts
            If CSng(eastings(kdx)) < MinE And plotPoint(kdx) Then
                MinE = CSng(eastings(kdx))
            End If
            If CSng(northings(kdx)) < MinN And plotPoint(kdx) Then
                MinN = CSng(northings(kdx))
            End If
            If CSng(eastings(kdx)) > MaxE And plotPoint(kdx) Then
                MaxE = CSng(eastings(kdx))
            End If
            If CSng(northings(kdx)) > MaxN And plotPoint(kdx) Then
                MaxN = CSng(northings(kdx))
            End If
        Next kdx
        ' When every plotted point shares one position, no scale can be computed. No screen
        ' coordinates or point lines are made, and PlanLines keeps only the title.
        If MinE = MaxE And MinN = MaxN Then
            MessageBox.Show("All points have same E and N coords, so no plot")
        Else
            ' A range of zero in one axis is widened to 0.1 m so the scale division below stays
            ' finite.
            If MaxE = MinE Then
                MaxE = MinE + 0.1F
            End If
            If MaxN = MinN Then
                MaxN = MinN + 0.1F
            End If
            plotWidth = picPlan.Width
            plotHeight = picPlan.Height
            Xmax = plotWidth
            Ymax = plotHeight
            ' The margins are 150 pixels across and 50 down, and the smaller of the two scales is
            ' used so the whole network fits. For example, a 1000 × 600 picture spanning 400 m in
            ' E and 200 m in N gives 850/400 = 2.125 and 550/200 = 2.75, so 2.125 pixels per metre
            ' is used.
            scaleX = (plotWidth - 150) / (MaxE - MinE)
            scaleY = (plotHeight - 50) / (MaxN - MinN)
            sfpixperm = scaleX
            If scaleY < scaleX Then sfpixperm = scaleY
            ' MinE and MaxN are moved so the network's centre lands at the picture's centre. With
            ' 1000 pixels at 2.125 pixels per metre, MinE becomes the mid easting minus 235.3 m.
            ' These two values are later used to place adjusted points and ellipses.
            MinE = CSng((MaxE + MinE) / 2 - plotWidth / (2 * sfpixperm))
            MaxN = CSng((MaxN + MinN) / 2 + plotHeight / (2 * sfpixperm))

            For idx = 1 To nPts
                ' Screen y grows downward, so y is measured from MaxN down. A larger northing
                ' therefore gives a smaller y.
                plotX(idx) = CSng((eastings(idx) - MinE) * sfpixperm)
                plotY(idx) = CSng((MaxN - northings(idx)) * sfpixperm)
            Next idx

            PlanLines(2) = "FIXIT4 screen coord data for plotting network plan"
            PlanLines(3) = plotWidth & " " & plotHeight & " " & sfpixperm & " " & MinE & " " & MaxE & " " & MinN & " " & MaxN & " pixels wide = max x, pixels high = max y, scalefactor pixels per m, e E n N "
            nPlanLines = 3
            For idx = 1 To nPts
                If plotPoint(idx) Then
                    nPlanLines = nPlanLines + 1
                    ' An NS record marks a starting position. Its columns are the point number,
                    ' then x and y, each in a fixed-width field.
                    PlanLines(nPlanLines) = "NS" & FN(ptNum(idx), 5, 0) & FN(plotX(idx), 10, 3) & FN(plotY(idx), 10, 3)
                    ' The fixed-point symbols depend on the model. In 1D a held height gets a
                    ' filled CF square. In 2D, holding E or N gives a hollow CH square, and
                    ' holding both adds a filled one. In 3D, any held coordinate gives a hollow
                    ' square, and a filled one is added only when all three are held.
                    If opt1D.Checked And fixedH(idx) Then
                        nPlanLines = nPlanLines + 1
                        PlanLines(nPlanLines) = "CF " & FN(plotX(idx), 10, 3) & FN(plotY(idx), 10, 3) ' Square for fixed point in 1D
                    End If
                    If opt2D.Checked And (fixedE(idx) Or fixedN(idx)) Then
                        nPlanLines = nPlanLines + 1
                        PlanLines(nPlanLines) = "CH " & FN(plotX(idx), 10, 3) & FN(plotY(idx), 10, 3) ' Hollow square for partly fixed point in 2D
                        If fixedE(idx) And fixedN(idx) Then
                            nPlanLines = nPlanLines + 1
                            PlanLines(nPlanLines) = "CF " & FN(plotX(idx), 10, 3) & FN(plotY(idx), 10, 3)
                        End If
                    End If
                    If opt3D.Checked And (fixedE(idx) Or fixedN(idx) Or fixedH(idx)) Then
                        nPlanLines = nPlanLines + 1
                        PlanLines(nPlanLines) = "CH " & FN(plotX(idx), 10, 3) & FN(plotY(idx), 10, 3)
                        If fixedE(idx) And fixedN(idx) And fixedH(idx) Then
                            nPlanLines = nPlanLines + 1
                            PlanLines(nPlanLines) = "CF " & FN(plotX(idx), 10, 3) & FN(plotY(idx), 10, 3)
                        End If
                    End If
                End If
            Next idx
        End If
        ' The coordinate reader is closed before the observation pass reopens the same file from
        ' its start.
        coordReader.Close()
        coordReader.Dispose()
        lblStatus.Text = "Reading obs"
        lblStatus.Refresh()
        ' Read all observations from the input file
        obsReader = New System.IO.StreamReader(InFile)
        ' Third pass: each observation line is stored at index nObs across the parallel arrays
        ' obsType, obsValue, obsSd, obsFrom, obsTo, obsBack, obsArc, htOffset and obsLabel. The
        ' first-pass flags and the coordinate-pass indexes and parameter numbers must already be
        ' set.
        obsReaderOpen = True
        atEnd = False
        Do Until atEnd
            lineText = obsReader.ReadLine
            If lineText Is Nothing Then atEnd = True
            lineText = RTrim(lineText)
            code = UCase(Strings.Left(lineText, 3))
            If code = "END" Then
                lineText = obsReader.ReadToEnd
                lineText = ""
            End If
            '
            'Find lines where first and next points exist in coord list
            If code = "DIR" Or code = "ANG" Or code = "ZA " Or code = "ZEN" Or code = "AZI" Or code = "HEI" Or code = "H D" Or code = "HOR" Or code = "S D" Or code = "SLO" Or code = "PBG" Then
                ' All two-point and three-point observation kinds share the point fields: columns
                ' 11-15 and 16-20. A non-numeric entry stops the run before CShort is reached.
                If Not IsNumeric(Mid(lineText, 11, 5)) Then
                    MessageBox.Show("Point numbers must be integers, problem with: " & Mid(lineText, 11, 5) & vbCrLf & "In line: " & lineText, "Problem with input file", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    obsReader.Close()
                    outWriter.Close()
                    Exit Sub
                End If
                If Not IsNumeric(Mid(lineText, 16, 5)) Then
                    MessageBox.Show("Point numbers must be integers, problem with: " & Mid(lineText, 16, 5) & vbCrLf & "In line: " & lineText, "Problem with input file", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    obsReader.Close()
                    outWriter.Close()
                    Exit Sub
                End If
                ' For most kinds the first field is the instrument point and the second the
                ' target. The ANG branch below reads the fields differently.
                fromPtNum = CShort(Mid(lineText, 11, 5))   'Starting point of direction or distance etc.
                toPtNum = CShort(Mid(lineText, 16, 5))     'Finish point
                If code = "ANG" Then
                    ' For angles, columns 11-15 hold the back point, 16-20 the point where the
                    ' angle is measured, and 21-25 the forward point. These go into obsBack,
                    ' obsFrom and obsTo.
                    backPtNum = CShort(Mid(lineText, 11, 5))
                    fromPtNum = CShort(Mid(lineText, 16, 5))
                    toPtNum = CShort(Mid(lineText, 21, 5))
                End If
                ' For ANG this compares the middle point with the forward point. Identical points
                ' would give a zero-length line with no defined bearing.
                If fromPtNum = toPtNum Then
                    MessageBox.Show(" From and To are the same point ! " & vbCrLf & lineText, "Problem", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    obsReader.Close()
                    outWriter.Close()
                    Exit Sub
                End If
                ' nObs is increased before the limit test so the check sees the slot about to be
                ' written. A line for an unknown point gives the slot back just below.
                nObs = nObs + 1
                If nObs > 750 Then
                    MessageBox.Show("TOO MANY OBSERVATIONS for this program: " & nObs & vbCrLf & lineText, "Problem", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    obsReader.Close()
                    outWriter.Close()
                    Exit Sub
                End If
                ' IntN turns a user point number into the internal index and returns 0 when the
                ' number has no COO line.
                obsFrom(nObs) = IntN(ptNum, fromPtNum, nPts)   'Internal point numbers
                obsTo(nObs) = IntN(ptNum, toPtNum, nPts)
                If code = "ANG" Then obsBack(nObs) = IntN(ptNum, backPtNum, nPts)
                ' An observation that names an unknown point is dropped. nObs falls back so the
                ' next line reuses the slot, and code becomes DNU so none of the type blocks below
                ' match this line.
                If obsFrom(nObs) = 0 Or obsTo(nObs) = 0 Or (code = "ANG" And obsBack(nObs) = 0) Then    'Trap bad point numbers
                    nObs = nObs - 1
                    code = "DNU" 'Do not use this observation.
                End If
                ' obsCount counts, for each point, the observations touching it. After the pass it
                ' is used to flag points with none or only one observation.
                If code <> "DNU" Then obsCount(obsFrom(nObs)) = obsCount(obsFrom(nObs)) + 1
                If code <> "DNU" Then obsCount(obsTo(nObs)) = obsCount(obsTo(nObs)) + 1
            End If

            If (opt2D.Checked Or opt3D.Checked) And code = "DIR" Then
                ' Some observation kinds are read only when the dimension allows them. A DIR line
                ' in a 1D run keeps its point indexes and counts, but gets no type or value.
                obsType(nObs) = "DIR"
                ' dirCount counts directions from each instrument point. A count of exactly 1
                ' stops the run after this pass, because one direction cannot fix an orientation
                ' unknown.
                dirCount(obsFrom(nObs)) = dirCount(obsFrom(nObs)) + 1
                ' A blank or missing arc field means arc 1. Arcs are limited to 1-25.
                If Len(lineText) < 21 Then arcNum = 1
                If Len(lineText) > 21 And Mid(lineText, 21, 5) = "     " Then arcNum = 1
                If Len(lineText) > 21 And Mid(lineText, 21, 5) <> "     " Then arcNum = CShort(Mid(lineText, 21, 5))
                ' An arc is a set of directions sharing one orientation unknown at a point. Only
                ' 1-25 are allowed, and the line range from 1-100 in orientParam is shared with
                ' plan numbers.
                If arcNum < 1 Or arcNum > 25 Then
                    MessageBox.Show(" ARCs must be between 1 and 25: " & vbCrLf & "Line: " & lineText & vbCrLf & "Arc: " & Mid(lineText, 21, 5), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    obsReader.Close()
                    outWriter.Close()
                    Exit Sub
                End If
                If StaffV Then
                    ' This runs only under StaffV. An approximate arc-to-chord value in seconds is
                    ' computed from the approximate coordinates and shown when it exceeds 3
                    ' seconds; the direction value itself is not changed.
                    arcToChord = -(northings(obsTo(nObs)) - northings(obsFrom(nObs))) * (eastings(obsTo(nObs)) - 500000.0 + 2 * (eastings(obsFrom(nObs)) - 500000.0)) * (1 - (eastings(obsTo(nObs)) - 500000.0 + 2 * (eastings(obsFrom(nObs)) - 500000.0)) ^ 2 * 9.13481E-16) * 0.000000000847886
                    If Math.Abs(arcToChord) > 3 Then MessageBox.Show("FIXIT does not correct for arc to chord correction of directions" & vbCrLf & "The line: " & fromPtNum & " to " & toPtNum & " has approx AtoC of " & FN(arcToChord, 6, 1) & " seconds", "Arc to Chord")
                End If
                If Len(lineText) < 41 Or Mid(lineText, 41, 10) = "          " Then
                    ' With no standard deviation in columns 41-50, the default combines the
                    ' direction term with the centring term for this line's approximate length.
                    horDistSq = (eastings(obsFrom(nObs)) - eastings(obsTo(nObs))) ^ 2 + (northings(obsFrom(nObs)) - northings(obsTo(nObs))) ^ 2
                    If horDistSq = 0 And Not warnedSameCoords Then
                        MessageBox.Show("Two points have same starting coordinates: " & fromPtNum & " and " & toPtNum, "Check input file")
                        warnedSameCoords = True ' So we only warn the user once
                    End If
                    ' A zero length is set to 1 m so the centring term below cannot divide by
                    ' zero.
                    If horDistSq = 0 Then horDistSq = 1
                    ' This warns only when a centring term is in use, because short lines make
                    ' that term dominate the standard deviation.
                    If horDistSq > 0 And horDistSq <= 1 And Not warnedSameCoords And centringSd <> 0 Then
                        MessageBox.Show("Two points have starting coordinates that are very close: " & fromPtNum & " and " & toPtNum & vbCrLf & "That might cause standard deviation of direction observation to be very large if the coordinates are poor" & vbCrLf & "Improve your starting coordinates - possibly by pasting the adjusted coords into input file and readjust", "Check input file")
                        warnedSameCoords = True ' So we only warn the user once
                    End If
                    ' For example, with 2 seconds and 1 mm centring on a 100 m line: sqrt(4 + 2 ×
                    ' 206.26² / 10000) = sqrt(4 + 8.51), which is about 3.54 seconds. Halving the
                    ' line length more than doubles the centring part.
                    sd = Math.Sqrt(dirSd * dirSd + 2 * centringSd * centringSd / horDistSq)
                Else
                    ' An explicit standard deviation in columns 41-50 overrides the default. It is
                    ' in seconds for directions.
                    sd = CDbl(Mid(lineText, 41, 10))
                    If Mid(lineText, 41, 1) <> " " And Not warnedFormat Then
                        warnedFormat = True
                        MessageBox.Show("Warning: " & vbCrLf & "Column 41 is not blank in the following input line, is the observation in the correct column?" & vbCrLf & lineText)
                    End If
                End If
                ' A zero standard deviation would give an infinite weight, so it is replaced by 1
                ' after the message.
                If sd = 0 Then MessageBox.Show(" No dir standard deviation was entered, will use 1.0, Use DSD line in input file")
                If sd = 0 Then sd = 1
                obsSd(nObs) = sd
                ' Columns 51-80 hold a free label for the observation that is passed to ADJUST.
                If Len(lineText) > 51 Then obsLabel(nObs) = Mid(lineText, 51, 30)
                If simFlag Then
                    ' In simulation mode the observation is computed from the starting
                    ' coordinates, with the E difference first and the N difference second. The
                    ' observed columns are then not read at all.
                    obsValue(nObs) = atan2d(eastings(obsTo(nObs)) - eastings(obsFrom(nObs)), northings(obsTo(nObs)) - northings(obsFrom(nObs)))
                Else
                    ' The angle layout is degrees in columns 27-29, minutes in 31-32 and seconds
                    ' in 34-40, with blanks in columns 26, 30 and 33. A non-blank separator means
                    ' the value is shifted.
                    If Mid(lineText, 26, 1) <> " " Or Mid(lineText, 30, 1) <> " " Or Mid(lineText, 33, 1) <> " " Then
                        MessageBox.Show("Columns 26, 30 and 33 in direction obs should be blank, check the formatting of line " & vbCrLf & lineText, "Input format error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        obsReader.Close()
                        outWriter.Close()
                        Exit Sub
                    End If
                    ' These numeric checks only show a message. If the field really is not a
                    ' number, the CShort or CDbl after it fails and control goes to L0.
                    If Not IsNumeric(Mid(lineText, 27, 3)) Then
                        MessageBox.Show(" DIR deg should be a number " & vbCrLf & "In line: " & lineText, "Problem with input file", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                    degrees = CShort(Mid(lineText, 27, 3))
                    If degrees >= 360 Or degrees < 0 Then
                        MessageBox.Show(" Degrees should be > 0 and < 360 do you have a typo error?" & vbCrLf & "In line: " & lineText, "Problem with input file", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        obsReader.Close()
                        outWriter.Close()
                        Exit Sub
                    End If
                    If Not IsNumeric(Mid(lineText, 31, 2)) Then
                        MessageBox.Show(" DIR min should be a number " & vbCrLf & "In line: " & lineText, "Problem with input file", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                    minutes = CShort(Mid(lineText, 31, 2))
                    If minutes >= 60 Then
                        MessageBox.Show(" Minutes should be < 60 " & vbCrLf & "In line: " & lineText, "Problem with input file", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        obsReader.Close()
                        outWriter.Close()
                        Exit Sub
                    End If
                    If Not IsNumeric(Mid(lineText, 34, 7)) Then
                        MessageBox.Show(" DIR Seconds should be a number " & vbCrLf & "In line: " & lineText, "Problem with input file", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                    seconds = CDbl(Mid(lineText, 34, 7))
                    If seconds >= 60 Then
                        MessageBox.Show(" Seconds should be < 60 did you forget the decimal point?" & vbCrLf & "In line: " & lineText, "Problem with input file", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        obsReader.Close()
                        outWriter.Close()
                        Exit Sub
                    End If
                    ' For example, 45° 30' 15.5" becomes 45 + 0.5 + 0.0043 = 45.5043 decimal
                    ' degrees.
                    obsValue(nObs) = degrees + minutes / 60 + seconds / 3600 ' Convert to dddd.dddds
                End If
                ' One orientation unknown is created per arc and instrument point pair, the first
                ' time that pair is seen. Directions from point 5 in arcs 1 and 2 therefore get
                ' two separate unknowns.
                If orientParam(arcNum, obsFrom(nObs)) = 0 Then
                    nOrient = nOrient + 1
                    If nOrient > 100 Then
                        MessageBox.Show("Too many orientation parameters " & nOrient, "Problem", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                    ' Orientation unknowns are numbered after all coordinate unknowns. With 20
                    ' coordinate parameters, the first set of directions gets parameter 21.
                    orientParam(arcNum, obsFrom(nObs)) = nCoordParams + nOrient
                End If
                obsArc(nObs) = arcNum
            End If

            If (opt2D.Checked Or opt3D.Checked) And code = "AZI" Then
                ' An azimuth is already referred to north, so it creates no orientation unknown
                ' and has no arc.
                obsType(nObs) = "AZI"
                If Len(lineText) < 41 Or Mid(lineText, 41, 10) = "          " Then
                    ' The azimuth default is the plain direction value, without the centring term
                    ' used for directions and plan bearings.
                    sd = dirSd
                Else
                    sd = CDbl(Mid(lineText, 41, 10))
                    If Mid(lineText, 41, 1) <> " " And Not warnedFormat Then
                        warnedFormat = True
                        MessageBox.Show("Warning: " & vbCrLf & "Column 41 is not blank in the following input line, is the observation in the correct column?" & vbCrLf & lineText)
                    End If
                End If
                If sd = 0 Then MessageBox.Show(" No AZI standard deviation was entered, will use 1.0, Use DSD line in input file", "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                If sd = 0 Then sd = 1
                obsSd(nObs) = sd
                ' In simulation mode the azimuth is the bearing from the first point to the
                ' second, computed the same way as a simulated direction.
                If simFlag Then
                    obsValue(nObs) = atan2d(eastings(obsTo(nObs)) - eastings(obsFrom(nObs)), northings(obsTo(nObs)) - northings(obsFrom(nObs)))
                Else
                    If Mid(lineText, 26, 1) <> " " Or Mid(lineText, 30, 1) <> " " Or Mid(lineText, 33, 1) <> " " Then
                        MessageBox.Show("Columns 26, 30 and 33 in Azimuth lines should be blank, check the formatting of line " & vbCrLf & lineText, "Input format error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        obsReader.Close()
                        outWriter.Close()
                        Exit Sub
                    End If
                    degrees = CShort(Mid(lineText, 27, 3))
                    If degrees >= 360 Or degrees < 0 Then
                        MessageBox.Show(" Degrees should be > 0 and < 360 do you have a typo error?" & vbCrLf & "In line: " & lineText, "Problem with input file", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        obsReader.Close()
                        outWriter.Close()
                        Exit Sub
                    End If
                    minutes = CShort(Mid(lineText, 31, 2))
                    If minutes >= 60 Then
                        MessageBox.Show(" Minutes should be < 60 " & vbCrLf & "In line: " & lineText, "Problem with input file", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        obsReader.Close()
                        outWriter.Close()
                        Exit Sub
                    End If
                    seconds = CDbl(Mid(lineText, 34, 7))
                    If seconds >= 60 Then
                        MessageBox.Show(" Seconds should be < 60 did you forget the decimal point?" & vbCrLf & "In line: " & lineText, "Problem with input file", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        obsReader.Close()
                        outWriter.Close()
                        Exit Sub
                    End If
                    obsValue(nObs) = degrees + minutes / 60 + seconds / 3600 ' Convert to dddd.dddds
                End If
                If Len(lineText) > 51 Then obsLabel(nObs) = Mid(lineText, 51, 30)
            End If

            If (opt2D.Checked Or opt3D.Checked) And code = "ANG" Then
                ' An angle also needs no orientation unknown, because the orientation cancels
                ' between its two rays.
                obsType(nObs) = "ANG"
                If Len(lineText) < 41 Or Mid(lineText, 41, 10) = "          " Then
                    sd = dirSd
                Else
                    sd = CDbl(Mid(lineText, 41, 10))
                    If Mid(lineText, 41, 1) <> " " And Not warnedFormat Then
                        warnedFormat = True
                        MessageBox.Show("Warning: " & vbCrLf & "Column 41 is not blank in the following input line, is the observation in the correct column?" & vbCrLf & lineText)
                    End If
                End If
                If sd = 0 Then MessageBox.Show(" No Angle standard deviation was entered, will use 1.0, Use DSD line in input file")
                If sd = 0 Then sd = 1
                obsSd(nObs) = sd
                If simFlag Then
                    ' Both bearings in simulation point toward the middle point. This shifts each
                    ' by 180 degrees and leaves their difference unchanged. A negative difference
                    ' is wrapped by adding 360, so −270 becomes 90.
                    obsValue(nObs) = atan2d(eastings(obsFrom(nObs)) - eastings(obsTo(nObs)), northings(obsFrom(nObs)) - northings(obsTo(nObs))) - atan2d(eastings(obsFrom(nObs)) - eastings(obsBack(nObs)), northings(obsFrom(nObs)) - northings(obsBack(nObs)))
                    If obsValue(nObs) < 0 Then
                        obsValue(nObs) = obsValue(nObs) + 360
                    End If
                Else
                    If Mid(lineText, 26, 1) <> " " Or Mid(lineText, 30, 1) <> " " Or Mid(lineText, 33, 1) <> " " Then
                        MessageBox.Show("Columns 26, 30 and 33 in Angle input lines should be blank, check the formatting of line " & vbCrLf & lineText, "Input format error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        obsReader.Close()
                        outWriter.Close()
                        Exit Sub
                    End If
                    degrees = CShort(Mid(lineText, 27, 3))
                    If degrees >= 360 Or degrees < 0 Then
                        MessageBox.Show(" Degrees should be > 0 and < 360 do you have a typo error?" & vbCrLf & "In line: " & lineText, "Problem with input file", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        obsReader.Close()
                        outWriter.Close()
                        Exit Sub
                    End If
                    minutes = CShort(Mid(lineText, 31, 2))
                    If minutes >= 60 Then
                        MessageBox.Show(" Minutes should be < 60 " & vbCrLf & "In line: " & lineText, "Problem with input file", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        obsReader.Close()
                        outWriter.Close()
                        Exit Sub
                    End If
                    seconds = CDbl(Mid(lineText, 34, 7))
                    If seconds >= 60 Then
                        MessageBox.Show(" Seconds should be < 60 did you forget the decimal point?" & vbCrLf & "In line: " & lineText, "Problem with input file", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        obsReader.Close()
                        outWriter.Close()
                        Exit Sub
                    End If
                    obsValue(nObs) = degrees + minutes / 60 + seconds / 3600 ' Convert to dddd.dddds
                End If
                If Len(lineText) > 51 Then obsLabel(nObs) = Mid(lineText, 51, 30)
            End If

            If (opt2D.Checked Or opt3D.Checked) And code = "PBG" Then
                ' In the orientation arrays the plan number takes the place of the arc. Plan 0 is
                ' used when columns 21-25 are blank.
                obsType(nObs) = "PBG"
                arcNum = 0 'Plan number, 0 if none is given
                ' Plan numbers may run from 0 to 100, matching the first dimension of orientParam
                ' and orientValues.
                If Len(lineText) > 21 And Mid(lineText, 21, 5) <> "     " Then arcNum = CShort(Mid(lineText, 21, 5))
                If arcNum < 0 Or arcNum > 100 Then
                    MessageBox.Show(" Plan numbers must be between 0 and 100 " & lineText, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    obsReader.Close()
                    outWriter.Close()
                    Exit Sub
                End If
                If Len(lineText) < 41 Or Mid(lineText, 41, 10) = "          " Then
                    ' The default standard deviation uses the same direction-plus-centring formula
                    ' as DIR lines. A zero length is replaced by 1 m.
                    horDistSq = (eastings(obsFrom(nObs)) - eastings(obsTo(nObs))) ^ 2 + (northings(obsFrom(nObs)) - northings(obsTo(nObs))) ^ 2
                    If horDistSq = 0 Then
                        MessageBox.Show("Two points have same starting coordinates: " & fromPtNum & " and " & toPtNum, "Check input file", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        horDistSq = 1
                    End If
                    sd = Math.Sqrt(dirSd * dirSd + 2 * centringSd * centringSd / horDistSq)
                Else
                    sd = CDbl(Mid(lineText, 41, 10))
                    If Mid(lineText, 41, 1) <> " " And Not warnedFormat Then
                        warnedFormat = True
                        MessageBox.Show("Warning: " & vbCrLf & "Column 41 is not blank in the following input line, is the observation in the correct column?" & vbCrLf & lineText)
                    End If
                End If
                If sd = 0 Then MessageBox.Show(" No dir standard deviation was entered, will use 1.0, Use DSD line in input file")
                If sd = 0 Then sd = 1
                obsSd(nObs) = sd
                If simFlag Then
                    ' The simulated plan bearing is taken from the second point toward the first.
                    ' This is the reverse of the simulated direction and azimuth.
                    obsValue(nObs) = atan2d(eastings(obsFrom(nObs)) - eastings(obsTo(nObs)), northings(obsFrom(nObs)) - northings(obsTo(nObs)))
                Else
                    If Mid(lineText, 26, 1) <> " " Or Mid(lineText, 30, 1) <> " " Or Mid(lineText, 33, 1) <> " " Then
                        MessageBox.Show("Columns 26, 30 and 33 in plan bearing obs should be blank, check the formatting of line " & vbCrLf & lineText, "Input format error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        obsReader.Close()
                        outWriter.Close()
                        Exit Sub
                    End If
                    degrees = CShort(Mid(lineText, 27, 3))
                    If degrees >= 360 Or degrees < 0 Then
                        MessageBox.Show(" Degrees should be > 0 and < 360 do you have a typo error?" & vbCrLf & "In line: " & lineText, "Problem with input file", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        obsReader.Close()
                        outWriter.Close()
                        Exit Sub
                    End If
                    minutes = CShort(Mid(lineText, 31, 2))
                    If minutes >= 60 Then
                        MessageBox.Show(" Minutes should be < 60 " & vbCrLf & "In line: " & lineText, "Problem with input file", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        obsReader.Close()
                        outWriter.Close()
                        Exit Sub
                    End If
                    seconds = CDbl(Mid(lineText, 34, 7))
                    If seconds >= 60 Then
                        MessageBox.Show(" Seconds should be < 60 did you forget the decimal point?" & vbCrLf & "In line: " & lineText, "Problem with input file", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        obsReader.Close()
                        outWriter.Close()
                        Exit Sub
                    End If
                    obsValue(nObs) = degrees + minutes / 60 + seconds / 3600   ' Convert to dddd.dddds
                End If
                ' Every plan bearing with the same plan number shares one orientation unknown,
                ' whatever its instrument point. It is kept in column 1 of that plan's row.
                If orientParam(arcNum, 1) = 0 Then
                    nOrient = nOrient + 1
                    If nOrient > 100 Then
                        MessageBox.Show("Too many plan orientation parameters " & nOrient, "Problem", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                    orientParam(arcNum, 1) = nCoordParams + nOrient
                End If
                obsArc(nObs) = arcNum
                If Len(lineText) > 51 Then obsLabel(nObs) = Mid(lineText, 51, 30)
            End If

            If (opt2D.Checked Or opt3D.Checked) And (code = "H D" Or code = "HOR") Then
                ' HOR lines are stored under the single type H D, so later code only needs to
                ' handle one name.
                obsType(nObs) = "H D"
                If simFlag Then
                    ' The simulated distance is the plane distance between the starting
                    ' coordinates, without the grid scale factor.
                    obsValue(nObs) = Math.Sqrt((eastings(obsFrom(nObs)) - eastings(obsTo(nObs))) ^ 2 + (northings(obsFrom(nObs)) - northings(obsTo(nObs))) ^ 2)
                Else
                    If Not IsNumeric(Mid(lineText, 26, 15)) Then
                        MessageBox.Show(" Distance should be a number " & vbCrLf & "In line: " & lineText, "Problem with input file", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                    ' Only observed distances are multiplied by the grid scale factor. With a
                    ' factor of 0.9996, a 1000.000 m distance becomes 999.600 m.
                    obsValue(nObs) = CDbl(Mid(lineText, 26, 15)) * gridScale
                    If obsValue(nObs) > 5000 Then MessageBox.Show("Large distance read, did you forget decimal point?" & vbCrLf & lineText)
                End If
                If Len(lineText) < 41 Or Mid(lineText, 41, 10) = "          " Then
                    ' The constant and ppm parts are added directly. For example, 1 mm + 2 ppm on
                    ' 500 m gives 1 + 500 × 0.002 = 2 mm.
                    sd = distSd + obsValue(nObs) * distPpm
                Else
                    sd = CDbl(Mid(lineText, 41, 10))
                    If Mid(lineText, 41, 1) <> " " And Not warnedFormat Then
                        warnedFormat = True
                        MessageBox.Show("Warning: " & vbCrLf & "Column 41 is not blank in the following input line, is the observation in the correct column?" & vbCrLf & lineText)
                    End If
                End If
                If sd = 0 Then MessageBox.Show(" No dis standard deviation was entered, 1.0 will be used." & vbCrLf & "Use DSD line in input file and check you don't have 0 in the std dev columns for an observation line")
                If sd = 0 Then sd = 1
                obsSd(nObs) = sd
                If Len(lineText) > 51 Then obsLabel(nObs) = Mid(lineText, 51, 30)
            End If

            If opt3D.Checked And (code = "S D" Or code = "SLO") Then
                ' SLO lines are stored as S D. Slope distances are read only in 3D, and any S D
                ' line already forces 3D in the first pass.
                obsType(nObs) = "S D"
                If simFlag Then
                    obsValue(nObs) = Math.Sqrt((eastings(obsFrom(nObs)) - eastings(obsTo(nObs))) ^ 2 + (northings(obsFrom(nObs)) - northings(obsTo(nObs))) ^ 2 + (heights(obsFrom(nObs)) - heights(obsTo(nObs))) ^ 2)
                Else
                    obsValue(nObs) = CDbl(Mid(lineText, 26, 15))
                    ' With both height fields present, htOffset is the value in columns 61-70
                    ' minus the value in 51-60. Val treats a blank first field as 0, so 1.500 and
                    ' 1.600 give 0.100.
                    If Len(lineText) > 61 Then htOffset(nObs) = CDbl(Mid(lineText, 61, 10)) - Val(Mid(lineText, 51, 10))
                    ' Only with EDM set, htMean stores the mean of the two height fields for this
                    ' line. It is passed to the adjustment together with htOffset.
                    If Len(lineText) > 61 And edmFlag Then htMean(nObs) = (CDbl(Mid(lineText, 61, 10)) + Val(Mid(lineText, 51, 10))) / 2
                    ' When the line ends between column 51 and column 61, only the first height
                    ' field exists, and htOffset is its negative.
                    If Len(lineText) >= 51 And Len(lineText) <= 61 Then htOffset(nObs) = -CDbl(Mid(lineText, 51, 10))
                    If Len(lineText) < 51 Then htOffset(nObs) = 0
                    If obsValue(nObs) > 5000 Then MessageBox.Show("Large distance read, did you forget decimal point?" & vbCrLf & lineText)
                End If
                If Len(lineText) < 41 Or Mid(lineText, 41, 10) = "          " Then
                    sd = distSd + obsValue(nObs) * distPpm
                Else
                    sd = CDbl(Mid(lineText, 41, 10))
                    If Mid(lineText, 41, 1) <> " " And Not warnedFormat Then
                        warnedFormat = True
                        MessageBox.Show("Warning: " & vbCrLf & "Column 41 is not blank in the following input line, is the observation in the correct column?" & vbCrLf & lineText)
                    End If
                End If
                If sd = 0 Then MessageBox.Show(" No dis standard deviation was entered, 1.0 will be used. Use DSD line in input file")
                If sd = 0 Then sd = 1
                obsSd(nObs) = sd
                If Len(lineText) > 51 Then obsLabel(nObs) = Mid(lineText, 51, 30)
            End If
            '
            If opt3D.Checked And (code = "ZA " Or code = "ZEN") Then
                obsType(nObs) = "ZA "
                ' The approximate slope distance from the starting coordinates is used for the ZA
                ' centring term, the long-line warning and the simulated value.
                slopeApprox = Math.Sqrt((eastings(obsFrom(nObs)) - eastings(obsTo(nObs))) ^ 2 + (northings(obsFrom(nObs)) - northings(obsTo(nObs))) ^ 2 + (heights(obsFrom(nObs)) - heights(obsTo(nObs))) ^ 2)
                If slopeApprox = 0 Then
                    MessageBox.Show("Two points have same starting coordinates: " & fromPtNum & " and " & toPtNum, "Check input file", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    slopeApprox = 1
                End If
                ' The long-line warning appears once per run for any ZA line longer than 120 m.
                If slopeApprox > 120 And Not warnedLongZa Then
                    ' The figure shown in the message is the squared horizontal distance divided
                    ' by this constant. It grows with the square of the line length.
                    curvatureErr = ((eastings(obsFrom(nObs)) - eastings(obsTo(nObs))) ^ 2 + (northings(obsFrom(nObs)) - northings(obsTo(nObs))) ^ 2) / 12740000.0
                    MessageBox.Show("It is not recommended to use FIXIT4 with ZA observations over a long distance." & vbCrLf & "FIXIT does not correct for earth curvature or atmospheric bending when using ZAs to determine heights." & vbCrLf & "Consider calculating height differences and entering them instead of ZAs. " & vbCrLf & "Even better, if reciprocal observations have been made, enter mean of forward and reverse delta heights for each line." & vbCrLf & " " & vbCrLf & "For a line " & FN(slopeApprox, 5, 0) & " m long earth curvature contributes about " & FN(curvatureErr, 5, 3) & " m error in a height difference, the atmosphere error " & vbCrLf & "depends on what k was when your observations were taken. ", "Warning", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    warnedLongZa = True
                End If
                If simFlag Then
                    ' Dividing by degToRad converts the result from radians to degrees. Equal
                    ' heights at both ends give 90, and a target above the instrument gives less
                    ' than 90.
                    obsValue(nObs) = acos((heights(obsTo(nObs)) - heights(obsFrom(nObs))) / slopeApprox) / degToRad
                Else
                    If Mid(lineText, 26, 1) <> " " Or Mid(lineText, 30, 1) <> " " Or Mid(lineText, 33, 1) <> " " Then
                        MessageBox.Show("Columns 26, 30 and 33 in ZA obs should be blank, check the formatting of line " & vbCrLf & lineText, "Input format error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        obsReader.Close()
                        outWriter.Close()
                        Exit Sub
                    End If
                    degrees = CShort(Mid(lineText, 27, 3))
                    If degrees >= 360 Or degrees < 0 Then
                        MessageBox.Show(" Degrees should be > 0 and < 360 do you have a typo error?" & vbCrLf & "In line: " & lineText, "Problem with input file", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        obsReader.Close()
                        outWriter.Close()
                        Exit Sub
                    End If
                    minutes = CShort(Mid(lineText, 31, 2))
                    If minutes >= 60 Then
                        MessageBox.Show(" Minutes should be < 60" & vbCrLf & "In line: " & lineText, "Problem with input file", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        obsReader.Close()
                        outWriter.Close()
                        Exit Sub
                    End If
                    seconds = CDbl(Mid(lineText, 34, 7))
                    If seconds >= 60 Then
                        MessageBox.Show(" Seconds should be < 60 did you forget the decimal point?" & vbCrLf & "In line: " & lineText, "Problem with input file", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        obsReader.Close()
                        outWriter.Close()
                        Exit Sub
                    End If
                    obsValue(nObs) = degrees + minutes / 60 + seconds / 3600 ' Convert to dddd.dddds

                    ' The instrument and target heights follow the S D layout, and a blank
                    ' field counts as 0.
                    If Len(lineText) > 61 Then
                        If Mid(lineText, 61, 10) = "          " Then
                            highHeight = 0
                        Else
                            highHeight = CDbl(Mid(lineText, 61, 10))
                        End If

                        If Mid(lineText, 51, 10) = "          " Then
                            lowHeight = 0
                        Else
                            lowHeight = CDbl(Mid(lineText, 51, 10))
                        End If

                        htOffset(nObs) = highHeight - lowHeight
                    End If

                    If Len(lineText) >= 51 And Len(lineText) <= 61 Then
                        If Mid(lineText, 51, 10) = "          " Then
                            lowHeight = 0
                        Else
                            lowHeight = CDbl(Mid(lineText, 51, 10))
                        End If
                        htOffset(nObs) = -lowHeight
                    End If

                    If Len(lineText) < 51 Then htOffset(nObs) = 0
                End If
                If Len(lineText) < 41 Or Mid(lineText, 41, 10) = "          " Then
                    ' For example, 3 seconds with 1 mm of height error on a 50 m line gives sqrt(9
                    ' + 2 × 206.26² / 2500) = sqrt(9 + 34.0), about 6.56 seconds. Short ZA lines
                    ' are therefore weighted far less.
                    sd = Math.Sqrt(zaSd * zaSd + 2 * (zaCentringSd * zaCentringSd / (slopeApprox * slopeApprox)))
                Else
                    sd = CDbl(Mid(lineText, 41, 10))
                    If Mid(lineText, 41, 1) <> " " And Not warnedFormat Then
                        warnedFormat = True
                        MessageBox.Show("Warning: " & vbCrLf & "Column 41 is not blank in the following input line, is the observation in the correct column?" & vbCrLf & lineText)
                    End If
                End If
                ' Unlike the other kinds, this message is shown only while warnedFormat is clear,
                ' and it then sets warnedFormat. The replacement by 1 still happens every time.
                If sd = 0 And Not warnedFormat Then
                    warnedFormat = True
                    MessageBox.Show(" No ZA standard deviation was entered, will use 1.0, Use DSD line in input file")
                End If
                If sd = 0 Then sd = 1
                obsSd(nObs) = sd
                ' Count the height observations to or from each point
                heightObsCount(obsFrom(nObs)) = heightObsCount(obsFrom(nObs)) + 1
                heightObsCount(obsTo(nObs)) = heightObsCount(obsTo(nObs)) + 1
                If Len(lineText) > 51 Then obsLabel(nObs) = Mid(lineText, 51, 30)
            End If

            If (opt1D.Checked Or opt3D.Checked) And code = "HEI" Then
                ' Height differences are used in 1D and 3D only. Either one forms part of the
                ' heightObsCount total checked after this pass.
                obsType(nObs) = "HEI"
                If simFlag Then
                    ' The simulated value is H(to) − H(from), which is the sign convention
                    ' expected for an observed height difference.
                    obsValue(nObs) = -(heights(obsFrom(nObs)) - heights(obsTo(nObs)))
                Else
                    If Mid(lineText, 25, 1) <> " " Then
                        MessageBox.Show("Column 25 in height difference obs should be blank, check the formatting of line " & vbCrLf & lineText, "Input format error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        obsReader.Close()
                        outWriter.Close()
                        Exit Sub
                    End If
                    If Not IsNumeric(Mid(lineText, 26, 15)) Then
                        MessageBox.Show(" Height difference should be a number " & vbCrLf & "In line: " & lineText, "Problem with input file", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                    obsValue(nObs) = CDbl(Mid(lineText, 26, 15))
                    ' Values beyond ±1000 m only raise a message; the value is still used.
                    If obsValue(nObs) > 1000 Or obsValue(nObs) < -1000 Then MessageBox.Show("Large height difference read, did you forget decimal point?" & vbCrLf & lineText)
                End If
                If Len(lineText) < 41 Or Mid(lineText, 41, 10) = "          " Then
                    ' The default is the height-difference value from the DSD line, in
                    ' millimetres.
                    sd = heightSd
                Else
                    sd = CDbl(Mid(lineText, 41, 10))
                    If Mid(lineText, 41, 1) <> " " And Not warnedFormat Then
                        warnedFormat = True
                        MessageBox.Show("Warning: " & vbCrLf & "Column 41 is not blank in the following input line, is the observation in the correct column?" & vbCrLf & lineText)
                    End If
                End If
                If sd = 0 Then
                    MessageBox.Show(" No Hei standard deviation was entered will use 1.0, Use DSD line in input file")
                End If
                If sd = 0 Then sd = 1
                obsSd(nObs) = sd
                heightObsCount(obsFrom(nObs)) = heightObsCount(obsFrom(nObs)) + 1
                heightObsCount(obsTo(nObs)) = heightObsCount(obsTo(nObs)) + 1
                If Len(lineText) > 51 Then obsLabel(nObs) = Mid(lineText, 51, 30)
            End If

            If code = "EPP" Then 'Easting point position observation
                ' EPP, NPP and HPP name a single point in columns 11-15, and the coordinate value
                ' in metres is in columns 26-40. They are read whatever the chosen dimension.
                If Not IsNumeric(Mid(lineText, 11, 5)) Then
                    MessageBox.Show("Point numbers must be integers, problem with line: " & vbCrLf & lineText)
                    obsReader.Close()
                    outWriter.Close()
                    Exit Sub
                End If
                fromPtNum = CShort(Mid(lineText, 11, 5))
                nObs = nObs + 1
                If nObs > 750 Then MessageBox.Show("TOO MANY OBSERVATIONS for this program")
                If nObs > 750 Then obsReader.Close() : outWriter.Close() : Exit Sub
                ' Continue Do skips the rest of the line's processing once the slot has been given
                ' back.
                obsFrom(nObs) = IntN(ptNum, fromPtNum, nPts)        'Internal point numbering
                ' An unknown point gives index 0; the slot is given back and the line is not used.
                If obsFrom(nObs) = 0 Then nObs = nObs - 1 : Continue Do
                obsCount(obsFrom(nObs)) = obsCount(obsFrom(nObs)) + 1
                obsType(nObs) = "EPP"
                ' A held coordinate has no parameter for this observation to act on, so a message
                ' is shown; the observation is still stored.
                If fixedE(obsFrom(nObs)) Then MessageBox.Show("Don't hold E of point " & fromPtNum & " fixed if you want to enter an EPP observation")
                If simFlag Then
                    obsValue(nObs) = eastings(obsFrom(nObs))
                Else
                    If Mid(lineText, 25, 1) <> " " Then
                        MessageBox.Show("Column 25 in EPP obs should be blank, check the formatting of line " & vbCrLf & lineText, "Input format error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        obsReader.Close()
                        outWriter.Close()
                        Exit Sub
                    End If
                    obsValue(nObs) = CDbl(Mid(lineText, 26, 15))
                End If
                If Len(lineText) < 41 Or Mid(lineText, 41, 10) = "          " Then
                    ' Point position observations take the distance constant from the DSD line, in
                    ' millimetres, with no ppm part.
                    sd = distSd    ' Default standard deviation
                Else
                    sd = CDbl(Mid(lineText, 41, 10))
                    If Mid(lineText, 41, 1) <> " " And Not warnedFormat Then
                        warnedFormat = True
                        MessageBox.Show("Warning: " & vbCrLf & "Column 41 is not blank in the following input line, is the observation in the correct column?" & vbCrLf & lineText)
                    End If
                End If
                If sd = 0 Then MessageBox.Show(" No EPP standard deviation was entered will use 1.0, Use DSD line in input file")
                If sd = 0 Then sd = 1
                obsSd(nObs) = sd
                If Len(lineText) > 51 Then obsLabel(nObs) = Mid(lineText, 51, 30)
            End If

            ' NPP follows the EPP layout exactly, applied to the northing.
            If code = "NPP" Then 'Northing point position observation
                If Not IsNumeric(Mid(lineText, 11, 5)) Then
                    MessageBox.Show("Point numbers must be integers, problem with line: " & vbCrLf & lineText)
                    obsReader.Close()
                    outWriter.Close()
                    Exit Sub
                End If
                fromPtNum = CShort(Mid(lineText, 11, 5))
                nObs = nObs + 1
                If nObs > 750 Then MessageBox.Show("TOO MANY OBSERVATIONS for this program" & vbCrLf & lineText, "Problem", MessageBoxButtons.OK, MessageBoxIcon.Error)
                If nObs > 750 Then obsReader.Close() : outWriter.Close() : Exit Sub
                obsFrom(nObs) = IntN(ptNum, fromPtNum, nPts)        'Internal point numbering
                ' An unknown point gives index 0; the slot is given back and the line is not used.
                If obsFrom(nObs) = 0 Then nObs = nObs - 1 : Continue Do
                obsCount(obsFrom(nObs)) = obsCount(obsFrom(nObs)) + 1
                obsType(nObs) = "NPP"
                If fixedN(obsFrom(nObs)) Then MessageBox.Show("Don't hold N of point " & fromPtNum & " fixed if you want to enter an NPP observation")
                If simFlag Then
                    obsValue(nObs) = northings(obsFrom(nObs))
                Else
                    If Mid(lineText, 25, 1) <> " " Then
                        MessageBox.Show("Column 25 in NPP obs should be blank, check the formatting of line " & vbCrLf & lineText, "Input format error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        obsReader.Close()
                        outWriter.Close()
                        Exit Sub
                    End If
                    obsValue(nObs) = CDbl(Mid(lineText, 26, 15))
                End If

                If Len(lineText) < 41 Or Mid(lineText, 41, 10) = "          " Then
                    sd = distSd     ' Default standard deviation
                Else
                    sd = CDbl(Mid(lineText, 41, 10))
                    If Mid(lineText, 41, 1) <> " " And Not warnedFormat Then
                        warnedFormat = True
                        MessageBox.Show("Warning: " & vbCrLf & "Column 41 is not blank in the following input line, is the observation in the correct column?" & vbCrLf & lineText)
                    End If
                End If
                If sd = 0 Then MessageBox.Show(" No NPP standard deviation was entered will use 1.0, Use DSD line in input file")
                If sd = 0 Then sd = 1
                obsSd(nObs) = sd
                If Len(lineText) > 51 Then obsLabel(nObs) = Mid(lineText, 51, 30)
            End If
            ' HPP also counts toward heightObsCount, so an HPP alone is enough to keep a free
            ' height from triggering the no-height-observation warning.
            If code = "HPP" Then 'Height point position observation
                If Not IsNumeric(Mid(lineText, 11, 5)) Then
                    MessageBox.Show("Point numbers must be integers, problem with line: " & vbCrLf & lineText)
                    obsReader.Close()
                    outWriter.Close()
                    Exit Sub
                End If
                fromPtNum = CShort(Mid(lineText, 11, 5))
                nObs = nObs + 1
                If nObs > 750 Then MessageBox.Show("TOO MANY OBSERVATIONS for this program" & vbCrLf & lineText)
                If nObs > 750 Then obsReader.Close() : outWriter.Close() : Exit Sub
                obsFrom(nObs) = IntN(ptNum, fromPtNum, nPts)        'Internal point numbering
                ' An unknown point gives index 0; the slot is given back and the line is not used.
                If obsFrom(nObs) = 0 Then nObs = nObs - 1 : Continue Do
                obsCount(obsFrom(nObs)) = obsCount(obsFrom(nObs)) + 1
                obsType(nObs) = "HPP"
                ' This is the only point position kind counted as a height observation.
                heightObsCount(obsFrom(nObs)) = heightObsCount(obsFrom(nObs)) + 1
                If fixedH(obsFrom(nObs)) Then MessageBox.Show("Don't hold H of point " & fromPtNum & " fixed if you want to enter an HPP observation")
                If simFlag Then
                    obsValue(nObs) = heights(obsFrom(nObs))
                Else
                    If Mid(lineText, 25, 1) <> " " Then
                        MessageBox.Show("Column 25 in HPP obs should be blank, check the formatting of line " & vbCrLf & lineText, "Input format error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        obsReader.Close()
                        outWriter.Close()
                        Exit Sub
                    End If
                    obsValue(nObs) = CDbl(Mid(lineText, 26, 15))
                End If
                If Len(lineText) < 41 Or Mid(lineText, 41, 10) = "          " Then
                    sd = distSd     ' Default standard deviation
                Else
                    sd = CDbl(Mid(lineText, 41, 10))
                    If Mid(lineText, 41, 1) <> " " And Not warnedFormat Then
                        warnedFormat = True
                        MessageBox.Show("Warning: " & vbCrLf & "Column 41 is not blank in the following input line, is the observation in the correct column?" & vbCrLf & lineText)
                    End If
                End If
                If sd = 0 Then MessageBox.Show(" No HPP standard deviation was entered will use 1.0, Use dist part of DSD line in input file")
                If sd = 0 Then sd = 1
                obsSd(nObs) = sd
                If Len(lineText) > 51 Then obsLabel(nObs) = Mid(lineText, 51, 30)
            End If
        Loop

        ' From here on the per-point counts are complete and the file is not read again, except by
        ' the MIS and JOI passes.
        obsReader.Close()
        obsReader.Dispose()
        noObsFound = False
        '
        For idx = 1 To nPts
            ' These checks run for every point after all observations are stored, so the counts
            ' include observations listed before and after the point's COO line.
            If StaffV Then
                outWriter.Write("Number of observations To or From point " & ptNum(idx) & " is " & obsCount(idx) & vbCrLf)
            End If
            If obsCount(idx) = 0 Then
                ' A point with no observations is listed in the report. Its unknowns have nothing
                ' to determine them.
                outWriter.Write("There are no observations To or From point " & ptNum(idx) & vbCrLf)
                If Not noObsFound And makeCommentedFile Then MessageBox.Show("There are no observations To or From point " & ptNum(idx) & vbCrLf & "There might or might not be other points without observations too. See .prn file for a list" & vbCrLf & "A new version of the input file will be created called ...._C.inp which will comment out COORD lines for points with no observations" & vbCrLf & "Program will then stop. Either select the new input file and run it, or add more observations to your current input file.", "Warning")
                noObsFound = True
            End If

            ' In 3D a free height needs at least one HEI, ZA or HPP; otherwise its height column
            ' in the normal equations is empty. This is reported as a warning only.
            If opt3D.Checked And heightObsCount(idx) = 0 And Not fixedH(idx) Then
                outWriter.Write("There are no height difference or HPP or ZA observations To or From point " & ptNum(idx) & vbCrLf)
                MessageBox.Show("There are no height difference or HPP or ZA observations To or From point " & ptNum(idx) & vbCrLf & "The COOrdinate line for " & ptNum(idx) & " should include H in column 19 or add suitable observations to the input file", "Warning")
            End If

            ' This stops the run: one direction from a point cannot determine both the orientation
            ' and the pointing.
            If dirCount(idx) = 1 Then
                MessageBox.Show("There is only one direction observation From point " & ptNum(idx) & vbCrLf & "To solve for orientation parameters there needs to be 2 or more directions" & vbCrLf & "eg in a traverse you need to enter back and forward directions like ..." & vbCrLf & "DIR 2 1 " & vbCrLf & "DIR 2 3 ", "Fatal error", MessageBoxButtons.OK)
                outWriter.Close()
                Exit Sub
            End If
            ' A single observation cannot fix both plan coordinates of a free point. The warning
            ' is skipped in 1D and for points with E or N held.
            If obsCount(idx) = 1 Then
                If opt1D.Checked Or fixedE(idx) Or fixedN(idx) Then 'Do nothing
                Else
                    MessageBox.Show("There is only one observation To or From point " & ptNum(idx), "Warning")
                End If
            End If
        Next idx
        If noObsFound And makeCommentedFile Then
            ' Make a new INP file ending _C.INP with COORD lines of unobserved points commented out
            commentFile = Strings.Left(InFile, Len(InFile) - 4) & "_C.inp"
            commentWriter = New System.IO.StreamWriter(commentFile, False)
            commentReader = New System.IO.StreamReader(InFile)
            atEnd = False
            Do Until atEnd
                lineText = commentReader.ReadLine
                If lineText Is Nothing Then atEnd = True
                lineText = RTrim(lineText)
                code = UCase(Strings.Left(lineText, 3))
                If code = "COO" Then
                    If obsCount(IntN(ptNum, CShort(Mid(lineText, 11, 5)), nPts)) = 0 Then
                        commentWriter.Write("COMMENT   No obs:" & lineText & vbCrLf)
                    Else
                        commentWriter.Write(lineText & vbCrLf)
                    End If
                Else
                    commentWriter.Write(lineText & vbCrLf)
                End If
            Loop
            lblStatus.Text = "Finished with problems"
            lblStatus.Refresh()
            commentReader.Close()
            commentReader.Dispose()
            outWriter.Close()
            outWriter.Dispose()
            commentWriter.Write(vbCrLf)
            commentWriter.Close()
            commentWriter.Dispose()
            Exit Sub
        End If
        ' Orientation parameters follow the coordinate parameters. This total sizes the system
        ' passed to ADJUST and SIMULATE.
        nParams = nCoordParams + nOrient ' Total number of parameters coordinate plus orientation
        If nParams > 400 Then MessageBox.Show("There are too many parameters. Contact the author to recompile the program", nParams & " parameters")
        ' The two EDM unknowns are added after the 400 check, so they are numbered after the
        ' orientation unknowns.
        If edmFlag Then nParams = nParams + 2 ' The additive and scale parameters
        ' In 3D, holding plan coordinates without any height leaves the height datum undefined.
        ' The L1 solution is excused from this check.
        If opt3D.Checked And Not l1Flag And (nFixedE + nFixedN) > 0 And nFixedH = 0 Then MessageBox.Show("At least one point needs its H held fixed. Change the COORD line for a point to have H in column 18")
        ' A negative redundancy means fewer observations than unknowns. The run still continues
        ' after the message.
        If (nObs - nParams) < 0 Then MessageBox.Show(" There are not enough observations, or there are too many parameters, are enough parameters held fixed?")
        '
        outWriter.WriteLine("There are " & nCoordParams & " coordinate parameters, " & nOrient & " orientation parameters and " & nObs & " observations")
        outWriter.WriteLine(" ")
        ' No points held fixed, so a free net solution
        If (opt1D.Checked And nParams = nPts) Or (opt2D.Checked And nCoordParams = 2 * nPts) Or (opt3D.Checked And nCoordParams = 3 * nPts And Not l1Flag) Then
            ' nDatumParams is the number of datum transformation parameters removed by the
            ' free-network solution. It stays 0 when the network has a fixed point.
            If opt1D.Checked Then nDatumParams = 1
            If opt1D.Checked And nHpp > 0 Then nDatumParams = 0
            ' A 2D free network needs a rotation and two shifts. With no distances, scale is also
            ' undefined, which gives 4. More than three EPP and NPP observations define the datum
            ' themselves, which gives 0.
            If opt2D.Checked Then nDatumParams = 3
            If opt2D.Checked And nHorDist = 0 Then nDatumParams = 4
            If opt2D.Checked And (nEpp + nNpp) > 3 Then nDatumParams = 0
            If StaffV And opt2D.Checked Then nDatumParams = CShort(InputBox("Do you want a 3 parameter (no scale) or 4 parameter freenet?", "Free Net Parameter model", "3"))
            ' In 3D the base is a rotation and three shifts. Without slope distances scale is
            ' added, and more than four point position observations define the datum, which gives
            ' 0.
            If opt3D.Checked Then nDatumParams = 4
            If opt3D.Checked And nSlope = 0 Then nDatumParams = 5
            If opt3D.Checked And (nEpp + nNpp + nHpp) > 4 Then nDatumParams = 0
            ' Under StaffV the user's reply replaces the computed count. A non-numeric reply fails
            ' in CShort and goes to L0.
            If nDatumParams > 0 Then MessageBox.Show("Free Net solution using Caspary's equations has been applied" & vbCrLf & nDatumParams & " Datum transformation parameters because No parameters are held fixed and no Bayesian data")
            If StaffV And opt3D.Checked Then nDatumParams = CShort(InputBox("Do you want a 3 parameter (3 shifts) " & vbCrLf & "or 4 parameter (1 rotn 3 shift) " & vbCrLf & "or 5 parameter (1 scale 1 rotn 3 shift) or " & vbCrLf & "7 parmeter freenet?", "Free Net Parameter model", "4"))
            If nDatumParams > 0 Then outWriter.WriteLine("Free Net solution using Caspary's equations, no points held fixed, " & nDatumParams & " Datum transformation parameters applied")
            If opt1D.Checked And nDatumParams = 1 Then outWriter.WriteLine("Free Net uses one height shift Datum transformation parameter. Based on input coordinates of all points." & vbCrLf)
            If opt2D.Checked And nDatumParams = 3 Then outWriter.WriteLine("Free Net uses one rotation, a shift in E and a shift in N as Datum transformation parameters. Based on input coordinates of all points." & vbCrLf)
            If opt2D.Checked And nDatumParams = 4 Then outWriter.WriteLine("Free Net uses a scale factor, one rotation, a shift in E and a shift in N as Datum transformation parameters. Based on input coordinates of all points." & vbCrLf)
            If opt3D.Checked And nDatumParams = 4 Then outWriter.WriteLine("Free Net uses one rotation, a shift in E, a shift in N and a shift in H as Datum transformation parameters. Based on input coordinates of all points." & vbCrLf)
            If opt3D.Checked And nDatumParams = 5 Then outWriter.WriteLine("Free Net uses a scale factor, one rotation, a shift in E, a shift in N and a shift in H as Datum transformation parameters. Based on input coordinates of all points." & vbCrLf)
        End If

        ' The misclose pass rereads the file for MIS lines. Each line lists a loop of point
        ' numbers, and HeightMisc and AngMisc compute the closure from the stored observations
        ' before any adjustment.
        If misFlag Then
            ' Calculate misclosures for each loop
            lblStatus.Text = "Doing Misclose Calculations"
            lblStatus.Refresh()
            txtOut.Text = Nothing
            outWriter.WriteLine("Calculated Loop Miscloses from input observations (i.e. before LS calculations)")
            ' The array holds 30 point numbers plus index 0. A longer loop raises a message, and
            ' writing its 31st point into index 31 still fits.
            ReDim loopPts(31)
            misReader = New System.IO.StreamReader(InFile)
            misReaderOpen = True
            atEnd = False
            Do Until atEnd
                lineText = misReader.ReadLine
                If lineText Is Nothing Then atEnd = True
                lineText = RTrim(lineText)
                code = UCase(Strings.Left(lineText, 3))
                If code = "END" Then
                    lineText = misReader.ReadToEnd
                    lineText = ""
                End If
                If code = "MIS" Then
                    lineLen = CShort(Len(lineText))
                    ' Point fields are 5 wide from column 11. CShort rounds the count, so a
                    ' 32-character line gives 22/5 = 4.4, rounded to 4, and the test below adds
                    ' one for the partial field to give 5.
                    nLoopPts = CShort((lineLen - 10) / 5)
                    ' When rounding goes up instead, for example 33 characters giving 4.6 rounded
                    ' to 5, the test fails and no extra point is added.
                    If nLoopPts * 5 + 10 < lineLen Then nLoopPts = nLoopPts + 1 'Extra point in a part field
                    If nLoopPts > 30 Then MessageBox.Show(nLoopPts & " is Too many points in misclose calc / loop. Do the calculations manually instead.")
                    '
                    For idx = 1 To nLoopPts
                        ' Field idx starts at column 6 + 5 × idx, so the first is at 11 and the
                        ' second at 16.
                        loopPts(idx) = CShort(Mid(lineText, 6 + 5 * idx, 5))
                    Next idx
                    txtOut.Text = ""
                    ' Under StaffV, a loop whose first point is 0 is handed to AutoMisc as well as
                    ' to the checks below.
                    If StaffV And loopPts(1) = 0 Then
                        AutoMisc(loopPts, nLoopPts, nPts, obsType, obsValue, obsFrom, obsTo, ptNum, nObs, heights)
                    End If
                    ' Each helper writes into txtOut.Text. Its contents are copied into the report
                    ' and cleared so the next loop starts empty.
                    If opt1D.Checked Or opt3D.Checked Then HeightMisc(loopPts, nLoopPts, nPts, obsType, obsValue, obsFrom, obsTo, ptNum, nObs, heights)
                    If opt2D.Checked Or opt3D.Checked Then AngMisc(loopPts, nLoopPts, nPts, obsType, obsValue, obsFrom, obsTo, ptNum, nObs, obsArc)
                    outWriter.Write(txtOut.Text)
                    txtOut.Text = ""
                End If
            Loop
            misReader.Close()
            misReader.Dispose()
            outWriter.Write(vbCrLf)
        End If
        lblStatus.Text = "Doing LS"
        txtOut.Text = ""
        ' With a maximum of 0 iterations, only OMC runs and neither ADJUST nor SIMULATE is called.
        ' The ellipse, join and covariance sections below also require more than 0, so they are
        ' skipped.
        If CInt(txtMaxIter.Text) = 0 Then OMC(nObs, nParams, ptNum, obsFrom, obsTo, obsBack, obsType, eastings, northings, heights, obsValue, htOffset, htMean, obsSd, orientValues, orientFlags, obsArc, plotX, plotY, edmFlag, nPbg, nPlanLines, PlanLines)

        If simFlag Then
            ' In simulation mode the observations were computed from the starting coordinates, and
            ' SIMULATE supplies covMatrix and dof without using any measured value.
            SIMULATE(nObs, nPts, nParams, dof, ptNum, obsFrom, obsTo, obsBack, orientParam, obsType, eastings, northings, heights, obsValue, htOffset, htMean, obsSd, covMatrix, fixedE, fixedN, fixedH, obsArc, plotX, plotY, edmFlag, paramE, paramN, paramH, nCoordParams, nPbg, eigFlag, noiseValue, nPlanLines, PlanLines, nDatumParams)
        End If
        ' Only do the main LS solution here if we are not doing a simulation solution
        If Not simFlag And CInt(txtMaxIter.Text) > 0 Then
            ' ADJUST receives every array built above. The code after it reads eastings, northings
            ' and heights as the final coordinates and uses covMatrix, dof and varFactor for the
            ' ellipse and confidence tables.
            ADJUST(nObs, nPts, nParams, dof, nOrient, ptNum, obsFrom, obsTo, obsBack, orientParam, obsType, eastings, northings, heights, obsValue, htOffset, htMean, obsSd, covMatrix, rhsVector, orientValues, corrections, fixCode, fixedE, fixedN, fixedH, orientFlags, obsArc, qxxMatrix, plotX, plotY, MinE, MaxN, sfpixperm, ptLabel, ptRemark, obsLabel, edmFlag, paramE, paramN, paramH, nCoordParams, difFlag, nPbg, eigFlag, noiseValue, l1Flag, varFactor, cadFlag, nPlanLines, PlanLines, designMatrix, misclosures, nHorDist, nDatumParams, maxVsObs, maxVs)
        End If
        ' Whatever ADJUST, SIMULATE or OMC wrote into txtOut is copied into the report here, after
        ' their return.
        outWriter.Write(txtOut.Text)

        ' For an L1 solution, NF final markers are added for every point, including unplotted
        ' ones. No ellipses are drawn because the block below excludes L1.
        If l1Flag Then
            For idx = 1 To nPts
                plotX(idx) = CSng((eastings(idx) - MinE) * sfpixperm)
                plotY(idx) = CSng((MaxN - northings(idx)) * sfpixperm)
                nPlanLines = nPlanLines + 1
                PlanLines(nPlanLines) = "NF" & FN(ptNum(idx), 5, 0) & FN(plotX(idx), 10, 3) & FN(plotY(idx), 10, 3)
            Next idx
        End If

        ' Error ellipses require a covariance matrix, so they are skipped for eigen, L1 and
        ' zero-iteration runs.
        If Not eigFlag And Not l1Flag And CInt(txtMaxIter.Text) > 0 Then
            ' Draw error ellipses for each adjustable point
            lblStatus.Text = "Doing Error Ellipses"
            lblStatus.Refresh()
            For idx = 1 To nPts
                ' Plotted points are placed again from their final coordinates, using the same
                ' MinE, MaxN and scale as the starting plan, so any movement shows against the NS
                ' markers.
                If plotPoint(idx) Then
                    plotX(idx) = CSng((eastings(idx) - MinE) * sfpixperm)
                    plotY(idx) = CSng((MaxN - northings(idx)) * sfpixperm)
                    nPlanLines = nPlanLines + 1
                    ' A PN record uses the point label in place of the number. A label of 15
                    ' blanks falls back to the NF record.
                    If Not chkPtNames.Checked Or ptLabel(idx) = "               " Then
                        PlanLines(nPlanLines) = "NF" & FN(ptNum(idx), 5, 0) & FN(plotX(idx), 10, 3) & FN(plotY(idx), 10, 3)
                    Else
                        PlanLines(nPlanLines) = "PN" & ptLabel(idx) & FN(plotX(idx), 10, 3) & FN(plotY(idx), 10, 3)
                    End If
                End If
            Next idx
            ' Simulation has no residuals, so the variance factor is taken as 1 for the confidence
            ' columns.
            If simFlag Then
                varFactor = 1
            End If
            ' conf1D and conf2D multiply the standard deviations to give the 95% columns. Both
            ' depend on the degrees of freedom through Fvalue1 and Fvalue2, as described in the
            ' table headers.
            conf1D = Math.Sqrt(varFactor) * Fvalue1(dof)
            conf2D = Math.Sqrt(varFactor) * Fvalue2(dof)
            outWriter.WriteLine(" " & vbCrLf)
            If opt1D.Checked Then
                outWriter.WriteLine(" Standard Deviations in mm            | 95% Confidence Level")
                If simFlag Then outWriter.WriteLine(" In simulation mode confidence levels assume VF = 1")
                outWriter.WriteLine(" [These are NOT multiplied by sqrt VF]| [These are multiplied by sqrt VF & F]")
                outWriter.WriteLine("                                      | [ie *sqrt(VF*F0.05,1,n-u)]")
                outWriter.WriteLine("Point      SH                         | ")
            End If
            If opt2D.Checked Then
                outWriter.WriteLine(" Standard Deviations and Error ellipses in mm   |        95% Confidence Level")
                If simFlag Then outWriter.WriteLine("                                     In simulation mode confidence levels assume VF = 1")
                outWriter.WriteLine("          [These are NOT multiplied by sqrt VF] | [These are multiplied by sqrt VF & F]")
                outWriter.WriteLine("                                                |    [ie *sqrt(VF*2*F0.05,2,n-u)]")
                outWriter.WriteLine("Point      SE      SN       Semi-  Semi- Bearing|        E       N       Semi-   Semi-")
                outWriter.WriteLine("                            major   minor  degs |                        major   minor")
            End If
            If opt3D.Checked Then
                outWriter.WriteLine("      Standard Deviations and Error ellipses in mm      |             95% Confidence Level")
                If simFlag Then outWriter.WriteLine("                                         In simulation mode confidence levels assume VF = 1")
                outWriter.WriteLine("                                                        |    [These are multiplied by sqrt VF & F]")
                outWriter.WriteLine("          [These are NOT multiplied by sqrt VF]         |       [ie H by *sqrt(VF*F0.05,1,n-u)]")
                outWriter.WriteLine("                                                        |     [ie 2D by *sqrt(VF*2*F0.05,2,n-u)]")
                outWriter.WriteLine("Point       SE      SN      SH      Semi-   Semi- Bearng|        E       N       H       Semi-   Semi- ")
                outWriter.WriteLine("                                    major   minor  degs |                                major   minor")
            End If
            '
            decimals = 2
            ' Standard deviations get 2 decimals in millimetres, or 4 when sub-millimetre work is
            ' flagged.
            If submm Then decimals = 4
            For idx = 1 To nPts
                ' Variances come from the diagonal of covMatrix in mm², addressed by the point's
                ' parameter numbers. A held coordinate has no parameter and reports 0.
                If fixedE(idx) Then varE = 0 Else varE = CSng(covMatrix(paramE(idx), paramE(idx)))
                If fixedN(idx) Then varN = 0 Else varN = CSng(covMatrix(paramN(idx), paramN(idx)))
                ' The E-N covariance is used only when both plan coordinates are free; otherwise
                ' the ellipse axes follow E and N.
                If fixedE(idx) Or fixedN(idx) Then covEN = 0 Else covEN = CSng(covMatrix(paramE(idx), paramN(idx)))
                If fixedH(idx) Then sdH = 0 Else sdH = Math.Sqrt(covMatrix(paramH(idx), paramH(idx)))
                '
                If varE < 0 Then varE = 0
                ' Negative variances, which can appear from rounding in the inverse, are clamped
                ' to 0 before the square roots below.
                If varN < 0 Then varN = 0
                ' Vertical line showing the height standard deviation
                If Not fixedH(idx) Then
                    nPlanLines = nPlanLines + 1
                    ' The L2 bar rises from the point by sdH × pixelScale pixels. Subtracting from
                    ' y moves it up the screen because y grows downward.
                    PlanLines(nPlanLines) = "L2 " & FN(plotX(idx), 10, 3) & FN(plotY(idx) - sdH * pixelScale, 10, 3) & FN(plotX(idx), 10, 3) & FN(plotY(idx), 10, 3)
                End If
                ' The semi-axes are the square roots of the eigenvalues of the 2×2 E-N covariance.
                ' For example, varE = 4, varN = 1 and covEN = 0 give axisRoot = 3, so the
                ' semi-major axis is sqrt((5 + 3)/2) = 2 and the semi-minor is sqrt((5 − 3)/2) =
                ' 1.
                axisRoot = CSng(Math.Sqrt((varE - varN) ^ 2 + 4 * covEN ^ 2))
                varSum = varE + varN
                semiMajor = CSng(Math.Sqrt((varSum + axisRoot) / 2.0))
                semiMinor = 0
                ' A rounding-negative difference would make the square root undefined, so in that
                ' case the minor axis stays 0.
                If (varSum - axisRoot) >= 0 Then semiMinor = CSng(Math.Sqrt((varSum - axisRoot) / 2.0))
                ' Direction of the semi-major axis
                If varE <= 0 Or semiMajor <= 0 Then
                    ' With no E variance or no major axis, there is no direction to compute.
                    ellBearing = 0
                Else
                    ' The major-axis eigenvector is (covEN, a² − varE) in (E, N). Passing E first
                    ' matches the bearing convention used for directions, measured from north
                    ' toward east.
                    ellBearing = CSng(atan2d(covEN, semiMajor * semiMajor - varE))
                    ' An axis has no sense of direction, so bearings are folded into 0-180.
                    If ellBearing > 180 Then ellBearing = ellBearing - 180
                End If
                ' These overrides settle axis-aligned cases where the formula gives an unstable
                ' answer. With no covariance, the larger variance sets the axis: varE 4 and varN 1
                ' give 90, an east-west major axis.
                If varN = 0 And varE <> 0 Then ellBearing = 90
                If covEN = 0 And varE < varN Then ellBearing = 0
                If covEN = 0 And varE > varN Then ellBearing = 90

                If opt1D.Checked Then
                    outWriter.WriteLine(" " & FN(ptNum(idx), 4, 0) & FN(sdH, 10, decimals) & "                       |" & FN(sdH * conf1D, 10, decimals))
                End If
                If opt2D.Checked Then
                    outWriter.WriteLine(" " & FN(ptNum(idx), 4, 0) & FN(Math.Sqrt(varE), 10, decimals) & FN(Math.Sqrt(varN), 8, decimals) & FN(semiMajor, 10, decimals) & FN(semiMinor, 8, decimals) & FN(ellBearing, 6, 0) & " | " & FN(Math.Sqrt(varE) * conf2D, 10, decimals) & FN(Math.Sqrt(varN) * conf2D, 8, decimals) & FN(semiMajor * conf2D, 10, decimals) & FN(semiMinor * conf2D, 8, decimals))
                End If
                If opt3D.Checked Then
                    outWriter.WriteLine(" " & FN(ptNum(idx), 4, 0) & FN(Math.Sqrt(varE), 10, decimals) & FN(Math.Sqrt(varN), 8, decimals) & FN(sdH, 8, decimals) & FN(semiMajor, 10, decimals) & FN(semiMinor, 8, decimals) & FN(ellBearing, 6, 0) & " | " & FN(Math.Sqrt(varE) * conf2D, 10, decimals) & FN(Math.Sqrt(varN) * conf2D, 8, decimals) & FN(sdH * conf1D, 8, decimals) & FN(semiMajor * conf2D, 10, decimals) & FN(semiMinor * conf2D, 8, decimals))
                End If
                ' Only ellipses with a positive major axis below 10000 mm are plotted, scaled by
                ' pixelScale so that ellipses are magnified independently of the plan scale.
                If semiMajor > 0 And nPts < 400 And semiMajor < 10000 Then
                    plotell(plotX(idx), plotY(idx), semiMajor * pixelScale, semiMinor * pixelScale, ellBearing, nPlanLines, PlanLines)
                End If
                ' Values are in millimetres, so 10000 means 10 m. Such an ellipse is reported but
                ' not drawn.
                If semiMajor >= 10000 Then
                    MessageBox.Show(" An error ellipse with semi major axis larger than 10 metres was calculated but not plotted for point " & ptNum(idx))
                End If
            Next idx
        End If
        '
        If StaffV And Not eigFlag And Not l1Flag And CInt(txtMaxIter.Text) > 0 Then
            ' This StaffV-only table repeats the final coordinates, each with its 95% interval in
            ' millimetres.
            lblStatus.Text = "Writing Adj coords again"
            lblStatus.Refresh()
            '
            If simFlag Then
                varFactor = 1
            End If
            ' The scale factors are recomputed so this table stands on its own. The values equal
            ' those of the ellipse table.
            conf1D = Math.Sqrt(varFactor) * Fvalue1(dof)
            conf2D = Math.Sqrt(varFactor) * Fvalue2(dof)
            outWriter.WriteLine(" ----------------------------- " & vbCrLf)
            If opt1D.Checked Then
                outWriter.WriteLine(" Adjusted Coordinates in m and their 95% Confidence Levels in mm")
                If simFlag Then outWriter.WriteLine(" In simulation mode confidence levels assume VF = 1")
                outWriter.WriteLine("Point          H       CI   Name ")
            End If
            If opt2D.Checked Then
                outWriter.WriteLine(" Adjusted Coordinates in m and their 95% Confidence Levels in mm")
                If simFlag Then outWriter.WriteLine(" In simulation mode confidence levels assume VF = 1")
                outWriter.WriteLine("Point          E       CI          N       CI   Name")
            End If
            If opt3D.Checked Then
                outWriter.WriteLine(" Adjusted Coordinates in m and their 95% Confidence Levels in mm")
                If simFlag Then outWriter.WriteLine(" In simulation mode confidence levels assume VF = 1")
                outWriter.WriteLine("Point          E       CI          N       CI          H       CI   Name")
            End If
            ' Held coordinates show an interval of 0 because their variance is set to 0.
            For idx = 1 To nPts
                If fixedE(idx) Then varE = 0 Else varE = CSng(covMatrix(paramE(idx), paramE(idx)))
                If fixedN(idx) Then varN = 0 Else varN = CSng(covMatrix(paramN(idx), paramN(idx)))
                If fixedH(idx) Then sdH = 0 Else sdH = Math.Sqrt(covMatrix(paramH(idx), paramH(idx)))
                If opt1D.Checked Then
                    outWriter.WriteLine(" " & FN(ptNum(idx), 4, 0) & FN(heights(idx), 14, 3) & FN(sdH * conf1D, 6, 0) & "   " & ptLabel(idx))
                End If
                If opt2D.Checked Then
                    outWriter.WriteLine(" " & FN(ptNum(idx), 4, 0) & FN(eastings(idx), 14, 3) & FN(Math.Sqrt(varE) * conf2D, 6, 0) & FN(northings(idx), 14, 3) & FN(Math.Sqrt(varN) * conf2D, 6, 0) & "   " & ptLabel(idx))
                End If
                If opt3D.Checked Then
                    outWriter.WriteLine(" " & FN(ptNum(idx), 4, 0) & FN(eastings(idx), 14, 3) & FN(Math.Sqrt(varE) * conf2D, 6, 0) & FN(northings(idx), 14, 3) & FN(Math.Sqrt(varN) * conf2D, 6, 0) & FN(heights(idx), 14, 3) & FN(sdH * conf1D, 6, 0) & "   " & ptLabel(idx))
                End If
            Next idx
            outWriter.WriteLine(" ----------------------------- " & vbCrLf)
        End If
        ' JOIN needs the covariance matrix, which the L1 solution does not produce, so only a note
        ' is written.
        If joinFlag And l1Flag Then outWriter.WriteLine(" " & vbCrLf & "Can't do JOIN calcs if doing L1, because no Qx matrix")
        ' The join pass rereads the file for JOI lines. Each line names two points whose line is
        ' computed from the final coordinates, and the text Joiner writes into txtOut is copied
        ' into the report after the loop.
        If joinFlag And Not l1Flag And CInt(txtMaxIter.Text) > 0 Then
            lblStatus.Text = "Doing JOIN calcs"
            lblStatus.Refresh()
            txtOut.Text = ""
            outWriter.WriteLine(" " & vbCrLf & "Calculated Lines between adjusted coordinates")
            If opt1D.Checked Then outWriter.WriteLine(" From   To  Height Difference  +/-  ")
            If opt2D.Checked Or opt3D.Checked Then outWriter.WriteLine(" From   To  Horiz Distance +/-     Bearing     +/-  Relative error ellipse in mm")
            If opt2D.Checked Or opt3D.Checked Then outWriter.WriteLine("                  m        mm                  secs   Semi-maj Semi-min  Brg degs")
            joinReader = New System.IO.StreamReader(InFile)
            joinReaderOpen = True
            atEnd = False
            Do Until atEnd
                lineText = joinReader.ReadLine
                If lineText Is Nothing Then atEnd = True
                lineText = RTrim(lineText)
                code = UCase(Strings.Left(lineText, 3))
                If code = "END" Then
                    lineText = joinReader.ReadToEnd
                    lineText = ""
                End If
                If code = "JOI" Then
                    ' The two points are in columns 11-15 and 16-20. Unlike the observation pass,
                    ' these fields are not checked first, so a non-numeric field goes to L0.
                    fromPtNum = CShort(Mid(lineText, 11, 5))
                    toPtNum = CShort(Mid(lineText, 16, 5))
                    fromInt = IntN(ptNum, fromPtNum, nPts)
                    toInt = IntN(ptNum, toPtNum, nPts)
                    ' A point with no coordinate line gives index 0, and the line is skipped.
                    If fromInt = 0 Or toInt = 0 Then Continue Do
                    ' The six parameter numbers tell Joiner which covMatrix rows and columns hold
                    ' each end's variances. A value of 0 marks a held coordinate.
                    fromParamE = paramE(fromInt)
                    fromParamN = paramN(fromInt)
                    fromParamH = paramH(fromInt)
                    toParamE = paramE(toInt)
                    toParamN = paramN(toInt)
                    toParamH = paramH(toInt)
                    ' Joiner may also append drawing records, so nPlanLines and PlanLines are
                    ' passed in to be extended.
                    Joiner(fromInt, toInt, fromPtNum, toPtNum, eastings, northings, heights, covMatrix, fromParamE, fromParamN, fromParamH, toParamE, toParamN, toParamH, plotX, plotY, pixelScale, nPlanLines, PlanLines)
                End If
            Loop
            joinReader.Close()
            joinReader.Dispose()
            ' Output from all JOI lines is collected in txtOut and written once at the end.
            outWriter.Write(txtOut.Text)
        End If
        ' Qx matrix if required (all elements)
        If covFlag And l1Flag Then outWriter.WriteLine(" " & vbCrLf & "Can't get Qx matrix if doing L1")

        ' One row is written per free coordinate, in COO order, with columns 1 to nCoordParams.
        ' Orientation and EDM unknowns, which are numbered after them, are therefore left out.
        If covFlag And Not l1Flag And CInt(txtMaxIter.Text) > 0 Then
            outWriter.WriteLine(" ")
            outWriter.WriteLine("VCV matrix of coordinate parameters (Qx) from inverse of Normals matrix (orientation and other parameters not included)")
            outWriter.WriteLine("Points are in same order as the input COORD cards, fixed point coordinates are not included")
            outWriter.WriteLine("Large matrices will wrap so if you wish to see part of the matrix for a view points put them at the top left of the matrix by ")
            outWriter.WriteLine("putting their COORD cards at the top of the input file. Units are mm2 ")
            For idx = 1 To nPts
                If paramE(idx) <> 0 Then
                    rowText = "E" & FN(ptNum(idx), 4, 0) & ":"
                    ' The row index is the point's own parameter number, and the columns run over
                    ' every coordinate parameter, so the result is a full symmetric block.
                    For jdx = 1 To nCoordParams
                        rowText = rowText & FN(covMatrix(paramE(idx), jdx), 10, 3)
                    Next jdx
                    outWriter.WriteLine(rowText)
                End If
                If paramN(idx) <> 0 Then
                    rowText = "N" & FN(ptNum(idx), 4, 0) & ":"
                    For jdx = 1 To nCoordParams
                        rowText = rowText & FN(covMatrix(paramN(idx), jdx), 10, 3)
                    Next jdx
                    outWriter.WriteLine(rowText)
                End If
                If paramH(idx) <> 0 Then
                    rowText = "H" & FN(ptNum(idx), 4, 0) & ":"
                    For jdx = 1 To nCoordParams
                        rowText = rowText & FN(covMatrix(paramH(idx), jdx), 10, 3)
                    Next jdx
                    outWriter.WriteLine(rowText)
                End If
            Next idx
        End If
        If StaffV Then lblStatus.Text = vbCrLf & "Number of lines in Plan array " & nPlanLines

        ' The count is placed in txtnPl before rePlot so the plot draws exactly the records
        ' written in this run.
        txtnPl.Text = CStr(nPlanLines)
        rePlot() 'Redraw the Network figure with error ellipses
        ' The legend describes the record codes in PlanLines, followed by every record. It is
        ' written only when both the dump box and dumpPlanCodes are set.
        If chkDump.Checked And dumpPlanCodes Then
            outWriter.WriteLine(" " & vbCrLf)
            outWriter.WriteLine("Code of PlanLines" & vbCrLf)
            outWriter.WriteLine("3 lines of headers in the file First is Title from input file, Second is text, Third has ...")
            outWriter.WriteLine("max x, max y, scalefactor pixels per m, min e, max E, min n, max N, ")
            outWriter.WriteLine(" NS    1  1034.961   464.442  starting coordinate, point number, x, y")
            outWriter.WriteLine(" NF    1  1035.049   464.338  Final coordinate, point number, x, y")
            outWriter.WriteLine(" CH   1127.000   293.461  Hollow Square for fixed point, x, y")
            outWriter.WriteLine(" CF   1127.000   293.461  Filled Square for fixed point, x, y")
            outWriter.WriteLine(" L0   1034.961   464.442  1038.126   485.232 black line for directions line xfrom, yfrom, xto, yto")
            outWriter.WriteLine(" L1   1034.961   464.442  1044.457   526.812 blue distance lines for full length of line,then draw other lines eg dirns later on top of dists line xfrom, yfrom, xto, yto")
            outWriter.WriteLine(" L2   1847.687   903.682   222.235    25.202 green line = major and minor ellipse axes, line xfrom, yfrom, xto, yto")
            outWriter.WriteLine(" EE   1034.961   464.442   923.827   165.179   118.389 error ellipse, x cent, y cent, smaj, smin, bearing")
            outWriter.WriteLine(" L3 cyan line for azimuths")
            outWriter.WriteLine(" L4 thick red line for outliers")
            outWriter.WriteLine(" L5 purple line for ZA")
            outWriter.WriteLine(" L6 brown line for del Heights")
            outWriter.WriteLine(" L7 deformation vectors thick black line ")
            outWriter.WriteLine(" L8    977.937   347.837  1038.126   485.232 black line for directions, part of arrow head xfrom, yfrom, xto, yto")
            outWriter.WriteLine(" L9   1199.374   553.299  1847.687   903.682 green line = chords around ellipse")
            outWriter.WriteLine(" " & vbCrLf)
            outWriter.WriteLine("Content of PlanLines" & vbCrLf)
            For idx = 1 To nPlanLines
                outWriter.WriteLine(PlanLines(idx))
            Next idx
        End If
        txtnPl.Text = CStr(nPlanLines)
        rePlot() 'Redraw the Network figure with error ellipses
        ' The elapsed time is written only when the run took more than 2 seconds.
        If CInt(DateDiff(DateInterval.Second, startTime, Date.Now)) > 2 Then outWriter.WriteLine(" " & vbCrLf & "Solution and plan took: " & DateDiff(DateInterval.Second, startTime, Date.Now) & " Seconds")
        ' The report is flushed and closed here; the Close and Dispose calls after the beeps act
        ' on a writer already closed.
        outWriter.Close()
        outWriter.Dispose()
        lblStatus.Text = "Finished. "
        Beep()
        Beep()
        outWriter.Close()
        outWriter.Dispose()
        Exit Sub
' Error handler: it is reached from any run-time error after On Error was set, with lineText still
' holding the line being processed.
L0:
        ' outputOpened separates a failure while creating the .prn file from a failure while
        ' processing data.
        If outputOpened Then
            outWriter.Close()
            outWriter.Dispose()
            MessageBox.Show("Possible error in input file, or error with parameters or datum" & vbCrLf & "Current input file line: " & vbCrLf & lineText & vbCrLf & "If you can find no errors in input file close FIXIT and try again" & vbCrLf & "Perhaps try SIM mode, or seek help :-) ", "LS sub error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            MessageBox.Show("Couldn't open a new version of " & OutFile & " file for output " & vbCrLf & "Make sure a previous version of the prn file is NOT currently open in Word or Excel" & vbCrLf, "File error in LS sub", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
        ' Under StaffV extra diagnostics are shown: the plan-line count, the loop index idx and
        ' the last semi-major axis. The counts are compared with maxnumplanlines to spot an
        ' overflowing PlanLines array.
        If StaffV Then
            txtnPl.Text = CStr(nPlanLines)
            If nPlanLines >= maxnumplanlines Or idx >= maxnumplanlines Then
                MessageBox.Show("Too many lines to draw. " & vbCrLf & "Turn off error ellipse plot or contact J Smith to recompile program")
            End If
            MessageBox.Show(nPlanLines & " numPLines, i = " & idx & "  " & semiMajor & " smaj", "Sorry about to crash")
        End If
        ' Each reader is closed only if its flag shows it was opened.
        If firstReaderOpen Then firstReader.Close()
        If firstReaderOpen Then firstReader.Dispose()
        If coordReaderOpen Then coordReader.Close()
        If coordReaderOpen Then coordReader.Dispose()
        If obsReaderOpen Then obsReader.Close()
        If obsReaderOpen Then obsReader.Dispose()
        If misReaderOpen Then misReader.Close()
        If joinReaderOpen Then joinReader.Close()
    End Sub

End Class
