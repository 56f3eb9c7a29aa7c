<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmLatCal
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents mnuFitTypeG As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mnuFitTypeL As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mnuFitTypeA As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mnuFit As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mnuLimitsE As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mnuLimitsH As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mnuLimits As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents MainMenu1 As System.Windows.Forms.MenuStrip
	Public WithEvents cmdDefault As System.Windows.Forms.Button
	Public WithEvents lblCC As System.Windows.Forms.Label
	Public WithEvents Label7 As System.Windows.Forms.Label
	Public WithEvents lblChi As System.Windows.Forms.Label
	Public WithEvents fraCC As System.Windows.Forms.Panel
	Public WithEvents cmdRemoveCalibration As System.Windows.Forms.Button
	Public WithEvents cmbRecord As System.Windows.Forms.ComboBox
	Public WithEvents optDusk As System.Windows.Forms.RadioButton
	Public WithEvents optDawn As System.Windows.Forms.RadioButton
	Public WithEvents optDawnDusk As System.Windows.Forms.RadioButton
	Public WithEvents fraDawnDusk As System.Windows.Forms.GroupBox
	Public WithEvents optLocationPopup As System.Windows.Forms.RadioButton
	Public WithEvents optLocationArgos As System.Windows.Forms.RadioButton
	Public WithEvents txtDeployLat As System.Windows.Forms.TextBox
	Public WithEvents optLocationDeploy As System.Windows.Forms.RadioButton
	Public WithEvents txtDeployLong As System.Windows.Forms.TextBox
	Public WithEvents Label3 As System.Windows.Forms.Label
	Public WithEvents Label4 As System.Windows.Forms.Label
	Public WithEvents fraLocation As System.Windows.Forms.GroupBox
	Public WithEvents Label5 As System.Windows.Forms.Label
	Public WithEvents Frame1 As System.Windows.Forms.Panel
	Public WithEvents cmdCancel As System.Windows.Forms.Button
	Public WithEvents cmdCalibrate As System.Windows.Forms.Button
	Public WithEvents tabLatCal As Axmscomctl.AxTabStrip
    Public WithEvents LblCoef2 As System.Windows.Forms.Label
	Public WithEvents LblCoef1 As System.Windows.Forms.Label
	Public WithEvents LblCoef0 As System.Windows.Forms.Label
    Friend WithEvents udCC As System.Windows.Forms.NumericUpDown
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents pctLCplot As System.Windows.Forms.PictureBox
    Friend WithEvents pctLCGraph As System.Windows.Forms.PictureBox
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmLatCal))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.MainMenu1 = New System.Windows.Forms.MenuStrip
        Me.mnuFit = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuFitTypeG = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuFitTypeL = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuFitTypeA = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuLimits = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuLimitsE = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuLimitsH = New System.Windows.Forms.ToolStripMenuItem
        Me.cmdDefault = New System.Windows.Forms.Button
        Me.fraCC = New System.Windows.Forms.Panel
        Me.udCC = New System.Windows.Forms.NumericUpDown
        Me.lblCC = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.lblChi = New System.Windows.Forms.Label
        Me.cmdRemoveCalibration = New System.Windows.Forms.Button
        Me.Frame1 = New System.Windows.Forms.Panel
        Me.cmbRecord = New System.Windows.Forms.ComboBox
        Me.fraDawnDusk = New System.Windows.Forms.GroupBox
        Me.optDusk = New System.Windows.Forms.RadioButton
        Me.optDawn = New System.Windows.Forms.RadioButton
        Me.optDawnDusk = New System.Windows.Forms.RadioButton
        Me.fraLocation = New System.Windows.Forms.GroupBox
        Me.optLocationPopup = New System.Windows.Forms.RadioButton
        Me.optLocationArgos = New System.Windows.Forms.RadioButton
        Me.txtDeployLat = New System.Windows.Forms.TextBox
        Me.optLocationDeploy = New System.Windows.Forms.RadioButton
        Me.txtDeployLong = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdCalibrate = New System.Windows.Forms.Button
        Me.tabLatCal = New Axmscomctl.AxTabStrip
        Me.LblCoef2 = New System.Windows.Forms.Label
        Me.LblCoef1 = New System.Windows.Forms.Label
        Me.LblCoef0 = New System.Windows.Forms.Label
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.pctLCplot = New System.Windows.Forms.PictureBox
        Me.pctLCGraph = New System.Windows.Forms.PictureBox
        Me.MainMenu1.SuspendLayout()
        Me.fraCC.SuspendLayout()
        CType(Me.udCC, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Frame1.SuspendLayout()
        Me.fraDawnDusk.SuspendLayout()
        Me.fraLocation.SuspendLayout()
        CType(Me.tabLatCal, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        CType(Me.pctLCplot, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pctLCGraph, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MainMenu1
        '
        Me.MainMenu1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFit, Me.mnuLimits})
        Me.MainMenu1.Location = New System.Drawing.Point(0, 0)
        Me.MainMenu1.Name = "MainMenu1"
        Me.MainMenu1.Size = New System.Drawing.Size(845, 24)
        Me.MainMenu1.TabIndex = 33
        '
        'mnuFit
        '
        Me.mnuFit.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFitTypeG, Me.mnuFitTypeL, Me.mnuFitTypeA})
        Me.mnuFit.Name = "mnuFit"
        Me.mnuFit.Size = New System.Drawing.Size(69, 20)
        Me.mnuFit.Text = "&Type of fit"
        '
        'mnuFitTypeG
        '
        Me.mnuFitTypeG.Name = "mnuFitTypeG"
        Me.mnuFitTypeG.Size = New System.Drawing.Size(131, 22)
        Me.mnuFitTypeG.Text = "Gompertz"
        '
        'mnuFitTypeL
        '
        Me.mnuFitTypeL.Name = "mnuFitTypeL"
        Me.mnuFitTypeL.Size = New System.Drawing.Size(131, 22)
        Me.mnuFitTypeL.Text = "Logistic"
        '
        'mnuFitTypeA
        '
        Me.mnuFitTypeA.Name = "mnuFitTypeA"
        Me.mnuFitTypeA.Size = New System.Drawing.Size(131, 22)
        Me.mnuFitTypeA.Text = "ArcTan"
        '
        'mnuLimits
        '
        Me.mnuLimits.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuLimitsE, Me.mnuLimitsH})
        Me.mnuLimits.Name = "mnuLimits"
        Me.mnuLimits.Size = New System.Drawing.Size(78, 20)
        Me.mnuLimits.Text = "&Zenith Limits"
        '
        'mnuLimitsE
        '
        Me.mnuLimitsE.Name = "mnuLimitsE"
        Me.mnuLimitsE.Size = New System.Drawing.Size(212, 22)
        Me.mnuLimitsE.Text = "Ekstom (87 to 95 degrees)"
        '
        'mnuLimitsH
        '
        Me.mnuLimitsH.Name = "mnuLimitsH"
        Me.mnuLimitsH.Size = New System.Drawing.Size(212, 22)
        Me.mnuLimitsH.Text = "Hill (85 - 97 degrees)"
        '
        'cmdDefault
        '
        Me.cmdDefault.BackColor = System.Drawing.SystemColors.Control
        Me.cmdDefault.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdDefault.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdDefault.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdDefault.Location = New System.Drawing.Point(752, 408)
        Me.cmdDefault.Name = "cmdDefault"
        Me.cmdDefault.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdDefault.Size = New System.Drawing.Size(73, 37)
        Me.cmdDefault.TabIndex = 27
        Me.cmdDefault.Text = "Use Default Calibration"
        Me.cmdDefault.UseVisualStyleBackColor = False
        '
        'fraCC
        '
        Me.fraCC.BackColor = System.Drawing.SystemColors.Control
        Me.fraCC.Controls.Add(Me.udCC)
        Me.fraCC.Controls.Add(Me.lblCC)
        Me.fraCC.Controls.Add(Me.Label7)
        Me.fraCC.Controls.Add(Me.lblChi)
        Me.fraCC.Cursor = System.Windows.Forms.Cursors.Default
        Me.fraCC.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraCC.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraCC.Location = New System.Drawing.Point(180, 68)
        Me.fraCC.Name = "fraCC"
        Me.fraCC.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraCC.Size = New System.Drawing.Size(201, 77)
        Me.fraCC.TabIndex = 22
        Me.fraCC.Text = "Frame2"
        '
        'udCC
        '
        Me.udCC.Location = New System.Drawing.Point(135, 1)
        Me.udCC.Minimum = New Decimal(New Integer() {100, 0, 0, -2147483648})
        Me.udCC.Name = "udCC"
        Me.udCC.Size = New System.Drawing.Size(46, 20)
        Me.udCC.TabIndex = 30
        '
        'lblCC
        '
        Me.lblCC.BackColor = System.Drawing.SystemColors.Control
        Me.lblCC.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblCC.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCC.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblCC.Location = New System.Drawing.Point(4, 48)
        Me.lblCC.Name = "lblCC"
        Me.lblCC.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblCC.Size = New System.Drawing.Size(195, 17)
        Me.lblCC.TabIndex = 29
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.BackColor = System.Drawing.SystemColors.Control
        Me.Label7.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label7.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label7.Location = New System.Drawing.Point(10, 3)
        Me.Label7.Name = "Label7"
        Me.Label7.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label7.Size = New System.Drawing.Size(119, 14)
        Me.Label7.TabIndex = 26
        Me.Label7.Text = "Additional Cloud Cover:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblChi
        '
        Me.lblChi.BackColor = System.Drawing.SystemColors.Control
        Me.lblChi.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblChi.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblChi.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblChi.Location = New System.Drawing.Point(5, 28)
        Me.lblChi.Name = "lblChi"
        Me.lblChi.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblChi.Size = New System.Drawing.Size(192, 13)
        Me.lblChi.TabIndex = 25
        Me.lblChi.Text = "Chi-Squared of fit = undefined"
        Me.lblChi.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'cmdRemoveCalibration
        '
        Me.cmdRemoveCalibration.BackColor = System.Drawing.SystemColors.Control
        Me.cmdRemoveCalibration.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdRemoveCalibration.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdRemoveCalibration.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdRemoveCalibration.Location = New System.Drawing.Point(144, 408)
        Me.cmdRemoveCalibration.Name = "cmdRemoveCalibration"
        Me.cmdRemoveCalibration.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdRemoveCalibration.Size = New System.Drawing.Size(125, 37)
        Me.cmdRemoveCalibration.TabIndex = 21
        Me.cmdRemoveCalibration.Text = "Remove Calibration"
        Me.cmdRemoveCalibration.UseVisualStyleBackColor = False
        '
        'Frame1
        '
        Me.Frame1.BackColor = System.Drawing.SystemColors.Control
        Me.Frame1.Controls.Add(Me.cmbRecord)
        Me.Frame1.Controls.Add(Me.fraDawnDusk)
        Me.Frame1.Controls.Add(Me.fraLocation)
        Me.Frame1.Controls.Add(Me.Label5)
        Me.Frame1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Frame1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Frame1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Frame1.Location = New System.Drawing.Point(20, 62)
        Me.Frame1.Name = "Frame1"
        Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame1.Size = New System.Drawing.Size(381, 329)
        Me.Frame1.TabIndex = 7
        '
        'cmbRecord
        '
        Me.cmbRecord.BackColor = System.Drawing.SystemColors.Window
        Me.cmbRecord.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbRecord.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRecord.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbRecord.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbRecord.Location = New System.Drawing.Point(88, 12)
        Me.cmbRecord.Name = "cmbRecord"
        Me.cmbRecord.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbRecord.Size = New System.Drawing.Size(73, 22)
        Me.cmbRecord.TabIndex = 20
        '
        'fraDawnDusk
        '
        Me.fraDawnDusk.BackColor = System.Drawing.SystemColors.Control
        Me.fraDawnDusk.Controls.Add(Me.optDusk)
        Me.fraDawnDusk.Controls.Add(Me.optDawn)
        Me.fraDawnDusk.Controls.Add(Me.optDawnDusk)
        Me.fraDawnDusk.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraDawnDusk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraDawnDusk.Location = New System.Drawing.Point(8, 84)
        Me.fraDawnDusk.Name = "fraDawnDusk"
        Me.fraDawnDusk.Padding = New System.Windows.Forms.Padding(0)
        Me.fraDawnDusk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraDawnDusk.Size = New System.Drawing.Size(361, 53)
        Me.fraDawnDusk.TabIndex = 15
        Me.fraDawnDusk.TabStop = False
        Me.fraDawnDusk.Text = "Perform Latitude Calibration on: "
        '
        'optDusk
        '
        Me.optDusk.BackColor = System.Drawing.SystemColors.Control
        Me.optDusk.Cursor = System.Windows.Forms.Cursors.Default
        Me.optDusk.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optDusk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optDusk.Location = New System.Drawing.Point(20, 16)
        Me.optDusk.Name = "optDusk"
        Me.optDusk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optDusk.Size = New System.Drawing.Size(77, 33)
        Me.optDusk.TabIndex = 18
        Me.optDusk.TabStop = True
        Me.optDusk.Text = "Dusk only"
        Me.optDusk.UseVisualStyleBackColor = False
        '
        'optDawn
        '
        Me.optDawn.BackColor = System.Drawing.SystemColors.Control
        Me.optDawn.Cursor = System.Windows.Forms.Cursors.Default
        Me.optDawn.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optDawn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optDawn.Location = New System.Drawing.Point(120, 16)
        Me.optDawn.Name = "optDawn"
        Me.optDawn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optDawn.Size = New System.Drawing.Size(77, 33)
        Me.optDawn.TabIndex = 17
        Me.optDawn.TabStop = True
        Me.optDawn.Text = "Dawn only"
        Me.optDawn.UseVisualStyleBackColor = False
        '
        'optDawnDusk
        '
        Me.optDawnDusk.BackColor = System.Drawing.SystemColors.Control
        Me.optDawnDusk.Cursor = System.Windows.Forms.Cursors.Default
        Me.optDawnDusk.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optDawnDusk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optDawnDusk.Location = New System.Drawing.Point(224, 16)
        Me.optDawnDusk.Name = "optDawnDusk"
        Me.optDawnDusk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optDawnDusk.Size = New System.Drawing.Size(133, 33)
        Me.optDawnDusk.TabIndex = 16
        Me.optDawnDusk.TabStop = True
        Me.optDawnDusk.Text = "Dawn and Dusk"
        Me.optDawnDusk.UseVisualStyleBackColor = False
        '
        'fraLocation
        '
        Me.fraLocation.BackColor = System.Drawing.SystemColors.Control
        Me.fraLocation.Controls.Add(Me.optLocationPopup)
        Me.fraLocation.Controls.Add(Me.optLocationArgos)
        Me.fraLocation.Controls.Add(Me.txtDeployLat)
        Me.fraLocation.Controls.Add(Me.optLocationDeploy)
        Me.fraLocation.Controls.Add(Me.txtDeployLong)
        Me.fraLocation.Controls.Add(Me.Label3)
        Me.fraLocation.Controls.Add(Me.Label4)
        Me.fraLocation.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraLocation.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraLocation.Location = New System.Drawing.Point(8, 144)
        Me.fraLocation.Name = "fraLocation"
        Me.fraLocation.Padding = New System.Windows.Forms.Padding(0)
        Me.fraLocation.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraLocation.Size = New System.Drawing.Size(361, 161)
        Me.fraLocation.TabIndex = 8
        Me.fraLocation.TabStop = False
        Me.fraLocation.Text = "Actual Latitude is from: "
        '
        'optLocationPopup
        '
        Me.optLocationPopup.BackColor = System.Drawing.SystemColors.Control
        Me.optLocationPopup.Cursor = System.Windows.Forms.Cursors.Default
        Me.optLocationPopup.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optLocationPopup.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optLocationPopup.Location = New System.Drawing.Point(12, 44)
        Me.optLocationPopup.Name = "optLocationPopup"
        Me.optLocationPopup.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optLocationPopup.Size = New System.Drawing.Size(345, 21)
        Me.optLocationPopup.TabIndex = 28
        Me.optLocationPopup.TabStop = True
        Me.optLocationPopup.Text = "Recovery Location 00.0'N, 000.0'E on 05-May-55"
        Me.optLocationPopup.UseVisualStyleBackColor = False
        '
        'optLocationArgos
        '
        Me.optLocationArgos.BackColor = System.Drawing.SystemColors.Control
        Me.optLocationArgos.Cursor = System.Windows.Forms.Cursors.Default
        Me.optLocationArgos.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optLocationArgos.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optLocationArgos.Location = New System.Drawing.Point(12, 68)
        Me.optLocationArgos.Name = "optLocationArgos"
        Me.optLocationArgos.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optLocationArgos.Size = New System.Drawing.Size(345, 21)
        Me.optLocationArgos.TabIndex = 12
        Me.optLocationArgos.TabStop = True
        Me.optLocationArgos.Text = "Argos location for this date of"
        Me.optLocationArgos.UseVisualStyleBackColor = False
        '
        'txtDeployLat
        '
        Me.txtDeployLat.AcceptsReturn = True
        Me.txtDeployLat.BackColor = System.Drawing.SystemColors.Window
        Me.txtDeployLat.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtDeployLat.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDeployLat.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtDeployLat.Location = New System.Drawing.Point(164, 100)
        Me.txtDeployLat.MaxLength = 0
        Me.txtDeployLat.Name = "txtDeployLat"
        Me.txtDeployLat.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtDeployLat.Size = New System.Drawing.Size(121, 20)
        Me.txtDeployLat.TabIndex = 11
        '
        'optLocationDeploy
        '
        Me.optLocationDeploy.BackColor = System.Drawing.SystemColors.Control
        Me.optLocationDeploy.Cursor = System.Windows.Forms.Cursors.Default
        Me.optLocationDeploy.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optLocationDeploy.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optLocationDeploy.Location = New System.Drawing.Point(12, 20)
        Me.optLocationDeploy.Name = "optLocationDeploy"
        Me.optLocationDeploy.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optLocationDeploy.Size = New System.Drawing.Size(345, 21)
        Me.optLocationDeploy.TabIndex = 10
        Me.optLocationDeploy.TabStop = True
        Me.optLocationDeploy.Text = "Deployment Location 00.0'N, 000.0'E on 05-May-55"
        Me.optLocationDeploy.UseVisualStyleBackColor = False
        '
        'txtDeployLong
        '
        Me.txtDeployLong.AcceptsReturn = True
        Me.txtDeployLong.BackColor = System.Drawing.SystemColors.Window
        Me.txtDeployLong.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtDeployLong.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDeployLong.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtDeployLong.Location = New System.Drawing.Point(164, 128)
        Me.txtDeployLong.MaxLength = 0
        Me.txtDeployLong.Name = "txtDeployLong"
        Me.txtDeployLong.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtDeployLong.Size = New System.Drawing.Size(121, 20)
        Me.txtDeployLong.TabIndex = 9
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.SystemColors.Control
        Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label3.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(136, 104)
        Me.Label3.Name = "Label3"
        Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label3.Size = New System.Drawing.Size(21, 13)
        Me.Label3.TabIndex = 14
        Me.Label3.Text = "Lat"
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.SystemColors.Control
        Me.Label4.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label4.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label4.Location = New System.Drawing.Point(132, 132)
        Me.Label4.Name = "Label4"
        Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label4.Size = New System.Drawing.Size(25, 13)
        Me.Label4.TabIndex = 13
        Me.Label4.Text = "Long"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.BackColor = System.Drawing.SystemColors.Control
        Me.Label5.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label5.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label5.Location = New System.Drawing.Point(8, 16)
        Me.Label5.Name = "Label5"
        Me.Label5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label5.Size = New System.Drawing.Size(84, 14)
        Me.Label5.TabIndex = 19
        Me.Label5.Text = "Record number:"
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(328, 408)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(73, 37)
        Me.cmdCancel.TabIndex = 1
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'cmdCalibrate
        '
        Me.cmdCalibrate.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCalibrate.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCalibrate.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCalibrate.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCalibrate.Location = New System.Drawing.Point(16, 408)
        Me.cmdCalibrate.Name = "cmdCalibrate"
        Me.cmdCalibrate.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCalibrate.Size = New System.Drawing.Size(73, 37)
        Me.cmdCalibrate.TabIndex = 0
        Me.cmdCalibrate.Text = "Calibrate"
        Me.cmdCalibrate.UseVisualStyleBackColor = False
        '
        'tabLatCal
        '
        Me.tabLatCal.Location = New System.Drawing.Point(16, 35)
        Me.tabLatCal.Name = "tabLatCal"
        Me.tabLatCal.OcxState = CType(resources.GetObject("tabLatCal.OcxState"), System.Windows.Forms.AxHost.State)
        Me.tabLatCal.Tabs.Add("Day 1")
        Me.tabLatCal.Tabs.Add("Day 2")
        Me.tabLatCal.Tabs.Add("Day 3")
        Me.tabLatCal.Tabs.Add("Day 4")
        Me.tabLatCal.Size = New System.Drawing.Size(389, 361)
        Me.tabLatCal.TabIndex = 6
        '
        'LblCoef2
        '
        Me.LblCoef2.BackColor = System.Drawing.SystemColors.Control
        Me.LblCoef2.Cursor = System.Windows.Forms.Cursors.Default
        Me.LblCoef2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblCoef2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LblCoef2.Location = New System.Drawing.Point(612, 404)
        Me.LblCoef2.Name = "LblCoef2"
        Me.LblCoef2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LblCoef2.Size = New System.Drawing.Size(118, 53)
        Me.LblCoef2.TabIndex = 32
        Me.LblCoef2.Visible = False
        '
        'LblCoef1
        '
        Me.LblCoef1.BackColor = System.Drawing.SystemColors.Control
        Me.LblCoef1.Cursor = System.Windows.Forms.Cursors.Default
        Me.LblCoef1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblCoef1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LblCoef1.Location = New System.Drawing.Point(520, 404)
        Me.LblCoef1.Name = "LblCoef1"
        Me.LblCoef1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LblCoef1.Size = New System.Drawing.Size(87, 53)
        Me.LblCoef1.TabIndex = 31
        Me.LblCoef1.Visible = False
        '
        'LblCoef0
        '
        Me.LblCoef0.BackColor = System.Drawing.SystemColors.Control
        Me.LblCoef0.Cursor = System.Windows.Forms.Cursors.Default
        Me.LblCoef0.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblCoef0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LblCoef0.Location = New System.Drawing.Point(460, 404)
        Me.LblCoef0.Name = "LblCoef0"
        Me.LblCoef0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LblCoef0.Size = New System.Drawing.Size(55, 53)
        Me.LblCoef0.TabIndex = 30
        Me.LblCoef0.Visible = False
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.pctLCplot)
        Me.Panel1.Controls.Add(Me.pctLCGraph)
        Me.Panel1.Location = New System.Drawing.Point(418, 40)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(415, 342)
        Me.Panel1.TabIndex = 36
        '
        'pctLCplot
        '
        Me.pctLCplot.BackColor = System.Drawing.Color.White
        Me.pctLCplot.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pctLCplot.Location = New System.Drawing.Point(59, 22)
        Me.pctLCplot.Name = "pctLCplot"
        Me.pctLCplot.Size = New System.Drawing.Size(337, 263)
        Me.pctLCplot.TabIndex = 36
        Me.pctLCplot.TabStop = False
        '
        'pctLCGraph
        '
        Me.pctLCGraph.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pctLCGraph.Location = New System.Drawing.Point(0, 0)
        Me.pctLCGraph.Name = "pctLCGraph"
        Me.pctLCGraph.Size = New System.Drawing.Size(415, 342)
        Me.pctLCGraph.TabIndex = 35
        Me.pctLCGraph.TabStop = False
        '
        'frmLatCal
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(845, 468)
        Me.ControlBox = False
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.cmdDefault)
        Me.Controls.Add(Me.fraCC)
        Me.Controls.Add(Me.cmdRemoveCalibration)
        Me.Controls.Add(Me.Frame1)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdCalibrate)
        Me.Controls.Add(Me.tabLatCal)
        Me.Controls.Add(Me.LblCoef2)
        Me.Controls.Add(Me.LblCoef1)
        Me.Controls.Add(Me.LblCoef0)
        Me.Controls.Add(Me.MainMenu1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Location = New System.Drawing.Point(96, 78)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmLatCal"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Latitude Calibrator"
        Me.MainMenu1.ResumeLayout(False)
        Me.MainMenu1.PerformLayout()
        Me.fraCC.ResumeLayout(False)
        Me.fraCC.PerformLayout()
        CType(Me.udCC, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Frame1.ResumeLayout(False)
        Me.Frame1.PerformLayout()
        Me.fraDawnDusk.ResumeLayout(False)
        Me.fraLocation.ResumeLayout(False)
        Me.fraLocation.PerformLayout()
        CType(Me.tabLatCal, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        CType(Me.pctLCplot, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pctLCGraph, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region 
End Class
