Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives the forms as a user does: clicks go through the control's protected OnClick, so the
''' Handles wiring runs, and modal dialogs are answered from a timer that ticks in their loop.
''' </summary>
Friend Class Ui
    Implements IDisposable

    ''' <summary>Texts of the message boxes shown, in order.</summary>
    Public ReadOnly Messages As New List(Of String)
    ''' <summary>Answers for input boxes and file dialogs (Nothing cancels) and message box buttons (by text).</summary>
    Public ReadOnly Inputs As New Queue(Of String)
    Public ReadOnly Files As New Queue(Of String)
    Public ReadOnly Replies As New Queue(Of String)
    Private WithEvents Ticker As New Timer With {.Interval = 30}

    Public Sub New()
        Ticker.Start()
    End Sub

    Public Shared Sub Click(ByVal c As Control)
        Raise(c, "OnClick", EventArgs.Empty)
    End Sub

    ''' <summary>Calls the control's protected On... method, as Windows Forms does for a user.</summary>
    Public Shared Sub Raise(ByVal c As Control, ByVal method As String, ByVal e As EventArgs)
        GetType(Control).GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, New Object() {e})
    End Sub

    Public Shared Function Field(ByVal o As Object, ByVal name As String) As Object
        Dim t As Type = o.GetType()
        Do
            Dim f As FieldInfo = t.GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance)
            If f IsNot Nothing Then Return f.GetValue(o)
            t = t.BaseType
        Loop
    End Function

    Private Sub Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Ticker.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            Select Case f.GetType().FullName
                Case "System.Windows.Forms.MessageBox+MessageBoxForm"
                    Messages.Add(CStr(Field(f, "msgbox_text")))
                    Dim want As String = If(Replies.Count > 0, Replies.Dequeue(), Nothing)
                    For Each b As Button In CType(Field(f, "buttons"), Button())
                        If b IsNot Nothing AndAlso (want Is Nothing OrElse b.Text.Replace("&", "") = want) Then Click(b) : Return
                    Next
                Case "System.Windows.Forms.CommonDialog+DialogForm"
                    Dim owner As Object = Field(f, "owner")
                    Dim answer As String = Files.Dequeue()
                    If answer Is Nothing Then f.DialogResult = DialogResult.Cancel : Return
                    CType(Field(owner, "fileNameComboBox"), Control).Text = answer
                    Click(CType(Field(owner, "openSaveButton"), Control))
                    Return
                Case "System.Windows.Forms.Form"
                    Dim answer As String = Inputs.Dequeue()
                    For Each c As Control In f.Controls
                        If TypeOf c Is TextBox AndAlso answer IsNot Nothing Then c.Text = answer
                    Next
                    For Each c As Control In f.Controls
                        If TypeOf c Is Button AndAlso CType(c, Button).Text.Contains(If(answer Is Nothing, "Cancel", "OK")) Then Click(c) : Return
                    Next
            End Select
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Ticker.Dispose()
    End Sub

    ''' <summary>A new folder holding copies of the named files from tests/data.</summary>
    Public Shared Function WorkDir(ParamArray names() As String) As String
        Dim d As String = Path.Combine(Path.GetTempPath(), "fixit-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(d)
        For Each n As String In names
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", n), Path.Combine(d, n))
        Next
        Return d
    End Function

    ''' <summary>Writes an .inp file into a new folder and returns its path.</summary>
    Public Shared Function InpFile(ByVal ParamArray lines() As String) As String
        Dim p As String = Path.Combine(WorkDir(), "t.inp")
        File.WriteAllLines(p, lines)
        Return p
    End Function

    ''' <summary>Runs "Do LS calcs and plot" on the file and returns the .prn text.</summary>
    Public Shared Function RunLS(ByVal f As frmFixit4, ByVal inp As String, Optional ByVal ui As Ui = Nothing) As String
        f.InFile = inp
        Dim own As Boolean = ui Is Nothing
        If own Then ui = New Ui()
        Click(f.btnLS)
        If own Then ui.Dispose()
        Return File.ReadAllText(Path.ChangeExtension(inp, ".prn"))
    End Function

    ''' <summary>The numbers at the end of the last COORDINATE line for the point in a report.</summary>
    Public Shared Function Coord(ByVal prn As String, ByVal pt As Integer) As Double()
        Dim m = Text.RegularExpressions.Regex.Matches(prn, "^COORDINATE +" & pt & " .{19}(.*)$", Text.RegularExpressions.RegexOptions.Multiline)
        Return m(m.Count - 1).Groups(1).Value.Split(CType(Nothing, Char()), StringSplitOptions.RemoveEmptyEntries).Select(Function(v) CDbl(v)).ToArray()
    End Function

    ''' <summary>A checksum of the plan image's pixels.</summary>
    Public Shared Function Checksum(ByVal pic As PictureBox) As Long
        Dim b As Bitmap = CType(pic.Image, Bitmap)
        Checksum = 0
        For x As Integer = 0 To b.Width - 1
            For y As Integer = 0 To b.Height - 1
                Checksum = (Checksum * 31 + b.GetPixel(x, y).ToArgb()) Mod 1000000007
            Next
        Next
    End Function

    ''' <summary>How many pixels of the plan image are not white, every second one read.</summary>
    Public Shared Function Inked(ByVal pic As PictureBox) As Integer
        Inked = 0
        Dim b As Bitmap = CType(pic.Image, Bitmap)
        For x As Integer = 0 To b.Width - 1 Step 2
            For y As Integer = 0 To b.Height - 1 Step 2
                If b.GetPixel(x, y).ToArgb() <> Color.White.ToArgb() Then Inked += 1
            Next
        Next
    End Function
End Class
