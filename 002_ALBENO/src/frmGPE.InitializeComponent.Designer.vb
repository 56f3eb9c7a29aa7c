Partial Class frmGPE
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		components = New System.ComponentModel.Container
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmGPE))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
		Me.cmdPrevious = New System.Windows.Forms.Button
		Me.cmdNext = New System.Windows.Forms.Button
		Me.cmdFirst = New System.Windows.Forms.Button
		Me.cmdLast = New System.Windows.Forms.Button
		Me.cmdRedo = New System.Windows.Forms.Button
		Me.cmdAcceptMessage = New System.Windows.Forms.Button
		Me.cmdRejectMessage = New System.Windows.Forms.Button
		Me.optHemisphereN = New System.Windows.Forms.RadioButton
		Me.optHemisphereS = New System.Windows.Forms.RadioButton
		Me.optHemisphereB = New System.Windows.Forms.RadioButton
		Me.pctMSDPlot = New System.Windows.Forms.PictureBox
		Me.MainMenu1 = New System.Windows.Forms.MenuStrip
		Me.mnuFile = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuLoadDAP = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuLoadDAPretriever = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuFileLoad = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuFileSave = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuFileSaveCopyAs = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuFileSaveAs = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuFileExport = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuExportKML = New System.Windows.Forms.ToolStripMenuItem
		Me.mnusep2 = New System.Windows.Forms.ToolStripSeparator
		Me.mnuKalman = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuExportTrackit = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuTrackitWithoutSST = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuTrackitWithSST = New System.Windows.Forms.ToolStripMenuItem
		Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
		Me.mnuOpenTrack = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuDeleteExtArgos = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuDeleteKalman = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuDeleteUKFSST = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuDeleteTrackit = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuDeleteTrackitSST = New System.Windows.Forms.ToolStripMenuItem
		Me.mnusep1 = New System.Windows.Forms.ToolStripSeparator
		Me.mnuFileRestart = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuFileAbort = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuFileExit = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuCleanup = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuReTime = New System.Windows.Forms.ToolStripMenuItem
		Me.mnusep = New System.Windows.Forms.ToolStripSeparator
		Me.mnuReScale = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuKeepOffLand = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuFilter = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuLatLon = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuLongitude1 = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuLongitudeAll = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuSepLL1 = New System.Windows.Forms.ToolStripSeparator
		Me.mnuRemoveCalLat = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuDefaultCalLat = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuCalLat = New System.Windows.Forms.ToolStripMenuItem
		Me.mnusep7 = New System.Windows.Forms.ToolStripSeparator
		Me.mnuLatLong1 = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuLatLongAll = New System.Windows.Forms.ToolStripMenuItem
		Me.mnusep24 = New System.Windows.Forms.ToolStripSeparator
		Me.mnuManualCalibration = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuSettings = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuLLParameters = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuFileInfo = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuLong360 = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuSettingsFilter = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuHelp = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuAbout = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuLicense = New System.Windows.Forms.ToolStripMenuItem
		Me.mnuAbort = New System.Windows.Forms.ToolStripMenuItem
		Me.fraDAP = New System.Windows.Forms.GroupBox
		Me.cmdCancelDAP = New System.Windows.Forms.Button
		Me.cmdProcessDAP = New System.Windows.Forms.Button
		Me.cboIDs = New System.Windows.Forms.ComboBox
		Me.pbProcessed = New System.Windows.Forms.ProgressBar
		Me.lblCaption = New System.Windows.Forms.Label
		Me._Label1_0 = New System.Windows.Forms.Label
		Me.fraControls = New System.Windows.Forms.Panel
		Me.cmdUpdateAxes = New System.Windows.Forms.Button
		Me.txtComments = New System.Windows.Forms.TextBox
		Me.txtSysComments = New System.Windows.Forms.TextBox
		Me.fraHemisphere = New System.Windows.Forms.GroupBox
		Me.pnlMSDGraph = New System.Windows.Forms.Panel
		Me.lblMSDTitle = New System.Windows.Forms.Label
		Me.Label2 = New System.Windows.Forms.Label
		Me.pctMSDGraph = New System.Windows.Forms.PictureBox
		Me.pnlGraph = New System.Windows.Forms.Panel
		Me.lblPoint = New System.Windows.Forms.Label
		Me.pctPlot = New System.Windows.Forms.PictureBox
		Me.pctGraph = New System.Windows.Forms.PictureBox
		Me.lblDepth = New System.Windows.Forms.Label
		Me.Label10 = New System.Windows.Forms.Label
		Me.CDOpen = New System.Windows.Forms.OpenFileDialog
		Me.CDSave = New System.Windows.Forms.SaveFileDialog
		Me.lblTermsOfUse = New System.Windows.Forms.Label
		Me.tsAccept = New System.Windows.Forms.ToolStrip
		Me.tsbAccept = New System.Windows.Forms.ToolStripButton
		Me.tsbReject = New System.Windows.Forms.ToolStripButton
		Me.tsbJunk = New System.Windows.Forms.ToolStripButton
		Me.flxMessage = New AxMSFlexGridLib.AxMSFlexGrid
		CType(Me.pctMSDPlot, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.MainMenu1.SuspendLayout()
		Me.fraDAP.SuspendLayout()
		Me.fraControls.SuspendLayout()
		Me.fraHemisphere.SuspendLayout()
		Me.pnlMSDGraph.SuspendLayout()
		CType(Me.pctMSDGraph, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.pnlGraph.SuspendLayout()
		CType(Me.pctPlot, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.pctGraph, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.tsAccept.SuspendLayout()
		CType(Me.flxMessage, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'cmdPrevious
		'
		Me.cmdPrevious.BackColor = System.Drawing.SystemColors.Control
		Me.cmdPrevious.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdPrevious.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdPrevious.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdPrevious.Location = New System.Drawing.Point(28, 320)
		Me.cmdPrevious.Name = "cmdPrevious"
		Me.cmdPrevious.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdPrevious.Size = New System.Drawing.Size(24, 29)
		Me.cmdPrevious.TabIndex = 24
		Me.cmdPrevious.Text = "<"
		Me.ToolTip1.SetToolTip(Me.cmdPrevious, "Previous Record")
		Me.cmdPrevious.UseVisualStyleBackColor = False
		'
		'cmdNext
		'
		Me.cmdNext.BackColor = System.Drawing.SystemColors.Control
		Me.cmdNext.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdNext.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdNext.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdNext.Location = New System.Drawing.Point(76, 320)
		Me.cmdNext.Name = "cmdNext"
		Me.cmdNext.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdNext.Size = New System.Drawing.Size(24, 29)
		Me.cmdNext.TabIndex = 23
		Me.cmdNext.Text = ">"
		Me.ToolTip1.SetToolTip(Me.cmdNext, "Next Record")
		Me.cmdNext.UseVisualStyleBackColor = False
		'
		'cmdFirst
		'
		Me.cmdFirst.BackColor = System.Drawing.SystemColors.Control
		Me.cmdFirst.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdFirst.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdFirst.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdFirst.Location = New System.Drawing.Point(4, 320)
		Me.cmdFirst.Name = "cmdFirst"
		Me.cmdFirst.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdFirst.Size = New System.Drawing.Size(24, 29)
		Me.cmdFirst.TabIndex = 22
		Me.cmdFirst.Text = "|<"
		Me.ToolTip1.SetToolTip(Me.cmdFirst, "First Record")
		Me.cmdFirst.UseVisualStyleBackColor = False
		'
		'cmdLast
		'
		Me.cmdLast.BackColor = System.Drawing.SystemColors.Control
		Me.cmdLast.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdLast.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdLast.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdLast.Location = New System.Drawing.Point(100, 320)
		Me.cmdLast.Name = "cmdLast"
		Me.cmdLast.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdLast.Size = New System.Drawing.Size(24, 29)
		Me.cmdLast.TabIndex = 21
		Me.cmdLast.Text = ">|"
		Me.ToolTip1.SetToolTip(Me.cmdLast, "Last Record")
		Me.cmdLast.UseVisualStyleBackColor = False
		'
		'cmdRedo
		'
		Me.cmdRedo.BackColor = System.Drawing.SystemColors.Control
		Me.cmdRedo.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdRedo.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdRedo.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdRedo.Location = New System.Drawing.Point(52, 320)
		Me.cmdRedo.Name = "cmdRedo"
		Me.cmdRedo.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdRedo.Size = New System.Drawing.Size(24, 29)
		Me.cmdRedo.TabIndex = 20
		Me.cmdRedo.Text = "||"
		Me.ToolTip1.SetToolTip(Me.cmdRedo, "Reanalalyze Current Record")
		Me.cmdRedo.UseVisualStyleBackColor = False
		'
		'cmdAcceptMessage
		'
		Me.cmdAcceptMessage.BackColor = System.Drawing.SystemColors.Control
		Me.cmdAcceptMessage.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdAcceptMessage.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdAcceptMessage.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdAcceptMessage.Location = New System.Drawing.Point(4, 288)
		Me.cmdAcceptMessage.Name = "cmdAcceptMessage"
		Me.cmdAcceptMessage.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdAcceptMessage.Size = New System.Drawing.Size(121, 25)
		Me.cmdAcceptMessage.TabIndex = 19
		Me.cmdAcceptMessage.Text = "Accept Record"
		Me.ToolTip1.SetToolTip(Me.cmdAcceptMessage, "Move Entire Record back to Accepted Group")
		Me.cmdAcceptMessage.UseVisualStyleBackColor = False
		Me.cmdAcceptMessage.Visible = False
		'
		'cmdRejectMessage
		'
		Me.cmdRejectMessage.BackColor = System.Drawing.SystemColors.Control
		Me.cmdRejectMessage.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdRejectMessage.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdRejectMessage.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdRejectMessage.Location = New System.Drawing.Point(4, 288)
		Me.cmdRejectMessage.Name = "cmdRejectMessage"
		Me.cmdRejectMessage.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdRejectMessage.Size = New System.Drawing.Size(121, 25)
		Me.cmdRejectMessage.TabIndex = 18
		Me.cmdRejectMessage.Text = "Reject Record"
		Me.ToolTip1.SetToolTip(Me.cmdRejectMessage, "Move Entire Record to the Reject Group")
		Me.cmdRejectMessage.UseVisualStyleBackColor = False
		'
		'optHemisphereN
		'
		Me.optHemisphereN.BackColor = System.Drawing.SystemColors.Control
		Me.optHemisphereN.Cursor = System.Windows.Forms.Cursors.Default
		Me.optHemisphereN.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.optHemisphereN.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optHemisphereN.Location = New System.Drawing.Point(12, 28)
		Me.optHemisphereN.Name = "optHemisphereN"
		Me.optHemisphereN.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.optHemisphereN.Size = New System.Drawing.Size(64, 21)
		Me.optHemisphereN.TabIndex = 11
		Me.optHemisphereN.TabStop = True
		Me.optHemisphereN.Text = "North"
		Me.ToolTip1.SetToolTip(Me.optHemisphereN, "Restrict all locations to Northern Hemisphere")
		Me.optHemisphereN.UseVisualStyleBackColor = False
		'
		'optHemisphereS
		'
		Me.optHemisphereS.BackColor = System.Drawing.SystemColors.Control
		Me.optHemisphereS.Cursor = System.Windows.Forms.Cursors.Default
		Me.optHemisphereS.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.optHemisphereS.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optHemisphereS.Location = New System.Drawing.Point(12, 52)
		Me.optHemisphereS.Name = "optHemisphereS"
		Me.optHemisphereS.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.optHemisphereS.Size = New System.Drawing.Size(64, 21)
		Me.optHemisphereS.TabIndex = 10
		Me.optHemisphereS.TabStop = True
		Me.optHemisphereS.Text = "South"
		Me.ToolTip1.SetToolTip(Me.optHemisphereS, "Restrict all locations to Southern Hemisphere")
		Me.optHemisphereS.UseVisualStyleBackColor = False
		'
		'optHemisphereB
		'
		Me.optHemisphereB.BackColor = System.Drawing.SystemColors.Control
		Me.optHemisphereB.Checked = True
		Me.optHemisphereB.Cursor = System.Windows.Forms.Cursors.Default
		Me.optHemisphereB.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.optHemisphereB.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optHemisphereB.Location = New System.Drawing.Point(12, 76)
		Me.optHemisphereB.Name = "optHemisphereB"
		Me.optHemisphereB.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.optHemisphereB.Size = New System.Drawing.Size(64, 21)
		Me.optHemisphereB.TabIndex = 9
		Me.optHemisphereB.TabStop = True
		Me.optHemisphereB.Text = "Both"
		Me.ToolTip1.SetToolTip(Me.optHemisphereB, "No restriction on locations")
		Me.optHemisphereB.UseVisualStyleBackColor = False
		'
		'pctMSDPlot
		'
		Me.pctMSDPlot.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
					Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.pctMSDPlot.BackColor = System.Drawing.SystemColors.Window
		Me.pctMSDPlot.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.pctMSDPlot.Cursor = System.Windows.Forms.Cursors.Cross
		Me.pctMSDPlot.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.pctMSDPlot.ForeColor = System.Drawing.SystemColors.WindowText
		Me.pctMSDPlot.Location = New System.Drawing.Point(40, 28)
		Me.pctMSDPlot.Name = "pctMSDPlot"
		Me.pctMSDPlot.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.pctMSDPlot.Size = New System.Drawing.Size(350, 117)
		Me.pctMSDPlot.TabIndex = 13
		Me.pctMSDPlot.TabStop = False
		Me.ToolTip1.SetToolTip(Me.pctMSDPlot, "Choose location by clicking over minimum in graph, or drag best-fit line")
		'
		'MainMenu1
		'
		Me.MainMenu1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile, Me.mnuCleanup, Me.mnuLatLon, Me.mnuSettings, Me.mnuHelp, Me.mnuAbort})
		Me.MainMenu1.Location = New System.Drawing.Point(0, 0)
		Me.MainMenu1.Name = "MainMenu1"
		Me.MainMenu1.Size = New System.Drawing.Size(921, 24)
		Me.MainMenu1.TabIndex = 34
		'
		'mnuFile
		'
		Me.mnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuLoadDAP, Me.mnuLoadDAPretriever, Me.mnuFileLoad, Me.mnuFileSave, Me.mnuFileSaveCopyAs, Me.mnuFileSaveAs, Me.mnuFileExport, Me.mnuExportKML, Me.mnusep2, Me.mnuKalman, Me.mnuExportTrackit, Me.ToolStripSeparator2, Me.mnuOpenTrack, Me.mnuDeleteExtArgos, Me.mnuDeleteKalman, Me.mnuDeleteUKFSST, Me.mnuDeleteTrackit, Me.mnuDeleteTrackitSST, Me.mnusep1, Me.mnuFileRestart, Me.mnuFileAbort, Me.mnuFileExit})
		Me.mnuFile.Name = "mnuFile"
		Me.mnuFile.Size = New System.Drawing.Size(35, 20)
		Me.mnuFile.Text = "&File"
		'
		'mnuLoadDAP
		'
		Me.mnuLoadDAP.Name = "mnuLoadDAP"
		Me.mnuLoadDAP.Size = New System.Drawing.Size(351, 22)
		Me.mnuLoadDAP.Text = "Open new output from OBVATOR-DAP"
		'
		'mnuLoadDAPretriever
		'
		Me.mnuLoadDAPretriever.Name = "mnuLoadDAPretriever"
		Me.mnuLoadDAPretriever.Size = New System.Drawing.Size(351, 22)
		Me.mnuLoadDAPretriever.Text = "Open new output from an Argos Retriever Project"
		'
		'mnuFileLoad
		'
		Me.mnuFileLoad.Name = "mnuFileLoad"
		Me.mnuFileLoad.Size = New System.Drawing.Size(351, 22)
		Me.mnuFileLoad.Text = "Open previously processed data"
		'
		'mnuFileSave
		'
		Me.mnuFileSave.Name = "mnuFileSave"
		Me.mnuFileSave.Size = New System.Drawing.Size(351, 22)
		Me.mnuFileSave.Text = "Save"
		'
		'mnuFileSaveCopyAs
		'
		Me.mnuFileSaveCopyAs.Name = "mnuFileSaveCopyAs"
		Me.mnuFileSaveCopyAs.Size = New System.Drawing.Size(351, 22)
		Me.mnuFileSaveCopyAs.Text = "Save Copy As"
		Me.mnuFileSaveCopyAs.Visible = False
		'
		'mnuFileSaveAs
		'
		Me.mnuFileSaveAs.Name = "mnuFileSaveAs"
		Me.mnuFileSaveAs.Size = New System.Drawing.Size(351, 22)
		Me.mnuFileSaveAs.Text = "Save As"
		'
		'mnuFileExport
		'
		Me.mnuFileExport.Name = "mnuFileExport"
		Me.mnuFileExport.Size = New System.Drawing.Size(351, 22)
		Me.mnuFileExport.Text = "Export results in CSV format"
		'
		'mnuExportKML
		'
		Me.mnuExportKML.Name = "mnuExportKML"
		Me.mnuExportKML.Size = New System.Drawing.Size(351, 22)
		Me.mnuExportKML.Text = "View locations in Google Earth"
		'
		'mnusep2
		'
		Me.mnusep2.Name = "mnusep2"
		Me.mnusep2.Size = New System.Drawing.Size(348, 6)
		'
		'mnuKalman
		'
		Me.mnuKalman.Name = "mnuKalman"
		Me.mnuKalman.Size = New System.Drawing.Size(351, 22)
		Me.mnuKalman.Text = "Kalman filter interface"
		'
		'mnuExportTrackit
		'
		Me.mnuExportTrackit.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuTrackitWithoutSST, Me.mnuTrackitWithSST})
		Me.mnuExportTrackit.Name = "mnuExportTrackit"
		Me.mnuExportTrackit.Size = New System.Drawing.Size(351, 22)
		Me.mnuExportTrackit.Text = "Trackit interface (you will need to install the R program)"
		'
		'mnuTrackitWithoutSST
		'
		Me.mnuTrackitWithoutSST.Name = "mnuTrackitWithoutSST"
		Me.mnuTrackitWithoutSST.Size = New System.Drawing.Size(144, 22)
		Me.mnuTrackitWithoutSST.Text = "Without SST"
		'
		'mnuTrackitWithSST
		'
		Me.mnuTrackitWithSST.Name = "mnuTrackitWithSST"
		Me.mnuTrackitWithSST.Size = New System.Drawing.Size(144, 22)
		Me.mnuTrackitWithSST.Text = "With SST"
		'
		'ToolStripSeparator2
		'
		Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
		Me.ToolStripSeparator2.Size = New System.Drawing.Size(348, 6)
		'
		'mnuOpenTrack
		'
		Me.mnuOpenTrack.Enabled = False
		Me.mnuOpenTrack.Name = "mnuOpenTrack"
		Me.mnuOpenTrack.Size = New System.Drawing.Size(351, 22)
		Me.mnuOpenTrack.Text = "Import Argos track file"
		'
		'mnuDeleteExtArgos
		'
		Me.mnuDeleteExtArgos.Name = "mnuDeleteExtArgos"
		Me.mnuDeleteExtArgos.Size = New System.Drawing.Size(351, 22)
		Me.mnuDeleteExtArgos.Text = "Remove imported Argos Track"
		Me.mnuDeleteExtArgos.Visible = False
		'
		'mnuDeleteKalman
		'
		Me.mnuDeleteKalman.Name = "mnuDeleteKalman"
		Me.mnuDeleteKalman.Size = New System.Drawing.Size(351, 22)
		Me.mnuDeleteKalman.Text = "Remove KFTrack track"
		Me.mnuDeleteKalman.Visible = False
		'
		'mnuDeleteUKFSST
		'
		Me.mnuDeleteUKFSST.Name = "mnuDeleteUKFSST"
		Me.mnuDeleteUKFSST.Size = New System.Drawing.Size(351, 22)
		Me.mnuDeleteUKFSST.Text = "Remove UKFSST track"
		Me.mnuDeleteUKFSST.Visible = False
		'
		'mnuDeleteTrackit
		'
		Me.mnuDeleteTrackit.Name = "mnuDeleteTrackit"
		Me.mnuDeleteTrackit.Size = New System.Drawing.Size(351, 22)
		Me.mnuDeleteTrackit.Text = "Remove Trackit (without SST) track"
		Me.mnuDeleteTrackit.Visible = False
		'
		'mnuDeleteTrackitSST
		'
		Me.mnuDeleteTrackitSST.Name = "mnuDeleteTrackitSST"
		Me.mnuDeleteTrackitSST.Size = New System.Drawing.Size(351, 22)
		Me.mnuDeleteTrackitSST.Text = "Remove Trackit (with SST) track"
		Me.mnuDeleteTrackitSST.Visible = False
		'
		'mnusep1
		'
		Me.mnusep1.Name = "mnusep1"
		Me.mnusep1.Size = New System.Drawing.Size(348, 6)
		'
		'mnuFileRestart
		'
		Me.mnuFileRestart.Name = "mnuFileRestart"
		Me.mnuFileRestart.Size = New System.Drawing.Size(351, 22)
		Me.mnuFileRestart.Text = "Discard Changes and Restart"
		'
		'mnuFileAbort
		'
		Me.mnuFileAbort.Name = "mnuFileAbort"
		Me.mnuFileAbort.Size = New System.Drawing.Size(351, 22)
		Me.mnuFileAbort.Text = "Discard Changes and Close"
		'
		'mnuFileExit
		'
		Me.mnuFileExit.Name = "mnuFileExit"
		Me.mnuFileExit.Size = New System.Drawing.Size(351, 22)
		Me.mnuFileExit.Text = "Save Changes and Close"
		'
		'mnuCleanup
		'
		Me.mnuCleanup.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuReTime, Me.mnusep, Me.mnuReScale, Me.mnuKeepOffLand, Me.mnuFilter})
		Me.mnuCleanup.Name = "mnuCleanup"
		Me.mnuCleanup.Size = New System.Drawing.Size(61, 20)
		Me.mnuCleanup.Text = "&Clean up"
		'
		'mnuReTime
		'
		Me.mnuReTime.Name = "mnuReTime"
		Me.mnuReTime.Size = New System.Drawing.Size(361, 22)
		Me.mnuReTime.Text = "Fix Clock Errors"
		'
		'mnusep
		'
		Me.mnusep.Name = "mnusep"
		Me.mnusep.Size = New System.Drawing.Size(358, 6)
		Me.mnusep.Visible = False
		'
		'mnuReScale
		'
		Me.mnuReScale.Name = "mnuReScale"
		Me.mnuReScale.Size = New System.Drawing.Size(361, 22)
		Me.mnuReScale.Text = "Rescale LL to common maximum from post-popoff records"
		Me.mnuReScale.Visible = False
		'
		'mnuKeepOffLand
		'
		Me.mnuKeepOffLand.Name = "mnuKeepOffLand"
		Me.mnuKeepOffLand.Size = New System.Drawing.Size(361, 22)
		Me.mnuKeepOffLand.Text = "Keep off Land"
		'
		'mnuFilter
		'
		Me.mnuFilter.Name = "mnuFilter"
		Me.mnuFilter.Size = New System.Drawing.Size(361, 22)
		Me.mnuFilter.Text = "Filter poor locations to Rejected folder"
		'
		'mnuLatLon
		'
		Me.mnuLatLon.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuLongitude1, Me.mnuLongitudeAll, Me.mnuSepLL1, Me.mnuRemoveCalLat, Me.mnuDefaultCalLat, Me.mnuCalLat, Me.mnusep7, Me.mnuLatLong1, Me.mnuLatLongAll, Me.mnusep24, Me.mnuManualCalibration})
		Me.mnuLatLon.Name = "mnuLatLon"
		Me.mnuLatLon.Size = New System.Drawing.Size(61, 20)
		Me.mnuLatLon.Text = "&Lat-Long"
		'
		'mnuLongitude1
		'
		Me.mnuLongitude1.Name = "mnuLongitude1"
		Me.mnuLongitude1.Size = New System.Drawing.Size(335, 22)
		Me.mnuLongitude1.Text = "ReCalculate Longitude for this message (Ctrl-O)"
		'
		'mnuLongitudeAll
		'
		Me.mnuLongitudeAll.Name = "mnuLongitudeAll"
		Me.mnuLongitudeAll.Size = New System.Drawing.Size(335, 22)
		Me.mnuLongitudeAll.Text = "ReCalculate Longitude forall messages (Ctrl-Shift-O)"
		'
		'mnuSepLL1
		'
		Me.mnuSepLL1.Name = "mnuSepLL1"
		Me.mnuSepLL1.Size = New System.Drawing.Size(332, 6)
		'
		'mnuRemoveCalLat
		'
		Me.mnuRemoveCalLat.Name = "mnuRemoveCalLat"
		Me.mnuRemoveCalLat.Size = New System.Drawing.Size(335, 22)
		Me.mnuRemoveCalLat.Text = "Remove Latitude Calibration"
		'
		'mnuDefaultCalLat
		'
		Me.mnuDefaultCalLat.Name = "mnuDefaultCalLat"
		Me.mnuDefaultCalLat.Size = New System.Drawing.Size(335, 22)
		Me.mnuDefaultCalLat.Text = "Default Latitude Calibration"
		'
		'mnuCalLat
		'
		Me.mnuCalLat.Name = "mnuCalLat"
		Me.mnuCalLat.Size = New System.Drawing.Size(335, 22)
		Me.mnuCalLat.Text = "Interactive Latitude Calibration"
		'
		'mnusep7
		'
		Me.mnusep7.Name = "mnusep7"
		Me.mnusep7.Size = New System.Drawing.Size(332, 6)
		'
		'mnuLatLong1
		'
		Me.mnuLatLong1.Name = "mnuLatLong1"
		Me.mnuLatLong1.Size = New System.Drawing.Size(335, 22)
		Me.mnuLatLong1.Text = "Iterate Lat && Long for this message (Ctrl-L)"
		'
		'mnuLatLongAll
		'
		Me.mnuLatLongAll.Name = "mnuLatLongAll"
		Me.mnuLatLongAll.Size = New System.Drawing.Size(335, 22)
		Me.mnuLatLongAll.Text = "Iterate Lat && Long for all messages (Ctrl-Shift-L)"
		'
		'mnusep24
		'
		Me.mnusep24.Name = "mnusep24"
		Me.mnusep24.Size = New System.Drawing.Size(332, 6)
		'
		'mnuManualCalibration
		'
		Me.mnuManualCalibration.Name = "mnuManualCalibration"
		Me.mnuManualCalibration.Size = New System.Drawing.Size(335, 22)
		Me.mnuManualCalibration.Text = "Manually Adjust Calibration"
		'
		'mnuSettings
		'
		Me.mnuSettings.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuLLParameters, Me.mnuFileInfo, Me.mnuLong360, Me.mnuSettingsFilter})
		Me.mnuSettings.Name = "mnuSettings"
		Me.mnuSettings.Size = New System.Drawing.Size(58, 20)
		Me.mnuSettings.Text = "&Settings"
		'
		'mnuLLParameters
		'
		Me.mnuLLParameters.Name = "mnuLLParameters"
		Me.mnuLLParameters.Size = New System.Drawing.Size(234, 22)
		Me.mnuLLParameters.Text = "Edit Light Level Parameters"
		Me.mnuLLParameters.Visible = False
		'
		'mnuFileInfo
		'
		Me.mnuFileInfo.Name = "mnuFileInfo"
		Me.mnuFileInfo.Size = New System.Drawing.Size(234, 22)
		Me.mnuFileInfo.Text = "Edit Deploy/Popup Informatiom"
		'
		'mnuLong360
		'
		Me.mnuLong360.Name = "mnuLong360"
		Me.mnuLong360.Size = New System.Drawing.Size(234, 22)
		Me.mnuLong360.Text = "Longitude uses range 0 - 360"
		'
		'mnuSettingsFilter
		'
		Me.mnuSettingsFilter.Name = "mnuSettingsFilter"
		Me.mnuSettingsFilter.Size = New System.Drawing.Size(234, 22)
		Me.mnuSettingsFilter.Text = "Edit Filter Parameters"
		'
		'mnuHelp
		'
		Me.mnuHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuAbout, Me.mnuLicense})
		Me.mnuHelp.Name = "mnuHelp"
		Me.mnuHelp.Size = New System.Drawing.Size(40, 20)
		Me.mnuHelp.Text = "&Help"
		'
		'mnuAbout
		'
		Me.mnuAbout.Name = "mnuAbout"
		Me.mnuAbout.Size = New System.Drawing.Size(145, 22)
		Me.mnuAbout.Text = "About"
		'
		'mnuLicense
		'
		Me.mnuLicense.Name = "mnuLicense"
		Me.mnuLicense.Size = New System.Drawing.Size(145, 22)
		Me.mnuLicense.Text = "View License"
		'
		'mnuAbort
		'
		Me.mnuAbort.Name = "mnuAbort"
		Me.mnuAbort.Size = New System.Drawing.Size(150, 20)
		Me.mnuAbort.Text = "Abort automatic processing"
		Me.mnuAbort.Visible = False
		'
		'fraDAP
		'
		Me.fraDAP.BackColor = System.Drawing.SystemColors.Control
		Me.fraDAP.Controls.Add(Me.cmdCancelDAP)
		Me.fraDAP.Controls.Add(Me.cmdProcessDAP)
		Me.fraDAP.Controls.Add(Me.cboIDs)
		Me.fraDAP.Controls.Add(Me.pbProcessed)
		Me.fraDAP.Controls.Add(Me.lblCaption)
		Me.fraDAP.Controls.Add(Me._Label1_0)
		Me.fraDAP.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.fraDAP.ForeColor = System.Drawing.SystemColors.WindowText
		Me.fraDAP.Location = New System.Drawing.Point(24, 56)
		Me.fraDAP.Name = "fraDAP"
		Me.fraDAP.Padding = New System.Windows.Forms.Padding(0)
		Me.fraDAP.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.fraDAP.Size = New System.Drawing.Size(429, 169)
		Me.fraDAP.TabIndex = 25
		Me.fraDAP.TabStop = False
		Me.fraDAP.Text = "DAP input selector"
		Me.fraDAP.Visible = False
		'
		'cmdCancelDAP
		'
		Me.cmdCancelDAP.BackColor = System.Drawing.SystemColors.Control
		Me.cmdCancelDAP.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdCancelDAP.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdCancelDAP.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdCancelDAP.Location = New System.Drawing.Point(228, 132)
		Me.cmdCancelDAP.Name = "cmdCancelDAP"
		Me.cmdCancelDAP.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdCancelDAP.Size = New System.Drawing.Size(105, 25)
		Me.cmdCancelDAP.TabIndex = 31
		Me.cmdCancelDAP.Text = "Cancel"
		Me.cmdCancelDAP.UseVisualStyleBackColor = False
		'
		'cmdProcessDAP
		'
		Me.cmdProcessDAP.BackColor = System.Drawing.SystemColors.Control
		Me.cmdProcessDAP.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdProcessDAP.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdProcessDAP.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdProcessDAP.Location = New System.Drawing.Point(28, 132)
		Me.cmdProcessDAP.Name = "cmdProcessDAP"
		Me.cmdProcessDAP.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdProcessDAP.Size = New System.Drawing.Size(137, 25)
		Me.cmdProcessDAP.TabIndex = 30
		Me.cmdProcessDAP.Text = "Process"
		Me.cmdProcessDAP.UseVisualStyleBackColor = False
		'
		'cboIDs
		'
		Me.cboIDs.BackColor = System.Drawing.SystemColors.Window
		Me.cboIDs.Cursor = System.Windows.Forms.Cursors.Default
		Me.cboIDs.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cboIDs.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cboIDs.ForeColor = System.Drawing.SystemColors.WindowText
		Me.cboIDs.Location = New System.Drawing.Point(16, 96)
		Me.cboIDs.Name = "cboIDs"
		Me.cboIDs.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cboIDs.Size = New System.Drawing.Size(165, 22)
		Me.cboIDs.Sorted = True
		Me.cboIDs.TabIndex = 26
		'
		'pbProcessed
		'
		Me.pbProcessed.Location = New System.Drawing.Point(208, 92)
		Me.pbProcessed.Name = "pbProcessed"
		Me.pbProcessed.Size = New System.Drawing.Size(205, 25)
		Me.pbProcessed.TabIndex = 29
		'
		'lblCaption
		'
		Me.lblCaption.BackColor = System.Drawing.SystemColors.Control
		Me.lblCaption.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblCaption.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblCaption.ForeColor = System.Drawing.SystemColors.WindowText
		Me.lblCaption.Location = New System.Drawing.Point(12, 20)
		Me.lblCaption.Name = "lblCaption"
		Me.lblCaption.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblCaption.Size = New System.Drawing.Size(399, 43)
		Me.lblCaption.TabIndex = 28
		'
		'_Label1_0
		'
		Me._Label1_0.AutoSize = True
		Me._Label1_0.BackColor = System.Drawing.SystemColors.Control
		Me._Label1_0.Cursor = System.Windows.Forms.Cursors.Default
		Me._Label1_0.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me._Label1_0.ForeColor = System.Drawing.SystemColors.ControlText
		Me._Label1_0.Location = New System.Drawing.Point(44, 76)
		Me._Label1_0.Name = "_Label1_0"
		Me._Label1_0.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._Label1_0.Size = New System.Drawing.Size(103, 14)
		Me._Label1_0.TabIndex = 27
		Me._Label1_0.Text = "Select id to process"
		'
		'fraControls
		'
		Me.fraControls.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.fraControls.BackColor = System.Drawing.SystemColors.Control
		Me.fraControls.Controls.Add(Me.cmdUpdateAxes)
		Me.fraControls.Controls.Add(Me.cmdPrevious)
		Me.fraControls.Controls.Add(Me.cmdNext)
		Me.fraControls.Controls.Add(Me.cmdFirst)
		Me.fraControls.Controls.Add(Me.cmdLast)
		Me.fraControls.Controls.Add(Me.cmdRedo)
		Me.fraControls.Controls.Add(Me.cmdAcceptMessage)
		Me.fraControls.Controls.Add(Me.cmdRejectMessage)
		Me.fraControls.Cursor = System.Windows.Forms.Cursors.Default
		Me.fraControls.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.fraControls.ForeColor = System.Drawing.SystemColors.ControlText
		Me.fraControls.Location = New System.Drawing.Point(769, 28)
		Me.fraControls.Name = "fraControls"
		Me.fraControls.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.fraControls.Size = New System.Drawing.Size(149, 349)
		Me.fraControls.TabIndex = 17
		Me.fraControls.Visible = False
		'
		'cmdUpdateAxes
		'
		Me.cmdUpdateAxes.BackColor = System.Drawing.SystemColors.Control
		Me.cmdUpdateAxes.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdUpdateAxes.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdUpdateAxes.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdUpdateAxes.Location = New System.Drawing.Point(4, 196)
		Me.cmdUpdateAxes.Name = "cmdUpdateAxes"
		Me.cmdUpdateAxes.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdUpdateAxes.Size = New System.Drawing.Size(121, 25)
		Me.cmdUpdateAxes.TabIndex = 32
		Me.cmdUpdateAxes.Text = "Update Plots Axes"
		Me.cmdUpdateAxes.UseVisualStyleBackColor = False
		'
		'txtComments
		'
		Me.txtComments.AcceptsReturn = True
		Me.txtComments.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
					Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.txtComments.BackColor = System.Drawing.SystemColors.Window
		Me.txtComments.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtComments.Enabled = False
		Me.txtComments.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtComments.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtComments.Location = New System.Drawing.Point(8, 604)
		Me.txtComments.MaxLength = 0
		Me.txtComments.Multiline = True
		Me.txtComments.Name = "txtComments"
		Me.txtComments.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtComments.Size = New System.Drawing.Size(313, 129)
		Me.txtComments.TabIndex = 16
		Me.txtComments.Visible = False
		'
		'txtSysComments
		'
		Me.txtSysComments.AcceptsReturn = True
		Me.txtSysComments.BackColor = System.Drawing.SystemColors.Window
		Me.txtSysComments.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtSysComments.Enabled = False
		Me.txtSysComments.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtSysComments.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtSysComments.Location = New System.Drawing.Point(8, 552)
		Me.txtSysComments.MaxLength = 0
		Me.txtSysComments.Multiline = True
		Me.txtSysComments.Name = "txtSysComments"
		Me.txtSysComments.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtSysComments.Size = New System.Drawing.Size(313, 45)
		Me.txtSysComments.TabIndex = 15
		Me.txtSysComments.Visible = False
		'
		'fraHemisphere
		'
		Me.fraHemisphere.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.fraHemisphere.BackColor = System.Drawing.SystemColors.Control
		Me.fraHemisphere.Controls.Add(Me.optHemisphereN)
		Me.fraHemisphere.Controls.Add(Me.optHemisphereS)
		Me.fraHemisphere.Controls.Add(Me.optHemisphereB)
		Me.fraHemisphere.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.fraHemisphere.ForeColor = System.Drawing.SystemColors.ControlText
		Me.fraHemisphere.Location = New System.Drawing.Point(793, 588)
		Me.fraHemisphere.Name = "fraHemisphere"
		Me.fraHemisphere.Padding = New System.Windows.Forms.Padding(0)
		Me.fraHemisphere.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.fraHemisphere.Size = New System.Drawing.Size(93, 109)
		Me.fraHemisphere.TabIndex = 8
		Me.fraHemisphere.TabStop = False
		Me.fraHemisphere.Tag = "2"
		Me.fraHemisphere.Text = "Hemisphere"
		Me.fraHemisphere.Visible = False
		'
		'pnlMSDGraph
		'
		Me.pnlMSDGraph.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
					Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.pnlMSDGraph.BackColor = System.Drawing.SystemColors.Control
		Me.pnlMSDGraph.Controls.Add(Me.lblMSDTitle)
		Me.pnlMSDGraph.Controls.Add(Me.pctMSDPlot)
		Me.pnlMSDGraph.Controls.Add(Me.Label2)
		Me.pnlMSDGraph.Controls.Add(Me.pctMSDGraph)
		Me.pnlMSDGraph.Cursor = System.Windows.Forms.Cursors.Default
		Me.pnlMSDGraph.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.pnlMSDGraph.ForeColor = System.Drawing.SystemColors.WindowText
		Me.pnlMSDGraph.Location = New System.Drawing.Point(327, 552)
		Me.pnlMSDGraph.Name = "pnlMSDGraph"
		Me.pnlMSDGraph.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.pnlMSDGraph.Size = New System.Drawing.Size(402, 185)
		Me.pnlMSDGraph.TabIndex = 7
		Me.pnlMSDGraph.TabStop = True
		Me.pnlMSDGraph.Visible = False
		'
		'lblMSDTitle
		'
		Me.lblMSDTitle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.lblMSDTitle.BackColor = System.Drawing.SystemColors.Control
		Me.lblMSDTitle.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblMSDTitle.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblMSDTitle.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblMSDTitle.Location = New System.Drawing.Point(40, 11)
		Me.lblMSDTitle.Name = "lblMSDTitle"
		Me.lblMSDTitle.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblMSDTitle.Size = New System.Drawing.Size(350, 14)
		Me.lblMSDTitle.TabIndex = 36
		Me.lblMSDTitle.Text = "Error in Latitude Fit"
		Me.lblMSDTitle.TextAlign = System.Drawing.ContentAlignment.TopCenter
		'
		'Label2
		'
		Me.Label2.AutoSize = True
		Me.Label2.BackColor = System.Drawing.SystemColors.Control
		Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label2.Location = New System.Drawing.Point(819, 0)
		Me.Label2.Name = "Label2"
		Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label2.Size = New System.Drawing.Size(48, 14)
		Me.Label2.TabIndex = 12
		Me.Label2.Text = "Location"
		Me.Label2.TextAlign = System.Drawing.ContentAlignment.TopCenter
		'
		'pctMSDGraph
		'
		Me.pctMSDGraph.Dock = System.Windows.Forms.DockStyle.Fill
		Me.pctMSDGraph.Location = New System.Drawing.Point(0, 0)
		Me.pctMSDGraph.Name = "pctMSDGraph"
		Me.pctMSDGraph.Size = New System.Drawing.Size(402, 185)
		Me.pctMSDGraph.TabIndex = 35
		Me.pctMSDGraph.TabStop = False
		'
		'pnlGraph
		'
		Me.pnlGraph.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.pnlGraph.BackColor = System.Drawing.SystemColors.Control
		Me.pnlGraph.Controls.Add(Me.lblPoint)
		Me.pnlGraph.Controls.Add(Me.pctPlot)
		Me.pnlGraph.Controls.Add(Me.pctGraph)
		Me.pnlGraph.Controls.Add(Me.lblDepth)
		Me.pnlGraph.Controls.Add(Me.Label10)
		Me.pnlGraph.Cursor = System.Windows.Forms.Cursors.Default
		Me.pnlGraph.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.pnlGraph.ForeColor = System.Drawing.SystemColors.ControlText
		Me.pnlGraph.Location = New System.Drawing.Point(12, 28)
		Me.pnlGraph.Name = "pnlGraph"
		Me.pnlGraph.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.pnlGraph.Size = New System.Drawing.Size(751, 349)
		Me.pnlGraph.TabIndex = 0
		Me.pnlGraph.TabStop = True
		Me.pnlGraph.Visible = False
		'
		'lblPoint
		'
		Me.lblPoint.AutoSize = True
		Me.lblPoint.Location = New System.Drawing.Point(85, 34)
		Me.lblPoint.Name = "lblPoint"
		Me.lblPoint.Size = New System.Drawing.Size(0, 14)
		Me.lblPoint.TabIndex = 7
		'
		'pctPlot
		'
		Me.pctPlot.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
					Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.pctPlot.BackColor = System.Drawing.Color.White
		Me.pctPlot.Location = New System.Drawing.Point(59, 28)
		Me.pctPlot.Name = "pctPlot"
		Me.pctPlot.Size = New System.Drawing.Size(634, 279)
		Me.pctPlot.TabIndex = 6
		Me.pctPlot.TabStop = False
		'
		'pctGraph
		'
		Me.pctGraph.Dock = System.Windows.Forms.DockStyle.Fill
		Me.pctGraph.Location = New System.Drawing.Point(0, 0)
		Me.pctGraph.Name = "pctGraph"
		Me.pctGraph.Size = New System.Drawing.Size(751, 349)
		Me.pctGraph.TabIndex = 5
		Me.pctGraph.TabStop = False
		'
		'lblDepth
		'
		Me.lblDepth.AutoSize = True
		Me.lblDepth.BackColor = System.Drawing.SystemColors.Control
		Me.lblDepth.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblDepth.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblDepth.ForeColor = System.Drawing.Color.Blue
		Me.lblDepth.Location = New System.Drawing.Point(736, 0)
		Me.lblDepth.Name = "lblDepth"
		Me.lblDepth.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblDepth.Size = New System.Drawing.Size(35, 14)
		Me.lblDepth.TabIndex = 4
		Me.lblDepth.Text = "Depth"
		Me.lblDepth.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'Label10
		'
		Me.Label10.AutoSize = True
		Me.Label10.BackColor = System.Drawing.SystemColors.Control
		Me.Label10.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label10.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label10.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label10.Location = New System.Drawing.Point(4, 0)
		Me.Label10.Name = "Label10"
		Me.Label10.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label10.Size = New System.Drawing.Size(59, 14)
		Me.Label10.TabIndex = 3
		Me.Label10.Text = "Light Level"
		'
		'lblTermsOfUse
		'
		Me.lblTermsOfUse.AutoSize = True
		Me.lblTermsOfUse.BackColor = System.Drawing.SystemColors.Control
		Me.lblTermsOfUse.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.lblTermsOfUse.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblTermsOfUse.Font = New System.Drawing.Font("Arial", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblTermsOfUse.ForeColor = System.Drawing.SystemColors.WindowText
		Me.lblTermsOfUse.Location = New System.Drawing.Point(122, 116)
		Me.lblTermsOfUse.Name = "lblTermsOfUse"
		Me.lblTermsOfUse.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblTermsOfUse.Size = New System.Drawing.Size(2, 24)
		Me.lblTermsOfUse.TabIndex = 33
		Me.lblTermsOfUse.TextAlign = System.Drawing.ContentAlignment.TopCenter
		'
		'tsAccept
		'
		Me.tsAccept.BackColor = System.Drawing.SystemColors.ButtonShadow
		Me.tsAccept.Dock = System.Windows.Forms.DockStyle.None
		Me.tsAccept.GripMargin = New System.Windows.Forms.Padding(0)
		Me.tsAccept.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
		Me.tsAccept.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbAccept, Me.tsbReject, Me.tsbJunk})
		Me.tsAccept.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
		Me.tsAccept.Location = New System.Drawing.Point(885, 392)
		Me.tsAccept.Name = "tsAccept"
		Me.tsAccept.Size = New System.Drawing.Size(36, 156)
		Me.tsAccept.TabIndex = 33
		Me.tsAccept.Text = "ToolStrip1"
		'
		'tsbAccept
		'
		Me.tsbAccept.BackColor = System.Drawing.SystemColors.ButtonHighlight
		Me.tsbAccept.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
		Me.tsbAccept.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.tsbAccept.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.tsbAccept.Margin = New System.Windows.Forms.Padding(1)
		Me.tsbAccept.Name = "tsbAccept"
		Me.tsbAccept.Size = New System.Drawing.Size(32, 67)
		Me.tsbAccept.Text = "Accepted"
		Me.tsbAccept.TextDirection = System.Windows.Forms.ToolStripTextDirection.Vertical90
		'
		'tsbReject
		'
		Me.tsbReject.BackColor = System.Drawing.SystemColors.ButtonFace
		Me.tsbReject.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
		Me.tsbReject.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.tsbReject.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.tsbReject.Margin = New System.Windows.Forms.Padding(1)
		Me.tsbReject.Name = "tsbReject"
		Me.tsbReject.Size = New System.Drawing.Size(32, 63)
		Me.tsbReject.Text = "Rejected"
		Me.tsbReject.TextDirection = System.Windows.Forms.ToolStripTextDirection.Vertical90
		'
		'tsbJunk
		'
		Me.tsbJunk.BackColor = System.Drawing.SystemColors.ButtonFace
		Me.tsbJunk.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
		Me.tsbJunk.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.tsbJunk.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.tsbJunk.Margin = New System.Windows.Forms.Padding(1)
		Me.tsbJunk.Name = "tsbJunk"
		Me.tsbJunk.Size = New System.Drawing.Size(32, 18)
		Me.tsbJunk.Text = "Junk"
		'
		'flxMessage
		'
		Me.flxMessage.Location = New System.Drawing.Point(8, 392)
		Me.flxMessage.Name = "flxMessage"
		Me.flxMessage.OcxState = CType(resources.GetObject("flxMessage.OcxState"), System.Windows.Forms.AxHost.State)
		Me.flxMessage.Size = New System.Drawing.Size(878, 157)
		Me.flxMessage.TabIndex = 6
		Me.flxMessage.Visible = False
		'
		'frmGPE
		'
		Me.AllowDrop = True
		Me.AutoScaleDimensions = New System.Drawing.SizeF(10.0!, 21.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.ClientSize = New System.Drawing.Size(921, 741)
		Me.Controls.Add(Me.tsAccept)
		Me.Controls.Add(Me.fraControls)
		Me.Controls.Add(Me.txtComments)
		Me.Controls.Add(Me.txtSysComments)
		Me.Controls.Add(Me.fraHemisphere)
		Me.Controls.Add(Me.pnlMSDGraph)
		Me.Controls.Add(Me.pnlGraph)
		Me.Controls.Add(Me.flxMessage)
		Me.Controls.Add(Me.lblTermsOfUse)
		Me.Controls.Add(Me.MainMenu1)
		Me.Controls.Add(Me.fraDAP)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.Font = New System.Drawing.Font("Arial", 13.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.KeyPreview = True
		Me.Location = New System.Drawing.Point(4, 42)
		Me.Name = "frmGPE"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
		Me.Text = "SyneNia Global Position Estimator (OBVATOR-GPE) Version 2"
		CType(Me.pctMSDPlot, System.ComponentModel.ISupportInitialize).EndInit()
		Me.MainMenu1.ResumeLayout(False)
		Me.MainMenu1.PerformLayout()
		Me.fraDAP.ResumeLayout(False)
		Me.fraDAP.PerformLayout()
		Me.fraControls.ResumeLayout(False)
		Me.fraHemisphere.ResumeLayout(False)
		Me.pnlMSDGraph.ResumeLayout(False)
		Me.pnlMSDGraph.PerformLayout()
		CType(Me.pctMSDGraph, System.ComponentModel.ISupportInitialize).EndInit()
		Me.pnlGraph.ResumeLayout(False)
		Me.pnlGraph.PerformLayout()
		CType(Me.pctPlot, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.pctGraph, System.ComponentModel.ISupportInitialize).EndInit()
		Me.tsAccept.ResumeLayout(False)
		Me.tsAccept.PerformLayout()
		CType(Me.flxMessage, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
#End Region 
End Class
