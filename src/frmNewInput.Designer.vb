<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmNewInput
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtTitle = New System.Windows.Forms.TextBox()
        Me.btnTitle = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtdis = New System.Windows.Forms.TextBox()
        Me.txtppm = New System.Windows.Forms.TextBox()
        Me.txtdir = New System.Windows.Forms.TextBox()
        Me.txtcen = New System.Windows.Forms.TextBox()
        Me.txthsd = New System.Windows.Forms.TextBox()
        Me.btnDSD = New System.Windows.Forms.Button()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.txtPt = New System.Windows.Forms.TextBox()
        Me.txtE = New System.Windows.Forms.TextBox()
        Me.txtN = New System.Windows.Forms.TextBox()
        Me.txtH = New System.Windows.Forms.TextBox()
        Me.CheckE = New System.Windows.Forms.CheckBox()
        Me.CheckN = New System.Windows.Forms.CheckBox()
        Me.CheckH = New System.Windows.Forms.CheckBox()
        Me.btnCOORD = New System.Windows.Forms.Button()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.txtdirf = New System.Windows.Forms.TextBox()
        Me.txtdirt = New System.Windows.Forms.TextBox()
        Me.txtArc = New System.Windows.Forms.TextBox()
        Me.txtdeg = New System.Windows.Forms.TextBox()
        Me.txtmin = New System.Windows.Forms.TextBox()
        Me.txtsec = New System.Windows.Forms.TextBox()
        Me.btnDir = New System.Windows.Forms.Button()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.txtdisf = New System.Windows.Forms.TextBox()
        Me.txtdisto = New System.Windows.Forms.TextBox()
        Me.txtdism = New System.Windows.Forms.TextBox()
        Me.btnDis = New System.Windows.Forms.Button()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.txthf = New System.Windows.Forms.TextBox()
        Me.txtht = New System.Windows.Forms.TextBox()
        Me.txthm = New System.Windows.Forms.TextBox()
        Me.btnHt = New System.Windows.Forms.Button()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.txtNOut = New System.Windows.Forms.TextBox()
        Me.btnSavetoFile = New System.Windows.Forms.Button()
        Me.btnExit = New System.Windows.Forms.Button()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.txtname = New System.Windows.Forms.TextBox()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.btnRTKread = New System.Windows.Forms.Button()
        Me.OpenRTKFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.btnComHead = New System.Windows.Forms.Button()
        Me.btnSokread = New System.Windows.Forms.Button()
        Me.OpenSokFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.btnFOIFread = New System.Windows.Forms.Button()
        Me.OpenFOIFDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(20, 60)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(34, 16)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Title"
        '
        'txtTitle
        '
        Me.txtTitle.Location = New System.Drawing.Point(60, 60)
        Me.txtTitle.Name = "txtTitle"
        Me.txtTitle.Size = New System.Drawing.Size(450, 20)
        Me.txtTitle.TabIndex = 1
        '
        'btnTitle
        '
        Me.btnTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnTitle.Location = New System.Drawing.Point(530, 60)
        Me.btnTitle.Name = "btnTitle"
        Me.btnTitle.Size = New System.Drawing.Size(170, 30)
        Me.btnTitle.TabIndex = 2
        Me.btnTitle.Text = "Add TITle line"
        Me.btnTitle.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(20, 100)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(261, 16)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Observations' Default Standard Deviations"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(20, 120)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(56, 16)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Dist mm"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(80, 120)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(61, 16)
        Me.Label4.TabIndex = 5
        Me.Label4.Text = "Dist ppm"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(145, 120)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(33, 16)
        Me.Label5.TabIndex = 6
        Me.Label5.Text = "Dir """
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(191, 120)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(60, 16)
        Me.Label6.TabIndex = 7
        Me.Label6.Text = "Cent mm"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(260, 120)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(51, 16)
        Me.Label7.TabIndex = 8
        Me.Label7.Text = "dH mm"
        '
        'txtdis
        '
        Me.txtdis.Location = New System.Drawing.Point(20, 140)
        Me.txtdis.Name = "txtdis"
        Me.txtdis.Size = New System.Drawing.Size(40, 20)
        Me.txtdis.TabIndex = 9
        '
        'txtppm
        '
        Me.txtppm.Location = New System.Drawing.Point(80, 140)
        Me.txtppm.Name = "txtppm"
        Me.txtppm.Size = New System.Drawing.Size(40, 20)
        Me.txtppm.TabIndex = 10
        '
        'txtdir
        '
        Me.txtdir.Location = New System.Drawing.Point(140, 140)
        Me.txtdir.Name = "txtdir"
        Me.txtdir.Size = New System.Drawing.Size(40, 20)
        Me.txtdir.TabIndex = 11
        '
        'txtcen
        '
        Me.txtcen.Location = New System.Drawing.Point(200, 140)
        Me.txtcen.Name = "txtcen"
        Me.txtcen.Size = New System.Drawing.Size(40, 20)
        Me.txtcen.TabIndex = 12
        '
        'txthsd
        '
        Me.txthsd.Location = New System.Drawing.Point(260, 140)
        Me.txthsd.Name = "txthsd"
        Me.txthsd.Size = New System.Drawing.Size(40, 20)
        Me.txthsd.TabIndex = 13
        '
        'btnDSD
        '
        Me.btnDSD.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDSD.Location = New System.Drawing.Point(320, 140)
        Me.btnDSD.Name = "btnDSD"
        Me.btnDSD.Size = New System.Drawing.Size(170, 30)
        Me.btnDSD.TabIndex = 14
        Me.btnDSD.Text = "Add DSD line"
        Me.btnDSD.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(20, 180)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(194, 16)
        Me.Label8.TabIndex = 15
        Me.Label8.Text = "Starting and Fixed Coordinates:"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(20, 200)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(68, 16)
        Me.Label9.TabIndex = 16
        Me.Label9.Text = "Pt number"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(95, 200)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(53, 16)
        Me.Label10.TabIndex = 17
        Me.Label10.Text = "Easting"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(193, 200)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(58, 16)
        Me.Label11.TabIndex = 18
        Me.Label11.Text = "Northing"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(280, 200)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(47, 16)
        Me.Label12.TabIndex = 19
        Me.Label12.Text = "Height"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(400, 200)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(51, 16)
        Me.Label13.TabIndex = 20
        Me.Label13.Text = "Fixed ?"
        '
        'txtPt
        '
        Me.txtPt.Location = New System.Drawing.Point(20, 220)
        Me.txtPt.Name = "txtPt"
        Me.txtPt.Size = New System.Drawing.Size(40, 20)
        Me.txtPt.TabIndex = 21
        Me.txtPt.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtE
        '
        Me.txtE.Location = New System.Drawing.Point(80, 220)
        Me.txtE.Name = "txtE"
        Me.txtE.Size = New System.Drawing.Size(80, 20)
        Me.txtE.TabIndex = 22
        Me.txtE.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtN
        '
        Me.txtN.Location = New System.Drawing.Point(180, 220)
        Me.txtN.Name = "txtN"
        Me.txtN.Size = New System.Drawing.Size(80, 20)
        Me.txtN.TabIndex = 23
        Me.txtN.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtH
        '
        Me.txtH.Location = New System.Drawing.Point(280, 220)
        Me.txtH.Name = "txtH"
        Me.txtH.Size = New System.Drawing.Size(70, 20)
        Me.txtH.TabIndex = 24
        Me.txtH.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'CheckE
        '
        Me.CheckE.AutoSize = True
        Me.CheckE.Location = New System.Drawing.Point(370, 220)
        Me.CheckE.Name = "CheckE"
        Me.CheckE.Size = New System.Drawing.Size(33, 17)
        Me.CheckE.TabIndex = 25
        Me.CheckE.Text = "E"
        Me.CheckE.UseVisualStyleBackColor = True
        '
        'CheckN
        '
        Me.CheckN.AutoSize = True
        Me.CheckN.Location = New System.Drawing.Point(410, 220)
        Me.CheckN.Name = "CheckN"
        Me.CheckN.Size = New System.Drawing.Size(34, 17)
        Me.CheckN.TabIndex = 26
        Me.CheckN.Text = "N"
        Me.CheckN.UseVisualStyleBackColor = True
        '
        'CheckH
        '
        Me.CheckH.AutoSize = True
        Me.CheckH.Location = New System.Drawing.Point(450, 220)
        Me.CheckH.Name = "CheckH"
        Me.CheckH.Size = New System.Drawing.Size(34, 17)
        Me.CheckH.TabIndex = 27
        Me.CheckH.Text = "H"
        Me.CheckH.UseVisualStyleBackColor = True
        '
        'btnCOORD
        '
        Me.btnCOORD.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCOORD.Location = New System.Drawing.Point(640, 220)
        Me.btnCOORD.Name = "btnCOORD"
        Me.btnCOORD.Size = New System.Drawing.Size(170, 30)
        Me.btnCOORD.TabIndex = 28
        Me.btnCOORD.Text = "Add COOrdinate line"
        Me.btnCOORD.UseVisualStyleBackColor = True
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(20, 260)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(71, 16)
        Me.Label14.TabIndex = 29
        Me.Label14.Text = "Directions:"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(20, 280)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(54, 16)
        Me.Label15.TabIndex = 30
        Me.Label15.Text = "From Pt"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.Location = New System.Drawing.Point(80, 280)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(40, 16)
        Me.Label16.TabIndex = 31
        Me.Label16.Text = "To Pt"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.Location = New System.Drawing.Point(140, 280)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(52, 16)
        Me.Label17.TabIndex = 32
        Me.Label17.Text = "Arc No."
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.Location = New System.Drawing.Point(200, 280)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(34, 16)
        Me.Label18.TabIndex = 33
        Me.Label18.Text = "Deg"
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label19.Location = New System.Drawing.Point(260, 280)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(29, 16)
        Me.Label19.TabIndex = 34
        Me.Label19.Text = "Min"
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label20.Location = New System.Drawing.Point(320, 280)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(32, 16)
        Me.Label20.TabIndex = 35
        Me.Label20.Text = "Sec"
        '
        'txtdirf
        '
        Me.txtdirf.Location = New System.Drawing.Point(20, 300)
        Me.txtdirf.Name = "txtdirf"
        Me.txtdirf.Size = New System.Drawing.Size(40, 20)
        Me.txtdirf.TabIndex = 36
        Me.txtdirf.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtdirt
        '
        Me.txtdirt.Location = New System.Drawing.Point(80, 300)
        Me.txtdirt.Name = "txtdirt"
        Me.txtdirt.Size = New System.Drawing.Size(40, 20)
        Me.txtdirt.TabIndex = 37
        Me.txtdirt.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtArc
        '
        Me.txtArc.Location = New System.Drawing.Point(140, 300)
        Me.txtArc.Name = "txtArc"
        Me.txtArc.Size = New System.Drawing.Size(40, 20)
        Me.txtArc.TabIndex = 38
        Me.txtArc.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtdeg
        '
        Me.txtdeg.Location = New System.Drawing.Point(200, 300)
        Me.txtdeg.Name = "txtdeg"
        Me.txtdeg.Size = New System.Drawing.Size(40, 20)
        Me.txtdeg.TabIndex = 39
        '
        'txtmin
        '
        Me.txtmin.Location = New System.Drawing.Point(260, 300)
        Me.txtmin.Name = "txtmin"
        Me.txtmin.Size = New System.Drawing.Size(40, 20)
        Me.txtmin.TabIndex = 40
        '
        'txtsec
        '
        Me.txtsec.Location = New System.Drawing.Point(320, 300)
        Me.txtsec.Name = "txtsec"
        Me.txtsec.Size = New System.Drawing.Size(40, 20)
        Me.txtsec.TabIndex = 41
        '
        'btnDir
        '
        Me.btnDir.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDir.Location = New System.Drawing.Point(380, 300)
        Me.btnDir.Name = "btnDir"
        Me.btnDir.Size = New System.Drawing.Size(170, 30)
        Me.btnDir.TabIndex = 42
        Me.btnDir.Text = "Add DIRection line"
        Me.btnDir.UseVisualStyleBackColor = True
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label21.Location = New System.Drawing.Point(20, 340)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(177, 16)
        Me.Label21.TabIndex = 43
        Me.Label21.Text = "Horizontal or Grid Distances:"
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label22.Location = New System.Drawing.Point(20, 360)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(54, 16)
        Me.Label22.TabIndex = 44
        Me.Label22.Text = "From Pt"
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label23.Location = New System.Drawing.Point(80, 360)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(40, 16)
        Me.Label23.TabIndex = 45
        Me.Label23.Text = "To Pt"
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label24.Location = New System.Drawing.Point(140, 360)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(61, 16)
        Me.Label24.TabIndex = 46
        Me.Label24.Text = "Distance"
        '
        'txtdisf
        '
        Me.txtdisf.Location = New System.Drawing.Point(20, 380)
        Me.txtdisf.Name = "txtdisf"
        Me.txtdisf.Size = New System.Drawing.Size(40, 20)
        Me.txtdisf.TabIndex = 47
        Me.txtdisf.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtdisto
        '
        Me.txtdisto.Location = New System.Drawing.Point(80, 380)
        Me.txtdisto.Name = "txtdisto"
        Me.txtdisto.Size = New System.Drawing.Size(40, 20)
        Me.txtdisto.TabIndex = 48
        Me.txtdisto.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtdism
        '
        Me.txtdism.Location = New System.Drawing.Point(140, 380)
        Me.txtdism.Name = "txtdism"
        Me.txtdism.Size = New System.Drawing.Size(70, 20)
        Me.txtdism.TabIndex = 49
        Me.txtdism.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'btnDis
        '
        Me.btnDis.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDis.Location = New System.Drawing.Point(230, 380)
        Me.btnDis.Name = "btnDis"
        Me.btnDis.Size = New System.Drawing.Size(170, 30)
        Me.btnDis.TabIndex = 50
        Me.btnDis.Text = "Add H Distance line"
        Me.btnDis.UseVisualStyleBackColor = True
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label25.Location = New System.Drawing.Point(20, 420)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(203, 16)
        Me.Label25.TabIndex = 51
        Me.Label25.Text = "Height Differences e.g. Levelling:"
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label26.Location = New System.Drawing.Point(20, 440)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(54, 16)
        Me.Label26.TabIndex = 52
        Me.Label26.Text = "From Pt"
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label27.Location = New System.Drawing.Point(80, 440)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(40, 16)
        Me.Label27.TabIndex = 53
        Me.Label27.Text = "To Pt"
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label28.Location = New System.Drawing.Point(140, 440)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(111, 16)
        Me.Label28.TabIndex = 54
        Me.Label28.Text = "Height Difference"
        '
        'txthf
        '
        Me.txthf.Location = New System.Drawing.Point(20, 460)
        Me.txthf.Name = "txthf"
        Me.txthf.Size = New System.Drawing.Size(40, 20)
        Me.txthf.TabIndex = 55
        Me.txthf.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtht
        '
        Me.txtht.Location = New System.Drawing.Point(80, 460)
        Me.txtht.Name = "txtht"
        Me.txtht.Size = New System.Drawing.Size(40, 20)
        Me.txtht.TabIndex = 56
        Me.txtht.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txthm
        '
        Me.txthm.Location = New System.Drawing.Point(140, 460)
        Me.txthm.Name = "txthm"
        Me.txthm.Size = New System.Drawing.Size(70, 20)
        Me.txthm.TabIndex = 57
        Me.txthm.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'btnHt
        '
        Me.btnHt.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnHt.Location = New System.Drawing.Point(230, 460)
        Me.btnHt.Name = "btnHt"
        Me.btnHt.Size = New System.Drawing.Size(170, 30)
        Me.btnHt.TabIndex = 58
        Me.btnHt.Text = "Add HEIght Diff lines"
        Me.btnHt.UseVisualStyleBackColor = True
        '
        'Label29
        '
        Me.Label29.AutoSize = True
        Me.Label29.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label29.Location = New System.Drawing.Point(18, 12)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(483, 16)
        Me.Label29.TabIndex = 59
        Me.Label29.Text = "There are many other possible types of input lines. These are the common ones."
        '
        'txtNOut
        '
        Me.txtNOut.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtNOut.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNOut.Location = New System.Drawing.Point(20, 520)
        Me.txtNOut.Multiline = True
        Me.txtNOut.Name = "txtNOut"
        Me.txtNOut.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtNOut.Size = New System.Drawing.Size(921, 226)
        Me.txtNOut.TabIndex = 60
        '
        'btnSavetoFile
        '
        Me.btnSavetoFile.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSavetoFile.Location = New System.Drawing.Point(771, 483)
        Me.btnSavetoFile.Name = "btnSavetoFile"
        Me.btnSavetoFile.Size = New System.Drawing.Size(170, 30)
        Me.btnSavetoFile.TabIndex = 61
        Me.btnSavetoFile.Text = "Save to File"
        Me.btnSavetoFile.UseVisualStyleBackColor = True
        '
        'btnExit
        '
        Me.btnExit.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnExit.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnExit.Location = New System.Drawing.Point(866, 12)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(75, 30)
        Me.btnExit.TabIndex = 62
        Me.btnExit.Text = "Exit"
        Me.btnExit.UseVisualStyleBackColor = True
        '
        'SaveFileDialog1
        '
        Me.SaveFileDialog1.Filter = "Input file|*.inp"
        '
        'Label30
        '
        Me.Label30.AutoSize = True
        Me.Label30.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label30.Location = New System.Drawing.Point(20, 500)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(376, 16)
        Me.Label30.TabIndex = 63
        Me.Label30.Text = "You can edit this textbox below before Saving to file, if you wish"
        '
        'Label31
        '
        Me.Label31.AutoSize = True
        Me.Label31.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label31.Location = New System.Drawing.Point(20, 30)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(640, 16)
        Me.Label31.TabIndex = 64
        Me.Label31.Text = "Enter data in text boxes one line at a time, then press button at right of line. " & _
            " Input file lines can be in any order"
        '
        'txtname
        '
        Me.txtname.Location = New System.Drawing.Point(510, 220)
        Me.txtname.Name = "txtname"
        Me.txtname.Size = New System.Drawing.Size(110, 20)
        Me.txtname.TabIndex = 65
        '
        'Label32
        '
        Me.Label32.AutoSize = True
        Me.Label32.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label32.Location = New System.Drawing.Point(510, 200)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(111, 16)
        Me.Label32.TabIndex = 66
        Me.Label32.Text = "Pt Name optional"
        '
        'btnRTKread
        '
        Me.btnRTKread.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRTKread.Location = New System.Drawing.Point(640, 300)
        Me.btnRTKread.Name = "btnRTKread"
        Me.btnRTKread.Size = New System.Drawing.Size(165, 32)
        Me.btnRTKread.TabIndex = 67
        Me.btnRTKread.Text = "Read GNSS RTK file"
        Me.btnRTKread.UseVisualStyleBackColor = True
        '
        'OpenRTKFileDialog1
        '
        Me.OpenRTKFileDialog1.FileName = "OpenFileDialog1"
        '
        'btnComHead
        '
        Me.btnComHead.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnComHead.Location = New System.Drawing.Point(513, 140)
        Me.btnComHead.Name = "btnComHead"
        Me.btnComHead.Size = New System.Drawing.Size(170, 30)
        Me.btnComHead.TabIndex = 68
        Me.btnComHead.Text = "Add Headers for layout"
        Me.btnComHead.UseVisualStyleBackColor = True
        '
        'btnSokread
        '
        Me.btnSokread.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSokread.Location = New System.Drawing.Point(640, 345)
        Me.btnSokread.Name = "btnSokread"
        Me.btnSokread.Size = New System.Drawing.Size(165, 32)
        Me.btnSokread.TabIndex = 69
        Me.btnSokread.Text = "Read Sokkia File"
        Me.btnSokread.UseVisualStyleBackColor = True
        '
        'OpenSokFileDialog1
        '
        Me.OpenSokFileDialog1.FileName = "OpenSokFileDialog1"
        '
        'btnFOIFread
        '
        Me.btnFOIFread.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnFOIFread.Location = New System.Drawing.Point(640, 390)
        Me.btnFOIFread.Name = "btnFOIFread"
        Me.btnFOIFread.Size = New System.Drawing.Size(165, 32)
        Me.btnFOIFread.TabIndex = 70
        Me.btnFOIFread.Text = "Read FOIF file"
        Me.btnFOIFread.UseVisualStyleBackColor = True
        '
        'OpenFOIFDialog1
        '
        Me.OpenFOIFDialog1.FileName = "OpenFOIFDialog1"
        '
        'frmNewInput
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(955, 758)
        Me.Controls.Add(Me.btnFOIFread)
        Me.Controls.Add(Me.btnSokread)
        Me.Controls.Add(Me.btnComHead)
        Me.Controls.Add(Me.btnRTKread)
        Me.Controls.Add(Me.Label32)
        Me.Controls.Add(Me.txtname)
        Me.Controls.Add(Me.Label31)
        Me.Controls.Add(Me.Label30)
        Me.Controls.Add(Me.btnExit)
        Me.Controls.Add(Me.btnSavetoFile)
        Me.Controls.Add(Me.txtNOut)
        Me.Controls.Add(Me.Label29)
        Me.Controls.Add(Me.btnHt)
        Me.Controls.Add(Me.txthm)
        Me.Controls.Add(Me.txtht)
        Me.Controls.Add(Me.txthf)
        Me.Controls.Add(Me.Label28)
        Me.Controls.Add(Me.Label27)
        Me.Controls.Add(Me.Label26)
        Me.Controls.Add(Me.Label25)
        Me.Controls.Add(Me.btnDis)
        Me.Controls.Add(Me.txtdism)
        Me.Controls.Add(Me.txtdisto)
        Me.Controls.Add(Me.txtdisf)
        Me.Controls.Add(Me.Label24)
        Me.Controls.Add(Me.Label23)
        Me.Controls.Add(Me.Label22)
        Me.Controls.Add(Me.Label21)
        Me.Controls.Add(Me.btnDir)
        Me.Controls.Add(Me.txtsec)
        Me.Controls.Add(Me.txtmin)
        Me.Controls.Add(Me.txtdeg)
        Me.Controls.Add(Me.txtArc)
        Me.Controls.Add(Me.txtdirt)
        Me.Controls.Add(Me.txtdirf)
        Me.Controls.Add(Me.Label20)
        Me.Controls.Add(Me.Label19)
        Me.Controls.Add(Me.Label18)
        Me.Controls.Add(Me.Label17)
        Me.Controls.Add(Me.Label16)
        Me.Controls.Add(Me.Label15)
        Me.Controls.Add(Me.Label14)
        Me.Controls.Add(Me.btnCOORD)
        Me.Controls.Add(Me.CheckH)
        Me.Controls.Add(Me.CheckN)
        Me.Controls.Add(Me.CheckE)
        Me.Controls.Add(Me.txtH)
        Me.Controls.Add(Me.txtN)
        Me.Controls.Add(Me.txtE)
        Me.Controls.Add(Me.txtPt)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.btnDSD)
        Me.Controls.Add(Me.txthsd)
        Me.Controls.Add(Me.txtcen)
        Me.Controls.Add(Me.txtdir)
        Me.Controls.Add(Me.txtppm)
        Me.Controls.Add(Me.txtdis)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.btnTitle)
        Me.Controls.Add(Me.txtTitle)
        Me.Controls.Add(Me.Label1)
        Me.Name = "frmNewInput"
        Me.Text = "Create New Input File for FIXIT"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtTitle As System.Windows.Forms.TextBox
    Friend WithEvents btnTitle As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtdis As System.Windows.Forms.TextBox
    Friend WithEvents txtppm As System.Windows.Forms.TextBox
    Friend WithEvents txtdir As System.Windows.Forms.TextBox
    Friend WithEvents txtcen As System.Windows.Forms.TextBox
    Friend WithEvents txthsd As System.Windows.Forms.TextBox
    Friend WithEvents btnDSD As System.Windows.Forms.Button
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents txtPt As System.Windows.Forms.TextBox
    Friend WithEvents txtE As System.Windows.Forms.TextBox
    Friend WithEvents txtN As System.Windows.Forms.TextBox
    Friend WithEvents txtH As System.Windows.Forms.TextBox
    Friend WithEvents CheckE As System.Windows.Forms.CheckBox
    Friend WithEvents CheckN As System.Windows.Forms.CheckBox
    Friend WithEvents CheckH As System.Windows.Forms.CheckBox
    Friend WithEvents btnCOORD As System.Windows.Forms.Button
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents txtdirf As System.Windows.Forms.TextBox
    Friend WithEvents txtdirt As System.Windows.Forms.TextBox
    Friend WithEvents txtArc As System.Windows.Forms.TextBox
    Friend WithEvents txtdeg As System.Windows.Forms.TextBox
    Friend WithEvents txtmin As System.Windows.Forms.TextBox
    Friend WithEvents txtsec As System.Windows.Forms.TextBox
    Friend WithEvents btnDir As System.Windows.Forms.Button
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents txtdisf As System.Windows.Forms.TextBox
    Friend WithEvents txtdisto As System.Windows.Forms.TextBox
    Friend WithEvents txtdism As System.Windows.Forms.TextBox
    Friend WithEvents btnDis As System.Windows.Forms.Button
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents txthf As System.Windows.Forms.TextBox
    Friend WithEvents txtht As System.Windows.Forms.TextBox
    Friend WithEvents txthm As System.Windows.Forms.TextBox
    Friend WithEvents btnHt As System.Windows.Forms.Button
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents txtNOut As System.Windows.Forms.TextBox
    Friend WithEvents btnSavetoFile As System.Windows.Forms.Button
    Friend WithEvents btnExit As System.Windows.Forms.Button
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents txtname As System.Windows.Forms.TextBox
    Friend WithEvents Label32 As System.Windows.Forms.Label
    Friend WithEvents btnRTKread As System.Windows.Forms.Button
    Friend WithEvents OpenRTKFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents btnComHead As System.Windows.Forms.Button
    Friend WithEvents btnSokread As System.Windows.Forms.Button
    Friend WithEvents OpenSokFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents btnFOIFread As System.Windows.Forms.Button
    Friend WithEvents OpenFOIFDialog1 As System.Windows.Forms.OpenFileDialog
End Class
