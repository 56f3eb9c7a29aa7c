' Loads a set of location records into the message grid and moves between records, keeping several
' pieces of state in step: the LocHeader and LocMessage arrays, the current record index CLoc, and
' the flxMessage grid, where record r sits in grid row r+1. A grid row whose height is 0 counts as
' hidden, and every navigation handler skips those rows. setupForm expects LocHeader and
' LocMessage to be filled already; it rebuilds the grid, sets column widths for the data source
' and enables the menus. Navigation sets CLoc, refits the MSD graphs for latitude-processed
' records, then calls DisplayRecord and Redraw. PointInfo and ReformatLong build the text for a
' clicked point and for the longitude column.
Option Strict Off
Option Explicit On

Imports log4net
Imports System.Math
Imports System.Drawing.Drawing2D
Imports Google.KML

Partial Friend Class frmGPE
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Hides the DAP frame along with the grid, toolbar, controls, hemisphere and MSD panels that
    ''' setupForm shows, and the comment boxes, then clears the input file title.
    ''' </summary>
    Private Sub cmdCancelDAP_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancelDAP.Click
        fraDAP.Visible = False
        pnlGraph.Visible = False
        flxMessage.Visible = False
        tsAccept.Visible = False
        fraControls.Visible = False
        pnlMSDGraph.Visible = False
        fraHemisphere.Visible = False
        txtComments.Visible = False
        txtSysComments.Visible = False
        InputFileTitle = ""
    End Sub

    Private Sub cmdAcceptMessage_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAcceptMessage.Click
        'Currently manual acceptance of a message is used to recover previously deleted
        'locations.  It has no other purpose
        With Me

            Dim ThisRecord As Short

            ' Saves the starting index so the code can tell afterwards whether cmdNext moved;
            ' cmdNext leaves CLoc unchanged when no later row is visible.
            ThisRecord = CLoc
            LocMessage(CLoc).Rejected = False
            LocMessage(CLoc).UserRejected = False

            ' Only the exact manual-rejection text is cleared (spaces trimmed); any other system
            ' comment on the record is kept.
            If LocMessage(CLoc).SysComments.Trim = "Message manually rejected" Then       'was set to get beyond validate message stage
                LocMessage(CLoc).SysComments = ""
            End If

            'Hide the row
            flxMessage.RowHeight(CLoc + 1) = 0

            'Jump to the next row
            cmdNext_Click(cmdNext, New System.EventArgs())
            ' If no later visible row exists, the handler steps back to the previous visible row
            ' instead. If neither move succeeds, CLoc stays on the row just hidden.
            If ThisRecord = CLoc Then 'At the end (if succesive points were marked manually.
                cmdPrevious_Click(cmdPrevious, New System.EventArgs())
            End If

            ' Redraws even if navigation already redrew, which covers the case where neither
            ' cmdNext nor cmdPrevious found a row and so nothing has been redrawn since the flags
            ' changed.
            Redraw(False, False, 0)

        End With

    End Sub

    Public Sub setupForm()

        ' A date equal to the OLE Automation zero value counts as unset. The start date then
        ' defaults to the deployment time and the end date to the popup time.
        If LocHeader.StartDate = System.DateTime.FromOADate(0) Then
            LocHeader.StartDate = LocHeader.Deploy.TimeDate
        End If
        If LocHeader.EndDate = System.DateTime.FromOADate(0) Then
            LocHeader.EndDate = LocHeader.Popup.TimeDate
        End If

        With Me

            Dim ThisRecord As Short
            Dim j As Short

            ' Both latitude/longitude menus need all longitudes processed, plus either a
            ' calibrated latitude or an instrument that CanBeAutoCalibrated accepts.
            mnuLatLong1.Enabled = LocHeader.LongAllProcessed And (LocHeader.LatCalibrated Or CanBeAutoCalibrated(LocHeader.Instrument))
            mnuLatLongAll.Enabled = mnuLatLong1.Enabled

            ' Columns 10 to 14 and the hemisphere and MSD panels appear only for calibrated
            ' latitude; a width of 0 hides a column. Hemisphere 0, 1 and 2 select N, S and B; any
            ' other value leaves the option buttons as they were.
            If LocHeader.LatCalibrated Then
                fraHemisphere.Visible = True
                pnlMSDGraph.Visible = True
                flxMessage.ColWidth(10) = 765
                flxMessage.ColWidth(11) = 660
                flxMessage.ColWidth(12) = 945
                flxMessage.ColWidth(13) = 675
                flxMessage.ColWidth(14) = 675
                Select Case LocHeader.Hemisphere
                    Case 0
                        optHemisphereN.Checked = True
                    Case 1
                        optHemisphereS.Checked = True
                    Case 2
                        optHemisphereB.Checked = True
                End Select
            Else
                fraHemisphere.Visible = False
                pnlMSDGraph.Visible = False
                flxMessage.ColWidth(10) = 0
                flxMessage.ColWidth(11) = 0
                flxMessage.ColWidth(12) = 0
                flxMessage.ColWidth(13) = 0
                flxMessage.ColWidth(14) = 0
            End If

            ' The grid is hidden and cut back to its header row while it is rebuilt, so no old
            ' record rows remain.
            flxMessage.Visible = False
            flxMessage.Rows = 1

            ' Nloc is set to 0 only for the tsbReject_Click call, so that handler sees no records;
            ' the real count is put back right after.
            ThisRecord = LocHeader.Nloc
            LocHeader.Nloc = 0

            tsbReject_Click(Me, New System.EventArgs())
            LocHeader.Nloc = ThisRecord


            ' One row per record plus the header row. Record r is written to row r+1, the same
            ' mapping the navigation handlers use with RowHeight(ThisRecord + 1).
            flxMessage.Rows = LocHeader.Nloc + 1

            ' Stamps the header with the version of the running application.
            LocHeader.AnalysisMajor = My.Application.Info.Version.Major
            LocHeader.AnalysisMinor = My.Application.Info.Version.Minor
            LocHeader.AnalysisRevision = My.Application.Info.Version.Revision

            For ThisRecord = 0 To LocHeader.Nloc - 1
                ' A scale of 0 is treated as unset and becomes 1. The later loop ticks mnuReScale
                ' only when some scale differs from 1.
                If LocMessage(ThisRecord).Dawn.LLscale = 0 Then LocMessage(ThisRecord).Dawn.LLscale = 1
                If LocMessage(ThisRecord).Dusk.LLscale = 0 Then LocMessage(ThisRecord).Dusk.LLscale = 1

                ' EnterMessage writes into the grid's current Row, so Row must be set before each
                ' call.
                flxMessage.Row = ThisRecord + 1
                EnterMessage(ThisRecord)
            Next ThisRecord

            ' Resets the current record to the first one before tsbAccept_Click runs.
            CLoc = 0
            tsbAccept_Click(Me, New System.EventArgs())

            flxMessage.Visible = True
            tsAccept.Visible = True

            'Set column widths for LL messages
            For j = 15 To 38
                flxMessage.ColWidth(j) = 435
            Next j
            For j = 39 To 62
                flxMessage.ColWidth(j) = 435
            Next j

            'Reset colunm widhts for GPEphem message
            If LocHeader.Source = 3 Or LocHeader.Source = 4 Or LocHeader.Source = 10 Then
                'simplified 219 locations data columns
                For j = 39 To 62
                    flxMessage.ColWidth(j) = 0
                Next
                ' For sources 3, 4 and 10, columns 24 to 26 are narrowed to 10 and the matching
                ' columns 12 further on are hidden. For example, j = 24 hides column 36, so 36 to
                ' 38 are hidden.
                For j = 24 To 26
                    flxMessage.ColWidth(j) = 10
                    flxMessage.ColWidth(j + 12) = 0
                Next
            ElseIf LocHeader.Source = 20 Then
                ' For source 20, columns 48 to 50 are narrowed and 60 to 62 hidden. Both 24 to 26
                ' and 36 to 38 are narrowed but stay visible.
                For j = 48 To 50
                    flxMessage.ColWidth(j) = 10
                    flxMessage.ColWidth(j + 12) = 0

                Next
                For j = 24 To 26
                    flxMessage.ColWidth(j) = 10
                    flxMessage.ColWidth(j + 12) = 10
                Next
            End If

            ' FindMaxMinLL runs after the scales were defaulted to 1 in the loop above.
            FindMaxMinLL()
            For ThisRecord = 0 To LocHeader.Nloc - 1
                If (LocMessage(ThisRecord).Dusk.LLscale <> 1) Or (LocMessage(ThisRecord).Dawn.LLscale <> 1) Then
                    mnuReScale.Checked = True
                    Exit For
                End If
            Next ThisRecord

            prevRow = 0 'No rows are highlighed

            'Check for first ever run on this computer
            If LocHeader.ExtArgosColor.ToArgb = 0 And LocHeader.KFTrackColor.ToArgb = 0 Then InitColors()

            ' Plotting, the grid, comments, file, export and analysis menus are enabled only once
            ' a record set has been loaded here.
            pctPlot.Enabled = True
            flxMessage.Enabled = True
            txtComments.Enabled = True

            fraControls.Visible = True

            mnuFileSave.Enabled = True
            mnuFileSaveAs.Enabled = True
            mnuFileExport.Enabled = True
            mnuExportKML.Enabled = True
            mnuKalman.Enabled = True
            mnuOpenTrack.Enabled = True
            mnuExportTrackit.Enabled = True
            mnuCleanup.Enabled = True
            mnuSettings.Enabled = True
            mnuLatLon.Enabled = True
            ' The default-calibration menu depends only on the instrument, not on whether latitude
            ' is already calibrated.
            mnuDefaultCalLat.Enabled = CanBeAutoCalibrated(LocHeader.Instrument)
            tsAccept.Enabled = True

            Me.Activate()

            frmLocation.Show()

            FindGraphLimits()

            frmLocation.Refresh()

        End With
    End Sub

