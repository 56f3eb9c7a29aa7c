Option Strict Off
Option Explicit On
Imports System.Math
Imports System.Drawing.Drawing2D
Imports System.Drawing


''' <summary>
''' Axis drawing shared by the plots; ticks go on Outer, grid and axis lines on Inner.
''' </summary>
Module Graphing
    ' Other code that deals with graphing.  Route all graph interactions through here!

    Sub AxisBottom(ByRef Outer As Graph, ByRef Inner As Graph, ByVal Title As String, ByVal BottomValue As Double, _
           ByVal TopValue As Double, ByVal BottomTick As Double, ByVal TickStep As Double, _
   Optional ByVal isHour As Boolean = False, Optional ByVal isLatLong As Boolean = False, _
   Optional ByVal isDate As Boolean = False, Optional ByVal grid As Boolean = False)

        ' Ticks start at BottomTick, not BottomValue, and labels use the first matching of isDate,
        ' isHour, isLatLong.
        Dim FontInfo As Font
        Dim FontBrush As SolidBrush
        Dim AxisPen As Pen
        Dim GridPen As Pen
        Dim LabelString As String
        Dim LabelLeft As Single  'screen position of label
        Dim LabelTop As Single
        Dim TickValue As Double      ' value at ticks

        Dim tempFloat As Single

        FontInfo = New Font("Arial", 8, FontStyle.Regular)
        FontBrush = New SolidBrush(Color.Black)
        AxisPen = New Pen(Color.Black, 1)

        GridPen = New Pen(Color.Gray, 1)
        GridPen.DashStyle = Drawing2D.DashStyle.Dot

        ' Draw tick marks & labels
        TickValue = BottomTick
        ' A zero step would never advance TickValue, so it becomes 1.
        If TickStep = 0 Then TickStep = 1
        ' add a little slop to the end of the for statement to ensure top value gets ticked
        While TickValue <= TopValue + 0.001 * (TopValue - BottomValue)
            ' Get Label
            LabelLeft = Inner.Left + (Inner.Width - 1) * (TickValue - BottomValue) / (TopValue - BottomValue)
            ' Tick x example: Inner.Left 50, Width 201, range 0–10, tick 5 gives 50 + 200 * 0.5 =
            ' 150.
            If isDate Then
                LabelString = Format(DateTime.FromOADate(TickValue), "ddMMMyy")
            ElseIf isHour Then
                LabelString = Format(DateTime.FromOADate(TickValue), "HH")
            ElseIf isLatLong Then
                ' Single copy, so the label shows single precision; wrapped into 0..360 inclusive,
                ' e.g. -90 becomes 270.
                tempFloat = TickValue
                If LocHeader.Use360long Then
                    While tempFloat > 360
                        tempFloat = tempFloat - 360
                    End While
                    While tempFloat < 0
                        tempFloat = tempFloat + 360
                    End While
                    LabelString = tempFloat.ToString
                Else
                    ' Wrapped into -180..180, e.g. 190 becomes -170 and reads "170W"; zero gets no
                    ' suffix.
                    While tempFloat > 180
                        tempFloat = tempFloat - 360
                    End While
                    While tempFloat < -180
                        tempFloat = tempFloat + 360
                    End While
                    LabelString = Abs(tempFloat).ToString
                    If tempFloat < 0 Then
                        LabelString = LabelString & "W"
                    ElseIf tempFloat > 0 Then
                        LabelString = LabelString & "E"
                    End If
                End If
            Else
                LabelString = CStr(TickValue)
            End If
            'tick marks are drawn on the outer
            Outer.gr.DrawLine(AxisPen, LabelLeft, Inner.Top + Inner.Height, LabelLeft, Inner.Top + Inner.Height + 5)
            If grid Then
                ' Inner draws in its own coordinates, hence the Inner.Left shift.
                Inner.gr.DrawLine(GridPen, LabelLeft - Inner.Left, 0, LabelLeft - Inner.Left, Inner.Height)
            End If
            ' Shifts by half the label width so the text centres on the tick.
            LabelLeft = LabelLeft - Outer.gr.MeasureString(LabelString, FontInfo).Width / 2 ' centre is at tick
            ' Label top sits half a text height below the plot bottom.
            LabelTop = Inner.Top + Inner.Height + Outer.gr.MeasureString(LabelString, FontInfo).Height / 2

            ' Center Numeric Strings at tick mark entre 
            Outer.gr.DrawString(LabelString, FontInfo, FontBrush, LabelLeft, LabelTop)

            ' Go back and draw another mark
            TickValue = TickValue + TickStep

        End While

        ' draw box around inner plot
        Outer.gr.DrawRectangle(AxisPen, Inner.Left - 1, Inner.Top - 1, Inner.Width + 1, Inner.Height + 1)

        ' draw axis line along bottom (ony needed if grid aren't drawm??)
        Inner.gr.DrawLine(AxisPen, 0, Inner.Height - 1, Inner.Width, Inner.Height - 1)

        If Title <> "" Then
            Outer.gPrint(Title, Inner.Left + Inner.Width / 2, Outer.Top + Outer.Height, FontInfo, Brushes.Black, True)
        End If


        Outer.Refresh()
        Inner.Refresh()

        ' set the inner graph scale
        Inner.ScaleLeft = BottomValue
        ' Set after drawing; the tick positions above are computed in pixels and do not use this
        ' scale.
        Inner.ScaleWidth = TopValue - BottomValue
        FontInfo.Dispose() : FontBrush.Dispose() : AxisPen.Dispose() : GridPen.Dispose()

    End Sub


    ' Axis labelling and calibration
    ' This sub calibrates the axes and draws value labels
    '  does not reference the Outer graph's scale properties
    Sub AxisLeft(ByRef Outer As Graph, ByRef Inner As Graph, ByVal Title As String, ByVal BottomValue As Double, _
                ByVal TopValue As Double, ByVal BottomTick As Double, ByVal TickStep As Double, _
        Optional ByVal inverted As Boolean = False, Optional ByVal isLatLong As Boolean = False, _
        Optional ByVal isDate As Boolean = False, Optional ByVal grid As Boolean = False)

        ' With inverted, BottomValue is at the top of the plot; grid lines are dotted gray.
        Dim FontInfo As Font
        Dim FontBrush As SolidBrush
        Dim AxisPen As Pen
        Dim GridPen As Pen
        Dim LabelString As String
        Dim LabelLeft As Single  'screen position of label
        Dim LabelTop As Single
        Dim TickValue As Double      ' value at ticks

        FontInfo = New Font("Arial", 8, FontStyle.Regular)
        FontBrush = New SolidBrush(Color.Black)
        AxisPen = New Pen(Color.Black, 1)

        GridPen = New Pen(Color.Gray, 1)
        GridPen.DashStyle = Drawing2D.DashStyle.Dot

        ' Draw tick marks & labels
        TickValue = BottomTick
        If TickStep = 0 Then TickStep = 1
        ' add a little slop to the end of the for statement to ensure top value gets ticked
        While TickValue <= TopValue + 0.001 * (TopValue - BottomValue)
            ' Get Label
            If inverted Then
                ' Example: Inner.Top 20, Height 101, range 0–10, tick 2 gives 20 + 100 * 0.2 = 40;
                ' non-inverted gives 20 + 100 * 0.8 = 100.
                LabelTop = Inner.Top + (Inner.Height - 1) * (TickValue - BottomValue) / (TopValue - BottomValue)
            Else
                LabelTop = Inner.Top + (Inner.Height - 1) * (1 - (TickValue - BottomValue) / (TopValue - BottomValue))
            End If
            If isDate Then
                LabelString = Format(DateTime.FromOADate(TickValue), "ddMMMyy")
            ElseIf isLatLong Then
                ' Latitude is not wrapped; the sign only picks S or N, and zero has no suffix.
                LabelString = Abs(TickValue).ToString
                If TickValue < 0 Then
                    LabelString = LabelString & "S"
                ElseIf TickValue > 0 Then
                    LabelString = LabelString & "N"
                End If
            Else
                LabelString = CStr(TickValue)
            End If
            ' tick marks drawn to the outer graph
            Outer.gr.DrawLine(AxisPen, Inner.Left - 5, LabelTop, Inner.Left, LabelTop)
            If grid Then Inner.gr.DrawLine(GridPen, 0, LabelTop - Inner.Top, Inner.Width, LabelTop - Inner.Top)
            ' Label's right edge ends 10 pixels left of the plot.
            LabelLeft = Inner.Left - 10 - Outer.gr.MeasureString(LabelString, FontInfo).Width
            ' Centres the label vertically on the tick.
            LabelTop = LabelTop - Outer.gr.MeasureString(LabelString, FontInfo).Height / 2

            ' Center Numeric Strings at tick mark entre 
            Outer.gr.DrawString(LabelString, FontInfo, FontBrush, LabelLeft, LabelTop)

            ' Go back and draw another mark
            TickValue = TickValue + TickStep

        End While

        ' draw box around graph
        Outer.gr.DrawRectangle(AxisPen, Inner.Left - 1, Inner.Top - 1, Inner.Width + 1, Inner.Height + 1)

        If Title <> "" Then
            Outer.gPrint(Title, 0, Inner.Top + Inner.Height / 2, FontInfo, Brushes.Black, True, True)
        End If

        Outer.Refresh()

        ' set the inner graph scale
        Inner.ScaleTop = If(inverted, BottomValue, TopValue)
        ' With inverted the scale is turned over as the ticks, labels and grid are, so BottomValue
        ' maps to the top.
        Inner.ScaleHeight = If(inverted, TopValue - BottomValue, BottomValue - TopValue)

        Inner.gr.DrawLine(AxisPen, 0, Inner.Height, 0, 0)
        Inner.Refresh()
        FontInfo.Dispose() : FontBrush.Dispose() : AxisPen.Dispose() : GridPen.Dispose()

    End Sub

    ''' <summary>
    ''' Blue, with no grid; labels start 10 pixels right of the plot.
    ''' </summary>
    Sub AxisRight(ByVal Outer As Graph, ByVal Inner As Graph, ByVal title As String, ByVal BottomValue As Double, _
        ByVal TopValue As Double, ByVal BottomTick As Double, ByVal TickStep As Double)
        ' Axis labelling and calibration
        ' This sub calibrates the axes and draws value labels
        ' Does not reference Outer graph's scale properties

        Dim FontInfo As Font
        Dim FontBrush As SolidBrush
        Dim AxisPen As Pen
        Dim LabelString As String
        Dim LabelLeft As Single  'screen position of label
        Dim LabelTop As Single
        Dim TickValue As Double      ' value at ticks
        Dim Size As SizeF

        FontInfo = New Font("Arial", 8, FontStyle.Regular)
        FontBrush = New SolidBrush(Color.Blue)
        AxisPen = New Pen(Color.Blue, 1)

        ' Draw tick marks & labels
        TickValue = BottomTick
        ' A zero step would never advance TickValue, so it becomes 1.
        If TickStep = 0 Then TickStep = 1
        ' add a little slop to the end of the for statement to ensure top value gets ticked
        While TickValue <= TopValue + 0.001 * (TopValue - BottomValue)
            ' Get Label
            LabelTop = Inner.Top + (Inner.Height - 1) * (1 - (TickValue - BottomValue) / (TopValue - BottomValue))
            LabelString = CStr(TickValue)
            ' draw tick marks at right
            Outer.gr.DrawLine(AxisPen, Inner.Left + Inner.Width, LabelTop, Inner.Left + Inner.Width + 5, LabelTop)
            LabelLeft = Inner.Left + Inner.Width + 10
            LabelTop = LabelTop - Outer.gr.MeasureString(LabelString, FontInfo).Height / 2

            ' Center Numeric Strings at tick mark center 
            Outer.gr.DrawString(LabelString, FontInfo, FontBrush, LabelLeft, LabelTop)

            ' Go back and draw another mark
            TickValue = TickValue + TickStep

        End While

        ' draw axis line along right
        Inner.gr.DrawLine(AxisPen, Inner.Width, Inner.Height, Inner.Width, 0)
        Inner.Refresh()

        ' Measured even for an empty title; its height sets how far the rotated title sits in from
        ' the right edge.
        Size = Outer.gr.MeasureString(title, FontInfo)
        If title <> "" Then
            Outer.gPrint(title, Outer.Left + Outer.Width - Size.Height, Inner.Top + Inner.Height / 2, FontInfo, FontBrush, True, True)
        End If
        Outer.Refresh()
        FontInfo.Dispose() : FontBrush.Dispose() : AxisPen.Dispose()

    End Sub

End Module
