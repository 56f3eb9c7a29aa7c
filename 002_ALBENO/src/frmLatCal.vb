' Fits a light-level-versus-solar-zenith curve to up to four chosen location records and, when
' accepted, stores its coefficients as the latitude calibration. Each tab edits one slot of the
' shared LatCal.entries array. A slot is filled either by picking a record in cmbRecord or by
' AutoLatCalibrate, which chooses the lowest-error records itself. ShowCurve then recomputes the
' current slot's zeniths, plots every slot's samples, fits the selected model and shows the
' proposed coefficients, which cmdCalibrate copies into LocHeader.ZtoLLcoef. A non-empty Tag on a
' control tells its change handler to return at once, so changes made in code do not feed back
' into the data. Load keeps a copy of LatCal that Cancel restores.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Friend Class frmLatCal
	Inherits System.Windows.Forms.Form
	
	' frmLatCal - Form to allow fitting of latitude calibration
	
	Private saveLatCal As LatCalType
	
	''' <summary>
	''' Fit coefficients written by FitData in ShowCurve: co(0) is shown as Offset, co(1) as Slope
	''' and co(2) as Height. Only these three are fitted, and cmdCalibrate copies them into
	''' LocHeader.ZtoLLcoef.
	''' </summary>
	Private co(5) As Double
	''' <summary>
	''' Chi-squared of the most recent fit. FindBestCommonCloudCover reads it after each ShowCurve
	''' call to decide which way to step.
	''' </summary>
	Private Chi As Double
    Private sx As Single
	Private sy As Single
	
    ''' <summary>
    ''' Both are built from picture boxes in Load before the first ShowCurve. gLCPlot receives the
    ''' crosses and the fitted curve, while gLCGraph carries the axes.
    ''' </summary>
    Private gLCPlot As Graph
    Private gLCGraph As Graph
    ''' <summary>
    ''' Picks calibration records automatically. It scores every non-rejected record that has a
    ''' position (Argos quality &gt; 0), keeps the three lowest scores in entries 1 to 3, and shifts
    ''' the common cloud cover of the 2nd and 3rd picks against those already loaded. Returns False
    ''' when no record has a position.
    ''' </summary>
    Public Function AutoLatCalibrate() As Boolean
		Dim j, k As Short
		Dim b(LocHeader.Nloc) As Single
		Dim anyArgos As Boolean
		Dim indexes(LocHeader.Nloc) As Short
		Dim I As Short
		Dim smallest As Single
		Dim pmallest As Short
		Dim AutoRunSwitch As Boolean
		Dim nX As Short
		
		' With Tag "X", tabLatCal_ClickEvent returns at once, so the tab selections made below do
		' not reload the combo box and frames.
		tabLatCal.Tag = "X" 'set switch to no redisplay of data
        ' Slots 1 to 3 are emptied first so that stale picks take no part in ShowCurve or in the
        ' averaging in FindBestCommonCloudCover. Slot 0 is reused as scratch in the scoring loop
        ' below.
        LatCal.entries(1).Index = -1
        LatCal.entries(2).Index = -1
        LatCal.entries(3).Index = -1
		nX = 0
        tabLatCal.Tabs.Item(1).Selected = True
		anyArgos = False
        ' Scans backwards and stops at the first non-rejected record with a position; only whether
        ' one exists matters here.
        For j = LocHeader.Nloc - 1 To 0 Step -1
            If LocMessage(j).Rejected = False And LocMessage(j).Argos.Quality > 0 Then
                anyArgos = True
                Exit For
            End If
        Next j
		' No Argos fix is usable, so quality-9 fixes are made from the deployment and pop-up
		' positions. A latitude of 99 or more counts as no position.
		If Not anyArgos Then
			If LocHeader.Deploy.Lat < 99 Then
                For j = 0 To LocHeader.Nloc - 1
                    If LocMessage(j).Rejected = False Then
                        ' The loop exits at the first non-rejected record more than 3 days after
                        ' StartDate, so only the leading run of records gets the deployment
                        ' position.
                        If LocMessage(j).MidSomething > LocHeader.StartDate.AddDays(3) Then Exit For
                        LocMessage(j).Argos.Latitude = LocHeader.Deploy.Lat
                        LocMessage(j).Argos.Longitude = LocHeader.Deploy.Lon
                        ' The pass time is set to StartDate rather than to the deployment record's
                        ' own time.
                        LocMessage(j).Argos.Passtime = LocHeader.StartDate
                        ' Quality 9 counts as having a position: the scoring loop below then
                        ' selects these records, and Load marks them with " *" in the combo box.
                        LocMessage(j).Argos.Quality = 9
                    End If
                Next j
			End If
			
			If LocHeader.Popup.Lat < 99 Then
                For j = LocHeader.Nloc - 1 To 0 Step -1 'find first acceptable Argos if Got+argos
                    If LocMessage(j).Rejected = False Then
                        ' Mirrors the deployment fill from the end: records within 3 days before
                        ' the pop-up time get the pop-up position, and the loop stops at the first
                        ' earlier one.
                        If LocMessage(j).MidSomething < LocHeader.Popup.TimeDate.AddDays(-3) Then Exit For
                        LocMessage(j).Argos.Latitude = LocHeader.Popup.Lat
                        LocMessage(j).Argos.Longitude = LocHeader.Popup.Lon
                        LocMessage(j).Argos.Passtime = LocHeader.Popup.TimeDate
                        LocMessage(j).Argos.Quality = 9
                        ' HasArgos is set only by this pop-up branch, and only when at least one
                        ' record is filled.
                        LocHeader.HasArgos = True
                    End If
                Next j
			End If
		End If
		
		
		
        With LatCal.entries(0)
            For j = 0 To LocHeader.Nloc - 1
                ' Records that qualify are packed densely: b and indexes share the position nX, so
                ' indexes(k) gives the LocMessage index behind score b(k).
                If Not (LocMessage(j).Rejected) And LocMessage(j).Argos.Quality > 0 Then
                    ' The value returned by CalcBestCC is kept as the record's fit error. Smaller
                    ' is better in the ranking below.
                    b(nX) = frmGPE.CalcBestCC(j) 'Compute best fit for dawn and dusk
                    ' Each candidate is shown in turn in slot 0. Tab 1 was selected above, so
                    ' ShowCurve treats slot 0 as the current entry and recomputes its zeniths.
                    loadDataForLatCal(0, j)
                    ShowCurve()
                    indexes(nX) = j
                    nX = nX + 1
                    ' Lets the plot repaint between candidates; the "X" tab Tag keeps user tab
                    ' clicks from reloading controls meanwhile.
                    System.Windows.Forms.Application.DoEvents()
                End If
            Next j
            ' Throughout this form, Index -1 marks an empty slot. Clearing slot 0 keeps the last
            ' candidate out of the final fit.
            .Index = -1
        End With
		' With no usable record, the tab Tag is restored and False is returned. Load then falls
		' back to the default calibration when AutoRun is set.
		If nX = 0 Then
			tabLatCal.Tag = "" 'set switch to redisplay of data
			AutoLatCalibrate = False
			Exit Function
		End If
		' Trims both arrays to the nX entries actually filled, so the search below sees only real
		' scores.
		ReDim Preserve b(nX - 1)
		ReDim Preserve indexes(nX - 1)
		
		
		'Ok, we have GPE fit to most argos elements assuming no clouds.  Now find coincident clouds
		For j = 1 To 3
			'find smallest fit error, as increasing common cloud cover in same elements will increase the error
			smallest = 999999
			' Linear search for the smallest score. Because of the strict <, a tie keeps the
			' earlier record.
			For k = 0 To nX - 1
				If b(k) < smallest Then
					smallest = b(k)
					I = k
				End If
			Next k
			' If every score has already been used, there are fewer records than tabs. For
			' example, with nX = 2 the pass for j = 3 finds nothing, and slot 3 stays at Index -1.
			If smallest = 999999 Then Exit For
			' Tab items are 1-based, so selecting item j+1 makes entry j the current slot for
			' ShowCurve, which is inside loadDataForLatCal's following redraws.
			tabLatCal.Tabs.Item(j + 1).Selected = True
			' The pick goes into slot j. loadDataForLatCal resets its common cloud cover to 0.
			loadDataForLatCal(j, indexes(I))
			' Slot 1 keeps common cloud cover 0 as the reference. Later picks are stepped to
			' whichever shift best matches the slots already loaded.
			If j > 1 Then
				'Find best coincident cloudCover for element j+1
				FindBestCommonCloudCover(j)
			End If
			' Marking the chosen score with the sentinel stops it from being picked again by the
			' next pass.
			b(I) = 999999
			' LocType 2 means the position comes from the record's fix, matching how
			' tabLatCal_ClickEvent checks optLocationArgos.
			LatCal.entries(j).LocType = 2
            System.Windows.Forms.Application.DoEvents()
		Next j
		' Final redraw with all picks in place, before returning to tab 1 while the "X" Tag still
		' blocks the click handler.
		ShowCurve()
        tabLatCal.Tabs.Item(1).Selected = True
		tabLatCal.Tag = "" 'set switch to redisplay of data
		AutoLatCalibrate = True
	End Function

    ''' <summary>
    ''' Searches for the integer CommonCloudCover of entry j that gives the smallest Chi, then
    ''' re-centres all loaded entries. Example: Chi 5, 4, 3.5, 3.6 at covers 0 to 3. The up loop
    ''' stops at 3. The down loop steps to 2 (3.5 &lt; 3.6), then to 1 (4 &gt;= 3.5) and exits. The
    ''' +1 after it lands on 2, the minimum.
    ''' </summary>
    Public Sub FindBestCommonCloudCover(ByRef j As Short)
        Dim k As Short
        Dim ccBefore As Double
        Dim Tave As Short, Gave As Short

        ' The search always starts from zero, whatever value the entry held before.
        LatCal.entries(j).CommonCloudCover = 0 'Figure best common cloud cover
        ShowCurve()
        ccBefore = Chi
        Do
            LatCal.entries(j).CommonCloudCover = LatCal.entries(j).CommonCloudCover + 1
            ShowCurve()
            ' Using >= means a flat Chi also stops the climb, so the loop ends one step past the
            ' best value.
            If Chi >= ccBefore Then Exit Do
            ccBefore = Chi
            System.Windows.Forms.Application.DoEvents()
        Loop

        ccBefore = Chi
        ' Walks back down from one past the upward minimum. It keeps going into negative covers
        ' while Chi still falls, which handles a minimum below zero.
        Do
            LatCal.entries(j).CommonCloudCover = LatCal.entries(j).CommonCloudCover - 1
            ShowCurve()
            If Chi >= ccBefore Then Exit Do
            ccBefore = Chi
            System.Windows.Forms.Application.DoEvents()
        Loop
        ' Both loops stop one step beyond the best value, so this undoes the last decrement.
        LatCal.entries(j).CommonCloudCover = LatCal.entries(j).CommonCloudCover + 1
        ShowCurve()

        'Now for all existing entries, substract the average common cloudcover
        k = 0
        ' Sums CommonCloudCover over the loaded slots 0 to 3. Tave and Gave start at zero as fresh
        ' locals.
        Do
            If LatCal.entries(k).Index <> -1 Then
                Tave = Tave + LatCal.entries(k).CommonCloudCover
                Gave = Gave + 1
            End If
            k = k + 1
            If k > 3 Then Exit Do
        Loop

        ' Short division rounds to an integer, to even on .5. Example: covers 0 and 3 give 3/2 =
        ' 1.5, which becomes 2, and the covers become -2 and 1.
        Tave = Tave / Gave
        k = 0
        Do
            If LatCal.entries(k).Index <> -1 Then
                ' The same amount is subtracted from every loaded slot. The differences between
                ' slots found above are kept while their mean moves to about zero.
                LatCal.entries(k).CommonCloudCover = LatCal.entries(k).CommonCloudCover - Tave
            End If
            k = k + 1
            If k > 3 Then Exit Do
        Loop
        ShowCurve()
    End Sub

	
    ''' <summary>
    ''' Copies record i's position, light levels and per-half cloud cover into slot entry. Zeniths
    ''' are computed for each sample's time at that position. Both halves are enabled and the common
    ''' cloud cover is reset to 0. Only the first LocHeader.nLL samples are copied.
    ''' </summary>
    Public Sub loadDataForLatCal(ByRef entry As Short, ByRef i As Short)
        Dim m As Short
        With LatCal.entries(entry)
            .Latitude = LocMessage(i).Argos.Latitude
            .Longitude = LocMessage(i).Argos.Longitude
            For m = 0 To LocHeader.nLL - 1
                .Dusk.LL(m) = LocMessage(i).Dusk.LL(m)
                ' Stored zeniths are what ShowCurve uses for the non-current slots. For the
                ' current slot it recomputes them.
                .Dusk.zenith(m) = solarzenith(.Latitude, .Longitude, LocMessage(i).Dusk.TimeDate(m), False)
                .Dawn.LL(m) = LocMessage(i).Dawn.LL(m)
                .Dawn.zenith(m) = solarzenith(.Latitude, .Longitude, LocMessage(i).Dawn.TimeDate(m), False)
            Next m
            .Dawn.CloudCover = LocMessage(i).Dawn.CloudCover
            .Dusk.CloudCover = LocMessage(i).Dusk.CloudCover

            .Dawn.Enabled = True
            .Dusk.Enabled = True
            .Index = i
            .CommonCloudCover = 0
        End With
	End Sub
	
	''' <summary>
	''' Writes slot Tindex's latitude and longitude into the text boxes as a magnitude followed by a
	''' hemisphere letter, for example -12.5 becomes "12.5S". It then redraws if the form is shown.
	''' </summary>
	Public Sub LocPopulate(ByRef Tindex As Short)
		' A non-empty Tag makes txtDeployLat_TextChanged return, so this text is not parsed back
		' into the slot.
		txtDeployLat.Tag = "!" 'Change temporarily so that it doesn't change
		' record and create havoc
		txtDeployLat.Text = CStr(System.Math.Abs(LatCal.entries(Tindex).Latitude))
		' Putting the caret at the end makes the SelectedText assignment below append the letter.
		txtDeployLat.SelectionStart = Len(txtDeployLat.Text)
		If LatCal.entries(Tindex).Latitude >= 0 Then
			txtDeployLat.SelectedText = "N"
		Else
			txtDeployLat.SelectedText = "S"
		End If
		txtDeployLat.Tag = "" 'set it back
		txtDeployLong.Tag = "!" 'Change temporarily so that it doesn't change
		'record and create havoc
		
		txtDeployLong.Text = CStr(System.Math.Abs(LatCal.entries(Tindex).Longitude))
		txtDeployLong.SelectionStart = Len(txtDeployLong.Text)
		If LatCal.entries(Tindex).Longitude >= 0 Then
			txtDeployLong.SelectedText = "E"
		Else
			txtDeployLong.SelectedText = "W"
		End If
		txtDeployLong.Tag = "" 'set it back
		If Me.Visible Then ShowCurve()
		
	End Sub
	
	
    ''' <summary>
    ''' Redraws the plot and refits the curve. The three other slots are drawn first in green from
    ''' their stored zeniths. The current tab's slot is drawn last in black, with zeniths recomputed
    ''' from its position. Samples inside the zenith window with a positive light level go into
    ''' xd/yd for the fit. The chosen model's curve and coefficient labels are then drawn. Any
    ''' runtime error jumps to NoData.
    ''' </summary>
    Public Sub ShowCurve()
        Dim m, i, j, k As Short
        Dim vz As Double
        Dim d As Single
        Dim nvTot As Integer
        Dim maxZenith As Short
        Dim Style(3) As Short
        Dim ss As String

        On Error GoTo NoData
        maxZenith = LocHeader.maxZ
        gLCPlot.Clear()

        nvTot = 0
        ' Style(3) is the current slot. The loop fills Style(0..2) with the other slots, in
        ' descending order. Example: tab 2 is current, so Style(3) = 1 and Style(0..2) = 3, 2, 0.
        Style(3) = tabLatCal.SelectedItem.Index - 1
        k = 0
        For j = 3 To 0 Step -1
            If j <> Style(3) Then
                Style(k) = j
                k = k + 1
            End If
        Next j
        k = 0
        ' MaxCC is a Short, so each light level assigned to it is rounded. It seeds the height
        ' guess for the fit.
        Dim MaxCC As Short = 0
        Dim PreviousIndex As Short
        Dim dateX As DateTime
        Dim Zenith As Single
        Dim LL As Single
        Dim LLc(,) As Double
        Dim CCindex As Short
        For m = 0 To 2
            PreviousIndex = Style(m)
            With LatCal.entries(PreviousIndex)
                If .Index <> -1 And .Dusk.Enabled = True Then
                    For i = 0 To LocHeader.nLL - 1
                        ' The plotted level is the absolute reading plus the half's cloud cover
                        ' plus the slot's common cloud cover. The absolute value is used because a
                        ' negative reading marks a sample the user has excluded by clicking it.
                        LL = System.Math.Abs(.Dusk.LL(i)) + .Dusk.CloudCover + .CommonCloudCover
                        Zenith = .Dusk.zenith(i)
                        ' Only samples inside [minZ, maxZ] with a nonzero reading are candidates.
                        ' Everything else is drawn with style 3.
                        If Zenith >= LocHeader.minZ And Zenith <= maxZenith And .Dusk.LL(i) <> 0 Then
                            If .Dusk.LL(i) > 0 Then
                                ' Style 5 marks points that go into the fit, and style 0 marks
                                ' excluded points from other slots.
                                gLCPlot.PlotCross(Zenith, LL, System.Drawing.Pens.LimeGreen, 5)
                                ' k counts fit points across all slots, so xd and yd collect data
                                ' from every loaded entry, not only the current one.
                                xd(k) = Zenith : yd(k) = LL
                                If LL > MaxCC Then MaxCC = LL
                                k = k + 1
                            Else
                                gLCPlot.PlotCross(Zenith, LL, System.Drawing.Pens.LimeGreen, 0)
                            End If
                        Else
                            gLCPlot.PlotCross(Zenith, LL, System.Drawing.Pens.LimeGreen, 3)
                        End If
                    Next i
                End If
                If .Index <> -1 And .Dawn.Enabled = True Then
                    For i = 0 To LocHeader.nLL - 1
                        LL = System.Math.Abs(.Dawn.LL(i)) + .Dawn.CloudCover + .CommonCloudCover
                        Zenith = .Dawn.zenith(i)
                        If Zenith >= LocHeader.minZ And Zenith <= maxZenith And .Dawn.LL(i) <> 0 Then
                            If .Dawn.LL(i) > 0 Then
                                gLCPlot.PlotCross(Zenith, LL, System.Drawing.Pens.LimeGreen, 5)
                                xd(k) = Zenith : yd(k) = LL
                                If LL > MaxCC Then MaxCC = LL
                                k = k + 1
                            Else
                                gLCPlot.PlotCross(Zenith, LL, System.Drawing.Pens.LimeGreen, 0)
                            End If
                        Else
                            gLCPlot.PlotCross(Zenith, LL, System.Drawing.Pens.LimeGreen, 3)
                        End If
                    Next i
                End If
            End With
        Next

        'Now calculate the current
        PreviousIndex = Style(3)
        With LatCal.entries(PreviousIndex)
            If .Index <> -1 And .Dusk.Enabled = True Then
                For i = 0 To LocHeader.nLL - 1
                    LL = System.Math.Abs(.Dusk.LL(i)) + .Dusk.CloudCover + .CommonCloudCover
                    ' The current slot's zenith is recomputed from its position as now set, so
                    ' edits to latitude or longitude take effect. It is also stored, so the
                    ' MouseMove hit test matches the drawn cross.
                    dateX = LocMessage(.Index).Dusk.TimeDate(i)
                    Zenith = solarzenith(.Latitude, .Longitude, dateX, False)
                    .Dusk.zenith(i) = Zenith
                    If Zenith >= LocHeader.minZ And Zenith <= maxZenith And .Dusk.LL(i) <> 0 Then
                        If .Dusk.LL(i) > 0 Then
                            gLCPlot.PlotCross(Zenith, LL, System.Drawing.Pens.Black, 5)
                            xd(k) = Zenith : yd(k) = LL
                            If LL > MaxCC Then MaxCC = LL
                            k = k + 1
                        Else
                            ' Excluded samples of the current slot use style 1 rather than style
                            ' 0, which sets them apart from other slots' excluded points.
                            gLCPlot.PlotCross(Zenith, LL, System.Drawing.Pens.Black, 1)
                        End If
                    Else
                        gLCPlot.PlotCross(Zenith, LL, System.Drawing.Pens.Black, 3)
                    End If
                Next i
            End If
            If .Index <> -1 And .Dawn.Enabled = True Then
                For i = 0 To LocHeader.nLL - 1
                    LL = System.Math.Abs(.Dawn.LL(i)) + .Dawn.CloudCover + .CommonCloudCover
                    dateX = LocMessage(.Index).Dawn.TimeDate(i)
                    Zenith = solarzenith(.Latitude, .Longitude, dateX, False)
                    .Dawn.zenith(i) = Zenith
                    If Zenith >= LocHeader.minZ And Zenith <= maxZenith And .Dawn.LL(i) <> 0 Then
                        If .Dawn.LL(i) > 0 Then
                            gLCPlot.PlotCross(Zenith, LL, System.Drawing.Pens.Black, 5)
                            xd(k) = Zenith : yd(k) = LL
                            If LL > MaxCC Then MaxCC = LL
                            k = k + 1
                        Else
                            gLCPlot.PlotCross(Zenith, LL, System.Drawing.Pens.Black, 1)
                        End If
                    Else
                        gLCPlot.PlotCross(Zenith, LL, System.Drawing.Pens.Black, 3)
                    End If
                Next i
            End If
        End With
        ' The fit runs for any k of 1 or more. With no points, Calibrate is simply disabled and
        ' the old curve is not redrawn.
        If k > 0 Then

            'Fit model to xy data points
            ReDim LLc(3, 3)
            ' MinLL is the floor of every model below and is not fitted. cmdCalibrate stores it as
            ' ZtoLLcoef(3).
            MinLL = LocHeader.MinLL
            ' The value 3 is passed to FitData together with the three starting values in
            ' co(0..2).
            CCindex = 3
            ' Starting guesses: offset 98, slope 0.3, and height equal to the observed spread.
            ' Example: MaxCC 200 and MinLL 20 give a height of 180.
            co(0) = 98
            co(1) = 0.3
            co(2) = MaxCC - MinLL
            ' FitData takes the k points and the LLZenithFunction model through a delegate. It
            ' returns the fitted co and Chi, which are used for the label and by
            ' FindBestCommonCloudCover.
            frmGPE.LeastSqX1.FitData(k, CCindex, xd, yd, sig, AddressOf LLZenithFunction, co, LLc, Chi, vz)
            lblChi.Text = "Chi-Squared of fit = " & Format(Chi, "0.00000")
            ' The curve is drawn across the plot's full width in steps of one unit. gSet sets the
            ' start point, and each Line call draws one segment onward.
            d = gLCPlot.ScaleLeft
            Select Case LocHeader.Model
                Case 0 'Gompertz
                    ' Gompertz model. At the zenith equal to the offset, the level is MinLL +
                    ' height·e^-1. Example: MinLL 20 and height 180 give about 86.2.
                    LL = MinLL + co(2) * Math.Exp(-Math.Exp((d - co(0)) * co(1)))
                    gLCPlot.gSet(d, LL)
                    For d = gLCPlot.ScaleLeft + 1 To gLCPlot.ScaleLeft + gLCPlot.ScaleWidth Step 1
                        LL = MinLL + co(2) * Math.Exp(-Math.Exp((d - co(0)) * co(1)))
                        gLCPlot.Line(d, LL, System.Drawing.Pens.Black)
                    Next d
                Case 1 'logistic
                    ' Logistic model. At the zenith equal to the offset, the level is MinLL +
                    ' height/2. With a positive slope it falls toward MinLL as the zenith grows.
                    LL = MinLL + co(2) / (1 + Math.Exp((d - co(0)) * co(1)))
                    gLCPlot.gSet(d, LL)
                    For d = gLCPlot.ScaleLeft + 1 To gLCPlot.ScaleLeft + gLCPlot.ScaleWidth Step 1
                        LL = MinLL + co(2) / (1 + Math.Exp((d - co(0)) * co(1)))
                        gLCPlot.Line(d, LL, System.Drawing.Pens.Black)
                    Next d
                Case 2 'arctan
                    ' Arctan model. It also passes MinLL + height/2 at the offset, and it tends to
                    ' MinLL at large zenith for a positive slope.
                    LL = MinLL + co(2) * (0.5 + Math.Atan(-(d - co(0)) * co(1)) / Math.PI)
                    gLCPlot.gSet(d, LL)
                    For d = gLCPlot.ScaleLeft + 1 To gLCPlot.ScaleLeft + gLCPlot.ScaleWidth Step 1
                        LL = MinLL + co(2) * (0.5 + Math.Atan(-(d - co(0)) * co(1)) / Math.PI)
                        gLCPlot.Line(d, LL, System.Drawing.Pens.Black)
                    Next d
            End Select
            cmdCalibrate.Enabled = True
            LblCoef0.Text = "Offset:" & vbCrLf & " Slope:" & vbCrLf & "Height:"
            ' The current column shows the stored calibration and the proposed column shows this
            ' fit, so the two can be compared before pressing Calibrate.
            LblCoef1.Text = "Current = " & Format(LocHeader.ZtoLLcoef(0), "00.00") & vbCrLf & "Current = " & Format(LocHeader.ZtoLLcoef(1), "0.000") & vbCrLf & "Current = " & Format(LocHeader.ZtoLLcoef(2), "000.0")
            LblCoef2.Text = "Proposed = " & Format(co(0), "00.00") & vbCrLf & "Proposed = " & Format(co(1), "0.000") & vbCrLf & "Proposed = " & Format(co(2), "000.0")
            gLCPlot.Refresh()
        Else
            cmdCalibrate.Enabled = False
        End If
        Exit Sub
NoData:
        ' The coefficients are zeroed and Calibrate is disabled, so a failed draw or fit cannot be
        ' committed.
        co(0) = 0 : co(1) = 0
        cmdCalibrate.Enabled = False
    End Sub
	
    ''' <summary>
    ''' Loads the chosen record into the current tab's slot. Item data is a LocMessage index, or -1
    ''' for "none". The record's position source is chosen, and its light levels, enabled halves and
    ''' cloud cover are copied. When another slot is loaded, the common cloud cover is refitted
    ''' against the loaded slots.
    ''' </summary>
    Private Sub cmbRecord_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbRecord.SelectedIndexChanged
        ' tabLatCal_ClickEvent sets this Tag while it selects an item, so that selection is shown
        ' without reloading the slot.
        If cmbRecord.Tag <> "" Then Exit Sub
        Dim I As Short
        Dim J As Short
        Dim Lnum As Short
        Dim L As Short
        J = tabLatCal.SelectedItem.Index - 1
        L = Microsoft.VisualBasic.Compatibility.VB6.GetItemData(cmbRecord, cmbRecord.SelectedIndex)
        With LatCal.entries(J)
            .Index = L
            If .Index = -1 Then
                fraDawnDusk.Visible = False
                fraLocation.Visible = False
                fraCC.Visible = False
                .Dawn.Enabled = False
                .Dusk.Enabled = False
                .CommonCloudCover = 0
            Else 'Don't waste time if no record selected
                Lnum = LocMessage(.Index).Argos.Quality
                ' Records with a fix fill the text boxes with it. Otherwise the boxes are cleared
                ' for manual entry.
                If Lnum > 0 Then
                    txtDeployLat.Tag = "X" 'Change temporarily so that it doesn't change record and create havoc
                    txtDeployLat.Text = CStr(System.Math.Abs(LocMessage(.Index).Argos.Latitude))
                    txtDeployLat.SelectionStart = Len(txtDeployLat.Text)
                    If LocMessage(.Index).Argos.Latitude >= 0 Then
                        txtDeployLat.SelectedText = "N"
                    Else
                        txtDeployLat.SelectedText = "S"
                    End If
                    txtDeployLat.Tag = "" 'set it back
                    txtDeployLong.Tag = "X" 'Change temporarily so that it doesn't change record and create havoc

                    txtDeployLong.Text = CStr(System.Math.Abs(LocMessage(.Index).Argos.Longitude))
                    txtDeployLong.SelectionStart = Len(txtDeployLong.Text)
                    If LocMessage(.Index).Argos.Longitude >= 0 Then
                        txtDeployLong.SelectedText = "E"
                    Else
                        txtDeployLong.SelectedText = "W"
                    End If
                    txtDeployLong.Tag = "" 'set it back
                    optLocationArgos.Text = "Argos location for this date of"
                Else
                    txtDeployLat.Text = ""
                    txtDeployLong.Text = ""
                    optLocationArgos.Text = "Manually entered location of"
                End If
                ' With fraLocation's Tag set, the option-button Checked assignments below do not
                ' run their location handlers.
                fraLocation.Tag = "S" 'to prevent a loop back to this procedure
                fraDawnDusk.Visible = True
                fraLocation.Visible = True
                fraCC.Visible = True
                ' All three options are enabled first; the Select below then narrows them to the
                ' halves the record's Type has.
                optDawn.Enabled = True
                optDusk.Enabled = True
                optDawnDusk.Enabled = True
                Select Case LocMessage(L).Type
                    Case DawnDuskType.Dusk
                        optDusk.Enabled = True
                        optDawn.Enabled = False
                        optDawnDusk.Enabled = False
                    Case DawnDuskType.Dawn
                        optDusk.Enabled = False
                        optDawn.Enabled = True
                        optDawnDusk.Enabled = False
                    Case DawnDuskType.Pair
                        optDusk.Enabled = True
                        optDawn.Enabled = True
                        optDawnDusk.Enabled = True
                End Select
                
                If LocMessage(.Index).Argos.Quality > 0 Then
                    optLocationArgos.Checked = True
                    .LocType = 2
                Else
                    ' Subtracting OADate values gives the elapsed days, so this tests whether the
                    ' record is less than 5 days after StartDate. Example: 3.2 days selects the
                    ' deployment position, and 6 days selects pop-up.
                    If System.DateTime.FromOADate(LocMessage(.Index).MidSomething.ToOADate - LocHeader.StartDate.ToOADate) < System.DateTime.FromOADate(5) Then
                        optLocationDeploy.Checked = True
                        .LocType = 0
                    Else
                        optLocationPopup.Checked = True
                        .LocType = 1
                    End If
                End If
                If .LocType = 0 Then 'Deployment
                    .Latitude = LocHeader.Deploy.Lat
                    .Longitude = LocHeader.Deploy.Lon
                ElseIf .LocType = 1 Then 'pop-up location
                    .Latitude = LocHeader.Popup.Lat
                    .Longitude = LocHeader.Popup.Lon
                Else
                    ' Only reached for records with a fix, whose text was set above. Val stops at
                    ' the hemisphere letter, for example "12.5S" gives 12.5, which the next line
                    ' negates.
                    .Latitude = Val(txtDeployLat.Text)
                    If Microsoft.VisualBasic.Right(txtDeployLat.Text, 1) = "S" Then .Latitude = -.Latitude
                    .Longitude = Val(txtDeployLong.Text)
                    If Microsoft.VisualBasic.Right(txtDeployLong.Text, 1) = "W" Then .Longitude = -.Longitude
                End If
                For I = 0 To LocHeader.nLL - 1
                    .Dusk.LL(I) = LocMessage(L).Dusk.LL(I)
                    .Dawn.LL(I) = LocMessage(L).Dawn.LL(I)
                Next I
                ' A half counts in ShowCurve only if its option button survived the Type check.
                .Dusk.Enabled = optDusk.Enabled
                .Dawn.Enabled = optDawn.Enabled
                ' After CalcBestCC, the record's per-half cloud cover is read back into the slot.
                Call frmGPE.CalcBestCC(.Index)
                .Dawn.CloudCover = LocMessage(.Index).Dawn.CloudCover
                .Dusk.CloudCover = LocMessage(.Index).Dusk.CloudCover
                Dim count As Short
                count = 0
                ' The count includes this slot. With two or more loaded slots, the common cover is
                ' fitted relative to the others; alone it stays at 0.
                For I = 0 To 3
                    If LatCal.entries(I).Index >= 0 Then count = count + 1
                Next I
                If count >= 2 Then
                    FindBestCommonCloudCover(J)
                Else
                    LatCal.entries(J).CommonCloudCover = 0
                End If
                If .Dawn.CloudCover > 0 Then
                    lblCC.Text = "Best fit with dawn cloud cover of " & CStr(.Dawn.CloudCover)
                ElseIf .Dusk.CloudCover > 0 Then
                    lblCC.Text = "Best fit with dusk cloud cover of " & CStr(.Dusk.CloudCover)
                Else
                    lblCC.Text = "Best fit with no cloucd cover adjustment"
                End If
                ' The udCC Tag guard keeps udCC_ValueChanged from writing the value straight back
                ' and redrawing.
                udCC.Tag = "X"
                udCC.Value = CDec(LatCal.entries(J).CommonCloudCover)
                udCC.Tag = ""
            End If
            fraLocation.Tag = "" 'set switch back
            ShowCurve()
        End With
    End Sub
	''' <summary>
	''' Commits the proposed fit. co(0..2) and MinLL go into LocHeader.ZtoLLcoef(0..3), the
	''' calibrated flags are set, the main form's latitude columns and error graph are revealed,
	''' latitudes are recalculated through frmGPE, and grid rows used for calibration are
	''' highlighted.
	''' </summary>
	Private Sub cmdCalibrate_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCalibrate.Click
		LocHeader.LatCalibrated = True
		frmGPE.LatIsCalibrated = True
        LocHeader.ZtoLLcoef(0) = co(0)
		LocHeader.ZtoLLcoef(1) = co(1)
		LocHeader.ZtoLLcoef(2) = co(2)
		LocHeader.ZtoLLcoef(3) = MinLL
        Dim j, I As Short
        With frmGPE
            .fraHemisphere.Visible = True
            .pnlMSDGraph.Visible = True
            .mnuLatLong1.Enabled = True
            .mnuLatLongAll.Enabled = True
            .mnuRemoveCalLat.Enabled = True
            .mnuManualCalibration.Enabled = True
            With .flxMessage
                .set_ColWidth(ColumnPosition.collat, colLatWidth)
                .set_ColWidth(ColumnPosition.colLatMSD, colLatMSDWidth)
                .set_ColWidth(ColumnPosition.colLatU, colLatUWidth)
                .set_ColWidth(ColumnPosition.colSLat, colSLatWidth)
                .set_ColWidth(ColumnPosition.colNLat, colNLatWidth)
            End With
            Graphing.AxisLeft(.gMSDGraph, .gMSDPlot, "Error", 0, 30, 0, 5, False, False, False, False)
            Graphing.AxisBottom(.gMSDGraph, .gMSDPlot, "Latitude", -80, 80, -80, 20, False, False, False, False)
            .calcLatMSDfromDDfits()

            .DisplayRecord(False) 'Redisplays flex with right columns, and settings for LatCal
            Call .cmdRedo_Click(eventSender, eventArgs)
            With .flxMessage
                .Col = 0
                For I = 1 To .Rows - 1
                    .Row = I
                    .CellBackColor = System.Drawing.SystemColors.Control
                    For j = 0 To 3
                        ' In AutoRun, every row whose record has a position is highlighted, not
                        ' only the chosen slots.
                        If j = 0 And AutoRun And LocMessage(I - 1).Argos.Quality > 0 Then
                            .CellBackColor = System.Drawing.Color.Yellow
                        ElseIf LatCal.entries(j).Index = Val(.Text) Then
                            If LatCal.entries(j).Index = Val(.Text) Then
                                .CellBackColor = System.Drawing.Color.Yellow
                            End If
                        End If
                    Next j
                Next I
            End With
        End With
		Dirty = True
        ' In AutoRun the form is not closed here; frmLatCal_Activated closes it.
        If AutoRun = False Then Me.Close()
    End Sub
	
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
		' Puts back the copy taken in Load, dropping this session's changes to the slots.
		LatCal = saveLatCal
        If AutoRun = False Then Me.Close()
    End Sub
	
	
	Private Sub cmdDefault_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDefault.Click
		' The menu item's Tag is "x" only for the duration of this call, which is made with a
		' Nothing sender.
		frmGPE.mnuDefaultCalLat.Tag = "x"
		frmGPE.mnuDefaultCalLat_Click(Nothing, New System.EventArgs())
		frmGPE.mnuDefaultCalLat.Tag = ""
        If AutoRun = False Then Me.Close()
    End Sub
	
    ''' <summary>
    ''' After confirmation, clears the calibration. The latitude columns are hidden, each record's
    ''' latitude results and cloud cover are reset, the hemisphere and error-graph panels are
    ''' hidden, and all four slots are emptied.
    ''' </summary>
    Private Sub cmdRemoveCalibration_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRemoveCalibration.Click
        Dim I As Short
        I = MsgBox("This will permanently remove all latitude calculations.  Continue?", MsgBoxStyle.YesNo, "Uncalibrate")
        If I = MsgBoxResult.No Then Exit Sub
        LocHeader.LatCalibrated = False
        frmGPE.LatIsCalibrated = False
        With frmGPE
            With .flxMessage
                .set_ColWidth(ColumnPosition.collat, 0)
                .set_ColWidth(ColumnPosition.colLatMSD, 0)
                .set_ColWidth(ColumnPosition.colLatU, 0)
                .set_ColWidth(ColumnPosition.colSLat, 0)
                .set_ColWidth(ColumnPosition.colNLat, 0)
                .Col = 0
                ' The loop reuses I, which held the message-box result. Grid row I+1 corresponds
                ' to LocMessage(I).
                For I = 0 To LocHeader.Nloc - 1
                    .set_TextMatrix(I + 1, ColumnPosition.collat, "")
                    .set_TextMatrix(I + 1, ColumnPosition.colLatMSD, "")
                    .set_TextMatrix(I + 1, ColumnPosition.colLatU, "")
                    .set_TextMatrix(I + 1, ColumnPosition.colSLat, "")
                    .set_TextMatrix(I + 1, ColumnPosition.colNLat, "")
                    .set_TextMatrix(I + 1, ColumnPosition.colOffset, "0")
                    .Row = I + 1
                    .CellBackColor = System.Drawing.SystemColors.Control
                    LocMessage(I).LatProcessed = False
                    LocMessage(I).Latitude = 0
                    LocMessage(I).LatMSD = 0
                    LocMessage(I).LatSouth = 0
                    LocMessage(I).LatNorth = 0
                    LocMessage(I).LatOffset = 0
                    LocMessage(I).Dusk.CloudCover = 0
                    LocMessage(I).Dawn.CloudCover = 0
                    .set_TextMatrix(I + 1, ColumnPosition.colCloudCover, "0 | 0")
                Next I
            End With
            .fraHemisphere.Visible = False
            .pnlMSDGraph.Visible = False
            .mnuLatLong1.Enabled = False
            .mnuLatLongAll.Enabled = False
        End With
        For I = 0 To 3
            LatCal.entries(I).Index = -1
            LatCal.entries(I).Dawn.Enabled = False
            LatCal.entries(I).Dusk.Enabled = False
        Next I
        frmLocation.tabGraph.SelectedIndex = 0
        Me.Close()
    End Sub
	
	
	
	''' <summary>
	''' In AutoRun all the work has already happened in Load, so the form closes as soon as it is
	''' shown.
	''' </summary>
	Private Sub frmLatCal_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
		If AutoRun Then Me.Close()
	End Sub
	
    ''' <summary>
    ''' Sets up the plot, takes the copy Cancel restores, fixes the light floor, and (unless
    ''' AutoRun) fills the location labels, record list and menus. If not yet calibrated, it runs
    ''' AutoLatCalibrate and then commits, shows the picks, or falls back to the default.
    ''' </summary>
    Private Sub frmLatCal_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim I, nX, nLocations As Short
        Dim ss As String

        Me.Top = frmGPE.Top

        gLCPlot = New Graph(pctLCplot)
        gLCGraph = New Graph(pctLCGraph)
        ' The copy must be taken before AutoLatCalibrate below changes the slots.
        LatCal.CopyTo(saveLatCal)
        'Add proper labels to the axes
        Graphing.AxisBottom(gLCGraph, gLCPlot, "Zenith", 75, 110, 75, 5, False, False, False, False)
        Graphing.AxisLeft(gLCGraph, gLCPlot, "Light Level", 0, 255, 0, 50, False, False, False, False)

        'Find best min light level
        FindMaxMinLL()
        ' MinLL is read only after FindMaxMinLL runs, and the fit uses this value as its floor.
        MinLL = LocHeader.MinLL
        LblCoef0.Text = "Offset:" & vbCrLf & " Slope:" & vbCrLf & "Height:"

        LblCoef1.Text = "Current = " & Format(LocHeader.ZtoLLcoef(0), "00.00") & vbCrLf & "Current = " & _
                Format(LocHeader.ZtoLLcoef(1), "0.000") & vbCrLf & "Current = " & Format(LocHeader.ZtoLLcoef(2), "000.0")

        If Not AutoRun Then
            'Setup radio buttons for location
            optLocationDeploy.Text = "Deployment location of " & Format(System.Math.Abs(LocHeader.Deploy.Lat), "##0.00") & Chr(176)
            ' A latitude of exactly 0 gets "S", because only values greater than 0 give "N". The
            ' same holds for longitudes and "E" below.
            If LocHeader.Deploy.Lat > 0 Then
                optLocationDeploy.Text = optLocationDeploy.Text & "N, "
            Else
                optLocationDeploy.Text = optLocationDeploy.Text & "S, "
            End If
            optLocationDeploy.Text = optLocationDeploy.Text & Format(System.Math.Abs(LocHeader.Deploy.Lon), "##0.00") & Chr(176)
            If LocHeader.Deploy.Lon > 0 Then
                optLocationDeploy.Text = optLocationDeploy.Text & "E on " & Format(LocHeader.Deploy.TimeDate, "dd-MMM-yy")
            Else
                optLocationDeploy.Text = optLocationDeploy.Text & "W on " & Format(LocHeader.Deploy.TimeDate, "dd-MMM-yy")
            End If
            optLocationPopup.Text = "Recovery Location of " & Format(System.Math.Abs(LocHeader.Popup.Lat), "##0.00") & Chr(176)
            If LocHeader.Popup.Lat > 0 Then
                optLocationPopup.Text = optLocationPopup.Text & "N, "
            Else
                optLocationPopup.Text = optLocationPopup.Text & "S, "
            End If
            optLocationPopup.Text = optLocationPopup.Text & Format(System.Math.Abs(LocHeader.Popup.Lon), "##0.00") & Chr(176)
            If LocHeader.Popup.Lon > 0 Then
                optLocationPopup.Text = optLocationPopup.Text & "E on " & Format(LocHeader.Popup.TimeDate, "dd-MMM-yy")
            Else
                optLocationPopup.Text = optLocationPopup.Text & "W on " & Format(LocHeader.Popup.TimeDate, "dd-MMM-yy")
            End If
            'Fill list box
            I = cmbRecord.Items.Add("none")
            ' Item 0 is "none" with data -1, the value cmbRecord_SelectedIndexChanged treats as an
            ' empty slot.
            Microsoft.VisualBasic.Compatibility.VB6.SetItemData(cmbRecord, I, -1)
            nX = 0
            For nLocations = 0 To LocHeader.Nloc - 1
                If LocMessage(nLocations).Rejected = False Then
                    If LocMessage(nLocations).Argos.Quality > 0 Then
                        ' " *" marks records with a position. Item data holds the LocMessage
                        ' index, not the record number shown.
                        I = cmbRecord.Items.Add(CStr(LocMessage(nLocations).Record) & " *")
                        nX = nX + 1
                    Else
                        I = cmbRecord.Items.Add(CStr(LocMessage(nLocations).Record))
                    End If
                    Microsoft.VisualBasic.Compatibility.VB6.SetItemData(cmbRecord, I, nLocations)
                End If
            Next nLocations
            If nX = 0 Then optLocationArgos.Text = "Manually entered location of"

            If LocHeader.HillLimits Then mnuLimitsH.Checked = True : mnuLimits.Text = "&Zenith Limits (Hill)"
            If LocHeader.EkstromLimits Then mnuLimitsE.Checked = True : mnuLimits.Text = "&Zenith Limits (Ekstrom)"

            Select Case LocHeader.Model
                Case 0 'Gompertz
                    mnuFitTypeG.Checked = True : mnuFitTypeL.Checked = False : mnuFitTypeA.Checked = False
                Case 1 'Logistic
                    mnuFitTypeG.Checked = False : mnuFitTypeL.Checked = True : mnuFitTypeA.Checked = False
                Case 2 'ArcTan
                    mnuFitTypeG.Checked = False : mnuFitTypeL.Checked = False : mnuFitTypeA.Checked = True
            End Select
        End If
        If LocHeader.LatCalibrated = False Then
            fraDawnDusk.Visible = False
            fraLocation.Visible = False
            fraCC.Visible = False
            cmdCalibrate.Enabled = False
            ' AutoRun commits a successful auto-pick straight away. Otherwise the user is told,
            ' and the tab handler shows the picks. A failed pick in AutoRun applies the default
            ' calibration and then restores the copy.
            If AutoLatCalibrate() Then
                'Figures out which days looks like clear sky days for finding slope, calibration, and does calibration
                If AutoRun Then
                    cmdCalibrate_Click(cmdCalibrate, New System.EventArgs())
                Else
                    MsgBox("GPE has determined what it considers to be the best days for latitude calibration and entered them into the pop-up tabs")
                    tabLatCal_ClickEvent(tabLatCal, New System.EventArgs())
                End If
            Else
                If AutoRun Then
                    cmdDefault_Click(cmdDefault, New System.EventArgs())
                    cmdCancel_Click(cmdCancel, New System.EventArgs())
                End If
            End If
        End If
        tabLatCal.Tabs.Item(1).Selected = True
    End Sub
	
	
	''' <summary>
	''' Only the model choice changes here; the next ShowCurve fits and draws with it.
	''' </summary>
	Sub mnuFitTypeA_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFitTypeA.Click
		mnuFitTypeG.Checked = False : mnuFitTypeL.Checked = False : mnuFitTypeA.Checked = True
        LocHeader.Model = 2
    End Sub
	
    Sub mnuFitTypeG_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFitTypeG.Click
        mnuFitTypeG.Checked = True : mnuFitTypeL.Checked = False : mnuFitTypeA.Checked = False
        LocHeader.Model = 0
    End Sub
Sub mnuFitTypeL_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFitTypeL.Click
	mnuFitTypeG.Checked = False : mnuFitTypeL.Checked = True : mnuFitTypeA.Checked = False
    LocHeader.Model = 1
    End Sub
    ''' <summary>
    ''' Toggles the Ekstrom zenith window of 87 to 95 and clears the Hill choice. Unchecking returns
    ''' to 80 to 100. The window decides which samples ShowCurve fits, so it refits at once.
    ''' </summary>
    Public Sub mnuLimitsE_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuLimitsE.Click
        mnuLimitsH.Checked = False : mnuLimitsE.Checked = Not mnuLimitsE.Checked
        LocHeader.HillLimits = False
        LocHeader.EkstromLimits = mnuLimitsE.Checked
        If mnuLimitsE.Checked Then mnuLimits.Text = "&Zenith Limits (Ekstrom)" : LocHeader.minZ = 87 : LocHeader.maxZ = 95 Else mnuLimits.Text = "&Zenith Limits" : LocHeader.minZ = 80 : LocHeader.maxZ = 100
        ShowCurve()
    End Sub
    ''' <summary>
    ''' Same as the Ekstrom toggle, with the Hill window of 85 to 97.
    ''' </summary>
    Public Sub mnuLimitsH_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuLimitsH.Click
        mnuLimitsE.Checked = False : mnuLimitsH.Checked = Not mnuLimitsH.Checked
        LocHeader.EkstromLimits = False
        LocHeader.HillLimits = mnuLimitsH.Checked
        If mnuLimitsH.Checked Then mnuLimits.Text = "&Zenith Limits (Hill)" : LocHeader.minZ = 85 : LocHeader.maxZ = 97 Else mnuLimits.Text = "&Zenith Limits" : LocHeader.minZ = 80 : LocHeader.maxZ = 100
        ShowCurve()
    End Sub
	
	''' <summary>
	''' CheckedChanged also fires when a button is unchecked, so only the newly checked one acts.
	''' tabLatCal_ClickEvent sets fraDawnDusk's Tag while it restores these buttons.
	''' </summary>
	Private Sub optDawn_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optDawn.CheckedChanged
		If eventSender.Checked Then
			If fraDawnDusk.Tag <> "" Then Exit Sub 'to prevent looping
			Dim TabCurrent As Short
			TabCurrent = tabLatCal.SelectedItem.Index - 1
			LatCal.entries(TabCurrent).Dawn.Enabled = True
			LatCal.entries(TabCurrent).Dusk.Enabled = False
			If Me.Visible Then ShowCurve()
		End If
		
	End Sub
	Private Sub optDawnDusk_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optDawnDusk.CheckedChanged
		If eventSender.Checked Then
			If fraDawnDusk.Tag <> "" Then Exit Sub 'to prevent looping
			Dim TabCurrent As Short
			TabCurrent = tabLatCal.SelectedItem.Index - 1
			LatCal.entries(TabCurrent).Dawn.Enabled = True
			LatCal.entries(TabCurrent).Dusk.Enabled = True
            If Me.Visible Then ShowCurve()
		End If
	End Sub
	Private Sub optDusk_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optDusk.CheckedChanged
		If eventSender.Checked Then
			If fraDawnDusk.Tag <> "" Then Exit Sub 'to prevent looping
			Dim TabCurrent As Short
			TabCurrent = tabLatCal.SelectedItem.Index - 1
			LatCal.entries(TabCurrent).Dawn.Enabled = False
			LatCal.entries(TabCurrent).Dusk.Enabled = True
			If Me.Visible Then ShowCurve()
		End If
	End Sub
	
	''' <summary>
	''' Switches the current slot to the deployment position. LocPopulate mirrors it into the text
	''' boxes and redraws.
	''' </summary>
	Private Sub optLocationDeploy_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optLocationDeploy.CheckedChanged
		If eventSender.Checked Then
			If fraLocation.Tag <> "" Then Exit Sub 'to prevent looping
			Dim TabCurrent As Short
			TabCurrent = tabLatCal.SelectedItem.Index - 1
			LatCal.entries(TabCurrent).LocType = 0
			LatCal.entries(TabCurrent).Latitude = LocHeader.Deploy.Lat
			LatCal.entries(TabCurrent).Longitude = LocHeader.Deploy.Lon
			LocPopulate(TabCurrent)
		End If
	End Sub
	Private Sub optLocationArgos_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optLocationArgos.CheckedChanged
		If eventSender.Checked Then
			If fraLocation.Tag <> "" Then Exit Sub 'to prevent looping
			Dim TabCurrent As Short
			TabCurrent = tabLatCal.SelectedItem.Index - 1
            LatCal.entries(TabCurrent).LocType = 2 'must come first as 2 is common to four fields
            ' With an empty text box, the slot keeps its previous latitude or longitude, but
            ' LocType is already 2.
            If Len(txtDeployLat.Text) = 0 Then Exit Sub
            LatCal.entries(TabCurrent).Latitude = Val(txtDeployLat.Text)
            If UCase(Microsoft.VisualBasic.Right(txtDeployLat.Text, 1)) = "S" Then LatCal.entries(TabCurrent).Latitude = -LatCal.entries(TabCurrent).Latitude
            If Len(txtDeployLong.Text) = 0 Then Exit Sub
            LatCal.entries(TabCurrent).Longitude = Val(txtDeployLong.Text)
            If UCase(Microsoft.VisualBasic.Right(txtDeployLong.Text, 1)) = "W" Then LatCal.entries(TabCurrent).Longitude = -LatCal.entries(TabCurrent).Longitude
            LocPopulate(TabCurrent)
        End If
    End Sub
    ''' <summary>
    ''' Switches the current slot to the pop-up position. LocPopulate mirrors it into the text boxes
    ''' and redraws.
    ''' </summary>
    Private Sub optLocationPopup_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optLocationPopup.CheckedChanged
        If eventSender.Checked Then
            If fraLocation.Tag <> "" Then Exit Sub 'to prevent looping
            Dim Tindex As Short
            Tindex = tabLatCal.SelectedItem.Index - 1
            LatCal.entries(Tindex).LocType = 1
            LatCal.entries(Tindex).Latitude = LocHeader.Popup.Lat
            LatCal.entries(Tindex).Longitude = LocHeader.Popup.Lon
            LocPopulate(Tindex)
        End If
    End Sub
	
	Private Sub pctLCplot_MouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles pctLCplot.MouseDown
		' MouseButtons values divided by &H100000 give 1 for Left and 2 for Right.
		Dim Button As Short = eventArgs.Button \ &H100000
		Dim Tindex, i As Short
		Dim d, ll As Single
        ' The right button overlays the curve of the stored calibration (LocHeader.ZtoLLcoef) and
        ' shows the coefficient labels. MouseUp redraws and hides them.
        If Button = 2 Then
            sx = d
            sy = ll
            d = gLCPlot.ScaleLeft
            Select Case LocHeader.Model
                Case 0 'Gompertz
                    ll = MinLL + LocHeader.ZtoLLcoef(2) * Math.Exp(-Math.Exp((d - LocHeader.ZtoLLcoef(0)) * LocHeader.ZtoLLcoef(1)))
                    gLCPlot.gSet(d, ll)
                    For d = gLCPlot.ScaleLeft + 1 To gLCPlot.ScaleLeft + gLCPlot.ScaleWidth Step 1
                        ll = MinLL + LocHeader.ZtoLLcoef(2) * Math.Exp(-Math.Exp((d - LocHeader.ZtoLLcoef(0)) * LocHeader.ZtoLLcoef(1)))
                        gLCPlot.Line(d, ll, System.Drawing.Pens.Black)
                    Next d
                Case 1 'Logistic
                    ll = MinLL + LocHeader.ZtoLLcoef(2) / (1 + Math.Exp((d - LocHeader.ZtoLLcoef(0)) * LocHeader.ZtoLLcoef(1)))
                    gLCPlot.gSet(d, ll)
                    For d = gLCPlot.ScaleLeft + 1 To gLCPlot.ScaleLeft + gLCPlot.ScaleWidth Step 1
                        ll = MinLL + LocHeader.ZtoLLcoef(2) / (1 + Math.Exp((d - LocHeader.ZtoLLcoef(0)) * LocHeader.ZtoLLcoef(1)))
                        gLCPlot.Line(d, ll, System.Drawing.Pens.Black)
                    Next d
                Case 2 'ArcTan
                    ll = MinLL + LocHeader.ZtoLLcoef(2) * (0.5 + Math.Atan(-(d - LocHeader.ZtoLLcoef(0)) * LocHeader.ZtoLLcoef(1)) / Math.PI)
                    gLCPlot.gSet(d, ll)
                    For d = gLCPlot.ScaleLeft + 1 To gLCPlot.ScaleLeft + gLCPlot.ScaleWidth Step 1
                        ll = MinLL + LocHeader.ZtoLLcoef(2) * (0.5 + Math.Atan(-(d - LocHeader.ZtoLLcoef(0)) * LocHeader.ZtoLLcoef(1)) / Math.PI)
                        gLCPlot.Line(d, ll, System.Drawing.Pens.Black)
                    Next d
            End Select
            LblCoef0.Visible = True
            LblCoef1.Visible = True
            LblCoef2.Visible = True
            gLCPlot.Refresh()
        ElseIf (pctLCplot.Tag = "" Or Button <> 1) Then
            Exit Sub
        Else
            ' A left click on a cross flips the sign of that sample, both in the slot and in
            ' LocMessage, which toggles whether it is excluded. It then recomputes the per-half
            ' cloud cover and refits the common cover, which redraws.
            Tindex = tabLatCal.SelectedItem.Index - 1
            With LatCal.entries(Tindex)
                i = Val(pctLCplot.Tag)
                ' Values below 12 are dawn samples and others are 12 plus a dusk index, the
                ' encoding MouseMove writes. It holds only while nLL is at most 12.
                If i < 12 Then
                    .Dawn.LL(i) = -.Dawn.LL(i)
                    LocMessage(.Index).Dawn.LL(i) = -LocMessage(.Index).Dawn.LL(i)

                Else
                    .Dusk.LL(i - 12) = -.Dusk.LL(i - 12)
                    LocMessage(.Index).Dusk.LL(i - 12) = -LocMessage(.Index).Dusk.LL(i - 12)
                End If
                Call frmGPE.CalcBestCC(.Index)
                .Dawn.CloudCover = LocMessage(.Index).Dawn.CloudCover
                .Dusk.CloudCover = LocMessage(.Index).Dusk.CloudCover
                Call FindBestCommonCloudCover(Tindex)
            End With
        End If
    End Sub
	
    Private Sub pctLCplot_MouseUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles pctLCplot.MouseUp
        ' Clearing the Tag means a fresh MouseMove hit test is needed before another toggle.
        pctLCplot.Tag = ""

        ShowCurve()
        LblCoef0.Visible = False
        LblCoef1.Visible = False
        LblCoef2.Visible = False
    End Sub

    ''' <summary>
    ''' Hit-tests the crosses ShowCurve draws for the current tab's entry to set Tag and cursor for
    ''' MouseDown: a dawn sample's index, or 12 plus a dusk sample's; "" off every cross.
    ''' </summary>
    Private Sub pctLCplot_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles pctLCplot.MouseMove
        Dim i, hit As Short
        With LatCal.entries(tabLatCal.SelectedItem.Index - 1)
            If .Index <> -1 Then
                For i = 0 To LocHeader.nLL - 1
                    hit = -1
                    ' Dawn is tested before dusk, so where two crosses overlap the dawn sample is
                    ' the one toggled.
                    If OnCross(.Dawn, i, .CommonCloudCover, eventArgs) Then
                        hit = i
                    ElseIf OnCross(.Dusk, i, .CommonCloudCover, eventArgs) Then
                        hit = i + 12
                    End If
                    If hit <> -1 Then
                        pctLCplot.Cursor = frmGPE.CustomCursor
                        pctLCplot.Tag = CStr(hit)
                        Exit Sub
                    End If
                Next i
            End If
        End With
        pctLCplot.Cursor = Cursors.Cross
        pctLCplot.Tag = ""
    End Sub

    ''' <summary>Whether the mouse is within 3 pixels each way of sample i's cross of half, where ShowCurve draws it.</summary>
    Private Function OnCross(ByVal half As LatCalEntry, ByVal i As Short, ByVal CommonCloudCover As Short, ByVal e As System.Windows.Forms.MouseEventArgs) As Boolean
        ' Disabled halves never hit. The y value uses the same level formula as ShowCurve, and
        ' both coordinates are compared in pixels with a strict limit of 3.
        Return half.Enabled AndAlso System.Math.Abs(e.X - gLCPlot.ScaleX(half.zenith(i))) < 3 AndAlso
            System.Math.Abs(e.Y - gLCPlot.ScaleY(System.Math.Abs(half.LL(i)) + half.CloudCover + CommonCloudCover)) < 3
    End Function

    ''' <summary>
    ''' Shows the slot for the selected tab. The combo box item whose data equals the slot's Index
    ''' is selected, and the frames are shown or hidden. The option buttons and text boxes are set
    ''' from the stored values, with their handlers blocked by Tags, and then the plot is redrawn.
    ''' </summary>
    Private Sub tabLatCal_ClickEvent(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tabLatCal.ClickEvent
        If tabLatCal.Tag <> "" Then Exit Sub
        Dim I, J As Short
        Dim Lnum As Short
        J = tabLatCal.SelectedItem.Index - 1
        With LatCal.entries(J)
            Lnum = .Index 'N.B. .index is typically the index not the record number, but if hand-entered no record so 
            ' Out-of-range indexes are treated as "none", so the combo box loop matches item 0's
            ' data.
            If Lnum < 0 Or Lnum >= LocHeader.Nloc Then Lnum = -1
            cmbRecord.Tag = "S"
            cmbRecord.SelectedIndex = 0
            For I = 1 To cmbRecord.Items.Count - 1
                If Microsoft.VisualBasic.Compatibility.VB6.GetItemData(cmbRecord, I) = Lnum Then
                    cmbRecord.SelectedIndex = I
                    Exit For
                End If
            Next I
            cmbRecord.Tag = ""

            ' Val("none") is 0, and Val stops at " *" on marked items, so a 0 here means no record
            ' is selected.
            If Val(cmbRecord.Text) = 0 Then
                fraDawnDusk.Visible = False
                fraLocation.Visible = False
                fraCC.Visible = False
            Else
                fraDawnDusk.Visible = True
                fraLocation.Visible = True
                fraCC.Visible = True

                'Largely setting frames according to stored values
                udCC.Tag = "X"
                udCC.Value = CDec(.CommonCloudCover)
                udCC.Tag = ""
                fraDawnDusk.Tag = "S" 'set them so won't loop back to this code
                fraLocation.Tag = "S"
                Select Case LocMessage(Lnum).Type
                    Case DawnDuskType.Dusk
                        optDusk.Enabled = True
                        optDawn.Enabled = False
                        optDawnDusk.Enabled = False
                    Case DawnDuskType.Dawn
                        optDusk.Enabled = False
                        optDawn.Enabled = True
                        optDawnDusk.Enabled = False
                    Case DawnDuskType.Pair
                        optDusk.Enabled = True
                        optDawn.Enabled = True
                        optDawnDusk.Enabled = True
                End Select
                If .Dawn.Enabled And .Dusk.Enabled Then
                    optDawnDusk.Checked = True
                ElseIf .Dawn.Enabled Then
                    optDawn.Checked = True
                Else
                    optDusk.Checked = True
                End If

                ' Values above 2 are clamped to 2 so that one of the three location buttons is
                ' always checked.
                If .LocType > 2 Then .LocType = 2
                Select Case .LocType
                    Case 0
                        optLocationDeploy.Checked = True
                    Case 1
                        optLocationPopup.Checked = True
                    Case 2
                        optLocationArgos.Checked = True
                End Select
                'The location has been setup in the combo box
                txtDeployLat.Tag = "S"
                txtDeployLong.Tag = "S"
                ' The text boxes are rewritten only for LocType 2. For deployment or pop-up they
                ' keep their earlier text.
                If .LocType = 2 Then
                    txtDeployLat.Text = CStr(System.Math.Abs(.Latitude))
                    txtDeployLat.SelectionStart = Len(txtDeployLat.Text)
                    If .Latitude >= 0 Then
                        txtDeployLat.SelectedText = "N"
                    Else
                        txtDeployLat.SelectedText = "S"
                    End If
                    txtDeployLong.Text = CStr(System.Math.Abs(.Longitude))
                    txtDeployLong.SelectionStart = Len(txtDeployLong.Text)
                    If .Longitude >= 0 Then
                        txtDeployLong.SelectedText = "E"
                    Else
                        txtDeployLong.SelectedText = "W"
                    End If
                End If
                txtDeployLat.Tag = ""
                txtDeployLong.Tag = ""
                fraDawnDusk.Tag = ""
                fraLocation.Tag = ""
            End If
            ShowCurve()
        End With
    End Sub
	''' <summary>
	''' Parses the typed latitude. Val takes the leading number, and a trailing "s" or "S" makes it
	''' negative. For example "34.2S" gives -34.2.
	''' </summary>
	Private Sub txtDeployLat_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtDeployLat.TextChanged
		If txtDeployLat.Tag <> "" Then Exit Sub 'to prevent looping
		Dim TabCurrent As Short
		TabCurrent = tabLatCal.SelectedItem.Index - 1
		If Len(txtDeployLat.Text) = 0 Then Exit Sub
		LatCal.entries(TabCurrent).Latitude = Val(txtDeployLat.Text)
		If UCase(Microsoft.VisualBasic.Right(txtDeployLat.Text, 1)) = "S" Then LatCal.entries(TabCurrent).Latitude = -LatCal.entries(TabCurrent).Latitude
		If Me.Visible Then ShowCurve()
	End Sub
	
	''' <summary>
	''' Same as the latitude box, with a trailing "w" or "W" making the longitude negative.
	''' </summary>
	Private Sub txtDeployLong_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtDeployLong.TextChanged
		If txtDeployLong.Tag <> "" Then Exit Sub 'to prevent looping
		Dim TabCurrent As Short
		TabCurrent = tabLatCal.SelectedItem.Index - 1
		If Len(txtDeployLong.Text) = 0 Then Exit Sub
		LatCal.entries(TabCurrent).Longitude = Val(txtDeployLong.Text)
		If UCase(Microsoft.VisualBasic.Right(txtDeployLong.Text, 1)) = "W" Then LatCal.entries(TabCurrent).Longitude = -LatCal.entries(TabCurrent).Longitude
		If Me.Visible Then ShowCurve()
    End Sub
    ''' <summary>
    ''' Writes the spinner value into the current slot's common cloud cover, converted to Short, and
    ''' refits.
    ''' </summary>
    Private Sub udCC_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles udCC.ValueChanged
        If udCC.Tag <> "" Then Exit Sub
        LatCal.entries(tabLatCal.SelectedItem.Index - 1).CommonCloudCover = System.Convert.ToInt16(udCC.Value)
        ShowCurve()
    End Sub
End Class
