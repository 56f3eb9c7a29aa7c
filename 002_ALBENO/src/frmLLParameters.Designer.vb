<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Friend Class frmLLParameters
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
	Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Public WithEvents chkNotAuto As System.Windows.Forms.CheckBox
    Public WithEvents updMinLL As System.Windows.Forms.Label
    Public WithEvents txtMinLL As System.Windows.Forms.TextBox
    Public WithEvents lblLowLL As System.Windows.Forms.Label
    Public WithEvents Label1 As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmLLParameters))
        Me.components = New System.ComponentModel.Container()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdOK = New System.Windows.Forms.Button
        Me.chkNotAuto = New System.Windows.Forms.CheckBox
        Me.updMinLL = New System.Windows.Forms.Label
        Me.txtMinLL = New System.Windows.Forms.TextBox
        Me.lblLowLL = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'ToolTip1
        '
        Me.ToolTip1.Active = True
        '
        'frmLLParameters
        '
        Me.Text = "Light Level Parameters"
        Me.ClientSize = New System.Drawing.Size(279, 159)
        Me.Location = New System.Drawing.Point(4, 23)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.WindowsDefaultLocation
        Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.ControlBox = True
        Me.Enabled = True
        Me.KeyPreview = False
        Me.MaximizeBox = True
        Me.MinimizeBox = True
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = True
        Me.HelpButton = False
        Me.WindowState = System.Windows.Forms.FormWindowState.Normal
        Me.Name = "frmLLParameters"
        '
        'cmdCancel
        '
        Me.cmdCancel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CancelButton = Me.cmdCancel
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.Size = New System.Drawing.Size(81, 33)
        Me.cmdCancel.Location = New System.Drawing.Point(172, 112)
        Me.cmdCancel.TabIndex = 5
        Me.cmdCancel.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.CausesValidation = True
        Me.cmdCancel.Enabled = True
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.TabStop = True
        Me.cmdCancel.Name = "cmdCancel"
        '
        'cmdOK
        '
        Me.cmdOK.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.cmdOK.Text = "OK"
        Me.cmdOK.Size = New System.Drawing.Size(81, 33)
        Me.cmdOK.Location = New System.Drawing.Point(44, 112)
        Me.cmdOK.TabIndex = 4
        Me.cmdOK.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.CausesValidation = True
        Me.cmdOK.Enabled = True
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.TabStop = True
        Me.cmdOK.Name = "cmdOK"
        '
        'chkNotAuto
        '
        Me.chkNotAuto.Text = "Overwrite Default Light-Level Parameters"
        Me.chkNotAuto.Size = New System.Drawing.Size(245, 17)
        Me.chkNotAuto.Location = New System.Drawing.Point(20, 44)
        Me.chkNotAuto.TabIndex = 3
        Me.chkNotAuto.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkNotAuto.CheckAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.chkNotAuto.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.chkNotAuto.BackColor = System.Drawing.SystemColors.Control
        Me.chkNotAuto.CausesValidation = True
        Me.chkNotAuto.Enabled = True
        Me.chkNotAuto.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkNotAuto.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkNotAuto.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkNotAuto.Appearance = System.Windows.Forms.Appearance.Normal
        Me.chkNotAuto.TabStop = True
        Me.chkNotAuto.CheckState = System.Windows.Forms.CheckState.Unchecked
        Me.chkNotAuto.Visible = True
        Me.chkNotAuto.Name = "chkNotAuto"
        '
        'updMinLL
        '
        Me.updMinLL.Size = New System.Drawing.Size(16, 21)
        Me.updMinLL.Location = New System.Drawing.Point(213, 72)
        Me.updMinLL.TabIndex = 2
        Me.updMinLL.Text = "updMinLL"
        Me.updMinLL.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.updMinLL.BackColor = System.Drawing.Color.Red
        Me.updMinLL.Name = "updMinLL"
        '
        'txtMinLL
        '
        Me.txtMinLL.AutoSize = False
        Me.txtMinLL.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtMinLL.Size = New System.Drawing.Size(33, 21)
        Me.txtMinLL.Location = New System.Drawing.Point(180, 72)
        Me.txtMinLL.TabIndex = 1
        Me.txtMinLL.Text = "50"
        Me.txtMinLL.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtMinLL.AcceptsReturn = True
        Me.txtMinLL.BackColor = System.Drawing.SystemColors.Window
        Me.txtMinLL.CausesValidation = True
        Me.txtMinLL.Enabled = True
        Me.txtMinLL.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtMinLL.HideSelection = True
        Me.txtMinLL.ReadOnly = False
        Me.txtMinLL.Maxlength = 0
        Me.txtMinLL.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtMinLL.MultiLine = False
        Me.txtMinLL.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtMinLL.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.txtMinLL.TabStop = True
        Me.txtMinLL.Visible = True
        Me.txtMinLL.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.txtMinLL.Name = "txtMinLL"
        '
        'lblLowLL
        '
        Me.lblLowLL.Text = "Minimum Accepted Light Level = xx"
        Me.lblLowLL.Size = New System.Drawing.Size(217, 17)
        Me.lblLowLL.Location = New System.Drawing.Point(20, 16)
        Me.lblLowLL.TabIndex = 6
        Me.lblLowLL.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLowLL.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me.lblLowLL.BackColor = System.Drawing.SystemColors.Control
        Me.lblLowLL.Enabled = True
        Me.lblLowLL.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblLowLL.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblLowLL.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblLowLL.UseMnemonic = True
        Me.lblLowLL.Visible = True
        Me.lblLowLL.AutoSize = False
        Me.lblLowLL.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lblLowLL.Name = "lblLowLL"
        '
        'Label1
        '
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.Label1.Text = "Midnight Light Level"
        Me.Label1.Size = New System.Drawing.Size(97, 13)
        Me.Label1.Location = New System.Drawing.Point(72, 76)
        Me.Label1.TabIndex = 0
        Me.Label1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Enabled = True
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.UseMnemonic = True
        Me.Label1.Visible = True
        Me.Label1.AutoSize = False
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Label1.Name = "Label1"
        '
        'frmLLParameters
        '
        Me.Controls.Add(cmdCancel)
        Me.Controls.Add(cmdOK)
        Me.Controls.Add(chkNotAuto)
        Me.Controls.Add(updMinLL)
        Me.Controls.Add(txtMinLL)
        Me.Controls.Add(lblLowLL)
        Me.Controls.Add(Label1)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region
End Class
