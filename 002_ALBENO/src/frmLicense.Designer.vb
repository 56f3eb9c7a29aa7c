<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmLicense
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
	Public cdPrint As System.Windows.Forms.PrintDialog
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
		Me.cdPrint = New System.Windows.Forms.PrintDialog
		Me.SplitContainer1 = New System.Windows.Forms.SplitContainer
		Me.rtbLicense = New System.Windows.Forms.RichTextBox
		Me.cmdPrint = New System.Windows.Forms.Button
		Me.cmdDecline = New System.Windows.Forms.Button
		Me.cmdAccept = New System.Windows.Forms.Button
		Me.SplitContainer1.Panel1.SuspendLayout()
		Me.SplitContainer1.Panel2.SuspendLayout()
		Me.SplitContainer1.SuspendLayout()
		Me.SuspendLayout()
		'
		'SplitContainer1
		'
		Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
		Me.SplitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
		Me.SplitContainer1.IsSplitterFixed = True
		Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
		Me.SplitContainer1.Name = "SplitContainer1"
		Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
		'
		'SplitContainer1.Panel1
		'
		Me.SplitContainer1.Panel1.Controls.Add(Me.rtbLicense)
		'
		'SplitContainer1.Panel2
		'
		Me.SplitContainer1.Panel2.Controls.Add(Me.cmdPrint)
		Me.SplitContainer1.Panel2.Controls.Add(Me.cmdDecline)
		Me.SplitContainer1.Panel2.Controls.Add(Me.cmdAccept)
		Me.SplitContainer1.Size = New System.Drawing.Size(828, 444)
		Me.SplitContainer1.SplitterDistance = 403
		Me.SplitContainer1.TabIndex = 4
		'
		'rtbLicense
		'
		Me.rtbLicense.Dock = System.Windows.Forms.DockStyle.Fill
		Me.rtbLicense.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.rtbLicense.Location = New System.Drawing.Point(0, 0)
		Me.rtbLicense.Name = "rtbLicense"
		Me.rtbLicense.ReadOnly = True
		Me.rtbLicense.Size = New System.Drawing.Size(828, 403)
		Me.rtbLicense.TabIndex = 1
		Me.rtbLicense.Text = ""
		'
		'cmdPrint
		'
		Me.cmdPrint.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.cmdPrint.BackColor = System.Drawing.SystemColors.Control
		Me.cmdPrint.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdPrint.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdPrint.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdPrint.Location = New System.Drawing.Point(12, 3)
		Me.cmdPrint.Name = "cmdPrint"
		Me.cmdPrint.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdPrint.Size = New System.Drawing.Size(93, 30)
		Me.cmdPrint.TabIndex = 5
		Me.cmdPrint.Text = "Print"
		Me.cmdPrint.UseVisualStyleBackColor = False
		'
		'cmdDecline
		'
		Me.cmdDecline.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cmdDecline.BackColor = System.Drawing.SystemColors.Control
		Me.cmdDecline.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdDecline.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdDecline.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdDecline.Location = New System.Drawing.Point(576, 3)
		Me.cmdDecline.Name = "cmdDecline"
		Me.cmdDecline.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdDecline.Size = New System.Drawing.Size(109, 30)
		Me.cmdDecline.TabIndex = 4
		Me.cmdDecline.Text = "I decline"
		Me.cmdDecline.UseVisualStyleBackColor = False
		'
		'cmdAccept
		'
		Me.cmdAccept.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cmdAccept.BackColor = System.Drawing.SystemColors.Control
		Me.cmdAccept.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdAccept.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdAccept.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdAccept.Location = New System.Drawing.Point(691, 3)
		Me.cmdAccept.Name = "cmdAccept"
		Me.cmdAccept.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdAccept.Size = New System.Drawing.Size(125, 31)
		Me.cmdAccept.TabIndex = 3
		Me.cmdAccept.Text = "I accept"
		Me.cmdAccept.UseVisualStyleBackColor = False
		'
		'frmLicense
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.ClientSize = New System.Drawing.Size(828, 444)
		Me.ControlBox = False
		Me.Controls.Add(Me.SplitContainer1)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Location = New System.Drawing.Point(4, 30)
		Me.Name = "frmLicense"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Text = "License Agreement"
		Me.SplitContainer1.Panel1.ResumeLayout(False)
		Me.SplitContainer1.Panel2.ResumeLayout(False)
		Me.SplitContainer1.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub
	Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
	Public WithEvents rtbLicense As System.Windows.Forms.RichTextBox
	Public WithEvents cmdPrint As System.Windows.Forms.Button
	Public WithEvents cmdDecline As System.Windows.Forms.Button
	Public WithEvents cmdAccept As System.Windows.Forms.Button
#End Region
End Class
