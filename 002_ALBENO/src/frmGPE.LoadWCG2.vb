Option Strict Off
Option Explicit On

Imports Google.Kml
Imports SyneNia.UKFSSTDriver


Partial Friend Class frmGPE
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "
#End Region

    ''' <summary>
    ''' Loads a saved geolocation analysis into the form and runs the longitude/latitude refinement
    ''' on one record or on all of them. FileLoadWCG2 first closes any open analysis and takes the
    ''' file from a dialog or from DroppedFile. It scans the bytes for a marker of the older layout
    ''' and, if found, renames the original and rewrites it. It then deserializes, in a fixed order,
    ''' the header, the location records, the calibration and the optional parameter objects, before
    ''' filling defaults and menu states. The LatLong handlers alternate Longitude1 and Latitude1 on
    ''' the shared current index CLoc until the position repeats, and they flag records that do not
    ''' converge. The file-info handler reformats longitudes only when its dialog changed the
    ''' 360-degree setting.
    ''' </summary>
    Public Sub mnuFileInfo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFileInfo.Click
        ' The longitude convention is captured before the dialog, so reformatting happens only
        ' when the dialog actually changed it.
        Dim had360long As Boolean
        had360long = LocHeader.Use360long
        frmDeployRecover.ShowDialog()
        If had360long <> LocHeader.Use360long Then
            ReformatLong()
            mnuLong360.Checked = LocHeader.Use360long
        End If
    End Sub



    ''' <summary>
    ''' Index 0 shows the open dialog; any other value loads the path held in DroppedFile.
    ''' </summary>
    Private Sub FileLoadWCG2(ByRef index As Short)

        Dim inputFileName As String
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim fsDat As IO.FileStream
        Dim fbytes() As Byte
        Dim fbf As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
        Dim Version3Header() As Byte
        Dim versionheaderlength As Integer
        Dim V3Format As Boolean
        Dim V3Loc As VxLocFormat
        Dim V4Found As Boolean
        fsDat = Nothing
        lblTermsOfUse.Visible = False
        If InputFileTitle <> "" Then
            ' Closing the current analysis first may ask to save it; cancelling that keeps it open.
            Dim closing As New System.Windows.Forms.FormClosingEventArgs(System.Windows.Forms.CloseReason.None, False)
            Call frmGPE_FormClosing(Me, closing)
            If Not closing.Cancel Then
                ' The message grid is cut back to its header row and the plot is cleared before
                ' the new file's data arrive.
                flxMessage.Rows = 1
                gPlot.Clear()
            Else
                Exit Sub
            End If
        End If

        If index = 0 Then
            With CDOpen
                .Filter = "WC Geolocation files (*.wcg2)|*.wcg2"
                .InitialDirectory = wcgPath
                .FileName = wcgFile
                .DefaultExt = "wcg2"
                .Title = "Read previously processed data"
                .CheckFileExists = True 'Ensure that the user didn't type a non-existant filename.
                .CheckPathExists = True
                'UPGRADE_WARNING: Dialog property CDOpen.Action has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
                If .ShowDialog() = System.Windows.Forms.DialogResult.Cancel Then
                    ' A cancelled dialog jumps to the reset block at the end, which hides the
                    ' analysis controls, instead of simply returning.
                    GoTo ExitFromLoad
                End If
                Dim fileinfo As New IO.FileInfo(.FileName)
                wcgPath = fileinfo.DirectoryName
                wcgFile = New IO.FileInfo(.FileName).Name
                ' The title is the file name without its last extension, e.g. "a.b.wcg2" gives
                ' "a.b".
                InputFileTitle = Microsoft.VisualBasic.Left(wcgFile, wcgFile.LastIndexOf("."))
                InputFile = .FileName
            End With
        Else
            ' Only when the form was not invoked by the extraction program are wcgPath and wcgFile
            ' updated from the passed file; otherwise only the title and InputFile change.
            If Not InvokedByDAP Then
                Dim fileinfo As New IO.FileInfo(DroppedFile)
                wcgPath = fileinfo.DirectoryName
                wcgFile = New IO.FileInfo(DroppedFile).Name
                InputFileTitle = Microsoft.VisualBasic.Left(wcgFile, wcgFile.LastIndexOf("."))
            Else
                inputFileName = New IO.FileInfo(DroppedFile).Name
                InputFileTitle = Microsoft.VisualBasic.Left(inputFileName, inputFileName.LastIndexOf("."))
            End If
            InputFile = DroppedFile
        End If
        ' The base name keeps the directory and drops only the extension, e.g. "dir\a.wcg2" gives
        ' "dir\a", so the backup becomes "dir\a.wcgb".
        OutputFileBaseName = Microsoft.VisualBasic.Left(InputFile, InputFile.LastIndexOf("."))
        BackupFile = OutputFileBaseName & ".wcgb"
        ' The record count is zeroed before the accept handler runs; the real count comes from the
        ' header deserialized below.
        LocHeader.Nloc = 0
        tsbAccept_Click(Me, New System.EventArgs())

        InputFilename = ""

        fsDat = New IO.FileStream(InputFile, IO.FileMode.Open)
        'Check if this is a .wcg2 file in the old format - if so, convert to new format
        Version3Header = New Byte(11) {}
        ' These 12 bytes form a marker searched for anywhere in the file; finding it means the
        ' file uses the older record layout.
        Version3Header(0) = 68
        Version3Header(1) = 97
        Version3Header(2) = 119
        Version3Header(3) = 110
        Version3Header(4) = 68
        Version3Header(5) = 117
        Version3Header(6) = 115
        Version3Header(7) = 107
        Version3Header(8) = 84
        Version3Header(9) = 121
        Version3Header(10) = 112
        Version3Header(11) = 101
        ' This holds the last index (11), not the length, so k runs 0..11 and j stops at
        ' Length-12, keeping j+k inside the array.
        versionheaderlength = Version3Header.Length - 1  'Is the file in pre-V4LocFormat?
        V3Format = False
        ReDim fbytes(fsDat.Length - 1) 'UPGRADE_WARNING: Couldn't resolve default property of object fbytes(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        ' The whole file is read into memory so that it can be both scanned and, if needed,
        ' rewritten.
        fsDat.Read(fbytes, 0, fsDat.Length)

        ' For each start position V3Format is set True and cleared at the first mismatch, so it
        ' stays True only after a full match. A file shorter than the marker skips the loop and
        ' counts as current format.
        For j = 0 To fbytes.Length - versionheaderlength - 1
            V3Format = True
            For k = 0 To versionheaderlength
                If Version3Header(k) <> fbytes(j + k) Then
                    V3Format = False
                    Exit For
                End If
            Next k
            If V3Format Then Exit For
        Next j

        ' In the other branch the stream is rewound to 0, because the full read left it at the
        ' end.
        If V3Format Then
            ' The open handle is closed first so that the rename can succeed.
            fsDat.Close()
            Try
                ' RenameFile takes only a new name, so FileInfo.Name strips the directory; the
                ' original stays in the same folder as "<base>.oldFormat.wcg2".
                My.Computer.FileSystem.RenameFile(InputFile, New System.IO.FileInfo(OutputFileBaseName & ".oldFormat.wcg2").Name)
            Catch ex As Exception
                MsgBox("Your input file is in an old format.  It was not converted, because it could not be saved as:" & vbNewLine & OutputFileBaseName & ".oldFormat.wcg2" & vbNewLine & ex.Message, MsgBoxStyle.Critical, "File Conversion")
                ' Clearing the title marks no file as loaded; this return skips the reset block at
                ' ExitFromLoad.
                InputFileTitle = ""
                flxMessage.Visible = False
                Exit Sub
            End Try
            MsgBox("Your input file was in an old format.  It has been automatically converted to the current format.  Your original file has been saved as:" & vbNewLine & OutputFileBaseName & ".oldFormat.wcg2", MsgBoxStyle.OkOnly, "File Conversion")
            ' FileMode.Create writes a fresh file at the original path, which is free after the
            ' rename, from the in-memory bytes.
            fsDat = New IO.FileStream(InputFile, IO.FileMode.Create)
            ' Wherever this second 11-byte marker occurs, its second byte is overwritten with 120
            ' before writing, so no occurrence of the marker remains in the rewritten file.
            Version3Header = New Byte(10) {}
            Version3Header(0) = 86
            Version3Header(1) = 52
            Version3Header(2) = 76
            Version3Header(3) = 111
            Version3Header(4) = 99
            Version3Header(5) = 70
            Version3Header(6) = 111
            Version3Header(7) = 114
            Version3Header(8) = 109
            Version3Header(9) = 97
            Version3Header(10) = 116
            versionheaderlength = Version3Header.Length - 1
            For j = 0 To fbytes.Length - versionheaderlength - 1
                V4Found = True
                For k = 0 To versionheaderlength
                    If Version3Header(k) <> fbytes(j + k) Then
                        V4Found = False
                        Exit For
                    End If
                Next k
                If V4Found Then
                    fbytes(j + 1) = 120
                End If
            Next j
            fsDat.Write(fbytes, 0, fbytes.Length)
            fsDat.Close()
            ' The stream is reopened on the converted bytes. The V3Format flag still steers record
            ' reading below to the older layout.
            fsDat = New IO.FileStream(InputFile, IO.FileMode.Open)
        Else : fsDat.Position = 0
        End If

        ' The BinaryFormatter object does the serialization.
        fbf = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter 'Set up the binary formatter
        ' A SerializationBinder is given each type name read from the stream and chooses the type
        ' to instantiate.
        fbf.Binder = New Wcg2Binder
        ' The Finally block closes the stream on every exit from the Try, including the
        ' version-check returns. Exceptions are not caught here and reach the caller.
        Try
            ' Deserialize LocHeaders from the file.
            'UPGRADE_WARNING: Couldn't resolve default property of object fbf.Deserialize(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            LocHeader = fbf.Deserialize(fsDat)

            'Check that the program is not out-of-date with this version of .wcg2 file
            If LocHeader.Major(0) > My.Application.Info.Version.Major Then
                ' A file whose major version is newer than the running program is refused; Minor
                ' appears only in the message.
                MsgBox("This .wcg file was generated with future version (" & LocHeader.Major(0) & "." & Format(LocHeader.Minor, "00") & ") of WC-GPE." & vbCrLf & "Data from this decoder are not supported by this program." & vbCrLf & "You need to install a more recent version of WC-GPE", MsgBoxStyle.Critical, "Fatal Error")
                fsDat.Close()
                InputFileTitle = ""
                flxMessage.Visible = False
                Exit Sub
            End If
            ' An older major version is refused as well, so only files with an equal major version
            ' load; e.g. a file at major 3 under a program at major 4 stops here.
            If LocHeader.Major(0) < My.Application.Info.Version.Major Then
                MsgBox("This .wcg file was generated with earlier version (" & LocHeader.Major(0) & "." & Format(LocHeader.Minor, "00") & ") of WC-GPE." & vbCrLf & "Data from this decoder are not supported by this program." & vbCrLf & "You must re-extract the data from the Argos or .wch files using the WC-DAP program", MsgBoxStyle.Critical, "Fatal Error")
                fsDat.Close()
                InputFileTitle = ""
                flxMessage.Visible = False
                Exit Sub
            End If

            ' The array gets indices 0..2*Nloc; the loop below fills only 0..Nloc-1.
            ReDim LocMessage(2 * LocHeader.Nloc)

            ' Each Delete menu is shown only for the optional results that the header marks as
            ' stored.
            mnuDeleteExtArgos.Visible = LocHeader.ExtArgosEnabled
            mnuDeleteKalman.Visible = LocHeader.KFTrackEnabled
            mnuDeleteUKFSST.Visible = LocHeader.UKFSSTEnabled
            mnuDeleteTrackit.Visible = LocHeader.TrackitEnabled
            mnuDeleteTrackitSST.Visible = LocHeader.TrackitSSTEnabled
            mnuRemoveCalLat.Enabled = LocHeader.LatCalibrated
            mnuManualCalibration.Enabled = LocHeader.LatCalibrated
            ' Single and all-record lat/long need every longitude processed, plus either an
            ' existing calibration or an instrument that can be auto-calibrated.
            mnuLatLong1.Enabled = (LocHeader.LongAllProcessed) And (LocHeader.LatCalibrated Or CanBeAutoCalibrated(LocHeader.Instrument))
            mnuLatLongAll.Enabled = mnuLatLong1.Enabled
            mnuDefaultCalLat.Enabled = CanBeAutoCalibrated(LocHeader.Instrument)
            mnuLong360.Checked = LocHeader.Use360long
            LatIsCalibrated = LocHeader.LatCalibrated
            ' A MaxDeltaCC of 0 is taken to mean the filter was never set, so all three thresholds
            ' get defaults. Dirty is set so the change gets saved.
            If LocHeader.Filter.MaxDeltaCC = 0 Then 'Set defaults filter values
                LocHeader.Filter.MaxDeltaCC = 50
                LocHeader.Filter.MaxLatMSD = 5
                LocHeader.Filter.MaxLatU = 20
                Dirty = True
            End If

            pnlGraph.Visible = True
            txtComments.Visible = True
            txtSysComments.Visible = True

            ' nLL of 0 means unset. It becomes 9, or 12 when Source is at or below InputType.NOSE
            ' in that enumeration's order.
            If LocHeader.nLL = 0 Then
                LocHeader.nLL = 9
                If LocHeader.Source <= InputType.NOSE Then
                    LocHeader.nLL = 12
                End If
            End If

            ' Nloc records follow the header. In converted files each is read in the older layout
            ' and turned into V4LocFormat by its constructor.
            If V3Format Then
                V3Loc = New VxLocFormat
                For i = 0 To LocHeader.Nloc - 1
                    V3Loc = fbf.Deserialize(fsDat)
                    LocMessage(i) = New V4LocFormat(V3Loc) 'Move the V3Loc values to the newer structure V4LocFormat
                Next i
            Else
                For i = 0 To LocHeader.Nloc - 1
                    LocMessage(i) = fbf.Deserialize(fsDat)
                Next i
            End If

            ' The order after the records is fixed: calibration, then the ExtArgos locations,
            ' Kalman parameters and UKFSST parameters, each only when its header flag is set.
            ' Reading them in any other order would misalign the stream.
            LatCal = fbf.Deserialize(fsDat)

            If LocHeader.ExtArgosEnabled Then
                LocalLocations = fbf.Deserialize(fsDat)
            End If
            If LocHeader.KFTrackEnabled Then
                ' A failed read of the Kalman parameters falls back to a default object and does
                ' not abort the load.
                Try
                    LastKFTrackParam = fbf.Deserialize(fsDat)
                Catch
                    LastKFTrackParam = New KFTrackParam
                End Try
            Else
                LastKFTrackParam = New KFTrackParam
            End If
            If LocHeader.UKFSSTEnabled Then
                Try
                    LastUKFSSTParam = fbf.Deserialize(fsDat)
                Catch
                    LastUKFSSTParam = New UKFSSTParams()
                End Try
            Else
                LastUKFSSTParam = New UKFSSTParams()
            End If
        Finally
            fsDat.Close()
        End Try
        ' A converted file is saved at once through the Save handler, so it is stored in the
        ' current layout.
        If V3Format Then mnuFileSave_Click(Nothing, Nothing)
        ' The backup overwrites any existing .wcgb and is taken after the possible save.
        My.Computer.FileSystem.CopyFile(InputFile, BackupFile, True)

        ' If either bound is zero, the depth window defaults to 87..95, with the Ekstrom limits
        ' chosen over the Hill limits.
        If (LocHeader.maxZ = 0) Or (LocHeader.minZ = 0) Then 'set values of window for estimating culmination depth to default range if no values are specified
            LocHeader.minZ = 87
            LocHeader.maxZ = 95
            LocHeader.HillLimits = False
            LocHeader.EkstromLimits = True
        End If

        setupForm()

        ' When launched from the extraction program, processing continues automatically. If
        ' longitudes are unfinished they are all run, and a fresh lat/long pass follows once they
        ' complete. If only latitudes are unfinished, lat/long resumes with restart True.
        If InvokedByDAP Then
            Me.Text = "WC-DAP Global Position Estimator - " & wcgFile
            If Not LocHeader.LongAllProcessed Then
                LongitudeAll(True)
                If LocHeader.LongAllProcessed Then
                    LatLongAll(False)
                End If
            ElseIf Not LocHeader.LatAllProcessed Then
                LatLongAll(True)
            End If
        Else
            Me.Text = "SyneNia Global Position Estimator - " & wcgFile
        End If
        ' The view jumps to the first record and the axes are rescaled to the loaded data.
        cmdFirst_Click(cmdFirst, New System.EventArgs())
        cmdUpdateAxes_Click(Me, New System.EventArgs())

        InputType = Inputs.WCG2
        Saved = False

        mnuFileAbort.Enabled = True
        mnuFileRestart.Enabled = True
        Exit Sub
' This block is reached only from a cancelled open dialog. It returns the form to its no-file
' state, leaving only Settings and LatLon available among the menus touched here.
ExitFromLoad:

        pnlGraph.Visible = False
        flxMessage.Visible = False
        tsAccept.Visible = False
        txtComments.Enabled = False
        fraControls.Visible = False
        mnuFileSave.Enabled = False
        mnuFileSaveAs.Enabled = False
        mnuFileExport.Enabled = False
        mnuExportKML.Enabled = False
        mnuKalman.Enabled = False
        mnuExportTrackit.Enabled = False
        mnuCleanup.Enabled = False
        mnuSettings.Enabled = True
        mnuLatLon.Enabled = True
        mnuFileAbort.Enabled = False
        mnuFileRestart.Enabled = False
        pnlMSDGraph.Visible = False
        fraHemisphere.Visible = False
        txtComments.Visible = False
        txtSysComments.Visible = False
        InputFileTitle = ""
        If fsDat IsNot Nothing Then
            fsDat.Close()
            fsDat = Nothing
        End If
        InputType = Inputs.DONTKNOW

    End Sub

    Public Sub mnuFileLoad_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFileLoad.Click
        ' Argument 0 selects the open-dialog path.
        FileLoadWCG2(0)
    End Sub
    Public Sub mnuKalman_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuKalman.Click
        frmKalmanInterface.Show()
    End Sub

    ''' <summary>
    ''' Refines the current record CLoc by alternating Longitude1 and Latitude1 until a pass leaves
    ''' both coordinates unchanged, for at most six passes. LMMSD keeps the lowest LatMSD seen.
    ''' </summary>
    Public Sub mnuLatLong1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuLatLong1.Click
        Dim i As Short
        Dim eLat As Single
        Dim eLon As Single
        Dim LMMSD As Single
        eLat = LocMessage(CLoc).Latitude
        eLon = LocMessage(CLoc).Longitude
        LMMSD = 9999
        Latitude1()
        i = 0
        Do
            Longitude1()
            Latitude1()
            ' Convergence uses exact Single equality, so a pass must reproduce both values bit for
            ' bit.
            If eLat = LocMessage(CLoc).Latitude And eLon = LocMessage(CLoc).Longitude Then Exit Do
            eLat = LocMessage(CLoc).Latitude
            eLon = LocMessage(CLoc).Longitude
            If LocMessage(CLoc).LatMSD < LMMSD Then LMMSD = LocMessage(CLoc).LatMSD
            i = i + 1
        Loop While i <= 5
        ' i reaches 6 only when all six passes (i=0..5) ran without an Exit Do.
        If i = 6 Then
            LocMessage(CLoc).Comments = "Location did not converge"
            txtComments.Text = "Location did not converge"
            i = 0
            Do
                If eLat = LocMessage(CLoc).Latitude And eLon = LocMessage(CLoc).Longitude Then Exit Do
                eLat = LocMessage(CLoc).Latitude
                eLon = LocMessage(CLoc).Longitude
                If LocMessage(CLoc).LatMSD <= LMMSD Then Exit Do
                Longitude1()
                Latitude1()
                i = i + 1
            Loop While i <= 5
        ElseIf LocMessage(CLoc).Comments.Trim = "Location did not converge" Then
            LocMessage(CLoc).Comments = ""
            txtComments.Text = ""
        End If
        Redraw(False, False, 0)

        ' LatAllProcessed is set only if every record not rejected by the filter or by the user
        ' has LatProcessed; the first one lacking it ends the method.
        For i = 0 To LocHeader.Nloc - 1
            If (LocMessage(i).Rejected = False) And (LocMessage(i).UserRejected = False) Then
                If LocMessage(i).LatProcessed = False Then
                    Exit Sub
                End If
            End If
        Next
        LocHeader.LatAllProcessed = True
    End Sub
    ''' <summary>
    ''' When latitudes are unfinished but some accepted record is already processed, the user is
    ''' asked to resume. Yes passes restart True, No reruns everything, and with none processed a
    ''' full run follows directly.
    ''' </summary>
    Public Sub mnuLatLongAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuLatLongAll.Click
        Dim MBoxMessage As Microsoft.VisualBasic.MsgBoxResult

        If LocHeader.LatAllProcessed = False Then
            Dim i As Short
            For i = 0 To LocHeader.Nloc - 1
                If Not LocMessage(i).Rejected And Not LocMessage(i).UserRejected And LocMessage(i).LatProcessed Then
                    MBoxMessage = MessageBox.Show("Latitudes were only partially processed, do you wish to continue where you left off?", "Latitudes partially processed", MessageBoxButtons.YesNo)
                    LatLongAll(MBoxMessage = MsgBoxResult.Yes)
                    Exit Sub
                End If
            Next
        End If
        LatLongAll(False)

    End Sub

    ''' <summary>
    ''' Runs lat/long refinement over all records, with up to five Longitude1/Latitude1 passes each.
    ''' Each new position is checked against all earlier positions of that record, and records that
    ''' never repeat are listed in one message at the end.
    ''' </summary>
    Public Sub LatLongAll(restart As Boolean)
        Dim i As Short
        Dim j As Short
        Dim bstNum As Short
        Dim eLat(5) As Single
        Dim bestMSD As Single
        Dim eLon(5) As Single
        Dim MBoxMessage As String

        ' Without a calibration, the default calibration handler is run before any record is
        ' refined.
        If LocHeader.LatCalibrated = False Then
            mnuDefaultCalLat.Tag = "x"
            mnuDefaultCalLat_Click(mnuDefaultCalLat, Nothing)
            mnuDefaultCalLat.Tag = ""
        End If

        ' The abort controls shown here can set AbortAutoRun; it is checked before each record,
        ' and DoEvents lets those clicks be handled.
        AbortAutoRun = False
        mnuAbort.Visible = True
        frmLocation.cmdAbort.Visible = True
        frmLocation.tabGraph.SelectedIndex = 1
        frmLocation.pctPlotLat.Focus()

        frmLocation.LastLoc = -1
        MBoxMessage = "The following messages' location did not converge:" & vbCrLf

        Dim MBoxflag As Boolean = False
        ' The plot is drawn and snapshotted, and the per-pass points are then added onto the saved
        ' buffers.
        Redraw(False, False, 1)
        frmLocation.SaveGraph()
        frmLocation.LastLoc = -1 'Set this to avoid accidentally plotting a point on the buffers in frmLocation that weren't saved with the SaveGraph command
        ' The loop variable is CLoc itself, the shared current-record index that Longitude1 and
        ' Latitude1 work on.
        For CLoc = 0 To LocHeader.Nloc - 1
            If AbortAutoRun Then Exit For
            ' With restart False, every record not rejected by the filter is run, including
            ' user-rejected ones. With restart True, only records that are neither user-rejected
            ' nor already processed are run.
            If (LocMessage(CLoc).Rejected = False) And _
               (restart = False Or (restart And LocMessage(CLoc).UserRejected = False And _
                LocMessage(CLoc).LatProcessed = False)) Then

                bestMSD = 99999
                System.Windows.Forms.Application.DoEvents()
                ' Already processed records skip the initial latitude, so a pass starts from their
                ' stored estimate.
                If (LocMessage(CLoc).LatProcessed = False) Then Latitude1()
                eLon(0) = LocMessage(CLoc).Longitude
                eLat(0) = LocMessage(CLoc).Latitude
                For i = 1 To 5
                    Longitude1()
                    Latitude1()
                    frmLocation.AddPointToSavedGraph(False)
                    ' Each new position is compared with every earlier one, so a return to any
                    ' previous estimate also ends the passes. A match leaves j < i; without one, j
                    ' ends at i.
                    For j = 0 To i - 1
                        If eLat(j) = LocMessage(CLoc).Latitude And eLon(j) = LocMessage(CLoc).Longitude Then Exit For
                    Next
                    If j < i Then Exit For
                    eLat(i) = LocMessage(CLoc).Latitude
                    eLon(i) = LocMessage(CLoc).Longitude
                    If LocMessage(CLoc).LatMSD < bestMSD Then
                        bestMSD = LocMessage(CLoc).LatMSD
                        bstNum = i
                    End If
                Next i
                ' i is 6 only when all five passes finished without finding a repeat.
                If i = 6 Then
                    LocMessage(CLoc).Comments = "Location did not converge"
                    If MBoxflag Then
                        MBoxMessage = MBoxMessage & ", "
                    End If
                    ' The record index is appended to the list reported at the end.
                    MBoxMessage = MBoxMessage & CLoc
                    MBoxflag = True
                    ' bstNum is the pass with the lowest LatMSD, and eLat/eLon(bstNum-1) is the
                    ' position that pass started from. One more pass from there reproduces it;
                    ' e.g. bstNum 3 restores eLat(2). When bstNum is 5, the current values already
                    ' come from that pass.
                    If bstNum <> 5 Then
                        LocMessage(CLoc).Longitude = eLon(bstNum - 1)
                        LocMessage(CLoc).Latitude = eLat(bstNum - 1)
                        Longitude1()
                        Latitude1()
                    End If
                ElseIf LocMessage(CLoc).Comments.Trim = "Location did not converge" Then
                    LocMessage(CLoc).Comments = ""
                End If
                ' A final point is added to the saved graph for each processed record, after the
                ' per-pass points added with False.
                frmLocation.AddPointToSavedGraph(True)
            End If
        Next
        cmdFirst_Click(cmdFirst, New System.EventArgs())
        Redraw(False, False, 0)
        mnuAbort.Visible = False
        frmLocation.cmdAbort.Visible = False
        Dirty = True
        ' Completion is set whenever the run was not aborted, even if some records did not
        ' converge.
        LocHeader.LatAllProcessed = Not AbortAutoRun
        ' The non-convergence list is shown only when something failed and Quiet is off.
        If MBoxflag And Not Quiet Then MsgBox(MBoxMessage, MsgBoxStyle.Information)
    End Sub

    Public Sub mnuLicense_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuLicense.Click
        frmLicense.ShowDialog()
    End Sub
End Class
