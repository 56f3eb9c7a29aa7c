' Redraws everything shown for the location message selected by CLoc: it highlights that message's
' grid row and shows its comments, then draws on gPlot the dawn and dusk depth readings, the light
' levels, the fitted longitude curves and the sea-surface temperature marks. When latitude is
' calibrated and processed, it also draws the modelled light curve across the plot window and the
' latitude MSD curve on gMSDPlot. The form fields prevRow, PlotStartDate, PlotEndDate and Lat
' carry state between calls. The axes and time window are rebuilt only when the row changes or
' ForceNewAxes is set, so later drawing relies on the window left by an earlier call.
Imports System.Drawing.Drawing2D
Partial Class frmGPE
    Inherits System.Windows.Forms.Form

#Region "Declarations"
#End Region

#Region "Graphics"

    ''' <summary>
    ''' With ForceNewAxes False and the same row as last time, only the plot contents are redrawn
    ''' and the existing axes and time window are kept.
    ''' </summary>
    Public Sub DisplayRecord(Optional ByVal ForceNewAxes As Boolean = False)
        Dim ZenithSpot As Single
        Dim TempZenith As Single
        Dim PrevZenith As Single
        Dim LonFit As LongitudeFit
        Dim PrevLonFit As LongitudeFit
        Dim PlotDate As Date
        Dim Interval As Short
        Dim DepthI As Short
        Dim PlotLength As Short
        Dim PenWidth As Short
        Dim savpen As New Pen(Color.Red, 1)
        ' Any runtime error jumps to lExit, whose Resume Next carries on at the statement after
        ' the failing one, so drawing continues past a bad value instead of stopping.
        On Error GoTo lExit
        ' A negative CLoc means no message is selected; the pen is disposed before leaving.
        If CLoc < 0 Then savpen.Dispose() : Exit Sub
        ' The longitude menu is only enabled when the message is a dawn/dusk pair.
        mnuLongitude1.Enabled = (LocMessage(CLoc).Type = DawnDuskType.Pair)
        'still something in the array

        'if the row hasn't changed then don't chnage anything in the flex grid
        If CLoc <> prevRow - 1 Then 'we need to display a new message
            ' A different record has its own time span, so the axes must be rebuilt whatever the
            ' caller passed.
            ForceNewAxes = True
            ' The old highlight is cleared only for a row inside the grid; row 0 is skipped.
            If prevRow > 0 And prevRow < flxMessage.Rows Then
                With flxMessage
                    .Row = prevRow
                    .Col = 1
                    .ColSel = .Cols - 1
                    .CellBackColor = SystemColors.Window
                End With
            End If

            ' Grid row CLoc+1 holds message CLoc. A row above the view is scrolled to directly;
            ' otherwise TopRow is stepped down to the next row of non-zero height (hidden rows are
            ' passed over) until the target row is visible.
            If flxMessage.TopRow > CLoc Then 'it is above the visible range
                flxMessage.TopRow = CLoc + 1
            Else
                flxMessage.Height = 153        'see if there is a problem
                flxMessage.Refresh()
                Do Until flxMessage.RowIsVisible(CLoc + 1)
                    For DepthI = flxMessage.TopRow + 1 To flxMessage.Rows
                        If flxMessage.RowHeight(DepthI) <> 0 Then
                            flxMessage.TopRow = DepthI
                            Exit For
                        End If
                    Next DepthI
                Loop
                ' The top row found at the smaller height is reapplied after the grid is set back
                ' to 156, so the scroll position is kept after the resize.
                DepthI = flxMessage.TopRow          'check this puppy.
                flxMessage.Height = 156
                flxMessage.TopRow = DepthI
            End If

            ' Columns 1 to the last are shaded cyan as the selection, and the current column is
            ' then returned to 0.
            With flxMessage
                .Row = CLoc + 1
                .Col = 1
                .ColSel = .Cols - 1
                .CellBackColor = Color.Cyan
                .Col = 0
            End With
            txtComments.Text = LocMessage(CLoc).Comments.TrimEnd
            txtSysComments.Text = LocMessage(CLoc).SysComments.TrimEnd
            ' prevRow holds the grid row, one more than CLoc, which is why the row test above
            ' subtracts 1.
            prevRow = flxMessage.Row
        End If
        'Set up the Graph
        gPlot.Clear()
        If ForceNewAxes Then
            gGraph.Clear()
            ' Everything on gPlot uses the left 0–255 scale. Depths are drawn as (depth+40)/2, so
            ' the right axis from -40 to 470 lines up with it: -40 maps to 0, 470 to 255, and a
            ' depth of 100 to 70.
            Graphing.AxisLeft(gGraph, gPlot, "LightLevel", 0, 255, 0, 20, False, False, False, False)
            Graphing.AxisRight(gGraph, gPlot, "Depth", -40, 470, -40, 40)
            'need to do the left line, scaled 0:255
            'might be nice to have the usual units marked on the axis
            DepthI = LocMessage(CLoc).Dusk.timedate(0).Hour - 1
            ' The window starts at the whole hour one hour before the first dusk sample. For
            ' example, 18:40 gives 17:00 the same day, and 00:20 gives hour -1, which wraps to
            ' 23:00 on the previous day.
            If DepthI >= 0 Then
                PlotStartDate = LocMessage(CLoc).Dusk.timedate(0).Date.AddHours(DepthI)
            Else 'hour is zero
                DepthI += 24
                PlotStartDate = LocMessage(CLoc).Dusk.timedate(0).Date.AddHours(DepthI).AddDays(-1)
            End If
            ' The window runs two hours past the whole hours to the last dawn sample. For example,
            ' a start of 17:00 and a last dawn sample at 06:00 next day gives 13 + 2 = 15 hours,
            ' so the window ends at 08:00.
            PlotLength = DateDiff(DateInterval.Hour, PlotStartDate, LocMessage(CLoc).Dawn.timedate(LocHeader.nLL - 1)) + 2
            ' If the last dawn sample is not after the start, a 24-hour window is used.
            If PlotLength <= 0 Then PlotLength = 24 'take a stab
            PlotEndDate = PlotStartDate.AddHours(PlotLength)

            ' Dates are passed as OLE automation day numbers, so a tick step of 1/24 puts a tick
            ' every hour.
            Graphing.AxisBottom(gGraph, gPlot, "Date", PlotStartDate.ToOADate, PlotEndDate.ToOADate, PlotStartDate.ToOADate, 1 / 24, True, False, False, False)

        End If

        'first do the little mark that the data is gone.
        If LocMessage(CLoc).Dawn.Depth(0) = -50 Then 'data gone the depths won't be correct so we do something clever
            ' A first dawn depth of -50 marks lost depth data. Instead of per-sample crosses, only
            ' the minDepth..maxDepth band over each twilight span is drawn, then the per-sample
            ' depth crosses are skipped.
            Dim DepthBrush As New HatchBrush(HatchStyle.DiagonalCross, Color.Cyan, Color.White)
            With LocMessage(CLoc).Dawn
                If .minDepth = .maxDepth Then 'same spot
                    ' savpen is shared with later drawing, so its width and colour are put back to
                    ' red, width 1, straight after this line is drawn.
                    savpen.Width = 2
                    savpen.Color = Color.Cyan
                    gPlot.Line(.timedate(0), (.minDepth + 40) / 2, .timedate(LocHeader.nLL - 1), (.maxDepth + 40) / 2, savpen)
                    savpen.Color = Color.Red
                    savpen.Width = 1
                Else
                    ' When the depths differ, the band is a cross-hatched rectangle between the
                    ' first and last sample times.
                    gPlot.Rectangle(.timedate(0), (.minDepth + 40) / 2, .timedate(LocHeader.nLL - 1), (.maxDepth + 40) / 2, Pens.Cyan, DepthBrush)
                End If
            End With
            With LocMessage(CLoc).Dusk
                If .minDepth = .maxDepth Then 'same spot
                    savpen.Width = 2
                    savpen.Color = Color.Cyan
                    gPlot.Line(.timedate(0), (.minDepth + 40) / 2, .timedate(LocHeader.nLL - 1), (.maxDepth + 40) / 2, savpen)
                    savpen.Color = Color.Red
                    savpen.Width = 1
                Else
                    gPlot.Rectangle(.timedate(0), (.minDepth + 40) / 2, .timedate(LocHeader.nLL - 1), (.maxDepth + 40) / 2, Pens.Cyan, DepthBrush)
                End If
            End With
            ' The brush is disposed here because the GoTo jumps past the rest of this block.
            DepthBrush.Dispose()
            GoTo maskcontinue
        End If

        With LocMessage(CLoc).Dusk
            ' Dawn and dusk are walked together over the same nLL samples. A depth cross is drawn
            ' heavy (width 5) when that sample's light level is positive and thin otherwise.
            For DepthI = 0 To LocHeader.nLL - 1
                If .LL(DepthI) > 0 Then
                    PenWidth = 5
                Else
                    PenWidth = 1
                End If
                gPlot.PlotCross(.timedate(DepthI), (.Depth(DepthI) + 40) / 2, Pens.Cyan, PenWidth)
                If LocMessage(CLoc).Dawn.LL(DepthI) > 0 Then
                    PenWidth = 5
                Else
                    PenWidth = 1
                End If
                gPlot.PlotCross(LocMessage(CLoc).Dawn.timedate(DepthI), (LocMessage(CLoc).Dawn.Depth(DepthI) + 40) / 2, Pens.Cyan, PenWidth)
            Next DepthI
        End With

