' Holds one numbered product line of a request message with its quantities; text fields start as
' empty strings.
Imports System

Public Class BranchStockRequestLineMessage

    Public Property LineNumber As Integer
    Public Property ProductID As Integer
    Public Property ProductCode As String = ""
    Public Property ProductName As String = ""

    Public Property RequestedBaseQty As Decimal
    Public Property RequesterBaseQty As Decimal
    ''' <summary>
    ''' Nullable, so Nothing means no approved value, which is distinct from an approved zero.
    ''' </summary>
    Public Property ApprovedBaseQty As Decimal?

End Class
