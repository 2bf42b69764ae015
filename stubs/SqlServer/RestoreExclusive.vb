' RESTORE DATABASE needs the database to itself, as SQL Server does: it waits (up to 15 s) for the
' other sessions on it to end, then fails with 3101 if any is still there. A session that closes
' while its SQLite connection still holds changes would otherwise write them into the restored file.
Public Module RestoreExclusive
    Public Sub WaitForExclusiveUse(current As Session, name As String)
        Dim deadline = Date.Now.AddSeconds(15)
        Do
            Dim others As Integer
            SyncLock SystemViews.LiveSessions
                others = SystemViews.LiveSessions.Where(Function(x) x IsNot current AndAlso name.Equals(x.Database, StringComparison.OrdinalIgnoreCase)).Count()
            End SyncLock
            If others = 0 Then Return
            If Date.Now > deadline Then Throw New TsqlError(3101, "Exclusive access could not be obtained because the database is in use.")
            Threading.Thread.Sleep(50)
        Loop
    End Sub
End Module
