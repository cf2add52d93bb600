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

End Class
