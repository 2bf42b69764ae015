' T-SQL lexer: turns batch text into tokens, and turns (rewritten) tokens back into SQLite text.
Imports System.Text

Public Enum TokKind
    Ident       ' plain identifier or keyword (also #temp and ##temp)
    QIdent      ' [bracketed] or "quoted" identifier; Text holds the bare name
    Str         ' string literal; Text holds the value (N prefix dropped)
    Num         ' numeric literal
    Bin         ' 0x... literal; Text holds the hex digits
    Var         ' @name
    SysVar      ' @@name
    Op          ' punctuation / operator
    Raw         ' already SQLite text, emitted as is
End Enum

Public Class Token
    Public Kind As TokKind
    Public Text As String
    Public Pos As Integer

    Public Sub New(kind As TokKind, text As String, Optional pos As Integer = 0)
        Me.Kind = kind : Me.Text = text : Me.Pos = pos
    End Sub

    ''' <summary>True for an unquoted identifier equal (case-insensitively) to one of the words.</summary>
    Public Function IsWord(ParamArray words As String()) As Boolean
        If Kind <> TokKind.Ident Then Return False
        For Each w In words
            If String.Equals(Text, w, StringComparison.OrdinalIgnoreCase) Then Return True
        Next
        Return False
    End Function

    Public Function IsOp(s As String) As Boolean
        Return Kind = TokKind.Op AndAlso Text = s
    End Function

    Public ReadOnly Property IsName As Boolean
        Get
            Return Kind = TokKind.Ident OrElse Kind = TokKind.QIdent
        End Get
    End Property

    Public ReadOnly Property Upper As String
        Get
            Return Text.ToUpperInvariant()
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return Lexer.Render(Me)
    End Function
End Class

Public Module Lexer
    Public Function Tokenize(sql As String) As List(Of Token)
        Dim list As New List(Of Token)
        Dim i = 0, n = sql.Length
        While i < n
            Dim c = sql(i)
            If Char.IsWhiteSpace(c) Then i += 1 : Continue While
            If c = "-"c AndAlso i + 1 < n AndAlso sql(i + 1) = "-"c Then
                While i < n AndAlso sql(i) <> ControlChars.Lf : i += 1 : End While
                Continue While
            End If
            If c = "/"c AndAlso i + 1 < n AndAlso sql(i + 1) = "*"c Then
                Dim depth = 1 : i += 2
                ' A block comment with no closing mark silently swallows the rest of the batch
                ' here, whereas SQL Server reports a missing end comment mark.
                While i < n AndAlso depth > 0
                    If sql(i) = "/"c AndAlso i + 1 < n AndAlso sql(i + 1) = "*"c Then depth += 1 : i += 2 : Continue While
                    If sql(i) = "*"c AndAlso i + 1 < n AndAlso sql(i + 1) = "/"c Then depth -= 1 : i += 2 : Continue While
                    i += 1
                End While
                Continue While
            End If
            Dim start = i
            If (c = "N"c OrElse c = "n"c) AndAlso i + 1 < n AndAlso sql(i + 1) = "'"c Then i += 1 : c = "'"c
            ' An unclosed string literal runs to the end of the text here and still becomes a Str
            ' token, whereas SQL Server rejects the batch with an unclosed quotation mark error.
            ' The same holds for an unclosed bracketed or double-quoted name below.
            If c = "'"c Then
                Dim sb As New StringBuilder()
                i += 1
                While i < n
                    If sql(i) = "'"c Then
                        If i + 1 < n AndAlso sql(i + 1) = "'"c Then sb.Append("'"c) : i += 2 : Continue While
                        Exit While
                    End If
                    sb.Append(sql(i)) : i += 1
                End While
                i += 1
                list.Add(New Token(TokKind.Str, sb.ToString(), start))
                Continue While
            End If
            If c = "["c Then
                Dim sb As New StringBuilder()
                i += 1
                While i < n
                    If sql(i) = "]"c Then
                        If i + 1 < n AndAlso sql(i + 1) = "]"c Then sb.Append("]"c) : i += 2 : Continue While
                        Exit While
                    End If
                    sb.Append(sql(i)) : i += 1
                End While
                i += 1
                list.Add(New Token(TokKind.QIdent, sb.ToString(), start))
                Continue While
            End If
            ' Double-quoted text always becomes an identifier here, as SQL Server reads it with
            ' QUOTED_IDENTIFIER ON. SQL Server instead reads it as a string literal when that
            ' setting is OFF, and this stub never does.
            If c = """"c Then
                Dim sb As New StringBuilder()
                i += 1
                While i < n
                    If sql(i) = """"c Then
                        If i + 1 < n AndAlso sql(i + 1) = """"c Then sb.Append(""""c) : i += 2 : Continue While
                        Exit While
                    End If
                    sb.Append(sql(i)) : i += 1
                End While
                i += 1
                list.Add(New Token(TokKind.QIdent, sb.ToString(), start))
                Continue While
            End If
            If c = "0"c AndAlso i + 1 < n AndAlso (sql(i + 1) = "x"c OrElse sql(i + 1) = "X"c) Then
                i += 2
                While i < n AndAlso Uri.IsHexDigit(sql(i)) : i += 1 : End While
                list.Add(New Token(TokKind.Bin, sql.Substring(start + 2, i - start - 2), start))
                Continue While
            End If
            If Char.IsDigit(c) OrElse (c = "."c AndAlso i + 1 < n AndAlso Char.IsDigit(sql(i + 1))) Then
                While i < n AndAlso (Char.IsDigit(sql(i)) OrElse sql(i) = "."c) : i += 1 : End While
                If i < n AndAlso (sql(i) = "e"c OrElse sql(i) = "E"c) AndAlso i + 1 < n AndAlso (Char.IsDigit(sql(i + 1)) OrElse ((sql(i + 1) = "-"c OrElse sql(i + 1) = "+"c) AndAlso i + 2 < n AndAlso Char.IsDigit(sql(i + 2)))) Then
                    i += 2
                    While i < n AndAlso Char.IsDigit(sql(i)) : i += 1 : End While
                End If
                list.Add(New Token(TokKind.Num, sql.Substring(start, i - start), start))
                Continue While
            End If
            If c = "@"c Then
                Dim kind = TokKind.Var
                i += 1
                If i < n AndAlso sql(i) = "@"c Then kind = TokKind.SysVar : i += 1
                While i < n AndAlso IsIdentChar(sql(i)) : i += 1 : End While
                list.Add(New Token(kind, sql.Substring(start, i - start), start))
                Continue While
            End If
            If Char.IsLetter(c) OrElse c = "_"c OrElse c = "#"c OrElse c = "$"c Then
                i += 1
                While i < n AndAlso (IsIdentChar(sql(i)) OrElse sql(i) = "#"c) : i += 1 : End While
                list.Add(New Token(TokKind.Ident, sql.Substring(start, i - start), start))
                Continue While
            End If
            Dim two = If(i + 1 < n, sql.Substring(i, 2), "")
            If two = "<=" OrElse two = ">=" OrElse two = "<>" OrElse two = "!=" OrElse two = "+=" OrElse two = "-=" OrElse two = "*=" OrElse two = "/=" OrElse two = "!<" OrElse two = "!>" OrElse two = "::" OrElse two = "||" OrElse two = "|=" OrElse two = "&=" Then
                list.Add(New Token(TokKind.Op, two, start)) : i += 2 : Continue While
            End If
            list.Add(New Token(TokKind.Op, c.ToString(), start))
            i += 1
        End While
        Return list
    End Function

    Private Function IsIdentChar(c As Char) As Boolean
        Return Char.IsLetterOrDigit(c) OrElse c = "_"c OrElse c = "$"c
    End Function

    Public Function Quote(name As String) As String
        Return """" & name.Replace("""", """""") & """"
    End Function

    Public Function StrLit(s As String) As String
        Return "'" & s.Replace("'", "''") & "'"
    End Function

    Public Function Render(t As Token) As String
        Select Case t.Kind
            Case TokKind.QIdent : Return Quote(t.Text)
            Case TokKind.Str : Return StrLit(t.Text)
            Case TokKind.Bin : Return "X'" & If(t.Text.Length Mod 2 = 1, "0" & t.Text, t.Text) & "'"
            Case TokKind.Ident : Return If(t.Text.StartsWith("#"), Quote(t.Text), t.Text)
            Case TokKind.Var : Return "@" & t.Text.Substring(1).ToLowerInvariant()
            Case Else : Return t.Text
        End Select
    End Function

    Public Function Render(tokens As IEnumerable(Of Token)) As String
        Dim sb As New StringBuilder()
        Dim prev As Token = Nothing
        For Each t In tokens
            If prev IsNot Nothing AndAlso NeedsSpace(prev, t) Then sb.Append(" "c)
            sb.Append(Render(t))
            prev = t
        Next
        Return sb.ToString()
    End Function

    Private Function NeedsSpace(a As Token, b As Token) As Boolean
        If a.Kind = TokKind.Op AndAlso (a.Text = "." OrElse a.Text = "(") Then Return False
        If b.Kind = TokKind.Op AndAlso (b.Text = "." OrElse b.Text = ")" OrElse b.Text = "," OrElse b.Text = ";") Then Return False
        Return True
    End Function

    ''' <summary>The original T-SQL text of a token range, for stored definitions and error text.</summary>
    Public Function TsqlText(tokens As IEnumerable(Of Token)) As String
        Dim sb As New StringBuilder()
        For Each t In tokens
            If sb.Length > 0 Then sb.Append(" "c)
            Select Case t.Kind
                Case TokKind.QIdent : sb.Append("[" & t.Text.Replace("]", "]]") & "]")
                Case TokKind.Str : sb.Append("N" & StrLit(t.Text))
                Case TokKind.Bin : sb.Append("0x" & t.Text)
                Case Else : sb.Append(t.Text)
            End Select
        Next
        Return sb.ToString()
    End Function

    ''' <summary>Compact T-SQL text for stored definitions, e.g. "(getdate())".</summary>
    Public Function CompactText(tokens As IEnumerable(Of Token)) As String
        Return TsqlText(tokens).Replace("( ", "(").Replace(" )", ")").Replace(" (", "(").Replace(" ,", ",")
    End Function

    ''' <summary>Index of the token closing the parenthesis opened at index open.</summary>
    Public Function MatchParen(toks As IList(Of Token), open As Integer) As Integer
        Dim depth = 0
        For i = open To toks.Count - 1
            If toks(i).IsOp("(") Then depth += 1
            If toks(i).IsOp(")") Then
                depth -= 1
                If depth = 0 Then Return i
            End If
        Next
        Return toks.Count - 1
    End Function

    ''' <summary>Splits a token range on top-level commas.</summary>
    Public Function SplitCommas(toks As IList(Of Token), start As Integer, [end] As Integer) As List(Of List(Of Token))
        Dim res As New List(Of List(Of Token))
        Dim cur As New List(Of Token)
        Dim depth = 0
        For i = start To [end] - 1
            Dim t = toks(i)
            If t.IsOp("(") Then depth += 1
            If t.IsOp(")") Then depth -= 1
            If depth = 0 AndAlso t.IsOp(",") Then
                res.Add(cur) : cur = New List(Of Token)
            Else
                cur.Add(t)
            End If
        Next
        If cur.Count > 0 OrElse res.Count > 0 Then res.Add(cur)
        Return res
    End Function
End Module
