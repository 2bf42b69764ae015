''' <summary>
''' Holds one journal line: account id, debit and credit amounts, and description.
''' </summary>
Public Class AccountingJournalLine
    Public Property AccountID As Integer
    Public Property Debit As Decimal
    Public Property Credit As Decimal
    Public Property Description As String
End Class
