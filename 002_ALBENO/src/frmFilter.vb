''' <summary>
''' Lets the user set three upper limits for filtering location records: latitude MSD, latitude
''' uncertainty, and the dawn-to-dusk cloud-cover difference. On load it reads each limit from
''' LocHeader.Filter, treats 10000 or more as "no limit" by unchecking its box, and labels each
''' control with the 75th and 90th percentiles of that value over records not rejected. OK writes
''' the limits back, then calls frmGPE.LocationFilter(True) and closes. Each check box enables or
''' disables its numeric control.
''' </summary>
Public Class frmFilter
    Dim Filtered As Boolean = False
    Private Sub frmFilter_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' In this single-line If, both statements after Else run only when the stored limit is
        ' 10000 or more.
        If LocHeader.Filter.MaxDeltaCC < 10000 Then udDeltaCC.Value = LocHeader.Filter.MaxDeltaCC Else chkDeltaCC.Checked = False : udDeltaCC.Enabled = False
        If LocHeader.Filter.MaxLatMSD < 10000 Then
            ' Maximum must be raised before Value is set, because setting Value above Maximum
            ' throws. For example, a stored 30 sets Maximum to 60. Likewise a limit below 1 lowers
            ' Minimum.
            If LocHeader.Filter.MaxLatMSD > udLatMSD.Maximum Then udLatMSD.Maximum = LocHeader.Filter.MaxLatMSD * 2
            If LocHeader.Filter.MaxLatMSD < udLatMSD.Minimum Then udLatMSD.Minimum = LocHeader.Filter.MaxLatMSD
            udLatMSD.Value = LocHeader.Filter.MaxLatMSD
        Else
            chkLatMSD.Checked = False : udLatMSD.Enabled = False
        End If
        If LocHeader.Filter.MaxLatU < 10000 Then
            If LocHeader.Filter.MaxLatU > udLatU.Maximum Then udLatU.Maximum = LocHeader.Filter.MaxLatU * 2
            udLatU.Value = LocHeader.Filter.MaxLatU
        Else
            chkLatU.Checked = False : udLatU.Enabled = False
        End If

        'Calculate distributions of characteristics
        Dim F(LocHeader.Nloc) As Single
        Dim I As Int16 = 0
        For J As Int16 = 0 To LocHeader.Nloc - 1
            If LocMessage(J).Rejected = False Then
                F(I) = LocMessage(J).LatMSD : I += 1
            End If
        Next
        ReDim Preserve F(I - 1)
        Array.Sort(F)
        ' The percentile index is CInt of the count times 0.75 or 0.9, capped at the last index;
        ' with 10 values, 7.5 rounds to 8 and 9 stays 9, picking F(8) and F(9).
        If I > 0 Then lblLatMSD.Text = "(75% of values < " & Format(F(Math.Min(CInt(I * 0.75), I - 1)), "#0.0)") & "(90% of values < " & Format(F(Math.Min(CInt(I * 0.9), I - 1)), "#0.0)")

        ' F is reused without resizing, since the same rejected test gives the same count, so its
        ' length already fits.
        I = 0
        For J As Int16 = 0 To LocHeader.Nloc - 1
            If LocMessage(J).Rejected = False Then
                F(I) = LocMessage(J).LatUncertainty : I += 1
            End If
        Next
        Array.Sort(F)
        If I > 0 Then lblLatU.Text = "(75% of values < " & Format(F(Math.Min(CInt(I * 0.75), I - 1)), "#0)") & "(90% of values < " & Format(F(Math.Min(CInt(I * 0.9), I - 1)), "#0)")

        I = 0
        For J As Int16 = 0 To LocHeader.Nloc - 1
            If LocMessage(J).Rejected = False Then
                ' The cloud-cover spread is the absolute dawn minus dusk difference, so the order
                ' of the two does not matter.
                F(I) = Math.Abs(LocMessage(J).Dawn.CloudCover - LocMessage(J).Dusk.CloudCover) : I += 1
            End If
        Next
        ReDim Preserve F(I - 1)
        Array.Sort(F)
        If I > 0 Then lblDeltaCC.Text = "(75% of values < " & Format(F(Math.Min(CInt(I * 0.75), I - 1)), "#0)") & "(90% of values < " & Format(F(Math.Min(CInt(I * 0.9), I - 1)), "#0)")

    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' Writing 10000 turns the check off, matching the test on load. Decimal values round to
        ' whole numbers, so 4.5 becomes 4, except the latitude MSD limit, which keeps its tenths.
        If chkDeltaCC.Checked Then LocHeader.Filter.MaxDeltaCC = Convert.ToInt16(udDeltaCC.Value) Else LocHeader.Filter.MaxDeltaCC = 10000
        If chkLatMSD.Checked Then LocHeader.Filter.MaxLatMSD = Convert.ToSingle(udLatMSD.Value) Else LocHeader.Filter.MaxLatMSD = 10000
        If chkLatU.Checked Then LocHeader.Filter.MaxLatU = Convert.ToInt16(udLatU.Value) Else LocHeader.Filter.MaxLatU = 10000
        frmGPE.LocationFilter(True)
        Me.Close()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' Cancel leaves LocHeader.Filter unchanged and reruns LocationFilter without arguments
        ' only when Filtered is set.
        If Filtered Then frmGPE.LocationFilter()
        Me.Close()
    End Sub

    Private Sub chkLatMSD_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkLatMSD.CheckedChanged
        udLatMSD.Enabled = chkLatMSD.Checked
    End Sub

    Private Sub chkLatU_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkLatU.CheckedChanged
        udLatU.Enabled = chkLatU.Checked
    End Sub

    Private Sub chkDeltaCC_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDeltaCC.CheckedChanged
        udDeltaCC.Enabled = chkDeltaCC.Checked
    End Sub

    Private Sub udLatU_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles udLatU.ValueChanged
    End Sub
End Class
