Imports System.IO
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The Kalman filter window run as a user runs it: File > Kalman filter interface, KFTrack, one
''' starting value edited, Process. The kftrack stand-in (beside ALBENO.exe) returns the input
''' positions, so each message must get back its own position.
''' </summary>
Public Class KalmanTests
    Implements IClassFixture(Of ProcessedTrack)
    Private ReadOnly Track As ProcessedTrack

    Public Sub New(ByVal track As ProcessedTrack)
        Me.Track = track
    End Sub

    <Fact>
    Public Sub KFTrackRunStartsFromTheEditedValuesAndGivesEachMessageItsPosition()
        ' The program's path, as the driver's first run asks for it.
        Dim settings As Configuration.ApplicationSettingsBase = Type.GetType("SyneNia.UKFSSTDriver.Properties.Settings, SyneNia.UKFSSTDriver").GetProperty("Default").GetValue(Nothing)
        settings("KFTrackExeFile") = Path.Combine(AlbenoRun.Folder, "kftrack.exe")
        Using gpe As New GpeSession()
            gpe.Form.FileDrop(Track.Wcg2)
            Dim m() As ALBENO.V4LocFormat = ALBENO.modPublic.LocMessage
            ' Only messages with an SST reading go to the filter: the first two have none.
            For i As Integer = 2 To ALBENO.modPublic.LocHeader.Nloc - 1
                m(i).Dawn.SSTtime = m(i).MidSomething
                m(i).Dawn.SST = 20
            Next
            gpe.Form.mnuKalman.PerformClick()
            Dim k As ALBENO.frmKalmanInterface = ALBENO.My.MyProject.Forms.frmKalmanInterface
            CType(k.Controls.Find("kfTrackRdBtn", True)(0), RadioButton).PerformClick()
            Dim init As SyneNia.UKFSSTDriver.KFilterParam = k.filterParamFormInit.GetParams()
            init.D = 345
            k.filterParamFormInit.SetFromParam(init)
            k.Process(Nothing, Nothing)
            Dim until As Date = Now.AddSeconds(60)
            Do While k.lblResults.Text = "" And Now < until
                Application.DoEvents()
                Threading.Thread.Sleep(50)
            Loop
            Assert.StartsWith("Convergence criteria was met", k.lblResults.Text)
            ' The initial values line of the program's input: u, v, then D.
            Assert.Contains(vbLf & "  0" & vbTab & "0" & vbTab & "345" & vbTab, File.ReadAllText(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "SyneNia", "UKFSSTDriver", "WorkingFolder", "kftrack.dat")))
            Assert.True(ALBENO.modPublic.LocHeader.KFTrackEnabled)
            For i As Integer = 0 To ALBENO.modPublic.LocHeader.Nloc - 1
                Dim sent As Boolean = i >= 2 And Not (m(i).Rejected Or m(i).UserRejected)
                Assert.Equal(sent, m(i).KFtrack.Enabled)
                If sent Then
                    ' The program's input holds four decimals.
                    Assert.InRange(m(i).KFtrack.Latitude, m(i).Latitude - 0.0001, m(i).Latitude + 0.0001)
                    Assert.InRange(m(i).KFtrack.Longitude, m(i).Longitude - 0.0001, m(i).Longitude + 0.0001)
                End If
            Next
            k.Close()
        End Using
    End Sub
End Class
