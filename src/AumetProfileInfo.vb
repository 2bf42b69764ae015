''' <summary>
''' Holds one pharmacy profile: an Integer PharmacyId plus name, serial, mobile and raw text strings
''' that start empty.
''' </summary>
Public Class AumetProfileInfo
    Public Property PharmacyId As Integer
    Public Property PharmacyName As String = String.Empty
    Public Property PharmacySerial As String = String.Empty
    Public Property Mobile As String = String.Empty
    Public Property RawJson As String = String.Empty
End Class
