' Handles the form's File menu: opening it hides the terms-of-use label and runs the accept
' handler when the accept strip is visible, and Exit closes the form.
Partial Friend Class frmGPE
    Inherits System.Windows.Forms.Form

#Region "menu events"

    Public Sub mnuFile_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFile.Click
        lblTermsOfUse.Visible = False
        If tsAccept.Visible Then
            ' Calls the accept button's handler directly, passing the form as sender.
            Call tsbAccept_Click(Me, New System.EventArgs())
        End If
    End Sub

    Public Sub mnuFileExit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFileExit.Click
        Me.Close()
    End Sub
#End Region

End Class
