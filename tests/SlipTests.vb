''' <summary>Four slips that gave wrong results, each through its job.</summary>
Public Class SlipTests

    <Fact>
    Public Sub LowRedundancyOptionRedrawsThePlan()
        Dim f As New frmFixit4()
        Ui.RunLS(f, Ui.InpFile(Sample("net2d.inp").Concat({
            "COORDINATE    5     Pt5                    950.000       1950.000",
            "DIRECTION     1    5    1 212 41  59.232",
            "H DISTANCE    1    5             70.7107"}).ToArray()))
        Dim before As Long = Ui.Checksum(f.picPlan)
        Ui.Click(f.CheckLowr)
        ' The box ends unchecked, so it started checked and the click turns the low-redundancy
        ' option off.
        Assert.False(f.CheckLowr.Checked)
        Assert.NotEqual(before, Ui.Checksum(f.picPlan))
    End Sub

    <Fact>
    Public Sub SimulatedAzimuthIsTheFromToBearing()
        ' The azimuth line carries no value after SIM, yet the report must still give the bearing
        ' from point 1 to point 3.
        Dim prn As String = Ui.RunLS(New frmFixit4(), Ui.InpFile(Sample("net2d.inp").Concat({"SIM", "AZIMUTH       1    3"}).ToArray()))
        ' Assert.Matches takes a regular expression, so " +" lets the column spacing vary and the
        ' dot in 47.8 matches any character.
        Assert.Matches("Azimuth +1 +3 +53 18 47.8", prn)
    End Sub

    <Fact>
    Public Sub ApproximateCoordinatesUseTheMeanOfGivenCoordinates()
        Dim prn As String = Ui.RunLS(New frmFixit4(), Ui.InpFile(
            "TITLE     app",
            "APP",
            "COORDINATE    1 ENH Pt1                   1000.000       2000.000         50.000",
            "COORDINATE    2 ENH Pt2                   1100.000       2000.000         52.200",
            "COORDINATE    3     Pt3                      0.000          0.000          0.000",
            "COORDINATE    4     Pt4                      0.000          0.000          0.000",
            "DIRECTION     1    2    1  77 41  59.232",
            "DIRECTION     1    3    1  40 49  49.903",
            "DIRECTION     1    4    1 354 49  29.381",
            "DIRECTION     2    1    1  69 53  59.055",
            "DIRECTION     2    3    1 172 25  40.918",
            "DIRECTION     2    4    1 111 32   0.102",
            "H DISTANCE    3    9             50.0000",
            "H DISTANCE    1    5             50.0000",
            "DIRECTION     1    5    1 347 41  59.232"))
        ' Point 9 appears only in a distance from point 3, and it lands on the mean of the given
        ' points: E (1000+1100)/2 = 1050, N 2000, H (50+52.2)/2 = 51.1.
        Assert.Contains("COORDINATE    9                         1050.000      2000.000        51.100", prn)
        ' Point 5 is first named by a distance, then by a direction: it is solved from both.
        Assert.Matches("COORDINATE    5 +1000\.000 +2050\.000 ", prn)
    End Sub

    <Fact>
    Public Sub VarianceFactorTipHasAnUpperLimitFor85DegreesOfFreedom()
        Dim f As New frmFixit4()
        ' The tip option is set before the run so that the variance-factor limits appear in the
        ' report.
        f.Checktip.Checked = True
        Dim lines As New List(Of String) From {
            "DSD              2.0       2.0       3.0       1.0       3.0       5.0       1.0",
            "COORDINATE    1 ENH Pt1                   1000.000       2000.000         50.000",
            "COORDINATE    2 EN  Pt2                   1100.000       2000.000         52.200"}
        ' i Mod 3 - 1 cycles through 0, 1 and -1, so the 86 height differences read 2.2000, 2.2030
        ' and 2.1970 in turn.
        For i As Integer = 1 To 86
            lines.Add("HEIGHT DIF    1    2              " & (2.2 + 0.003 * (i Mod 3 - 1)).ToString("0.0000"))
        Next
        Dim prn As String = Ui.RunLS(f, Ui.InpFile(lines.ToArray()))
        ' 86 height differences against the one unknown, the height of point 2, which lacks the H
        ' flag, leave 85 degrees of freedom.
        Assert.Contains("[n-u =  85", prn)
        Assert.Contains("The 95% statistical test limits for VF are approx 0.7 to 1.3", prn)
    End Sub

End Class
