Imports System.IO
Imports Xunit

''' <summary>A light-location file processed once by ALBENO.exe -DAPBATCH, for the tests of this class. The
''' terms of use are accepted first, in a session started as a user starts it.</summary>
Public Class ProcessedTrack
    Public ReadOnly Folder As String = AlbenoRun.NewFolder()
    Public ReadOnly Rows As Integer = LightLocFile.Write(Path.Combine(Folder, "tag.wcll"))
    Public ReadOnly Wcg2 As String = Path.Combine(Folder, "tag.wcg2")

    Public Sub New()
        Using New GpeSession()
        End Using
        AlbenoRun.Run("-DAPBATCH " & Path.Combine(Folder, "tag.wcll"))
    End Sub
End Class

Public Class DapBatchTests
    Implements IClassFixture(Of ProcessedTrack)
    Private ReadOnly Track As ProcessedTrack

    Public Sub New(ByVal track As ProcessedTrack)
        Me.Track = track
    End Sub

    <Fact>
    Public Sub LightLocationFileGivesPositionsForItsMessages()
        Assert.True(File.Exists(Track.Wcg2))
        Dim lines() As String = File.ReadAllLines(Path.Combine(Track.Folder, "tag-LightLoc.csv"))
        Dim names As List(Of String) = lines(0).Split(","c).ToList()
        Dim fixes = lines.Skip(1).Select(Function(l) l.Split(","c)).Where(Function(c) c(names.IndexOf("GeoLong")) <> "").ToList()
        ' Each dusk is paired with the next dawn and each dawn with the next dusk; the last row has no partner,
        ' and the location filter takes out the pair at the 90th percentile of latitude MSD (the highest of 11).
        Assert.Equal(Track.Rows - 2, fixes.Count)
        For Each c In fixes
            Assert.InRange(CDbl(c(names.IndexOf("GeoLong"))), LightLocFile.Lon - 1, LightLocFile.Lon + 1)
            Assert.InRange(CDbl(c(names.IndexOf("GeoLat"))), LightLocFile.Lat - 3, LightLocFile.Lat + 3)
        Next
    End Sub

    ''' <summary>What a message holds that the analysis made: time, position and state.</summary>
    Private Shared Function Messages() As String()
        Return Enumerable.Range(0, ALBENO.modPublic.LocHeader.Nloc).Select(Function(i) ALBENO.modPublic.LocMessage(i)).Select( _
            Function(m) String.Join(" ", m.Record, m.MidSomething, m.Longitude, m.Latitude, m.LatMSD, m.Rejected, m.Dusk.LL(0), m.Dawn.LL(8))).ToArray()
    End Function

    <Fact>
    Public Sub Wcg2SavedAndLoadedAgainKeepsItsMessages()
        Using gpe As New GpeSession()
            gpe.Form.FileDrop(Track.Wcg2)
            Dim loaded() As String = Messages()
            Assert.Equal(Track.Rows, loaded.Length)
            Assert.Equal(Track.Rows - 1, ALBENO.modPublic.LocMessage.Take(Track.Rows).Count(Function(m) m.LatProcessed And m.Longitude <> 0))

            ALBENO.modPublic.wcgPath = Track.Folder
            ALBENO.modPublic.wcgFile = "again.wcg2"
            gpe.Form.mnuFileSave_Click(Nothing, Nothing)
            ALBENO.modPublic.LocHeader.Nloc = 0
            gpe.Form.FileDrop(Path.Combine(Track.Folder, "again.wcg2"))
            Assert.Equal(loaded, Messages())
        End Using
    End Sub

    <Fact>
    Public Sub AFileOfTheSouthernHemisphereShowsItAfterANorthernOne()
        Using gpe As New GpeSession()
            gpe.Form.FileDrop(Track.Wcg2)
            Assert.True(gpe.Form.optHemisphereN.Checked)
            ALBENO.modPublic.LocHeader.Hemisphere = 1
            ALBENO.modPublic.wcgPath = AlbenoRun.NewFolder()
            ALBENO.modPublic.wcgFile = "south.wcg2"
            gpe.Form.mnuFileSave_Click(Nothing, Nothing)
            gpe.Form.FileDrop(Path.Combine(ALBENO.modPublic.wcgPath, "south.wcg2"))
            Assert.True(gpe.Form.optHemisphereS.Checked)
        End Using
    End Sub

    ''' <summary>
    ''' A .wcg2 of the older format (its records' Type a DawnDuskType) is converted as it loads, its
    ''' original kept as .oldFormat.wcg2; when that name is taken, the file is left as it is.
    ''' </summary>
    <Fact>
    Public Sub AnOldFormatFileWhoseBackupNameIsTakenIsLeftAsItIs()
        Dim folder As String = AlbenoRun.NewFolder()
        Dim old As String = Path.Combine(folder, "old.wcg2"), taken As String = Path.Combine(folder, "old.oldFormat.wcg2")
        Using gpe As New GpeSession()
            gpe.Form.FileDrop(Track.Wcg2)
            Dim bf As New Runtime.Serialization.Formatters.Binary.BinaryFormatter()
            Using fs As New FileStream(old, FileMode.Create)
                bf.Serialize(fs, ALBENO.modPublic.LocHeader)
                For i As Integer = 0 To ALBENO.modPublic.LocHeader.Nloc - 1
                    Dim m As ALBENO.V4LocFormat = ALBENO.modPublic.LocMessage(i)
                    bf.Serialize(fs, New ALBENO.VxLocFormat With {.Record = m.Record, .Dawn = m.Dawn, .Dusk = m.Dusk, .Type = CType(m.Type, ALBENO.DawnDuskType), .MidSomething = m.MidSomething})
                Next
                bf.Serialize(fs, ALBENO.modPublic.LatCal)
            End Using
            File.WriteAllText(taken, "an earlier original")
            Dim before() As Byte = File.ReadAllBytes(old)
            Using boxes As New MessageBoxes("OK")
                gpe.Form.FileDrop(old)
                Assert.Equal({"File Conversion"}, boxes.Captions)
            End Using
            Assert.Equal(before, File.ReadAllBytes(old))
            Assert.Equal("an earlier original", File.ReadAllText(taken))
        End Using
    End Sub

    <Fact>
    Public Sub ASaveThatFailsAsTheWindowClosesKeepsTheWindowAndTheBackup()
        Dim folder As String = AlbenoRun.NewFolder()
        File.Copy(Track.Wcg2, Path.Combine(folder, "tag.wcg2"))
        Using gpe As New GpeSession()
            gpe.Form.FileDrop(Path.Combine(folder, "tag.wcg2"))
            ' The session is to be saved in a folder that is gone.
            ALBENO.modPublic.wcgPath = Path.Combine(folder, "gone")
            ALBENO.modPublic.Dirty = True
            Using boxes As New MessageBoxes("Yes", "OK")
                gpe.Form.Close()
                Assert.Equal({"Application Close", "Application Close"}, boxes.Captions)
            End Using
            Assert.True(gpe.Form.Visible)
            Assert.True(File.Exists(Path.Combine(folder, "tag.wcgb")))
        End Using
    End Sub

    <Fact>
    Public Sub LatitudeSearchGivesTheLatitudeOfLeastError()
        Using gpe As New GpeSession()
            gpe.Form.FileDrop(Track.Wcg2)
            ALBENO.modPublic.CLoc = 2
            Dim lat As Single = gpe.Form.calcLatMSDfromDDfits()
            ' Index i of the search's arrays is latitude (i - 160) / 2; a latitude with data has a count.
            Dim msd = ALBENO.modPublic.LatMSD, ns = ALBENO.modPublic.LatNs
            Dim best As Integer = Enumerable.Range(0, msd.Length).Where(Function(i) ns(i).Best > 0).OrderBy(Function(i) msd(i).Best).First()
            Assert.Equal((best - 160) / 2, lat)
        End Using
    End Sub

    <Fact>
    Public Sub DuskAndDawnSlopesOfOneSignRejectTheMessageAndGiveNoLongitude()
        Using gpe As New GpeSession()
            gpe.Form.FileDrop(Track.Wcg2)
            ALBENO.modPublic.CLoc = 2
            Dim m As ALBENO.V4LocFormat = ALBENO.modPublic.LocMessage(2)
            ALBENO.modPublic.bestDusk = m.Dusk.LongFit
            ALBENO.modPublic.bestDawn = m.Dawn.LongFit
            ALBENO.modPublic.bestDawn.Slope = -m.Dawn.LongFit.Slope
            ALBENO.modPublic.CalculateLongitude(False, True)
            ALBENO.modPublic.AcceptLongitude()
            Assert.True(m.Rejected)
            Assert.True(ALBENO.modPublic.LonChisq > 10000)
        End Using
    End Sub
End Class
