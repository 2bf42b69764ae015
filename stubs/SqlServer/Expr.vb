' T-SQL expressions: a small precedence parser producing nodes, SQL Server type inference over them,
' and SQLite emission (function mapping, CAST/CONVERT, type-aware '+').
Imports System.Text

''' <summary>
''' Parses a token range into Node trees by precedence climbing: OR, then AND, then NOT, then
''' comparisons and predicates, then additive and bitwise operators, then multiplicative operators,
''' then unary operators, then primaries with postfix skipping. Scope answers column-type and table
''' lookups by searching its own entries first and then walking up through Parent scopes.
''' </summary>
Public Enum NodeKind
    Lit
    Name
    Var
    SysVar
    Func
    Cast
    CaseExpr
    Unary
    Binary
    Paren
    Tuple
    Subq
    Exists
    InList
    Between
    [Like]
    IsNull
    Star
End Enum

Public Class Node
    Public Kind As NodeKind
    Public Text As String
    Public Tok As Token
    Public Parts As New List(Of Token)
    Public Args As New List(Of Node)
    Public Toks As List(Of Token)
    Public Neg As Boolean
    Public Distinct As Boolean
    Public Over As List(Of Token)
    Public CastType As SqlType
    Public Type As SqlType
    Public Typed As Boolean
    Public Sub New(k As NodeKind)
        Kind = k
    End Sub
End Class

