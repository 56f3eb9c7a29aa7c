' Edits the three ZtoLLcoef calibration coefficients held in LocHeader through up-down controls.
' Load copies them into labels and controls, and Apply writes them back, sets Dirty and closes.
' Test applies them only while frmGPE's mnuLatLong1_Click recalculates, then restores the old
' values. Default runs frmGPE's default calibration handler and reloads.
Option Strict Off
Option Explicit On
Friend Class frmManCal
	Inherits System.Windows.Forms.Form
	
	
	Private Sub cmdApply_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdApply.Click
        LocHeader.ZtoLLcoef(0) = udCoef0.Value
        LocHeader.ZtoLLcoef(1) = udCoef1.Value
        LocHeader.ZtoLLcoef(2) = udCoef2.Value
        Me.Close()
        
        Dirty = True

	End Sub
	
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
		Me.Close()
	End Sub
	
	Private Sub cmdTest_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdTest.Click
		Dim mco(2) As Double
		Dim i As Short
        ' select the new cal values.

        For i = 0 To 2
            ' Save the current coefficients so the test run leaves LocHeader unchanged afterwards.
            mco(i) = LocHeader.ZtoLLcoef(i)
        Next i
        LocHeader.ZtoLLcoef(0) = udCoef0.Value
        LocHeader.ZtoLLcoef(1) = udCoef1.Value
        LocHeader.ZtoLLcoef(2) = udCoef2.Value
		' allow the data to be recalculated.
        frmGPE.mnuLatLong1_Click(Nothing, New System.EventArgs)
        For i = 0 To 2
            LocHeader.ZtoLLcoef(i) = mco(i)
        Next i
        Me.Focus()
		
	End Sub
	
    Private Sub frmManCal_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        lblCoefO.Text = "Offset = " & LocHeader.ZtoLLcoef(0)
        udCoef0.Value = LocHeader.ZtoLLcoef(0)
        lblCoefS.Text = "Slope = " & LocHeader.ZtoLLcoef(1)
        udCoef1.Value = LocHeader.ZtoLLcoef(1)
        lblCoefH.Text = "Height = " & LocHeader.ZtoLLcoef(2)
        udCoef2.Value = LocHeader.ZtoLLcoef(2)
        ' Default is enabled only when CanBeAutoCalibrated returns true for the instrument.
        cmdDefault.Enabled = CanBeAutoCalibrated(LocHeader.Instrument)
    End Sub

    Private Sub cmdDefault_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDefault.Click
        ' The "x" Tag is set only for the duration of this call and cleared right after.
        frmGPE.mnuDefaultCalLat.Tag = "x"
        frmGPE.mnuDefaultCalLat_Click(Nothing, New System.EventArgs)
        frmGPE.mnuDefaultCalLat.Tag = ""
        ' Reload so the labels and controls show the coefficients the default calibration
        ' produced.
        frmManCal_Load(Nothing, Nothing)
    End Sub
End Class
