''' <summary>Start: the program itself, run as a user runs it, under this test's X display.</summary>
Public Class StartTests

    Private Shared Function Xdotool(ByVal args As String) As String
        Dim p As Process = Process.Start(New ProcessStartInfo("xdotool", args) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
        Dim output As String = p.StandardOutput.ReadToEnd()
        p.WaitForExit()
        Return output.Trim()
    End Function

    ''' <summary>The id of the first window with the title, waiting up to 20 seconds for it.</summary>
    Private Shared Function WaitForWindow(ByVal title As String) As String
        Dim t As Date = Date.Now.AddSeconds(20)
        Do While Date.Now < t
            Dim ids As String = Xdotool("search --name """ & title & """")
            If ids <> "" Then Return ids.Split(ControlChars.Lf)(0)
            Threading.Thread.Sleep(200)
        Loop
        Return Nothing
    End Function

    <Fact>
    Public Sub StartWarnsThatTheStudentVersionHasExpiredAndEnds()
        Dim exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "WindowsApplication1.exe")
        Dim app As Process = Process.Start(New ProcessStartInfo("mono", """" & exe & """") With {.UseShellExecute = False, .RedirectStandardError = True})
        app.BeginErrorReadLine()
        Try
            ' The "may expire soon" warning comes only in December; the expiry message always.
            For Each title In If(Today.Month = 12, {"Security Warning", "Fixit4 Security"}, {"Fixit4 Security"})
                Dim id As String = WaitForWindow(title)
                Assert.True(id IsNot Nothing, title)
                Xdotool("key --window " & id & " Return")
            Next
            Assert.True(app.WaitForExit(20000))
        Finally
            If Not app.HasExited Then app.Kill()
        End Try
    End Sub

End Class
