<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmManCal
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
	Public WithEvents cmdTest As System.Windows.Forms.Button
	Public WithEvents cmdCancel As System.Windows.Forms.Button
	Public WithEvents cmdApply As System.Windows.Forms.Button
	Public WithEvents lblCoefH As System.Windows.Forms.Label
	Public WithEvents lblCoefS As System.Windows.Forms.Label
	Public WithEvents lblCoefO As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdTest = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdApply = New System.Windows.Forms.Button()
        Me.lblCoefH = New System.Windows.Forms.Label()
        Me.lblCoefS = New System.Windows.Forms.Label()
        Me.lblCoefO = New System.Windows.Forms.Label()
        Me.udCoef0 = New System.Windows.Forms.NumericUpDown()
        Me.udCoef1 = New System.Windows.Forms.NumericUpDown()
        Me.udCoef2 = New System.Windows.Forms.NumericUpDown()
        Me.cmdDefault = New System.Windows.Forms.Button()
        CType(Me.udCoef0, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.udCoef1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.udCoef2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdTest
        '
        Me.cmdTest.BackColor = System.Drawing.SystemColors.Control
        Me.cmdTest.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdTest.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdTest.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdTest.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdTest.Location = New System.Drawing.Point(123, 119)
        Me.cmdTest.Name = "cmdTest"
        Me.cmdTest.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdTest.Size = New System.Drawing.Size(66, 37)
        Me.cmdTest.TabIndex = 14
        Me.cmdTest.Text = "Test"
        Me.cmdTest.UseVisualStyleBackColor = False
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(195, 119)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(66, 37)
        Me.cmdCancel.TabIndex = 1
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'cmdApply
        '
        Me.cmdApply.BackColor = System.Drawing.SystemColors.Control
        Me.cmdApply.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdApply.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdApply.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdApply.Location = New System.Drawing.Point(267, 119)
        Me.cmdApply.Name = "cmdApply"
        Me.cmdApply.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdApply.Size = New System.Drawing.Size(66, 37)
        Me.cmdApply.TabIndex = 0
        Me.cmdApply.Text = "Apply"
        Me.cmdApply.UseVisualStyleBackColor = False
        '
        'lblCoefH
        '
        Me.lblCoefH.BackColor = System.Drawing.SystemColors.Control
        Me.lblCoefH.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblCoefH.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCoefH.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblCoefH.Location = New System.Drawing.Point(12, 76)
        Me.lblCoefH.Name = "lblCoefH"
        Me.lblCoefH.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblCoefH.Size = New System.Drawing.Size(185, 21)
        Me.lblCoefH.TabIndex = 10
        Me.lblCoefH.Text = "Height = "
        '
        'lblCoefS
        '
        Me.lblCoefS.BackColor = System.Drawing.SystemColors.Control
        Me.lblCoefS.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblCoefS.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCoefS.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblCoefS.Location = New System.Drawing.Point(12, 48)
        Me.lblCoefS.Name = "lblCoefS"
        Me.lblCoefS.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblCoefS.Size = New System.Drawing.Size(185, 21)
        Me.lblCoefS.TabIndex = 6
        Me.lblCoefS.Text = "Slope = "
        '
        'lblCoefO
        '
        Me.lblCoefO.BackColor = System.Drawing.SystemColors.Control
        Me.lblCoefO.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblCoefO.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCoefO.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblCoefO.Location = New System.Drawing.Point(12, 20)
        Me.lblCoefO.Name = "lblCoefO"
        Me.lblCoefO.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblCoefO.Size = New System.Drawing.Size(185, 21)
        Me.lblCoefO.TabIndex = 2
        Me.lblCoefO.Text = "Offset = "
        '
        'udCoef0
        '
        Me.udCoef0.DecimalPlaces = 1
        Me.udCoef0.Increment = New Decimal(New Integer() {2, 0, 0, 65536})
        Me.udCoef0.Location = New System.Drawing.Point(218, 19)
        Me.udCoef0.Maximum = New Decimal(New Integer() {110, 0, 0, 0})
        Me.udCoef0.Minimum = New Decimal(New Integer() {90, 0, 0, 0})
        Me.udCoef0.Name = "udCoef0"
        Me.udCoef0.Size = New System.Drawing.Size(115, 20)
        Me.udCoef0.TabIndex = 15
        Me.udCoef0.Value = New Decimal(New Integer() {90, 0, 0, 0})
        '
        'udCoef1
        '
        Me.udCoef1.DecimalPlaces = 2
        Me.udCoef1.Increment = New Decimal(New Integer() {1, 0, 0, 131072})
        Me.udCoef1.Location = New System.Drawing.Point(218, 46)
        Me.udCoef1.Maximum = New Decimal(New Integer() {400, 0, 0, 196608})
        Me.udCoef1.Minimum = New Decimal(New Integer() {200, 0, 0, 196608})
        Me.udCoef1.Name = "udCoef1"
        Me.udCoef1.Size = New System.Drawing.Size(115, 20)
        Me.udCoef1.TabIndex = 16
        Me.udCoef1.Value = New Decimal(New Integer() {29, 0, 0, 131072})
        '
        'udCoef2
        '
        Me.udCoef2.Increment = New Decimal(New Integer() {5, 0, 0, 0})
        Me.udCoef2.Location = New System.Drawing.Point(218, 74)
        Me.udCoef2.Maximum = New Decimal(New Integer() {300, 0, 0, 0})
        Me.udCoef2.Name = "udCoef2"
        Me.udCoef2.Size = New System.Drawing.Size(115, 20)
        Me.udCoef2.TabIndex = 17
        '
        'cmdDefault
        '
        Me.cmdDefault.BackColor = System.Drawing.SystemColors.Control
        Me.cmdDefault.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdDefault.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdDefault.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdDefault.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdDefault.Location = New System.Drawing.Point(51, 119)
        Me.cmdDefault.Name = "cmdDefault"
        Me.cmdDefault.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdDefault.Size = New System.Drawing.Size(66, 37)
        Me.cmdDefault.TabIndex = 18
        Me.cmdDefault.Text = "Default"
        Me.cmdDefault.UseVisualStyleBackColor = False
        '
        'frmManCal
        '
        Me.AcceptButton = Me.cmdApply
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdTest
        Me.ClientSize = New System.Drawing.Size(361, 182)
        Me.Controls.Add(Me.cmdDefault)
        Me.Controls.Add(Me.udCoef2)
        Me.Controls.Add(Me.udCoef1)
        Me.Controls.Add(Me.udCoef0)
        Me.Controls.Add(Me.cmdTest)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdApply)
        Me.Controls.Add(Me.lblCoefH)
        Me.Controls.Add(Me.lblCoefS)
        Me.Controls.Add(Me.lblCoefO)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Location = New System.Drawing.Point(4, 30)
        Me.Name = "frmManCal"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Text = "Manaul Adjustment of Calibration"
        CType(Me.udCoef0, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.udCoef1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.udCoef2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents udCoef0 As System.Windows.Forms.NumericUpDown
    Friend WithEvents udCoef1 As System.Windows.Forms.NumericUpDown
    Friend WithEvents udCoef2 As System.Windows.Forms.NumericUpDown
    Public WithEvents cmdDefault As System.Windows.Forms.Button
#End Region
End Class