maskcontinue:
        ' Zero light levels are not drawn and negative ones are drawn thin at their absolute
        ' value. Positive ones are drawn at width 5 when ZenithInLimits returns 0 for the sun's
        ' zenith at that time, and at width 3 otherwise.
        For DepthI = 0 To LocHeader.nLL - 1 'these are the light levels
            If LocMessage(CLoc).Dusk.LL(DepthI) <> 0 Then
                If LocMessage(CLoc).Dusk.LL(DepthI) > 0 Then
                    ZenithSpot = solarzenith(LocMessage(CLoc).Latitude, LocMessage(CLoc).Longitude, LocMessage(CLoc).Dusk.timedate(DepthI), False)
                    If ZenithInLimits(ZenithSpot) = 0 Then
                        PenWidth = 5
                    Else
                        PenWidth = 3
                    End If
                Else
                    PenWidth = 1
                End If
                gPlot.PlotCross(LocMessage(CLoc).Dusk.timedate(DepthI), Math.Abs(LocMessage(CLoc).Dusk.LL(DepthI)), Pens.Black, PenWidth)
            End If
            If LocMessage(CLoc).Dawn.LL(DepthI) <> 0 Then
                If LocMessage(CLoc).Dawn.LL(DepthI) > 0 Then
                    ZenithSpot = solarzenith(LocMessage(CLoc).Latitude, LocMessage(CLoc).Longitude, LocMessage(CLoc).Dawn.timedate(DepthI), False)
                    If ZenithInLimits(ZenithSpot) = 0 Then
                        PenWidth = 5
                    Else
                        PenWidth = 3
                    End If
                Else
                    PenWidth = 1
                End If
                gPlot.PlotCross(LocMessage(CLoc).Dawn.timedate(DepthI), Math.Abs(LocMessage(CLoc).Dawn.LL(DepthI)), Pens.Black, PenWidth)
            End If
        Next DepthI
        'Plot the Longitude fit
        LonFit = LocMessage(CLoc).Dusk.LongFit
        PrevLonFit = LocMessage(CLoc).Dawn.LongFit

        ' The dusk fit is drawn as DayLL*(1-exp((t-Time)*Slope)), with t in OLE days, every 15
        ' minutes from an hour before the first dusk sample to just past an hour after the last.
        ' It is 0 at t = Time; with Slope -24, one hour later it is DayLL*(1-e^-1), about
        ' 0.63*DayLL. gSet places the first point and each Line call takes the next point of the
        ' curve.
        PlotDate = LocMessage(CLoc).Dusk.timedate(0).AddHours(-1)
        gPlot.gSet(PlotDate, LonFit.DayLL * (1 - Math.Exp((PlotDate.ToOADate - LonFit.Time.ToOADate) * LonFit.Slope)))
        Do
            PlotDate = PlotDate.AddMinutes(15)
            gPlot.Line(PlotDate, LonFit.DayLL * (1 - Math.Exp((PlotDate.ToOADate - LonFit.Time.ToOADate) * LonFit.Slope)), Pens.Lime)
        Loop Until PlotDate > LocMessage(CLoc).Dusk.timedate(LocHeader.nLL - 1).AddHours(1)

        ' The dawn fit is drawn the same way over the dawn samples.
        PlotDate = LocMessage(CLoc).Dawn.timedate(0).AddHours(-1)
        gPlot.gSet(PlotDate, PrevLonFit.DayLL * (1 - Math.Exp((PlotDate.ToOADate - PrevLonFit.Time.ToOADate) * PrevLonFit.Slope)))
        Do
            PlotDate = PlotDate.AddMinutes(15)
            gPlot.Line(PlotDate, PrevLonFit.DayLL * (1 - Math.Exp((PlotDate.ToOADate - PrevLonFit.Time.ToOADate) * PrevLonFit.Slope)), Pens.Lime)
        Loop Until PlotDate > LocMessage(CLoc).Dawn.timedate(LocHeader.nLL - 1).AddHours(1)

        'plot the sst if the file type provides it.
        If LocHeader.Source = 3 Or LocHeader.Source = 4 Or LocHeader.Source = 10 Or LocHeader.Source = 20 Or LocHeader.Source = 1 Then
            Dim SSTPen As New Pen(Color.Blue, 2), SSTFont As New Font("Arial", 10), SSTBrush As New SolidBrush(Color.Blue)
            ' Times at or before OLE day 0, which includes an unset Date, are treated as having no
            ' SST reading.
            If LocMessage(CLoc).Dusk.SSTtime.ToOADate > 0 Then
                ' The SST is shown as a one-hour bar at its depth on the depth scaling, labelled
                ' in degrees Celsius with two decimals.
                gPlot.Line(LocMessage(CLoc).Dusk.SSTtime, (LocMessage(CLoc).Dusk.SSTdepth + 40) / 2, LocMessage(CLoc).Dusk.SSTtime.AddHours(1), (LocMessage(CLoc).Dusk.SSTdepth + 40) / 2, SSTPen)
                gPlot.gPrint(Format(LocMessage(CLoc).Dusk.SST, "#0.00") & Chr(176) & "C", LocMessage(CLoc).Dusk.SSTtime, (LocMessage(CLoc).Dusk.SSTdepth + 40) / 2, SSTFont, SSTBrush, False, False)
            End If
            If LocMessage(CLoc).Dawn.SSTtime.ToOADate > 0 Then
                gPlot.Line(LocMessage(CLoc).Dawn.SSTtime, (LocMessage(CLoc).Dawn.SSTdepth + 40) / 2, LocMessage(CLoc).Dawn.SSTtime.AddHours(1), (LocMessage(CLoc).Dawn.SSTdepth + 40) / 2, SSTPen)
                gPlot.gPrint(Format(LocMessage(CLoc).Dawn.SST, "#0.00") & Chr(176) & "C", LocMessage(CLoc).Dawn.SSTtime, (LocMessage(CLoc).Dawn.SSTdepth + 40) / 2, SSTFont, SSTBrush, False, False)
            End If
            SSTPen.Dispose() : SSTFont.Dispose() : SSTBrush.Dispose()
        End If

        ' The midnight marker is drawn only when MidSomething holds a date other than OLE day 0.
        If LocMessage(CLoc).MidSomething <> Date.FromOADate(0) Then
            PlotMidnight(LocMessage(CLoc).MidSomething, LocMessage(CLoc).Midnight)
        End If
        'Plot Latitude
        If LocHeader.LatCalibrated And LocMessage(CLoc).LatProcessed Then
            pctPlot.ForeColor = Color.Red
            Lat = LocMessage(CLoc).Latitude
            Dim Longitude As Single
            Longitude = LocMessage(CLoc).Longitude
            ' The first point of the modelled curve uses the zenith at PlotStartDate. The light
            ' level comes from the header's model (Gompertz, logistic or arctangent) with
            ' coefficients ZtoLLcoef(0..3), less the dusk cloud cover and the latitude offset.
            ZenithSpot = solarzenith(Lat, Longitude, PlotStartDate, False)
            Select Case LocHeader.Model
                Case 0 'Gompertz
                    TempZenith = LocHeader.ZtoLLcoef(3) + LocHeader.ZtoLLcoef(2) * Math.Exp(-Math.Exp((ZenithSpot - LocHeader.ZtoLLcoef(0)) * LocHeader.ZtoLLcoef(1)))
                Case 1 'Logistic
                    TempZenith = LocHeader.ZtoLLcoef(3) + LocHeader.ZtoLLcoef(2) / (1 + Math.Exp((ZenithSpot - LocHeader.ZtoLLcoef(0)) * LocHeader.ZtoLLcoef(1)))
                Case 2 'ArcTan
                    TempZenith = LocHeader.ZtoLLcoef(3) + LocHeader.ZtoLLcoef(2) * (0.5 + Math.Atan(-(ZenithSpot - LocHeader.ZtoLLcoef(0)) * LocHeader.ZtoLLcoef(1)) / Math.PI)
            End Select
            TempZenith = TempZenith - LocMessage(CLoc).Dusk.CloudCover - LocMessage(CLoc).LatOffset
            gPlot.gSet(PlotStartDate, TempZenith)
            PlotDate = PlotStartDate.AddMinutes(5)
            ' The curve is stepped every 5 minutes to PlotEndDate. Points before MidSomething
            ' subtract the dusk cloud cover and later points the dawn cloud cover.
            Do
                ZenithSpot = solarzenith(Lat, Longitude, PlotDate, False)
                Select Case LocHeader.Model
                    Case 0 'Gompertz
                        If PlotDate < LocMessage(CLoc).MidSomething Then
                            ' And binds tighter than Or, so a segment is drawn at width 2 when
                            ' either of its ends has a zenith inside minZ..maxZ. On the first pass
                            ' PrevZenith is still 0.
                            If ZenithSpot >= LocHeader.minZ And ZenithSpot <= LocHeader.maxZ Or PrevZenith >= LocHeader.minZ And PrevZenith <= LocHeader.maxZ Then
                                savpen.Width = 2
                            Else
                                savpen.Width = 1
                            End If
                            TempZenith = LocHeader.ZtoLLcoef(3) + LocHeader.ZtoLLcoef(2) * Math.Exp(-Math.Exp((ZenithSpot - LocHeader.ZtoLLcoef(0)) * LocHeader.ZtoLLcoef(1))) - LocMessage(CLoc).Dusk.CloudCover - LocMessage(CLoc).LatOffset
                        Else
                            If ZenithSpot >= LocHeader.minZ And ZenithSpot <= LocHeader.maxZ Or PrevZenith >= LocHeader.minZ And PrevZenith <= LocHeader.maxZ Then
                                savpen.Width = 2
                            Else
                                savpen.Width = 1
                            End If
                            TempZenith = LocHeader.ZtoLLcoef(3) + LocHeader.ZtoLLcoef(2) * Math.Exp(-Math.Exp((ZenithSpot - LocHeader.ZtoLLcoef(0)) * LocHeader.ZtoLLcoef(1))) - LocMessage(CLoc).Dawn.CloudCover - LocMessage(CLoc).LatOffset
                        End If
                    Case 1 'Logistic
                        If PlotDate < LocMessage(CLoc).MidSomething Then
                            If ZenithSpot >= LocHeader.minZ And ZenithSpot <= LocHeader.maxZ Or PrevZenith >= LocHeader.minZ And PrevZenith <= LocHeader.maxZ Then
                                savpen.Width = 2
                            Else
                                savpen.Width = 1
                            End If
                            TempZenith = LocHeader.ZtoLLcoef(3) + LocHeader.ZtoLLcoef(2) / (1 + Math.Exp((ZenithSpot - LocHeader.ZtoLLcoef(0)) * LocHeader.ZtoLLcoef(1))) - LocMessage(CLoc).Dusk.CloudCover - LocMessage(CLoc).LatOffset
                        Else
                            If ZenithSpot >= LocHeader.minZ And ZenithSpot <= LocHeader.maxZ Or PrevZenith >= LocHeader.minZ And PrevZenith <= LocHeader.maxZ Then
                                savpen.Width = 2
                            Else
                                savpen.Width = 1
                            End If
                            TempZenith = LocHeader.ZtoLLcoef(3) + LocHeader.ZtoLLcoef(2) / (1 + Math.Exp((ZenithSpot - LocHeader.ZtoLLcoef(0)) * LocHeader.ZtoLLcoef(1))) - LocMessage(CLoc).Dawn.CloudCover - LocMessage(CLoc).LatOffset
                        End If
                    Case 2 'ArcTan
                        If PlotDate < LocMessage(CLoc).MidSomething Then
                            If ZenithSpot >= LocHeader.minZ And ZenithSpot <= LocHeader.maxZ Or PrevZenith >= LocHeader.minZ And PrevZenith <= LocHeader.maxZ Then
                                savpen.Width = 2
                            Else
                                savpen.Width = 1
                            End If
                            TempZenith = LocHeader.ZtoLLcoef(3) + LocHeader.ZtoLLcoef(2) * (0.5 + Math.Atan(-(ZenithSpot - LocHeader.ZtoLLcoef(0)) * LocHeader.ZtoLLcoef(1)) / Math.PI) - LocMessage(CLoc).Dusk.CloudCover - LocMessage(CLoc).LatOffset
                        Else
                            If ZenithSpot >= LocHeader.minZ And ZenithSpot <= LocHeader.maxZ Or PrevZenith >= LocHeader.minZ And PrevZenith <= LocHeader.maxZ Then
                                savpen.Width = 2
                            Else
                                savpen.Width = 1
                            End If
                            TempZenith = LocHeader.ZtoLLcoef(3) + LocHeader.ZtoLLcoef(2) * (0.5 + Math.Atan(-(ZenithSpot - LocHeader.ZtoLLcoef(0)) * LocHeader.ZtoLLcoef(1)) / Math.PI) - LocMessage(CLoc).Dawn.CloudCover - LocMessage(CLoc).LatOffset
                        End If
                End Select

                ' Each segment runs from the previous point to this one with the width just
                ' chosen.
                gPlot.Line(PlotDate, TempZenith, savpen)
                PlotDate = PlotDate.AddMinutes(5)
                ' The zenith is kept so the next segment can test both of its ends.
                PrevZenith = ZenithSpot
            Loop Until PlotDate > PlotEndDate

            'get the MSD plot
            gMSDPlot.Clear()
            ' Bins with Best of 9999 or more reset inRange, so the curve breaks there instead of
            ' joining across the gap.
            Dim inRange As Short = 0 'used as flag to see if in valid latitude range
            ' Bin i is latitude i/2 - 80, so the 321 bins cover -80 to +80 in half-degree steps;
            ' for example, bin 170 is 5. Bins with a positive LatNs Best are drawn green and 2
            ' wide, and the others red.
            For Interval = 0 To 320
                If LatMSD(Interval).Best < 9999 Then
                    If inRange = 0 Then
                        gMSDPlot.gSet(Interval / 2 - 80, LatMSD(Interval).Best)
                        inRange = 1
                    ElseIf LatNs(Interval).Best > 0 Then
                        savpen.Color = Color.Green
                        savpen.Width = 2
                        gMSDPlot.Line(Interval / 2 - 80, LatMSD(Interval).Best, savpen)
                        savpen.Width = 1
                    Else
                        savpen.Color = Color.Red
                        savpen.Width = 1
                        gMSDPlot.Line(Interval / 2 - 80, LatMSD(Interval).Best, savpen)
                    End If
                Else
                    inRange = 0
                End If
            Next Interval
            ' A vertical line marks the chosen latitude over the full height of the MSD plot.
            gMSDPlot.Line(Lat, gMSDPlot.ScaleTop, Lat, 0, Pens.Black)
            ' The north and south bounds are turned back into bins with lat*2+160 (for example,
            ' -12.5 gives 135), and each line rises to that bin's MSD value.
            gMSDPlot.Line(LocMessage(CLoc).LatNorth, 0, LocMessage(CLoc).LatNorth, LatMSD(CInt(LocMessage(CLoc).LatNorth * 2 + 160)).Best, Pens.Black)
            gMSDPlot.Line(LocMessage(CLoc).LatSouth, 0, LocMessage(CLoc).LatSouth, LatMSD(CInt(LocMessage(CLoc).LatSouth * 2 + 160)).Best, Pens.Black)
            gMSDPlot.Refresh()
        End If

        ' The plot is refreshed once, after all drawing, and the shared pen is disposed.
        gPlot.Refresh()
        savpen.Dispose()
        Exit Sub
' Resume Next returns to the statement after whichever one raised the error.
lExit:
        Resume Next
    End Sub

#End Region

End Class
