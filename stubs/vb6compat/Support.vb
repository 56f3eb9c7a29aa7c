' Stands in for the Visual Basic 6 compatibility library (Microsoft.VisualBasic.Compatibility.dll,
' namespace Microsoft.VisualBasic.Compatibility.VB6), which Mono lacks: item data of combo box items,
' and conversions between twips, pixels and a picture's user scale. Only the members the program calls.
Imports System.Drawing
Imports System.Windows.Forms

Namespace Microsoft.VisualBasic.Compatibility.VB6

    Public Module Support

        ''' <summary>A combo box item that carries a number beside its text; it shows as its text.</summary>
        Private Class ItemWithData
            Public ReadOnly Text As String
            Public Data As Integer

            Public Sub New(ByVal text As String, ByVal data As Integer)
                Me.Text = text
                Me.Data = data
            End Sub

            Public Overrides Function ToString() As String
                Return Text
            End Function
        End Class

        ''' <summary>Keeps a number with item index of the combo box; the item keeps its text.</summary>
        Public Sub SetItemData(ByVal box As ComboBox, ByVal index As Integer, ByVal data As Integer)
            Dim item As ItemWithData = TryCast(box.Items(index), ItemWithData)
            If item Is Nothing Then
                box.Items(index) = New ItemWithData(box.GetItemText(box.Items(index)), data)
            Else
                item.Data = data
            End If
        End Sub

        ''' <summary>The number kept with item index, or 0 if none was set.</summary>
        Public Function GetItemData(ByVal box As ComboBox, ByVal index As Integer) As Integer
            Dim item As ItemWithData = TryCast(box.Items(index), ItemWithData)
            Return If(item Is Nothing, 0, item.Data)
        End Function

        Public Function TwipsToPixelsY(ByVal twips As Double) As Double
            Using g As Graphics = Graphics.FromHwnd(IntPtr.Zero)
                Return twips * g.DpiY / 1440
            End Using
        End Function

        ''' <summary>
        ''' A pixel position on a picture whose width of widthPixels shows user units from scaleLeft to
        ''' scaleLeft + scaleWidth.
        ''' </summary>
        Public Function FromPixelsUserX(ByVal x As Double, ByVal scaleLeft As Double, ByVal scaleWidth As Double, ByVal widthPixels As Double) As Single
            Return CSng(scaleLeft + x * scaleWidth / widthPixels)
        End Function

        ''' <summary>As FromPixelsUserX, downwards from scaleTop; a negative scaleHeight makes values fall downwards.</summary>
        Public Function FromPixelsUserY(ByVal y As Double, ByVal scaleTop As Double, ByVal scaleHeight As Double, ByVal heightPixels As Double) As Single
            Return CSng(scaleTop + y * scaleHeight / heightPixels)
        End Function

    End Module

End Namespace
