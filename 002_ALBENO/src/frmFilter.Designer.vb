<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFilter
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
        Me.udLatMSD = New System.Windows.Forms.NumericUpDown()
        Me.udLatU = New System.Windows.Forms.NumericUpDown()
        Me.udDeltaCC = New System.Windows.Forms.NumericUpDown()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.chkLatMSD = New System.Windows.Forms.CheckBox()
        Me.chkLatU = New System.Windows.Forms.CheckBox()
        Me.chkDeltaCC = New System.Windows.Forms.CheckBox()
        Me.lblLatMSD = New System.Windows.Forms.Label()
        Me.lblLatU = New System.Windows.Forms.Label()
        Me.lblDeltaCC = New System.Windows.Forms.Label()
        CType(Me.udLatMSD, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.udLatU, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.udDeltaCC, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(498, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "These parameters are used to automatically move locations between the Accepted an" & _
            "d Rejected folders"
        '
        'udLatMSD
        '
        Me.udLatMSD.AutoSize = True
        Me.udLatMSD.DecimalPlaces = 1
        Me.udLatMSD.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.udLatMSD.Location = New System.Drawing.Point(195, 38)
        Me.udLatMSD.Maximum = New Decimal(New Integer() {20, 0, 0, 0})
        Me.udLatMSD.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.udLatMSD.Name = "udLatMSD"
        Me.udLatMSD.Size = New System.Drawing.Size(49, 20)
        Me.udLatMSD.TabIndex = 4
        Me.udLatMSD.Value = New Decimal(New Integer() {5, 0, 0, 0})
        '
        'udLatU
        '
        Me.udLatU.AutoSize = True
        Me.udLatU.Location = New System.Drawing.Point(228, 72)
        Me.udLatU.Minimum = New Decimal(New Integer() {5, 0, 0, 0})
        Me.udLatU.Name = "udLatU"
        Me.udLatU.Size = New System.Drawing.Size(54, 20)
        Me.udLatU.TabIndex = 5
        Me.udLatU.Value = New Decimal(New Integer() {20, 0, 0, 0})
        '
        'udDeltaCC
        '
        Me.udDeltaCC.AutoSize = True
        Me.udDeltaCC.Increment = New Decimal(New Integer() {5, 0, 0, 0})
        Me.udDeltaCC.Location = New System.Drawing.Point(411, 106)
        Me.udDeltaCC.Minimum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.udDeltaCC.Name = "udDeltaCC"
        Me.udDeltaCC.Size = New System.Drawing.Size(64, 20)
        Me.udDeltaCC.TabIndex = 6
        Me.udDeltaCC.Value = New Decimal(New Integer() {50, 0, 0, 0})
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(469, 180)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 7
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(388, 180)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 8
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'chkLatMSD
        '
        Me.chkLatMSD.AutoSize = True
        Me.chkLatMSD.Checked = True
        Me.chkLatMSD.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkLatMSD.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkLatMSD.Location = New System.Drawing.Point(12, 40)
        Me.chkLatMSD.Name = "chkLatMSD"
        Me.chkLatMSD.Size = New System.Drawing.Size(177, 18)
        Me.chkLatMSD.TabIndex = 9
        Me.chkLatMSD.Text = "Latitude MSD must be less than"
        Me.chkLatMSD.UseVisualStyleBackColor = True
        '
        'chkLatU
        '
        Me.chkLatU.AutoSize = True
        Me.chkLatU.Checked = True
        Me.chkLatU.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkLatU.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkLatU.Location = New System.Drawing.Point(12, 73)
        Me.chkLatU.Name = "chkLatU"
        Me.chkLatU.Size = New System.Drawing.Size(210, 18)
        Me.chkLatU.TabIndex = 10
        Me.chkLatU.Text = "Latitude Uncertainty must be less than"
        Me.chkLatU.UseVisualStyleBackColor = True
        '
        'chkDeltaCC
        '
        Me.chkDeltaCC.AutoSize = True
        Me.chkDeltaCC.Checked = True
        Me.chkDeltaCC.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkDeltaCC.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkDeltaCC.Location = New System.Drawing.Point(12, 106)
        Me.chkDeltaCC.Name = "chkDeltaCC"
        Me.chkDeltaCC.Size = New System.Drawing.Size(392, 18)
        Me.chkDeltaCC.TabIndex = 11
        Me.chkDeltaCC.Text = "Differential Cloud-Cover between Dawn and Dusk curves must be less than"
        Me.chkDeltaCC.UseVisualStyleBackColor = True
        '
        'lblLatMSD
        '
        Me.lblLatMSD.AutoSize = True
        Me.lblLatMSD.Location = New System.Drawing.Point(250, 40)
        Me.lblLatMSD.Name = "lblLatMSD"
        Me.lblLatMSD.Size = New System.Drawing.Size(39, 13)
        Me.lblLatMSD.TabIndex = 12
        Me.lblLatMSD.Text = "Label2"
        '
        'lblLatU
        '
        Me.lblLatU.AutoSize = True
        Me.lblLatU.Location = New System.Drawing.Point(288, 74)
        Me.lblLatU.Name = "lblLatU"
        Me.lblLatU.Size = New System.Drawing.Size(39, 13)
        Me.lblLatU.TabIndex = 13
        Me.lblLatU.Text = "Label3"
        '
        'lblDeltaCC
        '
        Me.lblDeltaCC.AutoSize = True
        Me.lblDeltaCC.Location = New System.Drawing.Point(55, 126)
        Me.lblDeltaCC.Name = "lblDeltaCC"
        Me.lblDeltaCC.Size = New System.Drawing.Size(39, 13)
        Me.lblDeltaCC.TabIndex = 14
        Me.lblDeltaCC.Text = "Label4"
        '
        'frmFilter
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(556, 215)
        Me.Controls.Add(Me.lblDeltaCC)
        Me.Controls.Add(Me.lblLatU)
        Me.Controls.Add(Me.lblLatMSD)
        Me.Controls.Add(Me.chkDeltaCC)
        Me.Controls.Add(Me.chkLatU)
        Me.Controls.Add(Me.chkLatMSD)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.udDeltaCC)
        Me.Controls.Add(Me.udLatU)
        Me.Controls.Add(Me.udLatMSD)
        Me.Controls.Add(Me.Label1)
        Me.Name = "frmFilter"
        Me.Text = "Modify Filter Parameters"
        CType(Me.udLatMSD, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.udLatU, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.udDeltaCC, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents udLatMSD As System.Windows.Forms.NumericUpDown
    Friend WithEvents udLatU As System.Windows.Forms.NumericUpDown
    Friend WithEvents udDeltaCC As System.Windows.Forms.NumericUpDown
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents chkLatMSD As System.Windows.Forms.CheckBox
    Friend WithEvents chkLatU As System.Windows.Forms.CheckBox
    Friend WithEvents chkDeltaCC As System.Windows.Forms.CheckBox
    Friend WithEvents lblLatMSD As System.Windows.Forms.Label
    Friend WithEvents lblLatU As System.Windows.Forms.Label
    Friend WithEvents lblDeltaCC As System.Windows.Forms.Label
End Class
