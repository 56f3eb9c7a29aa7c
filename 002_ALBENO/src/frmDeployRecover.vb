Option Strict Off
Option Explicit On
''' <summary>
''' Dialog over LocHeader.Deploy and LocHeader.Popup (time, time error, position) and the 0-360
''' longitude choice. A latitude of 99 marks an unknown position and shows as an empty box.
''' </summary>
Friend Class frmDeployRecover
	Inherits System.Windows.Forms.Form

	Private Sub frmDeployRecover_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		ShowEndPoint(LocHeader.Deploy, dtpDeployDate, txtDeployError, txtDeployLat, txtDeployLon)
		ShowEndPoint(LocHeader.Popup, dtpPopupDate, txtPopupError, txtPopupLat, txtPopupLon)
		chkUse360long.Checked = LocHeader.Use360long
	End Sub

	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
		ReadEndPoint(LocHeader.Deploy, dtpDeployDate, txtDeployError, txtDeployLat, txtDeployLon)
		ReadEndPoint(LocHeader.Popup, dtpPopupDate, txtPopupError, txtPopupLat, txtPopupLon)
		LocHeader.Use360long = chkUse360long.Checked
		Dirty = True
		Me.Close()
	End Sub

	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
		Me.Close()
	End Sub

	Private Sub ShowEndPoint(ByVal p As EndPoint, ByVal dtp As DateTimePicker, ByVal txtError As TextBox, ByVal txtLat As TextBox, ByVal txtLon As TextBox)
		' The picker refuses dates before its MinDate, so an unset time shows as that.
		If p.TimeDate >= dtp.MinDate Then dtp.Value = p.TimeDate Else dtp.Value = dtp.MinDate
		txtError.Text = CStr(p.TimeErrorSeconds)
		If Math.Abs(p.Lat) < 90 Then
			txtLat.Text = CStr(p.Lat)
			txtLon.Text = CStr(p.Lon)
		Else
			txtLat.Text = ""
			txtLon.Text = ""
		End If
	End Sub

	Private Sub ReadEndPoint(ByRef p As EndPoint, ByVal dtp As DateTimePicker, ByVal txtError As TextBox, ByVal txtLat As TextBox, ByVal txtLon As TextBox)
		If dtp.Enabled Then p.TimeDate = dtp.Value
		If txtError.Enabled Then p.TimeErrorSeconds = Val(txtError.Text)
		If txtLat.Text.Trim = "" Then
			p.Lat = 99
		Else
			p.Lat = Val(txtLat.Text)
			p.Lon = Val(txtLon.Text)
		End If
	End Sub
End Class
