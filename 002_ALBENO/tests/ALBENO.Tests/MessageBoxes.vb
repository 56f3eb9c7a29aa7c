Imports System.Windows.Forms

''' <summary>
''' Answers the message boxes the program shows while it lives, in turn, with the buttons named
''' ("OK", "Yes", ...), and keeps the caption of each box it answered.
''' </summary>
Friend Class MessageBoxes
    Implements IDisposable
    Public ReadOnly Captions As New List(Of String)
    Private ReadOnly answers As Queue(Of String)
    Private WithEvents poll As New Timer With {.Interval = 200}

    Public Sub New(ByVal ParamArray buttons() As String)
        answers = New Queue(Of String)(buttons)
        poll.Start()
    End Sub

    Private Sub poll_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles poll.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If f.GetType().Name = "MessageBoxForm" AndAlso f.Visible AndAlso answers.Count > 0 Then
                Dim answer As String = answers.Dequeue()
                Captions.Add(f.Text)
                f.Controls.OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = answer).PerformClick()
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        poll.Dispose()
    End Sub
End Class