''' <summary>Name resolution for column types: tables and derived tables in scope, with a parent for correlation.</summary>
Public Class Scope
    Public Parent As Scope
    Public ReadOnly Entries As New List(Of Tuple(Of String, Func(Of String, SqlType)))
    Public ReadOnly Ctes As New Dictionary(Of String, Dictionary(Of String, SqlType))(StringComparer.OrdinalIgnoreCase)

    Public ReadOnly Tables As New Dictionary(Of String, TableInfo)(StringComparer.OrdinalIgnoreCase)
    Public ReadOnly Sources As New List(Of TableInfo)   ' FROM sources in order; Nothing for derived ones

    Public Function TableOf(aliasName As String) As TableInfo
        Dim s = Me
        While s IsNot Nothing
            If s.Tables.ContainsKey(aliasName) Then Return s.Tables(aliasName)
            s = s.Parent
        End While
        Return Nothing
    End Function

    Public Function Cte(name As String) As Dictionary(Of String, SqlType)
        Dim s = Me
        While s IsNot Nothing
            If s.Ctes.ContainsKey(name) Then Return s.Ctes(name)
            s = s.Parent
        End While
        Return Nothing
    End Function

    Public Function Resolve(qualifier As String, col As String) As SqlType
        Dim s = Me
        While s IsNot Nothing
            For Each e In s.Entries
                If qualifier Is Nothing OrElse e.Item1.Equals(qualifier, StringComparison.OrdinalIgnoreCase) Then
                    Dim t = e.Item2(col)
                    If t IsNot Nothing Then Return t
                End If
            Next
            s = s.Parent
        End While
        Return Nothing
    End Function
End Class

Public Class ExprParser
    Private ReadOnly toks As List(Of Token)
    Public Pos As Integer
    Private ReadOnly [end] As Integer

    Public Shared ReadOnly Reserved As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "SELECT", "FROM", "WHERE", "GROUP", "ORDER", "BY", "HAVING", "UNION", "ALL", "EXCEPT", "INTERSECT", "JOIN", "INNER", "LEFT",
        "RIGHT", "FULL", "OUTER", "CROSS", "APPLY", "ON", "AS", "INTO", "VALUES", "SET", "OUTPUT", "WHEN", "THEN", "ELSE", "END",
        "ASC", "DESC", "FOR", "WITH", "UPDATE", "DELETE", "INSERT", "MERGE", "USING", "MATCHED", "OVER", "AND", "OR", "NOT", "IS",
        "IN", "LIKE", "BETWEEN", "ESCAPE", "COLLATE", "DISTINCT", "TOP", "PERCENT", "OPTION", "CASE", "NULL", "EXISTS", "IF",
        "BEGIN", "DECLARE", "EXEC", "EXECUTE", "RETURN", "PRINT", "THROW", "RAISERROR", "WHILE", "CREATE", "ALTER", "DROP",
        "TABLE", "PRIMARY", "KEY", "FOREIGN", "REFERENCES", "CONSTRAINT", "DEFAULT", "CHECK", "UNIQUE", "CLUSTERED", "NONCLUSTERED",
        "COMMIT", "ROLLBACK", "TRAN", "TRANSACTION", "TRUNCATE", "USE", "BACKUP", "RESTORE", "DBCC", "GRANT", "DENY", "REVOKE",
        "OFFSET", "FETCH", "PIVOT", "UNPIVOT", "WITHIN", "PARTITION", "UNBOUNDED", "PRECEDING", "FOLLOWING", "CURRENT", "ROWS", "RANGE", "LIMIT", "RETURNING", "IDENTITY_INSERT", "BREAK", "CONTINUE", "GOTO"}

    Private Shared ReadOnly FuncWords As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "LEFT", "RIGHT", "IDENTITY", "UPDATE", "COALESCE", "NULLIF", "CURRENT_TIMESTAMP", "CURRENT_USER", "SESSION_USER", "SYSTEM_USER", "USER"}

    Public Sub New(toks As List(Of Token), start As Integer, Optional [end] As Integer = -1)
        Me.toks = toks : Pos = start : Me.end = If([end] < 0, toks.Count, [end])
    End Sub

    Private Function Peek(Optional k As Integer = 0) As Token
        Return If(Pos + k < [end], toks(Pos + k), Nothing)
    End Function

    Private Function PeekWord(ParamArray w As String()) As Boolean
        Dim t = Peek()
        Return t IsNot Nothing AndAlso t.IsWord(w)
    End Function

    Private Function PeekOp(s As String) As Boolean
        Dim t = Peek()
        Return t IsNot Nothing AndAlso t.IsOp(s)
    End Function

    ''' <summary>True when the token can begin an expression.</summary>
    Public Shared Function CanStart(toks As List(Of Token), i As Integer) As Boolean
        Dim t = toks(i)
        Select Case t.Kind
            Case TokKind.QIdent, TokKind.Str, TokKind.Num, TokKind.Bin, TokKind.Var, TokKind.SysVar : Return True
            Case TokKind.Op : Return t.Text = "(" OrElse t.Text = "-" OrElse t.Text = "~" OrElse t.Text = "+"
            Case TokKind.Ident
                If t.IsWord("CASE", "NULL", "NOT", "EXISTS", "CAST", "CONVERT", "TRY_CAST", "TRY_CONVERT", "CURRENT_TIMESTAMP") Then Return True
                If FuncWords.Contains(t.Text) AndAlso i + 1 < toks.Count AndAlso toks(i + 1).IsOp("(") Then Return True
                Return Not Reserved.Contains(t.Text)
        End Select
        Return False
    End Function

    Public Function ParseExpr() As Node
        Return ParseOr()
    End Function

    Private Function Bin(op As String, l As Node, r As Node) As Node
        Dim n As New Node(NodeKind.Binary) With {.Text = op}
        n.Args.Add(l) : n.Args.Add(r)
        Return n
    End Function

    Private Function ParseOr() As Node
        Dim l = ParseAnd()
        While PeekWord("OR")
            Pos += 1 : l = Bin("OR", l, ParseAnd())
        End While
        Return l
    End Function

    Private Function ParseAnd() As Node
        Dim l = ParseNot()
        While PeekWord("AND")
            Pos += 1 : l = Bin("AND", l, ParseNot())
        End While
        Return l
    End Function

    Private Function ParseNot() As Node
        If PeekWord("NOT") Then
            Pos += 1
            Dim n As New Node(NodeKind.Unary) With {.Text = "NOT"}
            n.Args.Add(ParseNot())
            Return n
        End If
        Return ParseCmp()
    End Function

    Private Function ParseCmp() As Node
        Dim l = ParseAdd()
        Do
            Dim t = Peek()
            If t Is Nothing Then Exit Do
            If t.Kind = TokKind.Op AndAlso {"=", "<>", "!=", "<", ">", "<=", ">=", "!<", "!>"}.Contains(t.Text) Then
                Pos += 1 : l = Bin(t.Text, l, ParseAdd()) : Continue Do
            End If
            Dim neg = False
            If t.IsWord("NOT") AndAlso Peek(1) IsNot Nothing AndAlso Peek(1).IsWord("IN", "LIKE", "BETWEEN") Then neg = True : Pos += 1 : t = Peek()
            If t.IsWord("IS") Then
                Pos += 1
                Dim n As New Node(NodeKind.IsNull)
                If PeekWord("NOT") Then n.Neg = True : Pos += 1
                ' NULL is optional here, so "IS" or "IS NOT" followed by any other token still
                ' builds an IsNull node, where SQL Server raises a syntax error.
                If PeekWord("NULL") Then Pos += 1
                n.Args.Add(l) : l = n : Continue Do
            End If
            If t.IsWord("IN") Then
                Pos += 1
                Dim n As New Node(NodeKind.InList) With {.Neg = neg}
                n.Args.Add(l)
                If PeekOp("(") Then
                    If Peek(1) IsNot Nothing AndAlso Peek(1).IsWord("SELECT", "WITH") Then
                        n.Args.Add(ParsePrimary())
                    Else
                        Pos += 1
                        Do
                            n.Args.Add(ParseExpr())
                            If PeekOp(",") Then Pos += 1 Else Exit Do
                        Loop
                        If PeekOp(")") Then Pos += 1
                    End If
                Else
                    n.Args.Add(ParsePrimary()) ' IN @tablevar is not T-SQL; tolerate a single operand
                End If
                l = n : Continue Do
            End If
            If t.IsWord("LIKE") Then
                Pos += 1
                Dim n As New Node(NodeKind.[Like]) With {.Neg = neg}
                n.Args.Add(l) : n.Args.Add(ParseAdd())
                If PeekWord("ESCAPE") Then Pos += 1 : n.Args.Add(ParseAdd())
                l = n : Continue Do
            End If
            If t.IsWord("BETWEEN") Then
                Pos += 1
                Dim n As New Node(NodeKind.Between) With {.Neg = neg}
                n.Args.Add(l) : n.Args.Add(ParseAdd())
                ' BETWEEN is accepted without its AND, where SQL Server reports a syntax error.
                If PeekWord("AND") Then Pos += 1
                n.Args.Add(ParseAdd())
                l = n : Continue Do
            End If
            If neg Then Pos -= 1
            Exit Do
        Loop
        Return l
    End Function

    Private Function ParseAdd() As Node
        Dim l = ParseMul()
        Do
            Dim t = Peek()
            If t IsNot Nothing AndAlso t.Kind = TokKind.Op AndAlso (t.Text = "+" OrElse t.Text = "-" OrElse t.Text = "&" OrElse t.Text = "|" OrElse t.Text = "^" OrElse t.Text = "||") Then
                Pos += 1 : l = Bin(t.Text, l, ParseMul())
            Else
                Exit Do
            End If
        Loop
        Return l
    End Function

    Private Function ParseMul() As Node
        Dim l = ParseUnary()
        Do
            Dim t = Peek()
            If t IsNot Nothing AndAlso t.Kind = TokKind.Op AndAlso (t.Text = "*" OrElse t.Text = "/" OrElse t.Text = "%") Then
                Pos += 1 : l = Bin(t.Text, l, ParseUnary())
            Else
                Exit Do
            End If
        Loop
        Return l
    End Function

    Private Function ParseUnary() As Node
        Dim t = Peek()
        If t IsNot Nothing AndAlso t.Kind = TokKind.Op AndAlso (t.Text = "-" OrElse t.Text = "+" OrElse t.Text = "~") Then
            Pos += 1
            Dim inner = ParseUnary()
            If t.Text = "+" Then Return inner
            If t.Text = "-" AndAlso inner.Kind = NodeKind.Lit AndAlso inner.Tok IsNot Nothing AndAlso inner.Tok.Kind = TokKind.Num Then
                inner.Text = "-" & inner.Text : Return inner
            End If
            Dim n As New Node(NodeKind.Unary) With {.Text = t.Text}
            n.Args.Add(inner)
            Return n
        End If
        Return Postfix(ParsePrimary())
    End Function

    Private Function Postfix(n As Node) As Node
        Do
            ' The COLLATE keyword and the collation name after it are skipped, so the collation
            ' has no effect here, unlike SQL Server, which applies it to comparisons and sorting.
            If PeekWord("COLLATE") Then
                Pos += 2 : Continue Do
            End If
            ' xml method call on a value: (subquery).value('.', 'nvarchar(max)') keeps the value
            If PeekOp(".") AndAlso Peek(1) IsNot Nothing AndAlso Peek(1).IsWord("value", "query") AndAlso Peek(2) IsNot Nothing AndAlso Peek(2).IsOp("(") Then
                Dim close = MatchParen(toks, Pos + 2)
                Pos = close + 1
                Continue Do
            End If
            Exit Do
        Loop
        Return n
    End Function

    Private Function TakeParenTokens() As List(Of Token)
        Dim close = MatchParen(toks, Pos)
        Dim inner = toks.GetRange(Pos + 1, close - Pos - 1)
        Pos = close + 1
        Return inner
    End Function

    Private Function ParsePrimary() As Node
        Dim t = Peek()
        If t Is Nothing Then Throw New TsqlError(102, "Incorrect syntax near the end of the statement.", 15)
        Select Case t.Kind
            Case TokKind.Num, TokKind.Str, TokKind.Bin
                Pos += 1
                Return New Node(NodeKind.Lit) With {.Tok = t, .Text = t.Text}
            Case TokKind.Var
                Pos += 1
                Return New Node(NodeKind.Var) With {.Tok = t, .Text = t.Text}
            Case TokKind.SysVar
                Pos += 1
                Return New Node(NodeKind.SysVar) With {.Tok = t, .Text = t.Text.Substring(2).ToUpperInvariant()}
            Case TokKind.Op
                If t.Text = "(" Then
                    If Peek(1) IsNot Nothing AndAlso Peek(1).IsWord("SELECT", "WITH") Then
                        Return New Node(NodeKind.Subq) With {.Toks = TakeParenTokens()}
                    End If
                    Pos += 1
                    Dim items As New List(Of Node)
                    Do
                        items.Add(ParseExpr())
                        If PeekOp(",") Then Pos += 1 Else Exit Do
                    Loop
                    ' A missing closing parenthesis is tolerated silently here and in the other
                    ' places that close a list or call, where SQL Server reports a syntax error.
                    If PeekOp(")") Then Pos += 1
                    If items.Count = 1 Then
                        Dim p As New Node(NodeKind.Paren)
                        p.Args.Add(items(0))
                        Return p
                    End If
                    Dim tu As New Node(NodeKind.Tuple)
                    tu.Args.AddRange(items)
                    Return tu
                End If
                If t.Text = "*" Then
                    Pos += 1
                    Return New Node(NodeKind.Star)
                End If
                Throw New TsqlError(102, $"Incorrect syntax near '{t.Text}'.", 15)
        End Select
        ' identifiers and keywords
        If t.Kind = TokKind.Ident Then
            If t.IsWord("NULL") Then Pos += 1 : Return New Node(NodeKind.Lit) With {.Text = "NULL"}
            If t.IsWord("CASE") Then Return ParseCase()
            If t.IsWord("EXISTS") Then
                Pos += 1
                Dim e As New Node(NodeKind.Exists) With {.Toks = TakeParenTokens()}
                Return e
            End If
            If t.IsWord("CAST", "TRY_CAST", "CONVERT", "TRY_CONVERT") AndAlso Peek(1) IsNot Nothing AndAlso Peek(1).IsOp("(") Then Return ParseCast()
            If t.IsWord("CURRENT_TIMESTAMP") Then Pos += 1 : Return New Node(NodeKind.Func) With {.Text = "GETDATE"}
        End If
        ' dotted name, maybe a function call
        Dim n As New Node(NodeKind.Name)
        n.Parts.Add(t) : Pos += 1
        While PeekOp(".")
            Dim nx = Peek(1)
            If nx Is Nothing Then Exit While
            If nx.IsOp(".") Then ' a..b (default schema)
                ' An empty schema in a..b is always filled in as dbo here, while SQL Server uses
                ' the caller's default schema.
                Pos += 1 : n.Parts.Add(New Token(TokKind.Ident, "dbo")) : Continue While
            End If
            If nx.IsOp("*") Then
                Pos += 2
                Dim s As New Node(NodeKind.Star)
                s.Parts.AddRange(n.Parts)
                Return s
            End If
            If Not (nx.IsName) Then Exit While
            Pos += 2 : n.Parts.Add(nx)
        End While
        If PeekOp("(") AndAlso n.Parts.Count >= 1 AndAlso n.Parts.Last().Kind = TokKind.Ident Then
            Dim f As New Node(NodeKind.Func) With {.Text = n.Parts.Last().Text.ToUpperInvariant(), .Parts = n.Parts}
            Dim upper = f.Text
            Pos += 1
            If upper = "DATEADD" OrElse upper = "DATEDIFF" OrElse upper = "DATEPART" OrElse upper = "DATENAME" OrElse upper = "DATEDIFF_BIG" OrElse upper = "DATETRUNC" Then
                Dim part = Peek()
                Pos += 1
                f.Args.Add(New Node(NodeKind.Lit) With {.Tok = New Token(TokKind.Str, If(part.Kind = TokKind.Str, part.Text, part.Text.ToLowerInvariant())), .Text = part.Text})
                If PeekOp(",") Then Pos += 1
            End If
            If PeekWord("DISTINCT") Then f.Distinct = True : Pos += 1
            If PeekWord("ALL") Then Pos += 1
            If Not PeekOp(")") Then
                Do
                    If PeekOp("*") Then
                        Pos += 1 : f.Args.Add(New Node(NodeKind.Star))
                    Else
                        f.Args.Add(ParseExpr())
                    End If
                    If PeekOp(",") Then Pos += 1 Else Exit Do
                Loop
            End If
            If PeekOp(")") Then Pos += 1
            ' The WITHIN GROUP (ORDER BY ...) clause is consumed and discarded, so the ordering
            ' SQL Server applies to aggregates such as STRING_AGG is lost.
            If PeekWord("WITHIN") AndAlso Peek(1) IsNot Nothing AndAlso Peek(1).IsWord("GROUP") Then
                Pos += 2
                TakeParenTokens()
            End If
            If PeekWord("OVER") AndAlso Peek(1) IsNot Nothing AndAlso Peek(1).IsOp("(") Then
                Pos += 1
                f.Over = TakeParenTokens()
            End If
            Return f
        End If
        Return n
    End Function

    Private Function ParseCase() As Node
        Pos += 1
        Dim n As New Node(NodeKind.CaseExpr)
        If Not PeekWord("WHEN") Then
            n.Text = "SIMPLE"
            n.Args.Add(ParseExpr())
        Else
            n.Args.Add(Nothing)
        End If
        While PeekWord("WHEN")
            Pos += 1
            n.Args.Add(ParseExpr())
            If PeekWord("THEN") Then Pos += 1
            n.Args.Add(ParseExpr())
        End While
        If PeekWord("ELSE") Then
            Pos += 1
            n.Neg = True
            n.Args.Add(ParseExpr())
        End If
        ' A CASE without END is accepted, where SQL Server reports a syntax error.
        If PeekWord("END") Then Pos += 1
        Return n
    End Function

    Private Function ParseType() As SqlType
        Dim sb As New StringBuilder()
        Dim t = Peek()
        sb.Append(t.Text) : Pos += 1
        If PeekOp("(") Then
            Dim close = MatchParen(toks, Pos)
            For i = Pos To close
                sb.Append(toks(i).Text)
            Next
            Pos = close + 1
        End If
        Dim ty = SqlType.Parse(sb.ToString())
        If ty Is Nothing Then Throw New TsqlError(243, $"Type {sb} is not a defined system type.")
        Return ty
    End Function

    Private Function ParseCast() As Node
        Dim word = Peek().Text.ToUpperInvariant()
        Pos += 2
        Dim n As New Node(NodeKind.Cast) With {.Text = word}
        If word.EndsWith("CAST") Then
            n.Args.Add(ParseExpr())
            If PeekWord("AS") Then Pos += 1
            n.CastType = ParseType()
        Else
            n.CastType = ParseType()
            If PeekOp(",") Then Pos += 1
            n.Args.Add(ParseExpr())
            If PeekOp(",") Then
                Pos += 1
                n.Args.Add(ParseExpr())
            End If
        End If
        If PeekOp(")") Then Pos += 1
        Return n
    End Function
End Class
