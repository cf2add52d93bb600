''' <summary>The L1 Test button runs L1_adjust on its built-in line fit.</summary>
Public Class L1TestTests

    <Fact>
    Public Sub L1TestShowsTheLineThroughTheGoodPoints()
        Dim f As New frmFixit4()
        Using ui As New Ui()
            Ui.Click(f.btnL1Test)
            Assert.Contains("a =   2.000  b =   0.500", ui.Messages(0))
            Assert.Contains("Residuals:   0.000   0.000   0.000   5.000   0.000   0.000", ui.Messages(0))
        End Using
    End Sub

    <Fact>
    Public Sub L1AdjustFindsTheLeastSumOfAbsoluteResiduals()
        ' Six rows in two unknowns. Of the solutions that fit two rows exactly, the best leaves a
        ' sum of |v| of 12.407 (rows 2 and 6: x = -1.148, 0.481).
        Dim rows As Double(,) = {{0, 0, 0}, {-2, -2, 1}, {-4, 5, 7}, {-5, -2, 6}, {2, -2, 7}, {4, 0, -4}, {3, 3, -2}}
        Dim A(8, 4), b(6), x(2), v(6) As Double
        Dim S(6) As Integer
        For i As Integer = 1 To 6
            A(i, 1) = rows(i, 0) : A(i, 2) = rows(i, 1) : b(i) = rows(i, 2)
        Next
        Call New frmFixit4().L1_adjust(A, b, x, 6, 2, v, S)
        Assert.Equal(12.407, Enumerable.Range(1, 6).Sum(Function(i) Math.Abs(rows(i, 2) - rows(i, 0) * x(1) - rows(i, 1) * x(2))), 3)
    End Sub

End Class
