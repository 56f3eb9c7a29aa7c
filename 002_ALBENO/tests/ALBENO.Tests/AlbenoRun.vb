Imports System.IO

''' <summary>
''' Runs ALBENO.exe (beside this assembly) with a command line, as DAP starts it. Its start-up work
''' runs when its main window is first activated, which under Xvfb needs a window manager: jwm is
''' started on the display for the run when none answers yet.
''' </summary>
Friend Module AlbenoRun
    Public ReadOnly Folder As String = Path.GetDirectoryName(GetType(AlbenoRun).Assembly.Location)

    ''' <summary>Runs ALBENO.exe with args and waits for it to end (at most two minutes).</summary>
    Public Sub Run(ByVal args As String)
        Dim wm As Process = Nothing
        If File.Exists("/usr/bin/jwm") Then wm = Process.Start(New ProcessStartInfo("/usr/bin/jwm") With {.UseShellExecute = False, .RedirectStandardError = True})
        Try
            Using p As Process = Process.Start(New ProcessStartInfo(Path.Combine(Folder, "ALBENO.exe"), args) With {.UseShellExecute = False, .WorkingDirectory = Folder})
                If Not p.WaitForExit(120000) Then
                    p.Kill()
                    Throw New TimeoutException("ALBENO.exe " & args & " did not end")
                End If
            End Using
        Finally
            If wm IsNot Nothing AndAlso Not wm.HasExited Then wm.Kill() : wm.WaitForExit()
        End Try
    End Sub

    ''' <summary>A new empty folder for one test's files.</summary>
    Public Function NewFolder() As String
        Dim d As String = Path.Combine(Path.GetTempPath(), "albeno-tests-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(d)
        Return d
    End Function
End Module
