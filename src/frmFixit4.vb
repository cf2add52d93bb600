<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmFixit4
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Public Const Version As String = "13 Dec 2023 For Student Learning *** NOT for commercial use."
    Public InFile As String ' FileName
    Public OutFile As String
    Public JPGFile As String
    Public OutDWFile As String

    'change array size below if more plan file lines needed - to around 60,000
    ''' <summary>
    ''' VB sizes an array by its upper bound, so this holds maxnumplanlines + 1 lines, indices 0 to
    ''' 40000. Raising the constant resizes it with no other change.
    ''' </summary>
    Dim PlanLines(maxnumplanlines) As String
    Dim numPLines As Integer

    '********** Vital Globals

    Public Xmax, Ymax As Single        ' may be affected by use of DP in coordinates 
    ''' <summary>
    ''' Single keeps about 7 significant digits. An easting near 200000 m can only step by 1/64 m,
    ''' about 0.016 m, so millimetres are lost at that size.
    ''' </summary>
    Public MinE, MinN, MaxE, MaxN As Single
    Public sfpixperm    As Single     ' the current scale factor in m to screen
    Public tip As Boolean ' switch for showing tooltips in Screen 1

    Public WarnedIntN As Boolean ' Have warned before user about unitialised Northing ? added 19 Nov 15
    Public StaffV As Boolean ' MC for getting corrections for staff verticals in OS survey data

    Public submm As Boolean    'for submm ops in sketchmode - added 8 July 16

    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Finally makes sure the base form still releases its handle and controls even if
        ' disposing the component list throws.
        Try
            ' components stays Nothing when the designer adds no components. AndAlso skips the
            ' call then. The disposing check skips it when Dispose is reached from the finalizer,
            ' where other managed objects may already be gone.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
