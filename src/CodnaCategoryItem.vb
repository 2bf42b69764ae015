''' <summary>A Codna catalogue category in the category combo: the shown text and the filter value sent with a search.</summary>
Public Class CodnaCategoryItem
    Public Property Text As String = ""
    Public Property Value As String = ""

    Public Sub New(text As String, value As String)
        Me.Text = text
        Me.Value = value
    End Sub

    Public Overrides Function ToString() As String
        Return Text
    End Function
End Class
