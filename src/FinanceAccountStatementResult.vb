''' <summary>
''' Holds one account's statement for a date range: the statement rows, the opening, incoming,
''' outgoing and closing amounts, and a note.
''' </summary>
Public Class FinanceAccountStatementResult
    Public Property Rows As DataTable
    Public Property AccountName As String
    Public Property DateFrom As Date
    Public Property DateTo As Date
    Public Property Opening As Decimal
    Public Property Incoming As Decimal
    Public Property Outgoing As Decimal
    Public Property Closing As Decimal
    Public Property Note As String
End Class
