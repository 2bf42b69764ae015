' AFTER triggers. SQL Server runs a table's AFTER INSERT/UPDATE/DELETE triggers once per statement,
' with the statement's rows in the pseudo-tables inserted and deleted; Ddl only stores their text.
' Around an INSERT, UPDATE or DELETE on a table that has such triggers, a temporary SQLite trigger
' records the rows the statement touches; each stored body then runs with inserted and deleted
' read from those records, UPDATE(col) and COLUMNS_UPDATED() answered from the statement's SET
' list, and TRIGGER_NESTLEVEL / @@PROCID from the triggers now running. As with
' RECURSIVE_TRIGGERS OFF, a running trigger does not fire itself again. A statement that touches
' no row fires nothing here. An error in a body undoes the statement and the triggers' work.
Imports System.Runtime.CompilerServices

Public Module Triggers
    Private ReadOnly running As New ConditionalWeakTable(Of Session, List(Of String))
    Private counter As Integer

    ''' <summary>Runs the statement (run) on the table, then the table's AFTER triggers for verb.</summary>
    Public Function Fire(s As Session, verb As String, tableParts As List(Of Token), statement As List(Of Token), run As Func(Of QueryResult)) As QueryResult
        If tableParts Is Nothing OrElse tableParts.Count = 0 OrElse tableParts.Last().Kind = TokKind.Var OrElse tableParts.Last().Text.StartsWith("#") OrElse tableParts.Count > 2 Then Return run()
        Dim stack = running.GetValue(s, Function(x) New List(Of String))
        Dim table = tableParts.Last().Text
        Dim bodies = Catalog.Rows(s.Cn, $"SELECT name, info FROM {Catalog.MetaTable} WHERE kind = 'module' AND col = 'TR' AND tbl = $1 ORDER BY rowid", table) _
            .Where(Function(r) FiresOn(CStr(r(1)), verb) AndAlso Not stack.Contains(CStr(r(0)), StringComparer.OrdinalIgnoreCase)).ToList()
        Dim ti = Catalog.GetTable(s.Cn, s.DbPath, table)
        If bodies.Count = 0 OrElse ti Is Nothing OrElse ti.IsView Then Return run()

        counter += 1
        Dim k = counter
        Dim ins = "#inserted_" & k, del = "#deleted_" & k, rids = "__trg_rows_" & k, cap = "__trg_capture_" & k, save = "__trg_" & k
        Dim cols = Catalog.Rows(s.Cn, $"PRAGMA main.table_xinfo({Lexer.Quote(ti.Name)})").Select(Function(r) Tuple.Create(CStr(r(1)), If(r(2), "").ToString())).ToList()
        Dim decl = String.Join(", ", cols.Select(Function(c) Lexer.Quote(c.Item1) & " " & c.Item2))
        Dim names = String.Join(", ", cols.Select(Function(c) Lexer.Quote(c.Item1)))
        Dim olds = String.Join(", ", cols.Select(Function(c) "OLD." & Lexer.Quote(c.Item1)))
        s.Exec($"SAVEPOINT {Lexer.Quote(save)}")
        Try
            s.Exec($"CREATE TEMP TABLE {Lexer.Quote(ins)} ({decl})")
            s.Exec($"CREATE TEMP TABLE {Lexer.Quote(del)} ({decl})")
            s.Exec($"CREATE TEMP TABLE {Lexer.Quote(rids)} (r INTEGER)")
            Dim record = If(verb = "DELETE", "", $"INSERT INTO {Lexer.Quote(rids)} VALUES (NEW.rowid); ") &
                         If(verb = "INSERT", "", $"INSERT INTO {Lexer.Quote(del)} ({names}) VALUES ({olds}); ")
            s.Exec($"CREATE TEMP TRIGGER {Lexer.Quote(cap)} AFTER {verb} ON main.{Lexer.Quote(ti.Name)} FOR EACH ROW BEGIN {record}END")
            Dim result As QueryResult
            Try
                result = run()
            Finally
                s.Exec($"DROP TRIGGER temp.{Lexer.Quote(cap)}")
            End Try
            Dim lastRowid = s.Run("SELECT last_insert_rowid()", Nothing, Nothing).Rows(0)(0)
            s.Exec($"INSERT INTO temp.{Lexer.Quote(ins)} ({names}) SELECT {names} FROM main.{Lexer.Quote(ti.Name)} WHERE rowid IN (SELECT r FROM temp.{Lexer.Quote(rids)})")
            Dim touched = CLng(s.Run($"SELECT (SELECT count(*) FROM temp.{Lexer.Quote(ins)}) + (SELECT count(*) FROM temp.{Lexer.Quote(del)})", Nothing, Nothing).Rows(0)(0))
            If touched > 0 Then
                Dim updated = UpdatedColumns(verb, statement, ti)
                Dim savedOut = s.Out, savedNoCount = s.NoCount, savedRowCount = s.RowCount, savedIdentity = s.LastIdentity
                s.Out = New TdsWriter()
                Try
                    For Each b In bodies
                        stack.Add(CStr(b(0)))
                        Try
                            s.Interp.RunNested(Body(s, CStr(b(1)), ins, del, updated, ti, stack), New Dictionary(Of String, Variable)(StringComparer.OrdinalIgnoreCase))
                        Finally
                            stack.RemoveAt(stack.Count - 1)
                        End Try
                    Next
                Finally
                    s.Out = savedOut : s.NoCount = savedNoCount : s.RowCount = savedRowCount : s.LastIdentity = savedIdentity
                End Try
            End If
            ' The statement's own last inserted rowid, for SCOPE_IDENTITY, once more the latest.
            s.Exec($"DELETE FROM temp.{Lexer.Quote(rids)}")
            s.Exec($"INSERT INTO temp.{Lexer.Quote(rids)} (rowid, r) VALUES ({Convert.ToString(lastRowid)}, 0)")
            s.Exec($"RELEASE {Lexer.Quote(save)}")
            Return result
        Catch
            s.Exec($"ROLLBACK TO {Lexer.Quote(save)}")
            s.Exec($"RELEASE {Lexer.Quote(save)}")
            Throw
        Finally
            For Each t In {ins, del, rids}
                s.Exec($"DROP TABLE IF EXISTS temp.{Lexer.Quote(t)}")
            Next
        End Try
    End Function

    ''' <summary>True for an AFTER (or FOR) trigger whose event list names the verb.</summary>
    Private Function FiresOn(definition As String, verb As String) As Boolean
        Dim t = Tokenize(definition)
        Dim i = t.FindIndex(Function(x) x.IsWord("AFTER", "FOR"))
        If i < 0 Then Return False
        While i + 1 < t.Count AndAlso Not t(i + 1).IsWord("AS")
            i += 1
            If t(i).IsWord(verb) Then Return True
        End While
        Return False
    End Function

    ''' <summary>The columns an UPDATE's SET list names (all columns for an INSERT).</summary>
    Private Function UpdatedColumns(verb As String, statement As List(Of Token), ti As TableInfo) As HashSet(Of String)
        Dim result As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        If verb = "INSERT" Then
            For Each c In ti.Columns : result.Add(c.Name) : Next
        ElseIf verb = "UPDATE" Then
            Dim setIdx = Interpreter.FindTop(statement, 0, Function(x) x.IsWord("SET"))
            If setIdx < 0 Then Return result
            Dim setEnd = Interpreter.FindTop(statement, setIdx, Function(x) x.IsWord("FROM", "WHERE", "OUTPUT", "RETURNING") OrElse x.IsOp(";"))
            If setEnd < 0 Then setEnd = statement.Count
            For Each item In SplitCommas(statement, setIdx + 1, setEnd)
                Dim eq = item.FindIndex(Function(x) x.IsOp("="))
                If eq > 0 AndAlso item(eq - 1).IsName Then result.Add(item(eq - 1).Text)
            Next
        End If
        Return result
    End Function

    ''' <summary>The trigger's statements, with the pseudo-tables and the trigger functions resolved.</summary>
    Private Function Body(s As Session, definition As String, ins As String, del As String, updated As HashSet(Of String), ti As TableInfo, stack As List(Of String)) As String
        Dim t = Tokenize(definition)
        Dim onIdx = t.FindIndex(Function(x) x.IsWord("ON"))
        Dim asIdx = t.FindIndex(onIdx, Function(x) x.IsWord("AS"))
        t = t.Skip(asIdx + 1).ToList()
        Dim current = stack.Last()
        Dim res As New List(Of Token)
        Dim i = 0
        While i < t.Count
            Dim tk = t(i)
            Dim isCall = i + 1 < t.Count AndAlso t(i + 1).IsOp("(")
            Dim afterDot = res.Count > 0 AndAlso res.Last().IsOp(".")
            If tk.IsWord("inserted", "deleted") AndAlso Not afterDot AndAlso Not isCall Then
                res.Add(New Token(TokKind.Ident, If(tk.IsWord("inserted"), ins, del)))
            ElseIf tk.IsWord("UPDATE") AndAlso isCall Then
                Dim close = MatchParen(t, i + 1)
                Dim hit = updated.Contains(t(close - 1).Text)
                res.AddRange(Tokenize(If(hit, "(1=1)", "(1=0)")))
                i = close
            ElseIf tk.IsWord("COLUMNS_UPDATED") AndAlso isCall Then
                Dim bits = New Byte((ti.Columns.Count + 7) \ 8 - 1) {}
                For Each c In ti.Columns.Where(Function(x) updated.Contains(x.Name))
                    bits((c.Ordinal - 1) \ 8) = CByte(bits((c.Ordinal - 1) \ 8) Or (1 << ((c.Ordinal - 1) Mod 8)))
                Next
                res.Add(New Token(TokKind.Bin, String.Concat(bits.Select(Function(b) b.ToString("X2")))))
                i = MatchParen(t, i + 1)
            ElseIf tk.IsWord("TRIGGER_NESTLEVEL") AndAlso isCall Then
                Dim close = MatchParen(t, i + 1)
                Dim arg = t.GetRange(i + 2, close - i - 2)
                Dim level As Long = stack.Count
                If arg.Count = 1 AndAlso arg(0).Kind = TokKind.SysVar Then
                    level = stack.LongCount(Function(n) n.Equals(current, StringComparison.OrdinalIgnoreCase))
                ElseIf arg.Count > 0 Then
                    Dim type As SqlType = Nothing
                    Dim id = s.Interp.EvalScalar(arg, type)
                    level = stack.LongCount(Function(n) id IsNot Nothing AndAlso Catalog.ObjectId(n) = Convert.ToInt64(id))
                End If
                res.Add(New Token(TokKind.Num, level.ToString()))
                i = close
            ElseIf tk.Kind = TokKind.SysVar AndAlso tk.Text.Equals("@@PROCID", StringComparison.OrdinalIgnoreCase) Then
                res.Add(New Token(TokKind.Num, Catalog.ObjectId(current).ToString()))
            Else
                res.Add(tk)
            End If
            i += 1
        End While
        Return TsqlText(res)
    End Function

    ''' <summary>CONVERT(int, binary): the bytes read as a big-endian number (0x0102 is 258).</summary>
    Public Function BinaryToInteger(bytes As Byte()) As Long
        Dim value As Long = 0
        For Each b In bytes.Skip(Math.Max(0, bytes.Length - 8))
            value = (value << 8) Or b
        Next
        Return value
    End Function
End Module
