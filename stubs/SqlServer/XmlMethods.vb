' The xml type's value() and nodes() methods, as SQL Server evaluates them with XPath:
' x.value('path', 'type') is CONVERT(type, <the first node's text>), NULL when no node matches, and
' FROM x.nodes('path') t(c) gives a row for each node, whose c then reads its own paths relative to
' that node. Values of type xml are kept as text; a node row holds the node's own xml.
Imports System.Xml
Imports System.Xml.XPath
Imports Microsoft.Data.Sqlite

Public Module XmlMethods

    Public Sub Register(cn As SqliteConnection)
        cn.CreateFunction(Of Object, String, Object)("xml_value", Function(x, path) FirstText(x, path), True)
        cn.CreateFunction(Of Object, String, Object)("xml_nodes", Function(x, path) NodesJson(x, path), True)
    End Sub

    ''' <summary>Rewrites x.value('p', 'type') and FROM x.nodes('p') t(c) into the functions above.</summary>
    Public Sub Rewrite(t As List(Of Token))
        Dim i = 0
        While i + 5 < t.Count
            Dim isMethod = (t(i).Kind = TokKind.Var OrElse t(i).IsName) AndAlso Not (i > 0 AndAlso t(i - 1).IsOp(".")) AndAlso
                           t(i + 1).IsOp(".") AndAlso t(i + 3).IsOp("(") AndAlso t(i + 4).Kind = TokKind.Str
            If isMethod AndAlso t(i + 2).IsWord("value") AndAlso t(i + 5).IsOp(",") AndAlso i + 7 < t.Count AndAlso t(i + 6).Kind = TokKind.Str AndAlso t(i + 7).IsOp(")") Then
                Dim repl = Lexer.Tokenize("CONVERT(" & t(i + 6).Text & ", XML_VALUE(")
                repl.Add(t(i)) : repl.Add(New Token(TokKind.Op, ",")) : repl.Add(t(i + 4))
                repl.Add(New Token(TokKind.Op, ")")) : repl.Add(New Token(TokKind.Op, ")"))
                t.RemoveRange(i, 8) : t.InsertRange(i, repl)
                i += repl.Count : Continue While
            End If
            If isMethod AndAlso t(i + 2).IsWord("nodes") AndAlso t(i + 5).IsOp(")") AndAlso i > 0 AndAlso (t(i - 1).IsWord("FROM", "JOIN", "APPLY") OrElse t(i - 1).IsOp(",")) Then
                Dim a = i + 6
                If a < t.Count AndAlso t(a).IsWord("AS") Then a += 1
                If a + 3 < t.Count AndAlso t(a).IsName AndAlso t(a + 1).IsOp("(") AndAlso t(a + 2).IsName AndAlso t(a + 3).IsOp(")") Then
                    Dim repl = Lexer.Tokenize("(SELECT value AS [" & t(a + 2).Text & "] FROM json_each(XML_NODES(")
                    repl.Add(t(i)) : repl.Add(New Token(TokKind.Op, ",")) : repl.Add(t(i + 4))
                    repl.AddRange(Lexer.Tokenize("))) AS [" & t(a).Text & "]"))
                    t.RemoveRange(i, a + 4 - i) : t.InsertRange(i, repl)
                    i += repl.Count : Continue While
                End If
            End If
            i += 1
        End While
    End Sub

    Private Function Navigate(x As Object, path As String) As XPathNodeIterator
        If x Is Nothing OrElse TypeOf x Is DBNull Then Return Nothing
        Dim doc As New XmlDocument()
        doc.LoadXml(Convert.ToString(x))
        Dim nav = doc.CreateNavigator()
        ' A node row's own paths are relative to its node, the document's element.
        If Not path.TrimStart("("c).StartsWith("/") Then nav.MoveToFirstChild()
        Return nav.Select(path)
    End Function

    Private Function FirstText(x As Object, path As String) As Object
        Dim nodes = Navigate(x, path)
        If nodes Is Nothing OrElse Not nodes.MoveNext() Then Return DBNull.Value
        Return nodes.Current.Value
    End Function

    Private Function NodesJson(x As Object, path As String) As Object
        Dim nodes = Navigate(x, path)
        Dim items As New List(Of String)
        While nodes IsNot Nothing AndAlso nodes.MoveNext()
            items.Add("""" & nodes.Current.OuterXml.Replace("\", "\\").Replace("""", "\""").Replace(vbCr, "\r").Replace(vbLf, "\n").Replace(vbTab, "\t") & """")
        End While
        Return "[" & String.Join(",", items) & "]"
    End Function

End Module
