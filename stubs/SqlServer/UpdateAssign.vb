' UPDATE ... SET @variable = expression, column = ... (the variable takes the expression's value on
' the row as it was before the update; the last matching row wins). SQLite has no such form, so the
' variables are read by a SELECT over the same target and WHERE first, then the plain UPDATE runs.
Partial Public Class Interpreter

    Private Function AssignUpdateVariables(t As List(Of Token), verbIdx As Integer) As List(Of Token)
        Dim setIdx = FindTop(t, verbIdx, Function(x) x.IsWord("SET"))
        If setIdx < 0 Then Return t
        Dim setEnd = FindTop(t, setIdx, Function(x) x.IsWord("FROM", "WHERE", "OUTPUT", "RETURNING") OrElse x.IsOp(";"))
        If setEnd < 0 Then setEnd = t.Count
        Dim items = SplitCommas(t, setIdx + 1, setEnd)
        Dim assigns = items.Where(Function(it) it.Count > 2 AndAlso it(0).Kind = TokKind.Var AndAlso it(1).IsOp("=")).ToList()
        If assigns.Count = 0 Then Return t

        Dim q As New List(Of Token) From {New Token(TokKind.Ident, "SELECT")}
        For Each it In assigns
            If q.Count > 1 Then q.Add(New Token(TokKind.Op, ","))
            q.AddRange(it.Skip(2))
        Next
        Dim tail = FindTop(t, setEnd, Function(x) x.IsWord("OUTPUT", "RETURNING") OrElse x.IsOp(";"))
        If tail < 0 Then tail = t.Count
        If setEnd < t.Count AndAlso t(setEnd).IsWord("FROM") Then
            q.AddRange(t.GetRange(setEnd, tail - setEnd))
        Else
            q.Add(New Token(TokKind.Ident, "FROM"))
            q.AddRange(t.GetRange(verbIdx + 1, setIdx - verbIdx - 1))
            q.AddRange(t.GetRange(setEnd, tail - setEnd))
        End If
        Dim rw = Rewriter.Query(s, q)
        Dim res = s.Run(rw.Sql, rw.Hints, rw.Names)
        If res.Rows.Count > 0 Then
            For i = 0 To assigns.Count - 1
                SetVar(assigns(i)(0).Text, res.Rows.Last()(i))
            Next
        End If

        Dim kept = items.Except(assigns).ToList()
        If kept.Count = 0 Then Return New List(Of Token)
        Dim result As New List(Of Token)(t.Take(setIdx + 1))
        For Each it In kept
            If result.Count > setIdx + 1 Then result.Add(New Token(TokKind.Op, ","))
            result.AddRange(it)
        Next
        result.AddRange(t.Skip(setEnd))
        Return result
    End Function

End Class
