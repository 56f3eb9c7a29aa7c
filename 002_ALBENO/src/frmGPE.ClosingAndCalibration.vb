Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Net
Imports System.IO
Imports System.Math
Imports Google.KML
Partial Friend Class frmGPE
    Inherits System.Windows.Forms.Form

    'True if Latitude has been calibrated for this pass. Availability to calibrate depends on the WCG version...
    'as indicated by the value of wcgFile Version.


    Private Sub frmGPE_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim saving As Boolean = True

        Try

            ' VB evaluates And and AndAlso left to right, so SaveWCG2 runs only when there is an
            ' input file or a DAP call and the data is dirty. A False result cancels the close,
            ' and the settings below are not saved.
            If (InputFileTitle <> "" Or InvokedByDAP) And Dirty AndAlso Not SaveWCG2() Then
                e.Cancel = True
                Exit Sub
            End If
            saving = False
            frmLocation.LocalDroppedFile = ""

            If My.Application.OpenForms.Count > 1 Then
                ' Closing a form removes it from OpenForms, so counting down keeps the remaining
                ' indexes valid. Index 0 is never closed here.
                For f As Short = CShort(My.Application.OpenForms.Count - 1) To 1 Step -1
                    My.Application.OpenForms.Item(f).Close()
                Next f
            End If

        Catch ex As Exception
            ' A save that fails is reported (not in batch mode) and keeps the window, its data and
            ' the backup; when invoked by DAP, which saves without asking, the close goes on.
            If saving Then
                If Not Quiet Then MsgBox("The processed data could not be saved:" & vbNewLine & ex.Message, MsgBoxStyle.Critical, "Application Close")
                e.Cancel = Not InvokedByDAP
                If e.Cancel Then Exit Sub
            End If
        End Try

        ' Settings are saved even when closing the other forms fails, because that error is
        ' swallowed above.
        SaveSetting("ALBENO", "Paths", "wcg", wcgPath)
        SaveSetting("ALBENO", "Files", "wcg", wcgFile)
        SaveSetting("ALBENO", "Paths", "dap", DAPpath)
        SaveSetting("ALBENO", "Files", "dap", DAPfile)
        SaveSetting("ALBENO", "Paths", "csv", csvPath)
        Try
            ' A missing or locked backup file does not stop the close.
            My.Computer.FileSystem.DeleteFile(BackupFile)
        Catch
        End Try

    End Sub

    Function SaveWCG2() As Boolean
        If InvokedByDAP Then
            ' When invoked by DAP, the data is always saved and exported with no prompt.
            Call mnuFileSave_Click(Nothing, Nothing)
            Call mnuFileExport_Click(Nothing, Nothing)
        Else

            Dim RV As Integer = MsgBox("Save processed data for later re-analysis?", _
                                                          MsgBoxStyle.YesNoCancel, "Application Close")
            ' Choosing No closes without saving; only Cancel stops the close.
            If RV = MsgBoxResult.Cancel Then
                Return False
            ElseIf RV = MsgBoxResult.Yes Then
                Call mnuFileSave_Click(mnuFileSaveAs, New System.EventArgs)
            End If
        End If

        Return True

    End Function


    Sub mnuAbout_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuAbout.Click
        frmAbout.ShowDialog()
    End Sub


    Sub mnuCalLat_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuCalLat.Click
        frmLatCal.Show()
    End Sub


    Sub mnuDefaultCalLat_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuDefaultCalLat.Click
        LocHeader.Model = 0 'Default
        LocHeader.minZ = 85
        LocHeader.maxZ = 97
        LocHeader.HillLimits = True
        LocHeader.EkstromLimits = False
        ' Models 10/20 and 5/9 differ only in the slope ZtoLLcoef(1), 0.29 against 0.35.
        Select Case LocHeader.Instrument
            Case 10, 20 'PTT
                LocHeader.ZtoLLcoef(0) = 97.1
                LocHeader.ZtoLLcoef(1) = 0.29
                LocHeader.ZtoLLcoef(2) = 126.0#
                LocHeader.ZtoLLcoef(3) = LocHeader.LowLL
            Case 5, 9
                'THD and TLD linear fit of Z to Lat over the latitude range
                LocHeader.ZtoLLcoef(0) = 97.1
                LocHeader.ZtoLLcoef(1) = 0.35
                LocHeader.ZtoLLcoef(2) = 126.0#
                LocHeader.ZtoLLcoef(3) = LocHeader.LowLL
            ' Other instruments leave the coefficients, grid and Dirty untouched and turn the
            ' calibration menus off.
            Case Else
                'Not calibrated, clear out legacy calibration if any
                LocHeader.LatCalibrated = False
                LatIsCalibrated = False

                mnuDefaultCalLat.Enabled = False
                mnuRemoveCalLat.Enabled = False
                mnuManualCalibration.Enabled = False
                Exit Sub

        End Select

        LocHeader.LatCalibrated = True
        LatIsCalibrated = True

        fraHemisphere.Visible = True
        pnlMSDGraph.Visible = True

        mnuDefaultCalLat.Enabled = True
        mnuRemoveCalLat.Enabled = True
        mnuManualCalibration.Enabled = True
        mnuLatLong1.Enabled = True
        mnuLatLongAll.Enabled = True
        Dim n As Short
        With flxMessage
            .ColWidth(10) = 765
            .ColWidth(11) = 660
            .ColWidth(12) = 945
            .ColWidth(13) = 675
            .ColWidth(14) = 675
            'Restore cell background colors
            .Col = 0
            ' Row 0 is skipped.
            For n = 1 To .Rows - 1
                .Row = n
                .CellBackColor = SystemColors.Control
            Next
        End With
        'Restore closest to calibrate entry points
        For n = 0 To 3 '(3 gets just this day and one before and after)
            LatCal.entries(n).Index = -1
            LatCal.entries(n).Dawn.Enabled = False
            LatCal.entries(n).Dusk.Enabled = False
        Next

        ' Any non-empty Tag skips the mnuLatLong1 action.
        If mnuDefaultCalLat.Tag = "" Then
            mnuLatLong1_Click(mnuLatLong1, New System.EventArgs())
        End If
        ' Setting Dirty makes closing the form offer to save the new calibration.
        Dirty = True

    End Sub

    ' Checks if the URL is still in use
    Public Function checkUrl(ByVal url As String) As String
        Dim request As HttpWebRequest
        Dim response As HttpWebResponse = Nothing
        Dim reqUrl As String = ""

        Me.Cursor = Cursors.WaitCursor

        Try
            ' create a http request to the url
            request = CType(WebRequest.Create(url), HttpWebRequest)

            ' getting the response from the request to the url
            response = CType(request.GetResponse(), HttpWebResponse)
            ' This line gets the final URL after any and all redirections
            reqUrl = response.ResponseUri.AbsoluteUri.ToString
            response.Close()
        Catch ex As WebException
            ' GetResponse raises WebException for failed connections and for error status codes,
            ' so both return an empty string. Other exceptions still reach the caller.
            reqUrl = ""
            If ex.Response IsNot Nothing Then ex.Response.Close()
        Finally
            Me.Cursor = Cursors.Default
        End Try

        'returning the final URL in use
        Return reqUrl
    End Function


End Class
