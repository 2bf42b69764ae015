''' <summary>
''' The customer that CallerIdIntegration finds for a caller's number: empty code and name when
''' no customer has that phone.
''' </summary>
Public Class CallerCustomerInfo
    Public Property CustomerCode As String = ""
    Public Property CustomerName As String = ""
End Class
