' Handles the main form's user actions. These cover plot clicks, the comments box, and the
' Accept/Reject/Junk view toolbar. They also cover file drag-and-drop, menu commands that switch
' off or remove extra tracks, Trackit launching, KML export, saving a copy, and abandoning or
' restarting a session. The toolbar buttons store a mode string in tsAccept.Tag, and AcceptReject
' reads it to hide grid rows and latitude columns before clicking cmdRedo. Many handlers set Dirty
' and call Redraw, which passes the work to frmLocation. Abort and Restart both put BackupFile
' back in place of a WCG2 input before closing or reloading.
Option Strict Off
Option Explicit On
Imports System.IO
Imports System.Xml

Partial Friend Class frmGPE
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds the view mode last read from tsAccept.Tag by AcceptReject: "Accept", "Reject" or
    ''' "Junk".
    ''' </summary>
    Private AcceptMode As String

	Private Sub pctPlot_MouseUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles pctPlot.MouseUp

		' MouseButtons values are Left = &H100000, Right = &H200000 and Middle = &H400000. Integer
		' division by &H100000 gives 1 for left, 2 for right and 4 for middle, so any button other
		' than left lands in the first branch below.
		Dim Button As Short = eventArgs.Button \ &H100000

        ' Errors in the steps below are skipped, so a failing recalculation still lets the record
        ' display and redraw run.
        On Error Resume Next

        ' A Tag of 99 makes left clicks do nothing; right clicks still refresh the record display.
        ' Both sides of And are evaluated, since it does not short-circuit.
        If pctPlot.Tag = 99 And Button = 1 Then Exit Sub

		If Button > 1 Then 'right mouse button 
			DisplayRecord(False)
		Else
			' A left click runs the mnuLatLong1 command, then refreshes the record display and the
			' plot.
			mnuLatLong1.PerformClick()
			DisplayRecord(False)
			Redraw()
		End If

	End Sub

    Private Sub txtComments_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtComments.Leave
        ' KeyPreview goes back on only when focus leaves the box. The comment text is stored in
        ' the record at index CLoc only at this point, not while typing.
        Me.KeyPreview = True
        LocMessage(CLoc).Comments = txtComments.Text
    End Sub

	Private Sub txtComments_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtComments.Enter
		' With KeyPreview off, the form's own key handling does not see keystrokes typed into the
		' comments box.
		Me.KeyPreview = False
	End Sub

    Private Sub tsbAccept_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbAccept.Click
        tsbAccept.BackColor = System.Drawing.SystemColors.ButtonHighlight
        ' Each toolbar button highlights itself, greys the other two and stores its mode string
        ' here for AcceptReject to read.
        tsAccept.Tag = "Accept"
        tsbReject.BackColor = System.Drawing.SystemColors.ButtonFace
        tsbJunk.BackColor = System.Drawing.SystemColors.ButtonFace
        AcceptReject()
    End Sub

    Private Sub tsbReject_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbReject.Click
        tsbAccept.BackColor = System.Drawing.SystemColors.ButtonFace
        tsAccept.Tag = "Reject"
        tsbReject.BackColor = System.Drawing.SystemColors.ButtonHighlight
        tsbJunk.BackColor = System.Drawing.SystemColors.ButtonFace
        AcceptReject()
    End Sub

    Private Sub tsbJunk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbJunk.Click
        tsbJunk.BackColor = System.Drawing.SystemColors.ButtonHighlight
        tsAccept.Tag = "Junk"
        tsbReject.BackColor = System.Drawing.SystemColors.ButtonFace
        tsbAccept.BackColor = System.Drawing.SystemColors.ButtonFace
        AcceptReject()
    End Sub

    ''' <summary>
    ''' Reads the mode from tsAccept.Tag and hides or shows grid rows to match. Accept shows records
    ''' that are neither Rejected nor UserRejected. Reject shows only UserRejected records, and Junk
    ''' shows only Rejected ones. So a record with Rejected True and UserRejected False appears only
    ''' in the Junk view.
    ''' </summary>
    Public Sub AcceptReject()

        Dim I As Short
        AcceptMode = tsAccept.Tag
        ' The grid stays hidden while many row heights change and is shown again once the mode has
        ' been applied.
        Me.flxMessage.Visible = False
        Select Case AcceptMode
            Case "Accept"
                ' Grid row I + 1 shows record I. A height of 0 hides a row and -1 makes it visible
                ' again.
                For I = 0 To LocHeader.Nloc - 1
                    If LocMessage(I).Rejected Or LocMessage(I).UserRejected Then
                        flxMessage.set_RowHeight(I + 1, 0)
                    Else
                        flxMessage.set_RowHeight(I + 1, -1)
                    End If
                Next I
                cmdAcceptMessage.Visible = False
                ' In the Accept view only the reject button is offered; the other two views offer
                ' only the accept button.
                cmdRejectMessage.Visible = True
                mnuCleanup.Enabled = True
                mnuLatLon.Enabled = True
                ' The header copies LatIsCalibrated on each Accept or Reject view. When it is
                ' False, the latitude columns and panels are left as they were, for example still
                ' hidden after a Junk view.
                LocHeader.LatCalibrated = LatIsCalibrated
                If LocHeader.LatCalibrated Then
                    fraHemisphere.Visible = True
                    pnlMSDGraph.Visible = True
                    With flxMessage
                        .set_ColWidth(ColumnPosition.collat, colLatWidth)
                        .set_ColWidth(ColumnPosition.colLatMSD, colLatMSDWidth)
                        .set_ColWidth(ColumnPosition.colLatU, colLatUWidth)
                        .set_ColWidth(ColumnPosition.colSLat, colSLatWidth) 'lat error
                        .set_ColWidth(ColumnPosition.colNLat, colNLatWidth) 'long error
                    End With
                End If
            Case "Reject"
                For I = 0 To LocHeader.Nloc - 1
                    If LocMessage(I).UserRejected Then
                        flxMessage.set_RowHeight(I + 1, -1)
                    Else
                        flxMessage.set_RowHeight(I + 1, 0)
                    End If
                Next I
                cmdAcceptMessage.Visible = True
                cmdRejectMessage.Visible = False
                mnuCleanup.Enabled = True
                mnuLatLon.Enabled = True
                LocHeader.LatCalibrated = LatIsCalibrated
                If LocHeader.LatCalibrated Then
                    fraHemisphere.Visible = True
                    pnlMSDGraph.Visible = True
                    With flxMessage
                        .set_ColWidth(ColumnPosition.collat, colLatWidth)
                        .set_ColWidth(ColumnPosition.colLatMSD, colLatMSDWidth)
                        .set_ColWidth(ColumnPosition.colLatU, colLatUWidth)
                        .set_ColWidth(ColumnPosition.colSLat, colSLatWidth) 'lat error
                        .set_ColWidth(ColumnPosition.colNLat, colNLatWidth) 'long error
                    End With
                End If
            Case "Junk"
                For I = 0 To LocHeader.Nloc - 1
                    If LocMessage(I).Rejected Then
                        flxMessage.set_RowHeight(I + 1, -1)
                    Else
                        flxMessage.set_RowHeight(I + 1, 0)
                    End If
                Next I
                cmdAcceptMessage.Visible = True
                cmdRejectMessage.Visible = False
                ' The Junk view switches off cleanup and lat/long, forces LatCalibrated to False,
                ' and sets every latitude column width to zero.
                mnuCleanup.Enabled = False
                mnuLatLon.Enabled = False
                LocHeader.LatCalibrated = False
                With flxMessage
                    .set_ColWidth(ColumnPosition.collat, 0)
                    .set_ColWidth(ColumnPosition.colLatMSD, 0)
                    .set_ColWidth(ColumnPosition.colLatU, 0)
                    .set_ColWidth(ColumnPosition.colSLat, 0) 'lat error
                    .set_ColWidth(ColumnPosition.colNLat, 0) 'long error
                End With
                fraHemisphere.Visible = False
                pnlMSDGraph.Visible = False
        End Select
        flxMessage.Visible = True
        ' Every mode change ends by clicking cmdRedo, so its handler runs on the newly filtered
        ' view.
        cmdRedo.PerformClick()

    End Sub

    Private Sub frmGPE_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragDrop
        Dim FileList() As String

        ' GetData returns Object, and Option Strict Off lets it be assigned to a String array.
        ' Only the first dropped file is loaded; any others are ignored.
        FileList = e.Data.GetData(DataFormats.FileDrop, False)
        FileDrop(FileList(0))
    End Sub

    Private Sub frmGPE_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragEnter
        ' Only file drops are accepted; any other dragged data shows the no-drop cursor.
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.All
        Else
            e.Effect = DragDropEffects.None
        End If

    End Sub

    Private Sub mnuKeepOffLand_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuKeepOffLand.Click

        ' The setting flips and the menu tick follows it. Answering No leaves the existing
        ' locations as they were calculated under the old setting.
        LocHeader.KeepOffLand = Not LocHeader.KeepOffLand
        mnuKeepOffLand.Checked = LocHeader.KeepOffLand
        Select Case MsgBox("Do you wish to recalculate all locations?", _
               MsgBoxStyle.YesNo + MsgBoxStyle.Question)
            Case MsgBoxResult.Yes
                mnuLatLongAll_Click(sender, e)
                Redraw()
        End Select
    End Sub

    Private Sub mnuDeleteExtArgos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDeleteExtArgos.Click
        ' Like the other delete handlers, this clears the header flag, marks the session Dirty,
        ' hides its own menu item, then clears and disables the matching checkbox on frmLocation.
        ' The redraw is skipped while tab index 3 is selected.
        LocHeader.ExtArgosEnabled = False
        Dirty = True
        mnuDeleteExtArgos.Visible = False
        frmLocation.chkArgos.Enabled = False
        frmLocation.chkArgos.Checked = False
        If frmLocation.tabGraph.SelectedIndex <> 3 Then
            Redraw()
        End If
    End Sub

    Private Sub mnuDeleteKalman_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDeleteKalman.Click
        LocHeader.KFTrackEnabled = False
        Dirty = True
        mnuDeleteKalman.Visible = False
        frmLocation.chkKFTrack.Enabled = False
        frmLocation.chkKFTrack.Checked = False
        If frmLocation.tabGraph.SelectedIndex <> 3 Then
            Redraw()
        End If
    End Sub

    Private Sub mnuDeleteTrackit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDeleteTrackit.Click
        LocHeader.TrackitEnabled = False
        Dirty = True
        mnuDeleteTrackit.Visible = False
        frmLocation.chkTrackit.Enabled = False
        frmLocation.chkTrackit.Checked = False
        If frmLocation.tabGraph.SelectedIndex <> 3 Then
            Redraw()
        End If
    End Sub

    Private Sub mnuDeleteUKFSST_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDeleteUKFSST.Click
        LocHeader.UKFSSTEnabled = False
        Dirty = True
        mnuDeleteUKFSST.Visible = False
        frmLocation.chkUKFSST.Checked = False
        frmLocation.chkUKFSST.Enabled = False
        If frmLocation.tabGraph.SelectedIndex <> 3 Then
            Redraw()
        End If
    End Sub

    Private Sub mnuTrackitWithoutSST_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuTrackitWithoutSST.Click
        Dim sTrackitSite, sMessage As String
        Dim resp As Integer

        ' If the page returned by checkUrl contains "kestrelpage", the site is treated as down.
        ' The user may still go on, and Trackit then gets False as its second argument instead of
        ' True.
        sTrackitSite = checkUrl("http://www.soest.hawaii.edu/tag-data/trackit/install")

        If sTrackitSite.Contains("kestrelpage") Then
            sMessage = "The site supporting Trackit is not currently functional." & vbNewLine _
            & "You will be unable to download the R package needed to run Trackit." _
            & vbNewLine _
            & "If you have already downloaded and installed this R package, then you can continue."
            resp = MsgBox(sMessage, CType((MsgBoxStyle.Critical + MsgBoxStyle.OkCancel + MsgBoxStyle.Question), MsgBoxStyle), "Trackit Warning")
            ' Cancel jumps past the Trackit call to the label at the end.
            If resp = MsgBoxResult.Cancel Then GoTo exit_sokay
            ' The first argument is 0 here and 1 in the with-SST handler.
            Trackit(0, False)
        Else
            Trackit(0, True)
        End If
