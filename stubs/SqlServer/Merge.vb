' MERGE, run as its parts: the source is materialised as #merge_src, then UPDATE/DELETE for matched
' rows and INSERT for source rows that had no match (decided before any change, as MERGE does).
Public Module Merge
    Public Sub Run(s As Session, interp As Interpreter, input As List(Of Token))
        Dim t = New Rewriter(s).Clean(input)
        Dim i = 1
        If t(i).IsWord("INTO") Then i += 1
        Dim target = Ddl.NameParts(t, i)
        i += target.Count * 2 - 1
        If t(i).IsWord("AS") Then i += 1
        Dim tAlias = target.Last().Text
        If Not t(i).IsWord("USING") Then tAlias = t(i).Text : i += 1
        i += 1 ' USING
        Dim src As New List(Of Token)
        Dim srcIsValues = False
        If t(i).IsOp("(") Then
            Dim close = MatchParen(t, i)
            src = t.GetRange(i + 1, close - i - 1)
            srcIsValues = src.Count > 0 AndAlso src(0).IsWord("VALUES")
            i = close + 1
        Else
            Dim p = Ddl.NameParts(t, i)
            src = Tokenize("SELECT * FROM")
            For k = 0 To p.Count - 1
                If k > 0 Then src.Add(New Token(TokKind.Op, "."))
                src.Add(p(k))
            Next
            i += p.Count * 2 - 1
        End If
        If t(i).IsWord("AS") Then i += 1
        Dim sAlias = t(i).Text : i += 1
        Dim srcCols As List(Of String) = Nothing
        If i < t.Count AndAlso t(i).IsOp("(") Then
            Dim close = MatchParen(t, i)
            srcCols = SplitCommas(t, i + 1, close).Select(Function(x) x.Last().Text).ToList()
            i = close + 1
        End If
        i += 1 ' ON
        Dim firstWhen = NextClause(t, i)
        Dim cond = t.GetRange(i, firstWhen - i)
        ' materialise the source
        s.Exec("DROP TABLE IF EXISTS temp.""#merge_src""")
        s.Exec("DROP TABLE IF EXISTS temp.""#merge_new""")
        Dim res As QueryResult
        If srcIsValues Then
            res = New QueryResult()
            For Each tuple In SplitCommas(src, 1, src.Count)
                Dim sel As New List(Of Token) From {New Token(TokKind.Ident, "SELECT")}
                sel.AddRange(tuple.Skip(1).Take(tuple.Count - 2))
                Dim rw = Rewriter.Query(s, sel)
                Dim r = s.Run(rw.Sql, rw.Hints, rw.Names)
                If res.Columns.Count = 0 Then res.Columns = r.Columns
                res.Rows.AddRange(r.Rows)
            Next
        Else
            Dim rw = Rewriter.Query(s, src)
            res = s.Run(rw.Sql, rw.Hints, rw.Names)
        End If
        If srcCols IsNot Nothing Then
            For k = 0 To Math.Min(srcCols.Count, res.Columns.Count) - 1
                res.Columns(k).Name = srcCols(k)
            Next
        End If
        Ddl.CreateTableFromResult(s, "#merge_src", res)
        ' Source columns without a name become Column1, Column2 and so on here. SQL Server rejects
        ' a MERGE source that has an unnamed column, such as USING (VALUES (1, 2)) AS s with no
        ' column list.
        interp.InsertRows("#merge_src", "temp", res.Columns.Select(Function(c, k) If(c.Name = "", "Column" & (k + 1).ToString(), c.Name)).ToList(), res.Rows)
        Dim targetText = String.Join(".", target.Select(Function(p) "[" & p.Text & "]"))
        Dim condText = TsqlText(cond)
        Dim srcRef = $"#merge_src AS [{sAlias}]"
        Dim tgtRef = $"{targetText} AS [{tAlias}]"
        s.Exec($"CREATE TEMP TABLE ""#merge_new"" AS SELECT rowid AS rid FROM temp.""#merge_src""")
        ' unmatched source rows are decided before any change
        RunText(s, interp, $"DELETE FROM #merge_new WHERE rid IN (SELECT [{sAlias}].rowid FROM {srcRef} WHERE EXISTS (SELECT 1 FROM {tgtRef} WHERE {condText}))")
        Dim total = 0L
        Dim saveNoCount = s.NoCount
        Dim w = firstWhen
        Dim actions As New List(Of String)
        While w >= 0 AndAlso w < t.Count
            Dim nextWhen = NextClause(t, w + 1)
            Dim clause = t.GetRange(w, If(nextWhen < 0, t.Count, nextWhen) - w)
            Dim thenIdx = clause.FindIndex(Function(x) x.IsWord("THEN"))
            Dim header = clause.Take(thenIdx).ToList()
            Dim action = clause.Skip(thenIdx + 1).ToList()
            Dim andIdx = header.FindIndex(Function(x) x.IsWord("AND"))
            Dim extra = If(andIdx > 0, " AND (" & TsqlText(header.Skip(andIdx + 1)) & ")", "")
            Dim notMatched = header.Any(Function(x) x.IsWord("NOT"))
            Dim bySource = header.Any(Function(x) x.IsWord("SOURCE"))
            If Not notMatched Then
                If action(0).IsWord("UPDATE") Then
                    actions.Add($"UPDATE [{tAlias}] {TsqlText(action.Skip(1))} FROM {tgtRef} JOIN {srcRef} ON {condText} WHERE 1=1{extra}")
                Else
                    actions.Add($"DELETE [{tAlias}] FROM {tgtRef} JOIN {srcRef} ON {condText} WHERE 1=1{extra}")
                End If
            ElseIf bySource Then
                If action(0).IsWord("DELETE") Then
                    actions.Add($"DELETE [{tAlias}] FROM {tgtRef} WHERE NOT EXISTS (SELECT 1 FROM {srcRef} WHERE {condText}){extra}")
                Else
                    actions.Add($"UPDATE [{tAlias}] {TsqlText(action.Skip(1))} FROM {tgtRef} WHERE NOT EXISTS (SELECT 1 FROM {srcRef} WHERE {condText}){extra}")
                End If
            Else
                Dim valuesIdx = action.FindIndex(Function(x) x.IsWord("VALUES"))
                Dim colPart = TsqlText(action.Skip(1).Take(valuesIdx - 1))
                Dim vals = action.Skip(valuesIdx + 1).ToList()
                Dim valText = TsqlText(vals.Skip(1).Take(vals.Count - 2))
                actions.Add($"INSERT INTO {targetText} {colPart} SELECT {valText} FROM {srcRef} WHERE [{sAlias}].rowid IN (SELECT rid FROM #merge_new){extra}")
            End If
            ' The walk stops at OUTPUT, so MERGE ... OUTPUT returns no rows here. SQL Server
            ' returns one row for each changed target row.
            w = If(nextWhen >= 0 AndAlso t(nextWhen).IsWord("WHEN"), nextWhen, -1)
        End While
        ' matched actions first, then inserts (the new rows were fixed above)
        For Each a In actions.OrderBy(Function(x) If(x.StartsWith("INSERT"), 1, 0))
            RunText(s, interp, a)
            total += s.RowCount
        Next
        s.Exec("DROP TABLE IF EXISTS temp.""#merge_src""")
        s.Exec("DROP TABLE IF EXISTS temp.""#merge_new""")
        s.RowCount = total
        s.EmitCount(total, &HC5)
    End Sub

    ''' <summary>Next WHEN [NOT] MATCHED / OUTPUT / ; at depth 0, skipping CASE ... END.</summary>
    Private Function NextClause(t As List(Of Token), start As Integer) As Integer
        Dim depth = 0, caseDepth = 0
        For i = start To t.Count - 1
            If t(i).IsOp("(") Then depth += 1
            If t(i).IsOp(")") Then depth -= 1
            If depth <> 0 Then Continue For
            If t(i).IsWord("CASE") Then caseDepth += 1
            If t(i).IsWord("END") AndAlso caseDepth > 0 Then caseDepth -= 1
            If caseDepth = 0 AndAlso (t(i).IsWord("WHEN", "OUTPUT") OrElse t(i).IsOp(";")) Then Return i
        Next
        Return -1
    End Function

    Private Sub RunText(s As Session, interp As Interpreter, sql As String)
        Dim savedOut = s.Out
        s.Out = New TdsWriter()
        Try
            interp.RunStatement(Tokenize(sql))
        Finally
            s.Out = savedOut
        End Try
    End Sub
End Module
