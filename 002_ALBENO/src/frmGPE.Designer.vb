Partial Class frmGPE
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	Public WithEvents mnuManualCalibration As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mnuLatLon As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mnuLLParameters As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mnuFileInfo As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mnuLong360 As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mnuSettings As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mnuAbout As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mnuLicense As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mnuHelp As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents MainMenu1 As System.Windows.Forms.MenuStrip
	Public WithEvents cmdCancelDAP As System.Windows.Forms.Button
	Public WithEvents cmdProcessDAP As System.Windows.Forms.Button
	Public WithEvents cboIDs As System.Windows.Forms.ComboBox
	Public WithEvents pbProcessed As System.Windows.Forms.ProgressBar
	Public WithEvents lblCaption As System.Windows.Forms.Label
	Public WithEvents _Label1_0 As System.Windows.Forms.Label
	Public WithEvents fraDAP As System.Windows.Forms.GroupBox
	Public WithEvents cmdUpdateAxes As System.Windows.Forms.Button
	Public WithEvents cmdPrevious As System.Windows.Forms.Button
	Public WithEvents cmdNext As System.Windows.Forms.Button
	Public WithEvents cmdFirst As System.Windows.Forms.Button
	Public WithEvents cmdLast As System.Windows.Forms.Button
	Public WithEvents cmdRedo As System.Windows.Forms.Button
	Public WithEvents cmdAcceptMessage As System.Windows.Forms.Button
	Public WithEvents cmdRejectMessage As System.Windows.Forms.Button
	Public WithEvents fraControls As System.Windows.Forms.Panel
	Public WithEvents txtComments As System.Windows.Forms.TextBox
	Public WithEvents txtSysComments As System.Windows.Forms.TextBox
	Public WithEvents optHemisphereN As System.Windows.Forms.RadioButton
	Public WithEvents optHemisphereS As System.Windows.Forms.RadioButton
	Public WithEvents optHemisphereB As System.Windows.Forms.RadioButton
	Public WithEvents fraHemisphere As System.Windows.Forms.GroupBox
	Public WithEvents pctMSDPlot As System.Windows.Forms.PictureBox
	Public WithEvents Label2 As System.Windows.Forms.Label
	Public WithEvents pnlMSDGraph As System.Windows.Forms.Panel
	Public WithEvents lblDepth As System.Windows.Forms.Label
	Public WithEvents Label10 As System.Windows.Forms.Label
	Public WithEvents pnlGraph As System.Windows.Forms.Panel
	Public WithEvents flxMessage As AxMSFlexGridLib.AxMSFlexGrid
	Public WithEvents lblTermsOfUse As System.Windows.Forms.Label
#End Region 
End Class