exit_sokay:
    End Sub

    Private Sub mnuTrackitWithSST_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuTrackitWithSST.Click
        Dim sTrackitSite, sMessage As String
        Dim resp as integer

        sTrackitSite = checkUrl("http://www.soest.hawaii.edu/tag-data/trackit/install")
        If sTrackitSite.Contains("kestrelpage") Then
            sMessage = "The site supporting Trackit is not currently functional." & vbNewLine _
            & "You will be unable to download the R package needed to run Trackit." & vbNewLine _
            & "The SST data accessed by the R package are also very limited." & vbNewLine _
            & "If you have already downloaded and installed this R package and the SST data provided will work for you," & vbCrLf _
            & " then you can continue."
            resp = MsgBox(sMessage, CType((MsgBoxStyle.Critical + MsgBoxStyle.OkCancel + MsgBoxStyle.Question), MsgBoxStyle), "Trackit Warning")
            If resp = MsgBoxResult.Cancel Then GoTo exit_sokay
            Trackit(1, False)
        Else
            ' Even when the site is up, the with-SST run warns about limited SST coverage and can
            ' be cancelled.
            sMessage = "The SST data accessed by the R package are very limited in time and area." & vbNewLine _
            & "If the SST data provided will work for you, then you can continue."
            resp = MsgBox(sMessage, CType((MsgBoxStyle.Critical + MsgBoxStyle.OkCancel + MsgBoxStyle.Question), MsgBoxStyle), "Trackit Warning")
            If resp = MsgBoxResult.Cancel Then GoTo exit_sokay
            Trackit(1, True)
        End If
