' Stands in for the TabStrip ActiveX control of the Windows Common Controls as wrapped for Windows Forms
' (Axmscomctl.AxTabStrip), which can't be had here: a plain control that draws a row of tabs over a frame.
' Tabs are numbered from 1; the first tab added is selected, quietly. Selecting another tab, by a click or by
' setting Selected, raises ClickEvent. Other controls are not children of the strip: they sit over its frame.
' The strip keeps its own font (Arial 8.25 pt), not its form's.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Namespace Axmscomctl

    Public Class AxTabStrip
        Inherits Control
        Implements ISupportInitialize

        Private ReadOnly tabList As New Tabs(Me)
        Private current As Tab

        Public Event ClickEvent As EventHandler

        Public Sub New()
            SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or
                     ControlStyles.ResizeRedraw, True)
            Font = New Font("Arial", 8.25!)
        End Sub

        ''' <summary>The control's saved design-time state; kept, not read. Tabs come from Tabs.Add.</summary>
        Public Property OcxState As AxHost.State

        ''' <summary>Nothing is created late, so initialisation has nothing to defer.</summary>
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        Public ReadOnly Property Tabs As Tabs
            Get
                Return tabList
            End Get
        End Property

        Public ReadOnly Property SelectedItem As Tab
            Get
                Return current
            End Get
        End Property

        Friend Sub Select_(ByVal item As Tab, ByVal raise As Boolean)
            If item Is current Then Return
            current = item
            Invalidate()
            If raise Then RaiseEvent ClickEvent(Me, EventArgs.Empty)
        End Sub

        Private Function HeaderHeight() As Integer
            Return Font.Height + 8
        End Function

        Private Function TabBox(ByVal index As Integer, ByVal g As Graphics) As Rectangle
            Dim x As Integer = 2
            For i As Integer = 1 To index - 1
                x += CInt(g.MeasureString(tabList.Item(i).Caption, Font).Width) + 16
            Next
            Return New Rectangle(x, 2, CInt(g.MeasureString(tabList.Item(index).Caption, Font).Width) + 16, HeaderHeight() - 2)
        End Function

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Dim g As Graphics = e.Graphics
            g.Clear(SystemColors.Control)
            Dim top As Integer = HeaderHeight()
            g.DrawRectangle(SystemPens.ControlDark, 0, top, Width - 1, Height - top - 1)
            Using format As New StringFormat() With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center}
                For i As Integer = 1 To tabList.Count
                    Dim box As Rectangle = TabBox(i, g)
                    If tabList.Item(i) Is current Then
                        box.Inflate(2, 2)
                        box.Height -= 1
                    End If
                    g.FillRectangle(SystemBrushes.Control, box)
                    g.DrawLines(SystemPens.ControlDark, {New Point(box.Left, box.Bottom), New Point(box.Left, box.Top),
                                                         New Point(box.Right, box.Top), New Point(box.Right, box.Bottom)})
                    If tabList.Item(i) Is current Then g.DrawLine(SystemPens.Control, box.Left + 1, top, box.Right - 1, top)
                    g.DrawString(tabList.Item(i).Caption, Font, SystemBrushes.ControlText, box, format)
                Next
            End Using
            MyBase.OnPaint(e)
        End Sub

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            Using g As Graphics = CreateGraphics()
                For i As Integer = 1 To tabList.Count
                    If TabBox(i, g).Contains(e.Location) Then tabList.Item(i).Selected = True
                Next
            End Using
        End Sub
    End Class

    ''' <summary>The strip's tabs, numbered from 1.</summary>
    Public Class Tabs
        Private ReadOnly owner As AxTabStrip
        Private ReadOnly list As New List(Of Tab)

        Friend Sub New(ByVal owner As AxTabStrip)
            Me.owner = owner
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return list.Count
            End Get
        End Property

        Public ReadOnly Property Item(ByVal index As Integer) As Tab
            Get
                Return list(index - 1)
            End Get
        End Property

        Public Function Add(ByVal caption As String) As Tab
            Dim t As New Tab(owner, list.Count + 1, caption)
            list.Add(t)
            If list.Count = 1 Then owner.Select_(t, False)
            owner.Invalidate()
            Return t
        End Function
    End Class

    Public Class Tab
        Private ReadOnly owner As AxTabStrip

        Friend Sub New(ByVal owner As AxTabStrip, ByVal index As Integer, ByVal caption As String)
            Me.owner = owner
            Me.Index = index
            Me.Caption = caption
        End Sub

        Public ReadOnly Property Index As Integer
        Public ReadOnly Property Caption As String

        Public Property Selected As Boolean
            Get
                Return owner.SelectedItem Is Me
            End Get
            Set(value As Boolean)
                If value Then owner.Select_(Me, True)
            End Set
        End Property
    End Class

End Namespace
