Option Strict Off
Option Explicit On
''' <summary>
''' The location window. Tab 0 plots longitude (across) against date (up), tab 1 date against
''' latitude, tab 2 the map (latitude against longitude, sea in the picture box's Aqua), and tab 3
''' holds the check boxes that set LocHeader's *Displayed flags. Each plot is an inner Graph on an
''' outer one that carries its axes, as on frmGPE.
''' </summary>
Friend Class frmLocation
	Inherits System.Windows.Forms.Form

	Public gGraphLong, gPlotLong As Graph
	Public gGraphLat, gPlotLat As Graph
	Public gGraphLatLon, gPlotLatLon As Graph
	''' <summary>
	''' The message that AddPoint drew last during a run; -1 when a run starts, so that its first
	''' point is joined to nothing.
	''' </summary>
	Public LastLoc As Short = -1
	Public LocalDroppedFile As String = ""
	''' <summary>
	''' The map's current limits in degrees (the Trackit script asks for SST over this area).
	''' </summary>
	Public LowLong As Single = -180
	Public HighLong As Single = 180
	Public LowLat As Single = -90
	Public HighLat As Single = 90
	Private Elevations As WorldMap
	Private StartDate As Date = Date.Today
	Private EndDate As Date = Date.Today.AddDays(1)
	''' <summary>
	''' True once Redraw has kept a full picture (Save(True)) that a change of focus can restore.
	''' </summary>
	Private Painted As Boolean
	Private LayersChanged As Boolean

	Private Structure TrackPoint
		Dim T As Date
		Dim Lon As Single
		Dim LonErr As Single
		Dim HasLat As Boolean
		Dim Lat As Single
		Dim LatLo As Single
		Dim LatHi As Single
	End Structure

	''' <summary>
	''' Heights (land) and depths (sea) in metres, read from world.10min.elevation when first asked.
	''' </summary>
	Public ReadOnly Property WorldElevations() As WorldMap
		Get
			If Elevations Is Nothing Then Elevations = New WorldMap
			Return Elevations
		End Get
	End Property

	Public Sub New()
		InitializeComponent()
		gGraphLong = New Graph(pctGraphLong)
		gPlotLong = New Graph(pctPlotLong)
		gGraphLat = New Graph(pctGraphLat)
		gPlotLat = New Graph(pctPlotLat)
		gGraphLatLon = New Graph(pctGraphLatLon)
		gPlotLatLon = New Graph(pctPlotLatLon)
		RescaleAxes()
	End Sub

#Region "Axes"
	Public Sub DateLimits(ByVal d1 As Date, ByVal d2 As Date)
		StartDate = d1
		EndDate = d2
		If EndDate <= StartDate Then EndDate = StartDate.AddDays(1)
	End Sub

	Public Sub LatLimits(ByVal a As Single, ByVal b As Single)
		LowLat = a
		HighLat = b
		If HighLat <= LowLat Then HighLat = LowLat + 1
	End Sub

	Public Sub LongLimits(ByVal a As Single, ByVal b As Single)
		LowLong = a
		HighLong = b
		If HighLong <= LowLong Then HighLong = LowLong + 1
	End Sub

	''' <summary>
	''' Draws the three pairs of axes for the current limits, which also sets the inner graphs'
	''' scales, then redraws every layer.
	''' </summary>
	Public Sub RescaleAxes()
		Dim t1 As Double = StartDate.ToOADate
		Dim t2 As Double = EndDate.ToOADate
		Dim dLon As Double = TickStep(HighLong - LowLong)
		Dim dLat As Double = TickStep(HighLat - LowLat)
		Dim dT As Double = TickStep(t2 - t1)

		gGraphLong.Clear()
		AxisBottom(gGraphLong, gPlotLong, "Longitude", LowLong, HighLong, Math.Ceiling(LowLong / dLon) * dLon, dLon, False, True)
		AxisLeft(gGraphLong, gPlotLong, "Date", t1, t2, Math.Ceiling(t1 / dT) * dT, dT, False, False, True)
		gGraphLat.Clear()
		AxisBottom(gGraphLat, gPlotLat, "Date", t1, t2, Math.Ceiling(t1 / dT) * dT, dT, False, False, True)
		AxisLeft(gGraphLat, gPlotLat, "Latitude", LowLat, HighLat, Math.Ceiling(LowLat / dLat) * dLat, dLat, False, True)
		gGraphLatLon.Clear()
		AxisBottom(gGraphLatLon, gPlotLatLon, "Longitude", LowLong, HighLong, Math.Ceiling(LowLong / dLon) * dLon, dLon, False, True)
		AxisLeft(gGraphLatLon, gPlotLatLon, "Latitude", LowLat, HighLat, Math.Ceiling(LowLat / dLat) * dLat, dLat, False, True)
		Painted = False
		Redraw(False, False, 0)
	End Sub

	''' <summary>
	''' A step of 1, 2 or 5 times a power of ten giving at most six intervals over the range.
	''' </summary>
	Private Function TickStep(ByVal range As Double) As Double
		Dim s As Double = 10 ^ Math.Floor(Math.Log10(range / 6))
		If s * 2 >= range / 6 Then
			If s < range / 6 Then s = s * 2
		Else
			s = s * 5
		End If
		Return s
	End Function
