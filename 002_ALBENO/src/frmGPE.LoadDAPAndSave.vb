' Loads a light-location output file (`-LightLoc.csv` or `.wcll`) and tallies its lines per
' deployment ID. It runs longitude fitting over the location messages, saves the session by binary
' serialization and clears latitude calibration. The routines share form-level state: `LocHeader`
' and the `LocMessage` array, the current index `CLoc`, the `Dirty` flag, and the path fields
' `OutputFileBaseName`, `wcgPath` and `wcgFile`. `FileLoadDAP` sets `OutputFileBaseName`, which
' `mnuFileSaveAs_Click` uses to propose a name. `mnuFileSave_Click` needs `wcgFile` (unless
' invoked by DAP) and otherwise hands off to Save As, which sets it and calls Save back.
#Region "Imports"

Imports System.IO
Imports System.Math
Imports System.Object
Imports System.Runtime.Serialization.Formatters.Binary
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Imports MathLibX.myMath
Imports MathLibX.satelliteT

#End Region ' Imports

Partial Friend Class frmGPE
    Inherits System.Windows.Forms.Form

#Region "Variable Declarations"

#End Region ' Variable Declarations

#Region "File processing"

    ''' <summary>
    ''' The index picks the source: 0 opens the dialog at `DAPpath` with the last file, 1 opens it
    ''' at `RetrieverProject` with no name, and 2 or more uses `DroppedFile` without a dialog. After
    ''' the header, every line is read on file channel 1 and counted against its DeployID. If only
    ''' one ID is found, processing starts at once.
    ''' </summary>
    Private Sub FileLoadDAP(ByRef index As Short)

        Dim FirstDate As Date
        Dim DayCol As Short
        Dim IdCol As Short
        Dim n As Short
        Dim ThisID As String
        Dim TextLine As String

        On Error GoTo Err_Load

        lblTermsOfUse.Visible = False

        ' Unsaved work is saved first. A False result from `SaveWCG2` abandons the load and leaves
        ' the grid and plot as they were.
        If Dirty Then
            If Not SaveWCG2() Then
                Exit Sub
            End If
            flxMessage.Rows = 1
            gPlot.Clear()
        End If

        If index < 2 Then

            CDOpen.Filter = "DAP Output Files (*-LightLoc.csv, *.wcll)|*-Lightloc.csv;*.wcll"
            CDOpen.InitialDirectory = DAPpath
            CDOpen.FileName = DAPfile
            If index = 1 Then
                CDOpen.InitialDirectory = RetrieverProject
                CDOpen.FileName = ""
            End If
            CDOpen.Title = "Open DAP output files to process"
            CDOpen.DefaultExt = "wcll"
            CDOpen.CheckFileExists = True
            CDOpen.CheckPathExists = True
            ' Cancel jumps to `Exit_Load`, which hides the same panels and clears the title as the
            ' error path does.
            If CDOpen.ShowDialog() = DialogResult.Cancel Then
                ' User selected cancel button
                GoTo Exit_Load
            End If

            Dim info As New FileInfo(CDOpen.FileName)
            DAPpath = info.DirectoryName
            DAPfile = New FileInfo(CDOpen.FileName).Name
            InputFile = CDOpen.FileName

            ' The match is case-insensitive and only needs the text somewhere in the path. The
            ' suffix lengths are 13 for "-lightloc.csv" and 5 for ".wcll", e.g.
            ' "C:\d\tag-LightLoc.csv" becomes "C:\d\tag". A name matching neither leaves the three
            ' name fields unchanged.
            If InStr(LCase(CDOpen.FileName), "-lightloc.csv") > 0 Then
                InputFilename = Strings.Left(CDOpen.FileName, Len(CDOpen.FileName) - 13)
                OutputFileBaseName = Strings.Left(CDOpen.FileName, Len(CDOpen.FileName) - 13)
                InputFileTitle = Strings.Left(DAPfile, Len(DAPfile) - 13)
            ElseIf InStr(LCase(CDOpen.FileName), ".wcll") > 0 Then
                InputFilename = Strings.Left(CDOpen.FileName, Len(CDOpen.FileName) - 5)
                OutputFileBaseName = Strings.Left(CDOpen.FileName, Len(CDOpen.FileName) - 5)
                InputFileTitle = Strings.Left(DAPfile, Len(DAPfile) - 5)
            End If

        Else ' index >= 2

            ' When invoked by DAP, `DAPpath` and `DAPfile` keep the values they already hold; only
            ' a user drop updates them.
            InputFile = DroppedFile
            If Not InvokedByDAP Then
                Dim droppedInfo As New FileInfo(InputFile)
                DAPpath = droppedInfo.DirectoryName
                DAPfile = New FileInfo(InputFile).Name
            End If

            If InStr(LCase(DroppedFile), "-lightloc.csv") > 0 Then
                InputFilename = Strings.Left(DroppedFile, Len(DroppedFile) - 13)
                OutputFileBaseName = Strings.Left(DroppedFile, Len(DroppedFile) - 13)
            ElseIf InStr(LCase(DroppedFile), ".wcll") > 0 Then
                InputFilename = Strings.Left(DroppedFile, Len(DroppedFile) - 5)
                OutputFileBaseName = Strings.Left(DroppedFile, Len(DroppedFile) - 5)
            End If

            ' The title drops the directory and its separator. For "C:\d\tag" the directory "C:\d"
            ' has length 4, so `Mid` from position 6 gives "tag".
            InputFileTitle = Mid(InputFilename, 2 + Len(New FileInfo(InputFilename).DirectoryName))

        End If  ' index < 2

        ' Channel 1 is closed first so a handle left open by an earlier failed load does not make
        ' `FileOpen` fail.
        FileClose(1)
        FileOpen(1, InputFile, OpenMode.Input, OpenAccess.Read, OpenShare.Shared)

        fraDAP.Visible = True
        lblCaption.Text = InputFile
        pbProcessed.Maximum = 100

        ' Tallies from any previous file are cleared so IDs and counts start from zero.
        Array.Clear(ID, 0, ID.Length)
        Array.Clear(idcnt, 0, idcnt.Length)
        Array.Clear(idYear, 0, idYear.Length)
        NumIds = 0
        cboIDs.Items.Clear()

        ' `findCol` searches the header line. When no "Day" column exists (-1), a "Date" column is
        ' used instead.
        TextLine = GetTitle(1)
        IdCol = findCol(TextLine, "DeployID")
        DayCol = findCol(TextLine, "Day")
        If DayCol = -1 Then
            DayCol = findCol(TextLine, "Date")
        End If

        Do While Not EOF(1)

            TextLine = LineInput(1)
            ThisID = GetSubString(TextLine, IdCol)

            ' The loop stops at the matching slot. With no match `n` ends one past `NumIds`, the
            ' test on the following lines sees a mismatch, and the ID is appended at `NumIds`.
            For n = 0 To NumIds
                If ThisID = ID(n) Then
                    Exit For
                End If
            Next n

            If ThisID <> ID(n) Then
                ID(NumIds) = ThisID
                idcnt(NumIds) = 1
                ' The year comes only from the first line of each ID. The day column is parsed
                ' with `Val` as an OLE Automation date number.
                FirstDate = Date.FromOADate(Val(GetSubString(TextLine, DayCol)))
                idYear(NumIds) = Year(FirstDate)
                NumIds = NumIds + 1
            Else
                idcnt(n) = idcnt(n) + 1
            End If

        Loop    ' Not EOF(1)

        If NumIds > 0 Then
            For n = 0 To NumIds - 1
                cboIDs.Items.Add(ID(n) & " msg count = " & idcnt(n))
                ' Each combo item carries its ID's year as item data, so the year can be read back
                ' from the selected entry.
                VB6.SetItemData(cboIDs, n, idYear(n))
            Next n
            cboIDs.SelectedIndex = 0
        End If

        FileClose(1)

        ' A single deployment needs no choice, so its processing is started directly, as if the
        ' process button were clicked.
        If NumIds = 1 Then
            Call cmdProcessDAP_Click(Nothing, New System.EventArgs)
        End If

        Me.Refresh()
        fraDAP.BringToFront()

        ' A successful load exits here so the DAP frame stays visible and the cleanup below is
        ' skipped.
        Exit Sub

