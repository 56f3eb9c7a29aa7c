' Shows the license text and records the user's accept or decline choice in the shared LicenseOK
' flag before closing. Once the license has been accepted, the dialog becomes view-only with a
' single Close button.
Option Strict Off
Option Explicit On

Friend Class frmLicense
    Inherits System.Windows.Forms.Form

    Private Sub cmdAccept_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAccept.Click
        LicenseOK = True
        Me.Close()
    End Sub

    Private Sub cmdDecline_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDecline.Click
        LicenseOK = False
        Me.Close()
    End Sub

    Private Sub frmLicense_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        If LicenseOK Then
            cmdAccept.Text = "Close"
            cmdDecline.Visible = False
        End If
        ' Dir returns an empty string when license.rtf is absent, and the expected path is shown
        ' in its place.
        If Dir(My.Application.Info.DirectoryPath & "\license.rtf") <> "" Then
            rtbLicense.LoadFile(My.Application.Info.DirectoryPath & "\license.rtf")
        Else
            rtbLicense.Text = My.Application.Info.DirectoryPath & "\license.rtf"
        End If

    End Sub

    Private Sub rtbLicense_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rtbLicense.TextChanged

    End Sub
End Class
