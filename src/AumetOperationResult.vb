''' <summary>
''' Reports whether an operation succeeded, along with Message, RequestJson and RawJson strings that
''' start empty.
''' </summary>
Public Class AumetOperationResult
    Public Property Success As Boolean
    Public Property Message As String = String.Empty
    Public Property RequestJson As String = String.Empty
    Public Property RawJson As String = String.Empty
End Class
