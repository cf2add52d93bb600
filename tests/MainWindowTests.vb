''' <summary>The main window's resources and the HELP: Manual button.</summary>
Public Class MainWindowTests

    <Fact>
    Public Sub WindowIsCreatedWithItsResources()
        Dim f As New frmFixit4()
        Assert.False(String.IsNullOrEmpty(f.ToolTip1.GetToolTip(f.Checkee)))
        Assert.False(String.IsNullOrEmpty(f.ToolTip1.GetToolTip(f.picPlan)))
        Assert.NotNull(f.picLogo.Image)
    End Sub

    <Fact>
    Public Sub ManualNamesEveryKeywordTheReaderAccepts()
        Dim f As New frmFixit4()
        Ui.Click(f.btninpformat)
        Dim help As frmHelp = Application.OpenForms.OfType(Of frmHelp)().Single()
        For Each k In "ERR DSD COO S D H D HEI NOI DIR ANG ZEN ZA EPP NPP HPP EIG SIM RED COV TIT PLA COM PBG GSF HOR DIF END AZI JOI EDM L1R MIS CAD APP SUB".Replace("S D", "S_D").Replace("H D", "H_D").Split(" "c)
            Assert.Contains(k.Replace("_", " "), help.txtHelp.Text)
        Next
        help.Close()
    End Sub


    <Fact>
    Public Sub ViewEditButtonsHandTheFileToNotepad()
        Dim d As String = Ui.WorkDir()
        Dim log As String = Path.Combine(d, "log")
        File.WriteAllText(Path.Combine(d, "notepad.exe"), "#!/bin/sh" & vbLf & "echo ""$@"" >> " & log & vbLf)
        Process.Start("chmod", "+x " & Path.Combine(d, "notepad.exe")).WaitForExit()
        Dim oldPath As String = Environment.GetEnvironmentVariable("PATH")
        Environment.SetEnvironmentVariable("PATH", d & ":" & oldPath)
        Try
            Dim f As New frmFixit4()
            f.InFile = "/data/net.inp"
            f.OutFile = "/data/net.prn"
            Ui.Click(f.btnVEinput)
            Ui.Click(f.btnVEoutput)
            Dim t As Date = Date.Now.AddSeconds(10)
            While (Not File.Exists(log) OrElse File.ReadAllLines(log).Length < 2) AndAlso Date.Now < t
                Threading.Thread.Sleep(50)
            End While
            Assert.Equal(New String() {"/data/net.inp", "/data/net.prn"}, File.ReadAllLines(log).OrderBy(Function(s) s).ToArray())
        Finally
            Environment.SetEnvironmentVariable("PATH", oldPath)
        End Try
    End Sub

    <Fact>
    Public Sub ViewEditButtonsSayWhenThereIsNoFile()
        Dim f As New frmFixit4()
        Using ui As New Ui()
            Ui.Click(f.btnVEinput)
            Ui.Click(f.btnVEoutput)
            Assert.Equal(New String() {"Open and Select a File first", "Output file not found "}, ui.Messages.ToArray())
        End Using
    End Sub


    <Fact>
    Public Sub SelectingAFileSetsItAndResetsThePlanOptions()
        Dim f As New frmFixit4()
        Dim inp As String = Path.Combine(Ui.WorkDir("net2d.inp"), "net2d.inp")
        Ui.RunLS(f, inp)
        f.checkSpts.Checked = True
        f.checkdir.Checked = False
        f.CheckLowr.Checked = False
        Using ui As New Ui()
            ui.Files.Enqueue(Path.Combine(Ui.WorkDir("mga.inp"), "mga.inp"))
            Ui.Click(f.btnOpen)
            Assert.EndsWith("mga.inp", f.InFile)
        End Using
        Assert.Equal("Input file selected", f.lblStatus.Text)
        Assert.Null(f.picPlan.Image)
        Assert.False(f.checkSpts.Checked)
        Assert.True(f.checkdir.Checked AndAlso f.CheckLowr.Checked AndAlso f.Checkee.Checked AndAlso f.Checkout.Checked)
        ' Cancel keeps the file and its plan.
        Ui.RunLS(f, inp)
        Using ui As New Ui()
            ui.Files.Enqueue(Nothing)
            Ui.Click(f.btnOpen)
        End Using
        Assert.Equal(inp, f.InFile)
        Assert.NotNull(f.picPlan.Image)
    End Sub

    <Fact>
    Public Sub AppButtonSaysToUseAnAppLine()
        Using ui As New Ui()
            Ui.Click(New frmFixit4().btnAppCoords)
            Assert.Equal("this APP button is not active now, simply use an APP code line in the input file", ui.Messages.Single())
        End Using
    End Sub

    <Fact>
    Public Sub ScreenTipsTurnOnAndOffAndResizeKeepsThePanExtent()
        Dim f As New frmFixit4()
        Ui.Click(f.chkScrnTip)
        Assert.Equal(f.chkScrnTip.Checked, f.ToolTip1.Active)
        Ui.Click(f.chkScrnTip)
        Assert.Equal(f.chkScrnTip.Checked, f.ToolTip1.Active)
        f.Width += 100
        Assert.Equal(CSng(f.picPlan.Width), f.Xmax)
        Assert.Equal(CSng(f.picPlan.Height), f.Ymax)
    End Sub

    <Fact>
    Public Sub KmlGivesLatitudesAndLongitudesWithDistanceLines()
        Dim inp As String = Path.Combine(Ui.WorkDir(), "mga.inp")
        ' Point 4 is off the MGA grid, so it gets no placemark.
        File.WriteAllLines(inp, Sample("mga.inp").Concat({"COORDINATE    4     Four                   100.000        200.000"}))
        Assert.Equal(1, Kml(inp, "1", "MGA", "56").Count)
        Dim kmlText As String = File.ReadAllText(Path.ChangeExtension(inp, ".kml"))
        Assert.Contains("<coordinates>151.20551,-33.85926,10</coordinates>", kmlText)
        Assert.Contains("<coordinates>151.20660,-33.85928,12</coordinates>", kmlText)
        Assert.Contains("<coordinates>151.20683,-33.85847,16</coordinates>", kmlText)
        Assert.Equal(2, Text.RegularExpressions.Regex.Matches(kmlText, "<LineString>").Count)
        Assert.DoesNotContain("<name>Four</name>", kmlText)
    End Sub

    ''' <summary>Runs "INP to KML" with the answers given and returns the messages shown.</summary>
    Private Shared Function Kml(ByVal inp As String, ParamArray answers() As String) As List(Of String)
        Dim f As New frmFixit4()
        f.InFile = inp
        Using ui As New Ui()
            For Each answer In answers
                ui.Inputs.Enqueue(answer)
            Next
            Ui.Click(f.btnkml)
            Return ui.Messages
        End Using
    End Function

    <Fact>
    Public Sub KmlTakesIsgCoordinatesOnTheirOwnEllipsoidAndClosesOnErrors()
        ' ISG 56/1 (ANS ellipsoid): -33.859877, 151.199933, computed separately.
        Dim isg As String = Ui.InpFile("COORDINATE    1     Isg                 318500.000    1252075.100         10.000")
        Kml(isg, "0", "ISG", "561", "0", "0")
        Assert.Contains("<coordinates>151.19993,-33.85988,10</coordinates>", File.ReadAllText(Path.ChangeExtension(isg, ".kml")))
        Dim bad As String = Ui.InpFile("COORDINATE   x1     Bad                   334000.000    6252000.000")
        Assert.StartsWith("Point numbers must be integers", Kml(bad, "0", "MGA", "56").Last())
        Assert.Contains("<kml", File.ReadAllText(Path.ChangeExtension(bad, ".kml")))
        ' Cancelling the zone prompt ends in the error message.
        Assert.StartsWith("Possible error in input file", Kml(isg, "0", "MGA", Nothing).Single())
    End Sub

End Class
