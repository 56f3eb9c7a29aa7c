<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Friend Class frmDeployRecover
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
	Public WithEvents fraDeploy As System.Windows.Forms.GroupBox
	Public WithEvents dtpDeployDate As System.Windows.Forms.DateTimePicker
	Public WithEvents txtDeployError As System.Windows.Forms.TextBox
	Public WithEvents txtDeployLat As System.Windows.Forms.TextBox
	Public WithEvents txtDeployLon As System.Windows.Forms.TextBox
	Public WithEvents fraPopup As System.Windows.Forms.GroupBox
	Public WithEvents dtpPopupDate As System.Windows.Forms.DateTimePicker
	Public WithEvents txtPopupError As System.Windows.Forms.TextBox
	Public WithEvents txtPopupLat As System.Windows.Forms.TextBox
	Public WithEvents txtPopupLon As System.Windows.Forms.TextBox
	Public WithEvents chkUse360long As System.Windows.Forms.CheckBox
	Public WithEvents cmdOK As System.Windows.Forms.Button
	Public WithEvents cmdCancel As System.Windows.Forms.Button
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Me.fraDeploy = New System.Windows.Forms.GroupBox
		Me.dtpDeployDate = New System.Windows.Forms.DateTimePicker
		Me.txtDeployError = New System.Windows.Forms.TextBox
		Me.txtDeployLat = New System.Windows.Forms.TextBox
		Me.txtDeployLon = New System.Windows.Forms.TextBox
		Me.fraPopup = New System.Windows.Forms.GroupBox
		Me.dtpPopupDate = New System.Windows.Forms.DateTimePicker
		Me.txtPopupError = New System.Windows.Forms.TextBox
		Me.txtPopupLat = New System.Windows.Forms.TextBox
		Me.txtPopupLon = New System.Windows.Forms.TextBox
		Me.chkUse360long = New System.Windows.Forms.CheckBox
		Me.cmdOK = New System.Windows.Forms.Button
		Me.cmdCancel = New System.Windows.Forms.Button
		Me.SuspendLayout()
		'
		'fraDeploy, fraPopup: date and time, time error (seconds), latitude and longitude (degrees,
		'negative south and west; empty when unknown). Dates and errors come from the tag and are
		'enabled only when the caller asks for them.
		'
		LayoutEndPoint(Me.fraDeploy, "Deploy", 8, Me.dtpDeployDate, Me.txtDeployError, Me.txtDeployLat, Me.txtDeployLon)
		LayoutEndPoint(Me.fraPopup, "Pop-up / Recovery", 128, Me.dtpPopupDate, Me.txtPopupError, Me.txtPopupLat, Me.txtPopupLon)
		'
		'chkUse360long
		'
		Me.chkUse360long.Text = "Show longitudes from 0 to 360"
		Me.chkUse360long.Location = New System.Drawing.Point(12, 250)
		Me.chkUse360long.Size = New System.Drawing.Size(250, 20)
		Me.chkUse360long.Name = "chkUse360long"
		'
		'cmdOK
		'
		Me.cmdOK.Text = "OK"
		Me.cmdOK.Location = New System.Drawing.Point(160, 280)
		Me.cmdOK.Size = New System.Drawing.Size(81, 28)
		Me.cmdOK.Name = "cmdOK"
		'
		'cmdCancel
		'
		Me.cmdCancel.Text = "Cancel"
		Me.cmdCancel.Location = New System.Drawing.Point(250, 280)
		Me.cmdCancel.Size = New System.Drawing.Size(81, 28)
		Me.cmdCancel.Name = "cmdCancel"
		'
		'frmDeployRecover
		'
		Me.AcceptButton = Me.cmdOK
		Me.CancelButton = Me.cmdCancel
		Me.ClientSize = New System.Drawing.Size(344, 318)
		Me.Controls.Add(Me.fraDeploy)
		Me.Controls.Add(Me.fraPopup)
		Me.Controls.Add(Me.chkUse360long)
		Me.Controls.Add(Me.cmdOK)
		Me.Controls.Add(Me.cmdCancel)
		Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "Deploy and Pop-up Information"
		Me.Name = "frmDeployRecover"
		Me.ResumeLayout(False)
	End Sub
	Private Sub LayoutEndPoint(ByVal fra As GroupBox, ByVal title As String, ByVal top As Integer, ByVal dtp As DateTimePicker, ByVal txtError As TextBox, ByVal txtLat As TextBox, ByVal txtLon As TextBox)
		Dim captions() As String = {"Date and time", "Time error (s)", "Latitude", "Longitude"}
		Dim boxes() As Control = {dtp, txtError, txtLat, txtLon}
		fra.Text = title
		fra.Location = New System.Drawing.Point(8, top)
		fra.Size = New System.Drawing.Size(328, 112)
		For i As Integer = 0 To 3
			Dim lbl As New Label
			lbl.Text = captions(i)
			lbl.Location = New System.Drawing.Point(10, 20 + i * 22)
			lbl.Size = New System.Drawing.Size(110, 18)
			boxes(i).Location = New System.Drawing.Point(125, 18 + i * 22)
			boxes(i).Size = New System.Drawing.Size(190, 20)
			fra.Controls.Add(lbl)
			fra.Controls.Add(boxes(i))
		Next
		dtp.Format = DateTimePickerFormat.Custom
		dtp.CustomFormat = "dd-MMM-yyyy HH:mm:ss"
		dtp.Enabled = False
		txtError.Enabled = False
	End Sub
#End Region
End Class
