Imports Xunit

''' <summary>Rejecting and accepting a message by hand with the buttons beside the grid.</summary>
Public Class MessageEditTests
    Implements IClassFixture(Of ProcessedTrack)
    Private ReadOnly Track As ProcessedTrack

    Public Sub New(ByVal track As ProcessedTrack)
        Me.Track = track
    End Sub

    <Fact>
    Public Sub AMessageAcceptedAgainCanBeRejectedByHandAgain()
        Using gpe As New GpeSession()
            gpe.Form.FileDrop(Track.Wcg2)
            Dim m() As ALBENO.V4LocFormat = ALBENO.modPublic.LocMessage
            ALBENO.modPublic.CLoc = 2
            gpe.Form.cmdRejectMessage.PerformClick()
            Assert.True(m(2).UserRejected)

            gpe.Form.tsbReject.PerformClick()
            ALBENO.modPublic.CLoc = 2
            gpe.Form.cmdAcceptMessage.PerformClick()
            Assert.False(m(2).UserRejected Or m(2).Rejected)
            Assert.Equal("", m(2).SysComments)

            gpe.Form.tsbAccept.PerformClick()
            ALBENO.modPublic.CLoc = 2
            gpe.Form.cmdRejectMessage.PerformClick()
            Assert.True(m(2).UserRejected)
            Assert.False(m(2).Rejected)
        End Using
    End Sub
End Class
