Imports System.Drawing
Imports System.Windows.Forms
Imports Xunit

''' <summary>Rejecting and accepting a message by hand with the buttons beside the grid, and moving
''' between messages with the keys.</summary>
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

    ''' <summary>
    ''' Runs xdotool on the display inside a message loop, which (unlike DoEvents) hands keys to the
    ''' focused control first, as the program's own loop does; the loop ends on the second tick of
    ''' a 300 ms timer after xdotool has ended, when the window has handled what it sent.
    ''' </summary>
    Private Shared Sub XDoTool(ByVal args As String)
        Using p As Process = Process.Start(New ProcessStartInfo("xdotool", args) With {.UseShellExecute = False}),
              loopContext As New ApplicationContext(), poll As New Timer With {.Interval = 300}
            Dim ticksAfter As Integer = 0
            AddHandler poll.Tick, Sub()
                                      If p.HasExited Then ticksAfter += 1
                                      If ticksAfter = 2 Then loopContext.ExitThread()
                                  End Sub
            poll.Start()
            Application.Run(loopContext)
        End Using
    End Sub

    <Fact>
    Public Sub ArrowKeysOnTheClickedGridMoveBetweenMessagesAndDeleteRejects()
        Using gpe As New GpeSession()
            gpe.Form.FileDrop(Track.Wcg2)
            Dim grid As AxMSFlexGridLib.AxMSFlexGrid = gpe.Form.flxMessage
            ' The messages whose rows the view shows (grid row r shows message r - 1).
            Dim shown = Enumerable.Range(0, ALBENO.modPublic.LocHeader.Nloc).Where(Function(i) grid.RowHeight(i + 1) <> 0).ToList()
            Dim pixelsPerTwip As Double = grid.CreateGraphics().DpiY / 1440
            ' A click on the row of the second message shown, not the current one, makes it current.
            Assert.NotEqual(shown(1), ALBENO.modPublic.CLoc)
            Dim top As Integer = CInt(Enumerable.Range(0, shown(1) + 1).Sum(Function(r) grid.RowHeight(r)) * pixelsPerTwip)
            Dim p As Point = grid.PointToScreen(New Point(40, top + CInt(grid.RowHeight(shown(1) + 1) * pixelsPerTwip / 2)))
            XDoTool("mousemove " & p.X & " " & p.Y & " click 1")
            Assert.Equal(shown(1), ALBENO.modPublic.CLoc)
            XDoTool("key Down Down Up")
            Assert.Equal(shown(2), ALBENO.modPublic.CLoc)
            Assert.Equal(shown(2) + 1, grid.Row)
            XDoTool("key Delete")
            Assert.True(ALBENO.modPublic.LocMessage(shown(2)).UserRejected)
        End Using
    End Sub

    ''' <summary>Settings > Edit Filter Parameters: the dialog's values set by edit, then OK.</summary>
    Private Shared Sub EditFilter(ByVal gpe As GpeSession, ByVal edit As Action(Of ALBENO.frmFilter))
        Using ok As New Timer With {.Interval = 300}
            AddHandler ok.Tick, Sub()
                                    Dim f As ALBENO.frmFilter = Application.OpenForms.OfType(Of ALBENO.frmFilter)().FirstOrDefault(Function(x) x.Visible)
                                    If f Is Nothing Then Exit Sub
                                    ok.Stop()
                                    edit(f)
                                    f.cmdOK.PerformClick()
                                End Sub
            ok.Start()
            gpe.Form.mnuSettingsFilter.PerformClick()
        End Using
    End Sub

    <Fact>
    Public Sub FilterDialogAppliesTheLatitudeErrorLimitTheUserSets()
        Using gpe As New GpeSession()
            gpe.Form.FileDrop(Track.Wcg2)
            Dim m() As ALBENO.V4LocFormat = ALBENO.modPublic.LocMessage
            Dim inPlay = Enumerable.Range(0, ALBENO.modPublic.LocHeader.Nloc).Where(Function(i) Not m(i).Rejected).ToList()
            EditFilter(gpe, Sub(f)
                                f.chkLatMSD.Checked = True
                                f.udLatMSD.Value = 1
                            End Sub)
            Assert.All(inPlay, Sub(i) Assert.True(m(i).UserRejected And m(i).Comments.Contains("LatMSD > 1")))
            EditFilter(gpe, Sub(f) f.chkLatMSD.Checked = False)
            Assert.All(inPlay, Sub(i) Assert.DoesNotContain("LatMSD", m(i).Comments))
            Assert.Contains(inPlay, Function(i) Not m(i).UserRejected)
            ' A limit with tenths keeps them: one just above the least latitude error is not taken as 1.
            Dim limit As Decimal = Math.Floor(inPlay.Min(Function(i) m(i).LatMSD) * 10) / 10 + 0.1D
            EditFilter(gpe, Sub(f)
                                f.chkLatMSD.Checked = True
                                f.udLatMSD.Value = limit
                            End Sub)
            Assert.All(inPlay, Sub(i) Assert.Equal(m(i).LatMSD >= limit, m(i).Comments.Contains("LatMSD >")))
        End Using
    End Sub

    ''' <summary>Clean up > Filter poor locations: a message rejected by hand stays rejected, and
    ''' with every message rejected there is nothing to take the limits from, so they stay.</summary>
    <Fact>
    Public Sub FilterPoorLocationsKeepsAHandRejectionAndRunsWithNoMessageInPlay()
        Using gpe As New GpeSession()
            gpe.Form.FileDrop(Track.Wcg2)
            Dim m() As ALBENO.V4LocFormat = ALBENO.modPublic.LocMessage
            Dim n As Integer = ALBENO.modPublic.LocHeader.Nloc
            ' The message of least latitude error passes the filter's tests.
            Dim best As Integer = Enumerable.Range(0, n).Where(Function(i) Not m(i).Rejected).OrderBy(Function(i) m(i).LatMSD).First()
            ALBENO.modPublic.CLoc = best
            gpe.Form.cmdRejectMessage.PerformClick()
            gpe.Form.mnuFilter.PerformClick()
            Assert.True(m(best).UserRejected)
            Assert.Equal("", m(best).Comments)

            Dim limit As Single = ALBENO.modPublic.LocHeader.Filter.MaxLatMSD
            For i As Integer = 0 To n - 1 : m(i).Rejected = True : Next
            gpe.Form.mnuFilter.PerformClick()
            Assert.Equal(limit, ALBENO.modPublic.LocHeader.Filter.MaxLatMSD)
        End Using
    End Sub
End Class
