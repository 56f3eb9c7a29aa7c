'************** Graph Plotting Class ****************
''' <summary>
''' Maps chart coordinates onto a bitmap shown in a picture box. Chart X = ScaleLeft maps to pixel 0
''' and ScaleLeft + ScaleWidth maps to the right edge; the same holds for Y with ScaleTop and
''' ScaleHeight. A negative ScaleHeight flips the Y axis: with ScaleTop = 100, ScaleHeight = -100
''' and a 200-pixel box, y = 50 lands on pixel 100.
''' </summary>
Public Class Graph

    ''' <summary>
    ''' The picture box supplies the width and height in every conversion below, not the bitmap. If
    ''' the box is resized without calling Resize, points are scaled to the new size but drawn on
    ''' the old bitmap.
    ''' </summary>
    Private pb As PictureBox
    ''' <summary>
    ''' ShowBitmap replaces this object with a new one after Resize, Load and Restore, and disposes
    ''' the old one. Code outside that keeps a reference to gr must fetch it again after those
    ''' calls.
    ''' </summary>
    Friend gr As System.Drawing.Graphics
    Private bm As Bitmap
    ''' <summary>
    ''' These are the snapshots kept by Save and read back by Restore. They stay Nothing until the
    ''' first Save of their kind.
    ''' </summary>
    Private bmSave, bmMap As Bitmap

    Public ScaleLeft As Double
    Public ScaleWidth As Double
    Public ScaleTop As Double
    Public ScaleHeight As Double

    ''' <summary>
    ''' This is the pen position in pixels, not chart units. Single-point Line calls draw from it,
    ''' and every gSet, gPrint, PlotCross, PlotBox and Line call moves it.
    ''' </summary>
    Private startX, startY As Single
    ''' <summary>
    ''' While this is True, the next single-point Line only moves the pen and draws nothing. Setting
    ''' it True from outside starts a new polyline without a joining segment.
    ''' </summary>
    Public FirstPoint As Boolean

    Public Sub New(ByVal p As PictureBox)
        ' The bitmap is sized to the box once, here. Later size changes need Resize.
        bm = New Bitmap(p.Width, p.Height, System.Drawing.Imaging.PixelFormat.Format32bppRgb)
        pb = p
        pb.Image = bm
        gr = System.Drawing.Graphics.FromImage(bm)
        gr.Clear(p.BackColor)
        ' With these defaults, chart units equal pixels. For example, (x - 0) * Width / Width = x.
        ScaleHeight = pb.Height
        ScaleWidth = pb.Width
        ScaleLeft = 0
        ScaleTop = 0
        FirstPoint = True
    End Sub

    ''' <summary>
    ''' Replaces the bitmap with one sized to the current picture box and returns the scale to pixel
    ''' units; the old bitmap and its Graphics are disposed once replaced. Callers must set the Scale
    ''' fields again afterwards.
    ''' </summary>
    Public Sub Resize()
        bm = Nothing
        bm = New Bitmap(pb.Width, pb.Height, System.Drawing.Imaging.PixelFormat.Format32bppRgb)
        ShowBitmap()
        ' Clear runs after ShowBitmap so it acts on the new bitmap's Graphics rather than the
        ' disposed one.
        gr.Clear(pb.BackColor)
        ScaleHeight = pb.Height
        ScaleWidth = pb.Width
        ScaleLeft = 0
        ScaleTop = 0
        FirstPoint = True
    End Sub

    ''' <summary>
    ''' gSet moves the pen to a chart point without drawing, and clears FirstPoint so the next Line
    ''' draws from here. With ScaleLeft 0, ScaleWidth 10 and a 200-pixel-wide box, x = 5 puts startX
    ''' at 100.
    ''' </summary>
    Public Sub gSet(ByVal x As Double, ByVal y As Double)
        startX = (x - ScaleLeft) * pb.Width / ScaleWidth
        startY = (y - ScaleTop) * pb.Height / ScaleHeight
        FirstPoint = False
    End Sub

    ''' <summary>
    ''' A Date is turned into its OLE Automation day number, with the time of day as the fraction.
    ''' ScaleLeft and ScaleWidth must then be in days for the Date overloads to place points on the
    ''' box.
    ''' </summary>
    Public Sub gSet(ByVal x As Date, ByVal y As Double)
        startX = (x.ToOADate - ScaleLeft) * pb.Width / ScaleWidth
        startY = (y - ScaleTop) * pb.Height / ScaleHeight
        FirstPoint = False
    End Sub

    Public Sub gSet(ByVal x As Double, ByVal y As Date)
        startX = (x - ScaleLeft) * pb.Width / ScaleWidth
        startY = (y.ToOADate - ScaleTop) * pb.Height / ScaleHeight
        FirstPoint = False
    End Sub

    ''' <summary>
    ''' This reverses ScaleX, turning a pixel into a chart value. With ScaleLeft 10, ScaleWidth 20
    ''' and a 200-pixel box, pixel 100 gives 100 * 20 / 200 + 10 = 20.
    ''' </summary>
    Public Function inverseScaleX(ByVal x As Integer) As Double
        Return x * ScaleWidth / pb.Width + ScaleLeft
    End Function

    Public Function inverseScaleY(ByVal y As Integer) As Double
        Return y * ScaleHeight / pb.Height + ScaleTop
    End Function


    ''' <summary>
    ''' CInt rounds to the nearest integer, with halves going to the even neighbour. It throws
    ''' OverflowException when the value lies outside the Integer range, which can happen for points
    ''' far off the chart.
    ''' </summary>
    Public Function ScaleX(ByVal x As Double) As Integer
        Return CInt((x - ScaleLeft) * pb.Width / ScaleWidth)
    End Function

    Public Function ScaleX(ByVal x As Date) As Integer
        Return CInt((x.ToOADate - ScaleLeft) * pb.Width / ScaleWidth)
    End Function

    Public Function ScaleY(ByVal y As Double) As Integer
        Return CInt((y - ScaleTop) * pb.Height / ScaleHeight)
    End Function

    Public Function ScaleY(ByVal y As Date) As Integer
        Return CInt((y.ToOADate - ScaleTop) * pb.Height / ScaleHeight)
    End Function

    Public Sub gPrint(ByVal t As String, ByVal x As Double, ByVal y As Double, ByVal f As Font, ByVal b As Brush, Optional ByVal Center As Boolean = False, Optional ByVal Vertical As Boolean = False)

        ' The text position becomes the new pen position, but FirstPoint is left unchanged.
        startX = (x - ScaleLeft) * pb.Width / ScaleWidth
        startY = (y - ScaleTop) * pb.Height / ScaleHeight

        If Vertical Then
            Dim format = New System.Drawing.StringFormat
            ' Vertical text is still raised by its measured height, and Center moves it up by half
            ' its length, the width it measures as a line.
            format.FormatFlags = System.Drawing.StringFormatFlags.DirectionVertical

            If Center Then startY = startY - gr.MeasureString(t, f).Width / 2
            gr.DrawString(t, f, b, startX, startY - gr.MeasureString(t, f).Height, format)

        Else

            ' Center shifts the text left by half its measured width so it straddles x.
            ' Subtracting the measured height below makes y the bottom edge of the text box rather
            ' than its top.
            If Center Then startX = startX - gr.MeasureString(t, f).Width / 2
            gr.DrawString(t, f, b, startX, startY - gr.MeasureString(t, f).Height)
        End If
    End Sub

    Public Sub gPrint(ByVal t As String, ByVal x As Date, ByVal y As Double, ByVal f As Font, ByVal b As Brush, Optional ByVal Center As Boolean = False, Optional ByVal Vertical As Boolean = False)

        startX = (x.ToOADate - ScaleLeft) * pb.Width / ScaleWidth
        startY = (y - ScaleTop) * pb.Height / ScaleHeight

        If Vertical Then
            Dim format = New System.Drawing.StringFormat
            format.FormatFlags = System.Drawing.StringFormatFlags.DirectionVertical

            If Center Then startY = startY - gr.MeasureString(t, f).Width / 2
            gr.DrawString(t, f, b, startX, startY - gr.MeasureString(t, f).Height, format)

        Else

            If Center Then startX = startX - gr.MeasureString(t, f).Width / 2
            gr.DrawString(t, f, b, startX, startY - gr.MeasureString(t, f).Height)
        End If
    End Sub

    Public Sub PlotCross(ByVal X As Single, ByVal Y As Single, ByVal p As Pen, ByVal size As Integer)
        ' With On Error Resume Next, a failing statement is skipped and execution carries on.
        ' FirstPoint is therefore still cleared even if a draw call throws.
        On Error Resume Next

        startX = (X - ScaleLeft) * pb.Width / ScaleWidth
        startY = (Y - ScaleTop) * pb.Height / ScaleHeight

        ' Each arm reaches size pixels to either side of the centre, whatever the scale, so
        ' markers keep their size on screen when the chart is zoomed.
        gr.DrawLine(p, startX - size, startY, startX + size, startY)
        gr.DrawLine(p, startX, startY - size, startX, startY + size)

        FirstPoint = False
    End Sub

    Public Sub PlotCross(ByVal X As Single, ByVal Y As Date, ByVal p As Pen, ByVal size As Integer)
        ' This overload matches the single-value one except that Y is a Date converted to days.
        On Error Resume Next

        startX = (X - ScaleLeft) * pb.Width / ScaleWidth
        startY = (Y.ToOADate - ScaleTop) * pb.Height / ScaleHeight

        gr.DrawLine(p, startX - size, startY, startX + size, startY)
        gr.DrawLine(p, startX, startY - size, startX, startY + size)

        FirstPoint = False
    End Sub

    Public Sub PlotCross(ByVal X As Date, ByVal Y As Single, ByVal p As Pen, ByVal size As Integer)
        On Error Resume Next

        startX = (X.ToOADate - ScaleLeft) * pb.Width / ScaleWidth
        startY = (Y - ScaleTop) * pb.Height / ScaleHeight

        gr.DrawLine(p, startX - size, startY, startX + size, startY)
        gr.DrawLine(p, startX, startY - size, startX, startY + size)

        FirstPoint = False
    End Sub

    Public Sub PlotBox(ByVal X As Single, ByVal Y As Single, ByVal p As Pen, ByVal b As Brush, ByVal size As Integer)
        On Error Resume Next

        startX = (X - ScaleLeft) * pb.Width / ScaleWidth
        startY = (Y - ScaleTop) * pb.Height / ScaleHeight

        ' The fill is drawn before the outline so the pen edge is not covered. The square is 2 *
        ' size pixels wide and centred on the point.
        gr.FillRectangle(b, startX - size, startY - size, size * 2, size * 2)
        gr.DrawRectangle(p, startX - size, startY - size, size * 2, size * 2)

        FirstPoint = False
    End Sub

    Public Sub PlotBox(ByVal X As Date, ByVal Y As Single, ByVal p As Pen, ByVal b As Brush, ByVal size As Integer)
        ' These PlotBox overloads differ only in which axis takes a Date.
        On Error Resume Next

        startX = (X.ToOADate - ScaleLeft) * pb.Width / ScaleWidth
        startY = (Y - ScaleTop) * pb.Height / ScaleHeight

        gr.FillRectangle(b, startX - size, startY - size, size * 2, size * 2)
        gr.DrawRectangle(p, startX - size, startY - size, size * 2, size * 2)

        FirstPoint = False
    End Sub


    Public Sub PlotBox(ByVal X As Single, ByVal Y As Date, ByVal p As Pen, ByVal b As Brush, ByVal size As Integer)
        On Error Resume Next

        startX = (X - ScaleLeft) * pb.Width / ScaleWidth
        startY = (Y.ToOADate - ScaleTop) * pb.Height / ScaleHeight

        gr.FillRectangle(b, startX - size, startY - size, size * 2, size * 2)

        gr.DrawRectangle(p, startX - size, startY - size, size * 2, size * 2)

        FirstPoint = False
    End Sub


    ''' <summary>
    ''' Repeated calls draw a polyline, and each segment starts where the previous call ended. The
    ''' first call after construction, Resize or FirstPoint = True only sets the start point. This
    ''' overload has no distance check, unlike the Date-X one below.
    ''' </summary>
    Public Sub Line(ByVal x As Double, ByVal y As Double, ByVal p As Pen)
        On Error Resume Next

        Dim endX, endY As Single
        endX = (x - ScaleLeft) * pb.Width / ScaleWidth
        endY = (y - ScaleTop) * pb.Height / ScaleHeight

        If Not FirstPoint Then gr.DrawLine(p, startX, startY, endX, endY)
        startX = endX
        startY = endY
        FirstPoint = False
    End Sub

    Public Sub Line(ByVal x As Date, ByVal y As Double, ByVal p As Pen)
        On Error Resume Next

        Dim endX, endY As Single
        ' Y stays numeric here while X is converted to days.
        endX = (x.ToOADate - ScaleLeft) * pb.Width / ScaleWidth
        endY = (y - ScaleTop) * pb.Height / ScaleHeight

        ' When the previous Y is more than a million pixels away, no segment is drawn from it, but
        ' the pen position still moves to the new point.
        If Math.Abs(startY) > 1000000 Then FirstPoint = True
        If Not FirstPoint Then gr.DrawLine(p, startX, startY, endX, endY)
        startX = endX
        startY = endY
        FirstPoint = False

    End Sub

    Public Sub Line(ByVal x As Double, ByVal y As Date, ByVal p As Pen)
        On Error Resume Next

        Dim endX, endY As Single
        ' The Date-Y overload has the same flow as the Double one, with only Y converted.
        endX = (x - ScaleLeft) * pb.Width / ScaleWidth
        endY = (y.ToOADate - ScaleTop) * pb.Height / ScaleHeight

        If Not FirstPoint Then gr.DrawLine(p, startX, startY, endX, endY)
        startX = endX
        startY = endY
        FirstPoint = False

    End Sub

    ''' <summary>
    ''' These locals hide the pen-position fields; the pen position is then set to the line's end,
    ''' so a single-point Line that follows goes on from there.
    ''' </summary>
    Public Sub Line(ByVal x1 As Single, ByVal y1 As Single, ByVal x2 As Single, ByVal y2 As Single, ByVal p As Pen)
        On Error Resume Next

        Dim startX, startY As Single
        ' Both ends are scaled independently of the pen position, so this draws even while
        ' FirstPoint is True.
        startX = (x1 - ScaleLeft) * pb.Width / ScaleWidth
        startY = (y1 - ScaleTop) * pb.Height / ScaleHeight
        Dim endX, endY As Single
        endX = (x2 - ScaleLeft) * pb.Width / ScaleWidth
        endY = (y2 - ScaleTop) * pb.Height / ScaleHeight

        gr.DrawLine(p, startX, startY, endX, endY)
        Me.startX = endX : Me.startY = endY

        FirstPoint = False
    End Sub

    Public Sub Line(ByVal x1 As Date, ByVal y1 As Single, ByVal x2 As Date, ByVal y2 As Single, ByVal p As Pen)
        On Error Resume Next

        Dim startX, startY As Single
        ' The same two-point line, with both X values taken as dates.
        startX = (x1.ToOADate - ScaleLeft) * pb.Width / ScaleWidth
        startY = (y1 - ScaleTop) * pb.Height / ScaleHeight
        Dim endX, endY As Single
        endX = (x2.ToOADate - ScaleLeft) * pb.Width / ScaleWidth
        endY = (y2 - ScaleTop) * pb.Height / ScaleHeight

        gr.DrawLine(p, startX, startY, endX, endY)
        Me.startX = endX : Me.startY = endY

        FirstPoint = False
    End Sub

    Public Sub Line(ByVal x1 As Single, ByVal y1 As Date, ByVal x2 As Single, ByVal y2 As Date, ByVal p As Pen)
        On Error Resume Next

        Dim startX, startY As Single
        ' The same two-point line, with both Y values taken as dates.
        startX = (x1 - ScaleLeft) * pb.Width / ScaleWidth
        startY = (y1.ToOADate - ScaleTop) * pb.Height / ScaleHeight
        Dim endX, endY As Single
        endX = (x2 - ScaleLeft) * pb.Width / ScaleWidth
        endY = (y2.ToOADate - ScaleTop) * pb.Height / ScaleHeight

        gr.DrawLine(p, startX, startY, endX, endY)
        Me.startX = endX : Me.startY = endY

        FirstPoint = False
    End Sub


    Public Sub Rectangle(ByVal x1 As Single, ByVal y1 As Single, ByVal x2 As Single, ByVal y2 As Single, ByVal p As Pen, ByVal b As Brush)
        On Error Resume Next


        Dim startX, startY As Single
        ' Unlike Line, the rectangle methods leave the pen position and FirstPoint untouched,
        ' because these names are local.
        startX = (x1 - ScaleLeft) * pb.Width / ScaleWidth
        startY = (y1 - ScaleTop) * pb.Height / ScaleHeight
        Dim endX, endY As Single
        endX = (x2 - ScaleLeft) * pb.Width / ScaleWidth
        endY = (y2 - ScaleTop) * pb.Height / ScaleHeight

        ' Min and Abs allow the corners in any order. This matters with a flipped Y axis: with
        ' ScaleTop 100, ScaleHeight -100 and a 200-pixel box, y1 = 10 maps to 180 and y2 = 20 to
        ' 160. Without Min and Abs the height would be -20 and nothing would be drawn.
        gr.FillRectangle(b, Math.Min(startX, endX), Math.Min(startY, endY), Math.Abs(endX - startX), Math.Abs(endY - startY))
        gr.DrawRectangle(p, Math.Min(startX, endX), Math.Min(startY, endY), Math.Abs(endX - startX), Math.Abs(endY - startY))

    End Sub

    Public Sub Rectangle(ByVal x1 As Date, ByVal y1 As Single, ByVal x2 As Date, ByVal y2 As Single, ByVal p As Pen, ByVal b As Brush)
        On Error Resume Next


        Dim startX, startY As Single
        ' This overload converts the Date X corners to days and otherwise works like the Single
        ' one.
        startX = (x1.ToOADate - ScaleLeft) * pb.Width / ScaleWidth
        startY = (y1 - ScaleTop) * pb.Height / ScaleHeight
        Dim endX, endY As Single
        endX = (x2.ToOADate - ScaleLeft) * pb.Width / ScaleWidth
        endY = (y2 - ScaleTop) * pb.Height / ScaleHeight

        gr.FillRectangle(b, Math.Min(startX, endX), Math.Min(startY, endY), Math.Abs(endX - startX), Math.Abs(endY - startY))
        gr.DrawRectangle(p, Math.Min(startX, endX), Math.Min(startY, endY), Math.Abs(endX - startX), Math.Abs(endY - startY))

    End Sub

    Public Sub Rectangle(ByVal x1 As Single, ByVal y1 As Date, ByVal x2 As Single, ByVal y2 As Date, ByVal p As Pen, ByVal b As Brush)
        On Error Resume Next


        Dim startX, startY As Single
        ' This overload converts the Date Y corners to days and otherwise works like the Single
        ' one.
        startX = (x1 - ScaleLeft) * pb.Width / ScaleWidth
        startY = (y1.ToOADate - ScaleTop) * pb.Height / ScaleHeight
        Dim endX, endY As Single
        endX = (x2 - ScaleLeft) * pb.Width / ScaleWidth
        endY = (y2.ToOADate - ScaleTop) * pb.Height / ScaleHeight

        gr.FillRectangle(b, Math.Min(startX, endX), Math.Min(startY, endY), Math.Abs(endX - startX), Math.Abs(endY - startY))
        gr.DrawRectangle(p, Math.Min(startX, endX), Math.Min(startY, endY), Math.Abs(endX - startX), Math.Abs(endY - startY))


    End Sub

    ''' <summary>
    ''' The drawing methods only paint the bitmap and never refresh the box. Callers invoke this to
    ''' make a batch of drawing visible; Clear and Load refresh on their own.
    ''' </summary>
    Public Sub Refresh()
        pb.Refresh()
    End Sub

    ''' <summary>
    ''' Copies the other graph's image, so later drawing here does not change g; this graph's old
    ''' bitmap and Graphics are disposed. The scale settings are not copied.
    ''' </summary>
    Public Sub Load(ByVal g As Graph)
        bm = CType(g.bm.Clone, Bitmap)
        ShowBitmap()
        ' The refresh here shows the copied image at once.
        pb.Refresh()
    End Sub

    'properties
    Public Property Left() As Integer
        Get
            ' Left, Width, Top and Height pass straight through to the picture box.
            Return pb.Left
        End Get

        Set(ByVal value As Integer)
            pb.Left = value
        End Set
    End Property

    Public Property Width() As Integer
        Get
            Return pb.Width
        End Get

        Set(ByVal value As Integer)
            ' Changing the box size leaves the bitmap and the Scale fields alone. Call Resize
            ' afterwards to get a matching bitmap.
            pb.Width = value
        End Set
    End Property

    Public Property Top() As Integer
        Get
            Return pb.Top
        End Get

        Set(ByVal value As Integer)
            pb.Top = value
        End Set
    End Property

    Public Property Height() As Integer
        Get
            Return pb.Height
        End Get

        Set(ByVal value As Integer)
            pb.Height = value
        End Set
    End Property

    ''' <summary>
    ''' As the Default property, this lets callers write g(x, y). The coordinates are bitmap pixels,
    ''' not chart units, and Bitmap.GetPixel throws for points outside the bitmap.
    ''' </summary>
    Default Public ReadOnly Property GetPixel(ByVal x As Integer, ByVal y As Integer) As System.Drawing.Color
        Get
            Return bm.GetPixel(x, y)
        End Get
    End Property


    Public Sub Clear()
        ' Clear keeps the scale, the pen position and FirstPoint, so a following single-point Line
        ' still joins from the old pen position.
        gr.Clear(pb.BackColor)
        pb.Refresh()
    End Sub

    ''' <summary>
    ''' Holds two separate snapshots, a normal one and a map one, chosen by UseMap. The snapshot
    ''' replaced is disposed.
    ''' </summary>
    Public Sub Save(Optional UseMap As Boolean = False)
        ' The null-conditional call makes the first Save of each kind work when no snapshot exists
        ' yet.
        If UseMap Then bmMap?.Dispose() Else bmSave?.Dispose()
        ' The clone is taken from the bitmap currently being drawn on, so anything drawn after
        ' this call is left out of the snapshot.
        If UseMap Then bmMap = bm.Clone Else bmSave = bm.Clone
    End Sub

    Public Sub Restore(Optional UseMap As Boolean = False)
        ' Restores a clone, so the same snapshot can be restored many times. Calling this before
        ' the matching Save leaves nothing to clone and throws. The picture box is not refreshed
        ' here. The bitmap and Graphics replaced are disposed.
        If UseMap Then bm = bmMap.Clone Else bm = bmSave.Clone
        ShowBitmap()
    End Sub

    ''' <summary>
    ''' Shows bm in the picture box and draws on it from now on; the bitmap and Graphics it replaces
    ''' are disposed.
    ''' </summary>
    Private Sub ShowBitmap()
        ' The old objects are captured first because pb.Image and gr are overwritten below. The
        ' constructor does not use this method because gr is still Nothing there.
        Dim oldGr As Graphics = gr, oldBm As Image = pb.Image
        pb.Image = bm
        gr = System.Drawing.Graphics.FromImage(bm)
        ' Disposal happens only after the box points at the new image, so the box never holds a
        ' disposed bitmap.
        oldGr.Dispose() : oldBm.Dispose()
    End Sub

End Class
