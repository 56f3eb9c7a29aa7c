' Writes the light levels of accepted location messages to a "-LL.txt" table and, when index is 1,
' surface SST readings to a "-SST.txt" table, then writes an R script that runs Trackit on them
' and opens it in Notepad. The light rows are counted first, then the save dialog fixes the base
' path, then the rows are filled, sorted and written. The SST file and the script reuse that path
' and the same file number 2, each closed before the next opens. Fix.first and fix.last come from
' the header's deploy and popup data when present, else from the first and last accepted messages.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility
Partial Friend Class frmGPE
	Inherits System.Windows.Forms.Form
	
	Private Sub Trackit(ByRef index As Short, ByVal webavailable As Boolean)
		'Creates data file for input into the Trackit program.
		Dim i As Short, j As Short
		Dim LocCount As Short
		Dim DawnDusk As IntegerDawnDusk
		Dim td As Date
		Dim outrfile As String
		Dim outcsvfile As String
		Dim dirname As String
		Dim TrackData() As modStructures.trackit
		Dim Datum As modStructures.trackit
		Dim lon360 As Single
	
		' First pass only sizes the array: one slot per positive dawn or dusk light value in each
		' accepted message. The fill pass below can only use fewer slots.
		LocCount = 0
		For i = 0 To LocHeader.Nloc - 1
			If Not (LocMessage(i).Rejected Or LocMessage(i).UserRejected) Then
				For j = 0 To LocHeader.nLL - 1
					If LocMessage(i).Dawn.LL(j) > 0 Then LocCount = LocCount + 1
					If LocMessage(i).Dusk.LL(j) > 0 Then LocCount = LocCount + 1
				Next 
			End If
		Next 
		' With no positive values this gives a zero-length array, and the loops below then write
		' only the header line.
		ReDim TrackData(LocCount - 1)
		' Any runtime error, or a cancelled dialog, jumps to WorkAround, which closes file 2 and
		' leaves without writing or opening a script; an error is reported.
		On Error GoTo WorkAround
		With CDSave
			.Filter = "LL txt files (*-LL.txt)|*-LL.txt"
			.InitialDirectory = New System.IO.FileInfo((OutputFileBaseName)).DirectoryName
			.FileName = New System.IO.FileInfo(OutputFileBaseName & "-LL.txt").Name
			.DefaultExt = "txt"
			.Title = "Save decoded data"
			' OpenMode.Output truncates, so an existing file of the same name is replaced without
			' asking.
			.OverwritePrompt = False
			If .ShowDialog() = Windows.Forms.DialogResult.Cancel Then GoTo WorkAround
			'Avoids common user error of specifying a filename extension
			'The filename must end in -LL.txt.
			If VB.Right(.FileName, 7).ToUpper <> "-LL.TXT" Then
				' For example, "tag.txt" becomes "tag-LL.txt" and "tag" becomes "tag-LL.txt".
				If VB.Right(.FileName, 4).ToUpper = ".TXT" Then
					.FileName = VB.Left(.FileName, Len(.FileName) - 4) & "-LL.txt"
				Else
					.FileName = .FileName & "-LL.txt"
				End If
			End If
			' Takes the folder without its trailing separator: for "C:\data\tag-LL.txt" the name
			' starts at position 9, so the left 7 characters, "C:\data", are kept.
			dirname = VB.Left(.FileName, InStr(.FileName, New System.IO.FileInfo(.FileName).Name) - 2)
			FileOpen(2, .FileName, OpenMode.Output)
		End With
		PrintLine(2, "year month day hour min sec depth light temp")
		' Reset so the counter now serves as the write index into TrackData.
		LocCount = 0
		
		For i = 0 To LocHeader.Nloc - 1
			' Per-message counts of stored dusk and dawn entries, used below to discard sparse
			' sets.
			DawnDusk.Dusk = 0
			DawnDusk.Dawn = 0
			If Not LocMessage(i).Rejected And Not LocMessage(i).UserRejected Then
				For j = 0 To LocHeader.nLL - 1
					If LocMessage(i).Dusk.LL(j) > 0 Then
						DawnDusk.Dusk = DawnDusk.Dusk + 1
						td = LocMessage(i).Dusk.TimeDate(j)
						' Dusk times of messages not flagged Midnight are moved one day later at
						' the same clock time, e.g. OADate 0.75 becomes 1.75.
						If Not LocMessage(i).Midnight Then td = td.FromOADate(td.ToOADate + 1)
						TrackData(LocCount).TimeDate = td
						TrackData(LocCount).Depth = 0
						TrackData(LocCount).LL = LocMessage(i).Dusk.LL(j)
						TrackData(LocCount).SST = LocMessage(i).Dusk.SST
						LocCount = LocCount + 1
					End If 
					
				Next 
				' A message with fewer than five positive dusk values has its dusk entries undone
				' by rewinding the index, so the dawn entries overwrite those slots.
				If DawnDusk.Dusk < 5 Then LocCount = LocCount - DawnDusk.Dusk
				
				For j = 0 To LocHeader.nLL - 1
					If LocMessage(i).Dawn.LL(j) > 0 Then
						DawnDusk.Dawn = DawnDusk.Dawn + 1
						td = LocMessage(i).Dawn.TimeDate(j)
						TrackData(LocCount).TimeDate = td
						TrackData(LocCount).Depth = 0
						TrackData(LocCount).LL = LocMessage(i).Dawn.LL(j)
						TrackData(LocCount).SST = LocMessage(i).Dawn.SST
						LocCount = LocCount + 1
					End If 
				Next 
				' Same rule for dawn: fewer than five entries are discarded and their slots are
				' reused by the next message.
				If DawnDusk.Dawn < 5 Then LocCount = LocCount - DawnDusk.Dawn
			End If 
		Next 
		'Arrange in ascending order
		For i = 0 To LocCount - 2
			For j = i + 1 To LocCount - 1
				If TrackData(j).TimeDate < TrackData(i).TimeDate Then
					Datum = TrackData(j)
					TrackData(j) = TrackData(i)
					TrackData(i) = Datum
				End If
			Next 
			
		Next 
		For i = 0 To LocCount - 1
			' One space-separated row per entry matching the header: depth is written as a literal
			' 0, LL fills the light column and SST the temp column.
			PrintLine(2, CStr(Year(TrackData(i).TimeDate)) & " " & CStr(Month(TrackData(i).TimeDate)) & " " & CStr(DateAndTime.Day(TrackData(i).TimeDate)) & " " & CStr(Hour(TrackData(i).TimeDate)) & " " & CStr(Minute(TrackData(i).TimeDate)) & " " & CStr(Second(TrackData(i).TimeDate)) & " 0 " & CStr(TrackData(i).LL) & " " & CStr(TrackData(i).SST))
		Next 
		FileClose(2)

		If index = 1 Then
			' Cuts the chosen name at its last hyphen, so "C:\data\tag-LL.txt" gives
			' "C:\data\tag-SST.txt".
			outrfile = VB.Left(CDSave.FileName, CDSave.FileName.LastIndexOf("-")) & "-SST.txt"
			FileOpen(2, outrfile, OpenMode.Output)
			PrintLine(2, "year month day hour min sec sst")
			' Two slots per message, one for its dawn reading and one for its dusk reading.
			ReDim TrackData(2 * LocHeader.Nloc - 1)
			LocCount = 0
			For i = 0 To LocHeader.Nloc - 1
				' Only readings at depth 1 or less with a nonzero SST time are kept.
				If LocMessage(i).Dawn.SSTdepth <= 1 And LocMessage(i).Dawn.SSTtime.ToOADate <> 0 Then
					TrackData(LocCount).TimeDate = LocMessage(i).Dawn.SSTtime
					TrackData(LocCount).SST = LocMessage(i).Dawn.SST
					LocCount = LocCount + 1
				End If
				If LocMessage(i).Dusk.SSTdepth <= 1 And LocMessage(i).Dusk.SSTtime.ToOADate <> 0 Then
					TrackData(LocCount).TimeDate = LocMessage(i).Dusk.SSTtime
					TrackData(LocCount).SST = LocMessage(i).Dusk.SST
					LocCount = LocCount + 1
				End If
			Next 
			For i = 0 To LocCount - 2
				For j = i + 1 To LocCount - 1
					If TrackData(j).TimeDate < TrackData(i).TimeDate Then
						Datum = TrackData(j)
						TrackData(j) = TrackData(i)
						TrackData(i) = Datum
					End If
				Next 
			Next 
			' Starting at OADate 0 and tracking the previous row's time means rows repeating the
			' preceding timestamp after sorting are skipped, so each time is written once.
			td = Date.FromOADate(0)

			For i = 0 To LocCount - 1
				If (TrackData(i).TimeDate <> td) Then
					PrintLine(2, CStr(Year(TrackData(i).TimeDate)) & " " & CStr(Month(TrackData(i).TimeDate)) & " " & CStr(DateAndTime.Day(TrackData(i).TimeDate)) & " " & CStr(Hour(TrackData(i).TimeDate)) & " " & CStr(Minute(TrackData(i).TimeDate)) & " " & CStr(Second(TrackData(i).TimeDate)) & " " & CStr(TrackData(i).SST))
				End If
				td = TrackData(i).TimeDate
			Next 
			FileClose(2)
		End If 
		' Drops the 7-character "-LL.txt", so "C:\data\tag-LL.txt" gives the script
		' "C:\data\tag.r".
		outrfile = VB.Left(CDSave.FileName, Len(CDSave.FileName) - 7) & ".r"
		FileOpen(2, outrfile, OpenMode.Output)
		PrintLine(2, "#  This automatically generated script can be used to run the Trackit process in R.")
		PrintLine(2, "")
		If webavailable Then
			PrintLine(2, "#  You will need to have previously installed Trackit in R.")
			PrintLine(2, "#  If you haven't done so, this only needs to be done once.")
			PrintLine(2, "#  Just remove the # symbol from the beginning of the next line:")
			PrintLine(2, "")
			PrintLine(2, "# source(""http://www.soest.hawaii.edu/tag-data/trackit/install"")")
			PrintLine(2, "")
		End If
		PrintLine(2, "#  You will want to disable ""buffered output"" using the R menu item under Misc,")
		PrintLine(2, "#  or by typing ctrl-w in R's console window.")
		PrintLine(2, "#")
		PrintLine(2, "#  To run the script, type ctrl-a to select all the text and ctrl-c to copy it")
		PrintLine(2, "#  into the clipboard; then in the R console window type ctrl-v to paste it in as commands.")
		PrintLine(2, "#")
		PrintLine(2, "#  Hopefully the track will be generated, if it doesn't you will need to adjust the settings")
		PrintLine(2, "#  in the line ""fit <- trackit(prep.track, [parameters])""")
		PrintLine(2, "#  where [parameters] control the action of the Kalman filter:")
		PrintLine(2, "#    u = Directed Eastward Movement Bias of the Random Walk")
		PrintLine(2, "#    v = Directed Northward Movement Bias of the Random Walk")
		PrintLine(2, "#    D = Diffusivity")
		PrintLine(2, "#    ss1 = an error term??")
		PrintLine(2, "#    ss2 = an error term??")
		PrintLine(2, "#    ss3 = an error term??")
		PrintLine(2, "#    rho = ??")
		PrintLine(2, "#    bsst = Bias in SST (degrees C)")
		PrintLine(2, "#    sssst = Error in SST")
		PrintLine(2, "#    rad = radius")
		PrintLine(2, "#    dep1 = model parameter")
		PrintLine(2, "#    dep2 = model parameter")
		PrintLine(2, "#    phi = model parameter")
		PrintLine(2, "#")
		PrintLine(2, "#  Each parameter can have an initial value (e.g. D.i=1000, u.i=0)")
		PrintLine(2, "#  Each parameter can also have an estimation phase (e.g. u.ph=-1, D.ph=2)")
		PrintLine(2, "#    a value of:")
		PrintLine(2, "#     -1 means 'keep fixed at intial value'")
		PrintLine(2, "#      1 means 'esitmate in first phase' (reserved for phi)")
		PrintLine(2, "#      2 means 'esitmate in second phase'")
		PrintLine(2, "#      3 means 'esitmate in third phase' (if u or v are turned on, this is the recommended phase)")
		PrintLine(2, "#    ")
		PrintLine(2, "#  For more details type '?trackit' at the R prompt.  A couple of alternate parameter settings are listed below.")
		PrintLine(2, "#")
		PrintLine(2, "")
		PrintLine(2, "library(trackit)")
		' "C:\data\tag.r" gives "C:\data\tag-trackit.csv". An existing copy is deleted so no
		' earlier result remains if the R run fails.
		outcsvfile = VB.Left(outrfile, Len(outrfile) - 2) & "-trackit.csv"
		If Dir(outcsvfile) <> "" Then Kill(outcsvfile)

		' setwd receives forward slashes: "C:\data" becomes "C:/data".
		While Not dirname.IndexOf("\") = -1
			dirname = dirname.Remove(dirname.IndexOf("\"), 1).Insert(dirname.IndexOf("\"), "/")
		End While
		' Doubles each backslash so the path is valid inside an R string literal. Stepping past
		' the inserted pair (i + 2) keeps the loop from finding the same backslash again.
		i = 1
		While i > 0
			i = InStr(i, outcsvfile, "\")
			If i > 0 Then
				outcsvfile = VB.Left(outcsvfile, i) + "\" + Mid(outcsvfile, i + 1)
				i = i + 2
			End If
		End While
		' Only the bare name is written into read.table, which works because setwd moves R into
		' the file's folder first.
		Dim trackfile As String = New System.IO.FileInfo(CDSave.FileName).Name
		PrintLine(2, "setwd(""" & dirname & """)")
		PrintLine(2, "track<-read.table(""" & trackfile & """, header=TRUE)")
		If index = 1 Then 'ask for the SST from the Web server
			Print(2, "path<-get.sst.from.server(track,")
			' Longitudes go to the 0–360 range, e.g. -150 becomes 210. A HighLong of exactly 0 is
			' written as 360, while a LowLong of 0 stays 0.
			If frmLocation.LowLong >= 0 Then Print(2, CStr(frmLocation.LowLong) & ",") Else Print(2, CStr(360 + frmLocation.LowLong) & ",")
			If frmLocation.HighLong > 0 Then Print(2, CStr(frmLocation.HighLong) & ",") Else Print(2, CStr(360 + frmLocation.HighLong) & ",")
			PrintLine(2, CStr(frmLocation.LowLat) & "," & CStr(frmLocation.HighLat) & ")")
			
			PrintLine(2, "sst<-read.table(""" & VB.Left(trackfile, trackfile.LastIndexOf("-")) & "-SST.txt"", header=TRUE)")
			Print(2, "prep.track<-prepit(track,sst=sst,fix.first=c(")
		Else
			Print(2, "prep.track<-prepit(track,fix.first=c(")
		End If
		td = LocHeader.Deploy.TimeDate
		If td.ToOADate <> 0 Then
			'td contains date if deployed information was provided
			lon360 = LocHeader.Deploy.Lon
			If lon360 < 0 Then lon360 = 360 + lon360
			Print(2, CStr(lon360) & "," & CStr(LocHeader.Deploy.Lat) & ",")
			Print(2, CStr(Year(td)) & "," & CStr(Month(td)) & "," & CStr(DateAndTime.Day(td)) & "," & CStr(Hour(td)) & "," & CStr(Minute(td)) & "," & CStr(Second(td)) & "),")
		Else
			' Finds the first accepted message. If none is accepted, i ends at Nloc and the
			' indexing below raises an error that WorkAround reports.
			For i = 0 To LocHeader.Nloc - 1
				If Not (LocMessage(i).Rejected Or LocMessage(i).UserRejected) Then Exit For
			Next 
			td = LocMessage(i).MidSomething
			' Non-Midnight messages have their MidSomething time moved 12 hours later before use
			' as the fixed start.
			If Not LocMessage(i).Midnight Then td = td.AddHours(12)
			lon360 = LocMessage(i).Longitude
			If lon360 < 0 Then lon360 = 360 + lon360
			Print(2, CStr(lon360) & "," & CStr(LocMessage(i).Latitude) & ",")
			Print(2, CStr(Year(td)) & "," & CStr(Month(td)) & "," & CStr(DateAndTime.Day(td)) & "," & CStr(Hour(td)) & "," & CStr(Minute(td)) & "," & CStr(Second(td)) & "),")
		End If
		Print(2, "fix.last=c(")
		td = LocHeader.EndDate
		If td.ToOADate <> 0 Then
			lon360 = LocHeader.Popup.Lon
			If lon360 < 0 Then lon360 = 360 + lon360
			Print(2, CStr(lon360) & "," & CStr(LocHeader.Popup.Lat) & ",")
			PrintLine(2, CStr(Year(td)) & "," & CStr(Month(td)) & "," & CStr(DateAndTime.Day(td)) & "," & CStr(Hour(td)) & "," & CStr(Minute(td)) & "," & CStr(Second(td)) & "), scan=F)")
		Else
			' Mirror of the start search, walking back to the last accepted message. With none
			' accepted, i ends at -1.
			For i = LocHeader.Nloc - 1 To 0 Step -1
				If Not (LocMessage(i).Rejected Or LocMessage(i).UserRejected) Then Exit For
			Next 
			td = LocMessage(i).MidSomething
			If Not LocMessage(i).Midnight Then td = td.AddHours(12)
			lon360 = LocMessage(i).Longitude
			If lon360 < 0 Then lon360 = 360 + lon360
			Print(2, CStr(lon360) & "," & CStr(LocMessage(i).Latitude) & ",")
			PrintLine(2, CStr(Year(td)) & "," & CStr(Month(td)) & "," & CStr(DateAndTime.Day(td)) & "," & CStr(Hour(td)) & "," & CStr(Minute(td)) & "," & CStr(Second(td)) & "), scan=F)")
		End If
		PrintLine(2, "#fit <- trackit(prep.track, D.i=400, ss2.ph=-1, ss3.ph=-1, D.ph=2)")
		PrintLine(2, "#fit <- trackit(prep.track, D.i=400, ss3.ph=-1)")
		' Active call: D starts at 1000 and is estimated in phase 2, while u, v, ss2 and ss3 stay
		' fixed. The two commented lines above are alternatives the user can switch to.
		PrintLine(2, "fit <- trackit(prep.track, D.i=1000, u.i=0, u.ph=-1, v.i=0, v.ph=-1, ss2.ph=-1, ss3.ph=-1, D.ph=2)")
		PrintLine(2, "if(exists(""fit"")) {")
		PrintLine(2, "  print.trackit(fit)")
		PrintLine(2, "  require(date)")
		PrintLine(2, "  fln1 <- """ & outcsvfile & """")
		PrintLine(2, "# Output track")
		PrintLine(2, "  mdy <- date.mdy(fit$date)")
		PrintLine(2, "  ddate <- fit$decimal.date")
		PrintLine(2, "  dhr <- ddate-trunc(ddate)")
		PrintLine(2, "  hour <- trunc(dhr*24)")
		PrintLine(2, "  min <- trunc((dhr*24-trunc(dhr*24))*60)")
		PrintLine(2, "  stamp <- ISOdatetime(mdy$year, mdy$month, mdy$day, hour, min, 0, tz = ""GMT"")")

		' The extra sst column name is written only when SST data were requested.
		If index = 1 Then
			PrintLine(2, "  cat(c(""pointid"",""datetime"",""mptlon"",""mptlat"",""varlon"",""varlat"",""sst\n""), sep="","", file=fln1)")
		Else
			PrintLine(2, "  cat(c(""pointid"",""datetime"",""mptlon"",""mptlat"",""varlon"",""varlat\n""), sep="","", file=fln1)")
		End If
		PrintLine(2, "  write.table(data.frame(stamp,fit$most.prob.track,fit$var.most.prob.track[,c(1,4)]),append=T,col.names=F,sep="","", na="""", file=fln1)")
		' R opens Explorer with the result CSV selected. The path uses the doubled backslashes
		' built above.
		PrintLine(2, "  shell(""explorer.exe /select," & outcsvfile & """, mustWork=NA)")
		PrintLine(2, "  print.noquote("""")")
		PrintLine(2, "  print.noquote("""")")

		' Removing 7 characters from "tag-LL.txt" leaves "tag", so the message names
		' "tag-trackit.csv", matching outcsvfile.
		PrintLine(2, "  print.noquote(""Success!  Trackit has generated a results file called " & VB.Left(trackfile, Len(trackfile) - 7) & "-trackit.csv"")")
		PrintLine(2, "  print.noquote(""You can drag-and drop this filename back onto GPE to see the results."")")

		PrintLine(2, "} else print.noquote(""Trackit failed to converge."")")

		FileClose(2)
		' The script is shown in Notepad for the user to copy into R. Nothing here runs R itself.
		Shell("notepad """ & outrfile & """", AppWinStyle.NormalFocus)
		Exit Sub
WorkAround: 
		FileClose(2)
		If Err.Number <> 0 Then MsgBox("The Trackit files could not be written:" & vbNewLine & Err.Description, MsgBoxStyle.Critical, "Trackit")
	End Sub
End Class
