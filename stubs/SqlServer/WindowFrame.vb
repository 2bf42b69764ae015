' A window frame's "CURRENT ROW" (ROWS BETWEEN UNBOUNDED PRECEDING AND CURRENT ROW): ROW is a
' keyword there, not a column, so it is handed to SQLite as it stands.
Public Module WindowFrame
    Public Function RawRow(over As List(Of Token)) As List(Of Token)
        Dim result As New List(Of Token)(over)
        For i = 1 To result.Count - 1
            If result(i).IsWord("ROW") AndAlso result(i - 1).IsWord("CURRENT") Then result(i) = New Token(TokKind.Raw, "ROW")
        Next
        Return result
    End Function
End Module
