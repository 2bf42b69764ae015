' AFTER triggers. CREATE TRIGGER ... ON table AFTER|FOR INSERT, UPDATE, DELETE is stored by Ddl; here
' each INSERT, UPDATE or DELETE on such a table catches the rows it touches through SQLite TEMP
' triggers, then runs every T-SQL trigger body of that event with inserted and deleted as temp
' tables. The statement and its triggers succeed or roll back together; an error in a trigger also
' ends the caller's transaction, as on SQL Server. Inside a body TRIGGER_NESTLEVEL, UPDATE(column),
' COLUMNS_UPDATED() and @@PROCID answer for the running trigger. A trigger does not fire itself
' again (RECURSIVE_TRIGGERS is OFF on a new database); other triggers nest.
Imports System.Runtime.CompilerServices

Public Module Triggers
    Public Class Firing
        Public Id As Integer
        Public Verb As String
        Public Table As String
        Public Columns As List(Of Object())             ' PRAGMA table_info rows: cid, name, type, ...
        Public Bodies As New List(Of Tuple(Of String, List(Of Token)))
        Public Updated As HashSet(Of String)            ' Nothing: every column (INSERT, DELETE)
    End Class

    Private Class Frame
        Public Name As String
        Public F As Firing
    End Class

    Private ReadOnly Stacks As New ConditionalWeakTable(Of Session, List(Of Frame))
    Private counter As Integer

    Private Function StackOf(s As Session) As List(Of Frame)
        Return Stacks.GetValue(s, Function(k) New List(Of Frame))
    End Function

    Private Function Temp(f As Firing, what As String) As String
        Return "#__trg" & f.Id.ToString() & what
    End Function

    ''' <summary>Before the statement: the triggers it fires and the capture of its rows; Nothing when none.</summary>
    Public Function Prepare(s As Session, verb As String, toks As List(Of Token)) As Firing
        Dim verbIdx = Interpreter.FindTop(toks, 0, Function(x) x.IsWord(verb))
        Dim i = verbIdx + 1
        If verb = "INSERT" AndAlso i < toks.Count AndAlso toks(i).IsWord("INTO") Then i += 1
        If verb = "DELETE" AndAlso i < toks.Count AndAlso toks(i).IsWord("FROM") Then i += 1
        Dim parts = Ddl.NameParts(toks, i)
        If parts.Count = 0 OrElse parts.Last().Text.StartsWith("#") OrElse parts.Last().Kind = TokKind.Var Then Return Nothing
        Dim table = parts.Last().Text
        Dim running = StackOf(s)
        Dim f As New Firing With {.Verb = verb, .Table = table}
        For Each r In Catalog.Rows(s.Cn, $"SELECT name, info FROM {Catalog.MetaTable} WHERE kind = 'module' AND col = 'TR' AND tbl = $1 ORDER BY created", table)
            Dim name = CStr(r(0))
            If running.Any(Function(x) x.Name.Equals(name, StringComparison.OrdinalIgnoreCase)) Then Continue For
            Dim def = Tokenize(CStr(r(1)))
            Dim onIdx = def.FindIndex(Function(x) x.IsWord("ON"))
            Dim k = onIdx + 1 + Ddl.NameParts(def, onIdx + 1).Count * 2 - 1
            If k >= def.Count OrElse Not def(k).IsWord("AFTER", "FOR") Then Continue For
            Dim asIdx = def.FindIndex(k, Function(x) x.IsWord("AS"))
            If Not def.Skip(k).Take(asIdx - k).Any(Function(x) x.IsWord(verb)) Then Continue For
            Dim body = def.Skip(asIdx + 1).Select(Function(x) If(x.IsWord("inserted", "deleted") AndAlso Not PrecededByDot(def, x), New Token(TokKind.Ident, "#__trg{0}" & x.Text.ToLowerInvariant()), x)).ToList()
            f.Bodies.Add(Tuple.Create(name, body))
        Next
        If f.Bodies.Count = 0 Then Return Nothing
        f.Id = Threading.Interlocked.Increment(counter)
        f.Columns = Catalog.Rows(s.Cn, $"PRAGMA main.table_info({Quote(table)})")
        If verb = "UPDATE" Then
            Dim setIdx = Interpreter.FindTop(toks, verbIdx, Function(x) x.IsWord("SET"))
            Dim setEnd = Interpreter.FindTop(toks, setIdx, Function(x) x.IsWord("FROM", "WHERE", "RETURNING") OrElse x.IsOp(";"))
            f.Updated = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            For Each item In SplitCommas(toks, setIdx + 1, If(setEnd < 0, toks.Count, setEnd))
                Dim eq = item.FindIndex(Function(x) x.IsOp("="))
                If eq > 0 Then f.Updated.Add(item(eq - 1).Text)
            Next
        End If
        Dim cols = String.Join(", ", f.Columns.Select(Function(c) Quote(CStr(c(1))) & " " & Convert.ToString(c(2))))
        Dim target = "main." & Quote(table)
        s.Exec("SAVEPOINT " & Quote(Temp(f, "")))
        s.Exec($"CREATE TEMP TABLE {Quote(Temp(f, "inserted"))} ({cols})")
        s.Exec($"CREATE TEMP TABLE {Quote(Temp(f, "deleted"))} ({cols})")
        s.Exec($"CREATE TEMP TABLE {Quote(Temp(f, "rows"))} (r INTEGER)")
        If verb <> "DELETE" Then s.Exec($"CREATE TEMP TRIGGER {Quote(Temp(f, "new"))} AFTER {verb} ON {target} BEGIN INSERT INTO {Quote(Temp(f, "rows"))} (r) VALUES (NEW.rowid); END")
        If verb <> "INSERT" Then s.Exec($"CREATE TEMP TRIGGER {Quote(Temp(f, "old"))} AFTER {verb} ON {target} BEGIN INSERT INTO {Quote(Temp(f, "deleted"))} VALUES ({String.Join(", ", f.Columns.Select(Function(c) "OLD." & Quote(CStr(c(1)))))}); END")
        Return f
    End Function

    Private Function PrecededByDot(toks As List(Of Token), t As Token) As Boolean
        Dim i = toks.IndexOf(t)
        Return i > 0 AndAlso toks(i - 1).IsOp(".")
    End Function

    ''' <summary>The statement failed: its rows and the capture go. Returns False so the error goes on.</summary>
    Public Function Abandon(s As Session, f As Firing) As Boolean
        If f IsNot Nothing Then
            Try
                s.Exec("ROLLBACK TO " & Quote(Temp(f, "")))
                s.Exec("RELEASE " & Quote(Temp(f, "")))
            Catch
            End Try
        End If
        Return False
    End Function

    ''' <summary>After the statement: runs the trigger bodies on the caught rows.</summary>
    Public Sub Fire(s As Session, f As Firing)
        If f Is Nothing Then Return
        Dim savedCount = s.RowCount, savedIdentity = s.LastIdentity, savedNoCount = s.NoCount
        Dim stack = StackOf(s)
        Try
            s.Exec($"DROP TRIGGER IF EXISTS temp.{Quote(Temp(f, "new"))}")
            s.Exec($"DROP TRIGGER IF EXISTS temp.{Quote(Temp(f, "old"))}")
            If f.Verb <> "DELETE" Then
                s.Exec($"INSERT INTO temp.{Quote(Temp(f, "inserted"))} SELECT {String.Join(", ", f.Columns.Select(Function(c) Quote(CStr(c(1)))))} FROM main.{Quote(f.Table)} WHERE rowid IN (SELECT r FROM temp.{Quote(Temp(f, "rows"))})")
            End If
            For Each b In f.Bodies
                Dim body = b.Item2.Select(Function(x) If(x.Text.StartsWith("#__trg{0}"), New Token(TokKind.Ident, Temp(f, x.Text.Substring(9))), x))
                stack.Add(New Frame With {.Name = b.Item1, .F = f})
                Try
                    s.Interp.RunNested(TsqlText(body), New Dictionary(Of String, Variable)(StringComparer.OrdinalIgnoreCase))
                Finally
                    stack.RemoveAt(stack.Count - 1)
                End Try
            Next
            For Each t In {"inserted", "deleted", "rows"}
                s.Exec($"DROP TABLE IF EXISTS temp.{Quote(Temp(f, t))}")
            Next
            s.Exec("RELEASE " & Quote(Temp(f, "")))
        Catch
            Abandon(s, f)
            If s.TranCount > 0 Then s.RollbackAll(True)
            Throw
        Finally
            s.RowCount = savedCount : s.LastIdentity = savedIdentity : s.NoCount = savedNoCount
        End Try
    End Sub

    ''' <summary>@@PROCID: the running trigger's object id, 0 outside a trigger.</summary>
    Public Function ProcId(s As Session) As Long
        Dim stack = StackOf(s)
        Return If(stack.Count = 0, 0L, Catalog.ObjectId(stack.Last().Name))
    End Function

    ''' <summary>SQLite text for TRIGGER_NESTLEVEL, UPDATE(column) and COLUMNS_UPDATED(); Nothing for other functions.</summary>
    Public Function FuncSql(s As Session, n As Node, arg As Func(Of Integer, String)) As String
        Dim stack = StackOf(s)
        Dim current = If(stack.Count = 0, Nothing, stack.Last().F)
        Select Case n.Text
            Case "TRIGGER_NESTLEVEL"
                If n.Args.Count = 0 Then Return stack.Count.ToString()
                Dim counts = stack.GroupBy(Function(x) Catalog.ObjectId(x.Name)).ToList()
                If counts.Count = 0 Then Return "0"
                Return $"(CASE {arg(0)} {String.Join(" ", counts.Select(Function(g) $"WHEN {g.Key} THEN {g.Count()}"))} ELSE 0 END)"
            Case "UPDATE"
                If current Is Nothing OrElse n.Args.Count <> 1 Then Return "0"
                Dim a = n.Args(0)
                Dim col = If(a.Parts.Count > 0, a.Parts.Last().Text, a.Text)
                Return If(current.Updated Is Nothing OrElse current.Updated.Contains(col), "1", "0")
            Case "COLUMNS_UPDATED"
                If current Is Nothing Then Return "NULL"
                Dim bytes = New Byte((current.Columns.Count + 7) \ 8 - 1) {}
                For Each c In current.Columns
                    Dim id = CInt(c(0))
                    If current.Updated Is Nothing OrElse current.Updated.Contains(CStr(c(1))) Then bytes(id \ 8) = bytes(id \ 8) Or CByte(1 << (id Mod 8))
                Next
                Return "X'" & Convert.ToHexString(bytes) & "'"
        End Select
        Return Nothing
    End Function
End Module
