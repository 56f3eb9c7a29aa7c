' Handles dropped files, fills rows of the message grid from LocMessage records, picks a best
' latitude from per-step scan arrays, and sets the plot limits of frmLocation. FileDrop reads a
' dropped file's title line and sends the file either to this form's loaders or to
' frmLocation.FileDrop with a format code. FindBestLatitude reads LatNs, LatMSD, LatLon and
' LatOffsets, which are indexed by twice the latitude plus 160. It stores its results in
' LocMessage(CLoc), writes them into grid row CLoc + 1 and sets Dirty. FindGraphLimits scans every
' LocMessage record and the header's deploy and pop-up positions to set frmLocation's date,
' latitude and longitude axes, and PlotMidnight draws a labelled time marker on gPlot.
Option Strict Off
Option Explicit On
Imports MathLibX
Imports System.Runtime.InteropServices
Imports System.IO
Imports Google.KML
Imports MathLibX.Raw
Partial Friend Class frmGPE
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Identifies the dropped file by the columns in its title line and by its name, then loads it.
    ''' The tests run in order and the first match wins: the DAP column set, then the .wcg2
    ''' extension, then three location layouts, which are only reached once a track file is open.
    ''' </summary>
    Public Sub FileDrop(ByRef f As String)
        Dim TitleLine As String

        Me.BringToFront() 'gt focus away from other forms
        Me.Refresh()
        'First we need to clear the current flex window.
        If tsAccept.Visible Then
            tsbAccept_Click(Me, New System.EventArgs())
        End If

        System.Windows.Forms.Application.DoEvents()

        ' File number 5 is open only long enough to read the title line. The loaders get only a
        ' number, so DroppedFile is set before each loader call.
        FileOpen(5, f, OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
        'First we run a check on the file to see what type it is:

        TitleLine = GetTitle(5)
        FileClose(5)

        ' The >= 0 tests treat a negative findCol result as a missing column. A DAP file needs
        ' every column listed here, and its date may come as one Date column or as separate Day
        ' and Time columns.
        If (findCol(TitleLine, "Index") >= 0) And (findCol(TitleLine, "DeployID") >= 0) And (findCol(TitleLine, "Ptt") >= 0) And (findCol(TitleLine, "Instr") >= 0) And ((findCol(TitleLine, "Date") >= 0) Or ((findCol(TitleLine, "Day") >= 0) And (findCol(TitleLine, "Time") >= 0))) And (findCol(TitleLine, "Time Offset") >= 0) And (findCol(TitleLine, "Count") >= 0) And (findCol(TitleLine, "SSTTime") >= 0) And (findCol(TitleLine, "SSTDepth") >= 0) And (findCol(TitleLine, "SSTTemp") >= 0) And (findCol(TitleLine, "Type") >= 0) And (findCol(TitleLine, "Delta") >= 0) And (findCol(TitleLine, "MinDepth") >= 0) And (findCol(TitleLine, "MaxDepth") >= 0) And (findCol(TitleLine, "AttenShallow") >= 0) And (findCol(TitleLine, "AttenDeep") >= 0) And (findCol(TitleLine, "TravelMetric") >= 0) And (findCol(TitleLine, "FoundPrevious") >= 0) And (findCol(TitleLine, "LL0") >= 0) And (findCol(TitleLine, "Depth0") >= 0) And (findCol(TitleLine, "K") >= 0) Then

            DroppedFile = f
            FileLoadDAP(2)


        ElseIf Strings.Right(LCase(f), 5) = ".wcg2" Then 'This is our trip file:
            DroppedFile = f
            FileLoadWCG2(1)


        ElseIf InputFileTitle = "" Then
            MsgBox("Inappropriate file to drop before opening a track file: " + f)

        ElseIf (findCol(TitleLine, "DeployID") >= 0) And (findCol(TitleLine, "Latitude") >= 0) And (findCol(TitleLine, "Date") >= 0) And (findCol(TitleLine, "LocationQuality") >= 0) And (findCol(TitleLine, "Longitude") >= 0) Then 'This is a location file:
            frmLocation.BringToFront() 'gt focus away from other forms
            frmLocation.FileDrop(f, 0)
            frmLocation.Activate()

        ElseIf (findCol(TitleLine, "Date") >= 0) And (findCol(TitleLine, "MostProbTrackLatitude") >= 0) And (findCol(TitleLine, "MostProbTrackLongitude") >= 0) Then 'This is a location file:
            frmLocation.BringToFront() 'gt focus away from other forms
            frmLocation.FileDrop(f, 1)
            frmLocation.Activate()
        ElseIf (findCol(TitleLine, "datetime") >= 0) And (findCol(TitleLine, "mptlat") >= 0) And (findCol(TitleLine, "mptlon") >= 0) And (findCol(TitleLine, "varlat") >= 0) And (findCol(TitleLine, "varlon") >= 0) Then 'This is a location file:
            frmLocation.BringToFront() 'gt focus away from other forms
            frmLocation.FileDrop(f, 2)
            frmLocation.Activate()
        Else
            MsgBox("Inappropriate file to drop: " + f)
        End If
    End Sub

    ''' <summary>
    ''' Writes message j into whichever flxMessage row is current, so the caller must set Row first.
    ''' Every cell the method owns is either filled or blanked, so no value is left over from an
    ''' earlier message in the same row.
    ''' </summary>
    Public Sub EnterMessage(ByRef j As Short)

        Dim i As Short
        Dim tstring As String
        Dim FG As AxMSFlexGridLib.AxMSFlexGrid
        Dim R As Short

        FG = flxMessage
        R = FG.Row
        FG.set_TextMatrix(R, 0, LocMessage(j).Record)

        ' A message with a positive Argos quality gets a bold first cell. The cell is also
        ' coloured yellow if the record matches the Index of any of the four LatCal entries.
        If LocMessage(j).Argos.Quality > 0 Then
            FG.Col = 0
            FG.CellFontBold = True
            For i = 0 To 3
                If LatCal.entries(i).Index = LocMessage(j).Record Then
                    FG.CellBackColor = Color.Yellow
                End If
            Next i
        End If

        ' Rejected messages show the dusk time; all others show MidSomething.
        If LocMessage(j).Rejected Then  'It is rejected and we must use dusk as a time
            FG.set_TextMatrix(R, 1, Format(LocMessage(j).Dusk.TimeDate(0), "dd-MMM-yy"))
            FG.set_TextMatrix(R, 2, Format(LocMessage(j).Dusk.TimeDate(0), "HH:mm:ss"))
        Else
            FG.set_TextMatrix(R, 1, Format(LocMessage(j).MidSomething, "dd-MMM-yy"))
            FG.set_TextMatrix(R, 2, Format(LocMessage(j).MidSomething, "HH:mm:ss"))
        End If
        ' Column 3 reads "day" unless Midnight is set.
        FG.set_TextMatrix(R, 3, "day")
        If LocMessage(j).Midnight Then FG.set_TextMatrix(R, 3, "night")

        FG.set_TextMatrix(R, 5, Format(LocMessage(j).Dusk.Repeats, "") & " | " & Format(LocMessage(j).Dawn.Repeats, ""))
        ' Longitude is shown as a magnitude with a hemisphere letter. For example, -12.5 becomes
        ' "12.50W" and 12.5 becomes "12.50E".
        If LocMessage(j).Longitude < 0 Then
            tstring = Format(-LocMessage(j).Longitude, "##0.00") & "W"
        Else
            tstring = Format(LocMessage(j).Longitude, "##0.00") & "E"
        End If
        FG.set_TextMatrix(R, 4, tstring)

        FG.set_TextMatrix(R, 8, Format(LocMessage(j).Dusk.LLscale, "0.00") & " | " & Format(LocMessage(j).Dawn.LLscale, "0.00"))
        FG.set_TextMatrix(R, 9, LocMessage(j).LatLLCount)
        FG.set_TextMatrix(R, 6, LocMessage(j).LatOffset)

        FG.set_TextMatrix(R, 7, Format(LocMessage(j).Dusk.CloudCover, "") & " | " & Format(LocMessage(j).Dawn.CloudCover, ""))

        ' Latitude columns 10 to 14 are filled only after FindBestLatitude has marked the message
        ' as processed; otherwise they are blanked.
        If LocMessage(j).LatProcessed Then
            Dim tfloat As Single
            tfloat = LocMessage(j).Latitude
            If tfloat >= 0 Then
                FG.set_TextMatrix(R, 10, tfloat & "N")
            Else
                FG.set_TextMatrix(R, 10, -tfloat & "S")
            End If
            FG.set_TextMatrix(R, 11, Format(LocMessage(j).LatMSD, "0.00"))
            FG.set_TextMatrix(R, 12, Format(LocMessage(j).LatUncertainty, "0"))
            FG.set_TextMatrix(R, 13, LocMessage(j).LatSouth)
            FG.set_TextMatrix(R, 14, LocMessage(j).LatNorth)
        Else
            FG.set_TextMatrix(R, 10, "")
            FG.set_TextMatrix(R, 11, "")
            FG.set_TextMatrix(R, 12, "")
            FG.set_TextMatrix(R, 13, "")
            FG.set_TextMatrix(R, 14, "")
        End If
        ' Dusk values go in column 15 onward and their depths in column 39 onward; dawn uses the
        ' same columns plus 12. The two blocks stay apart only while nLL is at most 12. A zero
        ' value leaves both cells blank, and the absolute value is shown because the sign is used
        ' for greying below.
        For i = 0 To LocHeader.nLL - 1
            If LocMessage(j).Dusk.LL(i) <> 0 Then
                FG.set_TextMatrix(R, 15 + i, Math.Abs(LocMessage(j).Dusk.LL(i)))
                FG.set_TextMatrix(R, 39 + i, LocMessage(j).Dusk.Depth(i))
            Else
                FG.set_TextMatrix(R, 15 + i, "")
                FG.set_TextMatrix(R, 39 + i, "")
            End If
            If LocMessage(j).Dawn.LL(i) <> 0 Then
                FG.set_TextMatrix(R, 15 + i + 12, Math.Abs(LocMessage(j).Dawn.LL(i)))
                FG.set_TextMatrix(R, 39 + i + 12, LocMessage(j).Dawn.Depth(i))
            Else
                FG.set_TextMatrix(R, 15 + i + 12, "")
                FG.set_TextMatrix(R, 39 + i + 12, "")
            End If
        Next i

        ' For 12 steps the columns run from 15 to 38 for values and from 39 to 62 for depths, so
        ' 15..62 covers all four blocks before the black colour is set.
        FG.Col = 15
        FG.ColSel = 62

        FG.CellForeColor = Color.Black
        For i = 0 To LocHeader.nLL - 1
            ' A negative entry is shown by its magnitude, with its value and depth cells greyed.
            If LocMessage(j).Dusk.LL(i) < 0 Then
                FG.Col = 15 + i
                FG.CellForeColor = System.Drawing.SystemColors.GrayText
                FG.Col = 39 + i
                FG.CellForeColor = System.Drawing.SystemColors.GrayText
            End If
            If LocMessage(j).Dawn.LL(i) < 0 Then
                FG.Col = 15 + i + 12
                FG.CellForeColor = System.Drawing.SystemColors.GrayText
                FG.Col = 39 + i + 12
                FG.CellForeColor = System.Drawing.SystemColors.GrayText
            End If
        Next i
        FG = Nothing
    End Sub

    ''' <summary>
    ''' Searches latitude in half-degree steps: j is twice the latitude, and j + 160 maps -160..160
    ''' to array slots 0..320. The chosen step has the lowest LatMSD among the steps whose LatNs
    ''' count is positive.
    ''' </summary>
    Public Sub FindBestLatitude()

        Dim j As Short
        Dim tmin As Short
        Dim tmax As Short
        Dim bestLatitude As Single
        Dim bestMSD As Single

        ' A fraHemisphere.Tag of 0 raises the lower limit to -5 degrees and a Tag of 1 lowers the
        ' upper limit to 5 degrees; any other value searches -80..80.
        tmin = -160 'In twice latitude
        If CDbl(fraHemisphere.Tag) = 0 Then tmin = -10
        tmax = 160 'In twice latitude
        If CDbl(fraHemisphere.Tag) = 1 Then tmax = 10

        Do
            bestMSD = 99999.0# 'largest value of error
            bestLatitude = tmin / 2 'In latitude
            For j = tmin To tmax
                If (LatNs(j + 160).Best > 0) Then
                    ' The strict comparison keeps the southernmost step when two steps have equal
                    ' LatMSD.
                    If LatMSD(j + 160).Best < bestMSD Then
                        bestMSD = LatMSD(j + 160).Best
                        bestLatitude = j / 2
                    End If
                End If
            Next j

            ' A hemisphere tag of 0 limits the search to -5..80 degrees and 1 to -80..5. If the
            ' best falls on 5 or -5, the search is repeated once over the full range. The second
            ' pass always exits because both limits are then full. If no step has a positive
            ' count, bestLatitude stays at tmin / 2.
            If (bestLatitude <> 5 And bestLatitude <> -5) Or (tmin = -160 And tmax = 160) Then Exit Do
            tmin = -160 : tmax = 160
        Loop

        flxMessage.set_TextMatrix(CLoc + 1, 13, "")
        flxMessage.set_TextMatrix(CLoc + 1, 14, "")

        'We now compute south limit of the track in latitude degrees:
        bestMSD = LatMSD(bestLatitude * 2 + 160).Best  'Min Mean Square distance
        LocMessage(CLoc).LatSouth = -80
        tmin = bestLatitude * 2
        Do While tmin >= -160
            If LatMSD(tmin + 160).Best > bestMSD * 2 Or LatNs(tmin + 160).Best <= 0 Then
                ' If the stopping step is empty (LatMSD of 9999 or no count), the limit moves back
                ' one step toward the best.
                If LatMSD(tmin + 160).Best = 9999 Or LatNs(tmin + 160).Best <= 0 Then
                    tmin = tmin + 1
                End If
                LocMessage(CLoc).LatSouth = tmin / 2
                Exit Do
            End If
            tmin = tmin - 1
        Loop


        flxMessage.set_TextMatrix(CLoc + 1, 13, LocMessage(CLoc).LatSouth)
        'We now compute north limit of the track in latitude degrees:
        LocMessage(CLoc).LatNorth = 80
        tmin = bestLatitude * 2
        Do While tmin <= 160
            If LatMSD(tmin + 160).Best > bestMSD * 2 Or LatNs(tmin + 160).Best <= 0 Then
                If (LatMSD(tmin + 160).Best = 9999 Or LatNs(tmin + 160).Best <= 0) And tmin > 0 Then
                    tmin = tmin - 1
                End If
                LocMessage(CLoc).LatNorth = tmin / 2
                Exit Do
            End If
            tmin = tmin + 1
        Loop
        flxMessage.set_TextMatrix(CLoc + 1, 14, LocMessage(CLoc).LatNorth)

        Dim tstring As String
        If bestLatitude >= 0 Then
            flxMessage.set_TextMatrix(CLoc + 1, 10, CStr(System.Math.Abs(bestLatitude)) + "N")
        Else
            flxMessage.set_TextMatrix(CLoc + 1, 10, CStr(System.Math.Abs(bestLatitude)) + "S")
        End If
        flxMessage.set_TextMatrix(CLoc + 1, 11, Format(LatMSD(bestLatitude * 2 + 160).Best, "0.00"))
        LocMessage(CLoc).Latitude = bestLatitude
        LocMessage(CLoc).LatMSD = LatMSD(bestLatitude * 2 + 160).Best
        ' Longitude is taken from LatLon at the same step as the chosen latitude.
        LocMessage(CLoc).Longitude = LatLon(bestLatitude * 2 + 160).Best

        ' Negative longitudes get "W"; positive ones get "E", or no letter when Use360long is set.
        If LocMessage(CLoc).Longitude < 0 Then
            tstring = Format(-LocMessage(CLoc).Longitude, "##0.00") & "W"
        ElseIf LocHeader.Use360long Then
            tstring = Format(LocMessage(CLoc).Longitude, "##0.00")
        Else
            tstring = Format(LocMessage(CLoc).Longitude, "##0.00") & "E"
        End If

        flxMessage.set_TextMatrix(CLoc + 1, 4, tstring)

        ' Example: a LatMSD of 0.5 with limits of 30 and 40 gives 0.5 * 10 = 5.
        LocMessage(CLoc).LatUncertainty = LocMessage(CLoc).LatMSD * (LocMessage(CLoc).LatNorth - LocMessage(CLoc).LatSouth) 'Integrated dist between MSpoint curve and 1 (2^2); remember LatMSD is Distance^2
        flxMessage.set_TextMatrix(CLoc + 1, 12, Format(LocMessage(CLoc).LatUncertainty, "0")) 'Integrated dist between MSpoint curve and 1 (2^2)

        LocMessage(CLoc).LatLLCount = LatNs(bestLatitude * 2 + 160).Best
        ' An offset whose magnitude is 32760.1 or more is not copied: it is reset to 0 in
        ' LatOffsets, and CloudCover keeps its earlier value.
        If System.Math.Abs(LatOffsets(bestLatitude * 2 + 160).Dawn) < 32760.1 Then LocMessage(CLoc).Dawn.CloudCover = LatOffsets(bestLatitude * 2 + 160).Dawn Else LatOffsets(bestLatitude * 2 + 160).Dawn = 0
        If System.Math.Abs(LatOffsets(bestLatitude * 2 + 160).Dusk) < 32760.1 Then LocMessage(CLoc).Dusk.CloudCover = LatOffsets(bestLatitude * 2 + 160).Dusk Else LatOffsets(bestLatitude * 2 + 160).Dusk = 0

        LocMessage(CLoc).LatOffset = 0
        LocMessage(CLoc).LatProcessed = True

        flxMessage.set_TextMatrix(CLoc + 1, 6, LocMessage(CLoc).LatOffset)
        flxMessage.set_TextMatrix(CLoc + 1, 7, LocMessage(CLoc).Dusk.CloudCover & " | " & LocMessage(CLoc).Dawn.CloudCover)
        ' Dirty is set because the LocMessage record was changed.
        Dirty = True
    End Sub


    ''' <summary>
    ''' Finds the time range and the latitude and longitude bounds of the displayable data, then
    ''' pushes them to frmLocation's axes.
    ''' </summary>
    Public Sub FindGraphLimits()
        Dim i As Short
        Dim startTime As Date
        Dim endTime As Date

        Dim latExists As Boolean
        Dim lonExists As Boolean

        Dim min_longitude As Single
        Dim max_longitude As Single
        Dim min_latitude As Single
        Dim max_latitude As Single

        'New routine to find dates, N,S, E,W limits in the tracking file.
        'First, find time range.

        min_latitude = 100
        ' The starting values lie outside any valid coordinate, so a bound still at its start
        ' value shows that nothing contributed to it.
        max_latitude = -100
        min_longitude = 360
        max_longitude = -360

        latExists = False
        lonExists = False


        ' The time range starts from the header's start date and pop-up time and can only widen.
        startTime = LocHeader.StartDate
        endTime = LocHeader.Popup.TimeDate

        For i = 0 To LocHeader.Nloc - 1

            ' Only accepted messages with a set MidSomething count, and user-rejected ones count
            ' only when UserRejectedDisplayed is set. They are padded by 0.5 degrees of longitude
            ' and 2 degrees of latitude, so a latitude of 40 gives 38..42.
            If Not LocMessage(i).Rejected And LocMessage(i).MidSomething.ToOADate <> 0 _
            And (LocHeader.UserRejectedDisplayed Or Not LocMessage(i).UserRejected) Then
                If min_longitude > LocMessage(i).Longitude - 0.5 Then min_longitude = LocMessage(i).Longitude - 0.5
                If max_longitude < LocMessage(i).Longitude + 0.5 Then max_longitude = LocMessage(i).Longitude + 0.5
                lonExists = True
                If LocMessage(i).LatProcessed Then
                    If min_latitude > LocMessage(i).Latitude - 2 Then min_latitude = LocMessage(i).Latitude - 2
                    If max_latitude < LocMessage(i).Latitude + 2 Then max_latitude = LocMessage(i).Latitude + 2
                    latExists = True
                End If
                If startTime > LocMessage(i).MidSomething Then
                    startTime = LocMessage(i).MidSomething
                End If
                If endTime < LocMessage(i).MidSomething Then
                    endTime = LocMessage(i).MidSomething
                End If
            End If

            ' Argos fixes widen the bounds without padding, even for rejected messages, but they
            ' leave the time range and the exists flags alone.
            If LocMessage(i).Argos.Quality > 0 Then
                If min_longitude > LocMessage(i).Argos.Longitude Then min_longitude = LocMessage(i).Argos.Longitude
                If max_longitude < LocMessage(i).Argos.Longitude Then max_longitude = LocMessage(i).Argos.Longitude
                If min_latitude > LocMessage(i).Argos.Latitude Then min_latitude = LocMessage(i).Argos.Latitude
                If max_latitude < LocMessage(i).Argos.Latitude Then max_latitude = LocMessage(i).Argos.Latitude
            End If

        Next i

        ' Header positions with a latitude magnitude of 90 or more are skipped.
        If System.Math.Abs(LocHeader.Deploy.Lat) < 90 Then 'Deployment location
            If min_longitude > LocHeader.Deploy.Lon Then min_longitude = LocHeader.Deploy.Lon
            If max_longitude < LocHeader.Deploy.Lon Then max_longitude = LocHeader.Deploy.Lon
            If min_latitude > LocHeader.Deploy.Lat Then min_latitude = LocHeader.Deploy.Lat
            If max_latitude < LocHeader.Deploy.Lat Then max_latitude = LocHeader.Deploy.Lat
        End If

        If System.Math.Abs(LocHeader.Popup.Lat) < 90 Then 'Pop-up location
            If min_longitude > LocHeader.Popup.Lon Then min_longitude = LocHeader.Popup.Lon
            If max_longitude < LocHeader.Popup.Lon Then max_longitude = LocHeader.Popup.Lon
            If min_latitude > LocHeader.Popup.Lat Then min_latitude = LocHeader.Popup.Lat
            If max_latitude < LocHeader.Popup.Lat Then max_latitude = LocHeader.Popup.Lat
        End If

        ' If no latitude contributed, the whole globe is shown. If only Argos fixes or header
        ' positions contributed, 30 degrees of padding is added and the result is clamped. For
        ' example, a lone deployment at 70 gives 40..90.
        If min_latitude = 100 Then
            min_latitude = -90
            max_latitude = 90
        ElseIf Not latExists Then
            min_latitude = min_latitude - 30
            If min_latitude < -90 Then min_latitude = -90
            max_latitude = max_latitude + 30
            If max_latitude > 90 Then max_latitude = 90
        End If

        ' Longitude follows the same rule, clamped to 0..360 when Use360long is set and to
        ' -180..180 otherwise.
        If min_longitude = 360 Then
            If LocHeader.Use360long Then
                min_longitude = 0
                max_longitude = 360
            Else
                min_longitude = -180
                max_longitude = 180
            End If
        ElseIf Not lonExists Then
            min_longitude = min_longitude - 30
            If LocHeader.Use360long And min_longitude < 0 Then
                min_longitude = 0
            ElseIf Not LocHeader.Use360long And min_longitude < -180 Then
                min_longitude = -180
            End If
            max_longitude = max_longitude + 30
            If LocHeader.Use360long And max_longitude > 360 Then
                max_longitude = 360
            ElseIf Not LocHeader.Use360long And max_longitude > 180 Then
                max_longitude = 180
            End If
        End If

        ' Errors from the frmLocation calls are ignored, so each remaining call still runs. The
        ' date, latitude and longitude limits are all set before RescaleAxes.
        On Error Resume Next
        frmLocation.Show()
        frmLocation.DateLimits(startTime, endTime)
        frmLocation.LatLimits(min_latitude, max_latitude)
        frmLocation.LongLimits(min_longitude, max_longitude)
        frmLocation.RescaleAxes()
    End Sub

    ''' <summary>
    ''' Draws a black vertical line at time t from 0 to 245 on gPlot and prints a label at height
    ''' 245. M chooses "Midnight"; otherwise the label says dawn and dusk are swapped.
    ''' </summary>
    Public Sub PlotMidnight(ByVal t As Date, ByVal M As Boolean)
        Dim tstring As String

        gPlot.Line(t, 0.0#, t, 245.0#, Pens.Black)
        tstring = "Midday (dawn & dusk swapped)"
        If M Then tstring = "Midnight"
        gPlot.gPrint(tstring, t, 245, New Font("Arial", 8), Brushes.Black, True, False)
    End Sub

End Class