exit_sokay:
    End Sub

    Private Sub mnuExportKML_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExportKML.Click
        Dim KMLFile As String

        'Export locations to a .KML (XML) file
        KMLFile = OutputFileBaseName & ".kml"
        ' The KML is written next to the output files as OutputFileBaseName plus ".kml". The
        ' quotes around the path keep names with spaces as one argument.
        ExportToKML(LocHeader.Title, KMLFile)
        Dim prExecute As System.Diagnostics.Process : prExecute = New System.Diagnostics.Process
        prExecute.StartInfo.FileName = FindApplication("kml")
        prExecute.StartInfo.Arguments = ControlChars.Quote & KMLFile & ControlChars.Quote
        prExecute.Start()

        'Wait for process to end
        Do Until prExecute.HasExited
            System.Windows.Forms.Application.DoEvents()
            System.Threading.Thread.Sleep(100)
        Loop
        'Delete KML file 
        Kill(KMLFile)


    End Sub

    ''' <summary>
    ''' Like the other delete handlers, chkTrackitSST is cleared and disabled, and the plot is
    ''' redrawn unless tab 3 is showing.
    ''' </summary>
    Private Sub mnuDeleteTrackitSST_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDeleteTrackitSST.Click
        ' The session is also marked Dirty and the menu item is hidden.
        LocHeader.TrackitSSTEnabled = False
        Dirty = True
        mnuDeleteTrackitSST.Visible = False
        frmLocation.chkTrackitSST.Enabled = False
        frmLocation.chkTrackitSST.Checked = False
        If frmLocation.tabGraph.SelectedIndex <> 3 Then
            Redraw()
        End If

    End Sub

    Private Sub mnuAbort_click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAbort.Click
        ' Only sets AbortAutoRun; nothing else is stopped in this handler.
        AbortAutoRun = True
    End Sub

    ''' <summary>
    ''' The header is written first, then Nloc message records, then LatCal. LocalLocations follows
    ''' only when ExtArgosEnabled is set and it exists. A reader must use the same order and take
    ''' the counts from the header. For example, Nloc = 3 writes 5 objects, or 6 with external Argos
    ''' locations.
    ''' </summary>
    Private Sub mnuFileSaveCopyAs_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFileSaveCopyAs.Click
        ' Any error ends the save with a message.
        On Error GoTo Exit_SaveCopyAs
        Dim I As Short

        Dim bf As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
        Dim fs As FileStream

        With CDSave
            .Filter = "WC Geolocation files (*.wcg2)|*.wcg2"
            .InitialDirectory = New FileInfo(OutputFileBaseName).DirectoryName
            ' The default is the base name with "(copy).wcg2" added, for example "tag1" becomes
            ' "tag1(copy).wcg2", placed in the base name's folder.
            .FileName = New FileInfo(OutputFileBaseName & "(copy).wcg2").Name
            .DefaultExt = "wcg2"
            .Title = "Save Geolocation data for later analysis"
            .OverwritePrompt = True

            ' Cancelling returns before any stream is opened.
            If .ShowDialog() = System.Windows.Forms.DialogResult.Cancel Then Exit Sub

            ' FileMode.Create truncates an existing file; OverwritePrompt has already asked the
            ' user to confirm.
            fs = New FileStream(.FileName, FileMode.Create, FileAccess.Write)
            bf = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
            bf.Serialize(fs, LocHeader)
            For I = 0 To LocHeader.Nloc - 1
                bf.Serialize(fs, LocMessage(I))
            Next I
            bf.Serialize(fs, LatCal)
            If LocHeader.ExtArgosEnabled AndAlso LocalLocations IsNot Nothing Then bf.Serialize(fs, LocalLocations)
            fs.Close()
            bf = Nothing
            ' fs is set to Nothing after a successful close. Success falls through to the label
            ' with Err.Number 0, so there is no second close and no message.
            fs = Nothing
        End With
