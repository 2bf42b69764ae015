' FOR XML PATH('') string building -> group_concat over the ordered rows.
Public Module ForXml
    Public Function IsForXmlPath(toks As List(Of Token)) As Boolean
        Dim i = Interpreter.FindTop(toks, 0, Function(t) t.IsWord("FOR"))
        Return i > 0 AndAlso i + 1 < toks.Count AndAlso toks(i + 1).IsWord("XML")
    End Function

    Public Function Rewrite(rw As Rewriter, toks As List(Of Token)) As String
        Dim forIdx = Interpreter.FindTop(toks, 0, Function(t) t.IsWord("FOR"))
        Dim body = toks.Take(forIdx).ToList()
        Dim sel = Interpreter.FindTop(body, 0, Function(t) t.IsWord("SELECT"))
        Dim listStart = sel + 1
        Dim listEnd = Interpreter.FindTop(body, listStart, Function(t) t.IsWord("FROM", "WHERE", "ORDER", "GROUP"))
        If listEnd < 0 Then listEnd = body.Count
        Dim items = SplitCommas(body, listStart, listEnd)
        Dim expr As New List(Of Token)
        For Each it In items
            Dim e As New List(Of Token)(it)
            Dim elementName As String = Nothing
            Dim asIdx = e.FindLastIndex(Function(t) t.IsWord("AS"))
            If asIdx > 0 Then
                Dim aliasName = e(asIdx + 1).Text
                e = e.Take(asIdx).ToList()
                If aliasName <> "text()" AndAlso aliasName <> "data()" AndAlso aliasName <> "*" Then elementName = aliasName
            End If
            If expr.Count > 0 Then expr.Add(New Token(TokKind.Op, "+"))
            expr.AddRange(Tokenize("ISNULL(CAST(("))
            If elementName IsNot Nothing Then expr.Add(New Token(TokKind.Str, "<" & elementName & ">")) : expr.Add(New Token(TokKind.Op, "+"))
            expr.AddRange(e)
            If elementName IsNot Nothing Then expr.Add(New Token(TokKind.Op, "+")) : expr.Add(New Token(TokKind.Str, "</" & elementName & ">"))
            expr.AddRange(Tokenize(") AS nvarchar(max)), N'')"))
        Next
        Dim inner As New List(Of Token)(body.Take(listStart))
        inner.AddRange(expr)
        inner.AddRange(Tokenize("AS __v"))
        inner.AddRange(body.Skip(listEnd))
        Return "SELECT group_concat(__v, '') FROM (" & rw.SubRewriter().Statement(inner) & ")"
    End Function
End Module
