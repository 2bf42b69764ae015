''' <summary>
''' كاش موحّد لجاهزية السكيمات أثناء عمر نفس عملية البرنامج.
''' يقلل اتصالات إضافية عند فتح أكثر من شاشة تُجهّز نفس الجداول.
''' </summary>
Public Module SchemaReadyCache
    ''' <summary>
    ''' The key is the schema name plus the trimmed connection string, compared case-insensitively,
    ''' so readiness is tracked per database; "Stock" with " cs " gives "Stock|cs".
    ''' </summary>
    Private ReadOnly _ready As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly _sync As New Object

    Private Function MakeKey(schemaName As String, connectionString As String) As String
        Return schemaName & "|" & If(connectionString, "").Trim
    End Function

    Public Function IsSchemaReady(schemaName As String, connectionString As String) As Boolean
        ' A blank connection string never counts as ready and is never stored.
        If String.IsNullOrWhiteSpace(connectionString) Then Return False
        SyncLock _sync
            Return _ready.Contains(MakeKey(schemaName, connectionString))
        End SyncLock
    End Function

    Public Sub MarkSchemaReady(schemaName As String, connectionString As String)
        If String.IsNullOrWhiteSpace(connectionString) Then Exit Sub
        SyncLock _sync
            _ready.Add(MakeKey(schemaName, connectionString))
        End SyncLock
    End Sub

    ''' <summary>
    ''' After clearing, every schema is checked again on its next use.
    ''' </summary>
    Public Sub ClearSchemaReadyCache()
        SyncLock _sync
            _ready.Clear()
        End SyncLock
    End Sub
End Module
