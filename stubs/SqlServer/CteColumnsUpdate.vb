' UPDATE of a common table expression over one table, as in
'   ;WITH d AS (SELECT Barcode, ROW_NUMBER() OVER (...) AS RowNo FROM #Stage s WHERE ...)
'   UPDATE d SET Barcode = NULL WHERE RowNo > 1
' SQLite cannot update a CTE, so the statement becomes an UPDATE of the table joined to the CTE on
' the row id: UPDATE __t SET ... FROM <table> __t JOIN d ON d.__rid = __t.rowid WHERE ..., where the
' CTE's computed columns are read through d and its plain columns of the first table are that table's.
Partial Public Class Interpreter

    Private Shared ReadOnly CteBodyStop As String() = {"WHERE", "GROUP", "ORDER", "JOIN", "INNER", "LEFT", "RIGHT", "CROSS", "OUTER", "OPTION", "UNION"}

    Private Shared Function RewriteCteUpdate(toks As List(Of Token)) As List(Of Token)
        ' WITH name AS ( body ) UPDATE name SET ... : one CTE, updated by its own name.
        If toks.Count < 8 OrElse Not toks(0).IsWord("WITH") OrElse Not toks(1).IsName OrElse Not toks(2).IsWord("AS") OrElse Not toks(3).IsOp("(") Then Return toks
        Dim name = toks(1).Text
        Dim close = MatchParen(toks, 3)
        If close + 3 >= toks.Count OrElse Not toks(close + 1).IsWord("UPDATE") OrElse Not String.Equals(toks(close + 2).Text, name, StringComparison.OrdinalIgnoreCase) OrElse Not toks(close + 3).IsWord("SET") Then Return toks
        Dim body = toks.GetRange(4, close - 4)
        Dim fromIdx = FindTop(body, 0, Function(x) x.IsWord("FROM"))
        If body.Count = 0 OrElse Not body(0).IsWord("SELECT") OrElse fromIdx < 0 Then Return toks
        ' The table (with its schema parts) and its alias.
        Dim tEnd = fromIdx + 1
        While tEnd + 1 < body.Count AndAlso body(tEnd + 1).IsOp(".") : tEnd += 2 : End While
        Dim table = body.GetRange(fromIdx + 1, tEnd - fromIdx)
        Dim rest = tEnd + 1
        If rest < body.Count AndAlso body(rest).IsWord("AS") Then rest += 1
        Dim qualifier = table.Last().Text
        If rest < body.Count AndAlso body(rest).IsName AndAlso Not body(rest).IsWord(CteBodyStop) Then
            qualifier = body(rest).Text : rest += 1
        Else
            qualifier = "__s"
            body.Insert(tEnd + 1, New Token(TokKind.Ident, qualifier))
            rest += 1
        End If
        ' Output columns: a plain column keeps the table's name, anything else is computed.
        Dim baseOf As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Dim computed As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each item In SplitCommas(body, 1, fromIdx)
            Dim plain = item.Count = 1 AndAlso item(0).IsName OrElse
                        item.Count = 3 AndAlso String.Equals(item(0).Text, qualifier, StringComparison.OrdinalIgnoreCase) AndAlso item(1).IsOp(".") AndAlso item(2).IsName
            If plain Then
                baseOf(item.Last().Text) = item.Last().Text
            ElseIf item.Count >= 3 AndAlso item(item.Count - 2).IsWord("AS") Then
                computed.Add(item.Last().Text)
            Else
                Return toks
            End If
        Next
        Dim qualify = Function(part As List(Of Token)) As List(Of Token)
                          Dim outToks As New List(Of Token)
                          For k = 0 To part.Count - 1
                              Dim x = part(k)
                              If x.IsName AndAlso computed.Contains(x.Text) AndAlso (k = 0 OrElse Not part(k - 1).IsOp(".")) AndAlso (k + 1 >= part.Count OrElse Not part(k + 1).IsOp("(")) Then
                                  outToks.Add(New Token(TokKind.Ident, name)) : outToks.Add(New Token(TokKind.Op, "."))
                              End If
                              outToks.Add(x)
                          Next
                          Return outToks
                      End Function
        Dim setIdx = close + 3
        Dim whereIdx = FindTop(toks, setIdx, Function(x) x.IsWord("WHERE", "OPTION") OrElse x.IsOp(";"))
        Dim setEnd = If(whereIdx < 0, toks.Count, whereIdx)
        Dim result As New List(Of Token)(toks.GetRange(0, 4))
        result.AddRange(body.GetRange(0, fromIdx))
        result.Add(New Token(TokKind.Op, ",")) : result.Add(New Token(TokKind.Ident, qualifier)) : result.Add(New Token(TokKind.Op, "."))
        result.Add(New Token(TokKind.QIdent, "rowid")) : result.Add(New Token(TokKind.Ident, "AS")) : result.Add(New Token(TokKind.Ident, "__rid"))
        result.AddRange(body.GetRange(fromIdx, body.Count - fromIdx))
        result.Add(New Token(TokKind.Op, ")"))
        result.Add(New Token(TokKind.Ident, "UPDATE")) : result.Add(New Token(TokKind.Ident, "__t")) : result.Add(New Token(TokKind.Ident, "SET"))
        Dim first = True
        For Each assign In SplitCommas(toks, setIdx + 1, setEnd)
            If assign.Count < 3 OrElse Not assign(0).IsName OrElse Not assign(1).IsOp("=") OrElse Not baseOf.ContainsKey(assign(0).Text) Then Return toks
            If Not first Then result.Add(New Token(TokKind.Op, ","))
            first = False
            result.Add(New Token(TokKind.Ident, baseOf(assign(0).Text))) : result.Add(New Token(TokKind.Op, "="))
            result.AddRange(qualify(assign.Skip(2).ToList()))
        Next
        result.Add(New Token(TokKind.Ident, "FROM"))
        result.AddRange(table)
        result.Add(New Token(TokKind.Ident, "__t")) : result.Add(New Token(TokKind.Ident, "JOIN")) : result.Add(New Token(TokKind.Ident, name))
        result.Add(New Token(TokKind.Ident, "ON")) : result.Add(New Token(TokKind.Ident, name)) : result.Add(New Token(TokKind.Op, ".")) : result.Add(New Token(TokKind.Ident, "__rid"))
        result.Add(New Token(TokKind.Op, "=")) : result.Add(New Token(TokKind.Ident, "__t")) : result.Add(New Token(TokKind.Op, ".")) : result.Add(New Token(TokKind.QIdent, "rowid"))
        If whereIdx >= 0 Then result.AddRange(qualify(toks.GetRange(whereIdx, toks.Count - whereIdx)))
        Return result
    End Function
End Class
