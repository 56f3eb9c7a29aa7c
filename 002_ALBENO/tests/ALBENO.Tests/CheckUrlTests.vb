Imports System.Net
Imports Xunit

''' <summary>The check that a web site answers (before a Trackit export), made again and again on one server.</summary>
Public Class CheckUrlTests
    <Fact>
    Public Sub EveryCheckOfOneServerIsAnswered()
        ' Port 0 lets the system choose a free loopback port; the listener is stopped at once so
        ' that HttpListener can take that same port.
        Dim free As New Sockets.TcpListener(IPAddress.Loopback, 0)
        free.Start()
        Dim url As String = "http://127.0.0.1:" & CType(free.LocalEndpoint, IPEndPoint).Port & "/install"
        free.Stop()
        Using server As New HttpListener()
            server.Prefixes.Add(url.Replace("install", ""))
            server.Start()
            ' GetContext blocks until a request arrives, and the loop answers every request on the
            ' one listener. When the Using block ends, the stopped listener makes GetContext
            ' throw, which ends the thread. As a background thread, it cannot keep the process
            ' alive.
            Dim serve As New Threading.Thread(Sub()
                                                  Try
                                                      Do
                                                          Dim c As HttpListenerContext = server.GetContext()
                                                          ' The length is set before the two body bytes are
                                                          ' written, so the client knows where the response
                                                          ' ends.
                                                          c.Response.ContentLength64 = 2
                                                          c.Response.OutputStream.Write({79, 75}, 0, 2)
                                                          c.Response.Close()
                                                      Loop
                                                  Catch ex As Exception
                                                      ' The listener has stopped.
                                                  End Try
                                              End Sub) With {.IsBackground = True}
            serve.Start()
            Using gpe As New GpeSession()
                ' Three checks in a row go to the same server, and each must return the URL
                ' unchanged.
                For i As Integer = 1 To 3
                    Assert.Equal(url, gpe.Form.checkUrl(url))
                Next
            End Using
        End Using
    End Sub
End Class