#End Region

#Region "Map"
	''' <summary>
	''' Fills the land (and lakes in the sea colour) of modPublic's Map on the map graph, loading it
	''' first from the coastline file beside the exe. A ring is drawn once more a turn east or west
	''' where that shows it, as with a 0-360 view.
	''' </summary>
	Public Sub AddMap()
		Dim i, k As Integer
		Dim turn As Single
		Dim landBrush As New SolidBrush(Color.DarkKhaki)
		Dim seaBrush As New SolidBrush(pctPlotLatLon.BackColor)
		If nSection = 0 Then LoadMap()
		For i = 0 To nSection - 1
			With mapindex(i)
				For Each turn In New Single() {-360, 0, 360}
					If .maxLon + turn >= LowLong And .minLon + turn <= HighLong And .maxLat >= LowLat And .minLat <= HighLat Then
						Dim pts(.endIndex - .startIndex) As Point
						For k = .startIndex To .endIndex
							pts(k - .startIndex) = New Point(gPlotLatLon.ScaleX(Map(0, k) + turn), gPlotLatLon.ScaleY(Map(1, k)))
						Next k
						gPlotLatLon.gr.FillPolygon(If(.land, landBrush, seaBrush), pts)
						gPlotLatLon.gr.DrawPolygon(Pens.DimGray, pts)
					End If
				Next turn
			End With
		Next i
	End Sub

	''' <summary>
	''' Reads world.110m.coast from the folder of ALBENO.exe: a line "> 1" starts a land ring ("> 0"
	''' a lake), each other line is "longitude latitude"; lines starting with ";" are comments.
	''' </summary>
	Private Sub LoadMap()
		Dim s As String
		nSection = 0
		nEntry = 0
		For Each s In System.IO.File.ReadAllLines(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(GetType(frmLocation).Assembly.Location), "world.110m.coast"))
			If s.StartsWith(">") Then
				mapindex(nSection).startIndex = nEntry
				mapindex(nSection).land = Val(Mid(s, 2)) <> 0
				mapindex(nSection).minLon = 999 : mapindex(nSection).maxLon = -999
				mapindex(nSection).minLat = 999 : mapindex(nSection).maxLat = -999
				nSection = nSection + 1
			ElseIf s <> "" And Not s.StartsWith(";") Then
				' Val would read on past the space, so each number is cut out first.
				Map(0, nEntry) = Val(s.Split(" "c)(0))
				Map(1, nEntry) = Val(s.Split(" "c)(1))
				With mapindex(nSection - 1)
					.endIndex = nEntry
					If Map(0, nEntry) < .minLon Then .minLon = Map(0, nEntry)
					If Map(0, nEntry) > .maxLon Then .maxLon = Map(0, nEntry)
					If Map(1, nEntry) < .minLat Then .minLat = Map(1, nEntry)
					If Map(1, nEntry) > .maxLat Then .maxLat = Map(1, nEntry)
				End With
				nEntry = nEntry + 1
			End If
		Next s
	End Sub
#End Region

#Region "Drawing"
	''' <summary>
	''' Draws every displayed layer in LocHeader's colours and marks the current message. With
	''' newFocus only the current message has changed, so the last full picture is put back and
	''' marked again. OnlyPaintMap leaves the two date plots alone. FeintColor above 0 draws the
	''' layers faint, as the background of a run that AddPoint then draws over.
	''' </summary>
	Public Sub Redraw(Optional ByVal OnlyPaintMap As Boolean = False, Optional ByVal newFocus As Boolean = False, Optional ByVal FeintColor As Short = 0)
		Dim i As Integer
		Dim pts As New List(Of TrackPoint)
		ShowLayers()
		If newFocus And Painted Then
			If Not OnlyPaintMap Then gPlotLong.Restore(True) : gPlotLat.Restore(True)
			gPlotLatLon.Restore(True)
		Else
			If Not OnlyPaintMap Then gPlotLong.Clear() : gPlotLat.Clear()
			gPlotLatLon.Clear()
			AddMap()
			With LocHeader
				If .TrackitSSTEnabled And .TrackitSSTDisplayed Then PlotTrack(TrackitPoints(True), .TrackitSSTColor, FeintColor, True, OnlyPaintMap)
				If .TrackitEnabled And .TrackitDisplayed Then PlotTrack(TrackitPoints(False), .TrackitColor, FeintColor, True, OnlyPaintMap)
				If .UKFSSTEnabled And .UKFSSTDisplayed Then PlotTrack(KalmanPoints(True), .UKFSSTColor, FeintColor, True, OnlyPaintMap)
				If .KFTrackEnabled And .KFTrackDisplayed Then PlotTrack(KalmanPoints(False), .KFTrackColor, FeintColor, True, OnlyPaintMap)
				If .ExtArgosEnabled And .ExtArgosDisplayed And LocalLocations IsNot Nothing Then
					For i = 0 To LocalLocations.Length - 1
						If LocalLocations(i).Enabled Then pts.Add(NewPoint(LocalLocations(i).Passtime, LocalLocations(i).Longitude, 0, LocalLocations(i).Latitude, 0))
					Next i
					PlotTrack(pts, .ExtArgosColor, FeintColor, True, OnlyPaintMap)
				End If
				If .UserRejectedDisplayed Then PlotTrack(MessagePoints(True), .UserRejectedColor, FeintColor, False, OnlyPaintMap)
				If .RawDisplayed Then PlotTrack(MessagePoints(False), .RawColor, FeintColor, True, OnlyPaintMap)
				If .RawPopupDisplayed Then
					pts = New List(Of TrackPoint)
					If Math.Abs(.Deploy.Lat) < 90 Then pts.Add(NewPoint(.Deploy.TimeDate, .Deploy.Lon, 0, .Deploy.Lat, 0))
					If Math.Abs(.Popup.Lat) < 90 Then pts.Add(NewPoint(.Popup.TimeDate, .Popup.Lon, 0, .Popup.Lat, 0))
					PlotTrack(pts, .RawColorPopup, FeintColor, False, OnlyPaintMap, True)
				End If
			End With
			If Not OnlyPaintMap Then gPlotLong.Save(True) : gPlotLat.Save(True)
			gPlotLatLon.Save(True)
			Painted = Not OnlyPaintMap
		End If
		If FeintColor = 0 And LocHeader.RawActiveDisplayed And CLoc >= 0 And CLoc < LocHeader.Nloc Then
			pts = New List(Of TrackPoint)
			pts.Add(MessagePoint(CLoc))
			PlotTrack(pts, LocHeader.RawColorActive, 0, False, OnlyPaintMap, True)
		End If
		gPlotLong.Refresh()
		gPlotLat.Refresh()
		gPlotLatLon.Refresh()
	End Sub

	''' <summary>
	''' Keeps the plots as they are now; AddPointToSavedGraph draws on this copy.
	''' </summary>
	Public Sub SaveGraph()
		gPlotLong.Save(False)
		gPlotLat.Save(False)
		gPlotLatLon.Save(False)
	End Sub

	''' <summary>
	''' Draws the current message's position, joined to LastLoc's; with Keep it becomes LastLoc.
	''' </summary>
	Public Sub AddPoint(ByVal Keep As Boolean)
		Dim pts As New List(Of TrackPoint)
		If CLoc < 0 Or CLoc >= LocHeader.Nloc Then Exit Sub
		If LastLoc >= 0 And LastLoc < LocHeader.Nloc Then pts.Add(MessagePoint(LastLoc))
		pts.Add(MessagePoint(CLoc))
		PlotTrack(pts, LocHeader.RawColor, 0, True, False)
		If Keep Then LastLoc = CLoc
		gPlotLong.Refresh()
		gPlotLat.Refresh()
		gPlotLatLon.Refresh()
	End Sub

	''' <summary>
	''' Puts back the plots kept by SaveGraph and draws the current position on them: a trial
	''' position, or with Keep one that stays, kept in the saved copy too.
	''' </summary>
	Public Sub AddPointToSavedGraph(ByVal Keep As Boolean)
		gPlotLong.Restore(False)
		gPlotLat.Restore(False)
		gPlotLatLon.Restore(False)
		AddPoint(Keep)
		If Keep Then SaveGraph()
	End Sub

	''' <summary>
	''' Draws the points on the three plots: error bars, a cross (or with Box a filled square) at
	''' each, and with Joined a line through them. Points without a latitude appear on the
	''' longitude plot only.
	''' </summary>
	Private Sub PlotTrack(ByVal pts As List(Of TrackPoint), ByVal c As Color, ByVal FeintColor As Short, ByVal Joined As Boolean, ByVal OnlyPaintMap As Boolean, Optional ByVal Box As Boolean = False)
		Dim q As TrackPoint
		If FeintColor > 0 Then c = Color.FromArgb(255 \ (1 + 2 * FeintColor), c)
		Dim p As New Pen(c)
		Dim b As New SolidBrush(c)
		gPlotLong.FirstPoint = True
		gPlotLat.FirstPoint = True
		gPlotLatLon.FirstPoint = True
		For Each q In pts
			If Not OnlyPaintMap Then
				If Joined Then gPlotLong.Line(q.Lon, q.T, p)
				If q.LonErr > 0 Then gPlotLong.Line(q.Lon - q.LonErr, q.T, q.Lon + q.LonErr, q.T, p)
				If Box Then gPlotLong.PlotBox(q.Lon, q.T, p, b, 4) Else gPlotLong.PlotCross(q.Lon, q.T, p, 3)
			End If
			If q.HasLat Then
				If Not OnlyPaintMap Then
					If Joined Then gPlotLat.Line(q.T, q.Lat, p)
					If q.LatHi > q.LatLo Then gPlotLat.Line(q.T, q.LatLo, q.T, q.LatHi, p)
					If Box Then gPlotLat.PlotBox(q.T, q.Lat, p, b, 4) Else gPlotLat.PlotCross(q.T, q.Lat, p, 3)
				End If
				If Joined Then gPlotLatLon.Line(q.Lon, q.Lat, p)
				If q.LonErr > 0 Then gPlotLatLon.Line(q.Lon - q.LonErr, q.Lat, q.Lon + q.LonErr, q.Lat, p)
				If q.LatHi > q.LatLo Then gPlotLatLon.Line(q.Lon, q.LatLo, q.Lon, q.LatHi, p)
				If Box Then gPlotLatLon.PlotBox(q.Lon, q.Lat, p, b, 4) Else gPlotLatLon.PlotCross(q.Lon, q.Lat, p, 3)
			End If
		Next q
	End Sub

	Private Function NewPoint(ByVal t As Date, ByVal Lon As Single, ByVal LonErr As Single, ByVal Lat As Single, ByVal LatErr As Single) As TrackPoint
		NewPoint.T = t
		NewPoint.Lon = Lon
		NewPoint.LonErr = LonErr
		NewPoint.HasLat = True
		NewPoint.Lat = Lat
		NewPoint.LatLo = Lat - LatErr
		NewPoint.LatHi = Lat + LatErr
	End Function

	''' <summary>
	''' A message's light-based position, its latitude only once processed.
	''' </summary>
	Private Function MessagePoint(ByVal i As Short) As TrackPoint
		With LocMessage(i)
			MessagePoint = NewPoint(.MidSomething, .Longitude, .LonSD, .Latitude, 0)
			MessagePoint.HasLat = .LatProcessed
			MessagePoint.LatLo = .LatSouth
			MessagePoint.LatHi = .LatNorth
		End With
	End Function

	''' <summary>
	''' The positions of the messages that are neither rejected nor without a time, the user-rejected
	''' ones or the others.
	''' </summary>
	Private Function MessagePoints(ByVal UserRejected As Boolean) As List(Of TrackPoint)
		Dim i As Short
		MessagePoints = New List(Of TrackPoint)
		For i = 0 To LocHeader.Nloc - 1
			If Not LocMessage(i).Rejected And LocMessage(i).MidSomething.ToOADate <> 0 And LocMessage(i).UserRejected = UserRejected Then
				MessagePoints.Add(MessagePoint(i))
			End If
		Next i
	End Function

	Private Function KalmanPoints(ByVal UKFSST As Boolean) As List(Of TrackPoint)
		Dim i As Short
		Dim k As Kalman
		KalmanPoints = New List(Of TrackPoint)
		For i = 0 To LocHeader.Nloc - 1
			If UKFSST Then k = LocMessage(i).UKFSST Else k = LocMessage(i).KFtrack
			If k.Enabled Then KalmanPoints.Add(NewPoint(LocMessage(i).MidSomething, k.Longitude, k.LongError, k.Latitude, k.LatError))
		Next i
	End Function

	Private Function TrackitPoints(ByVal WithSST As Boolean) As List(Of TrackPoint)
		Dim i As Short
		Dim k As KalmanWithDate
		Dim e As DawnOrDusk
		TrackitPoints = New List(Of TrackPoint)
		For i = 0 To LocHeader.Nloc - 1
			For Each e In New DawnOrDusk() {LocMessage(i).Dusk, LocMessage(i).Dawn}
				If WithSST Then k = e.TrackitSST Else k = e.Trackit
				If k.Enabled Then TrackitPoints.Add(NewPoint(k.TimeDate, k.Longitude, k.LongError, k.Latitude, k.LatError))
			Next e
		Next i
	End Function
#End Region

#Region "Layers"
	''' <summary>
	''' Sets the check boxes from LocHeader: a track's box is enabled while the track is held.
	''' </summary>
	Private Sub ShowLayers()
		With LocHeader
			chkArgos.Enabled = .ExtArgosEnabled : chkArgos.Checked = .ExtArgosDisplayed
			chkKFTrack.Enabled = .KFTrackEnabled : chkKFTrack.Checked = .KFTrackDisplayed
			chkUKFSST.Enabled = .UKFSSTEnabled : chkUKFSST.Checked = .UKFSSTDisplayed
			chkTrackit.Enabled = .TrackitEnabled : chkTrackit.Checked = .TrackitDisplayed
			chkTrackitSST.Enabled = .TrackitSSTEnabled : chkTrackitSST.Checked = .TrackitSSTDisplayed
		End With
	End Sub

	Private Sub chkLayer_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkArgos.CheckedChanged, chkKFTrack.CheckedChanged, chkUKFSST.CheckedChanged, chkTrackit.CheckedChanged, chkTrackitSST.CheckedChanged
		If sender Is chkArgos Then LocHeader.ExtArgosDisplayed = chkArgos.Checked
		If sender Is chkKFTrack Then LocHeader.KFTrackDisplayed = chkKFTrack.Checked
		If sender Is chkUKFSST Then LocHeader.UKFSSTDisplayed = chkUKFSST.Checked
		If sender Is chkTrackit Then LocHeader.TrackitDisplayed = chkTrackit.Checked
		If sender Is chkTrackitSST Then LocHeader.TrackitSSTDisplayed = chkTrackitSST.Checked
		If tabGraph.SelectedIndex = 3 Then LayersChanged = True
	End Sub

	''' <summary>
	''' Nothing is drawn while the check boxes are showing: the plots are redrawn on leaving them.
	''' </summary>
	Private Sub tabGraph_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tabGraph.SelectedIndexChanged
		If LayersChanged And tabGraph.SelectedIndex <> 3 Then
			LayersChanged = False
			Redraw(False, False, 0)
		End If
	End Sub
#End Region

#Region "Track files"
	''' <summary>
	''' Imports a track file: Kind 0 Argos locations, 1 the CSV the driver writes, 2 a Trackit
	''' result, -1 told from the file's header. The track's check box and Delete menu item are
	''' enabled and the plots redrawn.
	''' </summary>
	Public Sub FileDrop(ByVal File As String, ByVal Kind As Short)
		Dim h As Short = FreeFile()
		Dim Header As String
		FileOpen(h, File, OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
		Header = GetTitle(h)
		If Kind = -1 Then Kind = TrackKind(Header)
		Select Case Kind
			Case 0
				ReadArgos(h, Header)
				LocHeader.ExtArgosEnabled = True
				LocHeader.ExtArgosDisplayed = True
				frmGPE.mnuDeleteExtArgos.Visible = True
			Case 1
				ReadKalman(h, Header)
				LocHeader.KFTrackEnabled = True
				LocHeader.KFTrackDisplayed = True
				frmGPE.mnuDeleteKalman.Visible = True
			Case 2
				If findCol(Header, "sst") >= 0 Then
					ReadTrackit(h, Header, True)
					LocHeader.TrackitSSTEnabled = True
					LocHeader.TrackitSSTDisplayed = True
					frmGPE.mnuDeleteTrackitSST.Visible = True
				Else
					ReadTrackit(h, Header, False)
					LocHeader.TrackitEnabled = True
					LocHeader.TrackitDisplayed = True
					frmGPE.mnuDeleteTrackit.Visible = True
				End If
			Case Else
				FileClose(h)
				MsgBox("Inappropriate file to drop: " + File)
				Exit Sub
		End Select
		FileClose(h)
		LocalDroppedFile = File
		Dirty = True
		ShowLayers()
		If tabGraph.SelectedIndex <> 3 Then Redraw(False, False, 0)
	End Sub

	''' <summary>
	''' The same header tests as frmGPE.FileDrop, in the same order; -1 for none.
	''' </summary>
	Private Function TrackKind(ByVal Header As String) As Short
		If findCol(Header, "DeployID") >= 0 And findCol(Header, "Latitude") >= 0 And findCol(Header, "Date") >= 0 And findCol(Header, "LocationQuality") >= 0 And findCol(Header, "Longitude") >= 0 Then
			Return 0
		ElseIf findCol(Header, "Date") >= 0 And findCol(Header, "MostProbTrackLatitude") >= 0 And findCol(Header, "MostProbTrackLongitude") >= 0 Then
			Return 1
		ElseIf findCol(Header, "datetime") >= 0 And findCol(Header, "mptlat") >= 0 And findCol(Header, "mptlon") >= 0 And findCol(Header, "varlat") >= 0 And findCol(Header, "varlon") >= 0 Then
			Return 2
		End If
		Return -1
	End Function

	Private Sub ReadArgos(ByVal h As Short, ByVal Header As String)
		Dim s, q As String
		Dim a As ArgosLocation
		Dim Lat, Lon As Single
		Dim locs As New List(Of ArgosLocation)
		Do Until EOF(h)
			s = LineInput(h)
			If ReadNumber(GetSubString(s, findCol(Header, "Latitude")), Lat) And ReadNumber(GetSubString(s, findCol(Header, "Longitude")), Lon) Then
				a.Passtime = getDate(GetSubString(s, findCol(Header, "Date")))
				q = GetSubString(s, findCol(Header, "LocationQuality"))
				' The class is kept as its character code, as for the messages' own Argos fixes.
				If q <> "" Then a.Quality = Asc(Strings.Right(q, 1)) Else a.Quality = 0
				a.Latitude = Lat
				a.Longitude = ShownLong(Lon)
				a.Enabled = True
				locs.Add(a)
			End If
		Loop
		LocalLocations = locs.ToArray()
	End Sub

	''' <summary>
	''' Each row's position goes to the messages of its date, which lose any earlier one.
	''' </summary>
	Private Sub ReadKalman(ByVal h As Short, ByVal Header As String)
		Dim s As String
		Dim i As Short
		Dim d As Date
		Dim Lat, Lon As Single
		For i = 0 To LocHeader.Nloc - 1
			LocMessage(i).KFtrack.Enabled = False
		Next i
		Do Until EOF(h)
			s = LineInput(h)
			If ReadNumber(GetSubString(s, findCol(Header, "MostProbTrackLatitude")), Lat) And ReadNumber(GetSubString(s, findCol(Header, "MostProbTrackLongitude")), Lon) Then
				d = getDate(GetSubString(s, findCol(Header, "Date"))).Date
				For i = 0 To LocHeader.Nloc - 1
					If MessageDate(i) = d Then
						With LocMessage(i).KFtrack
							.Enabled = True
							.TimeDate = d
							.Latitude = Lat
							.Longitude = ShownLong(Lon)
							.LatError = 0
							.LongError = 0
						End With
					End If
				Next i
			End If
		Loop
	End Sub

	''' <summary>
	''' As ReadKalman, into the Trackit result of the event the message is timed by (dusk for a
	''' midnight, dawn for a midday); the errors are 2.447747 standard deviations, as for the
	''' Kalman tracks.
	''' </summary>
	Private Sub ReadTrackit(ByVal h As Short, ByVal Header As String, ByVal WithSST As Boolean)
		Dim s As String
		Dim i As Short
		Dim k As KalmanWithDate
		Dim Lat, Lon, vLat, vLon As Single
		For i = 0 To LocHeader.Nloc - 1
			If WithSST Then
				LocMessage(i).Dusk.TrackitSST.Enabled = False : LocMessage(i).Dawn.TrackitSST.Enabled = False
			Else
				LocMessage(i).Dusk.Trackit.Enabled = False : LocMessage(i).Dawn.Trackit.Enabled = False
			End If
		Next i
		Do Until EOF(h)
			s = LineInput(h)
			If ReadNumber(GetSubString(s, findCol(Header, "mptlat")), Lat) And ReadNumber(GetSubString(s, findCol(Header, "mptlon")), Lon) Then
				vLat = 0 : vLon = 0
				ReadNumber(GetSubString(s, findCol(Header, "varlat")), vLat)
				ReadNumber(GetSubString(s, findCol(Header, "varlon")), vLon)
				k.Enabled = True
				k.TimeDate = getDate(GetSubString(s, findCol(Header, "datetime")))
				k.Latitude = Lat
				k.Longitude = ShownLong(Lon)
				k.LatError = 2.447747 * Math.Sqrt(Math.Abs(vLat))
				k.LongError = 2.447747 * Math.Sqrt(Math.Abs(vLon))
				For i = 0 To LocHeader.Nloc - 1
					If MessageDate(i) = k.TimeDate.Date Then
						If LocMessage(i).Midnight And WithSST Then LocMessage(i).Dusk.TrackitSST = k
						If LocMessage(i).Midnight And Not WithSST Then LocMessage(i).Dusk.Trackit = k
						If Not LocMessage(i).Midnight And WithSST Then LocMessage(i).Dawn.TrackitSST = k
						If Not LocMessage(i).Midnight And Not WithSST Then LocMessage(i).Dawn.Trackit = k
					End If
				Next i
			End If
		Loop
	End Sub

	''' <summary>
	''' The date a message's track positions carry, as the Kalman input gives it (a midday moved
	''' on 12 hours); never matched for a rejected message.
	''' </summary>
	Private Function MessageDate(ByVal i As Short) As Date
		If LocMessage(i).Rejected Or LocMessage(i).UserRejected Then Return Date.MinValue
		MessageDate = LocMessage(i).MidSomething
		If Not LocMessage(i).Midnight Then MessageDate = MessageDate.AddHours(12)
		Return MessageDate.Date
	End Function

	''' <summary>
	''' A number in the file's invariant form; False for an empty field or NaN.
	''' </summary>
	Private Function ReadNumber(ByVal s As String, ByRef v As Single) As Boolean
		Dim d As Double
		If Not Double.TryParse(s, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, d) Or Double.IsNaN(d) Then Return False
		v = d
		Return True
	End Function

	''' <summary>
	''' A longitude in the file's convention: 0 to 360 with Use360long, else -180 to 180.
	''' </summary>
	Private Function ShownLong(ByVal Lon As Single) As Single
		If LocHeader.Use360long And Lon < 0 Then Lon = Lon + 360
		If Not LocHeader.Use360long And Lon > 180 Then Lon = Lon - 360
		Return Lon
	End Function
#End Region

	Private Sub cmdAbort_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAbort.Click
		AbortAutoRun = True
	End Sub

	Private Sub frmLocation_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
		' Resize comes before New has made the graphs, and a minimised window has no room to draw.
		If gPlotLatLon Is Nothing Or Me.WindowState = FormWindowState.Minimized Then Exit Sub
		gGraphLong.Resize()
		gPlotLong.Resize()
		gGraphLat.Resize()
		gPlotLat.Resize()
		gGraphLatLon.Resize()
		gPlotLatLon.Resize()
		RescaleAxes()
	End Sub
End Class
