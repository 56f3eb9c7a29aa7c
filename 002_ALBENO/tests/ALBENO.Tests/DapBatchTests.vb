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
        ' Each dusk is paired with the next dawn and each dawn with the next dusk; the last row has no partner.
        Assert.Equal(Track.Rows - 1, fixes.Count)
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
End Class
