' UPDATE alias ... FROM target JOIN ... JOIN x ON <names the target>: SQLite's FROM list cannot see
' the UPDATE target, so an inner join's condition that names it moves to WHERE (the join keeps
' ON 1 = 1). Used by Interpreter's UPDATE ... FROM rewrite.
Public Module UpdateJoinTarget
    Public Sub MoveTargetConditions(fromToks As List(Of Token), aliasName As String, joinCond As List(Of Token))
        Dim isJoinWord = Function(x As Token) x.IsWord("JOIN", "INNER", "LEFT", "RIGHT", "FULL", "CROSS", "OUTER")
        Dim onIdx = Interpreter.FindTop(fromToks, 0, Function(x) x.IsWord("ON"))
        While onIdx >= 0
            Dim joinIdx = onIdx - 1
            While joinIdx > 0 AndAlso Not fromToks(joinIdx).IsWord("JOIN")
                joinIdx -= 1
            End While
            Dim outer = joinIdx > 0 AndAlso fromToks(joinIdx - 1).IsWord("LEFT", "RIGHT", "FULL", "OUTER")
            Dim condEnd = Interpreter.FindTop(fromToks, onIdx + 1, isJoinWord)
            If condEnd < 0 Then condEnd = fromToks.Count
            Dim cond = fromToks.GetRange(onIdx + 1, condEnd - onIdx - 1)
            Dim namesTarget = cond.Where(Function(x, k) x.IsName AndAlso x.Text.Equals(aliasName, StringComparison.OrdinalIgnoreCase) AndAlso k + 1 < cond.Count AndAlso cond(k + 1).IsOp(".")).Any()
            If Not outer AndAlso namesTarget Then
                fromToks.RemoveRange(onIdx + 1, cond.Count)
                fromToks.InsertRange(onIdx + 1, {New Token(TokKind.Num, "1"), New Token(TokKind.Op, "="), New Token(TokKind.Num, "1")})
                If joinCond.Count > 0 Then joinCond.Add(New Token(TokKind.Ident, "AND"))
                joinCond.Add(New Token(TokKind.Op, "(")) : joinCond.AddRange(cond) : joinCond.Add(New Token(TokKind.Op, ")"))
            End If
            onIdx = Interpreter.FindTop(fromToks, onIdx + 1, Function(x) x.IsWord("ON"))
        End While
    End Sub
End Module
