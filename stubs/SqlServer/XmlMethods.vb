' The xml type's value() and nodes() methods (the suspended-invoice deletion log reads the invoice
' snapshot with them). SQLite has no xml type, so before a batch runs:
'   x.value('path', 'type')        becomes tsql_xml_value(x, 'path', 'type')
'   FROM x.nodes('path') t(c)      becomes FROM (SELECT value AS c FROM json_each(tsql_xml_nodes(x, 'path'))) AS t
' where x is a variable or a column. tsql_xml_nodes lists the selected nodes' XML as a JSON array;
' tsql_xml_value evaluates the path (XPath, which covers paths such as (/a/b/text())[1]) against
' the document, or against the node itself for a relative path, and converts the first result to
' the type. (subquery).value(...) keeps its value as before (Expr.Postfix).
Imports System.Text.Json
Imports System.Xml
Imports System.Xml.XPath
Imports Microsoft.Data.Sqlite

Public Module XmlMethods

    Public Function Rewrite(t As List(Of Token)) As List(Of Token)
        Dim res As New List(Of Token)
        Dim i = 0
        While i < t.Count
            Dim target = t(i)
            Dim isTarget = (target.Kind = TokKind.Var OrElse (target.Kind = TokKind.Ident AndAlso Not (res.Count > 0 AndAlso res.Last().IsOp(".")))) AndAlso
                           i + 3 < t.Count AndAlso t(i + 1).IsOp(".") AndAlso t(i + 2).IsWord("value", "nodes") AndAlso t(i + 3).IsOp("(")
            If Not isTarget Then
                res.Add(target)
                i += 1
                Continue While
            End If
            Dim close = MatchParen(t, i + 3)
            Dim args = t.GetRange(i + 4, close - i - 4)
            Dim invocation As New List(Of Token) From {New Token(TokKind.Ident, If(t(i + 2).IsWord("value"), "tsql_xml_value", "tsql_xml_nodes")), New Token(TokKind.Op, "("), target, New Token(TokKind.Op, ",")}
            invocation.AddRange(args)
            invocation.Add(New Token(TokKind.Op, ")"))
            i = close + 1
            If invocation(0).Text = "tsql_xml_value" Then
                res.AddRange(invocation)
                Continue While
            End If
            ' nodes: [AS] alias (column)
            If i < t.Count AndAlso t(i).IsWord("AS") Then i += 1
            Dim aliasName = t(i)
            Dim column = t(i + 2)
            i = MatchParen(t, i + 1) + 1
            res.AddRange(Tokenize("(SELECT value AS"))
            res.Add(column)
            res.AddRange(Tokenize("FROM json_each("))
            res.AddRange(invocation)
            res.AddRange(Tokenize(")) AS"))
            res.Add(aliasName)
        End While
        Return res
    End Function

    Public Sub Register(cn As SqliteConnection)
        cn.CreateFunction(Of Object, Object, Object, Object)("tsql_xml_value", Function(xml, path, type) XmlValue(xml, path, type), False)
        cn.CreateFunction(Of Object, Object, Object)("tsql_xml_nodes", Function(xml, path) XmlNodes(xml, path), False)
    End Sub

    Private Function Navigator(xml As Object, path As String) As XPathNavigator
        Dim doc As New XmlDocument()
        doc.LoadXml(Values.ToText(xml))
        Dim context As XmlNode = If(path.TrimStart("("c, " "c).StartsWith("/"), doc, doc.DocumentElement)
        Return context.CreateNavigator()
    End Function

    Private Function XmlValue(xml As Object, path As Object, type As Object) As Object
        If Values.IsNull(xml) OrElse Values.IsNull(path) Then Return DBNull.Value
        Dim result = Navigator(xml, CStr(path)).Evaluate(CStr(path))
        Dim text As String
        If TypeOf result Is XPathNodeIterator Then
            Dim nodes = CType(result, XPathNodeIterator)
            If Not nodes.MoveNext() Then Return DBNull.Value
            text = nodes.Current.Value
        Else
            text = Convert.ToString(result, Values.Inv)
        End If
        Return If(SqlFunctions.Convert_(text, CStr(type), -1, "nvarchar", False), DBNull.Value)
    End Function

    Private Function XmlNodes(xml As Object, path As Object) As Object
        If Values.IsNull(xml) OrElse Values.IsNull(path) Then Return "[]"
        Dim list As New List(Of String)
        Dim nodes = Navigator(xml, CStr(path)).Select(CStr(path))
        While nodes.MoveNext()
            list.Add(nodes.Current.OuterXml)
        End While
        Return JsonSerializer.Serialize(list)
    End Function
End Module
