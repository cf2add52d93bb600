''' <summary>Do LS calcs and plot, on the samples whose results were computed independently.</summary>
Public Class LsTests

    <Fact>
    Public Sub Net2dGivesAdjustedCoordinatesPrecisionAndPlan()
        Dim f As New frmFixit4()
        Dim prn As String = Ui.RunLS(f, Path.Combine(Ui.WorkDir("net2d.inp"), "net2d.inp"))
        Assert.Equal(New Double() {1119.9993, 2089.9998}, Ui.Coord(prn, 3))
        Assert.Equal(New Double() {1010.0001, 2079.9996}, Ui.Coord(prn, 4))
        Assert.Matches("(?m)^    3      1\.58    1\.60 ", prn)
        Assert.Matches("(?m)^    4      1\.48    1\.40 ", prn)
        Assert.Contains("the Variance Factor is       0.80 [n-u =  10", prn)
        Assert.Contains("Pope's Tau criterion at alpha 5% for v/sv is about 2.55", prn)
        Assert.True(Ui.Inked(f.picPlan) > 100)
    End Sub

    <Fact>
    Public Sub Exact3dReturnsTrueCoordinates()
        Dim prn As String = Ui.RunLS(New frmFixit4(), Path.Combine(Ui.WorkDir("exact3d.inp"), "exact3d.inp"))
        Assert.Equal(52.0, Ui.Coord(prn, 2)(2))
        Assert.Equal(New Double() {1120.0, 2090.0, 55.5}, Ui.Coord(prn, 3))
        Assert.Equal(New Double() {1010.0, 2080.0, 51.2}, Ui.Coord(prn, 4))
        Assert.Contains("the Variance Factor is       0.00", prn)
    End Sub

    <Fact>
    Public Sub Exact1dReturnsTrueHeights()
        Dim prn As String = Ui.RunLS(New frmFixit4(), Path.Combine(Ui.WorkDir("exact1d.inp"), "exact1d.inp"))
        Assert.Contains("1D - Heights only adjustment", prn)
        Assert.Equal(52.0, Ui.Coord(prn, 2)(2))
        Assert.Equal(55.5, Ui.Coord(prn, 3)(2))
        Assert.Equal(51.2, Ui.Coord(prn, 4)(2))
    End Sub

    <Fact>
    Public Sub PopeTauFollowsItsRule()
        Dim m = GetType(frmFixit4).GetMethod("PopeTau", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Dim f As New frmFixit4()
        For Each c In New Double()() {New Double() {18, 10, 2.55}, New Double() {6, 3, 1.72}, New Double() {100, 60, 3.35}, New Double() {750, 400, 3.96}, New Double() {5, 1, 1}}
            Assert.Equal(c(2), Math.Round(CDbl(m.Invoke(f, New Object() {CShort(c(0)), CShort(c(1))})), 2))
        Next
    End Sub

End Class
