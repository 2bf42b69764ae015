' The program's triggers (CREATE TRIGGER ... ON t AFTER INSERT, UPDATE, DELETE AS ...), kept in the
' catalogue by Ddl, run as SQL Server runs AFTER triggers: once per INSERT, UPDATE or DELETE
' statement, right after it and inside its transaction, with the statement's rows in the inserted
' and deleted tables (TEMP tables of the session, filled from RowChanges), UPDATE(col) and
' COLUMNS_UPDATED() from its SET list, @@PROCID and TRIGGER_NESTLEVEL. A trigger does not fire
' itself again (RECURSIVE_TRIGGERS OFF); an error in a trigger rolls the transaction back and ends
' the batch. DISABLE/ENABLE TRIGGER switch one off and on.
Public Class TriggerFrame
    Public Name As String
    Public Table As String
    Public Updated As HashSet(Of String)   ' the SET list of an UPDATE; Nothing: every column
End Class

Public Module Triggers
    ''' <summary>The enabled triggers of a table for INSERT, UPDATE or DELETE, in creation order: (name, body).</summary>
    Public Function Pending(s As Session, verb As String, table As String) As List(Of Tuple(Of String, String))
        Dim list As New List(Of Tuple(Of String, String))
        If table Is Nothing Then Return list
        Dim self = If(s.TriggerStack.Count > 0, s.TriggerStack.Last().Name, "")
        For Each r In Catalog.Rows(s.Cn, $"SELECT name, info FROM {Catalog.MetaTable} m WHERE kind = 'module' AND col = 'TR' AND tbl = $1 AND NOT EXISTS (SELECT 1 FROM {Catalog.MetaTable} d WHERE d.kind = 'disabled' AND d.name = m.name) ORDER BY rowid", table)
            Dim toks = Tokenize(CStr(r(1)))
            Dim onIdx = toks.FindIndex(Function(x) x.IsWord("ON"))
            Dim asIdx = toks.FindIndex(onIdx, Function(x) x.IsWord("AS"))
            Dim events = toks.GetRange(onIdx, asIdx - onIdx)
            If CStr(r(0)).Equals(self, StringComparison.OrdinalIgnoreCase) OrElse events.Any(Function(x) x.IsWord("INSTEAD")) OrElse Not events.Any(Function(x) x.IsWord(verb)) Then Continue For
            list.Add(Tuple.Create(CStr(r(0)), TsqlText(toks.Skip(asIdx + 1))))
        Next
        Return list
    End Function

    ''' <summary>Runs the triggers after their statement (the rows it changed are in the capture's window).</summary>
    Public Sub Fire(s As Session, interp As Interpreter, list As List(Of Tuple(Of String, String)), cap As StatementCapture, verb As String, table As String, updated As HashSet(Of String), count As Long)
        If list.Count = 0 Then Return
        Dim depth = s.TriggerStack.Count, identity = s.LastIdentity
        If depth > 0 Then
            ' the outer trigger's inserted/deleted step aside while this statement's triggers run
            s.Exec($"ALTER TABLE temp.inserted RENAME TO ""inserted~{depth}""")
            s.Exec($"ALTER TABLE temp.deleted RENAME TO ""deleted~{depth}""")
        End If
        Try
            Dim cols = Catalog.Rows(s.Cn, $"PRAGMA main.table_xinfo({Quote(table)})").Select(Function(r) Tuple.Create(Quote(CStr(r(1))), CStr(If(r(2), "")))).ToList()
            For Each t In {"inserted", "deleted"}
                s.Exec($"CREATE TEMP TABLE {t} ({String.Join(", ", cols.Select(Function(c) c.Item1 & " " & c.Item2))})")
            Next
            Dim newRows = cap.Rows(s, table, If(verb = "DELETE", "-"c, verb(0))).Select(Function(c) Convert.ToString(c.NewRowid)).Distinct().ToList()
            Dim names = String.Join(", ", cols.Select(Function(c) c.Item1))
            If newRows.Count > 0 Then s.Exec($"INSERT INTO temp.inserted ({names}) SELECT {names} FROM main.{Quote(table)} WHERE rowid IN ({String.Join(",", newRows)})")
            Dim seen As New HashSet(Of String)
            Dim old = cap.Rows(s, table, If(verb = "INSERT", "-"c, verb(0))).Where(Function(x) x.Names IsNot Nothing AndAlso seen.Add(Convert.ToString(x.OldRowid))).ToList()
            If old.Count > 0 Then interp.InsertRows("deleted", "temp", old(0).Names.ToList(), old.Select(Function(c) c.Values).ToList())
            For Each trg In list
                s.TriggerStack.Add(New TriggerFrame With {.Name = trg.Item1, .Table = table, .Updated = updated})
                Dim noCount = s.NoCount
                s.RowCount = count
                Try
                    interp.RunNested(trg.Item2, New Dictionary(Of String, Variable)(StringComparer.OrdinalIgnoreCase))
                Finally
                    s.NoCount = noCount
                    s.TriggerStack.RemoveAt(s.TriggerStack.Count - 1)
                End Try
                If s.TranCount = 0 Then Throw New TsqlError(3609, "The transaction ended in the trigger. The batch has been aborted.")
            Next
        Finally
            s.Exec("DROP TABLE IF EXISTS temp.inserted")
            s.Exec("DROP TABLE IF EXISTS temp.deleted")
            If depth > 0 Then
                s.Exec($"ALTER TABLE temp.""inserted~{depth}"" RENAME TO inserted")
                s.Exec($"ALTER TABLE temp.""deleted~{depth}"" RENAME TO deleted")
            End If
            s.RowCount = count : s.LastIdentity = identity
        End Try
    End Sub

    ''' <summary>The columns an UPDATE's SET list names (UPDATE(col) inside its triggers).</summary>
    Public Function SetColumns(t As List(Of Token), verbIdx As Integer) As HashSet(Of String)
        Dim cols As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Dim setIdx = Interpreter.FindTop(t, verbIdx, Function(x) x.IsWord("SET"))
        Dim endIdx = Interpreter.FindTop(t, setIdx + 1, Function(x) x.IsWord("FROM", "WHERE", "OUTPUT") OrElse x.IsOp(";"))
        For Each item In SplitCommas(t, setIdx + 1, If(endIdx < 0, t.Count, endIdx))
            Dim eq = item.FindIndex(Function(x) x.Kind = TokKind.Op AndAlso x.Text.EndsWith("="))
            If eq > 0 AndAlso item(eq - 1).Kind <> TokKind.Var Then cols.Add(item(eq - 1).Text)
        Next
        Return cols
    End Function

    ''' <summary>UPDATE(col) inside a trigger: 1 when its statement set the column (every column for an INSERT).</summary>
    Public Function ColumnUpdated(s As Session, col As String) As String
        Dim f = s.TriggerStack.LastOrDefault()
        Return If(f IsNot Nothing AndAlso (f.Updated Is Nothing OrElse f.Updated.Contains(col)), "1", "0")
    End Function

    ''' <summary>COLUMNS_UPDATED(): a bit per column_id, set for the columns ColumnUpdated names.</summary>
    Public Function ColumnsUpdated(s As Session) As String
        Dim f = s.TriggerStack.LastOrDefault()
        If f Is Nothing Then Return "NULL"
        Dim ti = Catalog.GetTable(s.Cn, s.DbPath, f.Table)
        Dim bits = New Byte((ti.Columns.Count - 1) \ 8) {}
        For Each c In ti.Columns.Where(Function(x) f.Updated Is Nothing OrElse f.Updated.Contains(x.Name))
            bits((c.Ordinal - 1) \ 8) = bits((c.Ordinal - 1) \ 8) Or CByte(1 << ((c.Ordinal - 1) Mod 8))
        Next
        Return "X'" & Convert.ToHexString(bits) & "'"
    End Function

    ''' <summary>TRIGGER_NESTLEVEL([object_id]): how many triggers (of that one) are running.</summary>
    Public Function NestLevel(s As Session, a As Object()) As Object
        If a.Length = 0 OrElse Values.IsNull(a(0)) Then Return CLng(s.TriggerStack.Count)
        Return CLng(s.TriggerStack.LongCount(Function(f) Catalog.ObjectId(f.Name) = Values.ToLong(a(0))))
    End Function

    Public Function ProcId(s As Session) As String
        Return If(s.TriggerStack.Count = 0, "0", Catalog.ObjectId(s.TriggerStack.Last().Name).ToString())
    End Function

    ''' <summary>DISABLE / ENABLE TRIGGER name[, ...] | ALL ON table; inside a transaction a rollback switches back.</summary>
    Public Sub SetEnabled(s As Session, toks As List(Of Token))
        Dim onIdx = Interpreter.FindTop(toks, 2, Function(x) x.IsWord("ON"))
        Dim names = SplitCommas(toks, 2, If(onIdx < 0, toks.Count, onIdx)).Select(Function(item) item.Last().Text).ToList()
        If names.Count = 1 AndAlso names(0).Equals("ALL", StringComparison.OrdinalIgnoreCase) AndAlso onIdx > 0 Then
            names = Catalog.Rows(s.Cn, $"SELECT name FROM {Catalog.MetaTable} WHERE kind = 'module' AND col = 'TR' AND tbl = $1", Ddl.NameParts(toks, onIdx + 1).Last().Text).Select(Function(r) CStr(r(0))).ToList()
        End If
        For Each name In names
            Dim was = RowChanges.ReadRows(s.Cn, $"SELECT rowid, * FROM {Catalog.MetaTable} WHERE kind = 'disabled' AND name = {StrLit(name)}")
            Catalog.Exec(s.Cn, $"DELETE FROM {Catalog.MetaTable} WHERE kind = 'disabled' AND name = $1", name)
            If toks(0).IsWord("DISABLE") Then Catalog.Exec(s.Cn, $"INSERT INTO {Catalog.MetaTable}(kind, name) VALUES ('disabled', $1)", name)
            If s.TranCount = 0 Then Continue For
            For Each r In was.Item2
                s.Changes.Add(New RowChange With {.Table = Catalog.MetaTable, .Op = "D"c, .OldRowid = r(0), .Names = was.Item1.Skip(1).ToArray(), .Values = r.Skip(1).ToArray()})
            Next
            If toks(0).IsWord("DISABLE") Then s.Changes.Add(New RowChange With {.Table = Catalog.MetaTable, .Op = "I"c, .NewRowid = Catalog.Scalar(s.Cn, "SELECT last_insert_rowid()")})
        Next
    End Sub

    Public Function IsDisabled(s As Session, name As String) As Boolean
        Return Catalog.Scalar(s.Cn, $"SELECT 1 FROM {Catalog.MetaTable} WHERE kind = 'disabled' AND name = $1", name) IsNot Nothing
    End Function
End Module
