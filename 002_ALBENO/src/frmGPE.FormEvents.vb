' Drives the main window of a light-based position estimator: it builds the message grid and
' graphs on load, handles the command line and the licence gate on the first activation, and turns
' keys, grid clicks and filter runs into changes to the shared LocMessage array and LocHeader.
' CLoc is the index of the current message, and its grid row is always CLoc + 1 because row 0
' holds the headings. Load must run before Activated and Resize, because Resize returns early
' until Activated sets Me.Tag. flxMessage.Tag carries the mouse button from MouseDown to the Click
' handler.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.Win32
Imports System.IO
Imports Microsoft.VisualBasic.Compatibility

Partial Friend Class frmGPE
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Sets the latitude MSD and uncertainty cut-offs to the 90th percentile of the messages still
    ''' in play, then re-marks every non-rejected message against those cut-offs and the cloud-cover
    ''' limit. With StoredLimits (the filter dialog's OK) the cut-offs already in LocHeader.Filter
    ''' are applied as they are.
    ''' </summary>
    Sub LocationFilter(Optional ByVal StoredLimits As Boolean = False)

        'selects filter parameters
        'filter is based on latitude MSD, & latitude uncertainty and cloud cover difference

        Dim LatMSD(LocHeader.Nloc) As Single
        ' Both arrays have Nloc + 1 slots, so there is always room for every message before they
        ' are trimmed to the nInPlay entries actually used.
        Dim LatU(LocHeader.Nloc) As Single
        Dim I As Short
        Dim nInPlay As Short

        If StoredLimits Then GoTo ApplyLimits
        nInPlay = 0
        For I = 0 To LocHeader.Nloc - 1
            ' Messages with a LatMSD of 9999 or more are left out of the percentile, so they
            ' cannot push the cut-off upward.
            If Not LocMessage(I).Rejected And LocMessage(I).LatMSD < 9999 Then
                LatMSD(nInPlay) = LocMessage(I).LatMSD
                LatU(nInPlay) = LocMessage(I).LatUncertainty
                nInPlay = nInPlay + 1
            End If
        Next I
        ' With nInPlay = 0 this gives empty arrays, and the guards below leave both limits
        ' unchanged.
        ReDim Preserve LatMSD(nInPlay - 1)
        ReDim Preserve LatU(nInPlay - 1)
        Array.Sort(LatMSD)
        ' nInPlay * 0.9 is rounded to an integer index with banker's rounding, e.g. nInPlay = 20
        ' gives index 18 and nInPlay = 15 gives 13.5, which rounds to 14; with fewer than 5 values
        ' it is the last one.
        ' With no value at all the limits stay as they are.
        If nInPlay > 0 Then LocHeader.Filter.MaxLatMSD = LatMSD(Math.Min(CInt(nInPlay * 0.9), nInPlay - 1))
        Array.Sort(LatU)
        If nInPlay > 0 Then LocHeader.Filter.MaxLatU = LatU(Math.Min(CInt(nInPlay * 0.9), nInPlay - 1))
        Erase LatMSD
        Erase LatU


ApplyLimits:
        'rejects locations based on filter parameters
        For I = 0 To LocHeader.Nloc - 1
            If Not LocMessage(I).Rejected Then
                LocMessage(I).Comments = ""

                'reject location if MSD > Cut value
                If LocMessage(I).LatMSD >= LocHeader.Filter.MaxLatMSD Then
                    LocMessage(I).Comments = "Location rejected because LatMSD > " & CStr(LocHeader.Filter.MaxLatMSD) & vbCrLf
                    LocMessage(I).UserRejected = True
                End If

                'reject location if U > Ucut
                If LocMessage(I).LatUncertainty >= LocHeader.Filter.MaxLatU Then
                    LocMessage(I).Comments = LocMessage(I).Comments & "Location rejected because LatUncertainty > " & CStr(LocHeader.Filter.MaxLatU) & vbCrLf
                    LocMessage(I).UserRejected = True
                End If

                'reject location if cloud cover difference > MaxDeltaCC (lower is better)
                If Math.Abs(LocMessage(I).Dawn.CloudCover - LocMessage(I).Dusk.CloudCover) >= LocHeader.Filter.MaxDeltaCC Then
                    LocMessage(I).Comments = LocMessage(I).Comments & "Location rejected cloud cover difference between dawn & dusk > " & CStr(LocHeader.Filter.MaxDeltaCC) & vbCrLf
                    LocMessage(I).UserRejected = True
                End If
                ' A message that fails none of the three tests is un-rejected, which undoes an
                ' earlier filter run; a message the user rejected by hand stays rejected.
                If LocMessage(I).Comments = "" And LocMessage(I).SysComments.Trim <> "Message manually rejected" Then LocMessage(I).UserRejected = False
            End If
        Next I
        ' AcceptReject acts on the new flags, and then the axes button's handler refits the plot
        ' limits and redraws.
        AcceptReject()
        cmdUpdateAxes.PerformClick()

        ' Flags the loaded data as changed since it was last saved.
        Dirty = True

    End Sub

    Private Sub cboIDs_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboIDs.SelectedIndexChanged

        Dim p As String

        p = cboIDs.Text
        ' Keeps the text before " msg", so an entry whose text begins "ABC msg" yields "ABC".
        p = Microsoft.VisualBasic.Left(p, InStr(p, " msg") - 1)
        ' The title is padded to 36 spaces and then overwritten from the left. The Mid statement
        ' never changes the string's length, so an ID longer than 36 characters is cut to 36.
        LocHeader.Title = Space(36)
        Mid(LocHeader.Title, 1, Len(p)) = p

        ' Keeps the idcnt entry for the chosen ID on the combo box, where other code can read it.
        cboIDs.Tag = idcnt(cboIDs.SelectedIndex)


    End Sub

    Public Sub cmdRedo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRedo.Click
        If LocHeader.Nloc = 0 Then Exit Sub
        ' A row height of 0 marks a hidden, rejected message. The code steps back and, if that row
        ' is also hidden, steps forward, so the redisplay lands on a visible message.
        If flxMessage.get_RowHeight(CLoc + 1) = 0 Then
            cmdPrevious.PerformClick()
            If flxMessage.get_RowHeight(CLoc + 1) = 0 Then cmdNext.PerformClick()
        End If
        ' The latitude MSD is recomputed only for messages whose latitude has already been
        ' processed.
        If LocMessage(CLoc).LatProcessed Then calcLatMSDfromDDfits()
        Call DisplayRecord(False)
        Call Redraw(False, True)

    End Sub

    Public Sub cmdRejectMessage_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRejectMessage.Click
        Dim CurLoc As Short

        CurLoc = CLoc
        ' A message with no system comment becomes user-rejected and gets this exact label, which
        ' LocationFilter checks so that a later filter run never un-rejects it. A message that
        ' already has a system comment is marked Rejected instead.
        If LocMessage(CLoc).SysComments = "" Then
            LocMessage(CLoc).UserRejected = True
            LocMessage(CLoc).SysComments = "Message manually rejected"
        Else
            LocMessage(CLoc).Rejected = True
        End If
        ' Hiding the row is what the navigation and redo code test to skip rejected messages.
        Me.flxMessage.set_RowHeight(CLoc + 1, 0)
        Call cmdNext_Click(cmdNext, New System.EventArgs())
        ' If moving next left CLoc unchanged, as at the last message, the selection moves back to
        ' the previous message instead.
        If CurLoc = CLoc Then Call cmdPrevious_Click(cmdPrevious, New System.EventArgs())
        ' The lat/long range is recomputed without the rejected message before the redraw.
        FindMaxMinLL()
        Call Redraw(False, False)

    End Sub

    Private Sub cmdUpdateAxes_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdUpdateAxes.Click

        ' Restores the button caption, which other code may have changed to prompt for an update.
        cmdUpdateAxes.Text = "Update Plot Axes"
        Call FindGraphLimits()
        Call Redraw(False, False, 0)
        frmLocation.BringToFront()

    End Sub

    Private Sub flxMessage_ClickEvent(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles flxMessage.ClickEvent

        Dim L As Short
        Dim rw, cl As Short

        ' Row 0 holds the headings, and clicks there are ignored.
        If flxMessage.MouseRow < 1 Then Exit Sub
        rw = flxMessage.MouseRow - 1
        flxMessage.Row = rw + 1

        ' Tag holds the button number stored by MouseDown. A right click (2) on another row, or
        ' any click on the current row, falls through to the data-point branch instead of changing
        ' the selection.
        If CLoc <> rw And flxMessage.Tag <> "2" Then 'if clicking on another row with button other than the right, make it the current line
            CLoc = rw
            If LocMessage(CLoc).LatProcessed Then calcLatMSDfromDDfits()
            DisplayRecord(False)
            Call Redraw(False, True, 0)
        Else
            L = flxMessage.Col
            ' The offset from column 15 selects the data-point block. In VB, And binds tighter
            ' than Or, so the first 12 offsets count only when the message is not Dawn-only, and
            ' offsets 12 to 23 only when it is not Dusk-only.
            cl = flxMessage.Col - 15
            If cl >= 0 And cl < 12 And Not LocMessage(CLoc).Type = DawnDuskType.Dawn Or cl >= 12 And cl < 24 And Not LocMessage(CLoc).Type = DawnDuskType.Dusk Then
                ' Offsets 0 to 23 become plot tags 1 to 24. The plot's mouse handlers are then
                ' called directly with an empty mouse event, so they act on the point named by the
                ' tag rather than on a mouse position.
                pctPlot.Tag = cl + 1
                Call pctPlot_MouseDown(pctPlot, New System.Windows.Forms.MouseEventArgs( _
                        System.Windows.Forms.MouseButtons.None, 0, 0, 0, 0))
                Call pctPlot_MouseUp(pctPlot, New System.Windows.Forms.MouseEventArgs( _
                            System.Windows.Forms.MouseButtons.None, 0, 0, 0, 0))

                ' Puts back the column the user clicked, because the plot handlers may move the
                ' grid's column.
                flxMessage.Col = L
            End If
            If cl >= 24 And cl < 36 And Not LocMessage(CLoc).Type = DawnDuskType.Dawn Or cl >= 36 And cl < 48 And Not LocMessage(CLoc).Type = DawnDuskType.Dusk Then
                ' The second block of 24 columns maps to negative tags: offset 24 gives -1 and
                ' offset 47 gives -24. The sign tells the plot handlers which block was clicked.
                pctPlot.Tag = -(cl - 23)
                Call pctPlot_MouseDown(pctPlot, New System.Windows.Forms.MouseEventArgs(System.Windows.Forms.MouseButtons.None, 0, 0, 0, 0))
                Call pctPlot_MouseUp(pctPlot, New System.Windows.Forms.MouseEventArgs(System.Windows.Forms.MouseButtons.None, 0, 0, 0, 0))
                flxMessage.Col = L
            End If


        End If
    End Sub

    Private Sub flxMessage_MouseDownEvent(ByVal eventSender As System.Object, ByVal eventArgs As AxMSFlexGridLib.DMSFlexGridEvents_MouseDownEvent) Handles flxMessage.MouseDownEvent
        Dim Button As Short = eventArgs.button

        ' The grid's Click event carries no button, so the button is saved here for
        ' flxMessage_ClickEvent to read.
        flxMessage.Tag = Button

    End Sub


    Private Sub flxMessage_MouseMoveEvent(ByVal eventSender As System.Object, ByVal eventArgs As AxMSFlexGridLib.DMSFlexGridEvents_MouseMoveEvent) Handles flxMessage.MouseMoveEvent
        Dim Row, Col As Short

        With flxMessage
            Row = .MouseRow
            Col = .MouseCol
            If Row = 0 Then Exit Sub
            ' Column 0 shows the Argos position when the message has an Argos fix of quality above
            ' 0.
            If Col = 0 And LocMessage(Row - 1).Argos.Quality > 0 Then
                Me.ToolTip1.SetToolTip(flxMessage, "Argos Long = " & LocMessage(Row - 1).Argos.Longitude & ", Lat = " & LocMessage(Row - 1).Argos.Latitude)
            Else
                ' Data-point hints are shown only on the current message's row, because the click
                ' handler toggles points only for that row.
                If CLoc <> Row - 1 Then
                    ToolTip1.SetToolTip(flxMessage, "")
                    Exit Sub
                End If
                Col = Col - 15
                If Col >= 0 And Col < 12 And Not LocMessage(CLoc).Type = DawnDuskType.Dawn Or Col >= 12 And Col < 24 And Not LocMessage(CLoc).Type = DawnDuskType.Dusk Then
                    If Col < 12 Then
                        ' The sign of an LL value marks whether the point is in use: positive
                        ' offers erase, negative offers restore, and zero leaves the tooltip
                        ' unchanged. The first 12 offsets read Dusk.LL and the next 12 read
                        ' Dawn.LL.
                        If LocMessage(Row - 1).Dusk.LL(Col) > 0 Then
                            ToolTip1.SetToolTip(flxMessage, "Click to erase data point")
                        ElseIf LocMessage(Row - 1).Dusk.LL(Col) < 0 Then
                            ToolTip1.SetToolTip(flxMessage, "Click to restore data point")
                        End If
                    Else
                        If LocMessage(Row - 1).Dawn.LL(Col - 12) > 0 Then
                            ToolTip1.SetToolTip(flxMessage, "Click to erase data point")
                        ElseIf LocMessage(Row - 1).Dawn.LL(Col - 12) < 0 Then
                            ToolTip1.SetToolTip(flxMessage, "Click to restore data point")
                        End If
                    End If
                ElseIf Col >= 24 And Col < 36 And Not LocMessage(CLoc).Type = DawnDuskType.Dawn Or Col >= 36 And Col < 48 And Not LocMessage(CLoc).Type = DawnDuskType.Dusk Then
                    If Col < 36 Then
                        ' The second block reads the same LL arrays, shifted by 24 for dusk and by
                        ' 36 for dawn, so each column lines up with the same point as its partner
                        ' in the first block.
                        If LocMessage(Row - 1).Dusk.LL(Col - 24) > 0 Then
                            ToolTip1.SetToolTip(flxMessage, "Click to erase data point")
                        ElseIf LocMessage(Row - 1).Dusk.LL(Col - 24) < 0 Then
                            ToolTip1.SetToolTip(flxMessage, "Click to restore data point")
                        End If
                    Else
                        If LocMessage(Row - 1).Dawn.LL(Col - 36) > 0 Then
                            ToolTip1.SetToolTip(flxMessage, "Click to erase data point")
                        ElseIf LocMessage(Row - 1).Dawn.LL(Col - 36) < 0 Then
                            ToolTip1.SetToolTip(flxMessage, "Click to restore data point")
                        End If
                    End If
                Else
                    ToolTip1.SetToolTip(flxMessage, "")
                End If
            End If
        End With

    End Sub

    Private Sub flxMessage_OLEDragDrop(ByVal eventSender As System.Object, ByVal eventArgs As AxMSFlexGridLib.DMSFlexGridEvents_OLEDragDropEvent) Handles flxMessage.OLEDragDrop
        Dim Data As MSFlexGridLib.IVBDataObject = eventArgs.data
        ' Only one entry of the dropped file list is handed to FileDrop.
        Call FileDrop(Data.Files(1))
    End Sub

    Private Sub frmGPE_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Activated
        Dim LicenseString, p As String
        Dim ShiftHeld As Boolean

        On Error GoTo Failure

        ' Activated fires each time the window regains focus, but the "X" tag limits this setup to
        ' the first time. An unset Tag compares equal to "" under VB string rules, so the first
        ' pass gets through.
        If Me.Tag <> "" Then
            Exit Sub
        End If
        Me.Tag = "X"

        lblTermsOfUse.Left = (Me.Width - 8) / 2 - lblTermsOfUse.Width / 2
        lblTermsOfUse.Top = (Me.Height - 8) / 2 - lblTermsOfUse.Height / 2
        'check for file drop
        p = Command().Trim
        ' -DAPBATCH is tested first because -DAP is its prefix and would otherwise match it. The
        ' batch form sets Quiet, which makes the window close once the file is loaded.
        If Microsoft.VisualBasic.Left(p, 9) = "-DAPBATCH" Then
            p = Mid(p, 10).Trim
            InvokedByDAP = True
            Quiet = True
        ElseIf Microsoft.VisualBasic.Left(p, 4) = "-DAP" Then
            p = Mid(p, 5).Trim
            InvokedByDAP = True
            Quiet = False
        Else
            InvokedByDAP = False
            Quiet = False
            ' The stored value is looked up under a key made from the major.minor.revision
            ' version, so a new version asks again. Any non-empty stored value counts as accepted.
            LicenseString = GetSetting("ALBENO", "License", _
                My.Application.Info.Version.Major & "." & _
                My.Application.Info.Version.Minor & "." & _
                My.Application.Info.Version.Revision)
            If LicenseString = "" Then
                frmLicense.ShowDialog()
                ' After an accepted dialog a random number is stored, so that the key is non-empty
                ' on the next start.
                Randomize()
                If LicenseOK Then
                    SaveSetting("ALBENO", "License", _
                        My.Application.Info.Version.Major & "." & _
                        My.Application.Info.Version.Minor & "." & _
                        My.Application.Info.Version.Revision, CStr(Rnd() * 10))
                End If
            Else
                LicenseOK = True
            End If
            ' End stops the whole application when the licence was not accepted.
            If Not LicenseOK Then End

        End If
        ' Strips one pair of surrounding double quotes, which the command line keeps when a path
        ' contains spaces.
        If Microsoft.VisualBasic.Left(p, 1) = Chr(34) And Microsoft.VisualBasic.Right(p, 1) = Chr(34) Then
            p = Mid(p, 2, Len(p) - 2).Trim
        End If

        If p <> "" Then
            ' Dir returns an empty string when no file matches, so a missing path is ignored
            ' without an error.
            If Dir(p) <> "" Then
                ' The file type is chosen by name only: "-lightloc.csv" anywhere in the name or a
                ' .wcll ending loads through FileLoadDAP, and a .wcg2 ending through FileLoadWCG2.
                ' Any other name is ignored.
                If (InStr(LCase(p), "-lightloc.csv") > 0) Or (Microsoft.VisualBasic.Right(LCase(p), 5) = ".wcll") Then
                    DroppedFile = p
                    Call FileLoadDAP(2)
                ElseIf Microsoft.VisualBasic.Right(LCase(p), 5) = ".wcg2" Then
                    DroppedFile = p
                    Call FileLoadWCG2(1)
                End If

            End If
        End If

        If Not Quiet Then
            ' ShiftHeld, read from the Shift key state at activation, shows the save and export
            ' menus even when invoked by DAP.
            ShiftHeld = (GetKeyState(System.Windows.Forms.Keys.ShiftKey) And &H8000) <> 0
            mnuLoadDAP.Visible = Not InvokedByDAP
            mnuLoadDAPretriever.Visible = Not InvokedByDAP And RetrieverProject <> ""
            mnuFileLoad.Visible = Not InvokedByDAP
            mnuFileSave.Visible = ShiftHeld Or Not InvokedByDAP
            mnuFileSaveAs.Visible = ShiftHeld Or Not InvokedByDAP
            mnuFileSaveCopyAs.Visible = ShiftHeld
            mnuFileExport.Visible = ShiftHeld Or Not InvokedByDAP
            ' The KML export appears only when FindApplication finds something for "kml", and the
            ' Trackit caption changes only when it finds something for "rdata".
            mnuExportKML.Visible = FindApplication("kml") <> ""
            If FindApplication("rdata") <> "" Then mnuExportTrackit.Text = "Trackit Interface"
            If InvokedByDAP Then

                Me.Text = "WC-DAP Global Position Estimator"

                mnuFileAbort.Visible = True
                mnuFileExit.Text = "Save Changes and Close"
            Else

                Me.Text = "SyneNia Global Position Estimator (WC-GPE) Version 2"

                mnuFileAbort.Visible = False
                mnuFileExit.Text = "Exit"
            End If

        Else
            Me.Close()
        End If
        Exit Sub

Failure:
        ' The message includes the command-line text, so a bad path shows up in the error.
        MsgBox("FormActivate: " & p & vbCrLf & Err.Description)
    End Sub

    Private Sub frmGPE_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        ' Dividing KeyData by &H10000 leaves the modifier bits, with Shift as 1 and Control as 2.
        ' So 2 means Ctrl alone, and 3 means Ctrl+Shift: for Ctrl+Shift+O, KeyData is &H3004F and
        ' the quotient is 3.
        Dim Shift As Short = eventArgs.KeyData \ &H10000

        Select Case KeyCode

            ' The comma and period keys give a second pair of previous/next keys beside the
            ' arrows.
            Case System.Windows.Forms.Keys.Up, System.Windows.Forms.Keys.OemComma
                Call cmdPrevious_Click(cmdPrevious, New System.EventArgs())
            Case System.Windows.Forms.Keys.Down, System.Windows.Forms.Keys.OemPeriod
                Call cmdNext_Click(cmdNext, New System.EventArgs())
            Case System.Windows.Forms.Keys.Home
                Call cmdFirst_Click(cmdFirst, New System.EventArgs())
            Case System.Windows.Forms.Keys.End
                Call cmdLast_Click(cmdLast, New System.EventArgs())
            Case System.Windows.Forms.Keys.Delete
                Call cmdRejectMessage_Click(cmdRejectMessage, New System.EventArgs())
            Case System.Windows.Forms.Keys.O
                ' Each shortcut runs only when its menu item is enabled, so a key cannot start a
                ' step the menus currently block.
                If Shift = 2 And mnuLongitude1.Enabled Then
                    Call mnuLongitude1_Click(mnuLongitude1, New System.EventArgs())
                ElseIf Shift = 3 And mnuLongitudeAll.Enabled Then
                    Call mnuLongitudeAll_Click(mnuLongitudeAll, New System.EventArgs())
                Else
                    KeyCode = 0
                End If
            Case System.Windows.Forms.Keys.L
                If Shift = 2 And mnuLatLong1.Enabled Then
                    Call mnuLatLong1_Click(mnuLatLong1, New System.EventArgs())
                ElseIf Shift = 3 And mnuLatLongAll.Enabled Then
                    Call mnuLatLongAll_Click(mnuLatLongAll, New System.EventArgs())
                Else
                    KeyCode = 0
                End If
            Case Else
                KeyCode = 0
        End Select
    End Sub

    Private Sub frmGPE_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        Dim I As Short

        On Error GoTo Failure


        ' -1 means no current message, and the same holds for CurrentLatRecord.
        CLoc = -1
        CurrentLatRecord = -1
        prevRow = 0

        Me.Top = 0
        Me.Left = 0
        Me.Height = VB6.TwipsToPixelsY(11565)


        AutoRun = False
        InvokedByDAP = False

        ' Each Graph wraps one picture box. Resize calls Resize on all four.
        gPlot = New Graph(pctPlot)
        gGraph = New Graph(pctGraph)
        gMSDGraph = New Graph(pctMSDGraph)
        gMSDPlot = New Graph(pctMSDPlot)

        LocHeader = New V2HeaderFormat()

        ' The cursor file is read from the application folder, and a missing file raises the error
        ' shown in Failure.
        CustomCursor = New System.Windows.Forms.Cursor(My.Application.Info.DirectoryPath & "\palette.cur")

        ' A tag of 99 matches neither the positive nor the negative point tags set by the grid
        ' click handler.
        pctPlot.Tag = 99
        tsAccept.Visible = False


        ' Paths fall back to the application folder, and file names fall back to empty, when no
        ' setting has been saved.
        wcgPath = GetSetting("ALBENO", "Paths", "wcg", My.Application.Info.DirectoryPath)
        wcgFile = GetSetting("ALBENO", "Files", "wcg", "")

        DAPpath = GetSetting("ALBENO", "Paths", "dap", My.Application.Info.DirectoryPath)
        DAPfile = GetSetting("ALBENO", "Files", "dap", "")

        csvPath = GetSetting("ALBENO", "Paths", "csv", My.Application.Info.DirectoryPath)

        RetrieverProject = GetRegistryString(&H80000002, "SOFTWARE\SyneNia\ArgosFetch", "")


        'terms of use display
        lblTermsOfUse.Text = " " & vbCrLf &
         "This Software is provided free of charge for the purpose of analysing data" & vbCrLf &
         "generated by SyneNia tags." & vbCrLf & vbCrLf &
         "You may not use this Software in conjunction with data derived from tags" & vbCrLf &
         "made by any manufacturer other than SyneNia." & vbCrLf & vbCrLf &
         " You may not use this Software for any commercial purpose nor transfer it to" & vbCrLf &
         "anyone who intends to use it for a commercial purpose." & vbCrLf & vbCrLf &
         "See Help menu for full license agreement." & vbCrLf & vbCrLf

        ' The MSD graph axes are fixed here and applied again in Resize after the graphs have been
        ' resized.
        AxisLeft(gMSDGraph, gMSDPlot, "Error", 0, 30, 0, 5, False, False, False, False)
        AxisBottom(gMSDGraph, gMSDPlot, "Latitude", -80, 80, -80, 20, False, False, False, False)

        'enable only those options that are sensible
        mnuLoadDAPretriever.Visible = RetrieverProject <> ""
        ' These menus stay disabled at start, before any data is loaded.
        mnuCleanup.Enabled = False
        mnuLatLon.Enabled = False
        mnuSettings.Enabled = False
        mnuFileSave.Enabled = False
        mnuFileSaveAs.Enabled = False
        mnuFileExport.Enabled = False
        mnuExportKML.Enabled = False
        mnuKalman.Enabled = False
        mnuExportTrackit.Enabled = False
        mnuFileAbort.Enabled = False
        mnuFileRestart.Enabled = False

        'setup message grid
        With flxMessage
            ' Row 0 is doubled in height and word-wrapped so that two-line headings fit.
            .MergeCells = MSFlexGridLib.MergeCellsSettings.flexMergeRestrictAll
            .set_MergeCol(0, True)
            .Height = VB6.TwipsToPixelsY(2315)
            .Cols = ColumnPosition.colTotal

            'Message list column headings
            .Row = 0
            .Col = ColumnPosition.colRecord
            .set_RowHeight(0, .get_RowHeight(0) * 2)
            .WordWrap = True
            .Text = "#"
            .set_ColAlignment(ColumnPosition.colRecord, MSFlexGridLib.AlignmentSettings.flexAlignCenterCenter)
            .set_ColWidth(ColumnPosition.colRecord, colRecordWidth)

            .Col = ColumnPosition.colDate
            .Text = "Date"
            .set_ColAlignment(ColumnPosition.colDate, MSFlexGridLib.AlignmentSettings.flexAlignCenterCenter)
            .set_ColWidth(ColumnPosition.colDate, colDateWidth)

            .Col = ColumnPosition.colTime
            .Text = "Time"
            .set_ColAlignment(ColumnPosition.colTime, MSFlexGridLib.AlignmentSettings.flexAlignCenterCenter)
            .set_ColWidth(ColumnPosition.colTime, colTimeWidth)

            .Col = ColumnPosition.colMid
            .Text = "Mid-"
            .set_ColAlignment(ColumnPosition.colMid, MSFlexGridLib.AlignmentSettings.flexAlignCenterCenter)
            .set_ColWidth(ColumnPosition.colMid, colMidWidth)

            .Col = ColumnPosition.colLon
            .Text = "Longitude -180 to 180"
            .set_ColAlignment(ColumnPosition.colLon, MSFlexGridLib.AlignmentSettings.flexAlignCenterCenter)
            .set_ColWidth(ColumnPosition.colLon, colLonWidth)

            .Col = ColumnPosition.colscale
            .Text = "LL Scale"
            .set_ColAlignment(ColumnPosition.colscale, MSFlexGridLib.AlignmentSettings.flexAlignCenterCenter)
            ' A width of 0 hides a column while keeping its cells, so code can still store and
            ' read values in it.
            .set_ColWidth(ColumnPosition.colscale, 0)

            .Col = ColumnPosition.colN
            .Text = "LL Count"
            .set_ColAlignment(ColumnPosition.colN, MSFlexGridLib.AlignmentSettings.flexAlignCenterCenter)
            .set_ColWidth(ColumnPosition.colN, 0)

            .Col = ColumnPosition.colRepeat
            .Text = "Repeats"
            .set_ColAlignment(ColumnPosition.colRepeat, MSFlexGridLib.AlignmentSettings.flexAlignCenterCenter)
            .set_ColWidth(ColumnPosition.colRepeat, colRepeatWidth)

            .Col = ColumnPosition.colOffset
            .Text = "Offset"
            .set_ColAlignment(ColumnPosition.colOffset, MSFlexGridLib.AlignmentSettings.flexAlignCenterCenter)
            .set_ColWidth(ColumnPosition.colOffset, 0)

            .Col = ColumnPosition.colCloudCover
            .Text = "Cloud Cover"
            .set_ColAlignment(ColumnPosition.colCloudCover, MSFlexGridLib.AlignmentSettings.flexAlignCenterCenter)
            .set_ColWidth(ColumnPosition.colCloudCover, colCloudCoverWidth)

            .Col = ColumnPosition.collat
            .Text = "Latitude"
            .set_ColAlignment(ColumnPosition.collat, MSFlexGridLib.AlignmentSettings.flexAlignCenterCenter)
            .set_ColWidth(ColumnPosition.collat, 0)

            .Col = ColumnPosition.colLatMSD
            .Text = "Latitude MSD"
            .set_ColAlignment(ColumnPosition.colLatMSD, MSFlexGridLib.AlignmentSettings.flexAlignCenterCenter)
            .set_ColWidth(ColumnPosition.colLatMSD, 0)

            .Col = ColumnPosition.colLatU
            .Text = "Latitude Uncertainty"
            .set_ColAlignment(ColumnPosition.colLatU, MSFlexGridLib.AlignmentSettings.flexAlignCenterCenter)
            .set_ColWidth(ColumnPosition.colLatU, 0)

            .Col = ColumnPosition.colSLat
            .Text = "South Latitude"
            .set_ColAlignment(ColumnPosition.colSLat, MSFlexGridLib.AlignmentSettings.flexAlignCenterCenter)
            .set_ColWidth(ColumnPosition.colSLat, 0)

            .Col = ColumnPosition.colNLat
            .Text = "North Latitude"
            .set_ColAlignment(ColumnPosition.colNLat, MSFlexGridLib.AlignmentSettings.flexAlignCenterCenter)
            .set_ColWidth(ColumnPosition.colNLat, 0)


            ' This builds 24 LL columns and 24 Dep columns. Indexes 0 to 11 are labelled dusk 1 to
            ' 12, and 12 to 23 are labelled dawn 1 to 12, matching the dusk-then-dawn order the
            ' click and tooltip handlers expect.
            For I = 0 To 11
                .Col = ColumnPosition.colLL + I
                .Text = "Dsk L" & CStr(I + 1)
                .set_ColAlignment(ColumnPosition.colLL + I, MSFlexGridLib.AlignmentSettings.flexAlignCenterCenter)
                .set_ColWidth(ColumnPosition.colLL + I, 0)


                .Col = ColumnPosition.colDep + I
                .Text = "Dsk D" & CStr(I + 1)
                .set_ColAlignment(ColumnPosition.colDep + I, MSFlexGridLib.AlignmentSettings.flexAlignCenterCenter)
                .set_ColWidth(ColumnPosition.colDep + I, 0)
            Next I
            For I = 12 To 23
                .Col = ColumnPosition.colLL + I
                .Text = "Dwn L" & CStr(I - 11)
                .set_ColAlignment(ColumnPosition.colLL + I, MSFlexGridLib.AlignmentSettings.flexAlignCenterCenter)
                .set_ColWidth(ColumnPosition.colLL + I, 0)

                .Col = ColumnPosition.colDep + I
                .Text = "Dwn D" & CStr(I - 11)
                .set_ColAlignment(ColumnPosition.colDep + I, MSFlexGridLib.AlignmentSettings.flexAlignCenterCenter)
                .set_ColWidth(ColumnPosition.colDep + I, 0)
            Next I

        End With
        Exit Sub

Failure:
        MsgBox("Error in FormLoad: " & Err.Description)
    End Sub

    Private Sub frmGPE_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize

        lblTermsOfUse.Left = (Me.Width - 8) / 2 - lblTermsOfUse.Width / 2
        lblTermsOfUse.Top = (Me.Height - 8) / 2 - lblTermsOfUse.Height / 2
        On Error Resume Next
        ' Until Activated sets Tag, only the terms-of-use label is placed. Errors in the sizing
        ' steps are skipped by On Error Resume Next.
        If Tag Is Nothing Then Exit Sub

        ' Keeps the accept toolstrip 20 pixels from the right edge and stretches the grid up to
        ' it.
        tsAccept.Left = (Me.Width) - tsAccept.Width - 20
        flxMessage.Width = tsAccept.Left - flxMessage.Left

        gGraph.Resize()
        gPlot.Resize()
        gMSDGraph.Resize()
        gMSDPlot.Resize()

        AxisLeft(gMSDGraph, gMSDPlot, "Error", 0, 30, 0, 5, False, False, False, False)
        AxisBottom(gMSDGraph, gMSDPlot, "Latitude", -80, 80, -80, 20, False, False, False, False)

        ' Redisplays the current record with True, so the grid and plots match the new size.
        DisplayRecord(True)

    End Sub
End Class
