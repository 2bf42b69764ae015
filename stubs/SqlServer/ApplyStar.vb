' CROSS/OUTER APPLY over SELECT * (or alias.*) from one table: the star is spelled out as that
' table's columns, so Applies can substitute each column where it is used.
Public Module ApplyStar
    Private ReadOnly NotAlias As String() = {"WHERE", "ORDER", "GROUP", "JOIN", "INNER", "LEFT", "RIGHT", "CROSS", "OUTER", "UNION"}

    Public Sub Expand(t As List(Of Token), s As Session)
        For j = 1 To t.Count - 4
            If Not (t(j).IsWord("APPLY") AndAlso t(j - 1).IsWord("CROSS", "OUTER") AndAlso t(j + 1).IsOp("(") AndAlso t(j + 2).IsWord("SELECT")) Then Continue For
            Dim k = j + 3
            If t(k).IsWord("DISTINCT") Then k += 1
            If t(k).IsWord("TOP") Then k = If(t(k + 1).IsOp("("), MatchParen(t, k + 1) + 1, k + 2)
            Dim starLen = If(t(k).IsOp("*"), 1, If(t(k).IsName AndAlso t(k + 1).IsOp(".") AndAlso t(k + 2).IsOp("*"), 3, 0))
            If starLen = 0 OrElse k + starLen + 1 >= t.Count OrElse Not t(k + starLen).IsWord("FROM") Then Continue For
            ' Only the first table after FROM is spelled out, so with joins the star lists just
            ' that table's columns, while SQL Server's star covers every joined table.
            Dim f = k + starLen + 1
            If f + 2 < t.Count AndAlso t(f + 1).IsOp(".") Then f += 2
            Dim table = Catalog.GetTable(s.Cn, s.DbPath, t(f).Text)
            If table Is Nothing Then Continue For
            Dim a = f + 1
            If a < t.Count AndAlso t(a).IsWord("AS") Then a += 1
            Dim aliasName = If(a < t.Count AndAlso t(a).IsName AndAlso Not t(a).IsWord(NotAlias), t(a).Text, t(f).Text)
            Dim columns As New List(Of Token)
            For Each c In table.Columns
                If columns.Count > 0 Then columns.Add(New Token(TokKind.Op, ","))
                columns.AddRange({New Token(TokKind.QIdent, aliasName), New Token(TokKind.Op, "."), New Token(TokKind.QIdent, c.Name)})
            Next
            t.RemoveRange(k, starLen)
            t.InsertRange(k, columns)
        Next
    End Sub
End Module
