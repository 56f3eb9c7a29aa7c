' Lets the user choose between an automatic minimum light level derived from LocHeader.LowLL and a
' manually set LocHeader.MinLL. Load refreshes the limits through FindMaxMinLL and sets the
' checkbox, whose change handler fills the minimum field and locks or unlocks it. OK writes the
' field and the auto flag back to LocHeader, while Cancel closes without storing anything.
Option Strict Off
Option Explicit On
Friend Class frmLLParameters
    Inherits System.Windows.Forms.Form

    Private Sub chkNotAuto_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkNotAuto.CheckStateChanged

        Select Case chkNotAuto.CheckState
            Case System.Windows.Forms.CheckState.Indeterminate

            Case System.Windows.Forms.CheckState.Unchecked
                ' Automatic mode proposes five below the lowest accepted level, capped at 60:
                ' LowLL 70 gives 65, shown as 60, while LowLL 40 gives 35.
                txtMinLL.Text = CShort(LocHeader.LowLL - 5)
                If CShort(LocHeader.LowLL - 5) > 60 Then txtMinLL.Text = 60
                updMinLL.Enabled = False
                txtMinLL.BackColor = System.Drawing.SystemColors.Control
            Case Else
                txtMinLL.Text = LocHeader.MinLL
                updMinLL.Enabled = True
                txtMinLL.BackColor = System.Drawing.SystemColors.Window
        End Select
    End Sub

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    Private Sub cmdok_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        LocHeader.MinLL = CShort(txtMinLL.Text)
        ' Auto mode is stored as True exactly when the box is unchecked.
        LocHeader.AutoMinMaxLL = chkNotAuto.CheckState = System.Windows.Forms.CheckState.Unchecked
        Me.Close()
    End Sub

    Private Sub frmLLParameters_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Call FindMaxMinLL()
        lblLowLL.Text = "Minimum Accepted Light-Level = " & LocHeader.LowLL
        ' Setting Indeterminate first makes the next assignment a real state change, so
        ' CheckStateChanged runs and fills the field even if the box already held the target
        ' state.
        chkNotAuto.CheckState = System.Windows.Forms.CheckState.Indeterminate
        If LocHeader.AutoMinMaxLL Then
            chkNotAuto.CheckState = System.Windows.Forms.CheckState.Unchecked
        Else
            chkNotAuto.CheckState = System.Windows.Forms.CheckState.Checked
        End If
    End Sub

    Private Sub txtminLL_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtMinLL.Enter
        ' Sending focus to OK keeps the minimum from being typed directly into the box.
        cmdOK.Focus()
    End Sub

End Class
