' The rows a session changes, captured by TEMP triggers on its own SQLite connection (they fire
' for its statements only). SQL Server keeps a transaction to its session and lets other sessions
' write other rows meanwhile; SQLite has one writer per file, so an open SQLite transaction would
' block every other session until its commit. So each statement commits in SQLite at once, the
' session keeps what it changed as its undo log, and ROLLBACK (or a savepoint's) replays the log
' backwards. Other sessions see the uncommitted rows, as under READ UNCOMMITTED. A statement's
' window of the log also gives the program's triggers their inserted/deleted rows and OUTPUT its
' deleted.* values. Only data is undone: DDL stays.
Imports Microsoft.Data.Sqlite
Imports SQLitePCL

Public Class RowChange
    Public Table As String
    Public Op As Char              ' I(nsert), U(pdate), D(elete)
    Public OldRowid, NewRowid As Object
    Public Names As String()       ' the row before an update or delete
    Public Values As Object()

    Public Function OldValue(col As String) As Object
        Dim i = Array.FindIndex(Names, Function(n) n.Equals(col, StringComparison.OrdinalIgnoreCase))
        Return If(i < 0, Nothing, Values(i))
    End Function
End Class

''' <summary>One statement whose changed rows are needed: opens a transaction of its own when the session has none.</summary>
Public Class StatementCapture
    Public Implicit As Boolean
    Public Mark, EndMark As Integer

    Public Function Rows(s As Session, table As String, op As Char) As List(Of RowChange)
        Return s.Changes.Skip(Mark).Take(EndMark - Mark).Where(Function(c) c.Op = op AndAlso c.Table.Equals(table, StringComparison.OrdinalIgnoreCase)).ToList()
    End Function
End Class

Public Module RowChanges
    Public Sub Register(cn As SqliteConnection, s As Session)
        cn.CreateFunction(Of Object)("__standin_change", Function(a As Object()) Record(s, a), False)
    End Sub

    Private Function Record(s As Session, a As Object()) As Object
        If s.Replaying OrElse s.TranCount = 0 Then Return Nothing
        Dim c As New RowChange With {.Table = CStr(a(0)), .Op = CStr(a(1))(0), .OldRowid = NullIf(a(2)), .NewRowid = NullIf(a(3))}
        If c.Op <> "I"c Then
            Dim r = ReadRows(s.Cn, $"SELECT * FROM main.{Quote(c.Table)} WHERE rowid = {CLng(c.OldRowid)}")
            If r.Item2.Count > 0 Then c.Names = r.Item1 : c.Values = r.Item2(0)
        End If
        s.Changes.Add(c)
        Return Nothing
    End Function

    Private Function NullIf(v As Object) As Object
        Return If(Values.IsNull(v), Nothing, v)
    End Function

    ''' <summary>Column names and rows of a query on the raw connection (usable inside a function call).</summary>
    Public Function ReadRows(cn As SqliteConnection, sql As String) As Tuple(Of String(), List(Of Object()))
        Dim st As sqlite3_stmt = Nothing
        raw.sqlite3_prepare_v2(cn.Handle, sql, st)
        Try
            Dim n = raw.sqlite3_column_count(st)
            Dim names = Enumerable.Range(0, n).Select(Function(i) raw.sqlite3_column_name(st, i).utf8_to_string()).ToArray()
            Dim rows As New List(Of Object())
            While raw.sqlite3_step(st) = raw.SQLITE_ROW
                rows.Add(Enumerable.Range(0, n).Select(Function(i) Session.ColumnValue(st, i)).ToArray())
            End While
            Return Tuple.Create(names, rows)
        Finally
            raw.sqlite3_finalize(st)
        End Try
    End Function

    ''' <summary>Puts the capturing TEMP triggers on every table (again after a schema change).</summary>
    Public Sub Ensure(s As Session)
        Dim version = CLng(Catalog.Scalar(s.Cn, "PRAGMA main.schema_version"))
        If version = s.CaptureVersion Then Return
        Dim hooked = Catalog.Rows(s.Cn, "SELECT name FROM sqlite_temp_master WHERE type = 'trigger'").Select(Function(r) CStr(r(0))).ToHashSet(StringComparer.OrdinalIgnoreCase)
        For Each t In Catalog.TableNames(s.Cn)
            For Each hook In {"I AFTER INSERT NULL NEW", "U BEFORE UPDATE OLD NEW", "D BEFORE DELETE OLD NULL"}
                Dim w = hook.Split(" "c)
                Dim name = $"__chg_{w(0)}_{t}"
                If hooked.Contains(name) Then Continue For
                Dim rowid = Function(x As String) If(x = "NULL", x, x & ".rowid")
                Catalog.Exec(s.Cn, $"CREATE TEMP TRIGGER IF NOT EXISTS {Quote(name)} {w(1)} {w(2)} ON main.{Quote(t)} BEGIN SELECT __standin_change({StrLit(t)}, '{w(0)}', {rowid(w(3))}, {rowid(w(4))}); END")
            Next
        Next
        s.CaptureVersion = version
    End Sub

    ''' <summary>Undoes the changes after mark, newest first, and forgets them.</summary>
    Public Sub Undo(s As Session, mark As Integer)
        If s.Changes.Count <= mark Then Return
        s.Replaying = True
        Try
            Catalog.Exec(s.Cn, "PRAGMA foreign_keys = OFF")
            Catalog.Exec(s.Cn, "BEGIN")
            For i = s.Changes.Count - 1 To mark Step -1
                Dim c = s.Changes(i)
                Dim t = "main." & Quote(c.Table)
                Try
                    Catalog.Exec(s.Cn, $"DELETE FROM {t} WHERE rowid IN ($1, $2)", c.OldRowid, c.NewRowid)
                    If c.Names Is Nothing Then Continue For
                    Dim generated = Catalog.Rows(s.Cn, $"PRAGMA main.table_xinfo({Quote(c.Table)})").Where(Function(r) CLng(r(6)) <> 0).Select(Function(r) CStr(r(1))).ToList()
                    Dim keep = Enumerable.Range(0, c.Names.Length).Where(Function(k) Not generated.Contains(c.Names(k), StringComparer.OrdinalIgnoreCase)).ToList()
                    Catalog.Exec(s.Cn, $"INSERT INTO {t} (rowid, {String.Join(", ", keep.Select(Function(k) Quote(c.Names(k))))}) VALUES ($1, {String.Join(", ", keep.Select(Function(k, j) "$" & (j + 2).ToString()))})",
                                 {c.OldRowid}.Concat(keep.Select(Function(k) c.Values(k))).ToArray())
                Catch ex As SqliteException
                    Log($"spid {s.Spid} rollback of a change to {c.Table}: {ex.Message}")
                End Try
            Next
            Catalog.Exec(s.Cn, "COMMIT")
        Finally
            Catalog.Exec(s.Cn, "PRAGMA foreign_keys = ON")
            s.Replaying = False
            s.Changes.RemoveRange(mark, s.Changes.Count - mark)
        End Try
    End Sub

    Public Function BeginCapture(s As Session) As StatementCapture
        Dim c As New StatementCapture With {.Implicit = s.TranCount = 0}
        If c.Implicit Then s.BeginTran(False)
        c.Mark = s.Changes.Count
        Return c
    End Function

    Public Sub EndCapture(s As Session, c As StatementCapture)
        If c IsNot Nothing AndAlso c.Implicit AndAlso s.TranCount > 0 Then s.CommitAll(False)
    End Sub
End Module