' After the message, control falls through into the same cleanup used for Cancel.
Err_Load:
        MsgBox("Error: " & InputFile & vbCrLf & Err.Description, MsgBoxStyle.OkOnly)

Exit_Load:
        Me.Cursor = Cursors.Default
        fraDAP.Visible = False
        pnlGraph.Visible = False
        flxMessage.Visible = False
        tsAccept.Visible = False
        fraControls.Visible = False
        InputFileTitle = ""
        pnlMSDGraph.Visible = False
        fraHemisphere.Visible = False
        txtComments.Visible = False
        txtSysComments.Visible = False
        mnuFile.Enabled = True
        FileClose(1)

    End Sub    ' frmGPE.FileLoadDAP

    ''' <summary>
    ''' The plain menu opens the dialog at the last DAP folder and file.
    ''' </summary>
    Public Sub mnuLoadDAP_Click(
    eventSender As System.Object, eventArgs As System.EventArgs) _
    Handles mnuLoadDAP.Click

        Call FileLoadDAP(0)

    End Sub

    ''' <summary>
    ''' The retriever menu opens the dialog at the retriever project folder with no file
    ''' preselected.
    ''' </summary>
    Public Sub mnuLoadDAPretriever_Click(
    eventSender As System.Object, eventArgs As System.EventArgs) _
    Handles mnuLoadDAPretriever.Click

        Call FileLoadDAP(1)

    End Sub

#End Region ' File Processing

#Region "Longitude"

    ''' <summary>
    ''' If longitudes are not marked complete, the user is offered a resume. The offer is made when
    ''' some usable message (neither rejected nor user-rejected) already has a nonzero
    ''' `MidSomething`. The question is asked once, at the first such message. Otherwise, or when
    ''' everything is complete, the full run starts from scratch.
    ''' </summary>
    Public Sub mnuLongitudeAll_Click(
    eventSender As System.Object, eventArgs As System.EventArgs) _
    Handles mnuLongitudeAll.Click

        Dim n As Short
        Dim RetVal As Short

        If Not LocHeader.LongAllProcessed Then

            For n = 0 To LocHeader.Nloc - 1

                If Not LocMessage(n).Rejected _
                And Not LocMessage(n).UserRejected _
                And LocMessage(n).MidSomething.ToOADate <> 0 Then

                    RetVal = MessageBox.Show(
                        "Longitudes were only partially processed, " _
                        & "do you wish to continue where you left off?",
                        "Longitudes partially processed", MessageBoxButtons.YesNo)

                    Call LongitudeAll(RetVal = vbYes)
                    Exit Sub

                End If

            Next    ' n = 0 To LocHeader.Nloc - 1

        End If

        Call LongitudeAll(False)

    End Sub    ' frmGPE.mnuLongitudeAll_Click

    ''' <summary>
    ''' Processes messages in order, using the shared `CLoc` as the loop variable so that
    ''' `DisplayRecord` and the fitting routines see the current message. `On Error Resume Next`
    ''' makes a failing step skip silently and the loop continue.
    ''' </summary>
    Public Sub LongitudeAll(ByVal restart As Boolean)

        On Error Resume Next

        AbortAutoRun = False
        mnuAbort.Visible = True
        frmLocation.cmdAbort.Visible = True
        frmLocation.tabGraph.SelectedIndex = 0
        Call tsbAccept_Click(Me, New System.EventArgs)
        tsAccept.Tag = ""
        frmLocation.LastLoc = -1

        Call Redraw(False, False, 1)
        Call frmLocation.SaveGraph()
        frmLocation.LastLoc = -1

        For CLoc = 0 To LocHeader.Nloc - 1

            ' `AbortAutoRun` is checked before each message. The `DoEvents` call later in the loop
            ' lets an Abort click set it.
            If AbortAutoRun Then
                Exit For
            End If

            ' `And` binds tighter than `Or`, so this reads: not Rejected, and either not
            ' restarting, or not user-rejected with `MidSomething` still zero. A fresh run
            ' therefore also refits user-rejected messages; a restart only touches unfitted ones.
            If Not LocMessage(CLoc).Rejected _
            And ((Not restart) _
            Or (restart) _
            And Not LocMessage(CLoc).UserRejected _
            And LocMessage(CLoc).MidSomething.ToOADate = 0) Then

                ' The order matters: show the record, fit dawn/dusk at its current position,
                ' compute, then accept the longitude.
                Call DisplayRecord(False)

                Call FitDawnDusk(LocMessage(CLoc).Latitude,
                    LocMessage(CLoc).Longitude)
                Call CalculateLongitude(False, True)
                Call AcceptLongitude()

                ' A chi-square above 10000 rejects the message only while latitude is
                ' uncalibrated. Its grid row (`CLoc + 1`, row 0 being the header) is hidden by
                ' setting its height to 0.
                If LonChisq > 10000 _
                And Not LocHeader.LatCalibrated Then

                    LocMessage(CLoc).Rejected = 1
                    flxMessage.set_RowHeight(CLoc + 1, 0)
                    LocMessage(CLoc).SysComments =
                        "Message rejected because longitude could not be " _
                        & "calculated (stDev = " _
                        & LonChisq & ")"

                Else

                    Call frmLocation.AddPoint(True)

                End If

                txtSysComments.Text = LocMessage(CLoc).SysComments.TrimEnd()
                Windows.Forms.Application.DoEvents()

            Else ' not LocMessage(CLoc).Rejected, etc.

                ' For skipped messages, column 1 gets the date. Dawn is written after dusk, so
                ' dawn wins when both are set. Column 2 is cleared.
                With LocMessage(CLoc)

                    If .Dusk.TimeDate(0) <> Date.FromOADate(0) Then
                        flxMessage.set_TextMatrix(CLoc + 1, 1,
                            Format(.Dusk.TimeDate(0), "dd-MMM-yy"))
                    End If
                    If .Dawn.TimeDate(0) <> Date.FromOADate(0) Then
                        flxMessage.set_TextMatrix(CLoc + 1, 1,
                            Format(.Dawn.TimeDate(0), "dd-MMM-yy"))
                    End If

                    flxMessage.set_TextMatrix(CLoc + 1, 2, "")

                End With    ' LocMessage(CLoc)

            End If

        Next    ' CLoc

        ' The Accept button's `Tag` was blanked for the run and is restored here before returning
        ' to the first record.
        tsAccept.Tag = "Accept"
        Call cmdFirst_Click(cmdFirst, New System.EventArgs)

        Call Redraw(False, False, 0)
        Dirty = True

        mnuAbort.Visible = False
        frmLocation.cmdAbort.Visible = False

        ' An aborted run leaves the flag False so that the next menu click offers to resume.
        ' Lat/long processing is enabled only after a complete run and when latitude is calibrated
        ' or the instrument can be auto-calibrated.
        LocHeader.LongAllProcessed = Not AbortAutoRun

        mnuLatLong1.Enabled = LocHeader.LongAllProcessed _
            And (LocHeader.LatCalibrated _
            Or CanBeAutoCalibrated(LocHeader.Instrument))
        mnuLatLongAll.Enabled = mnuLatLong1.Enabled

    End Sub    ' LongitudeAll

