Imports System.IO
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The automatic processing, as a DAP start runs it, of a tag that takes the latitude calibration
''' dialog and had no Argos fix: its deploy and pop-up positions, confirmed in the dialog that asks
''' for them, calibrate it.
''' </summary>
Public Class CalibrationTests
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
End Class
