''' <summary>
''' Data shape for a cash transfer between two nodes, carrying the transfer's amount, source and
''' destination accounts and sender, plus one event with its name, user, time and note.
''' </summary>
Public Class BranchCashTransferMessage
    Public Property TransferGuid As Guid
    Public Property TransferNo As String = ""
    Public Property FromNodeID As Integer
    Public Property FromName As String = ""
    Public Property ToNodeID As Integer
    Public Property ToName As String = ""
    Public Property Amount As Decimal
    Public Property Notes As String = ""
    Public Property SourceAccountName As String = ""
    Public Property DestAccountName As String = ""
    Public Property SentBy As String = ""
    Public Property SentAt As DateTime
    Public Property EventName As String = ""
    Public Property EventBy As String = ""
    Public Property EventAt As DateTime
    Public Property EventNote As String = ""
End Class

Public Class BranchNodeInfo
    Public Property NodeID As Integer
    Public Property Name As String = ""
    ''' <summary>
    ''' Returning Name makes lists and string formatting show the node's name instead of the type
    ''' name.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Name
    End Function
End Class
