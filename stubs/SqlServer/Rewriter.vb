' T-SQL statement text -> SQLite statement text. Token-level clean-ups (table hints, TOP, COLLATE,
' INSERT without INTO, dbo./brackets), then a walk that parses every expression, types it the way
' SQL Server would, and emits SQLite. Result columns of the top-level SELECT get their T-SQL types
' ("hints") and names here.
Imports System.Text

Public Class Rewritten
    Public Sql As String
    Public Hints As List(Of SqlType)
    Public Names As List(Of String)
End Class

Public Class Rewriter
    Private ReadOnly s As Session
    Private scope As Scope
    Private topHints As List(Of SqlType)
    Private topNames As List(Of String)
    Private recordTop As Boolean
    Private firstPartHints As List(Of SqlType), coerceTo As List(Of SqlType), lastSelectHints As List(Of SqlType)
    ' INSERT: the target column types, for the VALUES or SELECT that starts at insertAt
    Private insertTypes As List(Of SqlType)
    Private insertAt As Integer = -1

    Private Shared ReadOnly HintWords As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "NOLOCK", "UPDLOCK", "HOLDLOCK", "ROWLOCK", "READPAST", "TABLOCK", "TABLOCKX", "XLOCK", "PAGLOCK", "READUNCOMMITTED",
        "READCOMMITTED", "READCOMMITTEDLOCK", "SERIALIZABLE", "REPEATABLEREAD", "NOWAIT", "INDEX", "FORCESEEK", "FORCESCAN", "SNAPSHOT", "NOEXPAND"}

    Public Sub New(session As Session, Optional parent As Scope = Nothing)
        s = session
        scope = New Scope With {.Parent = parent}
    End Sub

    ' ================= entry points =================

    Public Shared Function Query(session As Session, toks As List(Of Token)) As Rewritten
        Dim r As New Rewriter(session)
        r.recordTop = True
        Dim sql = r.Statement(toks)
        Return New Rewritten With {.Sql = sql, .Hints = r.topHints, .Names = r.topNames}
    End Function

    ''' <summary>An expression alone (for IF conditions, SET @v, DECLARE @v = ...): SQLite text and T-SQL type.</summary>
    Public Shared Function Expression(session As Session, toks As List(Of Token), ByRef type As SqlType) As String
        Dim r As New Rewriter(session)
        Dim clean = r.Clean(toks)
        Dim p As New ExprParser(clean, 0)
        Dim n = p.ParseExpr()
        If p.Pos < clean.Count Then Throw New TsqlError(102, $"Incorrect syntax near '{clean(p.Pos).Text}'.", 15)
        type = r.TypeOf_(n)
        Return r.Emit(n)
    End Function

    ' ================= token clean-up =================

    Public Function Clean(input As List(Of Token)) As List(Of Token)
        Dim t As New List(Of Token)(input)
        Dim i = 0
        While i < t.Count
            Dim k = t(i)
            ' WITH (NOLOCK ...) table hints, and old-style (NOLOCK)
            If k.IsWord("WITH") AndAlso i + 2 < t.Count AndAlso t(i + 1).IsOp("(") AndAlso HintWords.Contains(t(i + 2).Text) Then
                Dim close = MatchParen(t, i + 1)
                t.RemoveRange(i, close - i + 1) : Continue While
            End If
            If k.IsOp("(") AndAlso i > 0 AndAlso t(i - 1).IsName AndAlso i + 2 < t.Count AndAlso HintWords.Contains(t(i + 1).Text) AndAlso t(i + 1).Kind = TokKind.Ident AndAlso (t(i + 2).IsOp(")") OrElse t(i + 2).IsOp(",")) AndAlso Not t(i + 1).IsWord("INDEX") Then
                Dim close = MatchParen(t, i)
                t.RemoveRange(i, close - i + 1) : Continue While
            End If
            ' COLLATE and its collation name are dropped, so the expression compares and sorts as
            ' SQLite does by default. SQL Server compares and sorts by the named collation.
            If k.IsWord("COLLATE") AndAlso i + 1 < t.Count Then
                t.RemoveRange(i, 2) : Continue While
            End If
            ' OPTION (...) query hints are removed whole, so a hint such as MAXRECURSION has no
            ' effect here.
            If k.IsWord("OPTION") AndAlso i + 1 < t.Count AndAlso t(i + 1).IsOp("(") Then
                Dim close = MatchParen(t, i + 1)
                t.RemoveRange(i, close - i + 1) : Continue While
            End If
            If k.IsWord("INSERT") AndAlso i + 1 < t.Count AndAlso Not t(i + 1).IsWord("INTO") AndAlso Not (i > 0 AndAlso t(i - 1).IsWord("THEN")) Then
                t.Insert(i + 1, New Token(TokKind.Ident, "INTO"))
            End If
            If k.IsWord("DELETE") AndAlso i + 1 < t.Count AndAlso Not t(i + 1).IsWord("FROM") AndAlso Not t(i + 1).IsWord("TOP") AndAlso Not (i > 0 AndAlso t(i - 1).IsWord("THEN")) AndAlso t(i + 1).IsName Then
                ' DELETE t WHERE ... (no FROM) unless it is DELETE alias FROM ...
                Dim hasFrom = False
                Dim j = i + 2
                While j < t.Count AndAlso t(j).IsName OrElse (j < t.Count AndAlso t(j).IsOp("."))
                    j += 1
                End While
                If j < t.Count AndAlso t(j).IsWord("FROM") Then hasFrom = True
                If Not hasFrom Then t.Insert(i + 1, New Token(TokKind.Ident, "FROM"))
            End If
            i += 1
        End While
        ApplyStar.Expand(t, s)
        Applies.Rewrite(t)
        ValuesRows.Rewrite(t)
        XmlMethods.Rewrite(t)
        ' SELECT ... TOP n -> LIMIT n at the end of that query block
        i = 0
        While i < t.Count
            If t(i).IsWord("SELECT") Then
                Dim j = i + 1
                If j < t.Count AndAlso t(j).IsWord("DISTINCT", "ALL") Then j += 1
                If j < t.Count AndAlso t(j).IsWord("TOP") Then
                    Dim limitToks As New List(Of Token)
                    Dim e = j + 1
                    If t(e).IsOp("(") Then
                        Dim close = MatchParen(t, e)
                        limitToks.AddRange(t.GetRange(e, close - e + 1))
                        e = close + 1
                    Else
                        limitToks.Add(t(e)) : e += 1
                    End If
                    ' PERCENT and WITH TIES are dropped and only the count is kept. TOP 10 PERCENT
                    ' over 200 rows gives 10 rows here where SQL Server gives 20, and WITH TIES
                    ' adds none of the extra rows that tie with the last one in the ORDER BY.
                    If e < t.Count AndAlso t(e).IsWord("PERCENT") Then e += 1
                    If e + 1 < t.Count AndAlso t(e).IsWord("WITH") AndAlso t(e + 1).IsWord("TIES") Then e += 2
                    t.RemoveRange(j, e - j)
                    ' find end of this block
                    Dim depth = 0, k = j
                    While k < t.Count
                        If t(k).IsOp("(") Then depth += 1
                        If t(k).IsOp(")") Then
                            If depth = 0 Then Exit While
                            depth -= 1
                        End If
                        If depth = 0 AndAlso (t(k).IsWord("UNION", "EXCEPT", "INTERSECT") OrElse t(k).IsOp(";") OrElse (t(k).IsWord("FOR") AndAlso k + 1 < t.Count AndAlso t(k + 1).IsWord("XML"))) Then Exit While
                        k += 1
                    End While
                    t.Insert(k, New Token(TokKind.Ident, "LIMIT"))
                    t.InsertRange(k + 1, limitToks)
                    Dim partEnd = k + 1 + limitToks.Count
                    Dim inUnion = (partEnd < t.Count AndAlso t(partEnd).IsWord("UNION", "EXCEPT", "INTERSECT")) OrElse (i > 0 AndAlso t(i - 1).IsWord("UNION", "ALL", "EXCEPT", "INTERSECT"))
                    If inUnion Then
                        ' SQLite allows LIMIT only after the whole compound select: make this part a sub-select
                        t.Insert(partEnd, New Token(TokKind.Op, ")"))
                        t.InsertRange(i, {New Token(TokKind.Ident, "SELECT"), New Token(TokKind.Op, "*"), New Token(TokKind.Ident, "FROM"), New Token(TokKind.Op, "(")})
                        i += 4
                    End If
                End If
            End If
            i += 1
        End While
        Return t
    End Function

    ' ================= statement walk =================

    ''' <summary>Rewrites one statement (or a nested query) to SQLite text.</summary>
    Public Function Statement(input As List(Of Token)) As String
        Dim t = Clean(input)
        CollectScope(t)
        Dim sb As New StringBuilder()
        Dim i = 0
        Dim firstSelect = True
        While i < t.Count
            Dim k = t(i)
            If k.IsWord("VALUES") AndAlso i = insertAt Then
                sb.Append(" VALUES")
                Do
                    Dim p As New ExprParser(t, i + 1)
                    Dim n = p.ParseExpr() : i = p.Pos
                    Dim items = If(n.Kind = NodeKind.Tuple, n.Args, New List(Of Node) From {If(n.Kind = NodeKind.Paren, n.Args(0), n)})
                    sb.Append(" (" & String.Join(", ", items.Select(Function(x, j) EmitAs(x, If(j < insertTypes.Count, insertTypes(j), Nothing)))) & ")")
                    If i < t.Count AndAlso t(i).IsOp(",") Then sb.Append(",") Else Exit Do
                Loop
                Continue While
            End If
            If k.IsWord("SELECT") Then
                sb.Append(" SELECT")
                Dim forInsert = i = insertAt
                i += 1
                Dim laterPart = UnionTypes.IsLaterPart(t, i - 1) : coerceTo = If(laterPart, firstPartHints, Nothing)
                If i < t.Count AndAlso t(i).IsWord("DISTINCT", "ALL") Then sb.Append(" " & t(i).Text) : i += 1
                i = SelectList(t, i, sb, recordTop AndAlso firstSelect, If(forInsert, insertTypes, Nothing))
                If Not laterPart Then firstPartHints = lastSelectHints
                firstSelect = False
                Continue While
            End If
            If k.IsWord("SET") AndAlso PrevIsUpdateTarget(t, i) Then
                sb.Append(" SET")
                i = SetList(t, i + 1, sb)
                Continue While
            End If
            If k.IsWord("INTO") AndAlso i > 0 AndAlso t(i - 1).IsWord("INSERT") Then
                sb.Append(" INTO ")
                Dim nameNode = New Node(NodeKind.Name)
                Dim j = i + 1
                If t(j).Kind = TokKind.Var Then
                    sb.Append(EmitVarTable(t(j))) : j += 1
                Else
                    nameNode.Parts.Add(t(j)) : j += 1
                    While j + 1 < t.Count AndAlso t(j).IsOp(".")
                        If t(j + 1).IsOp(".") Then nameNode.Parts.Add(New Token(TokKind.Ident, "dbo")) : j += 1 : Continue While
                        nameNode.Parts.Add(t(j + 1)) : j += 2
                    End While
                    sb.Append(EmitTableName(nameNode.Parts))
                End If
                Dim cols As List(Of List(Of Token)) = Nothing
                If j < t.Count AndAlso t(j).IsOp("(") AndAlso Not (j + 1 < t.Count AndAlso t(j + 1).IsWord("SELECT", "WITH")) Then
                    Dim close = MatchParen(t, j)
                    cols = SplitCommas(t, j + 1, close)
                    sb.Append(" (" & String.Join(", ", cols.Select(Function(c) Quote(c.Last().Text))) & ")")
                    j = close + 1
                End If
                ' string values for date columns are stored converted, as SQL Server converts them
                Dim ti = LookupTable(If(nameNode.Parts.Count > 0, nameNode.Parts, New List(Of Token) From {t(i + 1)}))
                If ti IsNot Nothing Then
                    insertAt = j
                    insertTypes = If(cols IsNot Nothing, cols.Select(Function(c) ti.Column(c.Last().Text)?.Type).ToList(),
                                     ti.Columns.Where(Function(c) Not c.IsIdentity).Select(Function(c) c.Type).ToList())
                End If
                i = j
                Continue While
            End If
            If ExprParser.CanStart(t, i) Then
                Dim p As New ExprParser(t, i)
                Dim n = p.ParseExpr()
                sb.Append(" "c).Append(Emit(n))
                i = p.Pos
                Continue While
            End If
            If k.IsOp("*") Then sb.Append(" *") : i += 1 : Continue While
            sb.Append(" "c).Append(Render(k))
            i += 1
        End While
        Return sb.ToString().Trim()
    End Function

    Private Shared Function PrevIsUpdateTarget(t As List(Of Token), i As Integer) As Boolean
        For j = i - 1 To 0 Step -1
            If t(j).IsWord("UPDATE") Then Return True
            If t(j).IsWord("SELECT", "FROM", "WHERE", "SET", "VALUES") OrElse t(j).IsOp("(") OrElse t(j).IsOp(")") Then Return False
        Next
        Return False
    End Function

    Private Function SetList(t As List(Of Token), i As Integer, sb As StringBuilder) As Integer
        Dim first = True
        While i < t.Count
            If t(i).IsWord("FROM", "WHERE", "OUTPUT", "RETURNING") OrElse t(i).IsOp(";") OrElse t(i).IsOp(")") Then Exit While
            If Not first Then sb.Append(",")
            first = False
            ' target: [alias.]col or @var
            Dim targetEnd = i
            While targetEnd + 2 < t.Count AndAlso t(targetEnd + 1).IsOp(".")
                targetEnd += 2
            End While
            Dim target = t(targetEnd)
            Dim op = t(targetEnd + 1).Text
            Dim p As New ExprParser(t, targetEnd + 2)
            Dim rhs = p.ParseExpr()
            Dim colName = Quote(target.Text)
            Dim rhsSql = If(op = "=", EmitAs(rhs, scope.Resolve(If(targetEnd > i, t(targetEnd - 2).Text, Nothing), target.Text)), Emit(rhs))
            If op.Length = 2 AndAlso op.EndsWith("=") Then
                Dim colType = scope.Resolve(Nothing, target.Text)
                If op = "+=" AndAlso colType IsNot Nothing AndAlso colType.IsString Then
                    ' A NULL string column becomes just the added text here. In SQL Server, with
                    ' the default CONCAT_NULL_YIELDS_NULL ON, col += 'x' on a NULL column leaves
                    ' it NULL.
                    rhsSql = $"ifnull({colName},'') || ({rhsSql})"
                Else
                    rhsSql = $"{colName} {op.Substring(0, 1)} ({rhsSql})"
                End If
            End If
            sb.Append(" " & colName & " = " & rhsSql)
            i = p.Pos
            If i < t.Count AndAlso t(i).IsOp(",") Then i += 1
        End While
        Return i
    End Function

    ''' <summary>Select list up to FROM/INTO/WHERE/...; converts alias = expr, records types and names.</summary>
    Private Function SelectList(t As List(Of Token), i As Integer, sb As StringBuilder, record As Boolean, Optional targetTypes As List(Of SqlType) = Nothing) As Integer
        Dim hints As New List(Of SqlType), names As New List(Of String)
        Dim hasStar = False
        Dim first = True
        While i < t.Count
            Dim k = t(i)
            If k.IsWord("FROM", "INTO", "WHERE", "GROUP", "HAVING", "ORDER", "UNION", "EXCEPT", "INTERSECT", "FOR", "LIMIT", "OPTION") OrElse k.IsOp(")") OrElse k.IsOp(";") Then Exit While
            If Not first Then sb.Append(",")
            first = False
            Dim aliasName As String = Nothing
            Dim n As Node
            ' alias = expr (not @var = expr, which the interpreter handles)
            If k.IsName AndAlso i + 1 < t.Count AndAlso t(i + 1).IsOp("=") Then
                aliasName = k.Text
                Dim p As New ExprParser(t, i + 2)
                n = p.ParseExpr() : i = p.Pos
            ElseIf k.Kind = TokKind.Str AndAlso i + 1 < t.Count AndAlso t(i + 1).IsOp("=") Then
                aliasName = k.Text
                Dim p As New ExprParser(t, i + 2)
                n = p.ParseExpr() : i = p.Pos
            ElseIf k.IsOp("*") Then
                n = New Node(NodeKind.Star) : i += 1
            Else
                Dim p As New ExprParser(t, i)
                n = p.ParseExpr() : i = p.Pos
            End If
            If i < t.Count AndAlso t(i).IsWord("AS") Then
                aliasName = t(i + 1).Text : i += 2
            ElseIf i < t.Count AndAlso (t(i).Kind = TokKind.QIdent OrElse (t(i).Kind = TokKind.Ident AndAlso Not ExprParser.Reserved.Contains(t(i).Text)) OrElse t(i).Kind = TokKind.Str) Then
                aliasName = t(i).Text : i += 1
            End If
            If n.Kind = NodeKind.Star Then
                ' expand the types of * / t.* when every source is a known table
                Dim starTables = If(n.Parts.Count = 0, scope.Sources.ToList(), New List(Of TableInfo) From {scope.TableOf(n.Parts.Last().Text)})
                If starTables.Count > 0 AndAlso starTables.All(Function(x) x IsNot Nothing) Then
                    For Each st In starTables
                        For Each c In st.Columns
                            hints.Add(c.Type) : names.Add(c.Name)
                        Next
                    Next
                Else
                    hasStar = True
                End If
                sb.Append(" " & Emit(n))
            Else
                Dim ty = TypeOf_(n)
                sb.Append(" " & UnionTypes.Coerce(EmitAs(n, If(targetTypes IsNot Nothing AndAlso hints.Count < targetTypes.Count, targetTypes(hints.Count), Nothing)), coerceTo, hints.Count))
                hints.Add(ty)
                names.Add(If(aliasName, If(n.Kind = NodeKind.Name, n.Parts.Last().Text, "")))
                If aliasName IsNot Nothing Then sb.Append(" AS " & Quote(aliasName))
            End If
            If i < t.Count AndAlso t(i).IsOp(",") Then i += 1 Else Exit While
        End While
        lastSelectHints = If(hasStar, Nothing, hints)
        If record Then
            If hasStar Then
                topHints = Nothing : topNames = Nothing
            Else
                topHints = hints : topNames = names
            End If
        End If
        Return i
    End Function

    ' ================= scope =================

    ''' <summary>Registers the tables, aliases, derived tables and CTEs of this statement for column typing.</summary>
    Private Sub CollectScope(t As List(Of Token))
        Dim depth = 0
        Dim i = 0
        ' CTEs: WITH name [(cols)] AS ( ... ), ...
        If t.Count > 0 AndAlso t(0).IsWord("WITH") Then
            i = 1
            While i < t.Count AndAlso t(i).IsName
                Dim name = t(i).Text
                i += 1
                Dim colNames As List(Of String) = Nothing
                If t(i).IsOp("(") Then
                    Dim c = MatchParen(t, i)
                    colNames = SplitCommas(t, i + 1, c).Select(Function(x) x.Last().Text).ToList()
                    i = c + 1
                End If
                If t(i).IsWord("AS") Then i += 1
                If Not t(i).IsOp("(") Then Exit While
                Dim close = MatchParen(t, i)
                Dim inner = t.GetRange(i + 1, close - i - 1)
                scope.Ctes(name) = DerivedTypes(inner, colNames)
                i = close + 1
                If i < t.Count AndAlso t(i).IsOp(",") Then i += 1 Else Exit While
            End While
        End If
        For j = 0 To t.Count - 1
            Dim k = t(j)
            If k.IsOp("(") Then depth += 1 : Continue For
            If k.IsOp(")") Then depth -= 1 : Continue For
            If depth <> 0 Then Continue For
            If k.IsWord("FROM", "JOIN", "UPDATE", "INTO", "USING", "APPLY", "MERGE") OrElse (k.IsOp(",") AndAlso InFromClause(t, j)) Then
                Dim p = j + 1
                If p < t.Count AndAlso t(p).IsWord("TOP") Then Continue For
                If p >= t.Count Then Continue For
                If t(p).IsOp("(") Then
                    Dim close = MatchParen(t, p)
                    Dim inner = t.GetRange(p + 1, close - p - 1)
                    Dim q = close + 1
                    If q < t.Count AndAlso t(q).IsWord("AS") Then q += 1
                    If q < t.Count AndAlso t(q).IsName AndAlso Not ExprParser.Reserved.Contains(t(q).Text) OrElse (q < t.Count AndAlso t(q).Kind = TokKind.QIdent) Then
                        Dim derivedAlias = t(q).Text
                        Dim colNames As List(Of String) = Nothing
                        If q + 1 < t.Count AndAlso t(q + 1).IsOp("(") Then
                            Dim c2 = MatchParen(t, q + 1)
                            colNames = SplitCommas(t, q + 2, c2).Select(Function(x) x.Last().Text).ToList()
                        End If
                        If inner.Count > 0 AndAlso inner(0).IsWord("SELECT", "WITH") Then
                            scope.Sources.Add(Nothing)
                            Dim d = DerivedTypes(inner, colNames)
                            scope.Entries.Add(Tuple.Create(derivedAlias, CType(Function(col As String) If(d.ContainsKey(col), d(col), Nothing), Func(Of String, SqlType))))
                        End If
                    End If
                    Continue For
                End If
                Dim parts As New List(Of Token)
                If t(p).Kind = TokKind.Var Then
                    parts.Add(t(p)) : p += 1
                Else
                    While p < t.Count AndAlso t(p).IsName
                        parts.Add(t(p)) : p += 1
                        If p < t.Count AndAlso t(p).IsOp(".") Then
                            p += 1
                            If p < t.Count AndAlso t(p).IsOp(".") Then p += 1
                        Else
                            Exit While
                        End If
                    End While
                End If
                If parts.Count = 0 Then Continue For
                If p < t.Count AndAlso t(p).IsOp("(") AndAlso Not k.IsWord("INTO") Then Continue For ' function
                If p < t.Count AndAlso t(p).IsWord("AS") Then p += 1
                Dim aliasName = parts.Last().Text
                If p < t.Count AndAlso (t(p).Kind = TokKind.QIdent OrElse (t(p).Kind = TokKind.Ident AndAlso Not ExprParser.Reserved.Contains(t(p).Text))) Then aliasName = t(p).Text
                AddTableToScope(parts, aliasName)
            End If
        Next
    End Sub

    Private Shared Function InFromClause(t As List(Of Token), j As Integer) As Boolean
        Dim depth = 0
        For x = j - 1 To 0 Step -1
            If t(x).IsOp(")") Then depth += 1
            If t(x).IsOp("(") Then
                If depth = 0 Then Return False
                depth -= 1
            End If
            If depth = 0 Then
                If t(x).IsWord("FROM") Then Return True
                If t(x).IsWord("SELECT", "WHERE", "SET", "ON", "GROUP", "ORDER", "VALUES") Then Return False
            End If
        Next
        Return False
    End Function

    Private Sub AddTableToScope(parts As List(Of Token), aliasName As String)
        Dim cte = If(parts.Count = 1, scope.Cte(parts(0).Text), Nothing)
        If cte IsNot Nothing Then
            scope.Sources.Add(Nothing)
            scope.Entries.Add(Tuple.Create(aliasName, CType(Function(col As String) If(cte.ContainsKey(col), cte(col), Nothing), Func(Of String, SqlType))))
            Return
        End If
        Dim ti = LookupTable(parts)
        If ti Is Nothing Then Return
        scope.Tables(aliasName) = ti
        scope.Sources.Add(ti)
        scope.Entries.Add(Tuple.Create(aliasName, CType(Function(col As String)
                                                             Dim c = ti.Column(col)
                                                             Return If(c Is Nothing, Nothing, c.Type)
                                                         End Function, Func(Of String, SqlType))))
    End Sub

    Public Function LookupTable(parts As List(Of Token)) As TableInfo
        Try
            Dim name = parts.Last().Text
            If parts.Last().Kind = TokKind.Var Then
                Dim v As Variable = Nothing
                If s.Vars.TryGetValue(name, v) AndAlso v.TableName IsNot Nothing Then Return Catalog.GetTable(s.Cn, s.DbPath, v.TableName, "temp")
                Return Nothing
            End If
            If name.StartsWith("#") OrElse (parts.Count = 1 AndAlso s.TriggerStack.Count > 0 AndAlso (name.Equals("inserted", StringComparison.OrdinalIgnoreCase) OrElse name.Equals("deleted", StringComparison.OrdinalIgnoreCase))) Then Return Catalog.GetTable(s.Cn, s.DbPath, name, "temp")
            If parts.Count >= 2 AndAlso (parts(parts.Count - 2).Text.Equals("sys", StringComparison.OrdinalIgnoreCase) OrElse parts(parts.Count - 2).Text.Equals("INFORMATION_SCHEMA", StringComparison.OrdinalIgnoreCase)) Then
                Return SystemViews.Shape(parts(parts.Count - 2).Text, name)
            End If
            If parts.Count >= 3 Then
                Dim db = parts(parts.Count - 3).Text
                If Not db.Equals(s.Database, StringComparison.OrdinalIgnoreCase) Then
                    Dim schemaAlias = s.Interp.AttachDatabase(db)
                    Return Catalog.GetTable(s.Cn, s.DbPath & "|" & schemaAlias, name, schemaAlias)
                End If
            End If
            Return Catalog.GetTable(s.Cn, s.DbPath, name)
        Catch ex As TsqlError
            Return Nothing
        End Try
    End Function

    ''' <summary>Column name -> T-SQL type for a derived table or CTE.</summary>
    Private Function DerivedTypes(inner As List(Of Token), colNames As List(Of String)) As Dictionary(Of String, SqlType)
        Dim d As New Dictionary(Of String, SqlType)(StringComparer.OrdinalIgnoreCase)
        Try
            Dim r As New Rewriter(s, scope) With {.recordTop = True}
            r.scope.Ctes.Clear()
            For Each kv In scope.Ctes : r.scope.Ctes(kv.Key) = kv.Value : Next
            r.Statement(inner)
            If r.topHints IsNot Nothing Then
                For i = 0 To r.topHints.Count - 1
                    Dim name = If(colNames IsNot Nothing AndAlso i < colNames.Count, colNames(i), r.topNames(i))
                    If name <> "" AndAlso Not d.ContainsKey(name) Then d(name) = r.topHints(i)
                Next
            End If
        Catch
        End Try
        Return d
    End Function

    ' ================= typing =================

    Public Function TypeOf_(n As Node) As SqlType
        If n Is Nothing Then Return Nothing
        If n.Typed Then Return n.Type
        n.Type = Infer(n)
        n.Typed = True
        Return n.Type
    End Function

    Private Function Infer(n As Node) As SqlType
        Select Case n.Kind
            Case NodeKind.Lit
                If n.Text = "NULL" AndAlso n.Tok Is Nothing Then Return Nothing
                Select Case n.Tok.Kind
                    ' Every string literal is typed nvarchar here, whereas SQL Server types a
                    ' literal without the N prefix as varchar.
                    Case TokKind.Str : Return SqlType.NVarChar(Math.Max(1, n.Tok.Text.Length))
                    Case TokKind.Bin : Return New SqlType("varbinary", Math.Max(1, n.Tok.Text.Length \ 2))
                    Case Else
                        Dim txt = n.Text.TrimStart("-"c)
                        If txt.Contains("e") OrElse txt.Contains("E") Then Return SqlType.Float
                        If txt.Contains(".") Then
                            Dim sc = txt.Length - txt.IndexOf("."c) - 1
                            Return SqlType.Dec(Math.Max(txt.Replace(".", "").TrimStart("0"c).Length, sc + 1), sc)
                        End If
                        Dim l As Long
                        If Long.TryParse(txt, l) AndAlso l <= Integer.MaxValue Then Return SqlType.Int
                        Return SqlType.Dec(Math.Min(38, txt.Length), 0)
                End Select
            Case NodeKind.Var
                Dim v As Variable = Nothing
                If s.Vars.TryGetValue(n.Text, v) Then Return v.Type
                Return Nothing
            Case NodeKind.SysVar
                Select Case n.Text
                    Case "IDENTITY" : Return SqlType.Identity
                    Case "VERSION", "SERVERNAME", "SERVICENAME", "LANGUAGE" : Return SqlType.NVarChar(128)
                    Case Else : Return SqlType.Int
                End Select
            Case NodeKind.Name
                If n.Parts.Count >= 2 Then Return scope.Resolve(n.Parts(n.Parts.Count - 2).Text, n.Parts.Last().Text)
                Return scope.Resolve(Nothing, n.Parts(0).Text)
            Case NodeKind.Paren : Return TypeOf_(n.Args(0))
            Case NodeKind.Cast : Return n.CastType
            Case NodeKind.CaseExpr
                Dim t As SqlType = Nothing
                For i = 2 To n.Args.Count - 1 Step 2
                    t = SqlType.Higher(t, TypeOf_(n.Args(i)))
                Next
                If n.Neg Then t = SqlType.Higher(t, TypeOf_(n.Args.Last()))
                Return t
            Case NodeKind.Subq
                If ForXml.IsForXmlPath(n.Toks) Then Return SqlType.NVarCharMax
                Try
                    Dim r As New Rewriter(s, scope) With {.recordTop = True}
                    r.Statement(n.Toks)
                    If r.topHints IsNot Nothing AndAlso r.topHints.Count > 0 Then Return r.topHints(0)
                Catch
                End Try
                Return Nothing
            Case NodeKind.Exists, NodeKind.InList, NodeKind.Between, NodeKind.[Like], NodeKind.IsNull : Return SqlType.Bit
            Case NodeKind.Unary
                If n.Text = "NOT" Then Return SqlType.Bit
                Return TypeOf_(n.Args(0))
            Case NodeKind.Binary
                Dim l = TypeOf_(n.Args(0)), r = TypeOf_(n.Args(1))
                Select Case n.Text
                    Case "+", "-", "*", "/", "%"
                        If n.Text = "+" AndAlso ((l IsNot Nothing AndAlso l.IsString) OrElse (r IsNot Nothing AndAlso r.IsString)) Then
                            If l IsNot Nothing AndAlso r IsNot Nothing AndAlso l.IsString AndAlso r.IsString Then
                                Return SqlType.NVarChar(If(l.Length < 0 OrElse r.Length < 0, -1, l.Length + r.Length))
                            End If
                            ' A string added to a non-string is typed nvarchar(4000) here. SQL
                            ' Server converts the string to the numeric side's type because
                            ' numbers rank higher in data type precedence, so '5' + 1 is the int
                            ' 6.
                            Return SqlType.NVarChar(4000)
                        End If
                        If l IsNot Nothing AndAlso l.IsDate Then Return l
                        If l Is Nothing OrElse r Is Nothing Then Return If(l, r)
                        If l.IsExact AndAlso r.IsExact OrElse (l.IsExact AndAlso r.IsInteger) OrElse (l.IsInteger AndAlso r.IsExact) Then
                            Dim lp = If(l.IsInteger, 10, l.Precision), ls = If(l.IsInteger, 0, l.Scale)
                            Dim rp = If(r.IsInteger, 10, r.Precision), rs = If(r.IsInteger, 0, r.Scale)
                            If l.Name.EndsWith("money") AndAlso (r.Name.EndsWith("money") OrElse r.IsInteger) AndAlso n.Text <> "/" Then Return SqlType.Money
                            Select Case n.Text
                                ' The precision is not capped: decimal(38,2) * decimal(38,2) gives
                                ' decimal(77,4) here, while SQL Server caps precision at 38.
                                Case "*" : Return SqlType.Dec(lp + rp + 1, Math.Min(ls + rs, 38))
                                ' The precision here is always 38 and the scale is max(6, s1 + p2
                                ' + 1) capped at 20. For decimal(10,2) / decimal(5,2) this gives
                                ' decimal(38,8), where SQL Server gives decimal(18,8) because it
                                ' also derives the precision from both operands.
                                Case "/" : Return SqlType.Dec(38, Math.Min(Math.Max(6, ls + rp + 1), 20))
                                ' The precision is not capped: decimal(38,0) + int gives max(0,0)
                                ' + max(38,10) + 1 = decimal(39,0) here, while SQL Server caps it
                                ' at 38.
                                Case Else : Return SqlType.Dec(Math.Max(ls, rs) + Math.Max(lp - ls, rp - rs) + 1, Math.Max(ls, rs))
                            End Select
                        End If
                        If l.Name = "bit" AndAlso r.Name = "bit" Then Return SqlType.Int
                        Return SqlType.Higher(l, r)
                    Case "&", "|", "^" : Return SqlType.Higher(l, r)
                    Case "||" : Return SqlType.NVarCharMax
                    Case Else : Return SqlType.Bit
                End Select
            Case NodeKind.Func : Return FuncType(n)
        End Select
        Return Nothing
    End Function

    Private Function FuncType(n As Node) As SqlType
        Dim a0 = If(n.Args.Count > 0, TypeOf_(n.Args(0)), Nothing)
        Select Case n.Text
            Case "COUNT", "LEN", "CHARINDEX", "PATINDEX", "DATEDIFF", "DATEPART", "YEAR", "MONTH", "DAY", "DATALENGTH", "OBJECT_ID",
                 "DB_ID", "ERROR_NUMBER", "ERROR_SEVERITY", "ERROR_STATE", "ERROR_LINE", "XACT_STATE", "UNICODE", "ASCII", "CHECKSUM",
                 "BINARY_CHECKSUM", "CHECKSUM_AGG", "IS_SRVROLEMEMBER", "IS_MEMBER", "HAS_PERMS_BY_NAME", "COLUMNPROPERTY", "OBJECTPROPERTY",
                 "INDEXPROPERTY", "ISDATE", "ISNUMERIC", "SCHEMA_ID", "TYPE_ID", "USER_ID", "SUSER_ID", "HAS_DBACCESS", "ISJSON", "@@SPID"
                Return SqlType.Int
            Case "COL_LENGTH" : Return SqlType.SmallInt
            Case "COUNT_BIG", "ROW_NUMBER", "RANK", "DENSE_RANK", "NTILE", "DATEDIFF_BIG" : Return SqlType.BigInt
            Case "SUM"
                If a0 Is Nothing Then Return Nothing
                If a0.IsExact AndAlso Not a0.Name.EndsWith("money") Then Return SqlType.Dec(38, a0.Scale)
                If a0.Name = "tinyint" OrElse a0.Name = "smallint" OrElse a0.Name = "bit" Then Return SqlType.Int
                Return a0
            Case "AVG"
                If a0 Is Nothing Then Return Nothing
                If a0.IsExact AndAlso Not a0.Name.EndsWith("money") Then Return SqlType.Dec(38, Math.Max(6, a0.Scale))
                If a0.Name = "tinyint" OrElse a0.Name = "smallint" Then Return SqlType.Int
                Return a0
            Case "MIN", "MAX", "ABS", "ROUND", "LAG", "LEAD", "FIRST_VALUE", "LAST_VALUE", "SIGN" : Return a0
            Case "FLOOR", "CEILING"
                If a0 IsNot Nothing AndAlso a0.IsExact AndAlso Not a0.Name.EndsWith("money") Then Return SqlType.Dec(a0.Precision, 0)
                Return a0
            Case "POWER", "SQRT", "LOG", "LOG10", "EXP", "PI", "RAND", "SQUARE", "STDEV", "STDEVP", "VAR", "VARP"
                Return If(n.Text = "POWER" AndAlso a0 IsNot Nothing, a0, SqlType.Float)
            Case "ISNULL", "NULLIF" : Return If(a0, If(n.Args.Count > 1, TypeOf_(n.Args(1)), Nothing))
            Case "COALESCE"
                Dim t As SqlType = Nothing
                For Each a In n.Args : t = SqlType.Higher(t, TypeOf_(a)) : Next
                Return t
            Case "IIF" : Return SqlType.Higher(TypeOf_(n.Args(1)), TypeOf_(n.Args(2)))
            Case "GETDATE", "GETUTCDATE", "CURRENT_TIMESTAMP", "DATETIMEFROMPARTS", "SMALLDATETIMEFROMPARTS" : Return SqlType.DateTime
            ' SYSDATETIMEOFFSET is typed datetime2(7) here, whereas SQL Server returns
            ' datetimeoffset(7).
            Case "SYSDATETIME", "SYSUTCDATETIME", "SYSDATETIMEOFFSET" : Return New SqlType("datetime2", 0, 0, 7)
            Case "DATEADD"
                Dim t = If(n.Args.Count > 2, TypeOf_(n.Args(2)), Nothing)
                Return If(t Is Nothing OrElse t.IsString OrElse Not t.IsDate, SqlType.DateTime, t)
            Case "EOMONTH", "DATEFROMPARTS" : Return SqlType.DateOnly
            Case "DATETRUNC" : Return If(n.Args.Count > 1, TypeOf_(n.Args(1)), SqlType.DateTime)
            Case "NEWID", "NEWSEQUENTIALID" : Return SqlType.Guid
            Case "SCOPE_IDENTITY", "IDENT_CURRENT", "IDENT_SEED", "IDENT_INCR" : Return SqlType.Identity
            Case "HASHBYTES" : Return New SqlType("varbinary", 8000)
            Case "LEFT", "RIGHT", "SUBSTRING"
                Dim len = 4000
                If n.Args.Count >= 2 AndAlso n.Args.Last().Kind = NodeKind.Lit Then Integer.TryParse(n.Args.Last().Text, len)
                Return SqlType.NVarChar(If(a0 IsNot Nothing AndAlso a0.IsString AndAlso a0.Length > 0, Math.Min(a0.Length, Math.Max(1, len)), Math.Max(1, len)))
            Case "UPPER", "LOWER", "LTRIM", "RTRIM", "TRIM", "REVERSE"
                Return If(a0 IsNot Nothing AndAlso a0.IsString, SqlType.NVarChar(a0.Length), SqlType.NVarChar(4000))
            Case "DB_NAME", "OBJECT_NAME", "APP_NAME", "HOST_NAME", "SUSER_SNAME", "SUSER_NAME", "USER_NAME", "SCHEMA_NAME", "COL_NAME",
                 "ORIGINAL_LOGIN", "CURRENT_USER", "SESSION_USER", "SYSTEM_USER", "USER", "SERVERPROPERTY", "DATABASEPROPERTYEX",
                 "ERROR_PROCEDURE", "TYPE_NAME", "OBJECT_SCHEMA_NAME", "CONNECTIONPROPERTY", "SESSIONPROPERTY"
                Return SqlType.NVarChar(128)
            Case "QUOTENAME" : Return SqlType.NVarChar(258)
            Case "DATENAME" : Return SqlType.NVarChar(30)
            ' CHAR is typed nchar(1) here like NCHAR, whereas SQL Server returns char(1) for CHAR.
            Case "CHAR", "NCHAR" : Return New SqlType("nchar", 1)
            Case "STRING_AGG", "CONCAT", "CONCAT_WS", "REPLACE", "STUFF", "REPLICATE", "FORMAT", "SPACE", "STR", "ERROR_MESSAGE", "TRANSLATE", "STRING_ESCAPE"
                Return SqlType.NVarChar(If(n.Text = "ERROR_MESSAGE" OrElse n.Text = "STR" OrElse n.Text = "FORMAT", 4000, -1))
        End Select
        Return Nothing
    End Function

    ' ================= emission =================

    Public Shared Function QuoteIdentifier(name As String) As String
        Return Quote(name)
    End Function

    Private Function EmitVarTable(tok As Token) As String
        Dim v As Variable = Nothing
        If s.Vars.TryGetValue(tok.Text, v) AndAlso v.TableName IsNot Nothing Then Return "temp." & Quote(v.TableName)
        Throw New TsqlError(1087, $"Must declare the table variable ""{tok.Text}"".", 15, 2)
    End Function

    ''' <summary>A table reference: strips dbo, maps sys/INFORMATION_SCHEMA and other databases.</summary>
    Public Function EmitTableName(parts As List(Of Token)) As String
        Dim name = parts.Last().Text
        If parts.Count >= 2 Then
            Dim schemaName = parts(parts.Count - 2).Text
            If schemaName.Equals("sys", StringComparison.OrdinalIgnoreCase) OrElse schemaName.Equals("INFORMATION_SCHEMA", StringComparison.OrdinalIgnoreCase) Then
                Dim dbName = If(parts.Count >= 3, parts(parts.Count - 3).Text, Nothing)
                Return SystemViews.Materialize(s, schemaName, name, dbName)
            End If
        End If
        If parts.Count >= 3 Then
            Dim db = parts(parts.Count - 3).Text
            If Not db.Equals(s.Database, StringComparison.OrdinalIgnoreCase) AndAlso Not db.Equals("tempdb", StringComparison.OrdinalIgnoreCase) Then
                Return Quote(s.Interp.AttachDatabase(db)) & "." & Quote(name)
            End If
        End If
        Return Quote(name)
    End Function

    Public Function Emit(n As Node) As String
        Select Case n.Kind
            Case NodeKind.Lit
                If n.Tok Is Nothing Then Return n.Text
                If n.Tok.Kind = TokKind.Num Then Return n.Text
                Return Render(n.Tok)
            Case NodeKind.Var
                Dim v As Variable = Nothing
                If s.Vars.TryGetValue(n.Text, v) AndAlso v.TableName IsNot Nothing Then Return "temp." & Quote(v.TableName)
                Return Render(n.Tok)
            Case NodeKind.SysVar : Return SysVarSql(n.Text)
            Case NodeKind.Star
                If n.Parts.Count = 0 Then Return "*"
                Return Quote(n.Parts.Last().Text) & ".*"
            Case NodeKind.Name
                Dim p = n.Parts
                If p.Count = 1 Then
                    If p(0).Kind = TokKind.Ident AndAlso p(0).Text.StartsWith("#") Then Return "temp." & Quote(p(0).Text)
                    Return Quote(p(0).Text)
                End If
                Dim schemaName = p(p.Count - 2).Text
                If p.Count = 2 AndAlso schemaName.Equals("dbo", StringComparison.OrdinalIgnoreCase) Then Return Quote(p(1).Text)
                If schemaName.Equals("sys", StringComparison.OrdinalIgnoreCase) OrElse schemaName.Equals("INFORMATION_SCHEMA", StringComparison.OrdinalIgnoreCase) OrElse p.Count >= 3 Then
                    If p.Count = 3 AndAlso p(0).Text.Equals("dbo", StringComparison.OrdinalIgnoreCase) Then Return Quote(p(1).Text) & "." & Quote(p(2).Text)
                    Return EmitTableName(p)
                End If
                Return Quote(p(0).Text) & "." & Quote(p(1).Text)
            Case NodeKind.Paren : Return "(" & Emit(n.Args(0)) & ")"
            Case NodeKind.Tuple : Return "(" & String.Join(", ", n.Args.Select(Function(a) Emit(a))) & ")"
            Case NodeKind.Subq : Return "(" & SubquerySql(n.Toks) & ")"
            Case NodeKind.Exists : Return "EXISTS (" & SubquerySql(n.Toks) & ")"
            Case NodeKind.IsNull : Return "(" & Emit(n.Args(0)) & If(n.Neg, " IS NOT NULL)", " IS NULL)")
            Case NodeKind.InList
                Dim items = n.Args.Skip(1).ToList()
                If items.Count = 1 AndAlso items(0).Kind = NodeKind.Subq Then Return Emit(n.Args(0)) & If(n.Neg, " NOT IN ", " IN ") & Emit(items(0))
                Return Emit(n.Args(0)) & If(n.Neg, " NOT IN (", " IN (") & String.Join(", ", items.Select(Function(a) Emit(a))) & ")"
            Case NodeKind.Between
                Return "(" & Emit(n.Args(0)) & If(n.Neg, " NOT BETWEEN ", " BETWEEN ") & Emit(n.Args(1)) & " AND " & Emit(n.Args(2)) & ")"
            Case NodeKind.[Like]
                Dim pat = n.Args(1)
                If (pat.Kind = NodeKind.Lit AndAlso pat.Tok IsNot Nothing AndAlso pat.Tok.Kind = TokKind.Str AndAlso pat.Tok.Text.Contains("[")) OrElse pat.Kind <> NodeKind.Lit Then
                    Return If(n.Neg, "NOT ", "") & $"tsql_like({Emit(n.Args(0))}, {Emit(pat)}{If(n.Args.Count > 2, ", " & Emit(n.Args(2)), "")})"
                End If
                Return "(" & Emit(n.Args(0)) & If(n.Neg, " NOT LIKE ", " LIKE ") & Emit(pat) & If(n.Args.Count > 2, " ESCAPE " & Emit(n.Args(2)), "") & ")"
            Case NodeKind.Unary
                If n.Text = "NOT" Then Return "NOT " & Emit(n.Args(0))
                Return n.Text & Emit(n.Args(0))
            Case NodeKind.CaseExpr
                Dim sb As New StringBuilder("CASE")
                If n.Args(0) IsNot Nothing Then sb.Append(" " & Emit(n.Args(0)))
                Dim last = If(n.Neg, n.Args.Count - 2, n.Args.Count - 1)
                For i = 1 To last Step 2
                    sb.Append(" WHEN " & Emit(n.Args(i)) & " THEN " & Emit(n.Args(i + 1)))
                Next
                If n.Neg Then sb.Append(" ELSE " & Emit(n.Args.Last()))
                sb.Append(" END")
                Return sb.ToString()
            Case NodeKind.Binary : Return EmitBinary(n)
            Case NodeKind.Cast : Return EmitCast(n)
            Case NodeKind.Func : Return EmitFunc(n)
        End Select
        Return ""
    End Function

    ' A value for a column of type ct: a string for a date column converts as SQL Server converts it.
    Private Function EmitAs(x As Node, ct As SqlType) As String
        Dim xt = TypeOf_(x)
        If ct IsNot Nothing AndAlso ct.IsDate AndAlso xt IsNot Nothing AndAlso xt.IsString Then Return $"tsql_convert({Emit(x)}, {StrLit(ct.ToString())}, NULL, '', 0)"
        Return Emit(x)
    End Function

    Private Function SubquerySql(toks As List(Of Token)) As String
        If ForXml.IsForXmlPath(toks) Then Return ForXml.Rewrite(Me, toks)
        Dim r As New Rewriter(s, scope)
        Return r.Statement(toks)
    End Function

    Public Function AliasTable(aliasName As String) As TableInfo
        Return scope.TableOf(aliasName)
    End Function

    Public Function SubRewriter() As Rewriter
        Return New Rewriter(s, scope)
    End Function

    Private Function SysVarSql(name As String) As String
        Select Case name
            Case "ROWCOUNT" : Return s.RowCount.ToString()
            Case "TRANCOUNT" : Return s.TranCount.ToString()
            Case "IDENTITY" : Return If(s.LastIdentity Is Nothing, "NULL", Convert.ToString(s.LastIdentity, Values.Inv))
            Case "ERROR" : Return s.LastErrorNumber.ToString()
            Case "SPID" : Return s.Spid.ToString()
            Case "VERSION" : Return StrLit("Microsoft SQL Server 2022 (RTM) - 16.0.4096.0 (X64) (SQL Server stand-in over SQLite)")
            Case "SERVERNAME" : Return StrLit(ServerName)
            Case "SERVICENAME" : Return StrLit("MSSQLSERVER")
            ' @@LANGUAGE and @@DATEFIRST are fixed at us_english and 7 here. SQL Server reports
            ' the values that SET LANGUAGE and SET DATEFIRST put in force.
            Case "LANGUAGE" : Return "'us_english'"
            Case "DATEFIRST" : Return "7"
            ' @@FETCH_STATUS is fixed at -1 here, as if every FETCH had run past the last row. SQL
            ' Server gives 0 after a FETCH that returned a row.
            Case "FETCH_STATUS" : Return "-1"
            Case "MAX_PRECISION" : Return "38"
            Case "OPTIONS" : Return "5496"
            ' @@LOCK_TIMEOUT and @@NESTLEVEL are fixed as well. SQL Server reports the SET
            ' LOCK_TIMEOUT value and adds one nesting level for each running procedure or trigger.
            Case "LOCK_TIMEOUT" : Return "-1"
            Case "NESTLEVEL" : Return "0"
            Case "PROCID" : Return Triggers.ProcId(s)
        End Select
        ' Any other @@ name yields NULL here. SQL Server treats an undeclared @@ name as a
        ' variable and raises error 137.
        Return "NULL"
    End Function

    Private Function EmitBinary(n As Node) As String
        Dim l = n.Args(0), r = n.Args(1)
        Dim lt = TypeOf_(l), rt = TypeOf_(r)
        Dim ls = Emit(l), rs = Emit(r)
        Select Case n.Text
            Case "+"
                If (lt IsNot Nothing AndAlso lt.IsString) OrElse (rt IsNot Nothing AndAlso rt.IsString) Then
                    If (lt IsNot Nothing AndAlso lt.IsString) AndAlso (rt IsNot Nothing AndAlso rt.IsString) Then Return $"({ls} || {rs})"
                    Return $"tsql_add({ls}, {rs})"
                End If
                If lt IsNot Nothing AndAlso lt.IsDate Then Return $"tsql_dateadd('day', {rs}, {ls})"
                If lt IsNot Nothing AndAlso rt IsNot Nothing Then Return $"({ls} + {rs})"
                Return $"tsql_add({ls}, {rs})"
            Case "-"
                If lt IsNot Nothing AndAlso lt.IsDate AndAlso (rt Is Nothing OrElse Not rt.IsDate) Then Return $"tsql_dateadd('day', -({rs}), {ls})"
                Return $"({ls} - {rs})"
            Case "/"
                Return $"tsql_div({ls}, {rs})"
            Case "!<" : Return $"({ls} >= {rs})"
            Case "!>" : Return $"({ls} <= {rs})"
            Case "AND", "OR" : Return $"({ls} {n.Text} {rs})"
            Case "=", "<>", "!=", "<", ">", "<=", ">="
                ' compare dates against date strings in the stored text form
                If lt IsNot Nothing AndAlso lt.IsDate AndAlso r.Kind = NodeKind.Lit AndAlso r.Tok IsNot Nothing AndAlso r.Tok.Kind = TokKind.Str Then rs = $"tsql_convert({rs}, '{lt.Name}', NULL, '', 0)"
                If rt IsNot Nothing AndAlso rt.IsDate AndAlso l.Kind = NodeKind.Lit AndAlso l.Tok IsNot Nothing AndAlso l.Tok.Kind = TokKind.Str Then ls = $"tsql_convert({ls}, '{rt.Name}', NULL, '', 0)"
                Return $"({ls} {n.Text} {rs})"
            Case Else : Return $"({ls} {n.Text} {rs})"
        End Select
    End Function

    Private Function EmitCast(n As Node) As String
        Dim x = n.Args(0)
        Dim xs = Emit(x)
        Dim st = TypeOf_(x)
        Dim style = If(n.Args.Count > 1, Emit(n.Args(1)), "NULL")
        Dim t = n.CastType
        Dim tryIt = n.Text.StartsWith("TRY_")
        Dim srcName = StrLit(If(st Is Nothing, "", st.ToString()))
        Return $"tsql_convert({xs}, {StrLit(t.ToString())}, {style}, {srcName}, {If(tryIt, 1, 0)})"
    End Function

    Private Function Args(n As Node, Optional skip As Integer = 0) As String
        Return String.Join(", ", n.Args.Skip(skip).Select(Function(a) Emit(a)))
    End Function

    Private Function EmitFunc(n As Node) As String
        Dim a = Function(i As Integer) Emit(n.Args(i))
        Dim over = If(n.Over Is Nothing, "", " OVER (" & SubRewriter().Statement(WindowFrame.RawRow(n.Over)) & ")")
        Select Case n.Text
            ' Here ifnull returns the replacement unchanged. SQL Server converts the replacement
            ' to the first argument's type, so ISNULL(@c, 'abcd') with a NULL varchar(2) @c gives
            ' 'ab'.
            Case "ISNULL" : Return $"ifnull({Args(n)})"
            ' All of these give local or UTC text with milliseconds only, since strftime %f yields
            ' SS.SSS, and SYSDATETIMEOFFSET carries no offset. In SQL Server, SYSDATETIME and
            ' SYSDATETIMEOFFSET carry seven fractional digits, and the latter includes the
            ' time-zone offset.
            Case "GETDATE", "SYSDATETIME", "SYSDATETIMEOFFSET" : Return "strftime('%Y-%m-%d %H:%M:%f','now','localtime')"
            Case "GETUTCDATE", "SYSUTCDATETIME" : Return "strftime('%Y-%m-%d %H:%M:%f','now')"
            Case "LEN" : Return $"tsql_len({a(0)})"
            Case "DATALENGTH" : Return $"tsql_datalength({a(0)}, {StrLit(If(TypeOf_(n.Args(0)), SqlType.NVarCharMax).Name)})"
            Case "LEFT", "RIGHT", "CHARINDEX", "PATINDEX", "STUFF", "REPLICATE", "SPACE", "REVERSE", "FORMAT", "CONCAT", "CONCAT_WS",
                 "DATEADD", "DATEDIFF", "DATEDIFF_BIG", "DATEPART", "DATENAME", "EOMONTH", "DATEFROMPARTS", "DATETIMEFROMPARTS", "ISDATE", "ISNUMERIC",
                 "NEWID", "NEWSEQUENTIALID", "QUOTENAME", "STR", "CEILING", "FLOOR", "POWER", "SQRT", "SQUARE", "LOG", "LOG10", "EXP", "PI", "SIGN", "RAND",
                 "OBJECT_ID", "OBJECT_NAME", "COL_LENGTH", "COL_NAME", "DB_NAME", "DB_ID", "SCHEMA_ID", "SCHEMA_NAME", "TYPE_ID", "TYPE_NAME",
                 "APP_NAME", "HOST_NAME", "SUSER_SNAME", "SUSER_NAME", "USER_NAME", "ORIGINAL_LOGIN", "SERVERPROPERTY", "DATABASEPROPERTYEX",
                 "IS_SRVROLEMEMBER", "IS_MEMBER", "HAS_PERMS_BY_NAME", "HAS_DBACCESS", "COLUMNPROPERTY", "OBJECTPROPERTY", "OBJECTPROPERTYEX",
                 "INDEXPROPERTY", "IDENT_CURRENT", "IDENT_SEED", "IDENT_INCR", "CHECKSUM", "HASHBYTES", "CONNECTIONPROPERTY", "SESSIONPROPERTY",
                 "USER_ID", "SUSER_ID", "OBJECT_SCHEMA_NAME", "TRANSLATE", "SMALLDATETIMEFROMPARTS", "DATETRUNC", "STRING_ESCAPE", "TRIGGER_NESTLEVEL"
                Return $"tsql_{n.Text.ToLowerInvariant()}({Args(n)})"
            Case "SUBSTRING" : Return $"tsql_substring({Args(n)})"
            Case "YEAR", "MONTH", "DAY" : Return $"tsql_datepart('{n.Text.ToLowerInvariant()}', {a(0)})"
            Case "ROUND"
                If n.Args.Count = 3 Then Return $"tsql_round({Args(n)})"
                Return $"tsql_round({a(0)}, {If(n.Args.Count > 1, a(1), "0")}, 0)"
            ' CURRENT_USER, SESSION_USER and USER are always 'dbo' here, whereas SQL Server gives
            ' the caller's database user name.
            Case "CURRENT_USER", "SESSION_USER", "USER" : Return "'dbo'"
            Case "SYSTEM_USER" : Return StrLit(s.UserName)
            ' SCOPE_IDENTITY reads the same session value as @@IDENTITY, so the two cannot differ
            ' here. In SQL Server an insert made by a trigger changes @@IDENTITY but not
            ' SCOPE_IDENTITY.
            Case "SCOPE_IDENTITY" : Return If(s.LastIdentity Is Nothing, "NULL", Convert.ToString(s.LastIdentity, Values.Inv))
            Case "ERROR_NUMBER" : Return If(s.CatchError Is Nothing, "NULL", s.CatchError.Number.ToString())
            Case "ERROR_MESSAGE" : Return If(s.CatchError Is Nothing, "NULL", StrLit(s.CatchError.Message))
            Case "ERROR_SEVERITY" : Return If(s.CatchError Is Nothing, "NULL", s.CatchError.Severity.ToString())
            Case "ERROR_STATE" : Return If(s.CatchError Is Nothing, "NULL", s.CatchError.State.ToString())
            ' ERROR_LINE is 1 for every caught error and ERROR_PROCEDURE is always NULL here. SQL
            ' Server gives the line of the error and the procedure or trigger it occurred in.
            Case "ERROR_LINE" : Return If(s.CatchError Is Nothing, "NULL", "1")
            Case "ERROR_PROCEDURE" : Return "NULL"
            ' XACT_STATE is only 1 or 0 here. SQL Server also returns -1 when the open transaction
            ' can no longer be committed.
            Case "XACT_STATE" : Return If(s.TranCount > 0, "1", "0")
            Case "COUNT_BIG" : Return $"count({If(n.Distinct, "DISTINCT ", "")}{Args(n)}){over}"
            Case "STRING_AGG" : Return $"group_concat({a(0)}, {a(1)}){over}"
            Case "CHECKSUM_AGG" : Return $"tsql_checksum_agg({Args(n)}){over}"
            Case "BINARY_CHECKSUM"
                ' BINARY_CHECKSUM(*) is always 0 here, whereas SQL Server computes it over all
                ' columns of the row.
                If n.Args.Count = 1 AndAlso n.Args(0).Kind = NodeKind.Star Then Return "0"
                Return $"tsql_checksum({Args(n)})"
            Case "IIF" : Return $"(CASE WHEN {a(0)} THEN {a(1)} ELSE {a(2)} END)"
            Case "UPDATE" : Return Triggers.ColumnUpdated(s, n.Args(0).Parts.Last().Text)
            Case "COLUMNS_UPDATED" : Return Triggers.ColumnsUpdated(s)
            Case "ATN2" : Return $"atan2({Args(n)})"
            ' STDEV, STDEVP, VAR and VARP always give NULL here, although their type above is
            ' float. SQL Server computes the standard deviation or variance.
            Case "STDEV", "STDEVP", "VAR", "VARP" : Return "NULL"
        End Select
        ' anything else: same name (SQLite builtins such as ABS, UPPER, COALESCE, aggregates, window functions)
        Dim fname = n.Text
        If n.Parts.Count > 1 Then
            ' A function name with a schema, such as dbo.fn(1), always raises error 4121 here. SQL
            ' Server calls the scalar user-defined function of that name when it exists.
            Throw New TsqlError(4121, $"Cannot find either column ""{n.Parts(0).Text}"" or the user-defined function or aggregate ""{String.Join(".", n.Parts.Select(Function(p) p.Text))}"", or the name is ambiguous.")
        End If
        Return $"{fname.ToLowerInvariant()}({If(n.Distinct, "DISTINCT ", "")}{Args(n)}){over}"
    End Function
End Class
