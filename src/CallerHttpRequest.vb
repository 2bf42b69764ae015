''' <summary>
''' A call event the phone app sends to CallerIdIntegration's listener: the event name and the
''' caller's number, both taken from the request line.
''' </summary>
Public Class CallerHttpRequest
    Public Property EventName As String = ""
    Public Property PhoneNumber As String = ""
End Class
