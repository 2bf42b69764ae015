' UPDATE alias ... FROM T alias JOIN A ON ... JOIN B ON B.x = alias.y: SQLite's UPDATE ... FROM may
' not name the target inside a join's ON. An inner join whose ON names the target keeps ON 1 = 1
' and its condition moves to WHERE, which gives the same rows for an inner join.
Public Module UpdateJoinTarget

    Public Sub MoveTargetConditions(fromToks As List(Of Token), aliasName As String, conds As List(Of List(Of Token)))
        Dim d = 0
        Dim i = 0
        While i < fromToks.Count
            Dim tk = fromToks(i)
            If tk.IsOp("(") Then d += 1
            If tk.IsOp(")") Then d -= 1
            If d = 0 AndAlso tk.IsWord("JOIN") AndAlso (i = 0 OrElse Not fromToks(i - 1).IsWord("LEFT", "RIGHT", "FULL", "OUTER", "CROSS")) Then
                Dim onIdx = NextTop(fromToks, i + 1, Function(x) x.IsWord("ON"))
                If onIdx < 0 Then Exit While
                Dim condEnd = NextTop(fromToks, onIdx + 1, Function(x) x.IsWord("JOIN", "INNER", "LEFT", "RIGHT", "FULL", "CROSS"))
                If condEnd < 0 Then condEnd = fromToks.Count
                Dim cond = fromToks.GetRange(onIdx + 1, condEnd - onIdx - 1)
                If NamesAlias(cond, aliasName) Then
                    conds.Add(cond)
                    fromToks.RemoveRange(onIdx + 1, condEnd - onIdx - 1)
                    fromToks.InsertRange(onIdx + 1, {New Token(TokKind.Num, "1"), New Token(TokKind.Op, "="), New Token(TokKind.Num, "1")})
                    i = onIdx + 3
                    Continue While
                End If
            End If
            i += 1
        End While
    End Sub

    Private Function NamesAlias(cond As List(Of Token), aliasName As String) As Boolean
        For k = 0 To cond.Count - 2
            If cond(k).IsName AndAlso cond(k).Text.Equals(aliasName, StringComparison.OrdinalIgnoreCase) AndAlso cond(k + 1).IsOp(".") Then Return True
        Next
        Return False
    End Function

    Private Function NextTop(t As List(Of Token), start As Integer, pred As Func(Of Token, Boolean)) As Integer
        Dim d = 0
        For i = start To t.Count - 1
            If t(i).IsOp("(") Then d += 1
            If t(i).IsOp(")") Then d -= 1
            If d = 0 AndAlso pred(t(i)) Then Return i
        Next
        Return -1
    End Function

End Module
