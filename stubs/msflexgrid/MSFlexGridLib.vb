' Stands in for the type library of the MSFlexGrid ActiveX control (namespace MSFlexGridLib) and the
' event-argument classes of its Windows Forms wrapper (namespace AxMSFlexGridLib), which can't be had
' here. Only the members the program uses.
Namespace MSFlexGridLib

    ''' <summary>How cells of equal text merge. Only the settings the program uses.</summary>
    Public Enum MergeCellsSettings
        flexMergeNever = 0
        flexMergeRestrictAll = 4
    End Enum

    ''' <summary>Alignment of a column's text. General puts numbers right and other text left.</summary>
    Public Enum AlignmentSettings
        flexAlignCenterCenter = 4
        flexAlignGeneral = 9
    End Enum

    ''' <summary>The data dropped on the grid: Files(1) is the first dropped file.</summary>
    Public Interface IVBDataObject
        ReadOnly Property Files(ByVal index As Integer) As String
    End Interface

End Namespace

Namespace AxMSFlexGridLib

    Public Class DMSFlexGridEvents_MouseDownEvent
        ''' <summary>1 left, 2 right, 4 middle.</summary>
        Public button As Short
        Public Sub New(ByVal button As Short)
            Me.button = button
        End Sub
    End Class

    Public Class DMSFlexGridEvents_MouseMoveEvent
    End Class

    Public Class DMSFlexGridEvents_OLEDragDropEvent
        Public data As MSFlexGridLib.IVBDataObject
        Public Sub New(ByVal data As MSFlexGridLib.IVBDataObject)
            Me.data = data
        End Sub
    End Class

    Public Delegate Sub DMSFlexGridEvents_MouseDownEventHandler(ByVal sender As Object, ByVal e As DMSFlexGridEvents_MouseDownEvent)
    Public Delegate Sub DMSFlexGridEvents_MouseMoveEventHandler(ByVal sender As Object, ByVal e As DMSFlexGridEvents_MouseMoveEvent)
    Public Delegate Sub DMSFlexGridEvents_OLEDragDropEventHandler(ByVal sender As Object, ByVal e As DMSFlexGridEvents_OLEDragDropEvent)

    ''' <summary>File names dropped on the grid, numbered from 1.</summary>
    Friend Class DroppedFiles
        Implements MSFlexGridLib.IVBDataObject
        Private ReadOnly names() As String
        Public Sub New(ByVal names() As String)
            Me.names = names
        End Sub
        Public ReadOnly Property Files(ByVal index As Integer) As String Implements MSFlexGridLib.IVBDataObject.Files
            Get
                Return names(index - 1)
            End Get
        End Property
    End Class

End Namespace
