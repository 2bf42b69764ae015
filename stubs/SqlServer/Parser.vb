' Splits a T-SQL batch into statements and control-flow blocks (IF/ELSE, WHILE, BEGIN...END,
' BEGIN TRY...CATCH). Plain statements keep their tokens for the interpreter.
Public Class Stmt
    Public Kind As String = "SIMPLE"   ' SIMPLE, IF, WHILE, BLOCK, TRY
    Public Toks As List(Of Token)
    Public Body As New List(Of Stmt)
    Public ThenS As Stmt
    Public ElseS As Stmt
    Public CatchBody As New List(Of Stmt)

    Public ReadOnly Property Word As String
        Get
            Return If(Toks IsNot Nothing AndAlso Toks.Count > 0, Toks(0).Text.ToUpperInvariant(), "")
        End Get
    End Property
End Class

Public Class BatchParser
    Private ReadOnly t As List(Of Token)
    Private i As Integer

    Private Shared ReadOnly StartWords As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "SELECT", "INSERT", "UPDATE", "DELETE", "MERGE", "IF", "ELSE", "BEGIN", "END", "DECLARE", "SET", "EXEC", "EXECUTE", "PRINT",
        "RETURN", "THROW", "RAISERROR", "WHILE", "USE", "CREATE", "ALTER", "DROP", "TRUNCATE", "COMMIT", "ROLLBACK", "SAVE", "BACKUP",
        "RESTORE", "DBCC", "GRANT", "DENY", "REVOKE", "WITH", "BREAK", "CONTINUE", "GOTO", "WAITFOR", "OPEN", "CLOSE", "FETCH", "DEALLOCATE", "ENABLE", "DISABLE"}

    Public Sub New(tokens As List(Of Token))
        t = tokens
    End Sub

    Public Function ParseAll() As List(Of Stmt)
        Dim list As New List(Of Stmt)
        While True
            SkipSemis()
            If i >= t.Count Then Exit While
            list.Add(ParseOne())
        End While
        Return list
    End Function

    Private Sub SkipSemis()
        While i < t.Count AndAlso t(i).IsOp(";")
            i += 1
        End While
    End Sub

    Private Function ParseList(ParamArray enders As String()) As List(Of Stmt)
        Dim list As New List(Of Stmt)
        While True
            SkipSemis()
            If i >= t.Count Then Exit While
            If t(i).IsWord("END") Then Exit While
            list.Add(ParseOne())
        End While
        Return list
    End Function

    Private Function ParseOne() As Stmt
        SkipSemis()
        Dim k = t(i)
        If k.IsWord("IF") OrElse k.IsWord("WHILE") Then
            Dim s As New Stmt With {.Kind = k.Text.ToUpperInvariant()}
            i += 1
            s.Toks = ReadCondition()
            s.ThenS = ParseOne()
            SkipSemis()
            If s.Kind = "IF" AndAlso i < t.Count AndAlso t(i).IsWord("ELSE") Then
                i += 1
                s.ElseS = ParseOne()
            End If
            Return s
        End If
        If k.IsWord("BEGIN") AndAlso i + 1 < t.Count Then
            Dim nx = t(i + 1)
            If nx.IsWord("TRY") Then
                i += 2
                Dim s As New Stmt With {.Kind = "TRY"}
                s.Body = ParseList()
                ' END TRY is skipped without a check, and a missing BEGIN CATCH is accepted. SQL
                ' Server requires a BEGIN CATCH ... END CATCH block right after END TRY.
                i += 2 ' END TRY
                SkipSemis()
                If i + 1 < t.Count AndAlso t(i).IsWord("BEGIN") AndAlso t(i + 1).IsWord("CATCH") Then
                    i += 2
                    s.CatchBody = ParseList()
                    i += 2 ' END CATCH
                End If
                Return s
            End If
            If Not nx.IsWord("TRAN", "TRANSACTION", "DISTRIBUTED") Then
                i += 1
                Dim s As New Stmt With {.Kind = "BLOCK"}
                s.Body = ParseList()
                ' A BEGIN with no END before the batch ends is accepted here, whereas SQL Server
                ' reports a syntax error.
                If i < t.Count Then i += 1 ' END
                Return s
            End If
        End If
        Return New Stmt With {.Toks = ReadSimple()}
    End Function

    ''' <summary>Condition of IF/WHILE: tokens up to the first statement keyword at depth 0.</summary>
    Private Function ReadCondition() As List(Of Token)
        Dim start = i, depth = 0, caseDepth = 0
        While i < t.Count
            Dim k = t(i)
            If k.IsOp("(") Then depth += 1
            If k.IsOp(")") Then depth -= 1
            If depth = 0 Then
                If k.IsWord("CASE") Then caseDepth += 1
                If k.IsWord("END") AndAlso caseDepth > 0 Then
                    caseDepth -= 1
                ElseIf caseDepth = 0 AndAlso k.Kind = TokKind.Ident AndAlso StartWords.Contains(k.Text) AndAlso i > start AndAlso
                       Not (k.IsWord("UPDATE") AndAlso i + 1 < t.Count AndAlso t(i + 1).IsOp("(")) Then
                    ' UPDATE( is a trigger's UPDATE(column) test, not a statement
                    Exit While
                End If
            End If
            i += 1
        End While
        Return t.GetRange(start, i - start)
    End Function

    Private Function ReadSimple() As List(Of Token)
        Dim start = i
        Dim kind = t(i).Text.ToUpperInvariant()
        Dim second = If(i + 1 < t.Count, t(i + 1).Text.ToUpperInvariant(), "")
        If (kind = "CREATE" OrElse kind = "ALTER") AndAlso (second = "OR" OrElse second = "PROC" OrElse second = "PROCEDURE" OrElse second = "VIEW" OrElse second = "FUNCTION" OrElse second = "TRIGGER") Then
            ' CREATE or ALTER of a procedure, view, function or trigger takes the rest of the
            ' batch even when other statements come before it. SQL Server rejects such a statement
            ' unless it is the first in its batch.
            i = t.Count
            Return t.GetRange(start, i - start)
        End If
        i += 1
        Dim depth = 0, caseDepth = 0
        Dim sawSource = False, sawSet = False
        Dim main = kind
        While i < t.Count
            Dim k = t(i)
            If k.IsOp("(") Then depth += 1
            If k.IsOp(")") Then depth -= 1
            If depth <> 0 Then i += 1 : Continue While
            If k.IsOp(";") Then
                i += 1 : Exit While
            End If
            If kind = "MERGE" Then i += 1 : Continue While
            If k.IsWord("VALUES") OrElse (k.IsWord("DEFAULT") AndAlso i + 1 < t.Count AndAlso t(i + 1).IsWord("VALUES")) Then sawSource = True
            If k.IsWord("CASE") Then caseDepth += 1 : i += 1 : Continue While
            If k.IsWord("END") AndAlso caseDepth > 0 Then caseDepth -= 1 : i += 1 : Continue While
            If caseDepth = 0 AndAlso k.Kind = TokKind.Ident AndAlso StartWords.Contains(k.Text) Then
                Dim prev = t(i - 1)
                Dim part = False
                Dim w = k.Text.ToUpperInvariant()
                If prev.IsWord("WITH") OrElse w = "WITH" Then
                    part = True
                ElseIf w = "SELECT" Then
                    If prev.IsWord("UNION", "ALL", "EXCEPT", "INTERSECT") Then
                        part = True
                    ElseIf main = "INSERT" AndAlso Not sawSource Then
                        part = True : sawSource = True
                    ElseIf main = "WITH" Then
                        part = True : main = "SELECT"
                    ElseIf kind = "DECLARE" AndAlso prev.IsWord("FOR") Then
                        part = True
                    End If
                ElseIf w = "INSERT" OrElse w = "UPDATE" OrElse w = "DELETE" OrElse w = "MERGE" Then
                    If main = "WITH" Then part = True : main = w
                ElseIf w = "EXEC" OrElse w = "EXECUTE" Then
                    If main = "INSERT" AndAlso Not sawSource Then part = True : sawSource = True
                ElseIf w = "SET" Then
                    If main = "UPDATE" AndAlso Not sawSet Then part = True : sawSet = True
                    If kind = "ALTER" Then part = True
                ElseIf w = "DROP" OrElse w = "ALTER" OrElse w = "ENABLE" OrElse w = "DISABLE" Then
                    If kind = "ALTER" Then part = True
                ElseIf w = "IF" Then
                    If i + 1 < t.Count AndAlso t(i + 1).IsWord("EXISTS") AndAlso kind = "DROP" Then part = True
                ElseIf w = "ROLLBACK" OrElse w = "COMMIT" Then
                    part = False
                End If
                If Not part Then Exit While
            End If
            i += 1
        End While
        Dim res = t.GetRange(start, i - start)
        If res.Count > 0 AndAlso res.Last().IsOp(";") Then res.RemoveAt(res.Count - 1)
        Return res
    End Function
End Class
