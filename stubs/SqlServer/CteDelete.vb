' DELETE through a common table expression over one table, as in
'   ;WITH r AS (SELECT *, ROW_NUMBER() OVER (ORDER BY ...) AS RowNo FROM dbo.T) DELETE FROM r WHERE RowNo > 1
' SQLite cannot delete from a CTE, so the rows go from the table by row id:
'   WITH r AS (SELECT *, ..., T.rowid AS __rid FROM dbo.T) DELETE FROM dbo.T WHERE rowid IN (SELECT __rid FROM r WHERE RowNo > 1)
Public Module CteDelete
    Public Function Rewrite(toks As List(Of Token)) As List(Of Token)
        If toks.Count < 8 OrElse Not toks(0).IsWord("WITH") OrElse Not toks(1).IsName OrElse Not toks(2).IsWord("AS") OrElse Not toks(3).IsOp("(") Then Return toks
        Dim name = toks(1).Text
        Dim close = MatchParen(toks, 3)
        Dim target = close + 2
        If close + 2 >= toks.Count OrElse Not toks(close + 1).IsWord("DELETE") Then Return toks
        If toks(target).IsWord("FROM") Then target += 1
        If target >= toks.Count OrElse Not String.Equals(toks(target).Text, name, StringComparison.OrdinalIgnoreCase) Then Return toks
        Dim body = toks.GetRange(4, close - 4)
        Dim fromIdx = Interpreter.FindTop(body, 0, Function(x) x.IsWord("FROM"))
        If body.Count = 0 OrElse Not body(0).IsWord("SELECT") OrElse fromIdx < 0 Then Return toks
        Dim tEnd = fromIdx + 1
        While tEnd + 2 < body.Count AndAlso body(tEnd + 1).IsOp(".") : tEnd += 2 : End While
        Dim table = body.GetRange(fromIdx + 1, tEnd - fromIdx)
        If Interpreter.FindTop(body, tEnd + 1, Function(x) x.IsWord("JOIN", "APPLY") OrElse x.IsOp(",")) >= 0 Then Return toks
        Dim qualifier = table.Last().Text
        If tEnd + 1 < body.Count AndAlso body(tEnd + 1).IsName AndAlso Not body(tEnd + 1).IsWord("WHERE", "GROUP", "ORDER", "OPTION", "AS") Then qualifier = body(tEnd + 1).Text
        If tEnd + 2 < body.Count AndAlso body(tEnd + 1).IsWord("AS") Then qualifier = body(tEnd + 2).Text
        Dim result As New List(Of Token)(toks.GetRange(0, 4))
        result.AddRange(body.GetRange(0, fromIdx))
        result.AddRange({New Token(TokKind.Op, ","), New Token(TokKind.Ident, qualifier), New Token(TokKind.Op, "."), New Token(TokKind.QIdent, "rowid"), New Token(TokKind.Ident, "AS"), New Token(TokKind.Ident, "__rid")})
        result.AddRange(body.GetRange(fromIdx, body.Count - fromIdx))
        result.Add(New Token(TokKind.Op, ")"))
        result.AddRange({New Token(TokKind.Ident, "DELETE"), New Token(TokKind.Ident, "FROM")})
        result.AddRange(table)
        result.AddRange({New Token(TokKind.Ident, "WHERE"), New Token(TokKind.QIdent, "rowid"), New Token(TokKind.Ident, "IN"), New Token(TokKind.Op, "("),
                         New Token(TokKind.Ident, "SELECT"), New Token(TokKind.Ident, "__rid"), New Token(TokKind.Ident, "FROM"), New Token(TokKind.Ident, name)})
        Dim rest = toks.Skip(target + 1).ToList()
        Dim semicolon = rest.Count > 0 AndAlso rest.Last().IsOp(";")
        If semicolon Then rest.RemoveAt(rest.Count - 1)
        result.AddRange(rest)
        result.Add(New Token(TokKind.Op, ")"))
        If semicolon Then result.Add(New Token(TokKind.Op, ";"))
        Return result
    End Function
End Module
