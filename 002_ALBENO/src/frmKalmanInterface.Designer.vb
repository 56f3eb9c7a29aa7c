<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmKalmanInterface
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

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmKalmanInterface))
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer
        Me.filterParamFormInit = New WindowsControlLibrary1.SyneNia.UKFSSTInterface.KFParamForm
        Me.KfParamForm2 = New WindowsControlLibrary1.SyneNia.UKFSSTInterface.KFParamForm
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.txtOutput = New System.Windows.Forms.RichTextBox
        Me.tabHints = New System.Windows.Forms.TabPage
        Me.txtHints = New System.Windows.Forms.RichTextBox
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.btnExit = New System.Windows.Forms.Button
        Me.fraFilter = New System.Windows.Forms.GroupBox
        Me.trackItRdBtn = New System.Windows.Forms.RadioButton
        Me.kfTrackRdBtn = New System.Windows.Forms.RadioButton
        Me.ukfsstRdBtn = New System.Windows.Forms.RadioButton
        Me.fraSST = New System.Windows.Forms.GroupBox
        Me.ghrsstRemssL4RdBtn = New System.Windows.Forms.RadioButton
        Me.sstFileRdBtn = New System.Windows.Forms.RadioButton
        Me.ghrsstRemssRdBtn = New System.Windows.Forms.RadioButton
        Me.gac3DayRdBtn = New System.Windows.Forms.RadioButton
        Me.gac8DayRdBtn = New System.Windows.Forms.RadioButton
        Me.regRdBtn = New System.Windows.Forms.RadioButton
        Me.btnProcess = New System.Windows.Forms.Button
        Me.lblResults = New System.Windows.Forms.Label
        Me.LastSSTRdBtn = New System.Windows.Forms.RadioButton
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.tabHints.SuspendLayout()
        Me.fraFilter.SuspendLayout()
        Me.fraSST.SuspendLayout()
        Me.SuspendLayout()
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProgressBar1.Location = New System.Drawing.Point(589, 680)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(199, 22)
        Me.ProgressBar1.TabIndex = 29
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.tabHints)
        Me.TabControl1.Location = New System.Drawing.Point(3, 125)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(785, 552)
        Me.TabControl1.TabIndex = 34
        '
        'TabPage1
        '
        Me.TabPage1.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.TabPage1.Controls.Add(Me.Label2)
        Me.TabPage1.Controls.Add(Me.Label1)
        Me.TabPage1.Controls.Add(Me.SplitContainer1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(777, 526)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Parameter Setup"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(385, 12)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(377, 17)
        Me.Label2.TabIndex = 39
        Me.Label2.Text = "Parameters returned by Kalman Filter"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(6, 12)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(373, 17)
        Me.Label1.TabIndex = 38
        Me.Label1.Text = "Initial Parameters used for Kalman Filter"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'SplitContainer1
        '
        Me.SplitContainer1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.SplitContainer1.Location = New System.Drawing.Point(6, 32)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.filterParamFormInit)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.KfParamForm2)
        Me.SplitContainer1.Size = New System.Drawing.Size(758, 481)
        Me.SplitContainer1.SplitterDistance = 375
        Me.SplitContainer1.TabIndex = 37
        '
        'filterParamFormInit
        '
        Me.filterParamFormInit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.filterParamFormInit.Engine = 1
        Me.filterParamFormInit.Location = New System.Drawing.Point(0, 0)
        Me.filterParamFormInit.Name = "filterParamFormInit"
        Me.filterParamFormInit.Size = New System.Drawing.Size(371, 477)
        Me.filterParamFormInit.TabIndex = 0
        '
        'KfParamForm2
        '
        Me.KfParamForm2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.KfParamForm2.Engine = 1
        Me.KfParamForm2.Location = New System.Drawing.Point(0, 0)
        Me.KfParamForm2.Name = "KfParamForm2"
        Me.KfParamForm2.Size = New System.Drawing.Size(375, 477)
        Me.KfParamForm2.TabIndex = 0
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.txtOutput)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(777, 526)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Output of Kalman Filter"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'txtOutput
        '
        Me.txtOutput.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtOutput.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtOutput.Font = New System.Drawing.Font("Lucida Sans Typewriter", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtOutput.Location = New System.Drawing.Point(3, 3)
        Me.txtOutput.Name = "txtOutput"
        Me.txtOutput.Size = New System.Drawing.Size(771, 520)
        Me.txtOutput.TabIndex = 33
        Me.txtOutput.Text = ""
        '
        'tabHints
        '
        Me.tabHints.Controls.Add(Me.txtHints)
        Me.tabHints.Location = New System.Drawing.Point(4, 22)
        Me.tabHints.Name = "tabHints"
        Me.tabHints.Padding = New System.Windows.Forms.Padding(3)
        Me.tabHints.Size = New System.Drawing.Size(777, 526)
        Me.tabHints.TabIndex = 2
        Me.tabHints.Text = "Hints on running the Kalman Filter"
        Me.tabHints.UseVisualStyleBackColor = True
        '
        'txtHints
        '
        Me.txtHints.BackColor = System.Drawing.SystemColors.Info
        Me.txtHints.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtHints.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtHints.Location = New System.Drawing.Point(3, 3)
        Me.txtHints.Name = "txtHints"
        Me.txtHints.Size = New System.Drawing.Size(771, 520)
        Me.txtHints.TabIndex = 0
        Me.txtHints.Text = ""
        '
        'cmdCancel
        '
        Me.cmdCancel.Enabled = False
        Me.cmdCancel.Location = New System.Drawing.Point(17, 44)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(83, 23)
        Me.cmdCancel.TabIndex = 46
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'btnExit
        '
        Me.btnExit.Location = New System.Drawing.Point(17, 73)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(82, 22)
        Me.btnExit.TabIndex = 45
        Me.btnExit.Text = "Exit"
        Me.btnExit.UseVisualStyleBackColor = True
        '
        'fraFilter
        '
        Me.fraFilter.Controls.Add(Me.trackItRdBtn)
        Me.fraFilter.Controls.Add(Me.kfTrackRdBtn)
        Me.fraFilter.Controls.Add(Me.ukfsstRdBtn)
        Me.fraFilter.Location = New System.Drawing.Point(136, 12)
        Me.fraFilter.Name = "fraFilter"
        Me.fraFilter.Size = New System.Drawing.Size(109, 94)
        Me.fraFilter.TabIndex = 44
        Me.fraFilter.TabStop = False
        Me.fraFilter.Text = "Filter"
        '
        'trackItRdBtn
        '
        Me.trackItRdBtn.AutoSize = True
        Me.trackItRdBtn.Enabled = False
        Me.trackItRdBtn.Location = New System.Drawing.Point(7, 66)
        Me.trackItRdBtn.Name = "trackItRdBtn"
        Me.trackItRdBtn.Size = New System.Drawing.Size(61, 17)
        Me.trackItRdBtn.TabIndex = 2
        Me.trackItRdBtn.TabStop = True
        Me.trackItRdBtn.Text = "Track it"
        Me.trackItRdBtn.UseVisualStyleBackColor = True
        '
        'kfTrackRdBtn
        '
        Me.kfTrackRdBtn.AutoSize = True
        Me.kfTrackRdBtn.Location = New System.Drawing.Point(6, 43)
        Me.kfTrackRdBtn.Name = "kfTrackRdBtn"
        Me.kfTrackRdBtn.Size = New System.Drawing.Size(66, 17)
        Me.kfTrackRdBtn.TabIndex = 1
        Me.kfTrackRdBtn.Text = "KFTrack"
        Me.kfTrackRdBtn.UseVisualStyleBackColor = True
        '
        'ukfsstRdBtn
        '
        Me.ukfsstRdBtn.AutoSize = True
        Me.ukfsstRdBtn.Checked = True
        Me.ukfsstRdBtn.Location = New System.Drawing.Point(6, 20)
        Me.ukfsstRdBtn.Name = "ukfsstRdBtn"
        Me.ukfsstRdBtn.Size = New System.Drawing.Size(67, 17)
        Me.ukfsstRdBtn.TabIndex = 0
        Me.ukfsstRdBtn.TabStop = True
        Me.ukfsstRdBtn.Text = "UKFSST"
        Me.ukfsstRdBtn.UseVisualStyleBackColor = True
        '
        'fraSST
        '
        Me.fraSST.Controls.Add(Me.LastSSTRdBtn)
        Me.fraSST.Controls.Add(Me.ghrsstRemssL4RdBtn)
        Me.fraSST.Controls.Add(Me.sstFileRdBtn)
        Me.fraSST.Controls.Add(Me.ghrsstRemssRdBtn)
        Me.fraSST.Controls.Add(Me.gac3DayRdBtn)
        Me.fraSST.Controls.Add(Me.gac8DayRdBtn)
        Me.fraSST.Controls.Add(Me.regRdBtn)
        Me.fraSST.Location = New System.Drawing.Point(282, 12)
        Me.fraSST.Name = "fraSST"
        Me.fraSST.Size = New System.Drawing.Size(357, 94)
        Me.fraSST.TabIndex = 42
        Me.fraSST.TabStop = False
        Me.fraSST.Text = "SST Data Source"
        '
        'ghrsstRemssL4RdBtn
        '
        Me.ghrsstRemssL4RdBtn.AutoSize = True
        Me.ghrsstRemssL4RdBtn.Location = New System.Drawing.Point(158, 20)
        Me.ghrsstRemssL4RdBtn.Name = "ghrsstRemssL4RdBtn"
        Me.ghrsstRemssL4RdBtn.Size = New System.Drawing.Size(183, 17)
        Me.ghrsstRemssL4RdBtn.TabIndex = 14
        Me.ghrsstRemssL4RdBtn.Text = "GHRSST REMSS (L4 MW,IR,OI)"
        Me.ghrsstRemssL4RdBtn.UseVisualStyleBackColor = True
        '
        'sstFileRdBtn
        '
        Me.sstFileRdBtn.AutoSize = True
        Me.sstFileRdBtn.Location = New System.Drawing.Point(6, 66)
        Me.sstFileRdBtn.Name = "sstFileRdBtn"
        Me.sstFileRdBtn.Size = New System.Drawing.Size(64, 17)
        Me.sstFileRdBtn.TabIndex = 13
        Me.sstFileRdBtn.Text = "From file"
        Me.sstFileRdBtn.UseVisualStyleBackColor = True
        '
        'ghrsstRemssRdBtn
        '
        Me.ghrsstRemssRdBtn.AutoSize = True
        Me.ghrsstRemssRdBtn.Checked = True
        Me.ghrsstRemssRdBtn.Location = New System.Drawing.Point(6, 20)
        Me.ghrsstRemssRdBtn.Name = "ghrsstRemssRdBtn"
        Me.ghrsstRemssRdBtn.Size = New System.Drawing.Size(132, 17)
        Me.ghrsstRemssRdBtn.TabIndex = 12
        Me.ghrsstRemssRdBtn.TabStop = True
        Me.ghrsstRemssRdBtn.Text = "GHRSST REMSS (L2)"
        Me.ghrsstRemssRdBtn.UseVisualStyleBackColor = True
        '
        'gac3DayRdBtn
        '
        Me.gac3DayRdBtn.AutoSize = True
        Me.gac3DayRdBtn.Location = New System.Drawing.Point(189, 43)
        Me.gac3DayRdBtn.Name = "gac3DayRdBtn"
        Me.gac3DayRdBtn.Size = New System.Drawing.Size(78, 17)
        Me.gac3DayRdBtn.TabIndex = 2
        Me.gac3DayRdBtn.Text = "GAC 3 Day"
        Me.gac3DayRdBtn.UseVisualStyleBackColor = True
        '
        'gac8DayRdBtn
        '
        Me.gac8DayRdBtn.AutoSize = True
        Me.gac8DayRdBtn.Location = New System.Drawing.Point(94, 43)
        Me.gac8DayRdBtn.Name = "gac8DayRdBtn"
        Me.gac8DayRdBtn.Size = New System.Drawing.Size(76, 17)
        Me.gac8DayRdBtn.TabIndex = 1
        Me.gac8DayRdBtn.Text = "GAC 8 day"
        Me.gac8DayRdBtn.UseVisualStyleBackColor = True
        '
        'regRdBtn
        '
        Me.regRdBtn.AutoSize = True
        Me.regRdBtn.Location = New System.Drawing.Point(6, 43)
        Me.regRdBtn.Name = "regRdBtn"
        Me.regRdBtn.Size = New System.Drawing.Size(69, 17)
        Me.regRdBtn.TabIndex = 0
        Me.regRdBtn.Text = "Reynolds"
        Me.regRdBtn.UseVisualStyleBackColor = True
        '
        'btnProcess
        '
        Me.btnProcess.Location = New System.Drawing.Point(16, 15)
        Me.btnProcess.Name = "btnProcess"
        Me.btnProcess.Size = New System.Drawing.Size(83, 23)
        Me.btnProcess.TabIndex = 43
        Me.btnProcess.Text = "Process"
        Me.btnProcess.UseVisualStyleBackColor = True
        '
        'lblResults
        '
        Me.lblResults.BackColor = System.Drawing.Color.White
        Me.lblResults.Location = New System.Drawing.Point(10, 680)
        Me.lblResults.Name = "lblResults"
        Me.lblResults.Size = New System.Drawing.Size(573, 22)
        Me.lblResults.TabIndex = 47
        Me.lblResults.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LastSSTRdBtn
        '
        Me.LastSSTRdBtn.AutoSize = True
        Me.LastSSTRdBtn.Enabled = False
        Me.LastSSTRdBtn.Location = New System.Drawing.Point(94, 66)
        Me.LastSSTRdBtn.Name = "LastSSTRdBtn"
        Me.LastSSTRdBtn.Size = New System.Drawing.Size(119, 17)
        Me.LastSSTRdBtn.TabIndex = 15
        Me.LastSSTRdBtn.Text = "Using last SST data"
        Me.LastSSTRdBtn.UseVisualStyleBackColor = True
        '
        'frmKalmanInterface
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(792, 706)
        Me.Controls.Add(Me.lblResults)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.btnExit)
        Me.Controls.Add(Me.fraFilter)
        Me.Controls.Add(Me.fraSST)
        Me.Controls.Add(Me.btnProcess)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmKalmanInterface"
        Me.Text = "Kalman Interface"
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.tabHints.ResumeLayout(False)
        Me.fraFilter.ResumeLayout(False)
        Me.fraFilter.PerformLayout()
        Me.fraSST.ResumeLayout(False)
        Me.fraSST.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents filterParamFormInit As WindowsControlLibrary1.SyneNia.UKFSSTInterface.KFParamForm
    Friend WithEvents KfParamForm2 As WindowsControlLibrary1.SyneNia.UKFSSTInterface.KFParamForm
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents txtOutput As System.Windows.Forms.RichTextBox
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents btnExit As System.Windows.Forms.Button
    Private WithEvents fraFilter As System.Windows.Forms.GroupBox
    Private WithEvents trackItRdBtn As System.Windows.Forms.RadioButton
    Private WithEvents kfTrackRdBtn As System.Windows.Forms.RadioButton
    Private WithEvents ukfsstRdBtn As System.Windows.Forms.RadioButton
    Private WithEvents fraSST As System.Windows.Forms.GroupBox
    Private WithEvents ghrsstRemssL4RdBtn As System.Windows.Forms.RadioButton
    Private WithEvents sstFileRdBtn As System.Windows.Forms.RadioButton
    Private WithEvents ghrsstRemssRdBtn As System.Windows.Forms.RadioButton
    Private WithEvents gac3DayRdBtn As System.Windows.Forms.RadioButton
    Private WithEvents gac8DayRdBtn As System.Windows.Forms.RadioButton
    Private WithEvents regRdBtn As System.Windows.Forms.RadioButton
    Private WithEvents btnProcess As System.Windows.Forms.Button
    Friend WithEvents tabHints As System.Windows.Forms.TabPage
    Friend WithEvents txtHints As System.Windows.Forms.RichTextBox
    Friend WithEvents lblResults As System.Windows.Forms.Label
    Private WithEvents LastSSTRdBtn As System.Windows.Forms.RadioButton
End Class
