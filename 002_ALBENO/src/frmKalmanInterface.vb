' Runs one of two Kalman filter engines (UKFSST or KFTrack) over the accepted location messages on
' a background thread, then writes the smoothed track back onto those messages. Process builds a
' NominalTrack table from LocHeader and LocMessage through GetDataForKalman. ExecuteKalman then
' stores the engine, parameters and SST source in fields and starts ExecuteKalmanThread. The
' engine reports through the IProgressReporter members, which pass text to the UI thread with
' Me.Invoke, and it polls CancelRequested. When the engine returns or throws,
' ProcessFinishedMethod runs on the UI thread and matches MostProbTrack rows to messages by
' position, so it must filter messages exactly as GetDataForKalman does.
Imports System.ComponentModel
Imports System.IO
Imports WindowsControlLibrary1
Imports SyneNia.UKFSSTDriver
Imports System.Threading
Imports SyneNia.UKFSSTDriver.UKFSSTDatFileMaker
Imports log4net
Public Class frmKalmanInterface
    Implements IProgressReporter

    ''' <summary>
    ''' Holds the NominalTrack input table and, after a run, the engine's MostProbTrack table;
    ''' Process replaces it with a new DataSet on every run.
    ''' </summary>
    Private dataSet As DataSet
    ''' <summary>
    ''' Backing field of ErrorString; it is set both by ReportError and by cmdCancel_Click, which
    ''' stores the marker text "Thread Aborted".
    ''' </summary>
    Private errorStr As String
    ''' <summary>
    ''' Set by cmdCancel_Click and returned by CancelRequested; the engine only stops if it polls
    ''' that method, because nothing here interrupts the thread.
    ''' </summary>
    Public cancelCurrentProcess As Boolean
    ''' <summary>
    ''' Backing field of EndedWithSuccess; ExecuteKalman sets it to True before each run, and
    ''' ReportError or an exception in ExecuteKalmanThread sets it to False.
    ''' </summary>
    Public success As Boolean
    Public possibleError As Boolean
    ''' <summary>
    ''' Fields from currentEngine to currentSstSource carry the run's arguments to
    ''' ExecuteKalmanThread, whose thread entry point takes no parameters.
    ''' </summary>
    Public currentEngine As KFilterRunner
    Public currentSstSource As String
    Private currentThread As Thread
    Private lastDialogResult As DialogResult
    Public Shared log As ILog
    ''' <summary>
    ''' The last two distinct error texts passed to Report, used to suppress repeats; Process clears
    ''' both before each run.
    ''' </summary>
    Public estr1 As String
    Public estr2 As String
    Public CurrentInputParam As KFilterParam
    Public CurrentOutputParam As KFilterParam
    ''' <summary>
    ''' Delegates bound in the Load handler and passed to Me.Invoke so the worker thread's reports
    ''' and the finish step run on the UI thread.
    ''' </summary>
    Public AddTextReportEvent As AddTextReportDelegate
    Public MessageUserEvent As MessageUserDelegate
    Public ShowFormEvent As ShowFormDelegate
    Public ProcessFinishedEvent As ProcessFinishedDelegate

    Private Sub frmKalmanInterface_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        filterParamFormInit.HideStdDevCol = True
        KfParamForm2.HideStdDevCol = False
        filterParamFormInit.Engine = KFilterParam.ENGINE_UKFSST
        KfParamForm2.Engine = KFilterParam.ENGINE_UKFSST
        log = log4net.LogManager.GetLogger("MyApp")
        ' Configures log4net from the application configuration; the logger is fetched first and
        ' is used by every later log call in this form.
        log4net.Config.XmlConfigurator.Configure()
        log.Debug("frmKalmanInterface_Load")
        'Check if Khints.rtf file is present in the folder and load it if present else diplay plain text.
        If Dir(My.Application.Info.DirectoryPath & "\Khints.rtf") <> "" Then
            txtHints.LoadFile(My.Application.Info.DirectoryPath & "\Khints.rtf")
        Else
            txtHints.Text = My.Application.Info.DirectoryPath & "\" & "KHints.rtf"
        End If

        'Set initial fix flags to zero. IE unless there are fixed deploy or popup lats, we don't fix it.
        Dim initParams As New UKFSSTParams

        ' The form's current values are the fallback; saved parameters from an earlier UKFSST run
        ' replace them when they hold any parameters.
        initParams = filterParamFormInit.GetParams
        If LastUKFSSTParam.NumParams > 0 Then
            initParams = LastUKFSSTParam
        End If
        ' A latitude magnitude under 99 means a deploy or popup position is known, so the filter
        ' fixes the first or last point only then; this overrides any saved flag.
        initParams.FixFirst = System.Math.Abs(LocHeader.Deploy.Lat) < 99
        initParams.FixLast = System.Math.Abs(LocHeader.Popup.Lat) < 99

        filterParamFormInit.SetFromParam(initParams)

        'Fix up the lastSstFileUsed to entirely avoid weird errors in the current KF code
        lastSSTfileUsed = ""
        ' These must be bound before any run starts, because every reporter callback invokes them.
        AddTextReportEvent = AddressOf AddTextReportMethod
        MessageUserEvent = AddressOf MessageUserMethod
        ShowFormEvent = AddressOf ShowFormMethod
        ProcessFinishedEvent = AddressOf ProcessFinishedMethod

        cmdCancel.Enabled = False
        fraSST.Enabled = True
        fraFilter.Enabled = True
    End Sub

    Private Sub btnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExit.Click
        Me.Close()
    End Sub

    Private Sub ukfsstRdBtn_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ukfsstRdBtn.CheckedChanged
        ' Switching to UKFSST reloads the parameter grid the same way the Load handler does and
        ' re-enables the SST source choices.
        filterParamFormInit.Engine = KFilterParam.ENGINE_UKFSST
        KfParamForm2.Engine = KFilterParam.ENGINE_UKFSST
        fraSST.Enabled = True
        'Fill in form with old values if they exist
        Dim initParams As New UKFSSTParams

        initParams = filterParamFormInit.GetParams
        If LastUKFSSTParam.NumParams > 0 Then
            initParams = LastUKFSSTParam
        End If
        initParams.FixFirst = System.Math.Abs(LocHeader.Deploy.Lat) < 99
        initParams.FixLast = System.Math.Abs(LocHeader.Popup.Lat) < 99

        filterParamFormInit.SetFromParam(initParams)
    End Sub

    Private Sub kfTrackRdBtn_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles kfTrackRdBtn.CheckedChanged
        ' KFTrack uses no SST, so the SST frame is disabled; the saved KFTrack parameters are used
        ' when their NumParams is non-zero.
        filterParamFormInit.Engine = KFilterParam.ENGINE_KFTRACK
        KfParamForm2.Engine = KFilterParam.ENGINE_KFTRACK
        fraSST.Enabled = False
        'Fill in form with old values if they exist
        Dim initParams As New KFTrackParam

        ' The cast relies on the parameter form returning a KFTrackParam once its Engine is set to
        ' KFTrack just above.
        initParams = CType(filterParamFormInit.GetParams, KFTrackParam)
        If LastKFTrackParam.NumParams <> 0 Then
            initParams = LastKFTrackParam
        End If
        initParams.FixFirst = System.Math.Abs(LocHeader.Deploy.Lat) < 99
        initParams.FixLast = System.Math.Abs(LocHeader.Popup.Lat) < 99

        filterParamFormInit.SetFromParam(initParams)
    End Sub

    ''' <summary>
    ''' Runs on the UI thread and returns as soon as the worker thread starts; results arrive later
    ''' through ProcessFinishedMethod.
    ''' </summary>
    Public Sub Process(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnProcess.Click
        Try
            lblResults.Text = ""
            lblResults.BackColor = Color.White

            possibleError = False          'For the reporting events
            estr1 = ""
            estr2 = ""

            Dim inputParam As KFilterParam
            ' The radio button chosen below must match the Engine the parameter form was set to,
            ' or the cast to that engine's parameter type fails and the Catch shows the generic
            ' message.
            inputParam = filterParamFormInit.GetParams
            If ukfsstRdBtn.Checked Then
                'Run UKFSST

                log.Info("Running UKFSST with a prefilled DataTable and DataSet.")

                'Create a data set to hold the nominal track
                dataSet = New DataSet("UKFSSTResults")
                ' Process always passes a new DataSet, so the duplicate-table check at the end of
                ' GetDataForKalman does not trigger from here.
                GetDataForKalman(dataSet)
                ' The output parameters start as a copy of the inputs; the engine fills them in,
                ' and ProcessFinishedMethod saves them as the last parameters on success.
                output = New UKFSSTParams(CType(inputParam, UKFSSTParams))
                '------Now the data is set up and the parameters are
                'ready to send to the engine.
                Dim engine As New UKFSSTRunner
                ' Each SST radio button maps to a source string handed unchanged to the engine;
                ' the first assignment is the value used when no listed button is checked.
                Dim sstSource As String = "http://atlas.nmfs.hawaii.edu/cgi-bin/reynolds_extract.py"
                If LastSSTRdBtn.Checked Then
                    sstSource = "last SST"
                ElseIf sstFileRdBtn.Checked Then
                    sstSource = "from file"
                ElseIf regRdBtn.Checked Then
                    sstSource = "http://atlas.nmfs.hawaii.edu/cgi-bin/reynolds_extract.py"
                ElseIf gac8DayRdBtn.Checked Then
                    sstSource = "http://atlas.nmfs.hawaii.edu/cgi-bin/gac8day_extract.py"
                ElseIf gac3DayRdBtn.Checked Then
                    sstSource = "http://atlas.nmfs.hawaii.edu/cgi-bin/gac3day_extract.py"
                ElseIf ghrsstRemssRdBtn.Checked Then
                    sstSource = "L2P_GRIDDED/AMSRE/REMSS/"
                ElseIf ghrsstRemssL4RdBtn.Checked Then
                    sstSource = "L4/GLOB/REMSS/mw_ir_OI/"
                End If
                InputFile = Nothing
                TabControl1.SelectedIndex = 1
                ' Switches to the second tab so the progress text is visible while the engine
                ' runs.
                ExecuteKalman(engine, inputParam, output, sstSource)
            Else
                'Run KFTrack
                Dim sstSource As String = Nothing
                Dim engine As New KFTrackRunner
                dataSet = New DataSet("KFTrackResults")
                GetDataForKalman(dataSet)
                output = New KFTrackParam(CType(inputParam, KFTrackParam))
                InputFile = Nothing
                TabControl1.SelectedIndex = 1
                ExecuteKalman(engine, inputParam, output, sstSource)
            End If
        Catch
            ' Any exception while preparing the run ends here; a failure before ExecuteKalman
            ' leaves the buttons and frames in their earlier state.
            MessageBox.Show("Something went wrong")
            Me.UseWaitCursor = False
        End Try
    End Sub

    ''' <summary>
    ''' Builds the NominalTrack table the engine reads: an optional deploy row, one row per accepted
    ''' message in message order, and an optional popup row. Longitudes are stored in 0 to 360, for
    ''' example -150 becomes 210.
    ''' </summary>
    Private Sub GetDataForKalman(ByVal dataset As DataSet)
        log.Info("Getting processed data for a Kalman Filter.")
        'Create a Data table.
        Dim theDate, finalDate As DateTime
        Dim sst As Single
        Dim dataTable As New DataTable("NominalTrack")
        ' Records the date of the last accepted message; nothing later in this method reads it.
        finalDate = DateTime.FromOADate(0)
        dataTable.Columns.Add("CompiledDate", System.Type.GetType("System.DateTime"))
        dataTable.Columns.Add("Latitude", System.Type.GetType("System.Double"))
        dataTable.Columns.Add("Longitude", System.Type.GetType("System.Double"))
        dataTable.Columns.Add("SST", System.Type.GetType("System.Double"))
        Dim row As DataRow
        Dim II As Integer
        With LocHeader
            ' The deploy row is dated at midnight of the deploy day and takes its SST from the
            ' first message's dawn reading, whether or not that message is accepted.
            If System.Math.Abs(.Deploy.Lat) < 99 Then
                row = dataTable.NewRow
                row("CompiledDate") = .Deploy.TimeDate.Date
                row("Longitude") = .Deploy.Lon
                If row("Longitude") < 0 Then
                    row("Longitude") += 360
                End If
                row("Latitude") = .Deploy.Lat
                row("SST") = LocMessage(0).Dawn.SST
                dataTable.Rows.Add(row)
            End If
        End With

        ' Each test below is repeated in ProcessFinishedMethod; changing one without the other
        ' shifts every result row onto the wrong message.
        For II = 0 To LocHeader.Nloc - 1
            If LocMessage(II).Rejected Or LocMessage(II).UserRejected Then Continue For

            theDate = LocMessage(II).MidSomething
            ' A message not marked Midnight is dated 12 hours after its MidSomething time, so a
            ' value of 00:00 on a given day becomes noon of that day.
            If LocMessage(II).Midnight = False Then theDate = theDate.AddHours(12)
            If System.Math.Abs(LocHeader.Deploy.Lat) < 99 And theDate.Date < LocHeader.Deploy.TimeDate.Date Then Continue For
            ' Exit For, not Continue For: the first message dated after the popup day ends the
            ' loop, so later messages are never examined.
            If System.Math.Abs(LocHeader.Popup.Lat) < 99 And theDate.Date > LocHeader.Popup.TimeDate.Date Then Exit For
            'Skip points that will later be dropped (no SST)
            If LocMessage(II).Dawn.SSTtime = DateTime.FromOADate(0) And LocMessage(II).Dusk.SSTtime = DateTime.FromOADate(0) Then Continue For
            'This message was accepted.
            finalDate = theDate                     'Keep track of the last live location date
            row = dataTable.NewRow
            row("CompiledDate") = theDate
            row("Longitude") = LocMessage(II).Longitude
            If row("Longitude") < 0 Then
                row("Longitude") += 360
            End If
            row("Latitude") = LocMessage(II).Latitude
            'Make sure this location has positive SST
            If LocMessage(II).Dawn.SSTtime = DateTime.FromOADate(0) Then
                If LocMessage(II).Dusk.SSTtime = DateTime.FromOADate(0) Then
                    'Run into the problem later
                    row("SST") = Double.NaN
                Else
                    row("SST") = LocMessage(II).Dusk.SST
                End If
            ElseIf LocMessage(II).Dusk.SSTtime = DateTime.FromOADate(0) Then
                row("SST") = LocMessage(II).Dawn.SST
            ElseIf LocMessage(II).Dawn.SSTdepth < LocMessage(II).Dusk.SSTdepth Then
                row("SST") = LocMessage(II).Dawn.SST
            Else
                row("SST") = LocMessage(II).Dusk.SST
            End If
            ' Kept so the popup row can reuse the last accepted message's SST; it stays 0 if no
            ' message was accepted.
            sst = CType(row("SST"), Single)
            dataTable.Rows.Add(row)
        Next

        With LocHeader
            If System.Math.Abs(.Popup.Lat) < 99 Then
                row = dataTable.NewRow
                ' Unlike the deploy row, the popup row keeps the full popup date and time rather
                ' than only the day.
                row("CompiledDate") = .Popup.TimeDate
                row("Longitude") = .Popup.Lon
                If row("Longitude") < 0 Then
                    row("Longitude") += 360
                End If
                row("Latitude") = .Popup.Lat
                row("SST") = sst
                dataTable.Rows.Add(row)
            End If
        End With
        ' The table is complete at this point, but a DataSet that already holds a NominalTrack
        ' raises an error instead of getting a second one.
        If dataset.Tables.Contains("NominalTrack") Then
            Throw New ApplicationException("Dataset already has a nominal track, did you forget to clear it?")
        End If
        dataset.Tables.Add(dataTable)

    End Sub

    ''' <summary>
    ''' Runs on the worker thread; every exception is caught, turned into errorStr and success =
    ''' False, and the Finally always hands control back to the UI thread through
    ''' ProcessFinishedMethod.
    ''' </summary>
    Private Sub ExecuteKalmanThread()
        Try
            currentEngine.Execute(InputFile, InputFileTitle, Me, Me, CurrentInputParam, CurrentOutputParam, dataSet, currentSstSource)
        Catch ex As InvalidDataException
            log.Error("Data in data table was not properly formatted.")
            errorStr = "Data in data table was not properly formatted."
            success = False
            Beep()
        Catch ex As IOException
            log.Error("Error to user -> File or folder is in use by some other application.")
            errorStr = "Error to user -> File or folder is in use by some other application."
            success = False
            Beep()
        Catch ex As Exception
            log.Error("Running Kalman Filter has failed with an unknown error: " & ex.Message, ex)
            errorStr = "Running Kalman Filter has failed with an unknown error: " & ex.Message
            success = False
            Beep()
        Finally
            ' Me.Invoke blocks this thread until ProcessFinishedMethod has finished on the UI
            ' thread.
            Me.Invoke(ProcessFinishedEvent)
        End Try

    End Sub

    Private Sub ExecuteKalman(ByVal engine As KFilterRunner, ByVal inputParam As KFilterParam, ByRef outputParam As KFilterParam, ByVal sstSource As String)
        ' Flags are reset before the thread starts, because the worker's reporter callbacks may
        ' change them at once.
        success = True      'Reset this flag before running the engine
        cancelCurrentProcess = False
        ErrorString = ""
        ' Only Cancel stays usable during the run; ProcessFinishedMethod's Finally restores the
        ' other controls.
        cmdCancel.Enabled = True
        fraSST.Enabled = False
        fraFilter.Enabled = False
        btnProcess.Enabled = False
        txtOutput.Clear()
        currentEngine = engine
        CurrentInputParam = inputParam

        CurrentOutputParam = outputParam
        currentSstSource = sstSource

        currentThread = New Thread(AddressOf Me.ExecuteKalmanThread)
        currentThread.Start()
    End Sub

    ''' <summary>
    ''' Runs on the UI thread once the engine ends. It shows an aborted, succeeded or failed state,
    ''' and on success it copies the smoothed positions and covariances onto each matching message.
    ''' </summary>
    Public Sub ProcessFinishedMethod()
        Dim theDate As DateTime
        Dim lastDate As DateTime = DateTime.FromOADate(0)
        Dim PrevSSTscore As Double = -99
        Dim SSTscore As Double = 0
        Dim myCultureInfo As System.Globalization.CultureInfo = _
            System.Globalization.CultureInfo.InvariantCulture
        Try
            ' The cancel path is checked first, because cancelling sets success to True and would
            ' otherwise be treated as a normal finish.
            If ErrorString.Equals("Thread Aborted") Or cancelCurrentProcess = True Then
                success = True
                lblResults.Text = "Aborted"
                lblResults.BackColor = Color.Tomato
                ProgressBar1.Value = ProgressBar1.Maximum
                txtOutput.Focus()
            ElseIf EndedWithSuccess = True Then
                Dim isUKFSST As Boolean = ukfsstRdBtn.Checked
                If isUKFSST Then
                    ' The track is marked disabled while messages are rewritten and enabled again
                    ' after the loop; if an exception escapes the loop, the flag stays False.
                    LocHeader.UKFSSTEnabled = False
                Else
                    LocHeader.KFTrackEnabled = False
                End If
                ' Int16 indices cap the loop at 32767 messages; a larger Nloc overflows.
                ' The track's first row is the deploy position when GetDataForKalman added one.
                Dim tableIndex As Int16 = If(System.Math.Abs(LocHeader.Deploy.Lat) < 99, 1, 0)
                Dim row As DataRow
                For IIfor As Int16 = 0 To (LocHeader.Nloc - 1)
                    theDate = LocMessage(IIfor).MidSomething
                    If Not LocMessage(IIfor).Midnight Then theDate = theDate.AddHours(12)
                    ' These are the same exclusions GetDataForKalman applies. Messages excluded
                    ' here are switched off for the chosen track and consume no result row.
                    If LocMessage(IIfor).Rejected Or LocMessage(IIfor).UserRejected Or (LocMessage(IIfor).Dawn.SSTtime = DateTime.FromOADate(0) And LocMessage(IIfor).Dusk.SSTtime = DateTime.FromOADate(0)) _
                        Or (System.Math.Abs(LocHeader.Deploy.Lat) < 99 And theDate.Date < LocHeader.Deploy.TimeDate.Date) _
                        Or (System.Math.Abs(LocHeader.Popup.Lat) < 99 And theDate.Date > LocHeader.Popup.TimeDate.Date) Then
                        If isUKFSST Then
                            LocMessage(IIfor).UKFSST.Enabled = False
                        Else
                            LocMessage(IIfor).KFtrack.Enabled = False
                        End If
                        Continue For
                    End If
                    lastDate = theDate
                    Try
                        ' Result rows are matched to messages by position only: one row per
                        ' message GetDataForKalman sent (not rejected, with SST, between deploy
                        ' and popup), in message order. When the table runs out, the Catch
                        ' disables every remaining message, so a short table never leaves
                        ' stale positions enabled.
                        row = dataSet.Tables("MostProbTrack").Rows(tableIndex)
                    Catch
                        'Turn all the rest off and reload
                        For IIreset As Int16 = IIfor To LocHeader.Nloc - 1
                            If isUKFSST Then
                                LocMessage(IIreset).UKFSST.Enabled = False
                            Else
                                LocMessage(IIreset).KFtrack.Enabled = False
                            End If
                        Next
                        Exit For
                    End Try
                    If isUKFSST Then
                        LocMessage(IIfor).UKFSST.Enabled = True
                        ' Latitudes and longitudes come from the engine's row; longitude is then
                        ' put into the header's convention, for example 200 becomes -160 when
                        ' Use360long is False.
                        LocMessage(IIfor).UKFSST.Latitude = CType(row("Latitude"), Single)
                        LocMessage(IIfor).UKFSST.Longitude = CType(row("Longitude"), Single)
                        If LocHeader.Use360long And LocMessage(IIfor).UKFSST.Longitude < 0 Then LocMessage(IIfor).UKFSST.Longitude += 360
                        If LocHeader.Use360long = False And LocMessage(IIfor).UKFSST.Longitude > 180 Then LocMessage(IIfor).UKFSST.Longitude -= 360
                        ' The error radius is 2.447747 times the square root of a smoothed
                        ' variance: latitude uses Psmooth22 and longitude uses Psmooth11. For
                        ' example, Psmooth22 = 4 gives 2.447747 × 2 = 4.895494.
                        LocMessage(IIfor).UKFSST.LatError = CType(2.447747 * System.Math.Sqrt(CType(row("Psmooth22"), Double)), Single)
                        LocMessage(IIfor).UKFSST.LongError = CType(2.447747 * System.Math.Sqrt(CType(row("Psmooth11"), Double)), Single)
                        LocMessage(IIfor).UKFSST.Psmooth11 = CType(row("Psmooth11"), Single)
                        LocMessage(IIfor).UKFSST.Psmooth12 = CType(row("Psmooth12"), Single)
                        LocMessage(IIfor).UKFSST.Psmooth21 = CType(row("Psmooth21"), Single)
                        LocMessage(IIfor).UKFSST.Psmooth22 = CType(row("Psmooth22"), Single)
                    Else
                        LocMessage(IIfor).KFtrack.Enabled = True
                        ' The KFTrack date is parsed from the row's second column as
                        ' month/day/year in the invariant culture; text in any other pattern
                        ' throws and lands in the outer Catch.
                        LocMessage(IIfor).KFtrack.TimeDate = Date.ParseExact(CType(row.Item(1), String), "M/d/yyyy", myCultureInfo)
                        LocMessage(IIfor).KFtrack.Latitude = CType(row("Latitude"), Single)
                        LocMessage(IIfor).KFtrack.Longitude = CType(row("Longitude"), Single)
                        If LocHeader.Use360long And LocMessage(IIfor).KFtrack.Longitude < 0 Then LocMessage(IIfor).KFtrack.Longitude += 360
                        If LocHeader.Use360long = False And LocMessage(IIfor).KFtrack.Longitude > 180 Then LocMessage(IIfor).KFtrack.Longitude -= 360
                        LocMessage(IIfor).KFtrack.LatError = CType(2.447747 * System.Math.Sqrt(CType(row("Psmooth22"), Double)), Single)
                        LocMessage(IIfor).KFtrack.LongError = CType(2.447747 * System.Math.Sqrt(CType(row("Psmooth11"), Double)), Single)
                        LocMessage(IIfor).KFtrack.Psmooth11 = CType(row("Psmooth11"), Single)
                        LocMessage(IIfor).KFtrack.Psmooth12 = CType(row("Psmooth12"), Single)
                        LocMessage(IIfor).KFtrack.Psmooth21 = CType(row("Psmooth21"), Single)
                        LocMessage(IIfor).KFtrack.Psmooth22 = CType(row("Psmooth22"), Single)
                    End If
                    ' Advances only for messages that consumed a row, which keeps the table and
                    ' the messages in step.
                    tableIndex += 1
                Next
                If isUKFSST Then
                    LocHeader.UKFSSTEnabled = True
                    ' Refreshes the other forms so the new track appears; the location plot is
                    ' redrawn unless its fourth tab is selected.
                    frmGPE.mnuDeleteUKFSST.Visible = True
                    LocHeader.UKFSSTDisplayed = True
                    frmLocation.chkUKFSST.Enabled = True
                    frmLocation.chkUKFSST.Checked = True
                    If frmLocation.tabGraph.SelectedIndex <> 3 Then
                        frmLocation.Redraw(False, False, 0)
                    End If
                    ' Saved as the last parameters, so the next form load or engine switch fills
                    ' the grid from this run's output.
                    LastUKFSSTParam = CType(CurrentOutputParam, UKFSSTParams)
                Else
                    LocHeader.KFTrackEnabled = True
                    frmGPE.mnuDeleteKalman.Visible = True
                    LocHeader.KFTrackDisplayed = True
                    frmLocation.chkKFTrack.Enabled = True
                    frmLocation.chkKFTrack.Checked = True
                    If frmLocation.tabGraph.SelectedIndex <> 3 Then
                        frmLocation.Redraw(False, False, 0)
                    End If
                    LastKFTrackParam = CType(CurrentOutputParam, KFTrackParam)
                End If
                Dirty = True
                ' Converges and NegLogLike come from the engine's output parameters and only
                ' change the result label; the positions are stored either way.
                If CurrentOutputParam.Converges Then
                    lblResults.BackColor = Color.PaleGreen
                    lblResults.Text = "Convergence criteria was met with negative log liklihood = " & CurrentOutputParam.NegLogLike
                Else
                    lblResults.BackColor = Color.Tomato
                    lblResults.Text = "Convergence criteria was not met"
                End If
                ' Shows the fitted parameters in the second parameter grid.
                KfParamForm2.SetFromParam(CurrentOutputParam)
            Else
                lblResults.BackColor = Color.Tomato
                lblResults.Text = "Running Kalman Filter has failed"
                log.Error("Running Kalman Filter has failed")
            End If
        Catch ex As Exception
            log.Error("Running Kalman Filter has failed with an exception.", ex)
            ' ReportError sets success to False and appends the text to the output box in red.
            ReportError("Running Kalman Filter has failed with an exception:")
            ReportError(ex.ToString)
            Beep()
        Finally
            btnProcess.Enabled = True
            cmdCancel.Enabled = False
            fraSST.Enabled = True
            fraFilter.Enabled = True
            ' Reusing the last SST is offered, and preselected, only after a UKFSST run.
            LastSSTRdBtn.Enabled = ukfsstRdBtn.Checked
            LastSSTRdBtn.Checked = ukfsstRdBtn.Checked
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' Cancelling only sets flags while a run is alive; the worker stops only when the engine
        ' checks CancelRequested, and the run then ends through ProcessFinishedMethod.
        If Not currentThread Is Nothing AndAlso currentThread.IsAlive Then
            success = True          'Return this as true since it had to be aborted
            errorStr = "Thread Aborted"       'Do this so that it lets us know that this was an event that we commanded
            cancelCurrentProcess = True
        End If
    End Sub

    Public Delegate Sub AddTextReportDelegate(ByVal report As String, ByVal curStep As Integer, ByVal totalSteps As Integer, ByVal errorReport As Boolean)
    ''' <summary>
    ''' Appends one line to the output box with a colour chosen from the step arguments. Report
    ''' passes (0, 0) for errors, which are prefixed and shown in fuchsia, and (-1, -1) for plain
    ''' text, which is prefixed and shown in blue. ReportError passes (-1, -1) with the error flag,
    ''' giving a prefixed red line, while ProgressReport text stays black.
    ''' </summary>
    Public Sub AddTextReportMethod(ByVal newReport As String, ByVal currentStep As Integer, ByVal maxSteps As Integer, ByVal errorMessage As Boolean)
        If Not String.IsNullOrEmpty(newReport) Then
            If currentStep = -1 Or maxSteps = 0 Then newReport = ">> " & newReport 'Add an indent with each line
            If errorMessage Then
                Dim orig As Integer
                ' The start of the new text is taken as the selection start before appending, so
                ' the colour applies to the text just added.
                orig = txtOutput.SelectionStart
                txtOutput.AppendText(newReport)
                txtOutput.SelectionStart = orig
                txtOutput.SelectionLength = Len(newReport)
                If maxSteps = 0 Then
                    txtOutput.SelectionColor = Color.Fuchsia
                Else
                    txtOutput.SelectionColor = Color.Red
                End If
                ' The newline is added after colouring so it is not part of the coloured range.
                txtOutput.AppendText(Environment.NewLine)
                txtOutput.ScrollToCaret()
            ElseIf currentStep = -1 Then
                Dim orig As Integer
                orig = txtOutput.SelectionStart
                txtOutput.AppendText(newReport)
                txtOutput.SelectionStart = orig
                txtOutput.SelectionLength = Len(newReport)
                txtOutput.SelectionColor = Color.Blue
                txtOutput.AppendText(Environment.NewLine)
                txtOutput.ScrollToCaret()
            Else
                txtOutput.AppendText(newReport)
                txtOutput.AppendText(Environment.NewLine)
                txtOutput.ScrollToCaret()
            End If
        End If
    End Sub

    Public Delegate Sub MessageUserDelegate(ByVal message As String, ByVal caption As String, ByVal boxButtons As MessageBoxButtons, ByVal icon As MessageBoxIcon, ByVal defBtn As MessageBoxDefaultButton)
    Public Function MessageUserMethod(ByVal message As String, ByVal caption As String, _
                               ByVal boxButtons As MessageBoxButtons, _
                               ByVal icon As MessageBoxIcon, _
                               ByVal defBtn As MessageBoxDefaultButton) As DialogResult
        ' Shows the box with this form as its owner and remembers the answer in lastDialogResult.
        lastDialogResult = MessageBox.Show(Me, message, caption, boxButtons, icon, defBtn)
        Return lastDialogResult
    End Function

    Public Delegate Sub ProcessFinishedDelegate()

    Public Delegate Sub ShowFormDelegate(ByVal theForm As Form)
    Public Function ShowFormMethod(ByVal theForm As Form) As DialogResult
        ' Shows the form modally, owned by this form, and remembers the result in
        ' lastDialogResult.
        lastDialogResult = theForm.ShowDialog(Me)
        Return lastDialogResult
    End Function

    Public Sub ProgressReport(ByVal report As String, ByVal stepNumber As Integer, ByVal numSteps As Integer) Implements IProgressReporter.ProgressReport
        ' Called from the worker thread; Me.Invoke runs AddTextReportMethod on the UI thread and
        ' waits for it.
        Me.Invoke(AddTextReportEvent, report, stepNumber, numSteps, False)
    End Sub

    Public Sub Report(ByVal report As String) Implements IProgressReporter.Report
        ' Text starting with "ERROR" has those five letters removed and is shown as an error. A
        ' text equal to either of the last two errors is dropped: after errors A, B, A, the second
        ' A is suppressed; after A, B, C, A, the last A is shown again.
        If Microsoft.VisualBasic.Left(report, 5) = "ERROR" Then
            report = Mid(report, 6)
            If (report = estr1) Or (report = estr2) Then
                Exit Sub
            Else
                estr1 = estr2
                estr2 = report
                Me.Invoke(AddTextReportEvent, report, 0, 0, True)
            End If
        Else
            ' Non-error reports use step -1 so AddTextReportMethod prefixes them and colours them
            ' blue.
            Me.Invoke(AddTextReportEvent, report, -1, -1, False)
        End If
    End Sub

    ''' <summary>
    ''' Layers are not tracked; AddLayer and RemoveLayer do nothing.
    ''' </summary>
    Public Sub AddLayer() Implements IProgressReporter.AddLayer
        Return
    End Sub

    Public Sub RemoveLayer() Implements IProgressReporter.RemoveLayer
        Return
    End Sub

    ''' <summary>
    ''' Any error reported by the engine marks the whole run as failed.
    ''' </summary>
    Public Sub ReportError(ByVal errorMessage As String) Implements IProgressReporter.ReportError
        errorStr = errorMessage
        success = False
        Me.Invoke(AddTextReportEvent, errorMessage, -1, -1, True)
    End Sub

    Public Sub OperationSuccess() Implements IProgressReporter.OperationSuccess
        success = True
        Me.Invoke(AddTextReportEvent, "Task Complete", 1, 1, False)
    End Sub

    Public Sub ProcessAborted() Implements IProgressReporter.ProcessAborted
        ' An engine-reported abort still counts as success, so ProcessFinishedMethod takes the
        ' aborted or success path, not the failure path.
        success = True
        Me.Invoke(AddTextReportEvent, "Process Aborted", 1, 1, True)
    End Sub

    Public Function CancelRequested() As Boolean Implements IProgressReporter.CancelRequested
        Return cancelCurrentProcess
    End Function

    Public ReadOnly Property EndedWithSuccess() As Boolean Implements IProgressReporter.EndedWithSuccess
        Get
            Return success
        End Get
    End Property

    Public Property ErrorString() As String Implements IProgressReporter.ErrorString
        Get
            ' A null backing field reads as an empty string, so ProcessFinishedMethod can call
            ' Equals on ErrorString without a null check.
            If String.IsNullOrEmpty(errorStr) Then
                Return ""
            Else
                Return errorStr
            End If
        End Get
        Set(ByVal value As String)
            errorStr = value
        End Set
    End Property

    ''' <summary>
    ''' These overloads and ShowFormAsDialog show their boxes or forms with no owner window, unlike
    ''' MessageUserMethod and ShowFormMethod.
    ''' </summary>
    Public Function MessageUser(ByVal message As String, ByVal caption As String, ByVal boxButtons As MessageBoxButtons, ByVal icon As MessageBoxIcon) As DialogResult Implements IProgressReporter.MessageUser
        Return MessageBox.Show(message, caption, boxButtons, icon)
    End Function

    Public Function MessageUser(ByVal message As String, ByVal caption As String, ByVal boxButtons As MessageBoxButtons, ByVal icon As MessageBoxIcon, ByVal defBtn As MessageBoxDefaultButton) As DialogResult Implements IProgressReporter.MessageUser
        Return MessageBox.Show(message, caption, boxButtons, icon, defBtn)
    End Function

    Public Function ShowFormAsDialog(ByVal form As System.Windows.Forms.Form) As System.Windows.Forms.DialogResult Implements IProgressReporter.ShowFormAsDialog
        Return form.ShowDialog()
    End Function

    ''' <summary>
    ''' Copies the most recent run's output parameters into the input grid; before any run has
    ''' started there is nothing to copy, so it only beeps.
    ''' </summary>
    Private Sub filterParamFormInit_UseLastOutput(ByVal sender As Object, ByVal e As EventArgs) Handles filterParamFormInit.UseLastOutput
        If Not CurrentOutputParam Is Nothing Then
            filterParamFormInit.SetFromParam(CurrentOutputParam)
        Else
            Media.SystemSounds.Beep.Play()
        End If
    End Sub
    ''' <summary>
    ''' Receives a copy of the input parameters in Process before the engine runs and is passed to
    ''' the engine as the output parameters.
    ''' </summary>
    Private WithEvents output As KFilterParam

End Class
