''' <summary>
''' Plain data classes with no behaviour of their own. They hold a request describing one money
''' movement from a source party to a target party, the outcome of saving it, a stored movement as
''' read back, a row for an account notification report, and the counts from a repair pass. Every
''' String property starts as an empty string, so a new instance never holds Nothing there until a
''' caller assigns it.
''' </summary>
Public Class FinanceMovementSaveRequest
    Public Property PayrollRequestId As Guid
    Public Property PayrollExpectedCustomerId As Integer
    ''' <summary>
    ''' Nullable, so an unset expected debt stays distinct from an expected debt of zero.
    ''' </summary>
    Public Property PayrollExpectedDebt As Decimal?
    Public Property MovementDate As Date
    Public Property OperationName As String = ""
    Public Property FromTypeKey As String = ""
    ''' <summary>
    ''' Nullable, so a source side can carry a type key, code and name without a numeric entity id.
    ''' </summary>
    Public Property FromEntityId As Integer?
    Public Property FromEntityCode As String = ""
    Public Property FromEntityName As String = ""
    Public Property ToTypeKey As String = ""
    Public Property ToEntityId As Integer?
    Public Property ToEntityCode As String = ""
    Public Property ToEntityName As String = ""
    Public Property Reason As String = ""
    Public Property Amount As Decimal
    Public Property Notes As String = ""
    Public Property UserId As String = ""
    Public Property BalanceAlreadyChecked As Boolean
    ''' <summary>
    ''' Created empty with each request, so callers can add allocations without assigning a list
    ''' first.
    ''' </summary>
    Public Property InvoiceAllocations As New List(Of SupplierInvoiceAllocation)()
End Class

''' <summary>
''' A new result reads as a failure with MovementId 0 and an empty message until it is filled in.
''' </summary>
Public Class FinanceMovementSaveResult
    Public Property Success As Boolean
    Public Property MovementId As Integer
    Public Property Message As String = ""
End Class

Public Class FinanceMovementRecord
    Public Property MovementId As Integer
    Public Property MovementDate As Date
    Public Property OperationName As String = ""
    Public Property FromTypeKey As String = ""
    Public Property FromEntityId As Integer?
    Public Property FromEntityCode As String = ""
    Public Property FromEntityName As String = ""
    Public Property ToTypeKey As String = ""
    Public Property ToEntityId As Integer?
    Public Property ToEntityCode As String = ""
    Public Property ToEntityName As String = ""
    Public Property Reason As String = ""
    Public Property Amount As Decimal
    Public Property Notes As String = ""
    Public Property CreatedByUserId As String = ""
    Public Property CreatedByUserName As String = ""
End Class

Public Class AccountNotificationReportRow
    Public Property MovementID As Integer
    Public Property MovementDate As Date
    Public Property CreatedAt As Date
    Public Property OperationName As String = ""
    Public Property TargetTypeKey As String = ""
    Public Property TargetTypeName As String = ""
    ''' <summary>
    ''' Nullable, so a report row can name a target without a numeric entity id.
    ''' </summary>
    Public Property EntityID As Integer?
    Public Property EntityCode As String = ""
    Public Property EntityName As String = ""
    Public Property Reason As String = ""
    Public Property Amount As Decimal
    Public Property UserName As String = ""
    Public Property Notes As String = ""
End Class

''' <summary>
''' Counts start at zero and Success at False until a repair pass sets them.
''' </summary>
Public Class LegacyPostingRepairResult
    Public Property Success As Boolean
    Public Property ScannedCount As Integer
    Public Property NeedsRepairCount As Integer
    Public Property RepairedCount As Integer
    Public Property Message As String = ""
End Class
