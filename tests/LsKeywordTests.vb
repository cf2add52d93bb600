''' <summary>Do LS calcs and plot: the input keywords and branches the run rests on.</summary>
Public Class LsKeywordTests

    <Fact>
    Public Sub AnglesAndAzimuthsGiveTheTruePositions()
        ' Angle lines give the back, occupied and forward points in columns 11-25, while azimuth
        ' lines leave 21-25 blank. With point 1 at (1000, 2000) and point 3 at (1120, 2090), the
        ' azimuth 1-3 is atan2(120, 90) = 53 07 48.4. With point 2 at (1100, 2000), the azimuth
        ' 1-2 is 90.
        Dim prn As String = Ui.RunLS(New frmFixit4(), Join(Coords, {
            "ANGLE         2    1    4 277  7 30.100",
            "ANGLE         1    2    3 102 31 43.700",
            "ANGLE         2    3    4  72 16 36.300",
            "ANGLE         3    4    1 102 19 10.000",
            "ANGLE         4    1    3  46  0 18.300",
            "AZIMUTH       1    2       90  0  0.000",
            "AZIMUTH       1    3       53  7 48.400"}, Distances))
        ' The count is five, the ANGLE lines alone; if the two AZIMUTH lines were counted it would
        ' read 7.
        Assert.Contains("5 angles", prn)
        AssertTruth(prn)
    End Sub

    <Fact>
    Public Sub PlanBearingsSolveTheirSwing()
        ' Each bearing is the true azimuth turned by 30 minutes. For example, 1-2 reads 90 30 00
        ' against 90 00 00, and 1-3 reads 53 37 48.4 against 53 07 48.4.
        Dim bearings As String() = {
            "PBG           1    2    1  90 30  0.000",
            "PBG           2    3    1  13  1 43.700",
            "PBG           3    4    1 265 18 20.100",
            "PBG           4    1    1 187 37 30.100",
            "PBG           1    3    1  53 37 48.400",
            "PBG           2    4    1 312  8  0.700"}
        ' Plan numbers run from 0 (blank) to 100.
        For Each plan In {"    1", "   30", "     "}
            ' Substring(0, 20) keeps columns 1-20 and Substring(25) resumes at 26, so only the
            ' plan field in 21-25 is swapped. The same six bearings therefore run as plan 1, plan
            ' 30 and a blank plan.
            Dim prn As String = Ui.RunLS(New frmFixit4(), Join(Fixed12, bearings.Select(Function(l) l.Substring(0, 20) & plan & l.Substring(25)).ToArray(), Distances))
            AssertTruth(prn)
            ' Val of a blank field is 0, so the blank run is printed as plan " 0". The pattern
            ' also accepts 29 60.0, the same 30 minutes with its seconds rounded up.
            Assert.Matches("Plan " & Val(plan).ToString().PadLeft(2) & " orientation / swing -  0 (30 00|29 60)\.0", prn)
        Next
    End Sub

    <Fact>
    Public Sub PointPositionsGiveTheDatum()
        Dim e3 As String() = Sample("exact3d.inp")
        Dim prn As String
        Using ui As New Ui()
            ' Characters 17-19 of the four coordinate lines are overwritten with spaces, so no
            ' point keeps a fixed E, N or H. The datum then rests on the EPP, NPP and HPP lines
            ' alone, and point 9 has no coordinate line at all.
            prn = Ui.RunLS(New frmFixit4(), Join(e3.Take(2).ToArray(), e3.Skip(2).Take(4).Select(Function(l) l.Substring(0, 16) & "   " & l.Substring(19)).ToArray(), {
                "EPP           1              1000.000",
                "NPP           1              2000.000",
                "EPP           2              1100.000",
                "NPP           2              2000.000",
                "HPP           1                50.000",
                "EPP           9              1000.000"}, e3.Skip(6).ToArray()), ui)
            ' The five point positions fix E, N and H, so no free-network message appears, and the
            ' first message names point 9.
            Assert.DoesNotContain(ui.Messages, Function(m) m.Contains("Free Net"))
            Assert.Contains("Cannot find point 9 are there coordinates for it?", ui.Messages(0))
        End Using
        AssertTruth(prn)
        ' Only point 1 has an HPP, at 50.000, yet point 3 still comes out at 55.5 m, so the height
        ' observations carry that datum across the net.
        Assert.Equal(55.5, Ui.Coord(prn, 3)(2))
        ' The line for the missing point 9 is left out, so it adds no residual.
        Assert.Contains("the Variance Factor is       0.00", prn)
    End Sub

    <Fact>
    Public Sub FreeNetworkKeepsTheCentroidOfTheStartCoordinates()
        Dim prn As String
        Using ui As New Ui()
            prn = Ui.RunLS(New frmFixit4(), Join(Free, Directions, Distances), ui)
            ' A plan network with no fixed point lacks two shifts and a rotation; the distances
            ' supply the scale, leaving three datum parameters.
            Assert.Contains("3 Datum transformation parameters", ui.Messages.Single())
        End Using
        Dim p = Enumerable.Range(1, 4).Select(Function(i) Ui.Coord(prn, i)).ToArray()
        ' The means 1057.775 and 2042.4 are what the datum holds. Points at 1000, 1100, 1120 and
        ' 1010 in E would average 1057.5, so this is not the mean of the true positions.
        Assert.Equal(1057.775, p.Average(Function(c) c(0)), 3)
        Assert.Equal(2042.4, p.Average(Function(c) c(1)), 3)
        ' The shape is still set by the observations: 1-2 is 100 m, and 1-3 is 150 m from offsets
        ' of 120 and 90 m.
        Assert.Equal(100.0, Math.Sqrt((p(1)(0) - p(0)(0)) ^ 2 + (p(1)(1) - p(0)(1)) ^ 2), 3)
        Assert.Equal(150.0, Math.Sqrt((p(2)(0) - p(0)(0)) ^ 2 + (p(2)(1) - p(0)(1)) ^ 2), 3)
    End Sub

    <Fact>
    Public Sub L1NormFindsABlunderWhole()
        Dim prn As String = Ui.RunLS(New frmFixit4(), Join(Fixed12, {"L1R"}, Directions, Distances.Select(Function(l) l.Replace("110.4536", "110.5036")).ToArray()))
        Assert.Contains("L1 Norm solution, NOT Least Squares", prn)
        ' The L1 fit puts the whole 50 mm into that single residual and leaves 1-3 at 0.0 mm,
        ' instead of spreading the error as least squares would. The adjusted coordinates
        ' therefore still match the truth.
        Assert.Matches("H Distance    3    4        110.5036      2.2mm    -50.0mm", prn)
        Assert.Matches("H Distance    1    3        150.0000      2.3mm      0.0mm", prn)
        AssertTruth(prn)
    End Sub

    <Fact>
    Public Sub CovarianceCadDifferencesSubMillimetresAndJoins()
        Dim n2 As String() = Sample("net2d.inp")
        ' The four options, each the keyword alone, and the JOIN line are appended after the
        ' sample's own lines.
        Dim prn As String = Ui.RunLS(New frmFixit4(), Join(n2, {"COV", "CAD", "DIF", "SUB", "JOIN          3    4"}))
        Assert.Matches("COORDINATE    3   H Pt3 +1119\.999[23]\d +2089\.999[78]\d ", prn)
        ' The samples' independent adjustment gives SE 1.58 mm for point 3: 1.58 squared is 2.50.
        Assert.Matches("(?m)^E   3:     2\.49\d ", prn)
        Assert.Contains("   3,      1119.9993,      2089.9998,", prn)
        ' The last figure on the DIF row is the length of the shift: sqrt(0.4007^2 + 0.2998^2) =
        ' 0.5004.
        Assert.Contains("Point    3   -0.4007    0.2998    0.0000    0.5004", prn)
        ' The 3-4 join prints 110.4528 or 110.4529, close to the true 110.4536 m.
        Assert.Matches("(?m)^    3    4     110\.452[89] ", prn)
    End Sub

    <Fact>
    Public Sub MisclosesOfLoopsAreReported()
        Dim prn2d As String = Ui.RunLS(New frmFixit4(), Join(Sample("net2d.inp"), {"MISCLOSE      1    2    3    1"}))
        Assert.Contains("Loop Angular Misclose =    -2.1"" Points used:    1    2    3    1", prn2d)
        ' Changing one 5.5000 m height difference to 5.5030 puts 3 mm into the loop 1-2-3-1, which
        ' is reported as -3.0mm.
        Dim prn1d As String = Ui.RunLS(New frmFixit4(), Join(Sample("exact1d.inp").Select(Function(l) l.Replace("5.5000", "5.5030")).ToArray(), {"MISCLOSE      1    2    3    1"}))
        Assert.Contains("Height Loop Misclose =    -3.0mm", prn1d)
    End Sub

    <Fact>
    Public Sub EdmConstantsAbsorbAScaleAndAnOffset()
        ' Slope distances lengthened by 100 ppm plus 5 mm.
        Dim e3 As String() = Sample("exact3d.inp").Select(Function(l) If(l.StartsWith("S D"), l.Substring(0, 25) & (CDbl(l.Substring(25, 15)) * 1.0001 + 0.005).ToString("0.0000").PadLeft(15) & l.Substring(40), l)).ToArray()
        ' Only lines starting "S D" are altered, in columns 26-40; for example, 100.0000 becomes
        ' 100.0000 * 1.0001 + 0.005 = 100.0150 m. EDM must solve about -5 mm and -100 ppm, which
        ' undoes the change so that point 3 comes back exactly.
        Dim prn As String = Ui.RunLS(New frmFixit4(), Join(e3, {"EDM"}))
        Assert.Equal(New Double() {1120.0, 2090.0, 55.5}, Ui.Coord(prn, 3))
        Dim m = Text.RegularExpressions.Regex.Match(prn, "Additive Constant +(\S+) mm.*\s+Scale Factor +(\S+) ppm")
        Assert.InRange(CDbl(m.Groups(1).Value), -5.2, -4.8)
        Assert.InRange(CDbl(m.Groups(2).Value), -101.0, -98.0)
    End Sub

    <Fact>
    Public Sub EigenvaluesCountTheDatumDefect()
        Using ui As New Ui()
            Dim fixedPrn As String = Ui.RunLS(New frmFixit4(), Join(Sample("net2d.inp"), {"EIG"}), ui)
            ' net2d fixes its datum, so no eigenvalue is zero.
            Assert.Contains("Approx Number of Zero Eigenvalues is 0", fixedPrn)
            Dim freePrn As String = Ui.RunLS(New frmFixit4(), Join(Free, {"EIG"}, Directions, Distances), ui)
            ' The free net lacks the three datum parameters, so three eigenvalues are zero and no
            ' coordinates are adjusted.
            Assert.Contains("Approx Number of Zero Eigenvalues is 3", freePrn)
            Assert.DoesNotContain("Adjusted Coordinates", freePrn)
            ' One unknown height: the normals have no off-diagonal terms.
            Dim onePrn As String = Ui.RunLS(New frmFixit4(), Join(Sample("exact1d.inp").Take(4).ToArray(), {"EIG", "HEIGHT DIF    1    2              2.0000", "HEIGHT DIF    2    1             -2.0000"}), ui)
            ' With a single unknown height the normal matrix is 1 by 1, and its only eigenvalue is
            ' the positive diagonal term.
            Assert.Contains("Approx Number of Zero Eigenvalues is 0", onePrn)
        End Using
    End Sub

    <Fact>
    Public Sub NoiseStatesItsCoordinateConstraint()
        ' NOISE stands before the data here, so option lines may come first. Point 3 still comes
        ' out at 1119.9993, 2089.9998, the same as in the plain net2d run of
        ' CovarianceCadDifferencesSubMillimetresAndJoins.
        Dim prn As String = Ui.RunLS(New frmFixit4(), Join({"NOISE     0.0001"}, Sample("net2d.inp")))
        Assert.Contains("which is equivalent to a constraint on a coordinate of +/-     0.1 metres", prn)
        Assert.Equal(New Double() {1119.9993, 2089.9998}, Ui.Coord(prn, 3))
    End Sub

    <Fact>
    Public Sub GridScaleFactorScalesHorizontalDistances()
        ' Each distance is divided by 0.9996 to give a ground length; for example, 150.0000 /
        ' 0.9996 = 150.0600 m. GSF multiplies it back, so 1-3 prints as 150.0000.
        Dim ground As String() = Distances.Select(Function(l) l.Substring(0, 25) & (CDbl(l.Substring(25)) / 0.9996).ToString("0.0000").PadLeft(15)).ToArray()
        Dim prn As String = Ui.RunLS(New frmFixit4(), Join(Fixed12, {"GSF       0.9996"}, Directions, ground))
        Assert.Contains("multiplied by the grid scale factor: 0.9996", prn)
        Assert.Matches("H Distance    1    3 +150\.0000 ", prn)
        AssertTruth(prn)
    End Sub

    <Fact>
    Public Sub ZeroIterationsGivesResidualsBeforeAdjustment()
        Dim f As New frmFixit4()
        ' A limit of zero iterations leaves the start coordinates in place: residuals are computed
        ' from them and no adjusted coordinates follow.
        f.txtMaxIter.Text = "0"
        Dim prn As String = Ui.RunLS(f, Ui.InpFile(Sample("net2d.inp")))
        Assert.Contains("RESIDUALS BEFORE ADJUSTMENT", prn)
        Assert.DoesNotContain("Adjusted Coordinates", prn)
        ' Computed from the start coordinates less observed: 100.0000 - 99.9967 and
        ' 91.9905 - 92.1972 m.
        Assert.Matches("H Distance    1    2 +99\.9967 +2\.2mm +3\.3 mm", prn)
        Assert.Matches("H Distance    2    3 +92\.1972 +2\.2mm +-206\.7 mm", prn)
        ' 100.0231 observed against sqrt(100^2 + 2.35^2) = 100.0276 m from the start coordinates.
        Dim f3 As New frmFixit4()
        f3.txtMaxIter.Text = "0"
        Assert.Matches("S Distance    1    2 +100\.0231 +2\.2mm +4\.5 mm", Ui.RunLS(f3, Ui.InpFile(Sample("exact3d.inp"))))
    End Sub

    <Fact>
    Public Sub MissingDsdWarnsAndUsesOne()
        Using ui As New Ui()
            ' Skip(2) drops the first two lines and the first is put back at the end, so only the
            ' second line is missing. The run warns once and falls back to 1 mm, 0 ppm, 1 sec and
            ' 0 mm centring.
            Dim prn As String = Ui.RunLS(New frmFixit4(), Ui.InpFile(Sample("net2d.inp").Skip(2).Concat(Sample("net2d.inp").Take(1)).ToArray()), ui)
            Assert.StartsWith(" No DSD (default standard deviation) line was entered", ui.Messages.Single())
            Assert.Contains("Distances 1.00 mm + 0.00 ppm", prn)
            Assert.Contains("Directions 1.00 sec and 0.00 mm centring", prn)
        End Using
    End Sub

    <Fact>
    Public Sub ReaderErrorsAreReported()
        Dim n2 As String() = Sample("net2d.inp")
        ' One Ui gathers the messages of every run, so each case is checked by index and must add
        ' exactly one message, five in all.
        Using ui As New Ui()
            Dim prn As String = Ui.RunLS(New frmFixit4(), Join(n2, {"FOO       1"}), ui)
            Assert.Contains("Contains an unknown or incorrect keyword", ui.Messages(0))
            ' An unknown keyword is reported, but the adjustment still runs to the end.
            Assert.Contains("Adjusted Coordinates", prn)
            ' The report written before a reader error is kept.
            Assert.Contains("Test network 2d", Ui.RunLS(New frmFixit4(), Join(n2.Take(7).ToArray(), {"DIRECTION     1    1    1  77 41  59.232"}), ui))
            Assert.StartsWith(" From and To are the same point", ui.Messages(1))
            ' The x sits in column 30, the blank between degrees and minutes.
            Ui.RunLS(New frmFixit4(), Join(n2.Take(7).ToArray(), {"DIRECTION     1    2    1  77x41  59.232"}), ui)
            Assert.StartsWith("Columns 26, 30 and 33 in direction obs should be blank", ui.Messages(2))
            ' This builds 201 coordinate lines, each with the point number right-aligned in 11-15
            ' and E in 37-50, which is more points than the reader accepts.
            Ui.RunLS(New frmFixit4(), Join(n2.Take(2).ToArray(), Enumerable.Range(1, 201).Select(Function(i) "COORDINATE" & i.ToString().PadLeft(5) & "     P" & i.ToString().PadRight(14) & " " & (1000 + i).ToString("0.000").PadLeft(14) & "       2000.000").ToArray()), ui)
            Assert.StartsWith("TOO MANY POINTS for this program", ui.Messages(3))
            ' With only seven lines, point 1 keeps a single direction; that is reported, and the
            ' title still reaches the report.
            Assert.Contains("Test network 2d", Ui.RunLS(New frmFixit4(), Join(n2.Take(7).ToArray()), ui))
            Assert.StartsWith("There is only one direction observation From point 1", ui.Messages(4))
            Assert.Equal(5, ui.Messages.Count)
        End Using
    End Sub

    <Fact>
    Public Sub JoinsFollowTheAdjustedCoordinatesAndTheirEllipses()
        ' East-west line: two 10 mm distances against a 1" azimuth, so the relative ellipse has
        ' no covariance and its major axis lies east.
        Dim ew As String = Ui.RunLS(New frmFixit4(), Ui.InpFile(
            Coords(0),
            "COORDINATE    1 EN  Pt1                   1000.000       2000.000",
            "COORDINATE    2     Pt2                   1100.000       2000.000",
            "H DISTANCE    1    2            100.0000      10.0",
            "H DISTANCE    2    1            100.0000      10.0",
            "AZIMUTH       1    2       90  0  0.000        1.0",
            "JOIN          1    2"))
        ' (?m) lets ^ and $ match each report row, and \r? allows a CR before the line end.
        Assert.Matches("(?m)^    1    2 +100\.0000 .* +90\r?$", ew)
        ' After one iteration the join is taken from the coordinates the report prints.
        Dim f As New frmFixit4()
        f.txtMaxIter.Text = "1"
        Dim once As String = Ui.RunLS(f, Join(Sample("net2d.inp"), {"JOIN          3    4"}))
        Dim p3 As Double() = Ui.Coord(once, 3), p4 As Double() = Ui.Coord(once, 4)
        Dim joined As Double = CDbl(Text.RegularExpressions.Regex.Match(once, "(?m)^    3    4 +(\d+\.\d+) ").Groups(1).Value)
        ' After one iteration, the join length must equal, to 3 decimals, the distance between
        ' points 3 and 4 as printed.
        Assert.Equal(Math.Sqrt((p3(0) - p4(0)) ^ 2 + (p3(1) - p4(1)) ^ 2), joined, 3)
        ' A 1D join 5.5 m down draws no plan line; only joins within 1 dm do.
        Dim h As New frmFixit4()
        Ui.RunLS(h, Join(Sample("exact1d.inp"), {"JOIN          3    1"}))
        Assert.DoesNotContain(CType(Ui.Field(h, "PlanLines"), String()), Function(l) l IsNot Nothing AndAlso l.StartsWith("L7"))
    End Sub

    <Fact>
    Public Sub SlopeDistancesReadUnderSloAndWithABlankInstrumentHeight()
        Dim e3 As String() = Sample("exact3d.inp")
        Using ui As New Ui()
            ' The keyword SLOPE DIST is read like S DISTANCE, so points 3 and 4 come out the same.
            Dim prn As String = Ui.RunLS(New frmFixit4(), Ui.InpFile(e3.Select(Function(l) l.Replace("S DISTANCE", "SLOPE DIST")).ToArray()), ui)
            Assert.DoesNotContain(ui.Messages, Function(m) m.Contains("unknown or incorrect keyword"))
            Assert.Equal(New Double() {1120.0, 2090.0, 55.5}, Ui.Coord(prn, 3))
            Assert.Equal(New Double() {1010.0, 2080.0, 51.2}, Ui.Coord(prn, 4))
            ' With no instrument height the target height alone is the offset.
            prn = Ui.RunLS(New frmFixit4(), Ui.InpFile(e3.Select(Function(l) If(l.StartsWith("S DIST"), l.Replace("   1.500", "        "), l)).ToArray()), ui)
            Assert.DoesNotContain(ui.Messages, Function(m) m.StartsWith("Possible error in input file"))
            Assert.Contains("Adjusted Coordinates", prn)
        End Using
    End Sub

    <Fact>
    Public Sub DirectionsBetweenPointsWithTheSameStartCoordinatesKeepAFiniteWeight()
        ' Point 5 (truly 1050, 2050) starts on point 4's start coordinates.
        Dim prn As String
        Using ui As New Ui()
            ' Point 5 is tied to 1 and 4. The distance 1-5 is sqrt(50^2 + 50^2) = 70.7107 m, and
            ' 4-5, from (1010, 2080) to (1050, 2050), is sqrt(40^2 + 30^2) = 50 m.
            prn = Ui.RunLS(New frmFixit4(), Join(Fixed12, {"COORDINATE    5     Pt5                   1010.400       2079.700"}, Directions, Distances, {
                "DIRECTION     1    5    1 325  0  0.000",
                "DIRECTION     4    5    1 339 44 41.573",
                "DIRECTION     5    1    1   0  0  0.000",
                "DIRECTION     5    4    1  81 52 11.632",
                "H DISTANCE    1    5             70.7107",
                "H DISTANCE    4    5             50.0000"}), ui)
            Assert.StartsWith("Two points have same starting coordinates: 4 and 5", ui.Messages(0))
        End Using
        AssertTruth(prn)
        Assert.Equal(New Double() {1050.0, 2050.0}, Ui.Coord(prn, 5).Take(2))
        ' After the shared start, the direction 5-4 still gets a finite printed residual of 291.7
        ' seconds.
        Assert.Matches("Direction +5 +4 +1 +81 52 11\.6 +291\.7sec", prn)
    End Sub

    <Fact>
    Public Sub SimulatedEdmScaleIsWeightedWithOrWithoutTheSlopeReduction()
        ' On flat ground the slope reduction changes nothing, so both answers give one report.
        Dim flat As String() = Fixed12.Select(Function(l) If(l.StartsWith("COO"), l.Substring(0, 66) & "        50.000", l)).ToArray()
        ' The second line's fixed letters EN gain an H. With every height set to 50.000 in columns
        ' 67-80, the network is level and has a height datum.
        flat(1) = flat(1).Replace(" EN  ", " ENH")
        ' "S" & Substring(1) turns each H DISTANCE into an S DISTANCE, and the zero height
        ' differences keep the points level.
        Dim inp As String = Join(flat, {"SIM", "EDM"}, Directions, Distances.Select(Function(l) "S" & l.Substring(1)).ToArray(), {
            "HEIGHT DIF    1    2              0.0000",
            "HEIGHT DIF    1    3              0.0000",
            "HEIGHT DIF    1    4              0.0000"})
        Dim reports As New List(Of String)
        For Each answer In {"Yes", "No"}
            Using ui As New Ui()
                ' The queued reply answers the slope-correction question, Yes on the first pass
                ' and No on the second.
                ui.Replies.Enqueue(answer)
                ' The date and time line is removed, so only the computed content is compared.
                reports.Add(Text.RegularExpressions.Regex.Replace(Ui.RunLS(New frmFixit4(), inp, ui), "Date and Time.*", ""))
                Assert.Equal("Apply JMR's correction for slope and elevation to distances?", ui.Messages(0))
            End Using
        Next
        Assert.Equal(reports(0), reports(1))
    End Sub

End Class
