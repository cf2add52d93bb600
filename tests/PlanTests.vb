''' <summary>The plan: its options, zoom and pan, and the cursor coordinates.</summary>
Public Class PlanTests

    <Fact>
    Public Sub EachPlanOptionRedrawsWithOrWithoutItsLines()
        Dim f As New frmFixit4()
        ' The appended lines add an azimuth, a height difference, and a point 5 fixed by direction
        ' and distance, giving the plan each of these observation kinds.
        Ui.RunLS(f, Join(Sample("exact3d.inp"), {
            "AZIMUTH       1    2       90  0  0.000",
            "HEIGHT DIF    1    3              5.5500",
            "COORDINATE    5   H Pt5                    950.000       1950.000         50.000",
            "DIRECTION     1    5    1 225  0  0.000",
            "H DISTANCE    1    5             70.7107"}))
        ' Each box is clicked once from its starting state, and the test requires only that the
        ' image changes.
        For Each box As CheckBox In {f.checkSpts, f.checkFpts, f.Checkee, f.checkdir, f.Checkza, f.Checkdis, f.Checkazi, f.Checkhei, f.Checkout, f.CheckLowr}
            Dim before As Long = Ui.Checksum(f.picPlan)
            Ui.Click(box)
            Assert.True(before <> Ui.Checksum(f.picPlan), box.Name)
        Next
    End Sub


    ''' <summary>Moves the mouse to a plan pixel and returns the E and N that the labels show.</summary>
    Private Shared Function ReadOut(ByVal f As frmFixit4, ByVal x As Single, ByVal y As Single) As Double()
        Ui.Raise(f.picPlan, "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, CInt(x), CInt(y), 0))
        ' Each label is parsed from the text after its first equals sign, so a number must follow
        ' that sign.
        Return {CDbl(f.lblCursor.Text.Split("="c)(1)), CDbl(f.lblCursorN.Text.Split("="c)(1))}
    End Function

    <Fact>
    Public Sub ZoomAndPanKeepTheCursorReadoutOnThePoints()
        Dim f As New frmFixit4()
        Ui.RunLS(f, Ui.InpFile(Sample("net2d.inp")))
        Dim lines As String() = CType(Ui.Field(f, "PlanLines"), String())
        ' The leading Nothing checks the readout before any click; then come two zoom-ins, pans
        ' right and up, one zoom-out, and pans left and down.
        For Each b As Button In {Nothing, f.btnZoomin, f.btnZoomin, f.btnR, f.btnUp, f.btnzoomout, f.btnL, f.btnDown}
            If b IsNot Nothing Then Ui.Click(b)
            Dim nf As String = lines.First(Function(l) l IsNot Nothing AndAlso l.StartsWith("NF    3"))
            ' Mid is one-based, so characters 8 to 17 and 18 to 27 of point 3's plan line give its
            ' pixel x and y, looked up again after each click.
            Dim e As Double() = ReadOut(f, CSng(Mid(nf, 8, 10)), CSng(Mid(nf, 18, 10)))
            Assert.InRange(e(0), 1119.0, 1121.0)
            Assert.InRange(e(1), 2089.0, 2091.0)
        Next
        Assert.Equal("2", f.txtsf.Text)
    End Sub

    <Fact>
    Public Sub CursorCoordinatesShowOnMoveAndClearOnLeave()
        Dim f As New frmFixit4()
        Ui.RunLS(f, Ui.InpFile(Sample("net2d.inp")))
        ' Pixel 0,0 is the top-left corner, which must read as the least E and the greatest N,
        ' each rounded to a whole unit.
        Dim e As Double() = ReadOut(f, 0, 0)
        Assert.Equal(Math.Round(f.MinE), e(0))
        Assert.Equal(Math.Round(f.MaxN), e(1))
        Ui.Raise(f.picPlan, "OnMouseLeave", EventArgs.Empty)
        Assert.Equal("Cursor Coordinates: E =", f.lblCursor.Text)
        Assert.Equal("N =", f.lblCursorN.Text)
    End Sub

End Class