Exit_SaveCopyAs:
        If fs IsNot Nothing Then fs.Close()
        If Err.Number <> 0 Then MsgBox("The copy could not be saved:" & vbNewLine & Err.Description, MsgBoxStyle.Critical, "Save Copy As")
    End Sub

    Private Sub mnuFileAbort_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFileAbort.Click

        Try
            ' The session backup is renamed back over the input file, restoring it as it was
            ' before the session. An error in these steps is reported and the form stays open.
            If InputType = Inputs.WCG2 Then
                My.Computer.FileSystem.DeleteFile(InputFile)
                ' RenameFile keeps BackupFile's folder and gives it the input's file name, after
                ' the input has been deleted.
                My.Computer.FileSystem.RenameFile(BackupFile, New FileInfo(InputFile).Name)

            End If
            ' For WCLL input that has been saved, the generated wcg2 is deleted. Its path is
            ' OutputFileBaseName when InvokedByDAP is set, otherwise wcgPath plus wcgFile.
            If InputType = Inputs.WCLL And Saved Then
                If InvokedByDAP Then
                    My.Computer.FileSystem.DeleteFile(OutputFileBaseName & ".wcg2")
                Else
                    My.Computer.FileSystem.DeleteFile(wcgPath & "\" & wcgFile)
                End If
            End If
        Catch ex As Exception
            MsgBox("The analysis could not be abandoned:" & vbNewLine & ex.Message & vbNewLine & "The input file as it was before the session is " & BackupFile, MsgBoxStyle.Critical, "Abort")
            Exit Sub
        End Try
        ' Reached only when every file step succeeded; Dirty is cleared before the form closes.
        Dirty = False
        Me.Close()
    End Sub


    Private Sub mnuFileRestart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFileRestart.Click
        Try
            If InputType = Inputs.WCG2 Then
                My.Computer.FileSystem.DeleteFile(InputFile)
                My.Computer.FileSystem.RenameFile(BackupFile, New FileInfo(InputFile).Name)
            End If
            ' Clearing the title and Dirty before FileDrop makes the reload start fresh. If any
            ' step fails, the reload does not happen and the error is reported.
            InputFileTitle = ""
            Dirty = False
            FileDrop(InputFile)
        Catch ex As Exception
            MsgBox("The analysis could not be restarted:" & vbNewLine & ex.Message & vbNewLine & "The input file as it was before the session is " & BackupFile, MsgBoxStyle.Critical, "Restart")
        End Try
    End Sub

    Private Sub mnuFilter_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFilter.Click
        LocationFilter()
    End Sub

    Private Sub mnuSettingsFilter_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuSettingsFilter.Click
        frmFilter.ShowDialog()
    End Sub
    Public Sub Redraw(Optional ByRef OnlyPaintMap As Boolean = False, _
       Optional ByRef newFocus As Boolean = False, _
        Optional ByVal FeintColor As Short = 0)

        ' When frmLocation is Nothing, cmdUpdateAxes is clicked first. All three arguments are
        ' then passed unchanged to frmLocation.Redraw, the two ByRef flags included.
        If IsNothing(frmLocation) Then Me.cmdUpdateAxes.PerformClick()
        frmLocation.Redraw(OnlyPaintMap, newFocus, FeintColor)
    End Sub
    

End Class
