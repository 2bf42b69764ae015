' Holds one record's entity name, id and JSON data, and derives a combined lookup key from entity
' and id.
Imports Newtonsoft.Json.Linq

Namespace OfflineWebLink
Public Class ErpCloudRow
    Public Property Entity As String
    Public Property Id As String
    Public Property Data As JObject

    Public ReadOnly Property Key As String
        Get
            ' For example, Entity "Order" and Id "42" give "Order:42"; a Nothing part becomes
            ' empty, as in "Order:".
            Return Entity & ":" & Id
        End Get
    End Property
End Class
End Namespace
