' Loads one deployment's dusk and dawn light-level rows from the input file into LocMessage and
' LocHeader, then runs the automatic analysis on them. Header columns are found by name, with
' fallback names for the position fields. Each row whose DeployID matches the selected title is
' read as a Begin or End record (deployment and pop-up time and position), as a Dusk or Dawn light
' curve, or skipped when Known. A curve row is kept only if a checksum built from its fields
' equals its K column. After the file closes, defaults are set and the longitude, latitude
' calibration, filtering, redraw and save steps run in a fixed order. Any runtime error, or too
' many rejected rows, ends in the NotProperInput cleanup, which hides the analysis controls.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Partial Friend Class frmGPE
    Inherits System.Windows.Forms.Form

    Public Sub cmdProcessDAP_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdProcessDAP.Click

        ' see if the file seems to contain some summary data
        On Error GoTo NotProperInput
        wcgFile = ""
        ' The file stays open as handle 1 for the whole method. GetTitle, LineInput and EOF all
        ' read through this same handle, so its number must stay in step with them.
        FileOpen(1, InputFile, OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
        ' GetTitle reads the header line. Each findCol call then returns that column's position,
        ' or -1 when the name is absent, and every later -1 test relies on that value.
        Dim Title As String = GetTitle(1)
        Dim iColIndex As Short = findCol(Title, "Index")
        Dim iColDeployID As Short = findCol(Title, "DeployID")
        Dim iColPtt As Short = findCol(Title, "Ptt")
        Dim iColInstrument As Short = findCol(Title, "Instr")
        Dim iColLocSource As Short = findCol(Title, "Source")
        Dim iColDate As Short = findCol(Title, "Date")
        Dim iColDay As Short = findCol(Title, "Day")
        Dim iColTime As Short = findCol(Title, "Time")
        Dim iColTimeOffset As Short = findCol(Title, "Time Offset")
        Dim iColCount As Short = findCol(Title, "Count")
        Dim iColLocQ As Short = findCol(Title, "LocationQuality")
        ' Position columns are looked up under three alternative names in turn. The first name
        ' found wins, so a file carrying both LocationQuality and InitLocQ uses LocationQuality.
        If iColLocQ = -1 Then iColLocQ = findCol(Title, "InitLocQ")
        If iColLocQ = -1 Then iColLocQ = findCol(Title, "ArgosLocQ")
        Dim iColLocTime As Short = findCol(Title, "LocationTime")
        If iColLocTime = -1 Then iColLocTime = findCol(Title, "InitLocTime")
        If iColLocTime = -1 Then iColLocTime = findCol(Title, "ArgosLocTime")
        Dim iColLat As Short = findCol(Title, "Latitude")
        If iColLat = -1 Then iColLat = findCol(Title, "InitLat")
        If iColLat = -1 Then iColLat = findCol(Title, "ArgosLat")
        Dim iColLon As Short = findCol(Title, "Longitude")
        If iColLon = -1 Then iColLon = findCol(Title, "InitLong")
        If iColLon = -1 Then iColLon = findCol(Title, "ArgosLong")
        Dim iColSSTTime As Short = findCol(Title, "SSTTime")
        Dim iColSSTDepth As Short = findCol(Title, "SSTDepth")
        Dim iColSSTTemp As Short = findCol(Title, "SSTTemp")
        Dim iColType As Short = findCol(Title, "Type")
        Dim iColDelta As Short = findCol(Title, "Delta")
        Dim iColMinDepth As Short = findCol(Title, "MinDepth")
        Dim iColMaxDepth As Short = findCol(Title, "MaxDepth")
        Dim iColShallowAtt As Short = findCol(Title, "AttenShallow")
        Dim iColDeepAtt As Short = findCol(Title, "AttenDeep")
        Dim iColTravelMetric As Short = findCol(Title, "TravelMetric")
        Dim iColFoundPrevious As Short = findCol(Title, "FoundPrevious")
        ' Light levels and depths are read by offset from LL0 and Depth0 in steps of two columns,
        ' because the two kinds of column alternate. Sample i is at iColFirstLL0 + 2i and
        ' iColFirstDepth + 2i, so LL(2) is two columns past LL0.
        Dim iColFirstLL0 As Short = findCol(Title, "LL0")
        Dim iColFirstDepth As Short = findCol(Title, "Depth0")
        Dim iColK As Short = findCol(Title, "K")
        Dim iColDeepestDepth As Short = findCol(Title, "Deepest")
        ' When there is no Deepest column, MaxDepth is read again in its place. The later Math.Max
        ' against maxDepth then leaves DeepestDailyDepth equal to maxDepth.
        If iColDeepestDepth = -1 Then iColDeepestDepth = iColMaxDepth
        ' The K column holds the per-row checksum that decides which rows are kept, so a file
        ' without it is rejected outright.
        If iColK = -1 Then
            MsgBox("Improperly formatted input file.  Please re-extract using new LORVEREL (build 32 or later)")
            FileClose(1)
            fraDAP.Visible = False
            GoTo NotProperInput
        End If
        Dim t As DateTime
        Dim i As Short
        Dim iLoc As Integer
        Dim k As Short
        Dim iLLIndex As Integer
        Dim Text As String
        Dim Field As String
        Dim TimeOffset As Short
        Dim TempInteger As Integer
        Dim TempID As Integer
        Dim bCorrectMessage As Boolean
        Dim nLocRejected As Short
        ' The combo box Tag holds the message count for the selected ID. That count only sets the
        ' array size; Nloc is overwritten later with the number of rows actually accepted.
        LocHeader.Nloc = Val(cboIDs.Tag)
        ' The title is the combo text before " msg count = ". If that marker is missing, InStr
        ' returns 0 and Left gets a negative length, which raises an error that the handler above
        ' catches.
        LocHeader.Title = Microsoft.VisualBasic.Left(cboIDs.Text, InStr(cboIDs.Text, " msg count = ") - 1)
        ' A Nothing sender marks a call made from code rather than by a click. In that case the
        ' output base name is not extended with the title again.
        If Not (eventSender Is Nothing) Then
            OutputFileBaseName = OutputFileBaseName & "-" & Trim$(LocHeader.Title)
        End If
        ' Slots run from 0 to Nloc-1. Rejected rows reuse the current slot, so the array only has
        ' to hold as many rows as the file provides.
        ReDim LocMessage(LocHeader.Nloc - 1)
        For iLoc = 0 To LocHeader.Nloc - 1
            LocMessage(iLoc) = New V4LocFormat
        Next
        LastKFTrackParam = New SyneNia.UKFSSTDriver.KFTrackParam
        LastUKFSSTParam = New SyneNia.UKFSSTDriver.UKFSSTParams

        LocHeader.HasArgos = False
        ' A latitude of 99 is the marker for a deployment or pop-up position that has not been
        ' read. Begin, End and the first Argos fix overwrite it when they carry a position.
        LocHeader.Deploy.Lat = 99
        LocHeader.Popup.Lat = 99

        fraDAP.Visible = False

        pnlGraph.Visible = True
        txtComments.Visible = True
        txtSysComments.Visible = True
        If InvokedByDAP Then
            Me.Text = "LORVEREL Global Position Estimator - " & Trim$(LocHeader.Title)
        Else
            Me.Text = "SyneNia Global Position Estimator - " & Trim$(LocHeader.Title)
        End If
        lblTermsOfUse.Visible = False

        ' iLLIndex is both the next free slot and the running count of accepted curve rows.
        ' nLocRejected counts rows whose checksum failed.
        iLLIndex = 0
        nLocRejected = 0
        bCorrectMessage = True

        Do
            Text = LineInput(1)
            ' Only rows for the selected deployment are processed, matched on the DeployID text
            ' against the trimmed title. Rows for other IDs in the same file are read and ignored.
            If GetSubString(Text, iColDeployID) = LocHeader.Title.Trim Then
                ' Every row starts its checksum from &HFFFF. The date parts, delta, and non-empty
                ' light levels are then folded in through Hash and CRC16, always in the same
                ' order.
                TempID = &HFFFF

                If iColIndex <> -1 Then
                    ' Record is taken from the Index column when there is one. Otherwise it is the
                    ' row's position among accepted rows.
                    LocMessage(iLLIndex).Record = Val(GetSubString(Text, iColIndex))
                Else
                    LocMessage(iLLIndex).Record = iLLIndex
                End If

                ' get the date. The Begin and End records hold
                ' the start and end dates
                If GetSubString(Text, iColType) = "Begin" Then
                    ' This is the start date
                    If iColDate = -1 Then
                        ' Without a Date column, the Day and Time fields are combined by adding
                        ' their OLE-automation values. This puts the day number from one and the
                        ' fraction of a day from the other into a single timestamp.
                        LocHeader.StartDate = DateTime.FromOADate(getDate(GetSubString(Text, iColDay)).ToOADate + getDate(GetSubString(Text, iColTime)).ToOADate)
                    Else
                        LocHeader.StartDate = getDate(GetSubString(Text, iColDate))
                    End If

                    LocHeader.CurrentId = Val(GetSubString(Text, iColPtt))
                    ' nLL is the number of light-level samples per curve. It defaults to 9, and
                    ' the PAT2 instrument or a DAP source raises it to 12.
                    LocHeader.nLL = 9   ' we might change this based on the source tag later

                    Field = GetSubString(Text, iColInstrument)
                    If InvokedByDAP Then
                        Me.Text = "LORVEREL Global Position Estimator - " & Field & ": " & Trim$(LocHeader.Title)
                    Else
                        Me.Text = "SyneNia Global Position Estimator - " & Field & ": " & Trim$(LocHeader.Title)
                    End If

                    ' The instrument name sets both Source and Instrument. An unrecognised name
                    ' leaves them at their previous values.
                    Select Case UCase(Field)
                        Case "MK10"
                            LocHeader.Source = Srcs.MK10
                            LocHeader.Instrument = Srcs.MK10

                        Case "PAT2"
                            LocHeader.Source = Srcs.PAT
                            LocHeader.Instrument = Srcs.PAT
                            LocHeader.nLL = 12

                        Case "PAT"
                            LocHeader.Source = Srcs.PAT3
                            LocHeader.Instrument = Srcs.PAT3

                        Case "PAT3"
                            LocHeader.Source = Srcs.PAT3
                            LocHeader.Instrument = Srcs.PAT3

                        Case "PAT4"
                            LocHeader.Source = Srcs.PAT3
                            LocHeader.Instrument = Srcs.PAT3

                        Case "MK9"
                            LocHeader.Source = Srcs.MK9
                            LocHeader.Instrument = Srcs.MK9

                        Case "MK8"
                            LocHeader.Source = Srcs.MK8
                            LocHeader.Instrument = Srcs.MK8

                        Case "MK7"
                            LocHeader.Source = Srcs.MK7
                            LocHeader.Instrument = Srcs.MK7

                        Case "SPLASH"
                            LocHeader.Source = Srcs.SPLASH
                            LocHeader.Instrument = Srcs.SPLASH

                        Case "MINIPAT"
                            LocHeader.Source = Srcs.MINIPAT
                            LocHeader.Instrument = Srcs.MINIPAT

                    End Select


                    'read in the deployment location and time error
                    If iColLocSource <> -1 Then
                        ' When the Source column exists, only the text "DAP" switches the source
                        ' to DAP with 12 samples. Files without that column mark DAP data by a Ptt
                        ' of 0 instead.
                        If GetSubString(Text, iColLocSource) = "DAP" Then
                            LocHeader.Source = Srcs.DAP
                            LocHeader.nLL = 12
                        End If
                    Else
                        'use old alg
                        If LocHeader.CurrentId = 0 Then
                            LocHeader.Source = Srcs.DAP
                            LocHeader.nLL = 12
                        End If
                    End If


                    LocHeader.Deploy.TimeErrorSeconds = Val(GetSubString(Text, iColTimeOffset))

                    ' Begin and End rows carry a position only when their location-time field is
                    ' filled. Otherwise the time falls back to the start or end date, and the
                    ' latitude stays at 99 unless something else sets it.
                    If GetSubString(Text, iColLocTime) <> "" Then
                        LocHeader.Deploy.TimeDate = getDate(GetSubString(Text, iColLocTime))
                        LocHeader.Deploy.Lat = Val(GetSubString(Text, iColLat))
                        LocHeader.Deploy.Lon = Val(GetSubString(Text, iColLon))
                    Else
                        LocHeader.Deploy.TimeDate = LocHeader.StartDate

                    End If ' Deployment Lat/Lon

                ElseIf GetSubString(Text, iColType) = "End" Then

                    ' This is the end date
                    If iColDate = -1 Then
                        LocHeader.EndDate = DateTime.FromOADate(getDate(GetSubString(Text, iColDay)).ToOADate + getDate(GetSubString(Text, iColTime)).ToOADate)
                    Else
                        LocHeader.EndDate = getDate(GetSubString(Text, iColDate))
                    End If

                    LocHeader.Popup.TimeErrorSeconds = Val(GetSubString(Text, iColTimeOffset))

                    If GetSubString(Text, iColLocTime) <> "" Then
                        LocHeader.Popup.TimeDate = getDate(GetSubString(Text, iColLocTime))
                        LocHeader.Popup.Lat = Val(GetSubString(Text, iColLat))
                        LocHeader.Popup.Lon = Val(GetSubString(Text, iColLon))
                    Else
                        LocHeader.Popup.TimeDate = LocHeader.EndDate
                    End If ' Popup Lat/Lon

                ElseIf GetSubString(Text, iColType) = "Known" Then
                    ' do nothing

                Else
                    If GetSubString(Text, iColType) = "Dusk" Then
                        ' A Dusk row fills the Dusk curve. It also copies every sample time into
                        ' Dawn.TimeDate, so both time arrays of the message stay the same.
                        With LocMessage(iLLIndex)

                            If iColDate = -1 Then
                                .Dusk.TimeDate(0) = DateTime.FromOADate(getDate(GetSubString(Text, iColDay)).ToOADate + getDate(GetSubString(Text, iColTime)).ToOADate)
                            Else
                                .Dusk.TimeDate(0) = getDate(GetSubString(Text, iColDate))
                            End If

                            ' The month, day, year, hour and minute of the uncorrected first
                            ' sample time are hashed, in that order, before the time offset is
                            ' applied. The Dawn branch uses the same order so both row types check
                            ' the same way.
                            i = Month(.Dusk.TimeDate(0))
                            TempInteger = Hash(i)
                            TempID = CRC16(TempID, TempInteger)

                            i = DateAndTime.Day(.Dusk.TimeDate(0))
                            TempInteger = Hash(i)
                            TempID = CRC16(TempID, TempInteger)

                            i = Year(.Dusk.TimeDate(0))
                            TempInteger = Hash(i)
                            TempID = CRC16(TempID, TempInteger)

                            i = Hour(.Dusk.TimeDate(0))
                            TempInteger = Hash(i)
                            TempID = CRC16(TempID, TempInteger)

                            i = Minute(.Dusk.TimeDate(0))
                            TempInteger = Hash(i)
                            TempID = CRC16(TempID, TempInteger)

                            .Dusk.Timeoffset = Val(GetSubString(Text, iColTimeOffset))
                            ' The Time Offset column is in seconds and shifts the first sample
                            ' time. Each later sample is stepped forward from this shifted time.
                            .Dusk.TimeDate(0) = .Dusk.TimeDate(0).AddSeconds(.Dusk.Timeoffset)

                            LocMessage(iLLIndex).Dawn.TimeDate(0) = .Dusk.TimeDate(0)
                            .Dusk.LL(0) = Val(GetSubString(Text, iColFirstLL0))
                            ' LLcount counts the samples with a positive light level. For example,
                            ' levels 0, 12, 15 and 0 give LLcount 2.
                            If .Dusk.LL(0) > 0 Then
                                .Dusk.LLcount = 1
                            Else
                                .Dusk.LLcount = 0
                            End If
                            Field = GetSubString(Text, iColFirstDepth)
                            If Field <> "" Then
                                .Dusk.Depth(0) = Val(Field)
                            Else
                                ' -50 is stored as the depth whenever a depth field is empty.
                                .Dusk.Depth(0) = -50
                            End If

                            TimeOffset = Val(GetSubString(Text, iColDelta))
                            ' get the timedelta.  Values under 60 are minutes,
                            ' larger values are seconds
                            If TimeOffset < 60 Then
                                t = TimeSerial(0, TimeOffset, 0)
                            Else
                                t = TimeSerial(0, 0, TimeOffset)
                            End If

                            'create a hash and crc for this file
                            k = Minute(t)
                            TempInteger = Hash(k)
                            TempID = CRC16(TempID, TempInteger)

                            ' A light-level field is added to the checksum only when the field
                            ' text is non-empty. A blank field still stores LL = 0 but leaves the
                            ' checksum unchanged.
                            If GetSubString(Text, iColFirstLL0) <> "" Then
                                k = Math.Abs(.Dusk.LL(0))
                                TempInteger = Hash(k)
                                TempID = CRC16(TempID, TempInteger)
                            End If


                            'now read the depths and the log light levels from the dusk file
                            For i = 1 To LocHeader.nLL - 1
                                ' TimeSerial gives a value within the first day, so t.ToOADate is
                                ' a fraction of a day. For example, 5 minutes is 5/1440, which is
                                ' added once per sample to make sample i's time.
                                .Dusk.TimeDate(i) = DateTime.FromOADate(.Dusk.TimeDate(i - 1).ToOADate + t.ToOADate)
                                LocMessage(iLLIndex).Dawn.TimeDate(i) = .Dusk.TimeDate(i)

                                Field = GetSubString(Text, iColFirstLL0 + i * 2)
                                .Dusk.LL(i) = Val(Field)

                                If Not Field = "" Then
                                    k = Math.Abs(.Dusk.LL(i))
                                    TempInteger = Hash(k)
                                    TempID = CRC16(TempID, TempInteger)
                                End If
                                If .Dusk.LL(i) > 0 Then .Dusk.LLcount = CShort(.Dusk.LLcount + 1)

                                Field = GetSubString(Text, iColFirstDepth + i * 2)
                                If Field <> "" Then
                                    .Dusk.Depth(i) = Val(Field)
                                Else
                                    .Dusk.Depth(i) = -50
                                End If
                            Next i

                            .Dusk.minDepth = Val(GetSubString(Text, iColMinDepth))
                            .Dusk.maxDepth = Val(GetSubString(Text, iColMaxDepth))
                            .Dusk.DeepestDailyDepth = Val(GetSubString(Text, iColDeepestDepth))
                            ' The daily deepest depth is never less than the curve's maxDepth. The
                            ' message-level value keeps the larger of its current value and this
                            ' one.
                            .Dusk.DeepestDailyDepth = Math.Max(.Dusk.DeepestDailyDepth, .Dusk.maxDepth)

                            LocMessage(iLLIndex).DeepestDailyDepth = Math.Max(LocMessage(iLLIndex).DeepestDailyDepth, .Dusk.DeepestDailyDepth)

                            .Dusk.CloudCover = 0
                            .Dusk.Repeats = Val(GetSubString(Text, iColCount))

                            Field = GetSubString(Text, iColSSTTemp)
                            ' SST values are used only when the SST temperature field is present.
                            ' Otherwise temperature and depth are set to 0 and the time to OLE
                            ' date 0.
                            If Field <> "" Then
                                .Dusk.SST = Val(Field)
                                .Dusk.SSTdepth = Val(GetSubString(Text, iColSSTDepth))
                                .Dusk.SSTtime = getDate(GetSubString(Text, iColSSTTime))
                            Else
                                .Dusk.SST = 0.0
                                .Dusk.SSTdepth = 0
                                .Dusk.SSTtime = DateTime.FromOADate(0)
                            End If

                            .Dusk.TravelMetric = Val(GetSubString(Text, iColTravelMetric))
                            ' FoundPrevious is true whenever its field has any text at all,
                            ' whatever that text is.
                            .Dusk.FoundPrevious = Not (GetSubString(Text, iColFoundPrevious) = "")

                            .Type = DawnDuskType.Dusk
                            ' Midnight is True for Dusk rows and False for Dawn rows.
                            .Midnight = True
                        End With

                    ElseIf GetSubString(Text, iColType) = "Dawn" Then
                        ' This mirrors the Dusk branch field for field, with the roles of Dawn and
                        ' Dusk swapped.
                        With LocMessage(iLLIndex)

                            If iColDate = -1 Then
                                .Dawn.TimeDate(0) = DateTime.FromOADate(getDate(GetSubString(Text, iColDay)).ToOADate + getDate(GetSubString(Text, iColTime)).ToOADate)
                            Else
                                .Dawn.TimeDate(0) = getDate(GetSubString(Text, iColDate))
                            End If

                            k = Month(.Dawn.TimeDate(0))
                            TempInteger = Hash(k)
                            TempID = CRC16(TempID, TempInteger)

                            k = DateAndTime.Day(.Dawn.TimeDate(0))
                            TempInteger = Hash(k)
                            TempID = CRC16(TempID, TempInteger)

                            k = Year(.Dawn.TimeDate(0))
                            TempInteger = Hash(k)
                            TempID = CRC16(TempID, TempInteger)

                            k = Hour(.Dawn.TimeDate(0))
                            TempInteger = Hash(k)
                            TempID = CRC16(TempID, TempInteger)

                            k = Minute(.Dawn.TimeDate(0))
                            TempInteger = Hash(k)
                            TempID = CRC16(TempID, TempInteger)

                            .Dawn.Timeoffset = Val(GetSubString(Text, iColTimeOffset))
                            .Dawn.TimeDate(0) = .Dawn.TimeDate(0).AddSeconds(.Dawn.Timeoffset)

                            LocMessage(iLLIndex).Dusk.TimeDate(0) = .Dawn.TimeDate(0)
                            .Dawn.LL(0) = Val(GetSubString(Text, iColFirstLL0))

                            If .Dawn.LL(0) > 0 Then .Dawn.LLcount = 1 Else .Dawn.LLcount = 0

                            Field = GetSubString(Text, iColFirstDepth)

                            If Field <> "" Then
                                .Dawn.Depth(0) = Val(Field)
                            Else
                                .Dawn.Depth(0) = -50
                            End If

                            TimeOffset = Val(GetSubString(Text, iColDelta))
                            ' get the timedelta.  Values under 60 are minutes,
                            ' larger values are seconds
                            If TimeOffset < 60 Then
                                t = TimeSerial(0, TimeOffset, 0)
                            Else
                                t = TimeSerial(0, 0, TimeOffset)
                            End If

                            'create a hash and crc for this file
                            k = Minute(t)
                            TempInteger = Hash(k)
                            TempID = CRC16(TempID, TempInteger)

                            If GetSubString(Text, iColFirstLL0) <> "" Then
                                k = Math.Abs(.Dawn.LL(0))
                                TempInteger = Hash(k)
                                TempID = CRC16(TempID, TempInteger)
                            End If

                            'now read the depths and the log light levels from the dawn file
                            For i = 1 To LocHeader.nLL - 1
                                .Dawn.TimeDate(i) = DateTime.FromOADate(.Dawn.TimeDate(i - 1).ToOADate + t.ToOADate)
                                LocMessage(iLLIndex).Dusk.TimeDate(i) = .Dawn.TimeDate(i)
                                Field = GetSubString(Text, iColFirstLL0 + i * 2)
                                .Dawn.LL(i) = Val(Field)
                                If Not Field = "" Then
                                    k = Math.Abs(.Dawn.LL(i))
                                    TempInteger = Hash(k)
                                    TempID = CRC16(TempID, TempInteger)
                                End If

                                If .Dawn.LL(i) > 0 Then .Dawn.LLcount = CShort(.Dawn.LLcount + 1)

                                Field = GetSubString(Text, iColFirstDepth + i * 2)
                                If Field <> "" Then
                                    .Dawn.Depth(i) = Val(Field)
                                Else
                                    .Dawn.Depth(i) = -50
                                End If
                            Next i

                            .Dawn.minDepth = Val(GetSubString(Text, iColMinDepth))
                            .Dawn.maxDepth = Val(GetSubString(Text, iColMaxDepth))
                            .Dawn.DeepestDailyDepth = Val(GetSubString(Text, iColDeepestDepth))
                            .Dawn.DeepestDailyDepth = Math.Max(.Dawn.DeepestDailyDepth, .Dawn.maxDepth)
                            LocMessage(iLLIndex).DeepestDailyDepth = Math.Max(LocMessage(iLLIndex).DeepestDailyDepth, .Dawn.DeepestDailyDepth)

                            .Dawn.CloudCover = 0
                            .Dawn.Repeats = Val(GetSubString(Text, iColCount))

                            Field = GetSubString(Text, iColSSTTemp)
                            If Field <> "" Then
                                .Dawn.SST = Val(Field)
                                .Dawn.SSTdepth = Val(GetSubString(Text, iColSSTDepth))
                                .Dawn.SSTtime = getDate(GetSubString(Text, iColSSTTime))
                            Else
                                .Dawn.SST = 0.0
                                .Dawn.SSTdepth = 0
                                .Dawn.SSTtime = DateTime.FromOADate(0)
                            End If

                            .Dawn.TravelMetric = Val(GetSubString(Text, iColTravelMetric))
                            .Dawn.FoundPrevious = Not (GetSubString(Text, iColFoundPrevious) = "")

                            .Type = DawnDuskType.Dawn
                            .Midnight = False
                        End With
                    End If

                    ' Fields common to both curve types are reset here. Latitude, longitude and
                    ' the comment fields start empty, because later steps fill them.
                    With LocMessage(iLLIndex)

                        .K = Val(GetSubString(Text, iColK))
                        .Dusk.LLscale = 1
                        .Dawn.LLscale = 1
                        .Longitude = 0
                        .Comments = ""

                        .Latitude = 0
                        .LatMSD = 0
                        .LatProcessed = False
                        .Rejected = False
                        .SysComments = ""

                        'Parse the rest of the telemetry-type record
                        Field = GetSubString(Text, iColLocQ)
                        ' An empty quality field, or the text "Light", means there is no Argos fix
                        ' and sets Quality to 0. Otherwise Quality is the character code of the
                        ' field's last character, for example "B" gives 66 and "2" gives 50.
                        If Field = "" Or Field = "Light" Then
                            .Argos.Quality = 0
                        Else
                            ' turn the argos quality character into a number
                            .Argos.Quality = Asc(Microsoft.VisualBasic.Right$(Field, 1))

                            ' and read in the argos data.
                            .Argos.Passtime = getDate(GetSubString(Text, iColLocTime))
                            .Argos.Latitude = Val(GetSubString(Text, iColLat))
                            .Argos.Longitude = Val(GetSubString(Text, iColLon))
                            ' The first Argos fix in the file seeds the pop-up position. An End
                            ' row that carries a position also writes the pop-up fields when it is
                            ' read.
                            If LocHeader.HasArgos = False Then
                                LocHeader.HasArgos = True
                                LocHeader.Popup.Lat = .Argos.Latitude
                                LocHeader.Popup.Lon = .Argos.Longitude
                            End If
                        End If

                    End With

                    ' The row is kept only when K equals the checksum built above. A mismatch
                    ' leaves iLLIndex unchanged, so the next curve row overwrites this slot.
                    If LocMessage(iLLIndex).K = TempID Then
                        ' only keep the location if its checksum matches
                        iLLIndex = iLLIndex + 1
                    Else
                        nLocRejected = CShort(nLocRejected + 1)
                    End If
                End If

            End If
        Loop Until EOF(1)
        FileClose(1)
        Saved = False
        ' If more rows failed the checksum than passed, the file is rejected. The code then falls
        ' through the End If into the NotProperInput cleanup below.
        If nLocRejected > iLLIndex Then
            MsgBox("Improperly formatted input file.  Please re-extract using new LORVEREL (build 32 or later)")
            fraDAP.Visible = False
        Else
            'set some default values
            LocHeader.Nloc = iLLIndex   ' total number of locations
            LocHeader.Model = 0
            LocHeader.minZ = 85
            LocHeader.maxZ = 97
            LocHeader.HillLimits = True  ' intitialize to default values
            LocHeader.EkstromLimits = False
            LocHeader.LatCalibrated = False  ' File has not yet been calibrated
            LatIsCalibrated = False
            LocHeader.Major(0) = My.Application.Info.Version.Major
            LocHeader.Minor = My.Application.Info.Version.Minor
            LocHeader.Revision = My.Application.Info.Version.Revision
            LocHeader.Use360long = False
            LocHeader.AutoMinMaxLL = True  ' default to automatic onset/end detection
            LocHeader.Filter.MaxDeltaCC = 50
            LocHeader.Filter.MaxLatMSD = 5
            LocHeader.Filter.MaxLatU = 20
            'guess the hemisphere
            If LocHeader.Popup.Lat > 10 Then
                LocHeader.Hemisphere = 0   ' northern
            ElseIf LocHeader.Popup.Lat < -10 Then
                LocHeader.Hemisphere = 1   ' southern
            Else
                LocHeader.Hemisphere = 2   ' either
            End If

            Select Case LocHeader.Hemisphere
                Case 0
                    optHemisphereN.Checked = True
                Case 1
                    optHemisphereS.Checked = True
                Case 2
                    optHemisphereB.Checked = True
            End Select
            mnuKeepOffLand.Checked = LocHeader.KeepOffLand
            mnuDefaultCalLat.Enabled = CanBeAutoCalibrated(LocHeader.Instrument)
            ' All four latitude-calibration entries are cleared, so no calibration points remain
            ' from an earlier analysis.
            For i = 0 To 3
                LatCal.entries(i).Index = -1
                LatCal.entries(i).Dawn.Enabled = False
                LatCal.entries(i).Dusk.Enabled = False
            Next

            'OK, we know what ID we are analyzing now, and we have _all_ the data loaded.
            Me.Activate()
            Me.Cursor = Cursors.Default
            ' DAPcleanup and setupForm run only after LocHeader and LocMessage are fully filled.
            Call DAPcleanup()
            Call setupForm()

            ' rebuild the fitting matrices & eliminate any locations located on land
            ' first Check for longitude wrap
            Dim nLonPlus As Short
            Dim nLonMinus As Short
            nLonPlus = 0
            nLonMinus = 0
            ' This handler runs before the count below. During parsing every Longitude was set to
            ' 0, so the count reads the values left after this call.
            Call mnuLongitudeAll_Click(mnuLongitudeAll, Nothing)
            For iLoc = 0 To LocHeader.Nloc - 1
                If Not LocMessage(iLoc).Rejected Then
                    If LocMessage(iLoc).Longitude > 160 Then nLonPlus = CShort(nLonPlus + 1)
                    If LocMessage(iLoc).Longitude < -160 Then nLonMinus = CShort(nLonMinus + 1)
                End If
            Next
            ' The display switches to 0-360 longitudes when more than one kept location lies east
            ' of 160 and more than one lies west of -160. For example, three at 170 and two at
            ' -175 trigger the switch.
            If nLonPlus > 1 And nLonMinus > 1 Then
                If LocHeader.Use360long = False Then
                    'wrapping possible
                    Call mnuLong360_Click(Nothing, Nothing)
                End If
            End If

            If Not AbortAutoRun Then
                ' For instruments other than MK9, MK10, MINIPAT and SPLASH, calibration goes
                ' through the frmLatCal dialog with AutoRun set. If there is no Argos fix, the
                ' deploy and pop-up recovery dialog is shown first.
                If LocHeader.Instrument <> Srcs.MK9 And LocHeader.Instrument <> Srcs.MK10 And LocHeader.Instrument <> Srcs.MINIPAT And LocHeader.Instrument <> Srcs.SPLASH Then
                    'These tags calibrate fine
                    If Not LocHeader.HasArgos Then
                        'Popup and deploy errors to reconstruct
                        frmDeployRecover.txtPopupError.Enabled = True
                        frmDeployRecover.txtDeployError.Enabled = True
                        frmDeployRecover.dtpDeployDate.Enabled = True
                        frmDeployRecover.dtpPopupDate.Enabled = True
                        frmDeployRecover.ShowDialog()
                    End If
                    AutoRun = True
                    Call frmLatCal.ShowDialog()
                    AutoRun = False
                    Call frmLatCal.Close()
                Else
                    ' The Tag is "x" only while the default calibration handler runs, and is
                    ' cleared right after it returns.
                    mnuDefaultCalLat.Tag = "x"
                    Call mnuDefaultCalLat_Click(mnuDefaultCalLat, Nothing)
                    mnuDefaultCalLat.Tag = ""
                End If
                ' Latitudes and the location filter are computed only when a calibration
                ' succeeded. Otherwise the user is told why, unless Quiet is set.
                If LocHeader.LatCalibrated Then
                    Call mnuLatLongAll_Click(mnuLatLongAll, Nothing)
                    Call LocationFilter()
                Else
                    If Not Quiet Then
                        MsgBox("Unable to calculate latitudes because program has no default calibration coefficients for a " & vbCrLf & InstrumentName(LocHeader.Instrument) & " tag and there were no pop-up/recovery or deploy locations provided to do an" & vbCrLf & "automatic latitude calibration")
                    End If
                End If
                ' The axes are updated only when the automatic run was not aborted. The redraw
                ' below always runs.
                cmdUpdateAxes_Click(cmdUpdateAxes, Nothing)
            End If
            'redraw the display
            Call cmdFirst_Click(cmdFirst, New System.EventArgs)
            ' Tab index 2 is selected only when latitudes were calibrated.
            If LocHeader.LatCalibrated Then frmLocation.tabGraph.SelectedIndex = 2
            Dirty = True
            If InvokedByDAP Then
                ' When invoked this way and aborted, answering No sets Quiet and leaves at once.
                ' Save and export are then skipped, InputType stays unchanged, and the abort and
                ' restart menus are not enabled.
                If AbortAutoRun And Not Quiet Then
                    k = MsgBox("Automatic processing aborted.  Would you like to keep working on this analysis?", CType(vbYesNo + vbDefaultButton2, MsgBoxStyle), "Processing Aborted")
                    If k = vbNo Then
                        'User does not want to work with this analysis
                        Quiet = True
                        Exit Sub
                    End If
                End If
                Call mnuFileSave_Click(Nothing, Nothing)
                Call mnuFileExport_Click(Nothing, Nothing)
            Else
                If AbortAutoRun Then
                    ' The default button differs with the outcome: No after an abort, Yes after a
                    ' normal finish.
                    k = MsgBox("Automatic processing aborted.  Would you like to save your analysis anyway?", vbYesNo + vbDefaultButton2, "Processing Aborted")
                Else
                    k = MsgBox("Automatic processing finished.  Would you like to save your analysis now?", vbYesNo + vbDefaultButton1, "Processing Complete")
                End If
                If k = vbYes Then
                    mnuFileSaveAs_Click(mnuFileSaveAs, Nothing)
                Else
                    ' Declining to save clears wcgFile and disables Save, so the analysis has no
                    ' file attached.
                    wcgFile = ""
                    mnuFileSave.Enabled = False
                End If
            End If
            ' Reaching this point marks the input as WCLL, and Abort and Restart become available.
            InputType = Inputs.WCLL

            mnuFileAbort.Enabled = True
            mnuFileRestart.Enabled = True

            Exit Sub
        End If

' Both error paths arrive here: a runtime error, and the rejected-file cases above. The analysis
' controls are hidden and the input title and type are reset.
NotProperInput:
        'this file is not a WC-L file
        pnlGraph.Visible = False
        flxMessage.Visible = False
        tsAccept.Visible = False
        fraControls.Visible = False
        pnlMSDGraph.Visible = False
        fraHemisphere.Visible = False
        txtComments.Visible = False
        txtSysComments.Visible = False
        mnuFileAbort.Enabled = False
        mnuFileRestart.Enabled = False

        InputFileTitle = ""
        InputType = Inputs.DONTKNOW
        ' File 1 is closed again here because an error can jump to this point while the file is
        ' still open.
        FileClose(1)
    End Sub
End Class
