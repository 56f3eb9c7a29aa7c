Imports System.Windows.Forms
Imports ALBENO
Imports Xunit

''' <summary>
''' Graphing's axes on an outer graph and the inner graph it frames, as the windows draw them.
''' </summary>
Public Class GraphingTests
    <Fact>
    Public Sub InvertedLeftAxisPlotsValuesAtTheirTicks()
        Using outer As New PictureBox With {.Width = 300, .Height = 200}, inner As New PictureBox With {.Left = 50, .Top = 20, .Width = 200, .Height = 101}
            Dim gOuter As New Graph(outer), gInner As New Graph(inner)
            Graphing.AxisLeft(gOuter, gInner, "", 0, 10, 0, 2, True)
            ' Inverted, the tick of 0 is at the top of the plot and that of 2 a fifth of the way
            ' down (100 pixel rows between the first and last tick).
            Assert.Equal(0, gInner.ScaleY(0))
            Assert.Equal(20, gInner.ScaleY(2))
        End Using
    End Sub
End Class
