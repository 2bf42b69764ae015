' Runs parsed batches: control flow, variables, transactions, EXEC, THROW/RAISERROR, and the
' statement-level T-SQL forms that need more than one SQLite statement (SELECT INTO, SELECT @v=,
' OUTPUT ... INTO, INSERT ... EXEC, UPDATE/DELETE with joins or TOP).
Imports System.Text

Public Class Interpreter
    Private ReadOnly s As Session
    Private tableVarCounter As Integer
    Private depth As Integer
    Public Capture As List(Of QueryResult)

    Private Class ReturnSignal
        Inherits Exception
    End Class
    Private Class BreakSignal
        Inherits Exception
    End Class
    Private Class ContinueSignal
        Inherits Exception
    End Class

    Public Sub New(session As Session)
        s = session
    End Sub

    ''' <summary>Top-level batch (SQLBatch or sp_executesql RPC). Errors become ERROR tokens; returns False on error.</summary>
    Public Function RunBatch(text As String, params As Dictionary(Of String, Variable)) As Boolean
        Try
            RunNested(text, If(params, New Dictionary(Of String, Variable)(StringComparer.OrdinalIgnoreCase)))
            Return True
        Catch ex As TsqlError
            s.WriteError(ex)
            If s.TranCount > 0 AndAlso (s.XactAbort OrElse ex.Number = 1205) Then s.RollbackAll(True)
            Return False
        End Try
    End Function

    ''' <summary>A batch in its own variable scope; errors propagate (for EXEC inside TRY/CATCH).</summary>
    Public Sub RunNested(text As String, vars As Dictionary(Of String, Variable))
        Dim saved = s.Vars
        s.Vars = vars
        depth += 1
        If depth > 32 Then Throw New TsqlError(217, "Maximum stored procedure, function, trigger, or view nesting level exceeded (limit 32).")
        Try
            Dim stmts = New BatchParser(Tokenize(text)).ParseAll()
            RunList(stmts)
        Catch ex As ReturnSignal
        Finally
            depth -= 1
            For Each v In vars.Values.Where(Function(x) x.TableName IsNot Nothing AndAlso Not saved.Values.Contains(x)).ToList()
                Try
                    s.Exec("DROP TABLE IF EXISTS temp." & Lexer.Quote(v.TableName))
                Catch
                End Try
            Next
            s.Vars = saved
        End Try
    End Sub

    Private Sub RunList(list As List(Of Stmt))
        For Each st In list
            Execute(st)
        Next
    End Sub

    Private Sub Execute(st As Stmt)
        Select Case st.Kind
            Case "IF"
                If EvalCondition(st.Toks) Then
                    Execute(st.ThenS)
                ElseIf st.ElseS IsNot Nothing Then
                    Execute(st.ElseS)
                End If
            Case "WHILE"
                Dim guard = 0
                While EvalCondition(st.Toks)
                    guard += 1
                    ' After one million passes the loop stops with error 50000 in this stub,
                    ' unlike SQL Server, which puts no iteration limit on WHILE.
                    If guard > 1000000 Then Throw New TsqlError(50000, "WHILE loop ran too long in the stand-in.")
                    Try
                        Execute(st.ThenS)
                    Catch ex As BreakSignal
                        Exit While
                    Catch ex As ContinueSignal
                    End Try
                End While
            Case "BLOCK" : RunList(st.Body)
            Case "TRY"
                Try
                    RunList(st.Body)
                Catch ex As TsqlError
                    Dim saved = s.CatchError
                    s.CatchError = ex
                    s.LastErrorNumber = ex.Number
                    Try
                        RunList(st.CatchBody)
                    Finally
                        s.CatchError = saved
                    End Try
                End Try
            Case Else
                If st.Toks.Count > 0 Then ExecSimple(st.Toks)
        End Select
    End Sub

    Public Function EvalCondition(toks As List(Of Token)) As Boolean
        Dim t As SqlType = Nothing
        Dim sql = Rewriter.Expression(s, toks, t)
        Dim r = s.Run("SELECT CASE WHEN " & sql & " THEN 1 ELSE 0 END", Nothing, Nothing)
        Return r.Rows.Count > 0 AndAlso Convert.ToInt64(r.Rows(0)(0)) = 1
    End Function

    Public Function EvalScalar(toks As List(Of Token), ByRef type As SqlType) As Object
        Dim sql = Rewriter.Expression(s, toks, type)
        Dim r = s.Run("SELECT " & sql, New List(Of SqlType) From {type}, Nothing)
        If type Is Nothing AndAlso r.Columns.Count > 0 Then type = r.Columns(0).Type
        Return If(r.Rows.Count > 0, r.Rows(0)(0), Nothing)
    End Function

    ' ================= simple statements =================

    Public Sub RunStatement(toks As List(Of Token))
        ExecSimple(toks)
    End Sub

    Private Sub ExecSimple(toks As List(Of Token))
        Dim w = toks(0).Text.ToUpperInvariant()
        If w = "INSERT" AndAlso toks.Count > 1 AndAlso toks(1).IsWord("BULK") Then
            Bulk.Prepare(s, toks)
            Return
        End If
        Select Case w
            Case "SELECT" : DoSelect(toks)
            Case "WITH"
                Dim main = MainVerbOfCte(toks)
                If main = "SELECT" Then DoSelect(toks) Else DoDml(toks, main)
            Case "INSERT", "UPDATE", "DELETE" : DoDml(toks, w)
            Case "MERGE" : Merge.Run(s, Me, toks)
            Case "DECLARE" : DoDeclare(toks)
            Case "SET" : DoSet(toks)
            Case "EXEC", "EXECUTE" : DoExec(toks, Nothing)
            ' PRINT sends nothing and leaves the row count as it is in this stub, unlike SQL
            ' Server, which returns the text to the client as an informational message and resets
            ' @@ROWCOUNT to 0.
            Case "PRINT"
            Case "RETURN" : Throw New ReturnSignal()
            Case "BREAK" : Throw New BreakSignal()
            Case "CONTINUE" : Throw New ContinueSignal()
            Case "THROW" : DoThrow(toks)
            Case "RAISERROR" : DoRaiserror(toks)
            Case "BEGIN" : s.BeginTran()
            Case "COMMIT"
                s.CommitOne()
            Case "ROLLBACK"
                Dim name = If(toks.Count > 2, toks(2).Text, If(toks.Count = 2 AndAlso Not toks(1).IsWord("TRAN", "TRANSACTION", "WORK"), toks(1).Text, ""))
                If name <> "" AndAlso s.Savepoints.ContainsKey(name) Then
                    s.RollbackTo(name)
                ElseIf s.TranCount = 0 Then
                    Throw New TsqlError(3903, "The ROLLBACK TRANSACTION request has no corresponding BEGIN TRANSACTION.")
                Else
                    s.RollbackAll(True)
                End If
            Case "SAVE"
                Dim name = toks.Last().Text
                ' With no open transaction, SAVE first begins one in this stub, unlike SQL Server,
                ' which rejects SAVE TRANSACTION outside an active transaction with an error.
                If s.TranCount = 0 Then s.BeginTran()
                s.Savepoints(name) = s.Changes.Count
            Case "USE"
                Dim old = s.Database
                s.UseDatabase(toks(1).Text)
                s.Out.EnvChange(1, s.Database, old)
            Case "CREATE", "ALTER", "DROP", "TRUNCATE" : Ddl.Run(s, Me, toks)
            Case "DISABLE", "ENABLE" : Triggers.SetEnabled(s, toks)
            Case "BACKUP", "RESTORE", "DBCC", "GRANT", "DENY", "REVOKE" : ServerCommands.Run(s, Me, toks)
            ' WAITFOR returns at once in this stub, unlike SQL Server, which blocks until the
            ' delay has passed or the given time is reached.
            Case "WAITFOR"
            Case Else
                Throw New TsqlError(102, $"Incorrect syntax near '{toks(0).Text}'.", 15)
        End Select
    End Sub

    Private Shared Function MainVerbOfCte(toks As List(Of Token)) As String
        Dim depth = 0
        For i = 1 To toks.Count - 1
            If toks(i).IsOp("(") Then depth += 1
            If toks(i).IsOp(")") Then depth -= 1
            If depth = 0 AndAlso toks(i).IsWord("SELECT", "INSERT", "UPDATE", "DELETE", "MERGE") Then Return toks(i).Text.ToUpperInvariant()
        Next
        Return "SELECT"
    End Function

    ''' <summary>Index of the first depth-0 token matching the predicate, from start; -1 when none.</summary>
    Public Shared Function FindTop(t As List(Of Token), start As Integer, pred As Func(Of Token, Boolean)) As Integer
        Dim d = 0
        For i = start To t.Count - 1
            If t(i).IsOp("(") Then d += 1
            If t(i).IsOp(")") Then d -= 1
            If d = 0 AndAlso pred(t(i)) Then Return i
        Next
        Return -1
    End Function

    ' ================= SELECT =================

    Private Sub DoSelect(toks As List(Of Token))
        Dim selIdx = FindTop(toks, 0, Function(x) x.IsWord("SELECT"))
        Dim listStart = selIdx + 1
        If listStart < toks.Count AndAlso toks(listStart).IsWord("DISTINCT", "ALL") Then listStart += 1
        If listStart < toks.Count AndAlso toks(listStart).IsWord("TOP") Then
            listStart += 1
            If toks(listStart).IsOp("(") Then listStart = MatchParen(toks, listStart) + 1 Else listStart += 1
            If listStart < toks.Count AndAlso toks(listStart).IsWord("PERCENT") Then listStart += 1
        End If
        ' SELECT @v = expr, ...
        If listStart + 1 < toks.Count AndAlso toks(listStart).Kind = TokKind.Var AndAlso (toks(listStart + 1).IsOp("=") OrElse toks(listStart + 1).IsOp("+=")) Then
            DoAssignSelect(toks, listStart)
            Return
        End If
        ' SELECT ... INTO target FROM ...
        Dim intoIdx = FindTop(toks, listStart, Function(x) x.IsWord("INTO", "FROM", "UNION"))
        If intoIdx > 0 AndAlso toks(intoIdx).IsWord("INTO") Then
            Dim nameEnd = intoIdx + 1
            While nameEnd + 1 < toks.Count AndAlso toks(nameEnd + 1).IsOp(".")
                nameEnd += 2
            End While
            Dim target = toks(nameEnd).Text
            Dim q As New List(Of Token)(toks)
            q.RemoveRange(intoIdx, nameEnd - intoIdx + 1)
            Dim rw = Rewriter.Query(s, q)
            Dim res = s.Run(rw.Sql, rw.Hints, rw.Names)
            Ddl.CreateTableFromResult(s, target, res)
            InsertRows(target, If(target.StartsWith("#"), "temp", "main"), res.Columns.Select(Function(c) c.Name).ToList(), res.Rows)
            s.RowCount = res.Rows.Count
            s.EmitCount(res.Rows.Count, &HC1)
            Return
        End If
        Dim r = Rewriter.Query(s, toks)
        Dim result = s.Run(r.Sql, r.Hints, r.Names)
        s.RowCount = result.Rows.Count
        Emit(result)
    End Sub

    Public Sub Emit(result As QueryResult)
        If Capture IsNot Nothing Then
            Capture.Add(result)
        Else
            s.EmitRowset(result)
        End If
    End Sub

    Private Sub DoAssignSelect(toks As List(Of Token), listStart As Integer)
        Dim listEnd = FindTop(toks, listStart, Function(x) x.IsWord("FROM", "WHERE", "GROUP", "ORDER", "UNION", "HAVING"))
        If listEnd < 0 Then listEnd = toks.Count
        Dim items = SplitCommas(toks, listStart, listEnd)
        Dim targets As New List(Of Tuple(Of String, String))
        Dim q As New List(Of Token)(toks.Take(listStart))
        ' @v += x and @v = @v + x accumulate over the rows: each row gives its x
        Dim folds As New List(Of Boolean)
        For Each it In items
            targets.Add(Tuple.Create(it(0).Text, it(1).Text))
            If q.Count > listStart Then q.Add(New Token(TokKind.Op, ","))
            Dim fold = it(1).Text = "+=" OrElse (it.Count > 4 AndAlso it(2).Kind = TokKind.Var AndAlso it(2).Text.Equals(it(0).Text, StringComparison.OrdinalIgnoreCase) AndAlso it(3).IsOp("+"))
            folds.Add(fold)
            q.Add(New Token(TokKind.Op, "(")) : q.AddRange(it.Skip(If(fold AndAlso it(1).Text = "=", 4, 2))) : q.Add(New Token(TokKind.Op, ")"))
        Next
        q.AddRange(toks.Skip(listEnd))
        Dim rw = Rewriter.Query(s, q)
        Dim res = s.Run(rw.Sql, rw.Hints, rw.Names)
        For i = 0 To targets.Count - 1
            If folds(i) Then
                For Each row In res.Rows
                    SetVar(targets(i).Item1, SqlFunctions.Add(s.Vars(targets(i).Item1).Value, row(i)))
                Next
            ElseIf res.Rows.Count > 0 Then
                SetVar(targets(i).Item1, res.Rows.Last()(i))
            End If
        Next
        s.RowCount = res.Rows.Count
    End Sub

    Public Sub SetVar(name As String, value As Object)
        Dim v As Variable = Nothing
        If Not s.Vars.TryGetValue(name, v) Then Throw New TsqlError(137, $"Must declare the scalar variable ""{name}"".", 15, 2)
        v.Value = Values.Coerce(value, v.Type)
    End Sub

    ''' <summary>Inserts materialised rows into a table (SELECT INTO, INSERT EXEC, OUTPUT INTO, MERGE sources).</summary>
    Public Sub InsertRows(table As String, schema As String, cols As List(Of String), rows As List(Of Object()))
        If rows.Count = 0 Then Return
        If s.TranCount > 0 Then RowChanges.Ensure(s)
        Dim sql = $"INSERT INTO {Lexer.Quote(schema)}.{Lexer.Quote(table)} ({String.Join(",", cols.Select(Function(c) Lexer.Quote(c)))}) VALUES ({String.Join(",", cols.Select(Function(c, i) "$p" & i.ToString()))})"
        Using cmd = s.Cn.CreateCommand()
            cmd.CommandText = sql
            Dim ps = cols.Select(Function(c, i) cmd.Parameters.Add("$p" & i.ToString(), Microsoft.Data.Sqlite.SqliteType.Text)).ToList()
            cmd.Prepare()
            For Each r In rows
                For i = 0 To cols.Count - 1
                    ps(i).Value = Values.ForSqlite(r(i))
                Next
                Dim mark = s.Changes.Count
                Try
                    cmd.ExecuteNonQuery()
                Catch ex As Microsoft.Data.Sqlite.SqliteException
                    s.Changes.RemoveRange(mark, s.Changes.Count - mark)
                    Throw s.MapError(ex.SqliteErrorCode, ex.Message, sql)
                End Try
            Next
        End Using
    End Sub

    ' ================= INSERT / UPDATE / DELETE =================

    Private Sub DoDml(input As List(Of Token), verb As String)
        If verb = "UPDATE" Then input = RewriteCteUpdate(input)
        If verb = "DELETE" Then input = CteDelete.Rewrite(input)
        Dim rwr As New Rewriter(s)
        Dim toks = CteUpdate.Inline(rwr.Clean(input))
        Dim verbIdx = FindTop(toks, 0, Function(x) x.IsWord(verb))
        ' OUTPUT clause -> RETURNING (and OUTPUT ... INTO target)
        Dim outIdx = FindTop(toks, verbIdx, Function(x) x.IsWord("OUTPUT"))
        Dim outputInto As List(Of Token) = Nothing
        Dim outputCols As List(Of String) = Nothing
        Dim returning As List(Of Token) = Nothing
        Dim oldValues As New List(Of Tuple(Of Integer, String))   ' OUTPUT deleted.col of an UPDATE: (position, column)
        If outIdx > 0 Then
            Dim e = FindTop(toks, outIdx + 1, Function(x) x.IsWord("INTO", "VALUES", "SELECT", "FROM", "WHERE", "DEFAULT", "EXEC", "EXECUTE") OrElse x.IsOp(";"))
            If e < 0 Then e = toks.Count
            returning = New List(Of Token)
            For Each item In SplitCommas(toks, outIdx + 1, e)
                If returning.Count > 0 Then returning.Add(New Token(TokKind.Op, ","))
                Dim it As New List(Of Token)(item)
                If it.Count >= 3 AndAlso verb = "UPDATE" AndAlso it(0).IsWord("DELETED") AndAlso it(1).IsOp(".") Then oldValues.Add(Tuple.Create(returning.Where(Function(x) x.IsOp(",")).Count(), it(2).Text))
                If it.Count >= 3 AndAlso it(0).IsWord("INSERTED", "DELETED") AndAlso it(1).IsOp(".") Then it.RemoveRange(0, 2)
                ' inserted.col inside an expression (ISNULL(inserted.Phone,N'') AS Phone) is the row RETURNING gives
                For i = it.Count - 3 To 0 Step -1
                    If it(i).IsWord("INSERTED") AndAlso it(i + 1).IsOp(".") AndAlso (i = 0 OrElse Not it(i - 1).IsOp(".")) Then it.RemoveRange(i, 2)
                Next
                returning.AddRange(it)
            Next
            Dim cut = e
            If e < toks.Count AndAlso toks(e).IsWord("INTO") Then
                Dim tEnd = e + 1
                While tEnd + 1 < toks.Count AndAlso toks(tEnd + 1).IsOp(".") : tEnd += 2 : End While
                outputInto = toks.GetRange(e + 1, tEnd - e)
                cut = tEnd + 1
                If cut < toks.Count AndAlso toks(cut).IsOp("(") Then
                    Dim c = MatchParen(toks, cut)
                    outputCols = SplitCommas(toks, cut + 1, c).Select(Function(x) x.Last().Text).ToList()
                    cut = c + 1
                End If
            End If
            toks.RemoveRange(outIdx, cut - outIdx)
        End If
        Dim targetParts As List(Of Token) = Nothing
        Dim updated As HashSet(Of String) = Nothing
        If verb = "INSERT" Then
            Dim intoIdx = verbIdx + 1
            targetParts = NameAt(toks, intoIdx + 1)
            ' INSERT ... EXEC
            Dim execIdx = FindTop(toks, intoIdx, Function(x) x.IsWord("EXEC", "EXECUTE"))
            If execIdx > 0 Then
                DoInsertExec(toks, intoIdx, execIdx)
                Return
            End If
        ElseIf verb = "UPDATE" Then
            toks = AssignUpdateVariables(toks, verbIdx)
            If toks.Count = 0 Then s.EmitCount(0, CurCmd(verb)) : Return
            updated = Triggers.SetColumns(toks, verbIdx)
            toks = RewriteUpdate(toks, verbIdx)
        ElseIf verb = "DELETE" Then
            toks = RewriteDelete(toks, verbIdx)
        End If
        If returning IsNot Nothing Then
            toks.Add(New Token(TokKind.Ident, "RETURNING"))
            toks.AddRange(returning)
            If oldValues.Count > 0 Then toks.AddRange({New Token(TokKind.Op, ","), New Token(TokKind.Ident, "rowid")})
        End If
        Dim rw = Rewriter.Query(s, toks)
        Dim hints As List(Of SqlType) = Nothing, names As List(Of String) = Nothing
        Dim target As TableInfo = Nothing
        If verb = "INSERT" Then target = rwr.LookupTable(targetParts)
        If returning IsNot Nothing Then
            Dim tparts = If(targetParts, TargetOf(toks, verbIdx, verb))
            Dim ti = If(tparts Is Nothing, Nothing, rwr.LookupTable(tparts))
            hints = New List(Of SqlType) : names = New List(Of String)
            For Each item In SplitCommas(returning, 0, returning.Count)
                Dim nm = item.Last().Text
                If item.Count >= 2 AndAlso item(item.Count - 2).IsWord("AS") Then nm = item.Last().Text
                Dim col = If(ti Is Nothing, Nothing, ti.Column(If(item.Count >= 2 AndAlso item(item.Count - 2).IsWord("AS"), item(0).Text, item.Last().Text)))
                If item.Count = 1 AndAlso item(0).IsOp("*") AndAlso ti IsNot Nothing Then
                    For Each c In ti.Columns : hints.Add(c.Type) : names.Add(c.Name) : Next
                    Continue For
                End If
                hints.Add(If(col Is Nothing, Nothing, col.Type))
                names.Add(nm)
            Next
        End If
        ' the program's triggers on the target, and the statement's changed rows they (or OUTPUT deleted.*) need
        Dim targetOrNone = If(targetParts, TargetOf(toks, verbIdx, verb))
        Dim tgt = If(targetOrNone.Count = 0, Nothing, rwr.LookupTable(targetOrNone))
        Dim trigs = If(tgt IsNot Nothing AndAlso tgt.Schema = "main" AndAlso Not tgt.IsView, Triggers.Pending(s, verb, tgt.Name), New List(Of Tuple(Of String, String)))
        Dim cap = If(trigs.Count > 0 OrElse oldValues.Count > 0, RowChanges.BeginCapture(s), Nothing)
        Dim res As QueryResult, count As Integer, inTriggers = False
        Try
            res = s.Run(rw.Sql, hints, names)
            count = If(returning IsNot Nothing, res.Rows.Count, res.Changes)
            s.RowCount = count
            If verb = "INSERT" AndAlso target IsNot Nothing AndAlso count > 0 AndAlso target.Identity IsNot Nothing Then
                Dim rowid = s.Run("SELECT last_insert_rowid()", Nothing, Nothing).Rows(0)(0)
                If target.IdentityRowid Then
                    s.LastIdentity = rowid
                Else
                    Dim schemaQ = Lexer.Quote(target.Schema)
                    s.LastIdentity = s.Run($"SELECT {Lexer.Quote(target.Identity.Name)} FROM {schemaQ}.{Lexer.Quote(target.Name)} WHERE rowid = {Convert.ToString(rowid)}", Nothing, Nothing).Rows.FirstOrDefault()?(0)
                End If
            End If
            If cap IsNot Nothing Then cap.EndMark = s.Changes.Count
            If oldValues.Count > 0 Then
                Dim before = cap.Rows(s, tgt.Name, "U"c).GroupBy(Function(c) Convert.ToString(c.NewRowid)).ToDictionary(Function(g) g.Key, Function(g) g.First())
                For Each r In res.Rows
                    Dim c As RowChange = Nothing
                    If before.TryGetValue(Convert.ToString(r.Last()), c) Then oldValues.ForEach(Sub(o) r(o.Item1) = c.OldValue(o.Item2))
                Next
                res.Rows = res.Rows.Select(Function(r) r.Take(r.Length - 1).ToArray()).ToList()
                res.Columns.RemoveAt(res.Columns.Count - 1)
            End If
            inTriggers = True
            Triggers.Fire(s, Me, trigs, cap, verb, tgt?.Name, updated, count)
            RowChanges.EndCapture(s, cap)
        Catch ex As TsqlError When cap IsNot Nothing
            ' a failed statement changed nothing; an error in a trigger undoes the whole transaction
            If s.TranCount > 0 AndAlso (cap.Implicit OrElse inTriggers) Then s.RollbackAll(True)
            Throw
        End Try
        If returning IsNot Nothing Then
            If outputInto IsNot Nothing Then
                Dim tname = outputInto.Last()
                Dim schema = "main", table = tname.Text
                If tname.Kind = TokKind.Var Then
                    table = s.Vars(tname.Text).TableName : schema = "temp"
                ElseIf table.StartsWith("#") Then
                    schema = "temp"
                End If
                Dim cols = If(outputCols, Catalog.GetTable(s.Cn, s.DbPath, table, schema).Columns.Select(Function(c) c.Name).Take(res.Columns.Count).ToList())
                InsertRows(table, schema, cols, res.Rows)
                s.EmitCount(count, CurCmd(verb))
            Else
                Emit(res)
            End If
        Else
            s.EmitCount(count, CurCmd(verb))
        End If
    End Sub

    Private Shared Function CurCmd(verb As String) As Integer
        Select Case verb
            Case "INSERT" : Return &HC3
            Case "UPDATE" : Return &HC5
            Case "DELETE" : Return &HC4
        End Select
        Return &HC1
    End Function

    Private Shared Function NameAt(t As List(Of Token), i As Integer) As List(Of Token)
        Dim parts As New List(Of Token)
        If i >= t.Count Then Return parts
        If t(i).Kind = TokKind.Var Then parts.Add(t(i)) : Return parts
        While i < t.Count AndAlso t(i).IsName
            parts.Add(t(i))
            If i + 1 < t.Count AndAlso t(i + 1).IsOp(".") Then
                i += 2
                If i < t.Count AndAlso t(i).IsOp(".") Then i += 1
            Else
                Exit While
            End If
        End While
        Return parts
    End Function

    Public Shared Function TargetOf(t As List(Of Token), verbIdx As Integer, verb As String) As List(Of Token)
        Dim i = verbIdx + 1
        If verb = "DELETE" AndAlso i < t.Count AndAlso t(i).IsWord("FROM") Then i += 1
        Return NameAt(t, i)
    End Function

    ''' <summary>Finds "table [AS] alias" for an alias (or table name) inside a FROM region; returns (start, end, table parts).</summary>
    Private Shared Function FindTableRef(t As List(Of Token), fromIdx As Integer, fromEnd As Integer, aliasName As String) As Tuple(Of Integer, Integer, List(Of Token))
        Dim d = 0
        For i = fromIdx + 1 To fromEnd - 1
            If t(i).IsOp("(") Then d += 1
            If t(i).IsOp(")") Then d -= 1
            If d <> 0 Then Continue For
            Dim prev = t(i - 1)
            If Not (prev.IsWord("FROM", "JOIN") OrElse prev.IsOp(",")) Then Continue For
            Dim parts = NameAt(t, i)
            If parts.Count = 0 Then Continue For
            Dim j = i + parts.Count * 2 - 1
            Dim k = j
            If k < fromEnd AndAlso t(k).IsWord("AS") Then k += 1
            If k < fromEnd AndAlso t(k).IsName AndAlso Not ExprParser.Reserved.Contains(t(k).Text) OrElse (k < fromEnd AndAlso t(k).Kind = TokKind.QIdent) Then
                If t(k).Text.Equals(aliasName, StringComparison.OrdinalIgnoreCase) Then Return Tuple.Create(i, k, parts)
            ElseIf parts.Last().Text.Equals(aliasName, StringComparison.OrdinalIgnoreCase) Then
                Return Tuple.Create(i, j - 1, parts)
            End If
        Next
        Return Nothing
    End Function

    Private Function RewriteUpdate(t As List(Of Token), verbIdx As Integer) As List(Of Token)
        Dim i = verbIdx + 1
        Dim topToks As List(Of Token) = Nothing
        If i < t.Count AndAlso t(i).IsWord("TOP") Then
            Dim e = If(t(i + 1).IsOp("("), MatchParen(t, i + 1), i + 1)
            topToks = t.GetRange(i + 1, e - i)
            t.RemoveRange(i, e - i + 1)
        End If
        Dim target = NameAt(t, i)
        Dim setIdx = FindTop(t, i, Function(x) x.IsWord("SET"))
        Dim fromIdx = FindTop(t, setIdx, Function(x) x.IsWord("FROM"))
        Dim whereIdx = FindTop(t, setIdx, Function(x) x.IsWord("WHERE"))
        Dim endIdx = FindTop(t, setIdx, Function(x) x.IsWord("RETURNING") OrElse x.IsOp(";"))
        If endIdx < 0 Then endIdx = t.Count
        If fromIdx > 0 AndAlso target.Count = 1 Then
            Dim fromEnd = If(whereIdx > 0, whereIdx, endIdx)
            Dim ref = FindTableRef(t, fromIdx, fromEnd, target(0).Text)
            Dim direct = If(ref Is Nothing, Nothing, UpdateWithoutSelfJoin(t, verbIdx, setIdx, fromIdx, fromEnd, whereIdx, endIdx, ref, target(0).Text))
            If direct IsNot Nothing Then
                t = direct
            ElseIf ref IsNot Nothing Then
                Dim aliasName = target(0).Text
                Dim res As New List(Of Token)(t.Take(verbIdx + 1))
                res.AddRange(ref.Item3.SelectMany(Function(p, k) If(k = 0, {p}, {New Token(TokKind.Op, "."), p})))
                res.Add(New Token(TokKind.Ident, "AS")) : res.Add(New Token(TokKind.QIdent, aliasName))
                res.AddRange(t.GetRange(setIdx, fromIdx - setIdx))
                res.Add(t(fromIdx))
                Dim inner = "__t"
                For x = fromIdx + 1 To fromEnd - 1
                    If x >= ref.Item1 AndAlso x <= ref.Item2 Then
                        If x = ref.Item1 Then
                            res.AddRange(ref.Item3.SelectMany(Function(p, k) If(k = 0, {p}, {New Token(TokKind.Op, "."), p})))
                            res.Add(New Token(TokKind.Ident, inner))
                        End If
                        Continue For
                    End If
                    Dim tk = t(x)
                    If tk.IsName AndAlso tk.Text.Equals(aliasName, StringComparison.OrdinalIgnoreCase) AndAlso x + 1 < fromEnd AndAlso t(x + 1).IsOp(".") Then
                        res.Add(New Token(TokKind.Ident, inner))
                    Else
                        res.Add(tk)
                    End If
                Next
                res.Add(New Token(TokKind.Ident, "WHERE"))
                res.Add(New Token(TokKind.QIdent, aliasName)) : res.Add(New Token(TokKind.Op, ".")) : res.Add(New Token(TokKind.Ident, "rowid"))
                res.Add(New Token(TokKind.Op, "=")) : res.Add(New Token(TokKind.Ident, inner)) : res.Add(New Token(TokKind.Op, ".")) : res.Add(New Token(TokKind.Ident, "rowid"))
                If whereIdx > 0 Then
                    res.Add(New Token(TokKind.Ident, "AND")) : res.Add(New Token(TokKind.Op, "("))
                    res.AddRange(t.GetRange(whereIdx + 1, endIdx - whereIdx - 1))
                    res.Add(New Token(TokKind.Op, ")"))
                End If
                res.AddRange(t.Skip(endIdx))
                t = res
            End If
        End If
        If topToks IsNot Nothing Then t = LimitByRowid(t, verbIdx, target, topToks)
        Return t
    End Function

    ''' <summary>
    ''' UPDATE alias ... FROM T alias [INNER] JOIN ...: SQLite's UPDATE ... FROM joins the target
    ''' implicitly, so T leaves the FROM list and its join condition moves to WHERE. Returns Nothing
    ''' for shapes this cannot express (the target followed by an outer join).
    ''' </summary>
    Private Shared Function UpdateWithoutSelfJoin(t As List(Of Token), verbIdx As Integer, setIdx As Integer, fromIdx As Integer, fromEnd As Integer, whereIdx As Integer, endIdx As Integer, ref As Tuple(Of Integer, Integer, List(Of Token)), aliasName As String) As List(Of Token)
        Dim isJoinWord = Function(x As Token) x.IsWord("JOIN", "INNER", "LEFT", "RIGHT", "FULL", "CROSS")
        Dim joinCond As New List(Of Token)
        Dim fromToks As New List(Of Token)
        Dim refStart = ref.Item1, refEnd = ref.Item2
        If refStart = fromIdx + 1 Then
            Dim k = refEnd + 1
            If k >= fromEnd Then
                ' only the target: no FROM at all
            ElseIf t(k).IsOp(",") Then
                fromToks.AddRange(t.GetRange(k + 1, fromEnd - k - 1))
            ElseIf t(k).IsWord("JOIN") OrElse (t(k).IsWord("INNER") AndAlso t(k + 1).IsWord("JOIN")) Then
                If t(k).IsWord("INNER") Then k += 1
                Dim onIdx = FindTop(t, k + 1, Function(x) x.IsWord("ON"))
                If onIdx < 0 OrElse onIdx >= fromEnd Then Return Nothing
                Dim condEnd = FindTop(t, onIdx + 1, Function(x) isJoinWord(x) OrElse x.IsWord("WHERE"))
                If condEnd < 0 OrElse condEnd > fromEnd Then condEnd = fromEnd
                fromToks.AddRange(t.GetRange(k + 1, onIdx - k - 1))
                joinCond.AddRange(t.GetRange(onIdx + 1, condEnd - onIdx - 1))
                fromToks.AddRange(t.GetRange(condEnd, fromEnd - condEnd))
            Else
                Return Nothing
            End If
        Else
            Dim j = refStart - 1
            If t(j).IsOp(",") Then
                fromToks.AddRange(t.GetRange(fromIdx + 1, j - fromIdx - 1))
                fromToks.AddRange(t.GetRange(refEnd + 1, fromEnd - refEnd - 1))
            ElseIf t(j).IsWord("JOIN") Then
                Dim joinStart = j
                While joinStart - 1 > fromIdx AndAlso t(joinStart - 1).IsWord("INNER", "LEFT", "OUTER", "RIGHT")
                    joinStart -= 1
                End While
                Dim onIdx = refEnd + 1
                If onIdx >= fromEnd OrElse Not t(onIdx).IsWord("ON") Then Return Nothing
                Dim condEnd = FindTop(t, onIdx + 1, Function(x) isJoinWord(x) OrElse x.IsWord("WHERE"))
                If condEnd < 0 OrElse condEnd > fromEnd Then condEnd = fromEnd
                joinCond.AddRange(t.GetRange(onIdx + 1, condEnd - onIdx - 1))
                fromToks.AddRange(t.GetRange(fromIdx + 1, joinStart - fromIdx - 1))
                fromToks.AddRange(t.GetRange(condEnd, fromEnd - condEnd))
            Else
                Return Nothing
            End If
        End If
        Dim targetConds As New List(Of List(Of Token))
        UpdateJoinTarget.MoveTargetConditions(fromToks, aliasName, targetConds)
        Dim res As New List(Of Token)(t.Take(verbIdx + 1))
        res.AddRange(ref.Item3.SelectMany(Function(p, k) If(k = 0, {p}, {New Token(TokKind.Op, "."), p})))
        res.Add(New Token(TokKind.Ident, "AS")) : res.Add(New Token(TokKind.QIdent, aliasName))
        res.AddRange(t.GetRange(setIdx, fromIdx - setIdx))
        If fromToks.Count > 0 Then res.Add(New Token(TokKind.Ident, "FROM")) : res.AddRange(fromToks)
        Dim conds As New List(Of List(Of Token))
        If joinCond.Count > 0 Then conds.Add(joinCond)
        If whereIdx > 0 Then conds.Add(t.GetRange(whereIdx + 1, endIdx - whereIdx - 1))
        conds.AddRange(targetConds)
        For c = 0 To conds.Count - 1
            res.Add(New Token(TokKind.Ident, If(c = 0, "WHERE", "AND")))
            res.Add(New Token(TokKind.Op, "(")) : res.AddRange(conds(c)) : res.Add(New Token(TokKind.Op, ")"))
        Next
        res.AddRange(t.Skip(endIdx))
        Return res
    End Function

    ''' <summary>UPDATE/DELETE TOP (n): restrict to the first n matching rowids.</summary>
    Private Shared Function LimitByRowid(t As List(Of Token), verbIdx As Integer, target As List(Of Token), topToks As List(Of Token)) As List(Of Token)
        Dim whereIdx = FindTop(t, verbIdx, Function(x) x.IsWord("WHERE"))
        Dim endIdx = FindTop(t, verbIdx, Function(x) x.IsWord("RETURNING") OrElse x.IsOp(";"))
        If endIdx < 0 Then endIdx = t.Count
        Dim cond = If(whereIdx > 0, t.GetRange(whereIdx + 1, endIdx - whereIdx - 1), New List(Of Token))
        Dim res As New List(Of Token)(t.Take(If(whereIdx > 0, whereIdx, endIdx)))
        ' a rewritten UPDATE table AS alias SET ... [FROM others]: the first n rows of the same join
        Dim setIdx = If(t(verbIdx).IsWord("UPDATE"), FindTop(t, verbIdx, Function(x) x.IsWord("SET")), -1)
        Dim source = If(setIdx > 0, t.GetRange(verbIdx + 1, setIdx - verbIdx - 1), target.SelectMany(Function(p, k) If(k = 0, {p}, {New Token(TokKind.Op, "."), p})).ToList())
        Dim rowid = Tokenize(If(source.Count > 1 AndAlso source(source.Count - 2).IsWord("AS"), Render(source.Last()) & ".rowid", "rowid"))
        Dim fromIdx = If(setIdx > 0, FindTop(t, setIdx, Function(x) x.IsWord("FROM")), -1)
        res.Add(New Token(TokKind.Ident, "WHERE"))
        If fromIdx > 0 AndAlso fromIdx < res.Count Then
            source.Add(New Token(TokKind.Op, ",")) : source.AddRange(t.GetRange(fromIdx + 1, res.Count - 1 - fromIdx - 1))
            If cond.Count > 0 Then res.Add(New Token(TokKind.Op, "(")) : res.AddRange(cond) : res.AddRange(Tokenize(") AND"))
        End If
        res.AddRange(rowid) : res.AddRange(Tokenize("IN (SELECT")) : res.AddRange(rowid) : res.Add(New Token(TokKind.Ident, "FROM"))
        res.AddRange(source)
        If cond.Count > 0 Then res.Add(New Token(TokKind.Ident, "WHERE")) : res.AddRange(cond)
        res.Add(New Token(TokKind.Ident, "LIMIT")) : res.AddRange(topToks) : res.Add(New Token(TokKind.Op, ")"))
        res.AddRange(t.Skip(endIdx))
        Return res
    End Function

    Private Function RewriteDelete(t As List(Of Token), verbIdx As Integer) As List(Of Token)
        Dim i = verbIdx + 1
        Dim topToks As List(Of Token) = Nothing
        If i < t.Count AndAlso t(i).IsWord("TOP") Then
            Dim e = If(t(i + 1).IsOp("("), MatchParen(t, i + 1), i + 1)
            topToks = t.GetRange(i + 1, e - i)
            t.RemoveRange(i, e - i + 1)
        End If
        If i < t.Count AndAlso t(i).IsWord("FROM") Then i += 1
        Dim target = NameAt(t, i)
        Dim afterTarget = i + Math.Max(1, target.Count * 2 - 1)
        Dim fromIdx = If(afterTarget < t.Count AndAlso t(afterTarget).IsWord("FROM"), afterTarget, -1)
        If fromIdx > 0 Then
            Dim whereIdx = FindTop(t, fromIdx, Function(x) x.IsWord("WHERE"))
            Dim endIdx = FindTop(t, fromIdx, Function(x) x.IsWord("RETURNING") OrElse x.IsOp(";"))
            If endIdx < 0 Then endIdx = t.Count
            Dim fromEnd = If(whereIdx > 0, whereIdx, endIdx)
            Dim ref = FindTableRef(t, fromIdx, fromEnd, target.Last().Text)
            Dim tableParts = If(ref Is Nothing, target, ref.Item3)
            Dim res As New List(Of Token)(t.Take(verbIdx + 1))
            res.Add(New Token(TokKind.Ident, "FROM"))
            res.AddRange(tableParts.SelectMany(Function(p, k) If(k = 0, {p}, {New Token(TokKind.Op, "."), p})))
            res.AddRange(Tokenize("WHERE rowid IN (SELECT"))
            res.Add(New Token(TokKind.QIdent, target.Last().Text)) : res.Add(New Token(TokKind.Op, ".")) : res.Add(New Token(TokKind.Ident, "rowid"))
            res.AddRange(t.GetRange(fromIdx, endIdx - fromIdx))
            If topToks IsNot Nothing Then res.Add(New Token(TokKind.Ident, "LIMIT")) : res.AddRange(topToks) : topToks = Nothing
            res.Add(New Token(TokKind.Op, ")"))
            res.AddRange(t.Skip(endIdx))
            t = res
        End If
        If topToks IsNot Nothing Then t = LimitByRowid(t, verbIdx, target, topToks)
        Return t
    End Function

    Private Sub DoInsertExec(toks As List(Of Token), intoIdx As Integer, execIdx As Integer)
        Dim parts = NameAt(toks, intoIdx + 1)
        Dim afterName = intoIdx + 1 + parts.Count * 2 - 1
        Dim cols As List(Of String) = Nothing
        If afterName < toks.Count AndAlso toks(afterName).IsOp("(") Then
            Dim c = MatchParen(toks, afterName)
            cols = SplitCommas(toks, afterName + 1, c).Select(Function(x) x.Last().Text).ToList()
        End If
        Dim saved = Capture
        Capture = New List(Of QueryResult)
        Dim results As List(Of QueryResult)
        Try
            DoExec(toks.Skip(execIdx).ToList(), Nothing)
            results = Capture
        Finally
            Capture = saved
        End Try
        Dim table = parts.Last().Text, schema = "main"
        If parts.Last().Kind = TokKind.Var Then table = s.Vars(table).TableName : schema = "temp"
        If table.StartsWith("#") Then schema = "temp"
        Dim total = 0
        For Each r In results
            Dim c = If(cols, Catalog.GetTable(s.Cn, s.DbPath, table, schema).Columns.Where(Function(x) Not x.IsIdentity).Select(Function(x) x.Name).Take(r.Columns.Count).ToList())
            InsertRows(table, schema, c, r.Rows)
            total += r.Rows.Count
        Next
        s.RowCount = total
        s.EmitCount(total, &HC3)
    End Sub

    ' ================= DECLARE / SET =================

    Private Sub DoDeclare(toks As List(Of Token))
        For Each item In SplitCommas(toks, 1, toks.Count)
            If item.Count = 0 Then Continue For
            Dim name = item(0).Text
            Dim i = 1
            If i < item.Count AndAlso item(i).IsWord("AS") Then i += 1
            ' DECLARE ... CURSOR always fails with error 50000 here, unlike SQL Server, which
            ' supports cursor variables.
            If i < item.Count AndAlso item(i).IsWord("CURSOR") Then Throw New TsqlError(50000, "Cursors are not supported by the SQL Server stand-in.")
            If i < item.Count AndAlso item(i).IsWord("TABLE") Then
                tableVarCounter += 1
                Dim tname = name & "~" & tableVarCounter.ToString()
                Ddl.CreateTable(s, New List(Of Token) From {New Token(TokKind.QIdent, tname)}, item.Skip(i + 1).ToList(), True)
                s.Vars(name) = New Variable With {.TableName = tname}
                Continue For
            End If
            Dim typeEnd = i + 1
            If typeEnd < item.Count AndAlso item(typeEnd).IsOp("(") Then typeEnd = MatchParen(item, typeEnd) + 1
            Dim type = SqlType.Parse(String.Join("", item.Skip(i).Take(typeEnd - i).Select(Function(x) x.Text)))
            If type Is Nothing Then Throw New TsqlError(2715, $"Column, parameter, or variable #1: Cannot find data type {item(i).Text}.")
            Dim v As New Variable With {.Type = type}
            s.Vars(name) = v
            If typeEnd < item.Count AndAlso item(typeEnd).IsOp("=") Then
                Dim t As SqlType = Nothing
                v.Value = Values.Coerce(EvalScalar(item.Skip(typeEnd + 1).ToList(), t), type)
            End If
        Next
    End Sub

    Private Sub DoSet(toks As List(Of Token))
        If toks.Count >= 3 AndAlso toks(1).Kind = TokKind.Var Then
            Dim name = toks(1).Text
            Dim op = toks(2).Text
            Dim expr = toks.Skip(3).ToList()
            If op.Length = 2 Then
                Dim v As Variable = Nothing
                If Not s.Vars.TryGetValue(name, v) Then Throw New TsqlError(137, $"Must declare the scalar variable ""{name}"".", 15, 2)
                Dim e As New List(Of Token) From {toks(1), New Token(TokKind.Op, op.Substring(0, 1)), New Token(TokKind.Op, "(")}
                e.AddRange(expr) : e.Add(New Token(TokKind.Op, ")"))
                expr = e
            End If
            Dim t As SqlType = Nothing
            SetVar(name, EvalScalar(expr, t))
            s.RowCount = 1
            Return
        End If
        Dim opt = toks(1).Text.ToUpperInvariant()
        Dim onOff = toks.Last().IsWord("ON")
        ' Only NOCOUNT, XACT_ABORT and FMTONLY take effect here; any other SET option, such as
        ' ANSI_NULLS or IDENTITY_INSERT, is silently ignored, unlike SQL Server, which applies it.
        Select Case opt
            Case "NOCOUNT" : s.NoCount = onOff
            Case "XACT_ABORT" : s.XactAbort = onOff
            Case "FMTONLY" : s.FmtOnly = onOff
        End Select
    End Sub

    ' ================= EXEC =================

    ''' <summary>EXEC forms: EXEC(string), EXEC [@r =] proc args. Returns the procedure's return status.</summary>
    Public Function DoExec(toks As List(Of Token), callerVars As Dictionary(Of String, Variable)) As Integer
        Dim i = 1
        If i < toks.Count AndAlso toks(i).IsOp("(") Then
            Dim close = MatchParen(toks, i)
            Dim t As SqlType = Nothing
            Dim text = Convert.ToString(EvalScalar(toks.GetRange(i + 1, close - i - 1), t))
            RunNested(text, New Dictionary(Of String, Variable)(StringComparer.OrdinalIgnoreCase))
            Return 0
        End If
        Dim statusVar As String = Nothing
        If i + 1 < toks.Count AndAlso toks(i).Kind = TokKind.Var AndAlso toks(i + 1).IsOp("=") Then
            statusVar = toks(i).Text : i += 2
        End If
        While i < toks.Count AndAlso toks(i).IsOp(".")
            i += 1
        End While
        Dim parts = NameAt(toks, i)
        If parts.Count = 0 Then Throw New TsqlError(102, "Incorrect syntax near 'EXEC'.", 15)
        Dim procName = parts.Last().Text
        ' Each part and the dots after it ("tempdb..sp_tablecollations_100" has two).
        For Each part In parts
            i += 1
            While i < toks.Count AndAlso toks(i).IsOp(".")
                i += 1
            End While
        Next
        ' arguments: [@name =] value [OUTPUT]
        Dim args As New List(Of Tuple(Of String, List(Of Token), Boolean))
        For Each a In SplitCommas(toks, i, toks.Count)
            If a.Count = 0 Then Continue For
            Dim isOut = a.Last().IsWord("OUTPUT", "OUT")
            If isOut Then a = a.Take(a.Count - 1).ToList()
            If a.Count >= 2 AndAlso a(0).Kind = TokKind.Var AndAlso a(1).IsOp("=") Then
                args.Add(Tuple.Create(a(0).Text, a.Skip(2).ToList(), isOut))
            Else
                args.Add(Tuple.Create(CStr(Nothing), a, isOut))
            End If
        Next
        Dim status = 0
        Dim lower = procName.ToLowerInvariant()
        If lower = "sp_executesql" Then
            If args.Count = 0 Then Return 0
            Dim t As SqlType = Nothing
            Dim text = Convert.ToString(EvalScalar(args(0).Item2, t))
            Dim vars As New Dictionary(Of String, Variable)(StringComparer.OrdinalIgnoreCase)
            Dim declared As New List(Of String)
            If args.Count > 1 Then
                Dim decl = Convert.ToString(EvalScalar(args(1).Item2, t))
                For Each d In SplitCommas(Tokenize(decl), 0, Tokenize(decl).Count)
                    If d.Count < 2 Then Continue For
                    Dim typeToks = d.Skip(1).Where(Function(x) Not x.IsWord("OUTPUT", "OUT", "AS")).ToList()
                    Dim eq = typeToks.FindIndex(Function(x) x.IsOp("="))
                    If eq >= 0 Then typeToks = typeToks.Take(eq).ToList()
                    vars(d(0).Text) = New Variable With {.Type = SqlType.Parse(String.Join("", typeToks.Select(Function(x) x.Text)))}
                    declared.Add(d(0).Text)
                Next
            End If
            For k = 2 To args.Count - 1
                Dim pname = If(args(k).Item1, If(k - 2 < declared.Count, declared(k - 2), Nothing))
                ' An argument that names no declared parameter, or a positional argument beyond
                ' the declared list, is skipped silently in this stub, unlike SQL Server, which
                ' raises an error for it.
                If pname Is Nothing OrElse Not vars.ContainsKey(pname) Then Continue For
                vars(pname).Value = Values.Coerce(EvalScalar(args(k).Item2, t), vars(pname).Type)
            Next
            RunNested(text, vars)
            For k = 2 To args.Count - 1
                If Not args(k).Item3 Then Continue For
                Dim pname = If(args(k).Item1, If(k - 2 < declared.Count, declared(k - 2), Nothing))
                If pname IsNot Nothing AndAlso vars.ContainsKey(pname) AndAlso args(k).Item2.Count = 1 AndAlso args(k).Item2(0).Kind = TokKind.Var Then
                    SetVar(args(k).Item2(0).Text, vars(pname).Value)
                End If
            Next
        Else
            status = ServerCommands.RunProcedure(s, Me, procName, parts, args)
        End If
        If statusVar IsNot Nothing Then SetVar(statusVar, CLng(status))
        Return status
    End Function

    ''' <summary>RPC with CommandType.StoredProcedure.</summary>
    Public Function RunProcedureRpc(procName As String, vars As Dictionary(Of String, Variable)) As Boolean
        Try
            Dim saved = s.Vars
            s.Vars = vars
            Try
                Dim toks = Tokenize("EXEC " & procName & " " & String.Join(", ", vars.Keys.Select(Function(k) k & " = " & k & " OUTPUT")))
                DoExec(toks, vars)
            Finally
                s.Vars = saved
            End Try
            Return True
        Catch ex As TsqlError
            s.WriteError(ex)
            Return False
        End Try
    End Function

    ''' <summary>Runs a stored procedure body with its parameters bound from EXEC arguments.</summary>
    Public Function RunStoredProcedure(definition As String, args As List(Of Tuple(Of String, List(Of Token), Boolean))) As Integer
        Dim toks = Tokenize(definition)
        Dim asIdx = FindTop(toks, 2, Function(x) x.IsWord("AS"))
        Dim header = toks.GetRange(3, asIdx - 3)
        If header.Count > 0 AndAlso header(0).IsOp("(") AndAlso header.Last().IsOp(")") Then header = header.Skip(1).Take(header.Count - 2).ToList()
        Dim vars As New Dictionary(Of String, Variable)(StringComparer.OrdinalIgnoreCase)
        Dim order As New List(Of String)
        For Each p In SplitCommas(header, 0, header.Count)
            If p.Count < 2 Then Continue For
            Dim eq = p.FindIndex(Function(x) x.IsOp("="))
            Dim typeToks = p.Skip(1).Take(If(eq > 0, eq - 1, p.Count - 1)).Where(Function(x) Not x.IsWord("OUTPUT", "OUT", "AS", "READONLY")).ToList()
            Dim v As New Variable With {.Type = SqlType.Parse(String.Join("", typeToks.Select(Function(x) x.Text)))}
            If eq > 0 Then
                Dim t As SqlType = Nothing
                v.Value = Values.Coerce(EvalScalar(p.Skip(eq + 1).Where(Function(x) Not x.IsWord("OUTPUT", "OUT")).ToList(), t), v.Type)
            End If
            vars(p(0).Text) = v : order.Add(p(0).Text)
        Next
        For k = 0 To args.Count - 1
            Dim name = If(args(k).Item1, If(k < order.Count, order(k), Nothing))
            ' Extra or unknown arguments are skipped silently, and a parameter without a default
            ' that gets no argument stays NULL in this stub, unlike SQL Server, which raises an
            ' error for each of these cases.
            If name Is Nothing OrElse Not vars.ContainsKey(name) Then Continue For
            Dim t As SqlType = Nothing
            vars(name).Value = Values.Coerce(EvalScalar(args(k).Item2, t), vars(name).Type)
        Next
        Dim body = Lexer.TsqlText(toks.Skip(asIdx + 1))
        RunNested(body, vars)
        For k = 0 To args.Count - 1
            Dim name = If(args(k).Item1, If(k < order.Count, order(k), Nothing))
            If args(k).Item3 AndAlso name IsNot Nothing AndAlso args(k).Item2.Count = 1 AndAlso args(k).Item2(0).Kind = TokKind.Var Then
                SetVar(args(k).Item2(0).Text, vars(name).Value)
            End If
        Next
        ' The status is always 0 here because RETURN's value is discarded, unlike SQL Server,
        ' where RETURN n gives n as the procedure's return status.
        Return 0
    End Function

    ' ================= errors =================

    Private Sub DoThrow(toks As List(Of Token))
        If toks.Count = 1 Then
            If s.CatchError IsNot Nothing Then Throw s.CatchError
            Throw New TsqlError(10704, "To rethrow an error, a THROW statement must be used inside a CATCH block.")
        End If
        Dim parts = SplitCommas(toks, 1, toks.Count)
        Dim t As SqlType = Nothing
        Dim num = CInt(Values.ToLong(EvalScalar(parts(0), t)))
        Dim msg = Convert.ToString(EvalScalar(parts(1), t))
        ' State defaults to 1 when the third argument is absent in this stub, unlike SQL Server,
        ' whose THROW syntax requires the error number, message and state together.
        Dim state = If(parts.Count > 2, CInt(Values.ToLong(EvalScalar(parts(2), t))), 1)
        Throw New TsqlError(num, msg, 16, state)
    End Sub

    Private Sub DoRaiserror(toks As List(Of Token))
        Dim open = If(toks.Count > 1 AndAlso toks(1).IsOp("("), 1, -1)
        Dim close = MatchParen(toks, If(open < 0, 1, open))
        Dim parts = SplitCommas(toks, If(open < 0, 1, open + 1), If(open < 0, toks.Count, close))
        Dim t As SqlType = Nothing
        Dim first = EvalScalar(parts(0), t)
        Dim sev = If(parts.Count > 1, CInt(Values.ToLong(EvalScalar(parts(1), t))), 16)
        Dim state = If(parts.Count > 2, CInt(Values.ToLong(EvalScalar(parts(2), t))), 1)
        Dim number = 50000
        Dim msg As String
        If TypeOf first Is Long Then
            ' A numeric first argument yields the text "Error n" in this stub, unlike SQL Server,
            ' which takes the message text for that number from sys.messages.
            number = CInt(CLng(first)) : msg = $"Error {number}"
        Else
            msg = Convert.ToString(first)
            Dim args As New List(Of Object)
            For k = 3 To parts.Count - 1
                args.Add(EvalScalar(parts(k), t))
            Next
            msg = FormatMessage(msg, args)
        End If
        If sev <= 10 Then
            s.WriteInfo(msg)
            Return
        End If
        ' Severities above 16 are lowered to 16 in this stub, unlike SQL Server, which reports the
        ' severity as given and ends the connection for severity 20 and above.
        Throw New TsqlError(number, msg, Math.Min(sev, 16), state)
    End Sub

    Private Shared Function FormatMessage(fmt As String, args As List(Of Object)) As String
        Dim sb As New StringBuilder()
        Dim k = 0
        Dim i = 0
        While i < fmt.Length
            If fmt(i) = "%"c AndAlso i + 1 < fmt.Length Then
                Dim j = i + 1
                ' Flags, width and precision are read past but never applied, so %5d or %.3s print
                ' the bare value in this stub, unlike SQL Server, which pads or truncates by them.
                While j < fmt.Length AndAlso "-+ #0123456789.lhI".Contains(fmt(j)) : j += 1 : End While
                If j < fmt.Length AndAlso "sdiuxXoS".Contains(fmt(j)) Then
                    sb.Append(If(k < args.Count, Values.ToText(If(args(k), "(null)")), ""))
                    k += 1 : i = j + 1 : Continue While
                End If
                If fmt(j) = "%"c Then sb.Append("%"c) : i = j + 1 : Continue While
            End If
            sb.Append(fmt(i)) : i += 1
        End While
        Return sb.ToString()
    End Function

    ' ================= other databases =================

    ''' <summary>Makes another database reachable as schema "db_name" (three-part names).</summary>
    Public Function AttachDatabase(db As String) As String
        Dim aliasName = "db_" & db.ToLowerInvariant()
        If s.Attached.Contains(aliasName) Then Return aliasName
        Dim p = Databases.PathOf(db)
        If p Is Nothing Then Throw New TsqlError(911, $"Database '{db}' does not exist. Make sure that the name is entered correctly.")
        s.Exec($"ATTACH DATABASE {Lexer.StrLit(p)} AS {Lexer.Quote(aliasName)}")
        s.Attached.Add(aliasName)
        s.Dirty = True
        Return aliasName
    End Function
End Class
