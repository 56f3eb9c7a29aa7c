Imports System.Drawing
Imports System.IO
Imports ALBENO
Imports Xunit

''' <summary>
''' The location window on the processed track of ProcessedTrack, loaded in a session as a user
''' drops the .wcg2: track files imported onto its messages, the map and its layers, the elevation
''' grid and a run's point-by-point drawing.
''' </summary>
Public Class FileDropTests
    Implements IClassFixture(Of ProcessedTrack)

    ''' <summary>
    ''' This is the path of the fixture's processed file. The fixture is built once and shared by
    ''' every test in this class.
    ''' </summary>
    Private ReadOnly Wcg2 As String
    ''' <summary>
    ''' OnTrack sets this before each body runs, and the lambdas read it from here.
    ''' </summary>
    Private Loc As frmLocation

    Public Sub New(track As ProcessedTrack)
        Wcg2 = Path.Combine(track.Folder, "tag.wcg2")
    End Sub

    ''' <summary>
    ''' OnTrack opens a session, drops the processed file and checks that it loaded. It then runs
    ''' the body with the location window on tab 2. Ending the Using closes the main window after
    ''' the body has run.
    ''' </summary>
    Private Sub OnTrack(body As Action)
        Using gpe As New GpeSession()
            gpe.Form.FileDrop(Wcg2)
            ' And, unlike AndAlso, evaluates both parts. The tests need more than four messages
            ' and a calibrated latitude.
            Assert.True(LocHeader.Nloc > 4 And LocHeader.LatCalibrated)
            Loc = ALBENO.My.MyProject.Forms.frmLocation
            Loc.tabGraph.SelectedIndex = 2
            body()
        End Using
    End Sub

    ''' <summary>
    ''' Each call gets a new folder, so the files that different tests name track.csv never collide.
    ''' </summary>
    Private Function TrackFile(ParamArray lines() As String) As String
        Dim f As String = Path.Combine(AlbenoRun.NewFolder(), "track.csv")
        File.WriteAllLines(f, lines)
        Return f
    End Function

    ''' <summary>The date a message's track position carries: a midday's is 12 hours on.</summary>
    Private Function TrackDate(i As Integer) As Date
        ' A midday at 12 Jun 14:00 plus 12 hours is 13 Jun 02:00, so its date is 13 Jun. A
        ' midnight keeps its own date.
        Return LocMessage(i).MidSomething.AddHours(If(LocMessage(i).Midnight, 0, 12)).Date
    End Function

    ''' <summary>True when the pixel at (x, y) in chart units, or one next to it, has colour c.</summary>
    Private Function Shows(g As Graph, x As Double, y As Double, c As Color) As Boolean
        ' The 3x3 block of pixels around the point is searched, so a point one pixel off from
        ' rounding in ScaleX or ScaleY still counts.
        For dx = -1 To 1
            For dy = -1 To 1
                If g(g.ScaleX(x) + dx, g.ScaleY(y) + dy).ToArgb() = c.ToArgb() Then Return True
            Next
        Next
        Return False
    End Function

    <Fact>
    Public Sub ArgosFileAddsItsLayer()
        OnTrack(Sub()
                    ' This is set before the drop, so longitudes are read in 0..360. For example,
                    ' -150.25 + 360 gives the 209.75 asserted below.
                    LocHeader.Use360long = True
                    Dim f = TrackFile("DeployID,Ptt,Instr,Date,Type,LocationQuality,Latitude,Longitude",
                                      "T1,54321,MK10,11-Jun-2020 10:00:00,Argos,3,35.5,-150.25",
                                      "T1,54321,MK10,12-Jun-2020 10:00:00,Argos,Z,,",
                                      "T1,54321,MK10,13-Jun-2020 10:00:00,Argos,B,34,210")
                    Loc.FileDrop(f, 0)
                    ' The row with quality Z and no position is not kept, so two of the three rows
                    ' remain.
                    Assert.Equal(2, LocalLocations.Length)
                    Assert.Equal(New Date(2020, 6, 11, 10, 0, 0), LocalLocations(0).Passtime)
                    ' Quality holds the character code of the quality field, not the number 3.
                    Assert.Equal(CShort(Asc("3")), LocalLocations(0).Quality)
                    Assert.Equal(209.75F, LocalLocations(0).Longitude)
                    Assert.Equal(34.0F, LocalLocations(1).Latitude)
                    Assert.True(LocHeader.ExtArgosEnabled And Loc.chkArgos.Enabled And Loc.chkArgos.Checked And ALBENO.My.MyProject.Forms.frmGPE.mnuDeleteExtArgos.Available)
                    Assert.Equal(f, Loc.LocalDroppedFile)
                End Sub)
    End Sub

    ''' <summary>
    ''' The theory runs once with kind 1 and once with kind -1, and both runs must place the
    ''' positions the same way.
    ''' </summary>
    <Theory>
    <InlineData(1)>
    <InlineData(-1)>
    Public Sub DriverCsvPutsKalmanPositionsOnTheMessagesOfThoseDates(kind As Short)
        OnTrack(Sub()
                    ' This is the first message dated 13 Jun. Being user-rejected, it must not get
                    ' a Kalman position even though the file has a row for 13 Jun.
                    Dim rejected = Enumerable.Range(0, LocHeader.Nloc).First(Function(i) TrackDate(i) = New Date(2020, 6, 13))
                    LocMessage(rejected).UserRejected = True
                    ' This flag is set before the drop. Unless message 0 falls on 11 or 13 Jun,
                    ' the loop expects it to be cleared.
                    LocMessage(0).KFtrack.Enabled = True
                    ' A midday of 12 Jun 14:00 carries the date 13 Jun.
                    Dim midday = Enumerable.Range(0, LocHeader.Nloc).First(Function(i) Not LocMessage(i).Midnight And Not LocMessage(i).Rejected And i <> rejected)
                    ' With this time, TrackDate gives 13 Jun, so this midday message takes the 13
                    ' Jun row, whose latitude of 34.5 is checked at the end.
                    LocMessage(midday).MidSomething = New Date(2020, 6, 12, 14, 0, 0)
                    ' The NaN row for 12 Jun gives no position, so messages dated 12 Jun stay
                    ' disabled.
                    Loc.FileDrop(TrackFile(";GLS Tracks for track.csv",
                                           "Date,MostProbTrackLongitude,MostProbTrackLatitude,MostProbTrackSST",
                                           "11-Jun-2020,-149.5,35.5,20",
                                           "12-Jun-2020,NaN,NaN,NaN",
                                           "13-Jun-2020,210,34.5,21"), kind)
                    Assert.True(LocHeader.KFTrackEnabled And Loc.chkKFTrack.Checked And ALBENO.My.MyProject.Forms.frmGPE.mnuDeleteKalman.Available)
                    Dim placed = 0
                    For i = 0 To LocHeader.Nloc - 1
                        Dim k = LocMessage(i).KFtrack
                        If TrackDate(i) = New Date(2020, 6, 11) And Not LocMessage(i).Rejected Then
                            Assert.True(k.Enabled And k.Latitude = 35.5F And k.Longitude = -149.5F)
                            placed += 1
                        ElseIf TrackDate(i) = New Date(2020, 6, 13) And Not LocMessage(i).Rejected And i <> rejected Then
                            ' Longitudes follow the file's -180..180.
                            Assert.True(k.Enabled And k.Latitude = 34.5F And k.Longitude = -150.0F)
                            placed += 1
                        Else
                            ' A message that is rejected or falls on any other date must end up
                            ' with no Kalman position, whatever flag it had before.
                            Assert.False(k.Enabled)
                        End If
                    Next
                    ' At least two messages must have been placed, one for each dated row.
                    Assert.True(placed >= 2 And LocMessage(midday).KFtrack.Latitude = 34.5F)
                End Sub)
    End Sub

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub TrackitCsvPutsPositionsOnTheEventTheMessageIsTimedBy(withSST As Boolean)
        ' The SST column decides which fields are filled: TrackitSST when it is present and
        ' Trackit when it is not, as the two asserts after the drop check.
        OnTrack(Sub()
                    Dim sst = If(withSST, ",sst", "")
                    ' The point ids and times are quoted, and longitudes are given in 0..360.
                    ' 210.5 - 360 gives the -149.5 expected below.
                    Loc.FileDrop(TrackFile("pointid,datetime,mptlon,mptlat,varlon,varlat" & sst,
                                           """1"",""2020-06-11 10:00:00"",210.5,35.5,4,1" & sst.Replace("sst", "20"),
                                           """2"",""2020-06-13 10:00:00"",209.5,34.5,4,1" & sst.Replace("sst", "20")), 2)
                    Assert.Equal(withSST, LocHeader.TrackitSSTEnabled)
                    Assert.Equal(Not withSST, LocHeader.TrackitEnabled)
                    Dim placed = 0
                    For i = 0 To LocHeader.Nloc - 1
                        Dim m = LocMessage(i)
                        ' A midnight's position goes to its dusk, a midday's to its dawn.
                        Dim used = If(m.Midnight, m.Dusk, m.Dawn), other = If(m.Midnight, m.Dawn, m.Dusk)
                        Dim k = If(withSST, used.TrackitSST, used.Trackit)
                        Assert.False(other.Trackit.Enabled Or other.TrackitSST.Enabled Or If(withSST, used.Trackit, used.TrackitSST).Enabled)
                        If TrackDate(i) = New Date(2020, 6, 11) And Not m.Rejected Then
                            Assert.True(k.Enabled And k.Longitude = -149.5F And k.TimeDate = New Date(2020, 6, 11, 10, 0, 0))
                            ' The longitude error is compared to four decimal places.
                            Assert.Equal(2.447747 * 2, k.LongError, 4)
                            placed += 1
                        Else
                            ' Any other message gets a position only when it is dated 13 Jun and
                            ' not rejected.
                            Assert.Equal(TrackDate(i) = New Date(2020, 6, 13) And Not m.Rejected, k.Enabled)
                        End If
                    Next
                    Assert.True(placed >= 1)
                End Sub)
    End Sub

    ''' <summary>
    ''' WorldMap reads the grid from the application folder, here the test runner's, so the grid
    ''' is put there for the test.
    ''' </summary>
    <Fact>
    Public Sub WorldElevationsIsLandInsideContinentsAndSeaMidOcean()
        ' The grid is looked for in the runner's folder. "made" records whether this test copied
        ' it there, so the Finally block deletes only a file the test created.
        Dim grid = Path.Combine(ALBENO.My.MyProject.Application.Info.DirectoryPath, "world.10min.elevation")
        Dim made = Not File.Exists(grid)
        If made Then File.Copy(Path.Combine(AlbenoRun.Folder, "world.10min.elevation"), grid)
        Try
            OnTrack(Sub()
                        ' Arguments are (longitude, latitude). A positive elevation is land and a
                        ' negative one sea. The last check uses 210, the 0..360 form of -150.
                        Assert.True(Loc.WorldElevations(20, 0) > 0)       ' central Africa
                        Assert.True(Loc.WorldElevations(-100, 40) > 0)    ' North America
                        Assert.True(Loc.WorldElevations(135, -25) > 0)    ' Australia
                        Assert.True(Loc.WorldElevations(-30, 30) < 0)     ' North Atlantic
                        Assert.True(Loc.WorldElevations(-150, 35) < 0)    ' North Pacific
                        Assert.True(Loc.WorldElevations(210, 0) < 0)      ' Pacific, 0-360
                    End Sub)
        Finally
            If made Then File.Delete(grid)
        End Try
    End Sub

    <Fact>
    Public Sub MapShowsCoastAndPositionsAndCheckBoxesHideLayers()
        OnTrack(Sub()
                    ' This is the last message after the first that is not rejected. It is moved
                    ' to (-130, 20) so that a raw-colour point lies inside the limits set below.
                    Dim m = Enumerable.Range(1, LocHeader.Nloc - 1).Last(Function(i) Not LocMessage(i).Rejected)
                    LocMessage(m).Longitude = -130
                    LocMessage(m).Latitude = 20
                    ' This one-row file, dropped with kind -1, adds an external Argos point at
                    ' (-160, 50) drawn in ExtArgosColor.
                    Loc.FileDrop(TrackFile("DeployID,Date,LocationQuality,Latitude,Longitude", "T1,11-Jun-2020,2,50,-160"), -1)
                    ' The limits are 180°W to 100°W and 0 to 60°N. After RescaleAxes, every point
                    ' the test checks lies inside the plot.
                    Loc.LongLimits(-180, -100)
                    Loc.LatLimits(0, 60)
                    Loc.RescaleAxes()
                    ' Every coast ring lies within a turn of the map, as its file gives it.
                    Assert.True(Enumerable.Range(0, nSection).All(Function(i) mapindex(i).minLon >= -181 And mapindex(i).maxLon <= 191))
                    Assert.True(Shows(Loc.gPlotLatLon, -110, 45, Color.DarkKhaki))       ' North America
                    Assert.True(Shows(Loc.gPlotLatLon, -170, 10, Color.Aqua))            ' Pacific
                    Assert.True(Shows(Loc.gPlotLatLon, -130, 20, LocHeader.RawColor))    ' a light-based position
                    ' On gPlotLat, x is the date as an OLE Automation date and y is latitude. On
                    ' gPlotLong the axes are swapped.
                    Assert.True(Shows(Loc.gPlotLat, LocMessage(m).MidSomething.ToOADate, 20, LocHeader.RawColor))
                    Assert.True(Shows(Loc.gPlotLong, -130, LocMessage(m).MidSomething.ToOADate, LocHeader.RawColor))
                    Assert.True(Shows(Loc.gPlotLatLon, -160, 50, LocHeader.ExtArgosColor))
                    ' The check box is changed while tab 3 is selected, and the map is checked
                    ' after returning to tab 2.
                    Loc.tabGraph.SelectedIndex = 3
                    Loc.chkArgos.Checked = False
                    Loc.tabGraph.SelectedIndex = 2
                    Assert.False(LocHeader.ExtArgosDisplayed)
                    Assert.False(Shows(Loc.gPlotLatLon, -160, 50, LocHeader.ExtArgosColor))
                    Loc.tabGraph.SelectedIndex = 3
                    Loc.chkArgos.Checked = True
                    Loc.tabGraph.SelectedIndex = 2
                    Assert.True(Shows(Loc.gPlotLatLon, -160, 50, LocHeader.ExtArgosColor))
                End Sub)
    End Sub

    <Fact>
    Public Sub RunKeepsOnlyThePointsItKeeps()
        OnTrack(Sub()
                    Loc.LongLimits(-180, -100)
                    Loc.LatLimits(0, 60)
                    Loc.RescaleAxes()
                    ' The track is drawn and saved. The saved image is the background onto which
                    ' AddPointToSavedGraph puts each point.
                    Loc.Redraw(False, False, 1)
                    Loc.SaveGraph()
                    ' LastLoc is set to -1 before the run, and after the run it is expected to be
                    ' 0, the message whose point is kept.
                    Loc.LastLoc = -1
                    CLoc = 0
                    LocMessage(0).Longitude = -130
                    LocMessage(0).Latitude = 10
                    Loc.AddPointToSavedGraph(False)
                    Assert.True(Shows(Loc.gPlotLatLon, -130, 10, LocHeader.RawColor))
                    LocMessage(0).Latitude = 20
                    ' A call with True takes away the point drawn by the call before it: (-130,
                    ' 10) is gone and (-130, 20) is drawn.
                    Loc.AddPointToSavedGraph(True)
                    Assert.False(Shows(Loc.gPlotLatLon, -130, 10, LocHeader.RawColor))
                    CLoc = 1
                    ' Moving on to message 1 keeps the point at (-130, 20) drawn for message 0.
                    Loc.AddPointToSavedGraph(False)
                    Assert.True(Shows(Loc.gPlotLatLon, -130, 20, LocHeader.RawColor))
                    Assert.Equal(0, Loc.LastLoc)
                End Sub)
    End Sub
End Class
