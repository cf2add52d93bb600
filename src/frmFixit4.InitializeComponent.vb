Partial Public Class frmFixit4
    Inherits System.Windows.Forms.Form

    'Note: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmFixit4))
        Me.btnOpen = New System.Windows.Forms.Button()
        Me.btnManEntry = New System.Windows.Forms.Button()
        Me.btninpformat = New System.Windows.Forms.Button()
        Me.lblMaxIter = New System.Windows.Forms.Label()
        Me.txtMaxIter = New System.Windows.Forms.TextBox()
        Me.btnLS = New System.Windows.Forms.Button()
        Me.btnVEinput = New System.Windows.Forms.Button()
        Me.btnVEoutput = New System.Windows.Forms.Button()
        Me.lblPlanOpt = New System.Windows.Forms.Label()
        Me.checkFpts = New System.Windows.Forms.CheckBox()
        Me.Checkee = New System.Windows.Forms.CheckBox()
        Me.checkdir = New System.Windows.Forms.CheckBox()
        Me.Checkza = New System.Windows.Forms.CheckBox()
        Me.Checkdis = New System.Windows.Forms.CheckBox()
        Me.Checkazi = New System.Windows.Forms.CheckBox()
        Me.Checkhei = New System.Windows.Forms.CheckBox()
        Me.Checkout = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtsf = New System.Windows.Forms.TextBox()
        Me.btnRePlot = New System.Windows.Forms.Button()
        Me.ofdOpenFiles = New System.Windows.Forms.OpenFileDialog()
        Me.picPlan = New System.Windows.Forms.PictureBox()
        Me.chkDump = New System.Windows.Forms.CheckBox()
        Me.picLogo = New System.Windows.Forms.PictureBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lblCursor = New System.Windows.Forms.Label()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.opt1D = New System.Windows.Forms.RadioButton()
        Me.opt2D = New System.Windows.Forms.RadioButton()
        Me.opt3D = New System.Windows.Forms.RadioButton()
        Me.txtOut = New System.Windows.Forms.TextBox()
        Me.lblVF = New System.Windows.Forms.Label()
        Me.btnZoomin = New System.Windows.Forms.Button()
        Me.btnzoomout = New System.Windows.Forms.Button()
        Me.btnUp = New System.Windows.Forms.Button()
        Me.btnDown = New System.Windows.Forms.Button()
        Me.btnL = New System.Windows.Forms.Button()
        Me.btnR = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.checkSpts = New System.Windows.Forms.CheckBox()
        Me.txtnPl = New System.Windows.Forms.TextBox()
        Me.lblCursorN = New System.Windows.Forms.Label()
        Me.Checktip = New System.Windows.Forms.CheckBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.chkScrnTip = New System.Windows.Forms.CheckBox()
        Me.chkobsdisPtl = New System.Windows.Forms.CheckBox()
        Me.btnkml = New System.Windows.Forms.Button()
        Me.chkLF = New System.Windows.Forms.CheckBox()
        Me.chkPtNames = New System.Windows.Forms.CheckBox()
        Me.txtmmpixel = New System.Windows.Forms.TextBox()
        Me.lblEEscale = New System.Windows.Forms.Label()
        Me.btnAppCoords = New System.Windows.Forms.Button()
        Me.btnL1Test = New System.Windows.Forms.Button()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.chkFindNear = New System.Windows.Forms.CheckBox()
        Me.chkarcs = New System.Windows.Forms.CheckBox()
        Me.lblMaxvs = New System.Windows.Forms.Label()
        Me.CheckLowr = New System.Windows.Forms.CheckBox()
        CType(Me.picPlan, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnOpen
        '
        Me.btnOpen.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOpen.Location = New System.Drawing.Point(12, 12)
        Me.btnOpen.Name = "btnOpen"
        Me.btnOpen.Size = New System.Drawing.Size(100, 50)
        Me.btnOpen.TabIndex = 0
        Me.btnOpen.Text = "Select an" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "input file"
        Me.ToolTip1.SetToolTip(Me.btnOpen, "If you have an input file already," & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "click this button")
        Me.btnOpen.UseVisualStyleBackColor = True
        '
        'btnManEntry
        '
        Me.btnManEntry.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnManEntry.Location = New System.Drawing.Point(117, 12)
        Me.btnManEntry.Name = "btnManEntry"
        Me.btnManEntry.Size = New System.Drawing.Size(100, 50)
        Me.btnManEntry.TabIndex = 1
        Me.btnManEntry.Text = "Create a New input file"
        Me.ToolTip1.SetToolTip(Me.btnManEntry, "This subprogram helps you write an input file" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "with data in the correct columns." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Its use i" & _
                "s optional, you can use Notepad etc instead")
        Me.btnManEntry.UseVisualStyleBackColor = True
        '
        'btninpformat
        '
        Me.btninpformat.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btninpformat.Location = New System.Drawing.Point(12, 70)
        Me.btninpformat.Name = "btninpformat"
        Me.btninpformat.Size = New System.Drawing.Size(120, 30)
        Me.btninpformat.TabIndex = 2
        Me.btninpformat.Text = "HELP: Manual"
        Me.ToolTip1.SetToolTip(Me.btninpformat, "Shows examples of input formats")
        Me.btninpformat.UseVisualStyleBackColor = True
        '
        'lblMaxIter
        '
        Me.lblMaxIter.AutoSize = True
        Me.lblMaxIter.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMaxIter.Location = New System.Drawing.Point(52, 110)
        Me.lblMaxIter.Name = "lblMaxIter"
        Me.lblMaxIter.Size = New System.Drawing.Size(135, 16)
        Me.lblMaxIter.TabIndex = 3
        Me.lblMaxIter.Text = "How many iterations?"
        '
        'txtMaxIter
        '
        Me.txtMaxIter.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtMaxIter.Location = New System.Drawing.Point(187, 107)
        Me.txtMaxIter.Name = "txtMaxIter"
        Me.txtMaxIter.Size = New System.Drawing.Size(30, 22)
        Me.txtMaxIter.TabIndex = 4
        Me.txtMaxIter.Text = "4"
        Me.txtMaxIter.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.ToolTip1.SetToolTip(Me.txtMaxIter, "You can change this number")
        '
        'btnLS
        '
        Me.btnLS.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnLS.Location = New System.Drawing.Point(12, 140)
        Me.btnLS.Name = "btnLS"
        Me.btnLS.Size = New System.Drawing.Size(205, 50)
        Me.btnLS.TabIndex = 5
        Me.btnLS.Text = "Do LS calcs and plot"
        Me.ToolTip1.SetToolTip(Me.btnLS, "The MAIN button!")
        Me.btnLS.UseVisualStyleBackColor = True
        '
        'btnVEinput
        '
        Me.btnVEinput.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnVEinput.Location = New System.Drawing.Point(12, 260)
        Me.btnVEinput.Name = "btnVEinput"
        Me.btnVEinput.Size = New System.Drawing.Size(100, 50)
        Me.btnVEinput.TabIndex = 6
        Me.btnVEinput.TabStop = False
        Me.btnVEinput.Text = "View / Edit  Input file"
        Me.ToolTip1.SetToolTip(Me.btnVEinput, "You can see or change your input file here")
        Me.btnVEinput.UseVisualStyleBackColor = True
        '
        'btnVEoutput
        '
        Me.btnVEoutput.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnVEoutput.Location = New System.Drawing.Point(117, 260)
        Me.btnVEoutput.Name = "btnVEoutput"
        Me.btnVEoutput.Size = New System.Drawing.Size(100, 50)
        Me.btnVEoutput.TabIndex = 7
        Me.btnVEoutput.Text = "View / Edit Output file"
        Me.ToolTip1.SetToolTip(Me.btnVEoutput, "You can see the output of the calculations here")
        Me.btnVEoutput.UseVisualStyleBackColor = True
        '
        'lblPlanOpt
        '
        Me.lblPlanOpt.AutoSize = True
        Me.lblPlanOpt.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPlanOpt.Location = New System.Drawing.Point(8, 315)
        Me.lblPlanOpt.Name = "lblPlanOpt"
        Me.lblPlanOpt.Size = New System.Drawing.Size(87, 16)
        Me.lblPlanOpt.TabIndex = 8
        Me.lblPlanOpt.Text = "Plan Options:"
        '
        'checkFpts
        '
        Me.checkFpts.AutoSize = True
        Me.checkFpts.Checked = True
        Me.checkFpts.CheckState = System.Windows.Forms.CheckState.Checked
        Me.checkFpts.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.checkFpts.Location = New System.Drawing.Point(24, 360)
        Me.checkFpts.Name = "checkFpts"
        Me.checkFpts.Size = New System.Drawing.Size(87, 20)
        Me.checkFpts.TabIndex = 9
        Me.checkFpts.Text = "Adj Points"
        Me.checkFpts.UseVisualStyleBackColor = True
        '
        'Checkee
        '
        Me.Checkee.AutoSize = True
        Me.Checkee.Checked = True
        Me.Checkee.CheckState = System.Windows.Forms.CheckState.Checked
        Me.Checkee.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Checkee.ForeColor = System.Drawing.Color.Green
        Me.Checkee.Location = New System.Drawing.Point(129, 360)
        Me.Checkee.Name = "Checkee"
        Me.Checkee.Size = New System.Drawing.Size(75, 20)
        Me.Checkee.TabIndex = 10
        Me.Checkee.Text = "Ellipses"
        Me.ToolTip1.SetToolTip(Me.Checkee, resources.GetString("Checkee.ToolTip"))
        Me.Checkee.UseVisualStyleBackColor = True
        '
        'checkdir
        '
        Me.checkdir.AutoSize = True
        Me.checkdir.Checked = True
        Me.checkdir.CheckState = System.Windows.Forms.CheckState.Checked
        Me.checkdir.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.checkdir.Location = New System.Drawing.Point(24, 380)
        Me.checkdir.Name = "checkdir"
        Me.checkdir.Size = New System.Drawing.Size(87, 20)
        Me.checkdir.TabIndex = 11
        Me.checkdir.Text = "Directions"
        Me.checkdir.UseVisualStyleBackColor = True
        '
        'Checkza
        '
        Me.Checkza.AutoSize = True
        Me.Checkza.Checked = True
        Me.Checkza.CheckState = System.Windows.Forms.CheckState.Checked
        Me.Checkza.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Checkza.ForeColor = System.Drawing.Color.Purple
        Me.Checkza.Location = New System.Drawing.Point(129, 380)
        Me.Checkza.Name = "Checkza"
        Me.Checkza.Size = New System.Drawing.Size(51, 20)
        Me.Checkza.TabIndex = 12
        Me.Checkza.Text = "ZAs"
        Me.Checkza.UseVisualStyleBackColor = True
        '
        'Checkdis
        '
        Me.Checkdis.AutoSize = True
        Me.Checkdis.Checked = True
        Me.Checkdis.CheckState = System.Windows.Forms.CheckState.Checked
        Me.Checkdis.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Checkdis.ForeColor = System.Drawing.Color.Blue
        Me.Checkdis.Location = New System.Drawing.Point(24, 400)
        Me.Checkdis.Name = "Checkdis"
        Me.Checkdis.Size = New System.Drawing.Size(87, 20)
        Me.Checkdis.TabIndex = 13
        Me.Checkdis.Text = "Distances"
        Me.Checkdis.UseVisualStyleBackColor = True
        '
        'Checkazi
        '
        Me.Checkazi.AutoSize = True
        Me.Checkazi.Checked = True
        Me.Checkazi.CheckState = System.Windows.Forms.CheckState.Checked
        Me.Checkazi.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Checkazi.ForeColor = System.Drawing.Color.Cyan
        Me.Checkazi.Location = New System.Drawing.Point(129, 400)
        Me.Checkazi.Name = "Checkazi"
        Me.Checkazi.Size = New System.Drawing.Size(88, 20)
        Me.Checkazi.TabIndex = 14
        Me.Checkazi.Text = "Azimuths"
        Me.Checkazi.UseVisualStyleBackColor = True
        '
        'Checkhei
        '
        Me.Checkhei.AutoSize = True
        Me.Checkhei.Checked = True
        Me.Checkhei.CheckState = System.Windows.Forms.CheckState.Checked
        Me.Checkhei.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Checkhei.ForeColor = System.Drawing.Color.Brown
        Me.Checkhei.Location = New System.Drawing.Point(24, 420)
        Me.Checkhei.Name = "Checkhei"
        Me.Checkhei.Size = New System.Drawing.Size(93, 20)
        Me.Checkhei.TabIndex = 15
        Me.Checkhei.Text = "Height diffs"
        Me.Checkhei.UseVisualStyleBackColor = True
        '
        'Checkout
        '
        Me.Checkout.AutoSize = True
        Me.Checkout.Checked = True
        Me.Checkout.CheckState = System.Windows.Forms.CheckState.Checked
        Me.Checkout.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Checkout.ForeColor = System.Drawing.Color.Red
        Me.Checkout.Location = New System.Drawing.Point(129, 420)
        Me.Checkout.Name = "Checkout"
        Me.Checkout.Size = New System.Drawing.Size(80, 20)
        Me.Checkout.TabIndex = 16
        Me.Checkout.Text = "Outliers"
        Me.Checkout.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(13, 451)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(46, 16)
        Me.Label1.TabIndex = 17
        Me.Label1.Text = "Zoom:"
        '
        'txtsf
        '
        Me.txtsf.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtsf.Location = New System.Drawing.Point(16, 474)
        Me.txtsf.Name = "txtsf"
        Me.txtsf.ReadOnly = True
        Me.txtsf.Size = New System.Drawing.Size(40, 22)
        Me.txtsf.TabIndex = 18
        Me.txtsf.Text = "1.0"
        Me.txtsf.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.ToolTip1.SetToolTip(Me.txtsf, "The zoom factor compared to the default full screen plot" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "You can't type a number here." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "If numb" & _
                "er gets too large you might crash.")
        '
        'btnRePlot
        '
        Me.btnRePlot.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRePlot.Location = New System.Drawing.Point(6, 501)
        Me.btnRePlot.Name = "btnRePlot"
        Me.btnRePlot.Size = New System.Drawing.Size(50, 21)
        Me.btnRePlot.TabIndex = 22
        Me.btnRePlot.Text = "Redraw Plan"
        Me.btnRePlot.UseVisualStyleBackColor = True
        Me.btnRePlot.Visible = False
        '
        'ofdOpenFiles
        '
        Me.ofdOpenFiles.Filter = "Fixit Input Files (i.e. *.inp) | *.inp|All Files|*.*"
        Me.ofdOpenFiles.Title = "Select file"
        '
        'picPlan
        '
        Me.picPlan.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.picPlan.BackColor = System.Drawing.Color.White
        Me.picPlan.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picPlan.Cursor = System.Windows.Forms.Cursors.Cross
        Me.picPlan.Location = New System.Drawing.Point(230, 12)
        Me.picPlan.Name = "picPlan"
        Me.picPlan.Size = New System.Drawing.Size(1125, 801)
        Me.picPlan.TabIndex = 24
        Me.picPlan.TabStop = False
        Me.ToolTip1.SetToolTip(Me.picPlan, resources.GetString("picPlan.ToolTip"))
        '
        'chkDump
        '
        Me.chkDump.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkDump.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkDump.ForeColor = System.Drawing.Color.Red
        Me.chkDump.Location = New System.Drawing.Point(124, 774)
        Me.chkDump.Name = "chkDump"
        Me.chkDump.Size = New System.Drawing.Size(92, 20)
        Me.chkDump.TabIndex = 27
        Me.chkDump.Text = "Staff Dump"
        Me.chkDump.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ToolTip1.SetToolTip(Me.chkDump, "Print intermediate results and matrices")
        Me.chkDump.UseVisualStyleBackColor = True
        Me.chkDump.Visible = False
        '
        'picLogo
        '
        Me.picLogo.Image = CType(resources.GetObject("picLogo.Image"), System.Drawing.Image)
        Me.picLogo.InitialImage = Nothing
        Me.picLogo.Location = New System.Drawing.Point(12, 565)
        Me.picLogo.Name = "picLogo"
        Me.picLogo.Size = New System.Drawing.Size(205, 140)
        Me.picLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picLogo.TabIndex = 28
        Me.picLogo.TabStop = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(155, 478)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(32, 16)
        Me.Label3.TabIndex = 29
        Me.Label3.Text = "Pan"
        '
        'lblCursor
        '
        Me.lblCursor.AutoSize = True
        Me.lblCursor.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCursor.Location = New System.Drawing.Point(9, 531)
        Me.lblCursor.Name = "lblCursor"
        Me.lblCursor.Size = New System.Drawing.Size(148, 16)
        Me.lblCursor.TabIndex = 30
        Me.lblCursor.Text = "Cursor Coordinates: E ="
        Me.ToolTip1.SetToolTip(Me.lblCursor, "Coordinates, may be useful for improving approx coords" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Or when designing surveys" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Or for ident" & _
                "ifying problems in plan")
        '
        'lblStatus
        '
        Me.lblStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStatus.Location = New System.Drawing.Point(12, 220)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(205, 16)
        Me.lblStatus.TabIndex = 31
        Me.lblStatus.Text = "No input file selected"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(10, 708)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(49, 13)
        Me.Label4.TabIndex = 32
        Me.Label4.Text = "© 2011+"
        '
        'opt1D
        '
        Me.opt1D.AutoSize = True
        Me.opt1D.Location = New System.Drawing.Point(15, 548)
        Me.opt1D.Name = "opt1D"
        Me.opt1D.Size = New System.Drawing.Size(39, 17)
        Me.opt1D.TabIndex = 33
        Me.opt1D.Text = "1D"
        Me.opt1D.UseVisualStyleBackColor = True
        Me.opt1D.Visible = False
        '
        'opt2D
        '
        Me.opt2D.AutoSize = True
        Me.opt2D.Location = New System.Drawing.Point(51, 549)
        Me.opt2D.Name = "opt2D"
        Me.opt2D.Size = New System.Drawing.Size(39, 17)
        Me.opt2D.TabIndex = 34
        Me.opt2D.Text = "2D"
        Me.opt2D.UseVisualStyleBackColor = True
        Me.opt2D.Visible = False
        '
        'opt3D
        '
        Me.opt3D.AutoSize = True
        Me.opt3D.Checked = True
        Me.opt3D.Location = New System.Drawing.Point(93, 550)
        Me.opt3D.Name = "opt3D"
        Me.opt3D.Size = New System.Drawing.Size(39, 17)
        Me.opt3D.TabIndex = 35
        Me.opt3D.TabStop = True
        Me.opt3D.Text = "3D"
        Me.opt3D.UseVisualStyleBackColor = True
        Me.opt3D.Visible = False
        '
        'txtOut
        '
        Me.txtOut.Location = New System.Drawing.Point(11, 662)
        Me.txtOut.Multiline = True
        Me.txtOut.Name = "txtOut"
        Me.txtOut.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtOut.Size = New System.Drawing.Size(213, 43)
        Me.txtOut.TabIndex = 36
        Me.ToolTip1.SetToolTip(Me.txtOut, "Temp output for prn file, needed but not visible")
        Me.txtOut.Visible = False
        Me.txtOut.WordWrap = False
        '
        'lblVF
        '
        Me.lblVF.AutoSize = True
        Me.lblVF.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVF.Location = New System.Drawing.Point(147, 236)
        Me.lblVF.Name = "lblVF"
        Me.lblVF.Size = New System.Drawing.Size(38, 16)
        Me.lblVF.TabIndex = 38
        Me.lblVF.Text = "VF = "
        '
        'btnZoomin
        '
        Me.btnZoomin.Font = New System.Drawing.Font("Microsoft Sans Serif", 16.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnZoomin.Location = New System.Drawing.Point(60, 458)
        Me.btnZoomin.Name = "btnZoomin"
        Me.btnZoomin.Size = New System.Drawing.Size(30, 30)
        Me.btnZoomin.TabIndex = 39
        Me.btnZoomin.Text = "+"
        Me.ToolTip1.SetToolTip(Me.btnZoomin, "Zoom in / magnify by a factor of 2" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Centered on centre of screen")
        Me.btnZoomin.UseVisualStyleBackColor = True
        '
        'btnzoomout
        '
        Me.btnzoomout.Font = New System.Drawing.Font("Microsoft Sans Serif", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnzoomout.Location = New System.Drawing.Point(60, 489)
        Me.btnzoomout.Name = "btnzoomout"
        Me.btnzoomout.Size = New System.Drawing.Size(30, 30)
        Me.btnzoomout.TabIndex = 40
        Me.btnzoomout.Text = "-"
        Me.ToolTip1.SetToolTip(Me.btnzoomout, "Zoom out / shrink by a factor of 2" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Centered on centre of screen" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10))
        Me.btnzoomout.UseVisualStyleBackColor = True
        '
        'btnUp
        '
        Me.btnUp.Font = New System.Drawing.Font("Microsoft Sans Serif", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnUp.Location = New System.Drawing.Point(156, 446)
        Me.btnUp.Name = "btnUp"
        Me.btnUp.Size = New System.Drawing.Size(30, 30)
        Me.btnUp.TabIndex = 41
        Me.btnUp.Text = "^"
        Me.ToolTip1.SetToolTip(Me.btnUp, "Move Up by half screen")
        Me.btnUp.UseVisualStyleBackColor = True
        '
        'btnDown
        '
        Me.btnDown.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDown.Location = New System.Drawing.Point(156, 497)
        Me.btnDown.Name = "btnDown"
        Me.btnDown.Size = New System.Drawing.Size(30, 30)
        Me.btnDown.TabIndex = 42
        Me.btnDown.Text = "v"
        Me.ToolTip1.SetToolTip(Me.btnDown, "Move down by half screen")
        Me.btnDown.UseVisualStyleBackColor = True
        '
        'btnL
        '
        Me.btnL.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnL.Location = New System.Drawing.Point(122, 470)
        Me.btnL.Name = "btnL"
        Me.btnL.Size = New System.Drawing.Size(30, 30)
        Me.btnL.TabIndex = 43
        Me.btnL.Text = "<"
        Me.ToolTip1.SetToolTip(Me.btnL, "Move left by half screen")
        Me.btnL.UseVisualStyleBackColor = True
        '
        'btnR
        '
        Me.btnR.Font = New System.Drawing.Font("Symbol", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.btnR.Location = New System.Drawing.Point(192, 470)
        Me.btnR.Name = "btnR"
        Me.btnR.Size = New System.Drawing.Size(30, 30)
        Me.btnR.TabIndex = 44
        Me.btnR.Text = ">"
        Me.btnR.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.ToolTip1.SetToolTip(Me.btnR, "Move right by half screen")
        Me.btnR.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(12, 202)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(103, 16)
        Me.Label2.TabIndex = 45
        Me.Label2.Text = "Program Status:"
        Me.ToolTip1.SetToolTip(Me.Label2, "On long jobs this shows you the progress," & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "or what it was doing when it crashed :-(")
        '
        'checkSpts
        '
        Me.checkSpts.AutoSize = True
        Me.checkSpts.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.checkSpts.ForeColor = System.Drawing.Color.Blue
        Me.checkSpts.Location = New System.Drawing.Point(24, 340)
        Me.checkSpts.Name = "checkSpts"
        Me.checkSpts.Size = New System.Drawing.Size(94, 20)
        Me.checkSpts.TabIndex = 46
        Me.checkSpts.Text = "Start Points"
        Me.ToolTip1.SetToolTip(Me.checkSpts, "Plots the position and number of" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "the starting point coordinates in blu" & _
                "e." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Useful to see if points have shifted a long way")
        Me.checkSpts.UseVisualStyleBackColor = True
        '
        'txtnPl
        '
        Me.txtnPl.Location = New System.Drawing.Point(11, 774)
        Me.txtnPl.Name = "txtnPl"
        Me.txtnPl.Size = New System.Drawing.Size(44, 20)
        Me.txtnPl.TabIndex = 47
        Me.ToolTip1.SetToolTip(Me.txtnPl, "num of plot lines")
        Me.txtnPl.Visible = False
        '
        'lblCursorN
        '
        Me.lblCursorN.AutoSize = True
        Me.lblCursorN.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCursorN.Location = New System.Drawing.Point(129, 549)
        Me.lblCursorN.Name = "lblCursorN"
        Me.lblCursorN.Size = New System.Drawing.Size(28, 16)
        Me.lblCursorN.TabIndex = 48
        Me.lblCursorN.Text = "N ="
        '
        'Checktip
        '
        Me.Checktip.AutoSize = True
        Me.Checktip.Location = New System.Drawing.Point(141, 202)
        Me.Checktip.Name = "Checktip"
        Me.Checktip.Size = New System.Drawing.Size(75, 17)
        Me.Checktip.TabIndex = 49
        Me.Checktip.Text = "Tips in prn"
        Me.ToolTip1.SetToolTip(Me.Checktip, "Add coach's tips to the output file")
        Me.Checktip.UseVisualStyleBackColor = True
        '
        'chkScrnTip
        '
        Me.chkScrnTip.AutoSize = True
        Me.chkScrnTip.Checked = True
        Me.chkScrnTip.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkScrnTip.Location = New System.Drawing.Point(145, 78)
        Me.chkScrnTip.Name = "chkScrnTip"
        Me.chkScrnTip.Size = New System.Drawing.Size(83, 17)
        Me.chkScrnTip.TabIndex = 50
        Me.chkScrnTip.Text = "Screen Tips"
        Me.ToolTip1.SetToolTip(Me.chkScrnTip, "Display, or not, the Screen Tips that appear" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "when cursor is above a button etc")
        Me.chkScrnTip.UseVisualStyleBackColor = True
        '
        'chkobsdisPtl
        '
        Me.chkobsdisPtl.AutoSize = True
        Me.chkobsdisPtl.Location = New System.Drawing.Point(6, 750)
        Me.chkobsdisPtl.Name = "chkobsdisPtl"
        Me.chkobsdisPtl.Size = New System.Drawing.Size(103, 17)
        Me.chkobsdisPtl.TabIndex = 51
        Me.chkobsdisPtl.Text = "Obs Dist Partials"
        Me.ToolTip1.SetToolTip(Me.chkobsdisPtl, "Use observed distance to " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "calculate partials instead of dist " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "from coords." & _
                Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Useful if poor starting coords" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "So far only used for dist obs" & _
                " partials")
        Me.chkobsdisPtl.UseVisualStyleBackColor = True
        Me.chkobsdisPtl.Visible = False
        '
        'btnkml
        '
        Me.btnkml.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnkml.Location = New System.Drawing.Point(12, 106)
        Me.btnkml.Name = "btnkml"
        Me.btnkml.Size = New System.Drawing.Size(39, 23)
        Me.btnkml.TabIndex = 54
        Me.btnkml.Text = "kml"
        Me.ToolTip1.SetToolTip(Me.btnkml, "Reads input file and create kml file" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "for use in Google Earth or Nearmap")
        Me.btnkml.UseVisualStyleBackColor = True
        '
        'chkLF
        '
        Me.chkLF.AutoSize = True
        Me.chkLF.Location = New System.Drawing.Point(176, 751)
        Me.chkLF.Name = "chkLF"
        Me.chkLF.Size = New System.Drawing.Size(53, 17)
        Me.chkLF.TabIndex = 55
        Me.chkLF.Text = "LFont"
        Me.ToolTip1.SetToolTip(Me.chkLF, "Large fonts in plan")
        Me.chkLF.UseVisualStyleBackColor = True
        Me.chkLF.Visible = False
        '
        'chkPtNames
        '
        Me.chkPtNames.AutoSize = True
        Me.chkPtNames.Location = New System.Drawing.Point(105, 751)
        Me.chkPtNames.Name = "chkPtNames"
        Me.chkPtNames.Size = New System.Drawing.Size(72, 17)
        Me.chkPtNames.TabIndex = 57
        Me.chkPtNames.Text = "Pt Names"
        Me.ToolTip1.SetToolTip(Me.chkPtNames, "Plot point names")
        Me.chkPtNames.UseVisualStyleBackColor = True
        Me.chkPtNames.Visible = False
        '
        'txtmmpixel
        '
        Me.txtmmpixel.Location = New System.Drawing.Point(152, 709)
        Me.txtmmpixel.Name = "txtmmpixel"
        Me.txtmmpixel.Size = New System.Drawing.Size(26, 20)
        Me.txtmmpixel.TabIndex = 52
        Me.txtmmpixel.Text = "3.6"
        '
        'lblEEscale
        '
        Me.lblEEscale.AutoSize = True
        Me.lblEEscale.Location = New System.Drawing.Point(179, 713)
        Me.lblEEscale.Name = "lblEEscale"
        Me.lblEEscale.Size = New System.Drawing.Size(49, 13)
        Me.lblEEscale.TabIndex = 53
        Me.lblEEscale.Text = "EE scale"
        '
        'btnAppCoords
        '
        Me.btnAppCoords.Location = New System.Drawing.Point(97, 505)
        Me.btnAppCoords.Name = "btnAppCoords"
        Me.btnAppCoords.Size = New System.Drawing.Size(42, 20)
        Me.btnAppCoords.TabIndex = 56
        Me.btnAppCoords.Text = "App"
        Me.btnAppCoords.UseVisualStyleBackColor = True
        Me.btnAppCoords.Visible = False
        '
        'btnL1Test
        '
        Me.btnL1Test.Location = New System.Drawing.Point(60, 774)
        Me.btnL1Test.Name = "btnL1Test"
        Me.btnL1Test.Size = New System.Drawing.Size(57, 20)
        Me.btnL1Test.TabIndex = 58
        Me.btnL1Test.Text = "L1 Test"
        Me.btnL1Test.UseVisualStyleBackColor = True
        Me.btnL1Test.Visible = False
        '
        'LinkLabel1
        '
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.Location = New System.Drawing.Point(59, 708)
        Me.LinkLabel1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(88, 13)
        Me.LinkLabel1.TabIndex = 59
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "Conditions of use"
        '
        'chkFindNear
        '
        Me.chkFindNear.AutoSize = True
        Me.chkFindNear.Location = New System.Drawing.Point(117, 733)
        Me.chkFindNear.Margin = New System.Windows.Forms.Padding(2)
        Me.chkFindNear.Name = "chkFindNear"
        Me.chkFindNear.Size = New System.Drawing.Size(87, 17)
        Me.chkFindNear.TabIndex = 60
        Me.chkFindNear.Text = "Find near pts"
        Me.chkFindNear.UseVisualStyleBackColor = True
        Me.chkFindNear.Visible = False
        '
        'chkarcs
        '
        Me.chkarcs.AutoSize = True
        Me.chkarcs.Location = New System.Drawing.Point(11, 728)
        Me.chkarcs.Name = "chkarcs"
        Me.chkarcs.Size = New System.Drawing.Size(103, 17)
        Me.chkarcs.TabIndex = 61
        Me.chkarcs.TabStop = False
        Me.chkarcs.Text = "Check arc nums"
        Me.chkarcs.UseVisualStyleBackColor = True
        Me.chkarcs.Visible = False
        '
        'lblMaxvs
        '
        Me.lblMaxvs.AutoSize = True
        Me.lblMaxvs.Location = New System.Drawing.Point(12, 240)
        Me.lblMaxvs.Name = "lblMaxvs"
        Me.lblMaxvs.Size = New System.Drawing.Size(0, 13)
        Me.lblMaxvs.TabIndex = 62
        '
        'CheckLowr
        '
        Me.CheckLowr.AutoSize = True
        Me.CheckLowr.Checked = True
        Me.CheckLowr.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckLowr.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckLowr.ForeColor = System.Drawing.Color.Maroon
        Me.CheckLowr.Location = New System.Drawing.Point(129, 342)
        Me.CheckLowr.Name = "CheckLowr"
        Me.CheckLowr.Size = New System.Drawing.Size(58, 20)
        Me.CheckLowr.TabIndex = 63
        Me.CheckLowr.Text = "Low r"
        Me.CheckLowr.UseVisualStyleBackColor = True
        '
        'frmFixit4
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(1367, 825)
        Me.Controls.Add(Me.CheckLowr)
        Me.Controls.Add(Me.lblMaxvs)
        Me.Controls.Add(Me.chkarcs)
        Me.Controls.Add(Me.chkFindNear)
        Me.Controls.Add(Me.LinkLabel1)
        Me.Controls.Add(Me.btnL1Test)
        Me.Controls.Add(Me.chkPtNames)
        Me.Controls.Add(Me.btnAppCoords)
        Me.Controls.Add(Me.chkLF)
        Me.Controls.Add(Me.btnkml)
        Me.Controls.Add(Me.lblEEscale)
        Me.Controls.Add(Me.txtmmpixel)
        Me.Controls.Add(Me.chkobsdisPtl)
        Me.Controls.Add(Me.chkScrnTip)
        Me.Controls.Add(Me.Checktip)
        Me.Controls.Add(Me.lblCursorN)
        Me.Controls.Add(Me.txtnPl)
        Me.Controls.Add(Me.checkSpts)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.btnR)
        Me.Controls.Add(Me.btnL)
        Me.Controls.Add(Me.btnDown)
        Me.Controls.Add(Me.btnUp)
        Me.Controls.Add(Me.btnzoomout)
        Me.Controls.Add(Me.btnZoomin)
        Me.Controls.Add(Me.lblVF)
        Me.Controls.Add(Me.txtOut)
        Me.Controls.Add(Me.opt3D)
        Me.Controls.Add(Me.opt2D)
        Me.Controls.Add(Me.opt1D)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.lblCursor)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.picLogo)
        Me.Controls.Add(Me.chkDump)
        Me.Controls.Add(Me.picPlan)
        Me.Controls.Add(Me.btnRePlot)
        Me.Controls.Add(Me.txtsf)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Checkout)
        Me.Controls.Add(Me.Checkhei)
        Me.Controls.Add(Me.Checkazi)
        Me.Controls.Add(Me.Checkdis)
        Me.Controls.Add(Me.Checkza)
        Me.Controls.Add(Me.checkdir)
        Me.Controls.Add(Me.Checkee)
        Me.Controls.Add(Me.checkFpts)
        Me.Controls.Add(Me.lblPlanOpt)
        Me.Controls.Add(Me.btnVEoutput)
        Me.Controls.Add(Me.btnVEinput)
        Me.Controls.Add(Me.btnLS)
        Me.Controls.Add(Me.txtMaxIter)
        Me.Controls.Add(Me.lblMaxIter)
        Me.Controls.Add(Me.btninpformat)
        Me.Controls.Add(Me.btnManEntry)
        Me.Controls.Add(Me.btnOpen)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmFixit4"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Fixit 4 - Version ??"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        CType(Me.picPlan, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picLogo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
