' Declares the designer-managed half of a partial Windows Forms class, plus a few state fields
' shared by the form's other code. The constructor runs MyBase.New and then InitializeComponent.
' Dispose releases the components container before calling the base form's Dispose. The WithEvents
' fields let Handles clauses elsewhere bind to the menu items, tool strip buttons and picture
' boxes. The fields after the region hold state used across the form's methods: four Graph
' references, a cursor, a calibration flag, a DataSet and an error string.
Option Strict Off
Option Explicit On
Imports System.Math
Imports VB = Microsoft.VisualBasic
Imports System.Drawing.Drawing2D
Imports System.Drawing
Imports System.Data
Imports log4net
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class frmGPE
    Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	''' <summary>
	''' MyBase.New must come first. VB runs field initializers, such as the one creating LeastSqX1,
	''' right after it and before InitializeComponent.
	''' </summary>
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		' Disposing is False when the finalizer calls this method; in that case only the base call
		' runs and no managed objects are touched.
		If Disposing Then
            ' The components container can be Nothing, so it is checked before being disposed.
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
		' Runs on both paths, so the base form always releases its own resources.
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' Declared without WithEvents, so no Handles clause can bind to events of this tool tip.
    ''' </summary>
    Public ToolTip1 As System.Windows.Forms.ToolTip
    ''' <summary>
    ''' Each menu item is declared WithEvents, so Handles clauses follow the field: assigning a new
    ''' item rewires those handlers to the new object.
    ''' </summary>
    Public WithEvents mnuLoadDAP As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuLoadDAPretriever As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuFileLoad As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuFileSave As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuFileSaveAs As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnusep2 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mnuKalman As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuFileExport As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuExportTrackit As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnusep1 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mnuFileExit As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuFile As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuReTime As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnusep As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mnuReScale As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuCleanup As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuLongitude1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuLongitudeAll As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuSepLL1 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mnuCalLat As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuDefaultCalLat As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuRemoveCalLat As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnusep7 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mnuLatLong1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuLatLongAll As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnusep24 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' These dialogs are Public but not WithEvents, so code reaches them directly by name and not
    ''' through Handles clauses.
    ''' </summary>
    Public CDOpen As System.Windows.Forms.OpenFileDialog
    Public CDSave As System.Windows.Forms.SaveFileDialog
    ''' <summary>
    ''' Friend access makes these controls visible to code anywhere in the same assembly, not only
    ''' to this form.
    ''' </summary>
    Friend WithEvents pctPlot As System.Windows.Forms.PictureBox
    Friend WithEvents pctGraph As System.Windows.Forms.PictureBox
    Friend WithEvents pctMSDGraph As System.Windows.Forms.PictureBox
    Friend WithEvents lblPoint As System.Windows.Forms.Label
    Friend WithEvents tsAccept As System.Windows.Forms.ToolStrip
    Friend WithEvents tsbAccept As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbReject As System.Windows.Forms.ToolStripButton
    Friend WithEvents mnuKeepOffLand As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuDeleteExtArgos As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDeleteKalman As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDeleteTrackit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDeleteUKFSST As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTrackitWithoutSST As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTrackitWithSST As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuExportKML As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDeleteTrackitSST As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAbort As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFileSaveCopyAs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFileRestart As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFileAbort As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsbJunk As System.Windows.Forms.ToolStripButton
    Friend WithEvents mnuFilter As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSettingsFilter As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' This instance is built by its own field initializer during construction, so it exists before
    ''' InitializeComponent runs.
    ''' </summary>
    Friend WithEvents LeastSqX1 As MathLibX.LeastSqX = New MathLibX.LeastSqX()
#End Region 

    ''' <summary>
    ''' No initializer, so each Graph field is Nothing until some other code assigns it.
    ''' </summary>
    Public gGraph As Graph
    Public gPlot As Graph
    Public gMSDPlot As Graph
    Public gMSDGraph As Graph
    Public CustomCursor As Cursor
    ''' <summary>
    ''' Defaults to False until code elsewhere sets it.
    ''' </summary>
    Public LatIsCalibrated As Boolean

    ''' <summary>
    ''' At class level, Dim makes this field Private; it starts as Nothing.
    ''' </summary>
    Dim dataSet As DataSet

    ''' <summary>
    ''' Private and Nothing until assigned.
    ''' </summary>
    Private errorStr As String

End Class