#Region "Form messaging"
#Region "Formats point info: of form filename number: value, day/time"

    ''' <summary>
    ''' Builds the tooltip and lblPoint text for one reading of the current record CLoc. isDusk
    ''' picks the dusk or dawn series. i &gt;= 0 picks light-level reading i, and i &lt; 0 picks
    ''' depth reading -i, so index 0 is always treated as a light level.
    ''' </summary>
    Sub PointInfo(ByRef i As Short, ByRef isDusk As Boolean)
        Dim zen, expectedLL As Single
        Dim ll As Short

        With Me

            'Needed to test whether point is marked deleted
            If isDusk Then
                zen = solarzenith(LocMessage(CLoc).Latitude, LocMessage(CLoc).Longitude, LocMessage(CLoc).Dusk.TimeDate(Abs(i)), False)
                ' Expected light level from solar zenith as ZtoLLcoef(3) +
                ' ZtoLLcoef(2)*exp(-exp((zen - ZtoLLcoef(0))*ZtoLLcoef(1))). For example, when zen
                ' equals ZtoLLcoef(0) the inner exp is 1, giving ZtoLLcoef(3) + about
                ' 0.368*ZtoLLcoef(2).
                expectedLL = LocHeader.ZtoLLcoef(3) + LocHeader.ZtoLLcoef(2) * Exp(-Exp((zen - LocHeader.ZtoLLcoef(0)) * LocHeader.ZtoLLcoef(1)))
                ' The sign of the stored light level marks its state: negative means deleted,
                ' positive means in use, and 0 shows no point text and leaves the tooltip
                ' unchanged.
                ll = LocMessage(CLoc).Dusk.LL(Abs(i))
            Else
                zen = solarzenith(LocMessage(CLoc).Latitude, LocMessage(CLoc).Longitude, LocMessage(CLoc).Dawn.TimeDate(Abs(i)), False)
                expectedLL = LocHeader.ZtoLLcoef(3) + LocHeader.ZtoLLcoef(2) * Exp(-Exp((zen - LocHeader.ZtoLLcoef(0)) * LocHeader.ZtoLLcoef(1)))
                ll = LocMessage(CLoc).Dawn.LL(Abs(i))
            End If

            ' ZenithInLimits returning 0 is taken as inside the limits; only then does the tooltip
            ' offer erase or restore, chosen by the sign of the reading.
            If ZenithInLimits(zen) = 0 Then
                Select Case ll
                    Case Is > 0
                        ToolTip1.SetToolTip(pctPlot, "Click to erase")
                    Case Is < 0
                        ToolTip1.SetToolTip(pctPlot, "Click to restore")
                End Select
            Else
                ToolTip1.SetToolTip(pctPlot, "This reading is not used in location estimate - zenith outside limits")
            End If

            If i >= 0 Then
                If ll < 0 Then
                    lblPoint.Text = "Deleted "
                Else
                    lblPoint.Text = ""
                End If
                If ll <> 0 Then
                    If isDusk Then
                        ' The error is |LL| - (expected - cloud cover). For example, LL 120,
                        ' expected 130 and cloud cover 5 give 120 - 125 = -5.0.
                        lblPoint.Text = lblPoint.Text & "Light-Level(" & i + 1 & ").  Value: " & _
                            Abs(LocMessage(CLoc).Dusk.LL(i)) & ". Time: " & _
                            Format(LocMessage(CLoc).Dusk.TimeDate(i), "dd-MMM HH:mm:ss") & _
                            ". Zenith: " & Format(zen, "0.##") & ", Error: " & _
                            Format(Abs(LocMessage(CLoc).Dusk.LL(i)) - (expectedLL - LocMessage(CLoc).Dusk.CloudCover), "0.0")
                    Else    'Not set up for Midnight DAPs
                        If LocMessage(CLoc).Midnight Then
                            lblPoint.Text = lblPoint.Text & "Light-Level(" & i + 1 & ").  Value: " & _
                            Abs(LocMessage(CLoc).Dawn.LL(i)) & ". Time: " & _
                            Format(LocMessage(CLoc).Dawn.TimeDate(i), "dd-MMM HH:mm:ss") & _
                            ". Zenith: " & Format(zen, "0.##") & ", Error: " & _
                            Format(Abs(LocMessage(CLoc).Dawn.LL(i)) - (expectedLL - LocMessage(CLoc).Dawn.CloudCover), "0.0")
                        Else
                            ' For non-midnight dawn readings the displayed time is one day
                            ' earlier: 1 is subtracted from the OLE Automation date, whose unit is
                            ' days.
                            lblPoint.Text = lblPoint.Text & "Light-Level(" & i + 1 & ").  Value: " & _
                            Abs(LocMessage(CLoc).Dawn.LL(i)) & ". Time: " & _
                            Format(System.DateTime.FromOADate(LocMessage(CLoc).Dawn.TimeDate(i).ToOADate - 1), "dd-MMM HH:mm:ss") & _
                            ". Zenith: " & Format(zen, "0.##") & ", Error: " & _
                            Format(Abs(LocMessage(CLoc).Dawn.LL(i)) - (expectedLL - LocMessage(CLoc).Dawn.CloudCover), "0.0")
                        End If
                    End If
                End If
            Else
                If ll < 0 Then
                    lblPoint.Text = "Deleted "
                Else
                    lblPoint.Text = ""
                End If
                If ll <> 0 Then
                    If isDusk Then
                        ' Depth readings are numbered from -i + 1, so i = -3 is labelled Depth(4),
                        ' matching the i + 1 numbering of light levels.
                        lblPoint.Text = lblPoint.Text & "Depth(" & -i + 1 & ").  Value: " & _
                            LocMessage(CLoc).Dusk.Depth(-i) & ". Time: " & _
                            Format(LocMessage(CLoc).Dusk.TimeDate(-i), "dd-MMM HH:mm:ss") & ""
                    Else    'Not set up for Midnight DAPs
                        If LocMessage(CLoc).Midnight Then
                            lblPoint.Text = lblPoint.Text & "Depth(" & -i + 1 & ").  Value: " & _
                            LocMessage(CLoc).Dawn.Depth(-i) & ". Time: " & _
                            Format(LocMessage(CLoc).Dawn.TimeDate(-i), "dd-MMM HH:mm:ss") & ""
                        Else
                            lblPoint.Text = lblPoint.Text & "Depth(" & -i + 1 & ").  Value: " & _
                            LocMessage(CLoc).Dawn.Depth(-i) & ". Time: " & _
                            Format(System.DateTime.FromOADate(LocMessage(CLoc).Dawn.TimeDate(-i).ToOADate - 1), "dd-MMM HH:mm:ss") & ""
                        End If
                    End If
                End If
            End If
            lblPoint.AutoSize = True

            Refresh()
        End With
    End Sub

#End Region
#End Region

#Region "Format routines to display longitude in value, East or West"
    ''' <summary>
    ''' Rewrites the longitude column header and cells and normalises the stored longitudes in place
    ''' to the convention chosen by Use360long. This covers the position, Argos, UKFSST, KFtrack and
    ''' both Trackit fields of each record, plus the deploy and popup positions.
    ''' </summary>
    Sub ReformatLong()
        Dim rowIndex As Short

        With flxMessage
            ' With only the header row there is nothing to reformat. This early return also skips
            ' the deploy and popup normalisation at the end.
            If .Rows <= 1 Then Exit Sub

            .Row = 0
            .Col = 4
            If LocHeader.Use360long Then
                .Text = "Longitude 0 to 360"
            Else
                .Text = "Longitude -180 to 180"
            End If

            For rowIndex = 0 To LocHeader.Nloc - 1

                .Row = rowIndex + 1

                ' In 0-to-360 mode, negatives get 360 added until they are non-negative; for
                ' example, -170 becomes 190. In the other mode, values above 180 lose 360; for
                ' example, 190 becomes -170. Each mode shifts values in one direction only.
                If LocHeader.Use360long Then
                    ' go through each long and ensure it's within 0 to 360
                    Do While LocMessage(rowIndex).Longitude < 0
                        LocMessage(rowIndex).Longitude = LocMessage(rowIndex).Longitude + 360
                    Loop
                    Do While LocMessage(rowIndex).Argos.Longitude < 0
                        LocMessage(rowIndex).Argos.Longitude = LocMessage(rowIndex).Argos.Longitude + 360
                    Loop
                    Do While LocMessage(rowIndex).UKFSST.Longitude < 0
                        LocMessage(rowIndex).UKFSST.Longitude = LocMessage(rowIndex).UKFSST.Longitude + 360
                    Loop
                    Do While LocMessage(rowIndex).KFtrack.Longitude < 0
                        LocMessage(rowIndex).KFtrack.Longitude = LocMessage(rowIndex).KFtrack.Longitude + 360
                    Loop
                    Do While LocMessage(rowIndex).Dawn.Trackit.Longitude < 0
                        LocMessage(rowIndex).Dawn.Trackit.Longitude = LocMessage(rowIndex).Dawn.Trackit.Longitude + 360
                    Loop
                    Do While LocMessage(rowIndex).Dusk.Trackit.Longitude < 0
                        LocMessage(rowIndex).Dusk.Trackit.Longitude = LocMessage(rowIndex).Dusk.Trackit.Longitude + 360
                    Loop
                    .Text = Format(LocMessage(rowIndex).Longitude, "##0.00")
                Else
                    ' go through each long and ensure it's within +/- 180
                    Do While LocMessage(rowIndex).Longitude > 180
                        LocMessage(rowIndex).Longitude = LocMessage(rowIndex).Longitude - 360
                    Loop
                    Do While LocMessage(rowIndex).Argos.Longitude > 180
                        LocMessage(rowIndex).Argos.Longitude = LocMessage(rowIndex).Argos.Longitude - 360
                    Loop
                    Do While LocMessage(rowIndex).UKFSST.Longitude > 180
                        LocMessage(rowIndex).UKFSST.Longitude = LocMessage(rowIndex).UKFSST.Longitude - 360
                    Loop
                    Do While LocMessage(rowIndex).KFtrack.Longitude > 180
                        LocMessage(rowIndex).KFtrack.Longitude = LocMessage(rowIndex).KFtrack.Longitude - 360
                    Loop
                    Do While LocMessage(rowIndex).Dawn.Trackit.Longitude > 180
                        LocMessage(rowIndex).Dawn.Trackit.Longitude = LocMessage(rowIndex).Dawn.Trackit.Longitude - 360
                    Loop
                    Do While LocMessage(rowIndex).Dusk.Trackit.Longitude > 180
                        LocMessage(rowIndex).Dusk.Trackit.Longitude = LocMessage(rowIndex).Dusk.Trackit.Longitude - 360
                    Loop
                End If

                ' The cell always ends with an E or W suffix. A negative value is formatted,
                ' parsed back and negated; for example, -75.456 becomes "-75.46", then 75.46,
                ' shown as "75.46W". In 0-to-360 mode the value is never negative here, so the
                ' suffix is always E.
                If LocMessage(rowIndex).Longitude < 0 Then
                    .Text = -CDbl(Format(LocMessage(rowIndex).Longitude, "##0.00")) & "W"
                Else
                    .Text = Format(LocMessage(rowIndex).Longitude, "##0.00") & "E"
                End If
            Next rowIndex
        End With

        ' Deploy and popup longitudes follow the same one-way shifts as the record longitudes.
        If LocHeader.Use360long Then
            ' If our deploy and recover longitudes are less than zero then add 360
            Do While LocHeader.Deploy.Lon < 0
                LocHeader.Deploy.Lon = LocHeader.Deploy.Lon + 360
            Loop
            Do While LocHeader.Popup.Lon < 0
                LocHeader.Popup.Lon = LocHeader.Popup.Lon + 360
            Loop
        Else
            'If our deploy and recover longtiudtes are greater than 180 then take 360
            Do While LocHeader.Deploy.Lon > 180
                LocHeader.Deploy.Lon = LocHeader.Deploy.Lon - 360
            Loop
            Do While LocHeader.Popup.Lon > 180
                LocHeader.Popup.Lon = LocHeader.Popup.Lon - 360
            Loop
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Makes the first record with a visible grid row current. If every row is hidden, CLoc and the
    ''' display stay unchanged.
    ''' </summary>
    Private Sub cmdFirst_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdFirst.Click
        Dim ThisRecord As Short

        With Me

            For ThisRecord = 0 To LocHeader.Nloc - 1
                If flxMessage.RowHeight(ThisRecord + 1) <> 0 Then

                    CLoc = ThisRecord

                    ' For latitude-processed records the MSD graphs are reset to the DD fits
                    ' before the record is shown; cmdLast, cmdNext and cmdPrevious do the same.
                    If LocMessage(CLoc).LatProcessed Then
                        'Reset so that MSD graphs have only DD fits.
                        calcLatMSDfromDDfits()
                    End If

                    DisplayRecord(False)
                    Redraw(False, True, 0)

                    Exit For
                End If
            Next ThisRecord

        End With

    End Sub

    ''' <summary>
    ''' Scans backwards from the last record for the last visible row; if there is none, nothing
    ''' changes.
    ''' </summary>
    Private Sub cmdLast_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdLast.Click
        Dim ThisRecord As Short

        With Me
            For ThisRecord = LocHeader.Nloc - 1 To 0 Step -1
                If flxMessage.RowHeight(ThisRecord + 1) <> 0 Then

                    CLoc = ThisRecord
                    If LocMessage(CLoc).LatProcessed Then
                        'Reset so that MSD graphs have only DD fits.
                        calcLatMSDfromDDfits()
                    End If
                    DisplayRecord(False)
                    Redraw(False, True, 0)
                    Exit For
                End If
            Next ThisRecord

        End With
    End Sub

    Private Sub cmdNext_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNext.Click

        Dim ThisRecord As Short

        ' Does nothing at the last record. If no later row is visible, CLoc is left unchanged,
        ' which cmdAcceptMessage_Click relies on to detect the end.
        If CLoc = LocHeader.Nloc - 1 Then Exit Sub
        For ThisRecord = CLoc + 1 To LocHeader.Nloc - 1
            If flxMessage.RowHeight(ThisRecord + 1) <> 0 Then

                CLoc = ThisRecord
                If LocMessage(CLoc).LatProcessed Then
                    'Reset so that MSD graphs have only DD fits.
                    calcLatMSDfromDDfits()
                End If
                DisplayRecord(False)
                Redraw(False, True, 0)
                Exit For
            End If
        Next ThisRecord


    End Sub

    Private Sub cmdPrevious_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPrevious.Click

        Dim ThisRecord As Short

        ' Does nothing at record 0. If no earlier row is visible, CLoc is left unchanged.
        If CLoc = 0 Then Exit Sub
        For ThisRecord = CLoc - 1 To 0 Step -1
            If flxMessage.RowHeight(ThisRecord + 1) <> 0 Then

                CLoc = ThisRecord
                If LocMessage(CLoc).LatProcessed Then
                    'Reset so that MSD graphs have only DD fits.
                    calcLatMSDfromDDfits()
                End If
                DisplayRecord(False)
                Redraw(False, True, 0)

                Exit For
            End If
        Next ThisRecord


    End Sub

End Class
