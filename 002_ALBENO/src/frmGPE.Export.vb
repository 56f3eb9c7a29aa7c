' Writes the decoded light-location results to a CSV file, using legacy VB file number 2 from the
' form's handler. When InvokedByDAP is set and there is no sender, the file name comes straight
' from OutputFileBaseName. Otherwise a save dialog picks the file. The output has one header line,
' then a Begin row (deploy) and an End row (popup), then one row per entry in LocMessage. Four
' LocHeader flags each add a four-column track block, and the header, the Begin/End rows and every
' data row must add or leave out the same blocks so the columns stay aligned.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports System.Math
Imports System.IO
Imports Microsoft.VisualBasic.FileIO
Partial Friend Class frmGPE
	Inherits System.Windows.Forms.Form
	
	
	''' <summary>
	''' Builds every row from many Print calls with no newline, each ending in a comma, and ends a
	''' row only with PrintLine. Any edit that adds or drops a field must keep the comma count the
	''' same across all row kinds below.
	''' </summary>
	Public Sub mnuFileExport_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFileExport.Click
		' Any runtime error jumps to Err_Renamed, which closes file 2 and shows the error text, so
		' a failure part-way leaves a partly written CSV on disk.
		On Error GoTo Err_Renamed
		Dim i As Short
		Dim LocDate As Date
		Dim TagString As String
        Dim m As Short
        Dim CDSave As SaveFileDialog

        ' A Nothing sender together with InvokedByDAP marks a call from code rather than from the
        ' menu. That call writes to OutputFileBaseName plus "-LightLoc.csv" with no prompt, and
        ' OpenMode.Output replaces any existing file.
        If InvokedByDAP And eventSender Is Nothing Then
            FileOpen(2, OutputFileBaseName & "-LightLoc.csv", OpenMode.Output)
        Else
            ' The interactive path uses the form's save dialog. The suggested name is only the
            ' file part of the DAP-derived path, so the folder comes from InitialDirectory.
            CDSave = Me.CDSave
            CDSave.Filter = "csv files (*-LightLoc.csv)|*-LightLoc.csv"
            CDSave.FileName = New FileInfo(OutputFileBaseName & "-LightLoc.csv").Name

            ' DAP runs start in the folder of OutputFileBaseName. Manual runs start in the last
            ' folder the user saved to, kept in csvPath.
            If InvokedByDAP Then
                CDSave.InitialDirectory = New FileInfo(OutputFileBaseName).DirectoryName
            Else
                CDSave.InitialDirectory = csvPath
            End If

            CDSave.DefaultExt = "csv"
            CDSave.Title = "Save decoded data"
            CDSave.OverwritePrompt = True
            ' Cancel skips all writing and goes straight to the shared exit label.
            If CDSave.ShowDialog() = Windows.Forms.DialogResult.Cancel Then GoTo Err_Exit
            FileOpen(2, CDSave.FileName, OpenMode.Output)
            ' csvPath is updated only for manual runs, so DAP-driven exports do not change the
            ' remembered folder.
            If Not InvokedByDAP Then
                Dim TempInfo As New FileInfo(CDSave.FileName)
                csvPath = TempInfo.DirectoryName
            End If
        End If

		' TagString fills the DeployID, Ptt and Instr columns, each with its trailing comma. A
		' CurrentId of 0 gives "WCH" in the Ptt column. For example, Title " A1 " with CurrentId
		' 123 and Pat2 gives "A1,123,PAT2,". An instrument type not listed here adds no code.
		If LocHeader.CurrentId = 0 Then
			TagString = LocHeader.Title.Trim() & ",WCH,"
		Else
			TagString = LocHeader.Title.Trim() & "," & CStr(LocHeader.CurrentId) & ","
		End If
		Select Case LocHeader.Instrument
			Case fInstrumentType.Mk10A
				TagString = TagString & "MK10,"
			Case fInstrumentType.Pat2
				TagString = TagString & "PAT2,"
			Case fInstrumentType.Pat
				TagString = TagString & "PAT,"
			Case fInstrumentType.Mk9
				TagString = TagString & "MK9,"
			Case fInstrumentType.Mk8_10
				TagString = TagString & "MK8,"
			Case fInstrumentType.Mk7
				TagString = TagString & "MK7,"
			Case fInstrumentType.SPLASHFSW, fInstrumentType.SPLASHNorm
				TagString = TagString & "SPLASH,"
			Case fInstrumentType.MiniPAT
				TagString = TagString & "MINIPAT,"
		End Select
		' The optional track column names are written only when their flags are set, in the same
		' order the data rows use below.
		Print(2, "Index,DeployID,Ptt,Instr,GeoDay,GeoTime,")
        Print(2, "GeoLong,GeoLongError,GeoLat,GeoLatMSD,GeoLatU,GeoLatSError,GeoLatNError,")
        If LocHeader.KFTrackEnabled Then
            Print(2, "KFTrackLong,KFTrackLongError,KFTrackLat,KFTrackLatError,")
        End If
        If LocHeader.UKFSSTEnabled Then
            Print(2, "UKFSSTLong,UKFSSTLongError,UKFSSTLat,UKFSSTLatError,")
        End If
        If LocHeader.TrackitEnabled Then
            Print(2, "TrackitLong,TrackitLongError,TrackitLat,TrackitLatError,")
        End If
        If LocHeader.TrackitSSTEnabled Then
            Print(2, "TrackitSSTLong,TrackitSSTLongError,TrackitSSTLat,TrackitSSTLatError,")
        End If
		Print(2, "Day,Time,Time Offset,Count,InitLocQ,InitLocTime,InitLat,InitLong,")
		Print(2, "SSTTime,SSTDepth,SSTTemp,Type,Delta,MinDepth,MaxDepth,")
		Print(2, "AttenShallow,AttenDeep,TravelMetric,FoundPrevious,K,")
		Print(2, "LL0,Depth0,LL1,Depth1,LL2,Depth2,LL3,Depth3,LL4,Depth4,LL5,Depth5,")
		PrintLine(2, "LL6,Depth6,LL7,Depth7,LL8,Depth8,LL9,Depth9,LL10,Depth10,LL11,Depth11")

		' Begin row. The leading comma leaves Index empty, TagString fills three columns, and the
		' nine commas blank GeoDay through GeoLatNError.
		Print(2, "," & TagString)
		Print(2, ",,,,,,,,,")

        If LocHeader.KFTrackEnabled Then
            Print(2, ",,,,")
        End If
        If LocHeader.UKFSSTEnabled Then
            Print(2, ",,,,")
        End If
        If LocHeader.TrackitEnabled Then
            Print(2, ",,,,")
        End If
        If LocHeader.TrackitSSTEnabled Then
            Print(2, ",,,,")
        End If

		' StartDate fills Day and Time, and the deploy time error in seconds goes into the Time
		' Offset column.
		Print(2, Format(LocHeader.StartDate, "dd-MMM-yyyy") & ",")
		Print(2, Format(LocHeader.StartDate, "HH:mm:ss") & ",")
		Print(2, CStr(LocHeader.Deploy.TimeErrorSeconds) & ",")

		' A TimeDate equal to FromOADate(0) is treated as having no deploy fix. Eight commas then
		' blank Count through SSTTemp, and "Begin" lands in the Type column. When there is a fix,
		' Count and InitLocQ stay blank, the fix fills InitLocTime, InitLat and InitLong, and four
		' commas then bring "Begin" to Type.
		If LocHeader.Deploy.TimeDate = System.DateTime.FromOADate(0) Then
			PrintLine(2, ",,,,,,,,Begin")
		Else
			Print(2, ",," & Format(LocHeader.Deploy.TimeDate, "dd-MMM-yyyy HH:mm") & ",")
			Print(2, CStr(LocHeader.Deploy.Lat) & ",")
			PrintLine(2, CStr(LocHeader.Deploy.Lon) & ",,,,Begin")
		End If

		' End row, with the same layout as the Begin row but using EndDate and the popup fix, and
		' "End" in the Type column.
		Print(2, "," & TagString)
		Print(2, ",,,,,,,,,")

        If LocHeader.KFTrackEnabled Then
            Print(2, ",,,,")
        End If
        If LocHeader.UKFSSTEnabled Then
            Print(2, ",,,,")
        End If
        If LocHeader.TrackitEnabled Then
            Print(2, ",,,,")
        End If
        If LocHeader.TrackitSSTEnabled Then
            Print(2, ",,,,")
        End If

		Print(2, Format(LocHeader.EndDate, "dd-MMM-yyyy") & ",")
		Print(2, Format(LocHeader.EndDate, "HH:mm:ss") & ",")
		Print(2, CStr(LocHeader.Popup.TimeErrorSeconds) & ",")

		If LocHeader.Popup.TimeDate = System.DateTime.FromOADate(0) Then
			PrintLine(2, ",,,,,,,,End")
		Else
			Print(2, ",," & Format(LocHeader.Popup.TimeDate, "dd-MMM-yyyy HH:mm") & ",")
			Print(2, CStr(LocHeader.Popup.Lat) & ",")
			PrintLine(2, CStr(LocHeader.Popup.Lon) & ",,,,End")
		End If

		' Entries 0 to Nloc - 1 of LocMessage are written in array order, one CSV row each.
		' Rejected entries are kept, but with blank position columns.
		For i = 0 To LocHeader.Nloc - 1
			With LocMessage(i)
				' Only an entry that neither the program nor the user rejected gets its
				' geolocation and track columns filled. The Else branch further down writes the
				' same row with those columns left blank.
				If Not (.Rejected Or .UserRejected) Then
					Print(2, CStr(.Record) & "," & TagString)
					' For a non-midnight entry the reported time is MidSomething plus 12 hours.
					' For example, 10-Mar 00:00 becomes 10-Mar 12:00.
					LocDate = .MidSomething
					If Not .Midnight Then LocDate = LocDate.AddHours(12)
					Print(2, Format(LocDate, "dd-MMM-yyyy") & ",")
					Print(2, Format(LocDate, "HH:mm:ss") & ",")
					Print(2, CStr(.Longitude) & ",")
					Print(2, CStr(.LonSD) & ",")
					Print(2, CStr(.Latitude) & ",")
					Print(2, CStr(.LatMSD) & ",")
					Print(2, CStr(.LatUncertainty) & ",")
					' The south and north errors are written as distances from Latitude. For
					' example, Latitude 30, LatSouth 28.5 and LatNorth 31 give 1.5 and 1.
					Print(2, CStr(.Latitude - .LatSouth) & ",")
					Print(2, CStr(.LatNorth - .Latitude) & ",")

                    ' Each enabled track block writes either its four values or four blanks when
                    ' this entry's estimate is disabled, so the column count never depends on the
                    ' entry.
                    If LocHeader.KFTrackEnabled Then
                        If .KFtrack.Enabled Then
                            Print(2, CStr(.KFtrack.Longitude) & ",")
                            Print(2, CStr(.KFtrack.LongError) & ",")
                            Print(2, CStr(.KFtrack.Latitude) & ",")
                            Print(2, CStr(.KFtrack.LatError) & ",")
                        Else
                            Print(2, ",,,,")
                        End If
                    End If

                    If LocHeader.UKFSSTEnabled Then
                        If .UKFSST.Enabled Then
                            Print(2, CStr(.UKFSST.Longitude) & ",")
                            Print(2, CStr(.UKFSST.LongError) & ",")
                            Print(2, CStr(.UKFSST.Latitude) & ",")
                            Print(2, CStr(.UKFSST.LatError) & ",")
                        Else
                            Print(2, ",,,,")
                        End If
                    End If

                    ' The Trackit and TrackitSST estimates come from the Dusk event for midnight
                    ' entries and from the Dawn event otherwise. The timing, SST and light columns
                    ' below follow the same choice.
                    If LocHeader.TrackitEnabled Then
                        If .Midnight Then
                            If .Dusk.Trackit.Enabled Then
                                Print(2, CStr(.Dusk.Trackit.Longitude) & ",")
                                Print(2, CStr(.Dusk.Trackit.LongError) & ",")
                                Print(2, CStr(.Dusk.Trackit.Latitude) & ",")
                                Print(2, CStr(.Dusk.Trackit.LatError) & ",")
                            Else
                                Print(2, ",,,,")
                            End If
                        Else
                            If .Dawn.Trackit.Enabled Then
                                Print(2, CStr(.Dawn.Trackit.Longitude) & ",")
                                Print(2, CStr(.Dawn.Trackit.LongError) & ",")
                                Print(2, CStr(.Dawn.Trackit.Latitude) & ",")
                                Print(2, CStr(.Dawn.Trackit.LatError) & ",")
                            Else
                                Print(2, ",,,,")
                            End If
                        End If
                    End If
                    If LocHeader.TrackitSSTEnabled Then
                        If .Midnight Then
                            If .Dusk.TrackitSST.Enabled Then
                                Print(2, CStr(.Dusk.TrackitSST.Longitude) & ",")
                                Print(2, CStr(.Dusk.TrackitSST.LongError) & ",")
                                Print(2, CStr(.Dusk.TrackitSST.Latitude) & ",")
                                Print(2, CStr(.Dusk.TrackitSST.LatError) & ",")
                            Else
                                Print(2, ",,,,")
                            End If
                        Else
                            If .Dawn.TrackitSST.Enabled Then
                                Print(2, CStr(.Dawn.TrackitSST.Longitude) & ",")
                                Print(2, CStr(.Dawn.TrackitSST.LongError) & ",")
                                Print(2, CStr(.Dawn.TrackitSST.Latitude) & ",")
                                Print(2, CStr(.Dawn.TrackitSST.LatError) & ",")
                            Else
                                Print(2, ",,,,")
                            End If
                        End If
                    End If
					' Day and Time are the first event time moved back by Timeoffset seconds. For
					' example, TimeDate(0) 18:30:00 with Timeoffset 120 gives 18:28:00, and the
					' offset itself and the repeat count follow.
					If .Midnight Then
						Print(2, Format(.Dusk.TimeDate(0).AddSeconds(-.Dusk.Timeoffset), "dd-MMM-yyyy") & ",")
						Print(2, Format(.Dusk.TimeDate(0).AddSeconds(-.Dusk.Timeoffset), "HH:mm:ss") & ",")
						Print(2, CStr(.Dusk.Timeoffset) & ",")
						Print(2, CStr(.Dusk.Repeats) & ",")
					Else
						Print(2, Format(.Dawn.TimeDate(0).AddSeconds(-.Dawn.Timeoffset), "dd-MMM-yyyy") & ",")
						Print(2, Format(.Dawn.TimeDate(0).AddSeconds(-.Dawn.Timeoffset), "HH:mm:ss") & ",")
						Print(2, CStr(.Dawn.Timeoffset) & ",")
						Print(2, CStr(.Dawn.Repeats) & ",")
					End If
					' Argos quality is kept as a character code and turned back into its character
					' with Chr. A quality of 0 or less blanks all four InitLoc columns.
					If .Argos.Quality > 0 Then
						Print(2, CStr(Chr(CInt(.Argos.Quality))) & ",")
						Print(2, Format(.Argos.Passtime, "dd-MMM-yyyy HH:mm") & ",")
						Print(2, CStr(.Argos.Latitude) & ",")
						Print(2, CStr(.Argos.Longitude) & ",")
					Else
						Print(2, ",,,,")
					End If
					' An SST time equal to FromOADate(0) means no SST sample, and three blanks
					' keep the SSTTime, SSTDepth and SSTTemp columns aligned.
					If .Midnight Then
						If .Dusk.SSTtime = System.DateTime.FromOADate(0) Then
							Print(2, ",,,")
						Else
							Print(2, Format(.Dusk.SSTtime, "dd-MMM-yyyy HH:mm") & ",")
							Print(2, Format(.Dusk.SSTdepth, "#0.0") & ",")
							Print(2, Format(.Dusk.SST, "#0.00") & ",")
						End If
						' Type is "Dusk" and Delta is the whole seconds from TimeDate(0) to
						' TimeDate(1). For example, 18:28:00 to 18:43:30 gives 930.
						Print(2, "Dusk," & CStr(DateDiff(Microsoft.VisualBasic.DateInterval.Second, .Dusk.TimeDate(0), .Dusk.TimeDate(1))) & ",")
						Print(2, CStr(.Dusk.minDepth) & ",")
						Print(2, CStr(.Dusk.maxDepth) & ",")
						' A zero attenuation, travel metric or false FoundPrevious is written as
						' an empty field rather than 0, so readers see missing values rather than
						' zeros.
						If .Dusk.ShallowAtten = 0 Then
							Print(2, ",")
						Else
							Print(2, CStr(.Dusk.ShallowAtten) & ",")
						End If
						If .Dusk.DeepAtten = 0 Then
							Print(2, ",")
						Else
							Print(2, CStr(.Dusk.DeepAtten) & ",")
						End If

						If .Dusk.TravelMetric = 0 Then
							Print(2, ",")
						Else
							Print(2, CStr(.Dusk.TravelMetric) & ",")
						End If

						If .Dusk.FoundPrevious Then
							Print(2, "T,")
						Else
							Print(2, ",")
						End If

						Print(2, CStr(.K) & ",")
						' Writes LocHeader.nLL light-level and depth pairs. A depth of -50 is
						' written as an empty field. The trailing comma after the last pair is
						' left in place before PrintLine ends the row.
						For m = 0 To LocHeader.nLL - 1
							Print(2, CStr(.Dusk.LL(m)) & ",")
							If .Dusk.Depth(m) <> -50 Then
								Print(2, CStr(.Dusk.Depth(m)) & ",")
							Else
								Print(2, ",")
							End If
						Next m
						PrintLine(2, "")
					Else
						If .Dawn.SSTtime = System.DateTime.FromOADate(0) Then
							Print(2, ",,,")
						Else
							Print(2, Format(.Dawn.SSTtime, "dd-MMM-yyyy HH:mm") & ",")
							Print(2, Format(.Dawn.SSTdepth, "#0.0") & ",")
							Print(2, Format(.Dawn.SST, "#0.00") & ",")
						End If
						Print(2, "Dawn," & CStr(DateDiff(Microsoft.VisualBasic.DateInterval.Second, .Dawn.TimeDate(0), .Dawn.TimeDate(1))) & ",")
						Print(2, CStr(.Dawn.minDepth) & ",")
						Print(2, CStr(.Dawn.maxDepth) & ",")
						If .Dawn.ShallowAtten = 0 Then
							Print(2, ",")
						Else
							Print(2, CStr(.Dawn.ShallowAtten) & ",")
						End If
						If .Dawn.DeepAtten = 0 Then
							Print(2, ",")
						Else
							Print(2, CStr(.Dawn.DeepAtten) & ",")
						End If

						If .Dawn.TravelMetric = 0 Then
							Print(2, ",")
						Else
							Print(2, CStr(.Dawn.TravelMetric) & ",")
						End If

						If .Dawn.FoundPrevious Then
							Print(2, "T,")
						Else
							Print(2, ",")
						End If

						Print(2, CStr(.K) & ",")
						For m = 0 To LocHeader.nLL - 1
							Print(2, CStr(.Dawn.LL(m)) & ",")
							If .Dawn.Depth(m) <> -50 Then
								Print(2, CStr(.Dawn.Depth(m)) & ",")
							Else
								Print(2, ",")
							End If
						Next m
						PrintLine(2, "")
					End If
				Else
					' Rejected entry. Index and TagString are written as usual, but the nine Geo
					' columns and every enabled track block are blank. Everything from Day onward
					' is written exactly as for accepted entries.
					Print(2, CStr(.Record) & "," & TagString)
					Print(2, ",,,,,,,,,")

                    If LocHeader.KFTrackEnabled Then
                        Print(2, ",,,,")
                    End If
                    If LocHeader.UKFSSTEnabled Then
                        Print(2, ",,,,")
                    End If
                    If LocHeader.TrackitEnabled Then
                        Print(2, ",,,,")
                    End If
                    If LocHeader.TrackitSSTEnabled Then
                        Print(2, ",,,,")
                    End If

					' Same Dusk/Dawn timing selection as for accepted entries, so both kinds of
					' row share the Day, Time, Time Offset and Count columns.
					If .Midnight Then
						Print(2, Format(.Dusk.TimeDate(0).AddSeconds(-.Dusk.Timeoffset), "dd-MMM-yyyy") & ",")
						Print(2, Format(.Dusk.TimeDate(0).AddSeconds(-.Dusk.Timeoffset), "HH:mm:ss") & ",")
						Print(2, CStr(.Dusk.Timeoffset) & ",")
						Print(2, CStr(.Dusk.Repeats) & ",")
					Else
						Print(2, Format(.Dawn.TimeDate(0).AddSeconds(-.Dawn.Timeoffset), "dd-MMM-yyyy") & ",")
						Print(2, Format(.Dawn.TimeDate(0).AddSeconds(-.Dawn.Timeoffset), "HH:mm:ss") & ",")
						Print(2, CStr(.Dawn.Timeoffset) & ",")
						Print(2, CStr(.Dawn.Repeats) & ",")
					End If
					If .Argos.Quality > 0 Then
						Print(2, CStr(Chr(CInt(.Argos.Quality))) & ",")
						Print(2, Format(.Argos.Passtime, "dd-MMM-yyyy HH:mm") & ",")
						Print(2, CStr(.Argos.Latitude) & ",")
						Print(2, CStr(.Argos.Longitude) & ",")
					Else
						Print(2, ",,,,")
					End If
					' The rest of the rejected row repeats the SST, event-type, attenuation,
					' travel, FoundPrevious, K and light-depth output of the accepted branch. Any
					' change there must be copied here.
					If .Midnight Then
						If .Dusk.SSTtime = System.DateTime.FromOADate(0) Then
							Print(2, ",,,")
						Else
							Print(2, Format(.Dusk.SSTtime, "dd-MMM-yyyy HH:mm") & ",")
							Print(2, Format(.Dusk.SSTdepth, "#0.0") & ",")
							Print(2, Format(.Dusk.SST, "#0.00") & ",")
						End If
						Print(2, "Dusk," & CStr(DateDiff(Microsoft.VisualBasic.DateInterval.Second, .Dusk.TimeDate(0), .Dusk.TimeDate(1))) & ",")
						Print(2, CStr(.Dusk.minDepth) & ",")
						Print(2, CStr(.Dusk.maxDepth) & ",")
						If .Dusk.ShallowAtten = 0 Then
							Print(2, ",")
						Else
							Print(2, CStr(.Dusk.ShallowAtten) & ",")
						End If
						If .Dusk.DeepAtten = 0 Then
							Print(2, ",")
						Else
							Print(2, CStr(.Dusk.DeepAtten) & ",")
						End If

						If .Dusk.TravelMetric = 0 Then
							Print(2, ",")
						Else
							Print(2, CStr(.Dusk.TravelMetric) & ",")
						End If

						If .Dusk.FoundPrevious Then
							Print(2, "T,")
						Else
							Print(2, ",")
						End If

						Print(2, CStr(.K) & ",")
						For m = 0 To LocHeader.nLL - 1
							Print(2, CStr(.Dusk.LL(m)) & ",")
							If .Dusk.Depth(m) <> -50 Then
								Print(2, CStr(.Dusk.Depth(m)) & ",")
							Else
								Print(2, ",")
							End If
						Next m
						PrintLine(2, "")
					Else
						If .Dawn.SSTtime = System.DateTime.FromOADate(0) Then
							Print(2, ",,,")
						Else
							Print(2, Format(.Dawn.SSTtime, "dd-MMM-yyyy HH:mm") & ",")
							Print(2, Format(.Dawn.SSTdepth, "#0.0") & ",")
							Print(2, Format(.Dawn.SST, "#0.00") & ",")
						End If
						Print(2, "Dawn," & CStr(DateDiff(Microsoft.VisualBasic.DateInterval.Second, .Dawn.TimeDate(0), .Dawn.TimeDate(1))) & ",")
						Print(2, CStr(.Dawn.minDepth) & ",")
						Print(2, CStr(.Dawn.maxDepth) & ",")
						If .Dawn.ShallowAtten = 0 Then
							Print(2, ",")
						Else
							Print(2, CStr(.Dawn.ShallowAtten) & ",")
						End If
						If .Dawn.DeepAtten = 0 Then
							Print(2, ",")
						Else
							Print(2, CStr(.Dawn.DeepAtten) & ",")
						End If

						If .Dawn.TravelMetric = 0 Then
							Print(2, ",")
						Else
							Print(2, CStr(.Dawn.TravelMetric) & ",")
						End If

						If .Dawn.FoundPrevious Then
							Print(2, "T,")
						Else
							Print(2, ",")
						End If

						Print(2, CStr(.K) & ",")
						For m = 0 To LocHeader.nLL - 1
							Print(2, CStr(.Dawn.LL(m)) & ",")
							If .Dawn.Depth(m) <> -50 Then
								Print(2, CStr(.Dawn.Depth(m)) & ",")
							Else
								Print(2, ",")
							End If
						Next m
						PrintLine(2, "")
					End If
				End If
			End With
		Next i
		' The menu Tag is cleared only after every row is written. Cancel and error paths jump
		' past this line and leave it as it was.
		mnuFileExport.Tag = ""
' Shared by the normal finish and by dialog Cancel, so file 2 is closed on both paths before
' returning.
Err_Exit: 
		FileClose(2)
		Exit Sub
' Error path. It closes file 2 so the file number is free for the next export, then reports
' Err.Description without retrying.
Err_Renamed: 
		FileClose(2)
		MsgBox("Error in exporting: " & Err.Description)
	End Sub
End Class
