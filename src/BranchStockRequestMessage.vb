' Holds one stock request sent from one node to another: its header, one event's details and its
' product lines.
Imports System

Public Class BranchStockRequestMessage

    Public Property RequestGuid As Guid
    Public Property RequestNo As String = ""

    Public Property FromNodeID As Integer
    Public Property FromName As String = ""
    Public Property ToNodeID As Integer
    Public Property ToName As String = ""

    Public Property Notes As String = ""
    Public Property RequestedBy As String = ""
    Public Property RequestedAt As DateTime

    ''' <summary>
    ''' These event fields are kept separate from RequestedBy and RequestedAt, so one message
    ''' carries both the original request and a later action.
    ''' </summary>
    Public Property EventName As String = ""
    Public Property Status As String = ""
    Public Property EventBy As String = ""
    Public Property EventAt As DateTime
    Public Property EventNote As String = ""

    Public Property TransferNo As String = ""
    ''' <summary>
    ''' Starts as an empty list, so lines can be added without creating it first.
    ''' </summary>
    Public Property Lines As New List(Of BranchStockRequestLineMessage)

End Class
