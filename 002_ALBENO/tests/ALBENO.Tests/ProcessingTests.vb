Imports Xunit

''' <summary>The latitude search and the longitude fit of one message of ProcessedTrack.</summary>
Public Class ProcessingTests
    Implements IClassFixture(Of ProcessedTrack)
    Private ReadOnly Track As ProcessedTrack

    Public Sub New(ByVal track As ProcessedTrack)
        Me.Track = track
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
