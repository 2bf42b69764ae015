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
        ' SELECT * / t.* : one element per column of the first table in FROM
        Dim fromIdx = Interpreter.FindTop(body, listEnd, Function(t) t.IsWord("FROM"))
        Dim expanded As New List(Of List(Of Token))
        For Each it In items
            If it.Count > 0 AndAlso it.Last().IsOp("*") Then
                Dim ti = If(it.Count >= 3, rw.AliasTable(it(it.Count - 3).Text), Nothing)
                If ti Is Nothing AndAlso fromIdx >= 0 Then ti = rw.LookupTable(Ddl.NameParts(body, fromIdx + 1))
                If ti IsNot Nothing Then
                    For Each c In ti.Columns
                        Dim colToks As New List(Of Token)(it.Take(it.Count - 1))
                        colToks.Add(New Token(TokKind.QIdent, c.Name))
                        colToks.Add(New Token(TokKind.Ident, "AS")) : colToks.Add(New Token(TokKind.QIdent, c.Name))
                        expanded.Add(colToks)
                    Next
                    Continue For
                End If
            End If
            expanded.Add(it)
        Next
        items = expanded
        ' PATH('row') wraps each row, ROOT('r') wraps the whole
        Dim rowTag As String = Nothing, rootTag As String = Nothing
        For k = forIdx To toks.Count - 3
            ' A bare PATH with no parenthesised name, or PATH(''), leaves each row unwrapped in
            ' this stub, unlike SQL Server, where a bare FOR XML PATH wraps each row in a <row>
            ' element.
            If toks(k).IsWord("PATH") AndAlso toks(k + 1).IsOp("(") AndAlso toks(k + 2).Kind = TokKind.Str AndAlso toks(k + 2).Text <> "" Then rowTag = toks(k + 2).Text
            If toks(k).IsWord("ROOT") AndAlso toks(k + 1).IsOp("(") AndAlso toks(k + 2).Kind = TokKind.Str Then rootTag = toks(k + 2).Text
        Next
        Dim expr As New List(Of Token)
        If rowTag IsNot Nothing Then expr.Add(New Token(TokKind.Str, "<" & rowTag & ">"))
        For Each it In items
            Dim e As New List(Of Token)(it)
            Dim elementName As String = Nothing
            Dim asIdx = e.FindLastIndex(Function(t) t.IsWord("AS"))
            If asIdx > 0 Then
                Dim aliasName = e(asIdx + 1).Text
                e = e.Take(asIdx).ToList()
                ' Only an explicit AS alias names an element here, so a plain column reference
                ' adds its bare value, unlike SQL Server, which wraps a named column in an element
                ' of its name.
                If aliasName <> "text()" AndAlso aliasName <> "data()" AndAlso aliasName <> "*" Then elementName = aliasName
            End If
            If expr.Count > 0 Then expr.Add(New Token(TokKind.Op, "+"))
            expr.AddRange(Tokenize("ISNULL(CAST(("))
            If elementName IsNot Nothing Then expr.Add(New Token(TokKind.Str, "<" & elementName & ">")) : expr.Add(New Token(TokKind.Op, "+"))
            ' Values are joined in as plain text, unlike SQL Server, which entitizes characters
            ' such as & and < in FOR XML output.
            expr.AddRange(e)
            If elementName IsNot Nothing Then expr.Add(New Token(TokKind.Op, "+")) : expr.Add(New Token(TokKind.Str, "</" & elementName & ">"))
            expr.AddRange(Tokenize(") AS nvarchar(max)), N'')"))
        Next
        If rowTag IsNot Nothing Then expr.Add(New Token(TokKind.Op, "+")) : expr.Add(New Token(TokKind.Str, "</" & rowTag & ">"))
        Dim inner As New List(Of Token)(body.Take(listStart))
        inner.AddRange(expr)
        inner.AddRange(Tokenize("AS __v"))
        inner.AddRange(body.Skip(listEnd))
        Dim agg = "group_concat(__v, '')"
        If rootTag IsNot Nothing Then agg = $"{StrLit("<" & rootTag & ">")} || ifnull({agg}, '') || {StrLit("</" & rootTag & ">")}"
        Return $"SELECT {agg} FROM (" & rw.SubRewriter().Statement(inner) & ")"
    End Function
End Module
