' Stands in for the MSFlexGrid ActiveX control as wrapped for Windows Forms (AxMSFlexGridLib.AxMSFlexGrid),
' which can't be had here: a plain control that keeps and draws a grid of text cells. Row heights and column
' widths are in twips (1440 per inch); 0 hides a row or column and -1 gives it the default size again. Row 0
' and column 0 are fixed: drawn as headings and kept in view while scrolling. Cell colours and bold apply to
' the current row, columns Col to ColSel. Clicking a cell makes it current before ClickEvent is raised.
' The grid keeps its own font (Arial 8.25 pt), not its form's, as the program's twip widths expect.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports MSFlexGridLib

Namespace AxMSFlexGridLib

    ''' <summary>
    ''' The grid, with the parameterised properties in the form the wrapper gives them: methods get_X and set_X.
    ''' AxMSFlexGrid adds the indexed-property form (ColWidth(i), RowHeight(i)); Visual Basic would not allow both
    ''' forms in one class.
    ''' </summary>
    Public MustInherit Class AxMSFlexGridBase
        Inherits Control
        Implements ISupportInitialize

        Private Structure Cell
            Public Text As String
            Public ForeColor As Color
            Public BackColor As Color
            Public Bold As Boolean
        End Structure

        ''' <summary>
        ''' FixedRows and FixedCols are both held at one here, while the real grid lets them be set
        ''' and only defaults them to one.
        ''' </summary>
        Private Const Fixed As Integer = 1
        Private Const DefaultColWidth As Integer = 960

        Private Shared ReadOnly dpi As SizeF = ScreenDpi()
        Private ReadOnly cells As New List(Of Cell())
        Private ReadOnly rowHeights As New List(Of Integer)
        Private colWidths() As Integer
        Private colAligns() As AlignmentSettings
        Private mergeCols() As Boolean
        Private nCols, defaultRowHeight As Integer
        Private curRow, curCol, selCol, firstRow, firstCol, mouseR, mouseC As Integer
        Private merge As MergeCellsSettings
        Private wrap As Boolean
        Private ReadOnly vScroll As New VScrollBar()
        Private ReadOnly hScroll As New HScrollBar()

        Public Event ClickEvent As EventHandler
        Public Event MouseDownEvent As DMSFlexGridEvents_MouseDownEventHandler
        Public Event MouseMoveEvent As DMSFlexGridEvents_MouseMoveEventHandler
        Public Event OLEDragDrop As DMSFlexGridEvents_OLEDragDropEventHandler

        Public Sub New()
            SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or
                     ControlStyles.ResizeRedraw Or ControlStyles.Selectable, True)
            BackColor = SystemColors.AppWorkspace
            Font = New Font("Arial", 8.25!)
            AllowDrop = True
            vScroll.Dock = DockStyle.Right
            hScroll.Dock = DockStyle.Bottom
            vScroll.Visible = False
            hScroll.Visible = False
            AddHandler vScroll.ValueChanged, Sub() ScrollTo(vScroll.Value, firstCol)
            AddHandler hScroll.ValueChanged, Sub() ScrollTo(firstRow, hScroll.Value)
            Controls.Add(vScroll)
            Controls.Add(hScroll)
            Cols = 2
            Rows = 2
            curRow = 1 : curCol = 1 : selCol = 1 : firstRow = 1 : firstCol = 1
        End Sub

        ''' <summary>The control's saved design-time state; kept, not read.</summary>
        Public Property OcxState As AxHost.State

        ''' <summary>Nothing is created late, so initialisation has nothing to defer.</summary>
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        Public Property Rows As Integer
            Get
                Return cells.Count
            End Get
            Set(value As Integer)
                Do While cells.Count > value
                    cells.RemoveAt(cells.Count - 1)
                    rowHeights.RemoveAt(rowHeights.Count - 1)
                Loop
                Do While cells.Count < value
                    cells.Add(New Cell(nCols - 1) {})
                    rowHeights.Add(-1)
                Loop
                curRow = Math.Min(curRow, value - 1)
                firstRow = Math.Max(Fixed, Math.Min(firstRow, value - 1))
                Changed()
            End Set
        End Property

        Public Property Cols As Integer
            Get
                Return nCols
            End Get
            Set(value As Integer)
                For r As Integer = 0 To cells.Count - 1
                    Dim row() As Cell = cells(r)
                    ReDim Preserve row(value - 1)
                    cells(r) = row
                Next
                ReDim Preserve colWidths(value - 1), colAligns(value - 1), mergeCols(value - 1)
                For c As Integer = nCols To value - 1
                    colWidths(c) = -1
                    colAligns(c) = AlignmentSettings.flexAlignGeneral
                Next
                nCols = value
                curCol = Math.Min(curCol, value - 1)
                selCol = Math.Min(selCol, value - 1)
                firstCol = Math.Max(Fixed, Math.Min(firstCol, value - 1))
                Changed()
            End Set
        End Property

        Public Property Row As Integer
            Get
                Return curRow
            End Get
            Set(value As Integer)
                curRow = CheckIndex(value, Rows, "Row")
            End Set
        End Property

        ''' <summary>Setting Col also sets ColSel, so the selection is the one cell again.</summary>
        Public Property Col As Integer
            Get
                Return curCol
            End Get
            Set(value As Integer)
                curCol = CheckIndex(value, nCols, "Col")
                selCol = curCol
            End Set
        End Property

        Public Property ColSel As Integer
            Get
                Return selCol
            End Get
            Set(value As Integer)
                selCol = CheckIndex(value, nCols, "ColSel")
            End Set
        End Property

        ''' <summary>The first scrolling row in view.</summary>
        Public Property TopRow As Integer
            Get
                Return firstRow
            End Get
            Set(value As Integer)
                CheckIndex(value, Rows, "TopRow")
                ScrollTo(Math.Max(Fixed, value), firstCol)
            End Set
        End Property

        Public ReadOnly Property MouseRow As Integer
            Get
                Return mouseR
            End Get
        End Property

        Public ReadOnly Property MouseCol As Integer
            Get
                Return mouseC
            End Get
        End Property

        ''' <summary>The text of the current cell.</summary>
        Public Shadows Property Text As String
            Get
                Return If(cells(curRow)(curCol).Text, "")
            End Get
            Set(value As String)
                cells(curRow)(curCol).Text = value
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' These three setters change columns Col to ColSel of the current row whatever FillStyle
        ''' is, whereas the real grid under its default flexFillSingle changes only the current
        ''' cell.
        ''' </summary>
        Public WriteOnly Property CellBackColor As Color
            Set(value As Color)
                For c As Integer = Math.Min(curCol, selCol) To Math.Max(curCol, selCol)
                    cells(curRow)(c).BackColor = value
                Next
                Invalidate()
            End Set
        End Property

        Public WriteOnly Property CellForeColor As Color
            Set(value As Color)
                For c As Integer = Math.Min(curCol, selCol) To Math.Max(curCol, selCol)
                    cells(curRow)(c).ForeColor = value
                Next
                Invalidate()
            End Set
        End Property

        Public WriteOnly Property CellFontBold As Boolean
            Set(value As Boolean)
                For c As Integer = Math.Min(curCol, selCol) To Math.Max(curCol, selCol)
                    cells(curRow)(c).Bold = value
                Next
                Invalidate()
            End Set
        End Property

        ''' <summary>Whether cells of equal text in a column marked by set_MergeCol are drawn as one.</summary>
        Public Property MergeCells As MergeCellsSettings
            Get
                Return merge
            End Get
            Set(value As MergeCellsSettings)
                merge = value
                Invalidate()
            End Set
        End Property

        Public Property WordWrap As Boolean
            Get
                Return wrap
            End Get
            Set(value As Boolean)
                wrap = value
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' TextMatrix can only be set here, while the real grid also reads it.
        ''' </summary>
        Public Sub set_TextMatrix(ByVal row As Integer, ByVal col As Integer, ByVal value As String)
            cells(row)(col).Text = value
            Invalidate()
        End Sub

        Public Sub set_ColWidth(ByVal index As Integer, ByVal twips As Integer)
            colWidths(index) = twips
            Changed()
        End Sub

        Public Function get_RowHeight(ByVal index As Integer) As Integer
            If defaultRowHeight = 0 Then defaultRowHeight = CInt((Font.Height + 3) * 1440 / dpi.Height)
            Return If(rowHeights(index) < 0, defaultRowHeight, rowHeights(index))
        End Function

        Public Sub set_RowHeight(ByVal index As Integer, ByVal twips As Integer)
            rowHeights(index) = twips
            Changed()
        End Sub

        Public Sub set_ColAlignment(ByVal index As Integer, ByVal alignment As AlignmentSettings)
            colAligns(index) = alignment
            Invalidate()
        End Sub

        Public Sub set_MergeCol(ByVal index As Integer, ByVal merged As Boolean)
            mergeCols(index) = merged
            Invalidate()
        End Sub

        ''' <summary>
        ''' True for a fixed row and for a row from TopRow down whose bottom is in view. The top row counts as
        ''' in view even when taller than the grid, and so does a hidden row within the view.
        ''' </summary>
        Public Function RowIsVisible(ByVal index As Integer) As Boolean
            If index < Fixed Then Return True
            If index < firstRow Then Return False
            Dim bottom As Integer = RowPx(0)
            For r As Integer = firstRow To index
                bottom += RowPx(r)
            Next
            Return index = firstRow OrElse bottom <= ViewSize().Height
        End Function

        Private Shared Function CheckIndex(ByVal value As Integer, ByVal count As Integer, ByVal name As String) As Integer
            If value < 0 OrElse value >= count Then Throw New ArgumentOutOfRangeException(name, value, "Invalid " & name & " value")
            Return value
        End Function

        Private Shared Function ScreenDpi() As SizeF
            Using g As Graphics = Graphics.FromHwnd(IntPtr.Zero)
                Return New SizeF(g.DpiX, g.DpiY)
            End Using
        End Function

        Private Function RowPx(ByVal r As Integer) As Integer
            Return CInt(get_RowHeight(r) * dpi.Height / 1440)
        End Function

        Private Function ColPx(ByVal c As Integer) As Integer
            Return CInt(If(colWidths(c) < 0, DefaultColWidth, colWidths(c)) * dpi.Width / 1440)
        End Function

        Private Function ViewSize() As Size
            Return New Size(ClientSize.Width - If(vScroll.Visible, vScroll.Width, 0),
                            ClientSize.Height - If(hScroll.Visible, hScroll.Height, 0))
        End Function

        ''' <summary>Pixel offsets of the rows (or columns) in view, from the fixed one and then first on; -1 for others.</summary>
        Private Function Offsets(ByVal count As Integer, ByVal first As Integer, ByVal size As Func(Of Integer, Integer), ByVal limit As Integer) As Integer()
            Dim pos(count - 1) As Integer
            Dim p As Integer = 0
            For i As Integer = 0 To count - 1
                pos(i) = -1
                If i < Fixed OrElse (i >= first AndAlso p < limit) Then
                    pos(i) = p
                    p += size(i)
                End If
            Next
            Return pos
        End Function

        Private Sub ScrollTo(ByVal row As Integer, ByVal col As Integer)
            If row = firstRow AndAlso col = firstCol Then Return
            firstRow = row
            firstCol = col
            Changed()
        End Sub

        ''' <summary>Shows a scroll bar where the cells do not fit, and redraws.</summary>
        Private Sub Changed()
            Dim fixedH, fixedW, totalH, totalW As Integer
            For r As Integer = 0 To Rows - 1
                If r < Fixed Then fixedH += RowPx(r) Else totalH += RowPx(r)
            Next
            For c As Integer = 0 To nCols - 1
                If c < Fixed Then fixedW += ColPx(c) Else totalW += ColPx(c)
            Next
            Dim needH As Boolean = totalW > ClientSize.Width - fixedW
            Dim needV As Boolean = totalH > ClientSize.Height - fixedH - If(needH, hScroll.Height, 0)
            needH = totalW > ClientSize.Width - fixedW - If(needV, vScroll.Width, 0)
            SetBar(vScroll, needV AndAlso Rows > Fixed, Rows - 1, firstRow)
            SetBar(hScroll, needH AndAlso nCols > Fixed, nCols - 1, firstCol)
            Invalidate()
        End Sub

        Private Shared Sub SetBar(ByVal bar As ScrollBar, ByVal shown As Boolean, ByVal last As Integer, ByVal value As Integer)
            bar.Visible = shown
            If Not shown Then Return
            bar.Minimum = Fixed
            bar.Maximum = Math.Max(Fixed, last)
            bar.LargeChange = 1
            bar.Value = Math.Min(Math.Max(value, Fixed), bar.Maximum)
        End Sub

        Protected Overrides Sub OnFontChanged(ByVal e As EventArgs)
            MyBase.OnFontChanged(e)
            defaultRowHeight = 0
            Changed()
        End Sub

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            MyBase.OnResize(e)
            Changed()
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Dim g As Graphics = e.Graphics
            g.Clear(BackColor)
            Dim view As Size = ViewSize()
            Dim heights() As Integer = Enumerable.Range(0, Rows).Select(AddressOf RowPx).ToArray()
            Dim widths() As Integer = Enumerable.Range(0, nCols).Select(AddressOf ColPx).ToArray()
            Dim tops() As Integer = Offsets(Rows, firstRow, Function(r) heights(r), view.Height)
            Dim lefts() As Integer = Offsets(nCols, firstCol, Function(c) widths(c), view.Width)
            Using bold As New Font(Font, FontStyle.Bold), lines As New Pen(SystemColors.ControlDark)
                Dim prev As Integer = -1
                For r As Integer = 0 To Rows - 1
                    If tops(r) < 0 OrElse heights(r) = 0 Then Continue For
                    For c As Integer = 0 To nCols - 1
                        If lefts(c) < 0 OrElse widths(c) = 0 Then Continue For
                        Dim box As New Rectangle(lefts(c), tops(r), widths(c), heights(r))
                        ' Every MergeCells setting other than flexMergeNever merges the same way
                        ' here, and neighbouring columns are never consulted, unlike the real
                        ' grid's restrict settings.
                        If r >= Fixed AndAlso mergeCols(c) AndAlso merge <> MergeCellsSettings.flexMergeNever Then
                            ' A run of equal text is drawn once, from its first row in view.
                            Dim t As String = If(cells(r)(c).Text, "")
                            If prev >= Fixed AndAlso If(cells(prev)(c).Text, "") = t Then Continue For
                            For n As Integer = r + 1 To Rows - 1
                                If tops(n) < 0 Then Exit For
                                If heights(n) = 0 Then Continue For
                                If If(cells(n)(c).Text, "") <> t Then Exit For
                                box.Height += heights(n)
                            Next
                        End If
                        DrawCell(g, cells(r)(c), r < Fixed OrElse c < Fixed, colAligns(c), box, bold, lines)
                    Next
                    prev = r
                Next
            End Using
            MyBase.OnPaint(e)
        End Sub

        Private Sub DrawCell(ByVal g As Graphics, ByVal cell As Cell, ByVal isFixed As Boolean, ByVal align As AlignmentSettings,
                             ByVal box As Rectangle, ByVal bold As Font, ByVal lines As Pen)
            Dim back As Color = If(Not cell.BackColor.IsEmpty, cell.BackColor, If(isFixed, SystemColors.Control, SystemColors.Window))
            Dim fore As Color = If(Not cell.ForeColor.IsEmpty, cell.ForeColor, If(isFixed, SystemColors.ControlText, SystemColors.WindowText))
            Using fill As New SolidBrush(back), ink As New SolidBrush(fore), format As New StringFormat()
                g.FillRectangle(fill, box)
                g.DrawLine(lines, box.Right - 1, box.Top, box.Right - 1, box.Bottom - 1)
                g.DrawLine(lines, box.Left, box.Bottom - 1, box.Right - 1, box.Bottom - 1)
                Dim number As Double
                format.LineAlignment = StringAlignment.Center
                ' Only flexAlignCenterCenter is honoured here; every other alignment acts like the
                ' real grid's general setting, numbers right and text left, so a left- or
                ' right-aligned column is not followed.
                If align = AlignmentSettings.flexAlignCenterCenter Then
                    format.Alignment = StringAlignment.Center
                ElseIf Double.TryParse(cell.Text, number) Then
                    format.Alignment = StringAlignment.Far
                End If
                If Not wrap Then format.FormatFlags = StringFormatFlags.NoWrap
                box.Inflate(-1, 0)
                g.DrawString(cell.Text, If(cell.Bold, bold, Font), ink, box, format)
            End Using
        End Sub

        ''' <summary>The row and column under a point, 0 where there is no cell.</summary>
        Private Sub HitTest(ByVal p As Point)
            Dim view As Size = ViewSize()
            Dim tops() As Integer = Offsets(Rows, firstRow, AddressOf RowPx, view.Height)
            Dim lefts() As Integer = Offsets(nCols, firstCol, AddressOf ColPx, view.Width)
            mouseR = 0
            mouseC = 0
            For r As Integer = 0 To Rows - 1
                If tops(r) >= 0 AndAlso p.Y >= tops(r) AndAlso p.Y < tops(r) + RowPx(r) Then mouseR = r
            Next
            For c As Integer = 0 To nCols - 1
                If lefts(c) >= 0 AndAlso p.X >= lefts(c) AndAlso p.X < lefts(c) + ColPx(c) Then mouseC = c
            Next
        End Sub

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            Focus()
            HitTest(e.Location)
            If mouseR >= Fixed Then curRow = mouseR
            If mouseC >= Fixed Then
                curCol = mouseC
                selCol = mouseC
            End If
            Dim button As Short = 0
            If e.Button = MouseButtons.Left Then button = 1
            If e.Button = MouseButtons.Right Then button = 2
            If e.Button = MouseButtons.Middle Then button = 4
            RaiseEvent MouseDownEvent(Me, New DMSFlexGridEvents_MouseDownEvent(button))
        End Sub

        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            HitTest(e.Location)
            RaiseEvent MouseMoveEvent(Me, New DMSFlexGridEvents_MouseMoveEvent())
        End Sub

        ' The arrow keys are input keys, as for the real grid, so that they reach the form's KeyDown.
        Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
            Select Case keyData And Keys.KeyCode
                Case Keys.Up, Keys.Down, Keys.Left, Keys.Right
                    Return True
            End Select
            Return MyBase.IsInputKey(keyData)
        End Function

        Protected Overrides Sub OnMouseWheel(ByVal e As MouseEventArgs)
            MyBase.OnMouseWheel(e)
            ScrollTo(Math.Max(Fixed, Math.Min(Rows - 1, firstRow - Math.Sign(e.Delta) * 3)), firstCol)
        End Sub

        Protected Overrides Sub OnClick(ByVal e As EventArgs)
            MyBase.OnClick(e)
            RaiseEvent ClickEvent(Me, e)
        End Sub

        Protected Overrides Sub OnDragEnter(ByVal e As DragEventArgs)
            MyBase.OnDragEnter(e)
            If e.Data.GetDataPresent(DataFormats.FileDrop) Then e.Effect = DragDropEffects.Copy
        End Sub

        Protected Overrides Sub OnDragDrop(ByVal e As DragEventArgs)
            MyBase.OnDragDrop(e)
            Dim names() As String = TryCast(e.Data.GetData(DataFormats.FileDrop), String())
            ' OLEDragDrop is raised for any file dropped here, while the real grid raises it only
            ' when OLEDropMode is manual, which is not its default.
            If names IsNot Nothing Then RaiseEvent OLEDragDrop(Me, New DMSFlexGridEvents_OLEDragDropEvent(New DroppedFiles(names)))
        End Sub
    End Class

    ''' <summary>The grid as the program declares it.</summary>
    Public Class AxMSFlexGrid
        Inherits AxMSFlexGridBase

        ''' <summary>
        ''' ColWidth is write-only here, while the real grid's ColWidth can also be read.
        ''' </summary>
        Public Shadows WriteOnly Property ColWidth(ByVal index As Integer) As Integer
            Set(value As Integer)
                set_ColWidth(index, value)
            End Set
        End Property

        Public Shadows Property RowHeight(ByVal index As Integer) As Integer
            Get
                Return get_RowHeight(index)
            End Get
            Set(value As Integer)
                set_RowHeight(index, value)
            End Set
        End Property
    End Class

End Namespace
