Option Explicit On
Imports System.IO
Imports System.Math

Partial Public Class frmFixit4
    Inherits System.Windows.Forms.Form

    Private Sub frmFixit4_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The title repeats the Version text word for word rather than using the constant, so a
        ' change to one must be copied to the other.
        Me.Text = "FIXIT 4 - Version 13 Dec 2023 For Student Learning *** NOT for commercial use."
        StaffV = False 'set True for staff version, else False
        If StaffV = False Then
            ' The expiry warning appears only when the month is December, and it comes before the
            ' hard check below.
            If Month(Today) > 11 Then MessageBox.Show("This Student version may expire soon" & vbCrLf &
                                                     "Please contact Dr Alex Morgan, Example University",
                                                     "Security Warning")

            ' Only the year decides here, because Month is always between 1 and 12. In any other
            ' year the message shows and End stops the whole program at once.
            If Month(Today) >= 1 And Year(Today) = 2024 And (Month(Today) <= 12 And Year(Today) = 2024) Then
            Else
                MessageBox.Show("Student version has expired" & vbCrLf &
                    "Contact Dr Alex Morgan, Example University",
                     "Fixit4 Security", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End
            End If
        End If

        chkScrnTip.Visible = True 'allow user to screen tips
        chkScrnTip.Checked = False 'reset to no explanatory screen tips
        Checktip.Visible = True
        Checktip.Checked = False 'reset to no explanatory screen tips
        tip = False 'A boolean flag indicating whether a tooltip should be displayed or not.
        If Checktip.Checked = True Then tip = True

        ' This is cleared once per start so the numeric representation warning appears at most
        ' once per run.
        WarnedIntN = False 'set to warned only once for internal numeric representation
        'controls for development/debugging only
        chkDump.Visible = False
        txtOut.Visible = False
        btnRePlot.Visible = False
        btnL1Test.Visible = False
        txtnPl.Visible = False
        txtmmpixel.Visible = True
        lblEEscale.Visible = True
        chkLF.Checked = False : chkLF.Visible = False
        chkPtNames.Checked = False : chkPtNames.Visible = False
        chkFindNear.Visible = False : chkFindNear.Checked = False

        ' This must come after the hiding block above, because it shows the development controls
        ' again for staff. chkobsdisPtl is not hidden above, so students keep its designer
        ' setting.
        If StaffV = True Then
            chkDump.Visible = True
            btnL1Test.Visible = True
            chkFindNear.Visible = True
            txtnPl.Visible = True
            chkobsdisPtl.Visible = True
            chkScrnTip.Checked = False
            Checktip.Checked = False
            chkLF.Checked = False : chkLF.Visible = True
            chkPtNames.Checked = False : chkPtNames.Visible = True
            txtmmpixel.Visible = True
            lblEEscale.Visible = True
        End If

        'must include next line to prevent uncontrolled redraw
        SetStyle(ControlStyles.ResizeRedraw, True)	'resize control before resizing graphic
    End Sub

    Private Sub btnOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpen.Click

        ' Cancel keeps the current file, plot and options.
        If ofdOpenFiles.ShowDialog() <> Windows.Forms.DialogResult.OK Then Exit Sub
		InFile = ofdOpenFiles.FileName
		' Clear the previous plot and labels so nothing from an earlier file stays on screen.
		picPlan.Image = Nothing
		lblCursor.Text = Nothing
		lblVF.Text = Nothing
		lblStatus.Text = "Input file selected"
		' Every new file restores the default plot options: all are on except checkSpts.
		checkdir.Checked = True
		Checkza.Checked = True
		Checkhei.Checked = True
		Checkazi.Checked = True
		checkFpts.Checked = True
		checkSpts.Checked = False
		CheckLowr.Checked = True
		Checkee.Checked = True
		Checkdis.Checked = True
		Checkout.Checked = True
    End Sub

    Private Sub btnManEntry_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnManEntry.Click
		' Show is modeless, so this main window stays usable while the entry form is open.
		frmNewInput.Show()
	End Sub

    Private Sub btninpformat_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btninpformat.Click
		frmHelp.Show()
	End Sub

End Class
