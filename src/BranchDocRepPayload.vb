''' <summary>
''' Holds one document's header values (source warehouse and document IDs, party, amount, payment
''' mode, deletion flag and change time) plus its line items. Text properties start empty rather
''' than Nothing, both dates may be unset, and Lines starts as an empty list.
''' </summary>
Public Class BranchDocRepPayload
    Public Property DocType As String = ""
    Public Property SourceWarehouseID As Integer
    Public Property SourceWarehouseName As String = ""
    Public Property SourceDocumentID As Integer
    Public Property DocNo As String = ""
    Public Property DocDate As Date?
    Public Property PartyCode As String = ""
    Public Property PartyName As String = ""
    Public Property Amount As Decimal
    Public Property PaymentMode As String = ""
    Public Property AccountName As String = ""
    Public Property EmployeeID As Integer
    Public Property Notes As String = ""
    Public Property IsDeleted As Boolean
    Public Property SourceChangedAt As Date?
    Public Property Lines As New List(Of BranchDocRepLinePayload)()
End Class
