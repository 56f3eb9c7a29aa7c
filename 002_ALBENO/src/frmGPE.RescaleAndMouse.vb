' Provides the menu commands and mouse handling for a form that edits location records, each
' holding dusk and dawn light-level readings, times and depths. The Rescale command toggles
' between two states. One scales each record's light levels toward the brightest reading taken
' after the header end date. The other undoes that scaling. Retime shifts every timestamp by a
' number of hours and recomputes longitude. The mouse handlers on the MSD plot set a latitude for
' the current record CLoc by dragging or clicking, reading the per-latitude tables LatMSD, LatNs,
' LatOffsets and LatLon at index latitude*2+160. On the light plot, clicks toggle single readings.
' Each handler updates both LocMessage and the matching flxMessage cells, then redraws. Mouse
' state passes between events through each picture box's Tag: "L" marks a latitude drag, and on
' the light plot the Tag holds a signed reading index or 99.
Option Explicit On

#Region " Imports "
Imports UKFSSTDriver
#End Region

Imports Microsoft.VisualBasic.Compatibility
Imports VB = Microsoft.VisualBasic
Partial Friend Class frmGPE
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The menu's Checked flag records whether the data are currently rescaled, so each click
    ''' either undoes the scaling or applies it and then flips the flag.
    ''' </summary>
    Sub mnuReScale_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuReScale.Click
        Dim il As Short
        Dim peakLL As integerDawnDusk
        Dim il2 As Short
        Dim scaleFactor As singleDawnDusk
        If mnuReScale.Checked Then
            'need to rescale all data to current scale
            With flxMessage
                For il = 0 To LocHeader.Nloc - 1
                    For il2 = 0 To LocHeader.nLL - 1
                        ' Undoes the scaling by dividing by the accumulated LLscale and rounding
                        ' with CShort; for example, a reading of 75 with LLscale 3 goes back to
                        ' 25.
                        LocMessage(il).Dusk.LL(il2) = CShort(LocMessage(il).Dusk.LL(il2) / LocMessage(il).Dusk.LLscale)
                        LocMessage(il).Dawn.LL(il2) = CShort(LocMessage(il).Dawn.LL(il2) / LocMessage(il).Dawn.LLscale)
                    Next
                    LocMessage(il).Dusk.LLscale = 1
                    LocMessage(il).Dawn.LLscale = 1
                    ' Column 8 shows "dusk | dawn" scale. Columns 15 to 26 hold dusk readings and
                    ' 27 to 38 hold dawn readings. Zero shows as blank, and Abs shows readings
                    ' negated by pctPlot_MouseDown as their magnitude.
                    .set_TextMatrix(il + 1, 8, Format(LocMessage(il).Dusk.LLscale, "0.00") & " | " & Format(LocMessage(il).Dawn.LLscale, "0.00"))
                    For il2 = 0 To LocHeader.nLL - 1
                        If LocMessage(il).Dusk.LL(il2) <> 0 Then
                            .set_TextMatrix(il + 1, 15 + il2, CStr(Math.Abs(LocMessage(il).Dusk.LL(il2))))
                        Else
                            .set_TextMatrix(il + 1, 15 + il2, "")
                        End If
                        If LocMessage(il).Dawn.LL(il2) <> 0 Then
                            .set_TextMatrix(il + 1, 15 + il2 + 12, CStr(Math.Abs(LocMessage(il).Dawn.LL(il2))))
                        Else
                            .set_TextMatrix(il + 1, 15 + il2 + 12, "")
                        End If
                    Next
                Next
                mnuReScale.Checked = False
                Call DisplayRecord(False)
            End With
            ' Automatic light-level limits come back on after undoing, and they stay off while the
            ' data are rescaled.
            LocHeader.AutoMinMaxLL = True
        Else
            MsgBox("Use this option with care." & vbCrLf & _
          "It rescales all collected data to match the magnitude of data collected post-popoff." & vbCrLf & _
          "This rescaling is only valid for animals that change depth at dawn and dusk keeping measured light levels fairly constant." & vbCrLf & _
          "Swordfish and certain tuna are appropriate species for this rescaling." & vbCrLf & _
          "The allowable correction for cloud cover is disabled when rescaling is enabled.")
            LocHeader.AutoMinMaxLL = False
            LocHeader.TargetLL = 0
            For il = 0 To LocHeader.Nloc - 1
                ' Only the first dusk and dawn times are compared with EndDate, so a record counts
                ' when both of them fall after it.
                If LocMessage(il).Dusk.TimeDate(0) > LocHeader.EndDate And LocMessage(il).Dawn.TimeDate(0) > LocHeader.EndDate Then
                    For il2 = 0 To LocHeader.nLL - 1
                        ' TargetLL starts at 0, so negated (toggled-off) readings can never become
                        ' the target.
                        If LocMessage(il).Dusk.LL(il2) > LocHeader.TargetLL Then LocHeader.TargetLL = LocMessage(il).Dusk.LL(il2)
                        If LocMessage(il).Dawn.LL(il2) > LocHeader.TargetLL Then LocHeader.TargetLL = LocMessage(il).Dawn.LL(il2)
                    Next
                End If
            Next
            ' Without such a reading there is nothing to scale to, and the data stay as they are.
            If LocHeader.TargetLL = 0 Then
                LocHeader.AutoMinMaxLL = True
                MsgBox("No record after the end date has both dusk and dawn readings, so the data were not rescaled.")
                Exit Sub
            End If
            With flxMessage
                For il = 0 To LocHeader.Nloc - 1
                    ' The four records whose indices are in LatCal.entries are skipped and keep
                    ' their raw readings and scale.
                    If il <> LatCal.entries(0).Index And il <> LatCal.entries(1).Index And il _
                    <> LatCal.entries(2).Index And il <> LatCal.entries(3).Index Then
                        'fix all that were not used in calibration
                        peakLL.Dawn = 0
                        peakLL.Dusk = 0
                        For il2 = 0 To LocHeader.nLL - 1
                            ' The peak is the largest positive reading on each side. When there is
                            ' none, the peak stays 0 and the factor falls back to 1, leaving that
                            ' side unchanged.
                            If LocMessage(il).Dusk.LL(il2) > peakLL.Dusk Then peakLL.Dusk = LocMessage(il).Dusk.LL(il2)
                            If LocMessage(il).Dawn.LL(il2) > peakLL.Dawn Then peakLL.Dawn = LocMessage(il).Dawn.LL(il2)
                        Next
                        If peakLL.Dusk > 0 Then
                            ' Example: TargetLL 120 and dusk peak 40 give a factor of 3, so a
                            ' reading of 25 becomes 75.
                            scaleFactor.Dusk = LocHeader.TargetLL / peakLL.Dusk
                        Else
                            scaleFactor.Dusk = 1
                        End If
                        ' The factor is multiplied into LLscale rather than replacing it, so the
                        ' undo branch can divide once by the total.
                        LocMessage(il).Dusk.LLscale = scaleFactor.Dusk * LocMessage(il).Dusk.LLscale
                        If peakLL.Dawn > 0 Then
                            scaleFactor.Dawn = LocHeader.TargetLL / peakLL.Dawn
                        Else
                            scaleFactor.Dawn = 1
                        End If
                        LocMessage(il).Dawn.LLscale = scaleFactor.Dawn * LocMessage(il).Dawn.LLscale
                        For il2 = 0 To LocHeader.nLL - 1
                            ' Negative readings are scaled with their sign kept, so readings
                            ' toggled off stay off.
                            LocMessage(il).Dusk.LL(il2) = CShort(scaleFactor.Dusk * LocMessage(il).Dusk.LL(il2))
                            LocMessage(il).Dawn.LL(il2) = CShort(scaleFactor.Dawn * LocMessage(il).Dawn.LL(il2))
                        Next
                        .set_TextMatrix(il + 1, 8, Format(LocMessage(il).Dusk.LLscale, "0.00") & " | " & Format(LocMessage(il).Dawn.LLscale, "0.00"))
                        For il2 = 0 To LocHeader.nLL - 1
                            If LocMessage(il).Dusk.LL(il2) <> 0 Then
                                .set_TextMatrix(il + 1, 15 + il2, CStr(Math.Abs(LocMessage(il).Dusk.LL(il2))))
                            Else
                                .set_TextMatrix(il + 1, 15 + il2, "")
                            End If
                            If LocMessage(il).Dawn.LL(il2) <> 0 Then
                                .set_TextMatrix(il + 1, 15 + il2 + 12, CStr(Math.Abs(LocMessage(il).Dawn.LL(il2))))
                            Else
                                .set_TextMatrix(il + 1, 15 + il2 + 12, "")
                            End If
                        Next
                    End If
                Next
                ' Marking the menu checked makes the next click take the undo branch.
                mnuReScale.Checked = True
                Call DisplayRecord(False)
            End With
        End If
    End Sub

	''' <summary>
	''' Val reads the leading number of the reply, so a cancelled or non-numeric entry gives 0 and
	''' nothing changes.
	''' </summary>
	Sub mnuReTime_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuReTime.Click
		Dim il As Short
		Dim il2 As Short
		Dim hoursToAdd As Single
		hoursToAdd = CSng(Val(InputBox("Enter Number of Hours to add to add records", "Time Adjustment", CStr(0))))
		If hoursToAdd = 0 Then Exit Sub
		For il = 0 To LocHeader.Nloc - 1
			For il2 = 0 To LocHeader.nLL - 1
				' Times are shifted as OLE Automation day counts; for example, 6 hours adds 0.25
				' of a day.
				LocMessage(il).Dusk.TimeDate(il2) = System.DateTime.FromOADate(LocMessage(il).Dusk.TimeDate(il2).ToOADate + hoursToAdd / 24)
				LocMessage(il).Dawn.TimeDate(il2) = System.DateTime.FromOADate(LocMessage(il).Dawn.TimeDate(il2).ToOADate + hoursToAdd / 24)
			Next
			LocMessage(il).MidSomething = System.DateTime.FromOADate(LocMessage(il).MidSomething.ToOADate + hoursToAdd / 24)
			' Longitude is derived from the shifted MidSomething time, so it is recomputed after
			' every shift.
			LocMessage(il).Longitude = CalcLong(LocMessage(il).MidSomething)
			' Records sit at grid row index+1, and that row is selected before EnterMessage is
			' called for the record.
			flxMessage.Row = il + 1
			Call EnterMessage(il)
		Next
		' Latitudes are not recomputed here, only flagged to the user when they were calibrated
		' before.
		Dirty = True
		If LocHeader.LatCalibrated Then
			MsgBox("Latitude needs to be recalibrated and recalculated")
		End If
	End Sub

    ''' <summary>
    ''' fraHemisphere.Tag holds the chosen hemisphere option: 0 for N, 1 for S and 2 for B. Only the
    ''' option that becomes checked writes the Tag, so the event from the option being unchecked
    ''' changes nothing.
    ''' </summary>
    Private Sub optHemisphereB_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optHemisphereB.CheckedChanged
        If eventSender.Checked Then
            fraHemisphere.Tag = 2
        End If
    End Sub

    Private Sub optHemisphereN_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optHemisphereN.CheckedChanged
        If eventSender.Checked Then
            fraHemisphere.Tag = 0
        End If
    End Sub

    Private Sub optHemisphereS_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optHemisphereS.CheckedChanged
        If eventSender.Checked Then
            fraHemisphere.Tag = 1
        End If
    End Sub

    Private Sub pctMSDPlot_MouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles pctMSDPlot.MouseDown
        ' MouseButtons.Left is &H100000, so dividing gives 1 for the left button and 2 for the
        ' right.
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim x As Single = VB6.FromPixelsUserX(eventArgs.X, -80, 160, 349)
        Dim Y As Single = VB6.FromPixelsUserY(eventArgs.Y, 30, -28.049, 117)
        ' Only the left button starts a drag or a click search.
        If Button <> 1 Then Exit Sub
        ' MouseMove shows the SizeWE cursor only within half a degree of the current latitude.
        ' Pressing there starts a drag and clears the south and north bound cells.
        If pctMSDPlot.Cursor = Cursors.SizeWE Then
            pctMSDPlot.Tag = "L"
            flxMessage.set_TextMatrix(CLoc + 1, 13, "")
            flxMessage.set_TextMatrix(CLoc + 1, 14, "")
        Else
            ' Clearing the Tag makes MouseUp run the click search instead of ending a drag.
            pctMSDPlot.Tag = ""
        End If
    End Sub

    Private Sub pctMSDPlot_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles pctMSDPlot.MouseMove
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim x As Single = gMSDPlot.inverseScaleX(eventArgs.X)
        Dim Y As Single = gMSDPlot.inverseScaleY(eventArgs.Y)
        Dim hlat As Single
        Dim hstring As String
        ' While dragging, x is clamped to plus or minus 80 and floored to a half degree. For
        ' example, 12.7 gives Int(25.4)/2 = 12.5, and -3.2 gives Int(-6.4)/2 = -3.5.
        If pctMSDPlot.Tag = "L" Then
            If Math.Abs(x) > 80 Then
                x = Math.Sign(x) * 80
            End If
            hlat = Int(x * 2)
            hlat = hlat / 2
            If hlat >= 0 Then
                flxMessage.set_TextMatrix(CLoc + 1, 10, CStr(Math.Abs(hlat)) & "N")
            Else
                flxMessage.set_TextMatrix(CLoc + 1, 10, CStr(Math.Abs(hlat)) & "S")
            End If
            ' Latitude tables are indexed by half degrees from -80 at 0 to 80 at 320; for example,
            ' 12.5 maps to 185.
            flxMessage.set_TextMatrix(CLoc + 1, 11, Format(LatMSD(CInt(hlat * 2 + 160)).Best, "0.00"))
            flxMessage.set_TextMatrix(CLoc + 1, 9, CStr(LatNs(CInt(hlat * 2 + 160)).Best))
            ' During a drag the latitude and both bounds are set to the same value, and MouseUp
            ' later recomputes them through mnuLatLong1_Click.
            LocMessage(CLoc).Latitude = hlat
            LocMessage(CLoc).LatNorth = hlat
            LocMessage(CLoc).LatSouth = hlat
            ' Cloud cover is copied only when the table offset is below 1000; otherwise the record
            ' keeps its previous value.
            If LatOffsets(CInt(hlat * 2 + 160)).Dawn < 1000 Then
                LocMessage(CLoc).Dawn.CloudCover = CShort(LatOffsets(CInt(hlat * 2 + 160)).Dawn)
            End If
            If LatOffsets(CInt(hlat * 2 + 160)).Dusk < 1000 Then
                LocMessage(CLoc).Dusk.CloudCover = CShort(LatOffsets(CInt(hlat * 2 + 160)).Dusk)
            End If
            LocMessage(CLoc).LatOffset = 0
            flxMessage.set_TextMatrix(CLoc + 1, 6, CStr(LocMessage(CLoc).LatOffset))
            flxMessage.set_TextMatrix(CLoc + 1, 7, CStr(LocMessage(CLoc).Dusk.CloudCover) & " | " & CStr(LocMessage(CLoc).Dawn.CloudCover))
            LocMessage(CLoc).Longitude = LatLon(CInt(hlat * 2 + 160)).Best
            ' West longitudes are shown as positive with "W". East ones get "E" unless Use360long
            ' is set, in which case they are shown bare.
            If LocMessage(CLoc).Longitude < 0 Then
                hstring = Format(-LocMessage(CLoc).Longitude, "##0.00") & "W"
            Else
                If LocHeader.Use360long Then
                    hstring = Format(LocMessage(CLoc).Longitude, "##0.00")
                Else
                    hstring = Format(LocMessage(CLoc).Longitude, "##0.00") & "E"
                End If
            End If
            flxMessage.set_TextMatrix(CLoc + 1, 4, hstring)
            LocMessage(CLoc).LatLLCount = LatNs(CInt(hlat * 2 + 160)).Best

            Call DisplayRecord(False)
            Call Redraw(False, False, 0)
        Else
            ' When not dragging, the cursor shape alone tells MouseDown whether the pointer is
            ' close enough to grab the latitude.
            If System.Math.Abs(x - LocMessage(CLoc).Latitude) >= 0.5 Then
                pctMSDPlot.Cursor = Cursors.Cross
            Else
                pctMSDPlot.Cursor = Cursors.SizeWE
            End If
        End If
    End Sub

    Private Sub pctMSDPlot_MouseUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles pctMSDPlot.MouseUp
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim x As Single = gMSDPlot.inverseScaleX(eventArgs.X)
        Dim il As Short
        Dim hlat As Single
        Dim hlong As Single
        Dim previousLatitude As Single
        Dim MSD As Single
        ' The end of a drag hands the chosen latitude to mnuLatLong1_Click and skips the click
        ' search.
        If pctMSDPlot.Tag = "L" Then
            pctMSDPlot.Tag = ""
            mnuLatLong1_Click(mnuLatLong1, New System.EventArgs())
            Call Redraw(False, False, 0)
            Exit Sub
        End If
        ' The search continues only if, after mnuLatLong1_Click, the latitude equals its value
        ' from before the click; otherwise that handler's result stands.
        previousLatitude = LocMessage(CLoc).Latitude
        LocMessage(CLoc).Latitude = x
        Call Longitude1()
        hlong = LocMessage(CLoc).Longitude
        mnuLatLong1_Click(mnuLatLong1, New System.EventArgs())
        If previousLatitude <> LocMessage(CLoc).Latitude Then Exit Sub
        LocMessage(CLoc).Longitude = hlong
        ' The search starts from the clicked half degree (for example, x 10.3 gives CShort(20.6) =
        ' 21, which is 10.5). It walks north while MSD does not rise and the count is positive.
        MSD = 99999
        hlat = x
        For il = CShort(x * 2) To 160
            If LatMSD(il + 160).Best > MSD Or LatNs(il + 160).Best <= 0 Then Exit For
            MSD = LatMSD(il + 160).Best
            hlat = il / 2
        Next
        ' Then it walks south from one step before where the north walk stopped. Because the test
        ' uses ">", equal MSD values keep the walk going across a flat stretch.
        For il = il - 1 To -160 Step -1
            If LatMSD(il + 160).Best > MSD Or LatNs(il + 160).Best <= 0 Then Exit For
            MSD = LatMSD(il + 160).Best
            hlat = il / 2
        Next
        If hlat >= 0 Then
            flxMessage.set_TextMatrix(CLoc + 1, 10, CStr(Math.Abs(hlat)) & "N")
        Else
            flxMessage.set_TextMatrix(CLoc + 1, 10, CStr(Math.Abs(hlat)) & "S")
        End If
        flxMessage.set_TextMatrix(CLoc + 1, 11, Format(MSD, "0.00"))
        flxMessage.set_TextMatrix(CLoc + 1, 9, CStr(LatNs(CInt(hlat * 2 + 160)).Best))
        LocMessage(CLoc).Latitude = hlat
        LocMessage(CLoc).LatMSD = MSD
        LocMessage(CLoc).Dawn.CloudCover = CShort(LatOffsets(CInt(hlat * 2 + 160)).Dawn)
        LocMessage(CLoc).Dusk.CloudCover = CShort(LatOffsets(CInt(hlat * 2 + 160)).Dusk)
        LocMessage(CLoc).LatOffset = 0
        LocMessage(CLoc).LatLLCount = LatNs(CInt(hlat * 2 + 160)).Best
        flxMessage.set_TextMatrix(CLoc + 1, 6, CStr(LocMessage(CLoc).LatOffset))
        flxMessage.set_TextMatrix(CLoc + 1, 7, CStr(LocMessage(CLoc).Dusk.CloudCover) & " | " & CStr(LocMessage(CLoc).Dawn.CloudCover))
        flxMessage.set_TextMatrix(CLoc + 1, 13, "")
        flxMessage.set_TextMatrix(CLoc + 1, 14, "")
        ' The south bound starts at -80 and moves to the first latitude south of the best one
        ' where MSD exceeds twice the minimum or the count drops to 0. For example, a minimum of
        ' 1.5 gives a threshold of 3.
        LocMessage(CLoc).LatSouth = -80
        For il = CShort(hlat * 2) To -160 Step -1
            If LatMSD(il + 160).Best > MSD * 2 Or LatNs(il + 160).Best <= 0 Then
                ' When that MSD equals 9999, the bound steps back one index toward the best
                ' latitude.
                If LatMSD(il + 160).Best = 9999 Then il = il + 1
                If il > 160 Then il = 160
                LocMessage(CLoc).LatSouth = il / 2
                gMSDPlot.gSet(il / 2, LatMSD(il + 160).Best)
                Exit For
            End If
        Next
        flxMessage.set_TextMatrix(CLoc + 1, 13, CStr(LocMessage(CLoc).LatSouth))
        ' The north bound starts at 80 and is found the same way, walking north. The gSet and Line
        ' calls receive the south and north bound points on the plot.
        LocMessage(CLoc).LatNorth = 80
        For il = CShort(hlat * 2) To 160
            If LatMSD(il + 160).Best > MSD * 2 Or LatNs(il + 160).Best <= 0 Then
                If LatMSD(il + 160).Best = 9999 And il > -160 Then il = il - 1
                LocMessage(CLoc).LatNorth = il / 2
                gMSDPlot.Line(il / 2, LatMSD(il + 160).Best, System.Drawing.Pens.Black)
                Exit For
            End If
        Next
        flxMessage.set_TextMatrix(CLoc + 1, 14, CStr(LocMessage(CLoc).LatNorth))
        ' Uncertainty is the minimum MSD times the width of the bounds in degrees. For example,
        ' MSD 1.5 with bounds -2 and 4 gives 9, which the grid shows rounded to a whole number.
        LocMessage(CLoc).LatUncertainty = MSD * (LocMessage(CLoc).LatNorth - LocMessage(CLoc).LatSouth)
        flxMessage.set_TextMatrix(CLoc + 1, 12, Format(LocMessage(CLoc).LatUncertainty, "0"))
        Call Longitude1()

        Call DisplayRecord(False)
        Call Redraw(False, False, 0)
    End Sub

    Private Sub pctPlot_MouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles pctPlot.MouseDown
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim il As Short
        Dim kv As Short
        ' MouseMove sets the Tag: 1 to 12 for dusk readings, 13 to 24 for dawn readings, the
        ' negatives of these for depth points, and 99 when nothing is under the cursor.
        If pctPlot.Tag <> 99 Then 'cursor on data marker
            ' Abs maps both a reading and its depth point to the same reading index, from 0 to 23,
            ' so clicking either one toggles that light level.
            il = CShort(System.Math.Abs(Val(pctPlot.Tag)) - 1)
            If il < 12 Then
                ' Negating a reading marks it excluded. A second click restores it, and every
                ' display of readings goes through Abs.
                LocMessage(CLoc).Dusk.LL(il) = CShort(-LocMessage(CLoc).Dusk.LL(il))
                kv = LocMessage(CLoc).Dusk.LL(il)
            Else
                LocMessage(CLoc).Dawn.LL(il - 12) = CShort(-LocMessage(CLoc).Dawn.LL(il - 12))
                kv = LocMessage(CLoc).Dawn.LL(il - 12)
            End If
            CurrentLatRecord = -1 'recalculate highest possible latitude for this record
            'data point, delete it
            If kv < 0 Then
                ' The reading's grid cell at 15+il and the cell at 39+il are greyed out when the
                ' reading is excluded and set back to black when it is restored.
                flxMessage.Col = 15 + il
                flxMessage.CellForeColor = System.Drawing.SystemColors.GrayText
                flxMessage.Col = 39 + il
                flxMessage.CellForeColor = System.Drawing.SystemColors.GrayText
            Else
                flxMessage.Col = 15 + il
                flxMessage.CellForeColor = System.Drawing.Color.Black
                flxMessage.Col = 39 + il
                flxMessage.CellForeColor = System.Drawing.Color.Black
            End If
            ' PointInfo receives the index within its half (0 to 11) and whether it is a dusk
            ' reading.
            Call PointInfo(CShort(il Mod 12), CBool(il < 12))
        ElseIf Button = 2 Then 'right mouse button not on record
            ' A right click away from any marker refits dawn and dusk at the record's current
            ' position and then recalculates longitude.
            Call FitDawnDusk(LocMessage(CLoc).Latitude, LocMessage(CLoc).Longitude)
            CalculateLongitude(True, True)
        End If
    End Sub

    Private Sub pctPlot_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles pctPlot.MouseMove
        ' These static values keep the last pointer position so that repeated events at the same
        ' pixel are ignored.
        Static h As Single
        Static l As Single
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim il As Short
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim x As Single = eventArgs.X
        Dim Y As Single = eventArgs.Y
        If h = x And l = Y Then Exit Sub
        h = x
        l = Y
        For il = 0 To LocHeader.nLL - 1
            ' A hit is within 3 pixels of a reading's time and within 3 pixels of its absolute
            ' light level, so excluded readings can still be picked.
            If System.Math.Abs(x - gPlot.ScaleX(LocMessage(CLoc).Dusk.TimeDate(il))) < 3 Then
                If System.Math.Abs(Y - gPlot.ScaleY(System.Math.Abs(LocMessage(CLoc).Dusk.LL(il)))) < 3 Then 'Is distance on dusk light level?
                    pctPlot.Cursor = CustomCursor
                    pctPlot.Tag = il + 1
                    Call PointInfo(il, True) 'info on light level point
                    Exit Sub
                ElseIf System.Math.Abs(Y - gPlot.ScaleY((LocMessage(CLoc).Dusk.Depth(il) + 40) / 2)) < 2 Then
                    pctPlot.Cursor = CustomCursor
                    pctPlot.Tag = -(il + 1)
                    ' A negated index tells PointInfo to report the depth point instead of the
                    ' light level.
                    Call PointInfo(CShort(-il), True) 'info on depth point
                    Exit Sub
                End If
            End If
            If System.Math.Abs(x - gPlot.ScaleX(LocMessage(CLoc).Dawn.TimeDate(il))) < 3 Then
                If System.Math.Abs(Y - gPlot.ScaleY(System.Math.Abs(LocMessage(CLoc).Dawn.LL(il)))) < 3 Then 'Is distance on Dawn light level?
                    pctPlot.Cursor = CustomCursor
                    ' Dawn readings take Tag values 13 to 24 so that MouseDown can tell them apart
                    ' from dusk readings.
                    pctPlot.Tag = il + 13
                    Call PointInfo(il, False) 'info on light level point
                    Exit Sub
                ElseIf System.Math.Abs(Y - gPlot.ScaleY((LocMessage(CLoc).Dawn.Depth(il) + 40) / 2)) < 2 Then
                    pctPlot.Cursor = CustomCursor
                    pctPlot.Tag = -(il + 13)
                    Call PointInfo(CShort(-il), False) 'info on depth point
                    Exit Sub
                End If
            End If
        Next
        ' When no marker is near, the cursor, tooltip and info label are reset, and Tag 99 makes
        ' MouseDown ignore left clicks.
        pctPlot.Cursor = Cursors.Cross
        ToolTip1.SetToolTip(pctPlot, "Click on Light-Level or Depth reading to erase or restore")
        pctPlot.Tag = 99
        lblPoint.Text = ""
    End Sub
End Class
