<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmLocation
#Region "Windows Form Designer generated code "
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
	Public WithEvents tabGraph As System.Windows.Forms.TabControl
	Public WithEvents tabLong As System.Windows.Forms.TabPage
	Public WithEvents tabLat As System.Windows.Forms.TabPage
	Public WithEvents tabMap As System.Windows.Forms.TabPage
	Public WithEvents tabLayers As System.Windows.Forms.TabPage
	Public WithEvents pctPlotLong As System.Windows.Forms.PictureBox
	Public WithEvents pctGraphLong As System.Windows.Forms.PictureBox
	Public WithEvents pctPlotLat As System.Windows.Forms.PictureBox
	Public WithEvents pctGraphLat As System.Windows.Forms.PictureBox
	Public WithEvents pctPlotLatLon As System.Windows.Forms.PictureBox
	Public WithEvents pctGraphLatLon As System.Windows.Forms.PictureBox
	Public WithEvents chkArgos As System.Windows.Forms.CheckBox
	Public WithEvents chkKFTrack As System.Windows.Forms.CheckBox
	Public WithEvents chkUKFSST As System.Windows.Forms.CheckBox
	Public WithEvents chkTrackit As System.Windows.Forms.CheckBox
	Public WithEvents chkTrackitSST As System.Windows.Forms.CheckBox
	Public WithEvents cmdAbort As System.Windows.Forms.Button
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.tabGraph = New System.Windows.Forms.TabControl()
		Me.tabLong = New System.Windows.Forms.TabPage()
		Me.tabLat = New System.Windows.Forms.TabPage()
		Me.tabMap = New System.Windows.Forms.TabPage()
		Me.tabLayers = New System.Windows.Forms.TabPage()
		Me.pctPlotLong = New System.Windows.Forms.PictureBox()
		Me.pctGraphLong = New System.Windows.Forms.PictureBox()
		Me.pctPlotLat = New System.Windows.Forms.PictureBox()
		Me.pctGraphLat = New System.Windows.Forms.PictureBox()
		Me.pctPlotLatLon = New System.Windows.Forms.PictureBox()
		Me.pctGraphLatLon = New System.Windows.Forms.PictureBox()
		Me.chkArgos = New System.Windows.Forms.CheckBox()
		Me.chkKFTrack = New System.Windows.Forms.CheckBox()
		Me.chkUKFSST = New System.Windows.Forms.CheckBox()
		Me.chkTrackit = New System.Windows.Forms.CheckBox()
		Me.chkTrackitSST = New System.Windows.Forms.CheckBox()
		Me.cmdAbort = New System.Windows.Forms.Button()
		Me.tabGraph.SuspendLayout()
		Me.SuspendLayout()
		'
		'tabGraph
		'
		Me.tabGraph.Controls.Add(Me.tabLong)
		Me.tabGraph.Controls.Add(Me.tabLat)
		Me.tabGraph.Controls.Add(Me.tabMap)
		Me.tabGraph.Controls.Add(Me.tabLayers)
		Me.tabGraph.Dock = System.Windows.Forms.DockStyle.Fill
		Me.tabGraph.Location = New System.Drawing.Point(0, 0)
		Me.tabGraph.Name = "tabGraph"
		Me.tabGraph.SelectedIndex = 0
		Me.tabGraph.Size = New System.Drawing.Size(620, 520)
		Me.tabGraph.TabIndex = 0
		'
		'tabLong
		'
		Me.tabLong.Controls.Add(Me.pctPlotLong)
		Me.tabLong.Controls.Add(Me.pctGraphLong)
		Me.tabLong.Location = New System.Drawing.Point(4, 22)
		Me.tabLong.Name = "tabLong"
		Me.tabLong.Size = New System.Drawing.Size(612, 494)
		Me.tabLong.TabIndex = 0
		Me.tabLong.Text = "Longitude"
		'
		'tabLat
		'
		Me.tabLat.Controls.Add(Me.pctPlotLat)
		Me.tabLat.Controls.Add(Me.pctGraphLat)
		Me.tabLat.Location = New System.Drawing.Point(4, 22)
		Me.tabLat.Name = "tabLat"
		Me.tabLat.Size = New System.Drawing.Size(612, 494)
		Me.tabLat.TabIndex = 1
		Me.tabLat.Text = "Latitude"
		'
		'tabMap
		'
		Me.tabMap.Controls.Add(Me.pctPlotLatLon)
		Me.tabMap.Controls.Add(Me.pctGraphLatLon)
		Me.tabMap.Location = New System.Drawing.Point(4, 22)
		Me.tabMap.Name = "tabMap"
		Me.tabMap.Size = New System.Drawing.Size(612, 494)
		Me.tabMap.TabIndex = 2
		Me.tabMap.Text = "Map"
		'
		'tabLayers
		'
		Me.tabLayers.Controls.Add(Me.chkArgos)
		Me.tabLayers.Controls.Add(Me.chkKFTrack)
		Me.tabLayers.Controls.Add(Me.chkUKFSST)
		Me.tabLayers.Controls.Add(Me.chkTrackit)
		Me.tabLayers.Controls.Add(Me.chkTrackitSST)
		Me.tabLayers.Location = New System.Drawing.Point(4, 22)
		Me.tabLayers.Name = "tabLayers"
		Me.tabLayers.Size = New System.Drawing.Size(612, 494)
		Me.tabLayers.TabIndex = 3
		Me.tabLayers.Text = "Layers"
		'
		'pctPlotLong
		'
		Me.pctPlotLong.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
					Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.pctPlotLong.BackColor = System.Drawing.Color.DarkGray
		Me.pctPlotLong.Location = New System.Drawing.Point(72, 12)
		Me.pctPlotLong.Name = "pctPlotLong"
		Me.pctPlotLong.Size = New System.Drawing.Size(520, 432)
		Me.pctPlotLong.TabIndex = 1
		Me.pctPlotLong.TabStop = False
		'
		'pctGraphLong
		'
		Me.pctGraphLong.Dock = System.Windows.Forms.DockStyle.Fill
		Me.pctGraphLong.Location = New System.Drawing.Point(0, 0)
		Me.pctGraphLong.Name = "pctGraphLong"
		Me.pctGraphLong.Size = New System.Drawing.Size(612, 494)
		Me.pctGraphLong.TabIndex = 0
		Me.pctGraphLong.TabStop = False
		'
		'pctPlotLat
		'
		Me.pctPlotLat.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
					Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.pctPlotLat.BackColor = System.Drawing.Color.DarkGray
		Me.pctPlotLat.Location = New System.Drawing.Point(72, 12)
		Me.pctPlotLat.Name = "pctPlotLat"
		Me.pctPlotLat.Size = New System.Drawing.Size(520, 432)
		Me.pctPlotLat.TabIndex = 1
		Me.pctPlotLat.TabStop = False
		'
		'pctGraphLat
		'
		Me.pctGraphLat.Dock = System.Windows.Forms.DockStyle.Fill
		Me.pctGraphLat.Location = New System.Drawing.Point(0, 0)
		Me.pctGraphLat.Name = "pctGraphLat"
		Me.pctGraphLat.Size = New System.Drawing.Size(612, 494)
		Me.pctGraphLat.TabIndex = 0
		Me.pctGraphLat.TabStop = False
		'
		'pctPlotLatLon
		'
		Me.pctPlotLatLon.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
					Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.pctPlotLatLon.BackColor = System.Drawing.Color.Aqua
		Me.pctPlotLatLon.Location = New System.Drawing.Point(72, 12)
		Me.pctPlotLatLon.Name = "pctPlotLatLon"
		Me.pctPlotLatLon.Size = New System.Drawing.Size(520, 432)
		Me.pctPlotLatLon.TabIndex = 1
		Me.pctPlotLatLon.TabStop = False
		'
		'pctGraphLatLon
		'
		Me.pctGraphLatLon.Dock = System.Windows.Forms.DockStyle.Fill
		Me.pctGraphLatLon.Location = New System.Drawing.Point(0, 0)
		Me.pctGraphLatLon.Name = "pctGraphLatLon"
		Me.pctGraphLatLon.Size = New System.Drawing.Size(612, 494)
		Me.pctGraphLatLon.TabIndex = 0
		Me.pctGraphLatLon.TabStop = False
		'
		'chkArgos
		'
		Me.chkArgos.Enabled = False
		Me.chkArgos.Location = New System.Drawing.Point(20, 20)
		Me.chkArgos.Name = "chkArgos"
		Me.chkArgos.Size = New System.Drawing.Size(260, 22)
		Me.chkArgos.TabIndex = 0
		Me.chkArgos.Text = "Imported Argos track"
		'
		'chkKFTrack
		'
		Me.chkKFTrack.Enabled = False
		Me.chkKFTrack.Location = New System.Drawing.Point(20, 48)
		Me.chkKFTrack.Name = "chkKFTrack"
		Me.chkKFTrack.Size = New System.Drawing.Size(260, 22)
		Me.chkKFTrack.TabIndex = 1
		Me.chkKFTrack.Text = "KFTrack"
		'
		'chkUKFSST
		'
		Me.chkUKFSST.Enabled = False
		Me.chkUKFSST.Location = New System.Drawing.Point(20, 76)
		Me.chkUKFSST.Name = "chkUKFSST"
		Me.chkUKFSST.Size = New System.Drawing.Size(260, 22)
		Me.chkUKFSST.TabIndex = 2
		Me.chkUKFSST.Text = "UKFSST"
		'
		'chkTrackit
		'
		Me.chkTrackit.Enabled = False
		Me.chkTrackit.Location = New System.Drawing.Point(20, 104)
		Me.chkTrackit.Name = "chkTrackit"
		Me.chkTrackit.Size = New System.Drawing.Size(260, 22)
		Me.chkTrackit.TabIndex = 3
		Me.chkTrackit.Text = "Trackit"
		'
		'chkTrackitSST
		'
		Me.chkTrackitSST.Enabled = False
		Me.chkTrackitSST.Location = New System.Drawing.Point(20, 132)
		Me.chkTrackitSST.Name = "chkTrackitSST"
		Me.chkTrackitSST.Size = New System.Drawing.Size(260, 22)
		Me.chkTrackitSST.TabIndex = 4
		Me.chkTrackitSST.Text = "Trackit with SST"
		'
		'cmdAbort
		'
		Me.cmdAbort.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cmdAbort.Location = New System.Drawing.Point(540, 0)
		Me.cmdAbort.Name = "cmdAbort"
		Me.cmdAbort.Size = New System.Drawing.Size(75, 21)
		Me.cmdAbort.TabIndex = 1
		Me.cmdAbort.Text = "Abort"
		Me.cmdAbort.Visible = False
		'
		'frmLocation
		'
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
		Me.ClientSize = New System.Drawing.Size(620, 520)
		Me.Controls.Add(Me.cmdAbort)
		Me.Controls.Add(Me.tabGraph)
		Me.Name = "frmLocation"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
		Me.Location = New System.Drawing.Point(640, 0)
		Me.Text = "Locations"
		Me.tabGraph.ResumeLayout(False)
		Me.ResumeLayout(False)
	End Sub
#End Region
End Class
