''' <summary>Create a New input file (frmNewInput, opened by btnManEntry).</summary>
Public Class NewInputTests

    <Fact>
    Public Sub LinesAddedAndSavedMakeAFileTheAdjustmentReads()
        Dim main As New frmFixit4()
        Ui.Click(main.btnManEntry)
        Dim n As frmNewInput = Application.OpenForms.OfType(Of frmNewInput)().Single()
        n.txtTitle.Text = "typed"
        Ui.Click(n.btnTitle)
        n.txtdis.Text = "2" : n.txtppm.Text = "2" : n.txtdir.Text = "3" : n.txtcen.Text = "1" : n.txthsd.Text = "3"
        Ui.Click(n.btnDSD)
        For Each c In Fixed12.Skip(1)
            n.txtPt.Text = Mid(c, 11, 5).Trim() : n.txtname.Text = Mid(c, 21, 15).Trim()
            n.txtE.Text = Mid(c, 37, 14) : n.txtN.Text = Mid(c, 52, 14) : n.txtH.Text = Mid(c, 67, 14)
            n.CheckE.Checked = Mid(c, 17, 1) = "E" : n.CheckN.Checked = Mid(c, 18, 1) = "N"
            Ui.Click(n.btnCOORD)
        Next
        For Each d In Directions
            n.txtdirf.Text = Mid(d, 11, 5) : n.txtdirt.Text = Mid(d, 16, 5) : n.txtArc.Text = Mid(d, 21, 5)
            n.txtdeg.Text = Mid(d, 27, 3) : n.txtmin.Text = Mid(d, 31, 2) : n.txtsec.Text = Mid(d, 34, 7)
            Ui.Click(n.btnDir)
        Next
        For Each d In Distances
            n.txtdisf.Text = Mid(d, 11, 5) : n.txtdisto.Text = Mid(d, 16, 5) : n.txtdism.Text = Mid(d, 26, 15)
            Ui.Click(n.btnDis)
        Next
        Ui.Click(n.btnComHead)
        n.txthf.Text = "1" : n.txtht.Text = "2" : n.txthm.Text = "2.0"
        Ui.Click(n.btnHt)
        Dim lines As String() = n.txtNOut.Text.Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
        Assert.Equal("TITLE     typed", lines(0))
        Assert.Equal("DSD              2.0       2.0       3.0       1.0       3.0", lines(2))
        Assert.Equal("COORDINATE    1 EN  Pt1                   1000.000       2000.000         50.000", lines(3))
        Assert.Equal("DIRECTION     1    3    1 333  7 48.40", lines(8))
        Assert.Equal("H DISTANCE    1    2            100.0000", lines(19))
        Assert.Equal("HEIGHT DIF    1    2              2.0000", lines.Last())
        Dim saved As String = Path.Combine(Ui.WorkDir(), "typed.inp")
        Using ui As New Ui()
            ui.Files.Enqueue(saved)
            Ui.Click(n.btnSavetoFile)
            Ui.Click(n.btnExit)
            Assert.Empty(ui.Messages)
        End Using
        Assert.False(n.Visible)
        File.WriteAllLines(saved, File.ReadAllLines(saved).Where(Function(l) Not l.StartsWith("HEIGHT")).ToArray())
        AssertTruth(Ui.RunLS(main, saved))
    End Sub

    <Fact>
    Public Sub ExitAsksFirstWhenNothingWasSaved()
        Dim n As New frmNewInput()
        n.Show()
        Using ui As New Ui()
            ui.Replies.Enqueue("No")
            Ui.Click(n.btnExit)
            Assert.True(n.Visible)
            ui.Replies.Enqueue("Yes")
            Ui.Click(n.btnExit)
            Assert.False(n.Visible)
            Assert.Equal(2, ui.Messages.Count)
            Assert.StartsWith("The text box data will be lost unless you SAVE to FILE", ui.Messages(0))
        End Using
        n.Close()
    End Sub

    ''' <summary>Shows a new frmNewInput, reads a file through the button and returns the text box lines.</summary>
    Private Shared Function ReadThrough(ByVal button As String, ByVal content As String, ParamArray answers() As String) As String()
        Dim n As New frmNewInput()
        n.Show()
        Dim data As String = Path.Combine(Ui.WorkDir(), "raw.txt")
        File.WriteAllText(data, content)
        Using ui As New Ui()
            ui.Files.Enqueue(data)
            For Each a In answers
                ui.Inputs.Enqueue(a)
            Next
            Ui.Click(CType(Ui.Field(n, "_" & button), Control))
            Assert.Empty(ui.Messages)
        End Using
        Dim text As String = n.txtNOut.Text
        n.Close()
        Return text.Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    <Fact>
    Public Sub RtkFileGivesCoordinatesAndPointPositions()
        Dim lines As String() = ReadThrough("btnRTKread", "12,1000.000,2000.000,50.000" & vbLf & "B,1100.000,2000.000,52.000" & vbLf, "20", "25", "30")
        Assert.Equal({
            "COORDINATE   12     12                    1000.000       2000.000         50.000",
            "EPP          12                1000.000       20.0",
            "NPP          12                2000.000       25.0",
            "HPP          12                  50.000       30.0",
            "COORDINATE   13     B                     1100.000       2000.000         52.000"}, lines.Skip(4).Take(5).ToArray())
        Assert.Equal(12, lines.Length)
        Using ui As New Ui()
            Ui.RunLS(New frmFixit4(), Join({"TITLE     rtk", Coords(0)}, lines, {"H DISTANCE   12   13            100.0000"}), ui)
            Assert.DoesNotContain(ui.Messages, Function(m) m.Contains("unknown or incorrect keyword"))
        End Using
    End Sub

    <Fact>
    Public Sub SokkiaFileGivesDirectionsDistancesAndHeightDifferences()
        Dim lines As String() = ReadThrough("btnSokread",
            "STN,IH=1.500" & vbLf & "PT=5,E=1000.000,N=2000.000,H=50.000" & vbLf &
            "SS ID1,HA=90.0000,ZA=88.0000,SD=100.000,TH=1.600" & vbLf & "SS ID2,HA=190.3030,ZA=272.0000,SD=100.000,TH=1.600" & vbLf, "2", "1.000000")
        Assert.Equal({
            "COORDINATE    5                           1000.000      2000.000        50.000 ",
            "DIRECTION                  90 00 00.0             FL ID1",
            "H DISTANCE                       99.939           ID1",
            "HEI                               3.390           ID1 Hi= 1.500 Ht= 1.600",
            "DIRECTION                  10 30 30.0             FR ID2"}, lines.Skip(4).Take(5).ToArray())
    End Sub

    <Fact>
    Public Sub FoifFileGivesDirectionsZenithAnglesAndSlopeDistances()
        Dim lines As String() = ReadThrough("btnFOIFread",
            "C,1,2000.000,1000.000,50.000,1.500" & vbLf & "E,2,648000,633600,1.600,0,100.000" & vbLf, "3")
        Assert.Equal({
            "COORDINATE    1                           1000.000      2000.000        50.000 ",
            "DIRECTION                  90 00 00.0             FL ID2",
            "ZA                         88 00 00.0               1.500     1.600 ID2",
            "S DISTANCE                      100.000               1.500     1.600 ID2"}, lines.Skip(2).ToArray())
    End Sub

    <Fact>
    Public Sub CancelReadsNothingAndBadInputIsZeroOrReported()
        Dim n As New frmNewInput()
        n.Show()
        Using ui As New Ui()
            For Each button In {"btnRTKread", "btnSokread", "btnFOIFread"}
                ui.Files.Enqueue(Nothing)
                Ui.Click(CType(Ui.Field(n, "_" & button), Control))
            Next
            Assert.Empty(ui.Messages)
            Dim data As String = Path.Combine(Ui.WorkDir(), "raw.txt")
            File.WriteAllText(data, "12,1000.000,2000.000,50.000" & vbLf & "B,1100.000,abc,52.000" & vbLf)
            ui.Files.Enqueue(data)
            For Each answer In {"20", "25", "30"}
                ui.Inputs.Enqueue(answer)
            Next
            Ui.Click(CType(Ui.Field(n, "_btnRTKread"), Control))
            Assert.Equal("problem with RTK file reading at line: B,1100.000,abc,52.000", ui.Messages.Single())
        End Using
        ' A box that holds no number gives 0, as in the other Add buttons.
        n.txtdis.Text = "two" : n.txtppm.Text = "2" : n.txtdir.Text = "3" : n.txtcen.Text = "1" : n.txthsd.Text = "3"
        Ui.Click(n.btnDSD)
        Assert.EndsWith("DSD              0.0       2.0       3.0       1.0       3.0" & vbCrLf, n.txtNOut.Text)
        n.Close()
    End Sub

End Class
