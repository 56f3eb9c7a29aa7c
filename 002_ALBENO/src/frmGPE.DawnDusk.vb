' Screens dawn and dusk light-level messages held in the shared LocMessage array under the limits
' set in LocHeader, and scores latitudes against one message's fitted light curves. DAPcleanup
' merges neighbouring dawn and dusk messages into Pair records and rejects messages whose readings
' fail its tests. calcLatMSDfromDDfits reads both halves of message CLoc, so it relies on that
' merge having happened, and it writes per-latitude results into LatOffsets, LatNs, LatMSD and
' LatLon. DawnDuskOutlier rejects messages whose start hour strays from a local mean. Rejection is
' recorded through Rejected and SysComments, and single readings are dropped by making LL
' non-positive, since later loops only use LL > 0.
Imports ALBENO.modStructures
Imports ALBENO.modPublic

Partial Friend Class frmGPE
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Sweeps latitude along message CLoc's longitude, compares a solar-zenith light model with the
	''' message's exponential dawn and dusk fits, and returns the latitude with the lowest RMS
	''' residual among those with a positive LatNs.
	''' </summary>
	Function calcLatMSDfromDDfits() As Single
		Dim i As Short
		Dim iZ As Short
		Dim besterror, bestLatitude As singleBestCurrent
		Dim zenithDusk, zenithDawn, sDusk, SDawn As Date
		Dim offsetSum As singleDawnDusk
		Dim ThisDawnDusk() As singleDawnDusk = New singleDawnDusk(110) {}
		Dim thatDawnDusk() As singleDawnDusk = New singleDawnDusk(110) {}
		Dim sum As Double
		Dim nU, k As Short
		Dim dLat, Lon, ToffsetDusk As Single
		Dim CalcZenithDusk, CalcZenithDawn As Single
		Dim ok As Boolean
		ok = True

		' Failures in sunset or sunrise are caught through Err.Number below so that latitude is
		' skipped; any other runtime error in the loop is passed over silently.
		On Error Resume Next
		'reset the outputs
		Array.Clear(LatOffsets, 0, LatOffsets.Length)
		Array.Clear(LatNs, 0, LatNs.Length)
		besterror.Current = 9999
		' Index i maps -80..80 in half-degree steps to 0..320, e.g. dLat = -12.5 gives i = 135.
		For dLat = -80 To 80 Step 0.5
			i = dLat * 2 + 160
			Lon = LocMessage(CLoc).Longitude
			LatMSD(i).Best = 9999
			LatMSD(i).Current = 9999
			Err.Clear()
			' The fifth reading's date is the reference day for the sunrise and sunset
			' calculations.
			sDusk = sunset(dLat, Lon, LocMessage(CLoc).Dusk.TimeDate(4), LocHeader.minZ)
			If Err.Number = 0 Then zenithDusk = sunset(dLat, Lon, LocMessage(CLoc).Dusk.TimeDate(4), LocHeader.maxZ)
			If Err.Number = 0 Then zenithDawn = sunrise(dLat, Lon, LocMessage(CLoc).Dawn.TimeDate(4), LocHeader.maxZ)
			If Err.Number = 0 Then SDawn = sunrise(dLat, Lon, LocMessage(CLoc).Dawn.TimeDate(4), LocHeader.minZ)
			If Err.Number <> 0 Then
				GoTo NextI
			End If
			' Skips the latitude when the predicted times for zeniths minZ to maxZ fall wholly
			' outside the span of observed dusk or dawn readings.
			If sDusk > LocMessage(CLoc).Dusk.TimeDate(LocHeader.nLL - 1) Or zenithDusk < LocMessage(CLoc).Dusk.TimeDate(0) Or zenithDawn > LocMessage(CLoc).Dawn.TimeDate(LocHeader.nLL - 1) Or SDawn < LocMessage(CLoc).Dawn.TimeDate(0) Then GoTo NextI

			offsetSum.Dawn = 0 : offsetSum.Dusk = 0
			' Each whole zenith from minZ to maxZ gives one dusk and one dawn comparison.
			For iZ = LocHeader.minZ To LocHeader.maxZ
				sDusk = sunset(dLat, Lon, LocMessage(CLoc).Dusk.TimeDate(4), CDbl(iZ))
				CalcZenithDusk = solarzenith(dLat, Lon, sDusk, False)

				'RALRERIO estimated light level at 1m intervals through the mixed layer
				Select Case LocHeader.Model
					' The three Model choices are a double-exponential, a logistic and an
					' arctangent curve in zenith, each scaled by ZtoLLcoef(2) and raised by
					' ZtoLLcoef(3).
					Case 0
						ThisDawnDusk(iZ).Dusk = LocHeader.ZtoLLcoef(3) + LocHeader.ZtoLLcoef(2) * Math.Exp(-Math.Exp((CalcZenithDusk - LocHeader.ZtoLLcoef(0)) * LocHeader.ZtoLLcoef(1)))
					Case 1
						ThisDawnDusk(iZ).Dusk = LocHeader.ZtoLLcoef(3) + LocHeader.ZtoLLcoef(2) / (1 + Math.Exp((CalcZenithDusk - LocHeader.ZtoLLcoef(0)) * LocHeader.ZtoLLcoef(1)))
					Case 2
						ThisDawnDusk(iZ).Dusk = LocHeader.ZtoLLcoef(3) + LocHeader.ZtoLLcoef(2) * (0.5 + Math.Atan(-(CalcZenithDusk - LocHeader.ZtoLLcoef(0)) * LocHeader.ZtoLLcoef(1)) / Math.PI)
				End Select

				' The dusk fit is only evaluated while the exponent's magnitude stays below 69;
				' beyond that the fitted level is taken as 0.
				ToffsetDusk = Math.Abs((sDusk.ToOADate - LocMessage(CLoc).Dusk.LongFit.Time.ToOADate) * LocMessage(CLoc).Dusk.LongFit.Slope)
				If ToffsetDusk < 69 Then
					thatDawnDusk(iZ).Dusk = LocMessage(CLoc).Dusk.LongFit.DayLL * (1.0# - Math.Exp((sDusk.ToOADate - LocMessage(CLoc).Dusk.LongFit.Time.ToOADate) * LocMessage(CLoc).Dusk.LongFit.Slope))
				Else
					thatDawnDusk(iZ).Dusk = 0
				End If
				' Model minus fit is summed so that the mean difference becomes the constant
				' offset for this latitude.
				offsetSum.Dusk = offsetSum.Dusk + (ThisDawnDusk(iZ).Dusk - thatDawnDusk(iZ).Dusk)

				SDawn = sunrise(dLat, Lon, LocMessage(CLoc).Dawn.TimeDate(4), CDbl(iZ))
				CalcZenithDawn = solarzenith(dLat, Lon, SDawn, False)
				Select Case LocHeader.Model
					Case 0
						ThisDawnDusk(iZ).Dawn = LocHeader.ZtoLLcoef(3) + LocHeader.ZtoLLcoef(2) * Math.Exp(-Math.Exp((CalcZenithDawn - LocHeader.ZtoLLcoef(0)) * LocHeader.ZtoLLcoef(1)))
					Case 1
						ThisDawnDusk(iZ).Dawn = LocHeader.ZtoLLcoef(3) + LocHeader.ZtoLLcoef(2) / (1 + Math.Exp((CalcZenithDawn - LocHeader.ZtoLLcoef(0)) * LocHeader.ZtoLLcoef(1)))
					Case 2
						ThisDawnDusk(iZ).Dawn = LocHeader.ZtoLLcoef(3) + LocHeader.ZtoLLcoef(2) * (0.5 + Math.Atan(-(CalcZenithDawn - LocHeader.ZtoLLcoef(0)) * LocHeader.ZtoLLcoef(1)) / Math.PI)
				End Select
				thatDawnDusk(iZ).Dawn = LocMessage(CLoc).Dawn.LongFit.DayLL * (1.0# - Math.Exp((SDawn.ToOADate - LocMessage(CLoc).Dawn.LongFit.Time.ToOADate) * LocMessage(CLoc).Dawn.LongFit.Slope))
				offsetSum.Dawn = offsetSum.Dawn + (ThisDawnDusk(iZ).Dawn - thatDawnDusk(iZ).Dawn)
			Next iZ
			'can do better than straight average if my test results are any measure, but this will do for now
			LatOffsets(i).Dawn = offsetSum.Dawn / (1 + LocHeader.maxZ - LocHeader.minZ)
			LatOffsets(i).Dusk = offsetSum.Dusk / (1 + LocHeader.maxZ - LocHeader.minZ)

			' An average offset above 99 on either side marks the latitude unusable with LatNs =
			' 0.
			If Math.Abs(LatOffsets(i).Dawn) > 99 Or Math.Abs(LatOffsets(i).Dusk) > 99 Then
				LatMSD(i).Current = 9999
				LatNs(i).Current = 0
			Else
				sum = 0
				nU = 0
				For iZ = LocHeader.minZ To LocHeader.maxZ
					sum = sum + Math.Pow(ThisDawnDusk(iZ).Dusk - thatDawnDusk(iZ).Dusk - LatOffsets(i).Dusk, 2)
					sum = sum + Math.Pow(ThisDawnDusk(iZ).Dawn - thatDawnDusk(iZ).Dawn - LatOffsets(i).Dawn, 2)
					nU = nU + 2
				Next iZ
				' RMS of residuals after removing each side's offset; with minZ = 90 and maxZ = 96
				' there are 7 zeniths, so nU = 14.
				LatMSD(i).Current = Math.Sqrt(sum / nU)
				LatNs(i).Current = nU '. we sum the squares of this many data
				LatLon(i).Current = Lon
				If LocHeader.KeepOffLand Then
					' With KeepOffLand, water shallower than the message's deepest daily depth
					' gives LatNs = 0 and land gives -1, and both keep the latitude from being
					' chosen.
					k = -frmLocation.WorldElevations(Lon, dLat) 'approximate depth of water here.
					If k < LocMessage(CLoc).DeepestDailyDepth Then LatNs(i).Current = 0
					If k < 0 Then LatNs(i).Current = -1
				End If

				If LatMSD(i).Current < besterror.Current And LatNs(i).Current > 0 Then
					besterror.Current = LatMSD(i).Current
					bestLatitude.Current = dLat
				End If
			End If
			' Current values are copied to Best for each latitude that reaches this point, so Best
			' ends up holding the final sweep's results.
			LatMSD(i).Best = LatMSD(i).Current
			LatNs(i).Best = LatNs(i).Current
			LatLon(i).Best = LatLon(i).Current
			bestLatitude.Best = bestLatitude.Current
			besterror.Best = besterror.Current
NextI:
		Next dLat
		Err.Clear()

		calcLatMSDfromDDfits = bestLatitude.Best
		' Records which message the Lat arrays now describe.
		CurrentLatRecord = CLoc
	End Function

	''' <summary>
	''' First pairs each message with the next one into a single dawn-and-dusk record, then drops
	''' out-of-sequence readings and rejects pairs whose remaining readings are too few, too flat or
	''' too high.
	''' </summary>
	Public Sub DAPcleanup()
		Dim residualWithoutNext As Double
		Dim residualWithoutThis As Double
		Dim fitCoef() As Double = New Double(1) {}
		Dim iLoc, iLoc2, i, j As Short
		Dim MinLL, mxLL As Short
		Dim LLrng As Short
		Dim DawnDuskC As DawnOrDusk
		Dim DawnDusk As Short
		Dim DiffLL(11) As Short
		Dim n As Short

		'Clean up consecutive dawn and dusk messages
		For iLoc = 0 To LocHeader.Nloc - 2
			iLoc2 = iLoc + 1
			' A dusk followed within 24 hours by a dawn becomes a Pair on the first message, which
			' keeps the deeper of the two daily depths; the second message stays in the list and
			' is tested again as the next iLoc.
			If LocMessage(iLoc).Type = DawnDuskType.Dusk And LocMessage(iLoc2).Type = DawnDuskType.Dawn And DateDiff(DateInterval.Hour, LocMessage(iLoc).Dusk.TimeDate(0), LocMessage(iLoc2).Dawn.TimeDate(0)) < 24 Then
				LocMessage(iLoc2).Dawn.CopyTo(LocMessage(iLoc).Dawn)
				LocMessage(iLoc).Type = DawnDuskType.Pair
				LocMessage(iLoc).DeepestDailyDepth = Math.Max(LocMessage(iLoc).DeepestDailyDepth, LocMessage(iLoc2).DeepestDailyDepth)
			ElseIf LocMessage(iLoc).Type = DawnDuskType.Dawn And LocMessage(iLoc2).Type = DawnDuskType.Dusk And DateDiff(DateInterval.Hour, LocMessage(iLoc).Dawn.TimeDate(0), LocMessage(iLoc2).Dusk.TimeDate(0)) < 24 Then
				LocMessage(iLoc2).Dusk.CopyTo(LocMessage(iLoc).Dusk)
				'Modify dates to Dawn + 1 (so that it is guarenteed earlier than Dawn) but preserve time of day.
				For i = 0 To LocHeader.nLL - 1
					' Each copied dusk time is moved back one day, keeping its time of day.
					LocMessage(iLoc).Dusk.TimeDate(i) = LocMessage(iLoc).Dusk.TimeDate(i).AddDays(-1)
				Next
				LocMessage(iLoc).Type = DawnDuskType.Pair
				LocMessage(iLoc).DeepestDailyDepth = Math.Max(LocMessage(iLoc).DeepestDailyDepth, LocMessage(iLoc2).DeepestDailyDepth)
			Else
				' Anything not paired here, including a message already of type Pair, is rejected.
				LocMessage(iLoc).Rejected = True
				LocMessage(iLoc).SysComments = "Message rejected because if wasn't followed by a matching dawn or dusk"
			End If
		Next iLoc
		'Clean up last message loc
		LocMessage(LocHeader.Nloc - 1).Rejected = True
		' The final message has no successor and is always rejected; if it was merged, its data
		' survives in the previous message.
		LocMessage(LocHeader.Nloc - 1).SysComments = "Message rejected because if wasn't followed by a matching dawn or dusk"

		'Clean up DA
		For iLoc = 0 To LocHeader.Nloc - 1
			If LocMessage(iLoc).Rejected = False Then
				'get the difference in Light depth
				Array.Clear(DiffLL, 0, DiffLL.Length)
				'work through this message and find the difference in LL
				For DawnDusk = -1 To 1 Step 2
					' DawnDusk = -1 handles the dawn readings and +1 the dusk readings, and its
					' sign sets the direction treated as out of order.
					If DawnDusk = -1 Then
						'we were dealing with dawns
						DawnDuskC = LocMessage(iLoc).Dawn
					Else
						DawnDuskC = LocMessage(iLoc).Dusk
					End If
					For i = 0 To LocHeader.nLL - 2
						' Pairs with a non-positive reading get a zero difference, so they are
						' never flagged.
						If DawnDuskC.LL(i) > 0 And DawnDuskC.LL(i + 1) > 0 Then
							DiffLL(i) = Math.Abs(DawnDuskC.LL(i)) - Math.Abs(DawnDuskC.LL(i + 1))
						Else
							DiffLL(i) = 0
						End If
					Next
					' DiffLL has twelve entries, so nLL may not exceed 12.
					DiffLL(LocHeader.nLL - 1) = DiffLL(LocHeader.nLL - 2)
					For i = 0 To LocHeader.nLL - 2
						' Dawn flags a drop (e.g. 60 then 55 gives DiffLL = 5) and dusk flags a
						' rise between neighbouring readings.
						If DiffLL(i) * DawnDusk < 0 Then
							n = 0
							LLrng = 0
							For j = 0 To LocHeader.nLL - 1
								If DawnDuskC.LL(j) > 0 And j <> i Then
									If LLrng < DawnDuskC.LL(j) Then LLrng = DawnDuskC.LL(j)
									yd(n) = DawnDuskC.LL(j)
									' x is the time of day as a fraction of a day, counted from
									' midnight of the first reading's date.
									xd(n) = DawnDuskC.TimeDate(j).ToOADate - DawnDuskC.TimeDate(0).Date.ToOADate
									n = n + 1
								End If
							Next j
							' LLrng is the largest reading plus one, so each log argument stays in
							' (0, 1]: with a maximum of 120, a reading of 120 maps to ln(1/121).
							LLrng = LLrng + 1
							For j = 0 To n - 1
								yd(j) = Math.Log((LLrng - yd(j)) / LLrng)
							Next j
							fitCoef(0) = 0
							fitCoef(1) = 0
							' Fits a line with reading i left out; the second fit leaves out
							' reading i + 1.
							LeastSqX1.polyfit(n, 2, xd, yd, fitCoef, residualWithoutThis)
							n = 0
							LLrng = 0
							For j = 0 To LocHeader.nLL - 1
								If DawnDuskC.LL(j) > 0 And j <> i + 1 Then
									If LLrng < DawnDuskC.LL(j) Then LLrng = DawnDuskC.LL(j)
									yd(n) = DawnDuskC.LL(j)
									xd(n) = DawnDuskC.TimeDate(j).ToOADate - DawnDuskC.TimeDate(0).Date.ToOADate
									n = n + 1
								End If
							Next j
							LLrng = LLrng + 1
							For j = 0 To n - 1
								yd(j) = Math.Log((LLrng - yd(j)) / LLrng)
							Next j
							fitCoef(0) = 0
							fitCoef(1) = 0
							LeastSqX1.polyfit(n, 2, xd, yd, fitCoef, residualWithoutNext)
							' The reading whose removal gives the smaller residual is taken to be
							' the bad one and is negated.
							If residualWithoutThis < residualWithoutNext Then
								DawnDuskC.LL(i) *= -1
							Else
								DawnDuskC.LL(i + 1) *= -1
							End If
						End If
					Next i
				Next DawnDusk
				'now see if it is rejected now
				MinLL = 2550
				' MinLL starts at 2550 as a sentinel; with no positive readings the spread is
				' 2550, so only the count test rejects such a message.
				mxLL = 0
				LocMessage(iLoc).Dawn.LLcount = 0
				For i = 0 To LocHeader.nLL - 1
					If LocMessage(iLoc).Dawn.LL(i) > 0 Then
						If MinLL > LocMessage(iLoc).Dawn.LL(i) Then MinLL = LocMessage(iLoc).Dawn.LL(i)
						If mxLL < LocMessage(iLoc).Dawn.LL(i) Then mxLL = LocMessage(iLoc).Dawn.LL(i)
						LocMessage(iLoc).Dawn.LLcount += 1
					End If
				Next
				If LocMessage(iLoc).Dawn.LLcount < 5 Then
					LocMessage(iLoc).Rejected = True
					LocMessage(iLoc).SysComments = "Rejected: Too few LL readings in Dawn (" & LocMessage(iLoc).Dawn.LLcount & ")" & vbCrLf
				End If
				' The dawn tests overwrite any earlier SysComments, and each later test appends
				' its reason.
				If Math.Abs(mxLL - MinLL) < 20 Then
					LocMessage(iLoc).Rejected = True
					LocMessage(iLoc).SysComments = LocMessage(iLoc).SysComments.Trim & "Rejected: Spread of LL in Dawn too small (" & mxLL - MinLL & ")" & vbCrLf
				End If
				If mxLL > 250 Then
					LocMessage(iLoc).Rejected = True
					LocMessage(iLoc).SysComments = LocMessage(iLoc).SysComments.Trim & "Rejected: LL readingin Dawn too high (" & mxLL & ")" & vbCrLf
				End If
				MinLL = 2550
				mxLL = 0
				LocMessage(iLoc).Dusk.LLcount = 0
				For i = 0 To LocHeader.nLL - 1
					If LocMessage(iLoc).Dusk.LL(i) > 0 Then
						If MinLL > LocMessage(iLoc).Dusk.LL(i) Then MinLL = LocMessage(iLoc).Dusk.LL(i)
						If mxLL < LocMessage(iLoc).Dusk.LL(i) Then mxLL = LocMessage(iLoc).Dusk.LL(i)
						LocMessage(iLoc).Dusk.LLcount += 1
					End If
				Next
				If LocMessage(iLoc).Dusk.LLcount < 5 Then
					LocMessage(iLoc).Rejected = True
					LocMessage(iLoc).SysComments = LocMessage(iLoc).SysComments.Trim & "Rejected: Too few LL readings in Dusk (" & LocMessage(iLoc).Dusk.LLcount & ")" & vbCrLf
				End If
				If Math.Abs(mxLL - MinLL) < 20 Then
					LocMessage(iLoc).Rejected = True
					LocMessage(iLoc).SysComments = LocMessage(iLoc).SysComments.Trim & "Rejected: Spread of LL in Dusk too small (" & mxLL - MinLL & ")" & vbCrLf
				End If
				If mxLL > 250 Then
					LocMessage(iLoc).Rejected = True
					LocMessage(iLoc).SysComments = LocMessage(iLoc).SysComments.Trim & "Rejected: LL reading in Dusk too high (" & mxLL & ")" & vbCrLf
				End If
			End If
		Next
	End Sub

	''' <summary>
	''' Rejects messages of type DawnDusk whose start hour lies more than 4 hours from the mean of
	''' up to five eligible messages from startpos, and returns True so the caller can repeat the
	''' check from startpos.
	''' </summary>
	Function DawnDuskOutlier(ByRef startpos As Short, ByRef DawnDusk As Short) As Boolean
		Dim j, i, n As Short
		Dim m1, e1, Et1, m2, e2, Et2, t, TOD, A1 As Double
		Dim OUTSIDE As Boolean

		n = 0
		e1 = 0 : Et1 = 0
		e2 = 0 : Et2 = 0
		j = startpos
		Do While j <= LocHeader.Nloc - 1
			If LocMessage(j).Rejected = False And LocMessage(j).Type = DawnDusk Then
				t = Hour(LocMessage(j).Dawn.TimeDate(0)) + Minute(LocMessage(j).Dawn.TimeDate(0)) / 60
				' A1 is the same clock time shifted 12 hours, so starts around midnight can be
				' averaged: 23.5 and 0.5 give a standard deviation of 11.5 hours unshifted but 0.5
				' shifted.
				A1 = Hour(LocMessage(j).Dawn.TimeDate(0).AddDays(1 / 2)) + Minute(LocMessage(j).Dawn.TimeDate(0).AddDays(1 / 2)) / 60
				e1 = e1 + t : e2 = e2 + t ^ 2
				Et1 = Et1 + A1 : Et2 = Et2 + A1 ^ 2
				n = n + 1
				If n >= 5 Then Exit Do
			End If
			j = j + 1
		Loop
		' With no eligible message n is 0, and the second pass finds nothing, so the result is
		' False.
		m1 = e1 / n : m2 = Et1 / n
		e1 = Math.Sqrt(e2 / n - m1 ^ 2)
		e2 = Math.Sqrt(Et2 / n - m2 ^ 2)
		i = 0
		OUTSIDE = False
		' The shifted clock is used whenever its spread is smaller, and TOD applies the same
		' half-day shift in the test below.
		If e1 > e2 Then
			m1 = m2
			e1 = e2
			TOD = 1 / 2
		Else
			TOD = 0
		End If
		j = startpos
		Do While j <= LocHeader.Nloc - 1
			If LocMessage(j).Rejected = False And LocMessage(j).Type = DawnDusk Then
				If OUTSIDE Then
					startpos = j
					DawnDuskOutlier = True
					Exit Function
				Else
					t = Hour(LocMessage(j).Dawn.TimeDate(0).AddDays(TOD)) + Minute(LocMessage(j).Dawn.TimeDate(0).AddDays(TOD)) / 60
					If t > m1 + 4 Or t < m1 - 4 Then
						LocMessage(j).Rejected = True
						LocMessage(j).SysComments = "Message rejected because start time (" & Hour(LocMessage(j).Dawn.TimeDate(0)) & ") was an outlier"
						' An outlier at startpos itself moves startpos to the next eligible
						' message before returning True; a later outlier returns True with
						' startpos unchanged.
						If j = startpos Then
							OUTSIDE = True
						Else
							DawnDuskOutlier = True
							Exit Function
						End If
					End If
					i = i + 1
					If i >= 5 Then Exit Do
				End If
			End If
			j = j + 1
		Loop
		' Reached when five messages pass or the list ends, including when only startpos was
		' rejected and no eligible message follows it.
		DawnDuskOutlier = False
	End Function

End Class
