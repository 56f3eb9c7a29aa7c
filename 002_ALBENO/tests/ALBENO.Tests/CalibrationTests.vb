Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The automatic processing, as a DAP start runs it, of a tag that takes the latitude calibration
''' dialog and had no Argos fix: its deploy and pop-up positions, confirmed in the dialog that asks
''' for them, calibrate it. Then the interactive calibration of a processed track.
''' </summary>
Public Class CalibrationTests
    Implements IClassFixture(Of ProcessedTrack)
    Private ReadOnly Track As ProcessedTrack

    Public Sub New(ByVal track As ProcessedTrack)
        Me.Track = track
    End Sub

    <Fact>
    Public Sub ATagWithoutArgosIsCalibratedFromItsDeployAndPopupPositions()
        Dim file As String = Path.Combine(AlbenoRun.NewFolder(), "pat.wcll")
        LightLocFile.Write(file)
        IO.File.WriteAllText(file, IO.File.ReadAllText(file).Replace(",MK10,", ",PAT3,"))
        Using gpe As New GpeSession()
            Dim confirm As New Timer With {.Interval = 300}
            AddHandler confirm.Tick, Sub()
                                         For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                             If TypeOf f Is ALBENO.frmDeployRecover AndAlso f.Visible Then CType(f, ALBENO.frmDeployRecover).cmdOK.PerformClick()
                                         Next
                                     End Sub
            confirm.Start()
            ALBENO.modPublic.InvokedByDAP = True
            ALBENO.modPublic.Quiet = True
            Try
                gpe.Form.FileDrop(file)
            Finally
                ALBENO.modPublic.InvokedByDAP = False
                ALBENO.modPublic.Quiet = False
                confirm.Stop()
            End Try
            Assert.True(ALBENO.modPublic.LocHeader.LatCalibrated)
            Dim m = ALBENO.modPublic.LocMessage.Take(ALBENO.modPublic.LocHeader.Nloc).Where(Function(x) x.LatProcessed).ToList()
            Assert.NotEmpty(m)
            Assert.All(m, Sub(x) Assert.InRange(x.Latitude, LightLocFile.Lat - 3, LightLocFile.Lat + 3))
        End Using
    End Sub

    ''' <summary>Moves the mouse to a point of a control, and clicks there with the left button.</summary>
    Private Shared Sub ClickAt(ByVal c As Control, ByVal at As Point)
        For Each handler As String In {"OnMouseMove", "OnMouseDown", "OnMouseUp"}
            Dim button As MouseButtons = If(handler = "OnMouseMove", MouseButtons.None, MouseButtons.Left)
            GetType(Control).GetMethod(handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, {New MouseEventArgs(button, 1, at.X, at.Y, 0)})
        Next
    End Sub

    <Fact>
    Public Sub ClickingACrossOfTheDaysPlotTakesItsReadingOutOfTheFitAndBack()
        Using gpe As New GpeSession()
            gpe.Form.FileDrop(Track.Wcg2)
            gpe.Form.mnuCalLat.PerformClick()
            Dim f As ALBENO.frmLatCal = ALBENO.My.MyProject.Forms.frmLatCal
            Dim cal As ALBENO.LatCalType = ALBENO.modPublic.LatCal
            ' The first tab's day: the first message listed that has a dawn.
            Const e As Integer = 0
            f.tabLatCal.Tabs.Item(e + 1).Selected = True
            Do
                f.cmbRecord.SelectedIndex += 1
            Loop Until cal.entries(e).Dawn.Enabled
            Dim plot As ALBENO.Graph = GetType(ALBENO.frmLatCal).GetField("gLCPlot", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)
            ' A dawn reading in the fit, and where its cross stands now.
            Dim i As Integer = Enumerable.Range(0, ALBENO.modPublic.LocHeader.nLL).First(Function(x) cal.entries(e).Dawn.LL(x) > 0 And
                cal.entries(e).Dawn.zenith(x) >= ALBENO.modPublic.LocHeader.minZ And cal.entries(e).Dawn.zenith(x) <= ALBENO.modPublic.LocHeader.maxZ)
            Dim cross As Func(Of Point) = Function() New Point(plot.ScaleX(cal.entries(e).Dawn.zenith(i)),
                plot.ScaleY(Math.Abs(cal.entries(e).Dawn.LL(i)) + cal.entries(e).Dawn.CloudCover + cal.entries(e).CommonCloudCover))
            Dim withIt As String = f.lblChi.Text

            ClickAt(f.pctLCplot, cross())
            Assert.True(cal.entries(e).Dawn.LL(i) < 0 And ALBENO.modPublic.LocMessage(cal.entries(e).Index).Dawn.LL(i) < 0)
            Dim without As String = f.lblChi.Text
            Assert.NotEqual(withIt, without)
            ClickAt(f.pctLCplot, cross())
            Assert.True(cal.entries(e).Dawn.LL(i) > 0)
            Assert.Equal(withIt, f.lblChi.Text)
            ClickAt(f.pctLCplot, New Point(2, 2))
            Assert.Equal(withIt, f.lblChi.Text)

            ClickAt(f.pctLCplot, cross())
            Dim proposed As String = f.LblCoef2.Text
            f.cmdCalibrate.PerformClick()
            Assert.Contains("Proposed = " & Format(ALBENO.modPublic.LocHeader.ZtoLLcoef(0), "00.00"), proposed)
            Assert.Contains("Proposed = " & Format(ALBENO.modPublic.LocHeader.ZtoLLcoef(2), "000.0"), proposed)
        End Using
    End Sub

    <Fact>
    Public Sub EachTabShowsThePositionItsDayTakes()
        Using gpe As New GpeSession()
            gpe.Form.FileDrop(Track.Wcg2)
            gpe.Form.mnuCalLat.PerformClick()
            Dim f As ALBENO.frmLatCal = ALBENO.My.MyProject.Forms.frmLatCal
            Dim cal As ALBENO.LatCalType = ALBENO.modPublic.LatCal
            ' Without an Argos fix, the first day listed takes the deploy position and the last one,
            ' five days on, the pop-up position.
            f.tabLatCal.Tabs.Item(1).Selected = True
            f.cmbRecord.SelectedIndex = 1
            f.tabLatCal.Tabs.Item(2).Selected = True
            f.cmbRecord.SelectedIndex = f.cmbRecord.Items.Count - 1
            Assert.Equal({0S, 1S}, {cal.entries(0).LocType, cal.entries(1).LocType})
            f.tabLatCal.Tabs.Item(1).Selected = True
            Assert.True(f.optLocationDeploy.Checked)
            f.tabLatCal.Tabs.Item(2).Selected = True
            Assert.True(f.optLocationPopup.Checked)
        End Using
    End Sub
End Class
