Imports System.IO
Imports System.Windows.Forms

''' <summary>
''' ALBENO's main window in this process, started the way a user starts it: it is shown, and when
''' its first activation brings up the terms of use, they are accepted with the Accept button.
''' Activation under Xvfb needs a window manager, so jwm runs for the session. The window reads
''' palette.cur from the application folder, here the test runner's, so the file is put there.
''' </summary>
Friend Class GpeSession
    Implements IDisposable
    Public ReadOnly Form As ALBENO.frmGPE = ALBENO.My.MyProject.Forms.frmGPE
    Private ReadOnly wm As Process
    Private ReadOnly cursor As String = Path.Combine(ALBENO.My.MyProject.Application.Info.DirectoryPath, "palette.cur")
    Private ReadOnly madeCursor As Boolean = Not File.Exists(cursor)
    Private WithEvents accept As New Timer With {.Interval = 200}

    Public Sub New()
        If madeCursor Then File.Copy(Path.Combine(AlbenoRun.Folder, "palette.cur"), cursor)
        If File.Exists("/usr/bin/jwm") Then wm = Process.Start(New ProcessStartInfo("/usr/bin/jwm") With {.UseShellExecute = False, .RedirectStandardError = True})
        ' A window shown before the window manager is ready may never be activated.
        Threading.Thread.Sleep(300)
        accept.Start()
        Form.Show()
        Dim until As Date = Now.AddSeconds(30)
        ' Activation sets the form's Tag once its start-up work is done.
        Do While Form.Tag Is Nothing And Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        Loop
        accept.Stop()
        If Form.Tag Is Nothing Then
            ' The window manager would otherwise outlive the test run, holding its output open.
            Dispose()
            Throw New TimeoutException("the main window was never activated")
        End If
    End Sub

    Private Sub accept_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles accept.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If TypeOf f Is ALBENO.frmLicense AndAlso f.Visible Then CType(f, ALBENO.frmLicense).cmdAccept.PerformClick()
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ALBENO.modPublic.Dirty = False
        Form.Close()
        If wm IsNot Nothing AndAlso Not wm.HasExited Then wm.Kill() : wm.WaitForExit()
        If madeCursor Then File.Delete(cursor)
    End Sub
End Class
