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

End Class