#End Region ' Longitude

#Region "Save Track"

    ''' <summary>
    ''' The write order is: header, exactly `Nloc` messages, `LatCal`, then `LocalLocations`,
    ''' `LastKFTrackParam` and `LastUKFSSTParam`, each present only when its header flag is set. A
    ''' reader must deserialize in that same order and apply the same flags.
    ''' </summary>
    Public Sub mnuFileSave_Click(
    eventSender As System.Object, eventArgs As System.EventArgs) _
    Handles mnuFileSave.Click

        Dim SaveFile As String
        Dim fs As FileStream
        Dim formatter As BinaryFormatter
        Dim n As Short

        ' When invoked by DAP, the file is written beside the input as `base.wcg2` with no prompt.
        If InvokedByDAP Then
            SaveFile = OutputFileBaseName & ".wcg2"
        Else

            ' Get name of file to save from user if not available
            If (wcgFile = "") Then
                ' With no file name yet, Save As asks for one and calls this routine back, so this
                ' call exits.
                Call mnuFileSaveAs_Click(mnuFileSaveAs, Nothing)
                Exit Sub
            Else

                SaveFile = wcgPath & "\" & wcgFile
            End If

        End If

        ' `FileMode.Create` overwrites an existing file of that name.
        fs = New FileStream(SaveFile, FileMode.Create, FileAccess.Write)

        formatter = New BinaryFormatter

        Try
            formatter.Serialize(fs, LocHeader)

            For n = 0 To LocHeader.Nloc - 1
                formatter.Serialize(fs, LocMessage(n))
            Next    ' n = 0 To LocHeader.Nloc - 1

            ' Save values for LatCal, LocalLocations
            formatter.Serialize(fs, LatCal)
            If LocHeader.ExtArgosEnabled AndAlso LocalLocations IsNot Nothing Then
                formatter.Serialize(fs, LocalLocations)
            End If
            If LocHeader.KFTrackEnabled Then
                formatter.Serialize(fs, LastKFTrackParam)
            End If
            If LocHeader.UKFSSTEnabled Then
                formatter.Serialize(fs, LastUKFSSTParam)
            End If

        Finally
            ' The stream is closed even if serialization throws. The exception still propagates,
            ' so `Dirty` and `Saved` are left unchanged.
            fs.Close()
        End Try

        Dirty = False
        formatter = Nothing
        fs = Nothing
        Saved = True

    End Sub    ' frmGPE.mnuFileSave_Click

    ''' <summary>
    ''' Errors jump to `Err_Open`. The success path also falls through to that label, but
    ''' `Err.Number` is then 0 and no message is shown.
    ''' </summary>
    Public Sub mnuFileSaveAs_Click(
    eventSender As System.Object, eventArgs As System.EventArgs) _
    Handles mnuFileSaveAs.Click

        On Error GoTo Err_Open

        With CDSave

            .Filter = "WC Geolocation files (*.wcg2)|*.wcg2"
            ' The proposal is the input's folder with the base name plus ".wcg2".
            .InitialDirectory = New FileInfo(OutputFileBaseName).DirectoryName
            .FileName = New FileInfo(OutputFileBaseName & ".wcg2").Name
            .DefaultExt = "wcg2"
            .Title = "Save Geolocation data for later analysis"
            .OverwritePrompt = True
            If .ShowDialog() = DialogResult.Cancel Then
                ' User selected cancel button

                Exit Sub

            Else ' not .ShowDialog() = vbCancel

                Dim info = New FileInfo(.FileName)
                wcgPath = info.DirectoryName
                wcgFile = New FileInfo(.FileName).Name
                ' The new base name is the chosen path without its last extension, e.g.
                ' "C:\d\run.wcg2" becomes "C:\d\run".
                OutputFileBaseName = Strings.Left(.FileName, .FileName.LastIndexOf("."))

            End If  ' .ShowDialog() = vbCancel

        End With    ' CDSave

        ' The 5 characters removed are ".wcg2".
        InputFileTitle = Strings.Left(wcgFile, Len(wcgFile) - 5)

        Call mnuFileSave_Click(Me, Nothing)

        mnuFileSave.Enabled = True

' Any error jumps here and ends the routine with a message.
Err_Open:
        If Err.Number <> 0 Then MsgBox("The file could not be saved:" & vbNewLine & Err.Description, MsgBoxStyle.Critical, "Save As")

    End Sub    ' frmGPE.mnuFileSaveAs_Click

#End Region ' Save Track

#Region "Latitude"

    ''' <summary>
    ''' `CurrentLatRecord` is reset to -1 before the latitude calculations, then the current message
    ''' is marked latitude-processed.
    ''' </summary>
    Public Sub Latitude1()

        CurrentLatRecord = -1    ' Search for goodRecords
        ' Use visually selected record or
        ' otherwise pick first good valued one!
        Call calcLatMSDfromDDfits()
        Call FindBestLatitude()
        Call DisplayRecord(False)
        Me.Refresh()
        LocMessage(CLoc).LatProcessed = True

    End Sub    ' frmGPE.Latitude1

    Public Sub mnuLLParameters_Click(
    eventSender As System.Object, eventArgs As System.EventArgs) _
    Handles mnuLLParameters.Click

        frmLLParameters.ShowDialog()

    End Sub    ' frmGPE.mnuLLParameters_Click

#End Region ' Latitude

#Region "More"

    Public Sub mnuLong360_Click(
    eventSender As System.Object, eventArgs As System.EventArgs) _
    Handles mnuLong360.Click

        ' Toggles the longitude range flag. It then reformats the longitudes, syncs the check mark
        ' and updates the axes.
        LocHeader.Use360long = Not LocHeader.Use360long
        Call ReformatLong()
        mnuLong360.Checked = LocHeader.Use360long
        Call cmdUpdateAxes_Click(cmdUpdateAxes, New System.EventArgs)
        Dirty = True

    End Sub    ' frmGPE.mnuLong360_Click

    ''' <summary>
    ''' Fits the current message. If any usable message is still unfitted (`MidSomething` zero), it
    ''' returns early. Otherwise it marks longitudes complete and enables lat/long processing on the
    ''' same calibration test used after a full run.
    ''' </summary>
    Public Sub mnuLongitude1_Click(
    eventSender As System.Object, eventArgs As System.EventArgs) _
    Handles mnuLongitude1.Click

        Dim n As Short

        Call Longitude1()

        Call Redraw(False, False, 0)

        For n = 0 To LocHeader.Nloc - 1

            If Not LocMessage(n).Rejected _
            And Not LocMessage(n).UserRejected _
            AndAlso LocMessage(n).MidSomething.ToOADate = 0 Then

                Exit Sub

            End If

        Next    ' n

        LocHeader.LongAllProcessed = True

        mnuLatLong1.Enabled = LocHeader.LatCalibrated _
            Or CanBeAutoCalibrated(LocHeader.Instrument)
        mnuLatLongAll.Enabled = mnuLatLong1.Enabled

    End Sub    ' frmGPE.mnuLongitude1_Click

    ''' <summary>
    ''' Applies the same three steps as one pass of the loop in `LongitudeAll`, to message `CLoc`
    ''' only.
    ''' </summary>
    Public Sub Longitude1()

        Call FitDawnDusk(LocMessage(CLoc).Latitude, LocMessage(CLoc).Longitude)
        Call CalculateLongitude(False, True)
        Call AcceptLongitude()
        Dirty = True

    End Sub    ' Longitude1

    Public Sub mnuManualCalibration_Click(
    eventSender As System.Object, eventArgs As System.EventArgs) _
    Handles mnuManualCalibration.Click

        frmManCal.Show()

    End Sub    ' frmGPE.mnuManualCalibration_Click

    Public Sub mnuOpenTrack_Click(
    eventSender As System.Object, eventArgs As System.EventArgs) _
    Handles mnuOpenTrack.Click

        With CDOpen

            .Filter = "Argos/Kalman files (*.csv)|*.csv"
            .InitialDirectory = wcgPath
            .FileName = ""
            .DefaultExt = "csv"
            .Title = "Read Argos/Kalman track files"
            .CheckFileExists = True
            .CheckPathExists = True
            ' The dialog result is ignored. Because `FileName` was cleared beforehand, a Cancel
            ' leaves it empty and nothing is loaded.
            .ShowDialog()

            If .FileName <> "" Then

                ' The chosen file is passed to `frmLocation.FileDrop` with -1 as its second
                ' argument.
                frmLocation.FileDrop(.FileName, -1)
                frmLocation.Activate()

            End If

        End With    ' CDOpen

    End Sub    ' frmGPE.mnuOpenTrack_Click

    Public Sub mnuRemoveCalLat_Click(
    eventSender As System.Object, eventArgs As System.EventArgs) _
    Handles mnuRemoveCalLat.Click

        Dim MsgResponse As Short
        Dim n As Short

        ' Clear all latitude calibrations, set latitudes and latitude-processing indicator to 0 (false)
        MsgResponse = MsgBox(
        "This will permanently remove all latitude calculations.  Continue?",
        MsgBoxStyle.YesNo Or MsgBoxStyle.OkOnly, "Uncalibrate")

        ' Only a No answer stops; any other response proceeds with the reset.
        If MsgResponse = vbNo Then
            Exit Sub
        End If

        LocHeader.LatCalibrated = False
        LatIsCalibrated = False

        ' Hides the five latitude columns by zero width and clears their text in columns 10 to 14.
        ' The "use dawn/dusk" column 6 is reset to "0" and column 7 to "0 | 0".
        With flxMessage
            .set_ColWidth(ColumnPosition.collat, 0)
            .set_ColWidth(ColumnPosition.colLatMSD, 0)
            .set_ColWidth(ColumnPosition.colLatU, 0)
            .set_ColWidth(ColumnPosition.colSLat, 0)
            .set_ColWidth(ColumnPosition.colNLat, 0)
            .Col = 0

            For n = 0 To LocHeader.Nloc - 1
                .set_TextMatrix(n + 1, 10, "")
                .set_TextMatrix(n + 1, 11, "")
                .set_TextMatrix(n + 1, 12, "")
                .set_TextMatrix(n + 1, 13, "")
                .set_TextMatrix(n + 1, 14, "")
                .set_TextMatrix(n + 1, 6, "0") ' reset use Dawn and use Dusk to 0 (false)
                .Row = n + 1 ' need to set this for CellBackColor that follows to affect the cell in question
                .CellBackColor = SystemColors.Control
                ' The per-message latitude results and cloud cover are zeroed so later latitude
                ' processing starts fresh.
                LocMessage(n).LatProcessed = False
                LocMessage(n).Latitude = 0
                LocMessage(n).LatMSD = 0
                LocMessage(n).LatSouth = 0
                LocMessage(n).LatNorth = 0
                LocMessage(n).LatOffset = 0
                LocMessage(n).Dusk.CloudCover = 0
                LocMessage(n).Dawn.CloudCover = 0
                .set_TextMatrix(n + 1, 7, "0 | 0")
            Next n

        End With

        ' Hide the southern/northern indicator
        fraHemisphere.Visible = False

        ' Hide the graph
        pnlMSDGraph.Visible = False

        'Update clicks stuff
        mnuLatLong1.Enabled = False
        mnuLatLongAll.Enabled = False
        mnuDefaultCalLat.Enabled = True

        ' Un-assign any Latitude Calibrations
        For I As Short = 0 To 3
            LatCal.entries(I).Index = -1
            LatCal.entries(I).Dawn.Enabled = False
            LatCal.entries(I).Dusk.Enabled = False
        Next

        ' Clear nondefault calibrations from graphs
        frmLocation.tabGraph.SelectedIndex = 0
        frmLocation.gPlotLat.Clear()
        frmLocation.pctPlotLatLon.BackColor = Drawing.Color.Aqua
        frmLocation.gPlotLatLon.Clear()
        frmLocation.AddMap()
        frmLocation.gPlotLat.Refresh()
        frmLocation.gPlotLatLon.Refresh()
        frmLocation.gPlotLat.Save(False)
        frmLocation.gPlotLatLon.Save(False)

    End Sub    ' frmGPE.mnuRemoveCalLat_Click

#End Region ' More

End Class    ' frmGPE
