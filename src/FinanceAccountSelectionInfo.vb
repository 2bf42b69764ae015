''' <summary>
''' Carries one finance account's id, code, name and numeric type for selection.
''' </summary>
Public Class FinanceAccountSelectionInfo
    Public Property AccountID As Integer
    Public Property AccountCode As String = ""
    Public Property AccountName As String = ""
    Public Property AccountType As Integer
End Class
