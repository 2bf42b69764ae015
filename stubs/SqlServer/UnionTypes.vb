' UNION / EXCEPT / INTERSECT: SQL Server gives each result column the type of higher precedence
' among the parts and converts the other parts to it, so an int key in one part and the same key
' kept as nchar in another are one value. SQLite compares them as stored; here a later part's text
' value under a numeric column of the first part is converted to that numeric type. The check is
' made on the value, as the parts of one compound share a scope and type alike here.
Public Module UnionTypes

    ''' <summary>True when the SELECT at i follows UNION [ALL], EXCEPT or INTERSECT.</summary>
    Public Function IsLaterPart(t As List(Of Token), i As Integer) As Boolean
        Return i > 0 AndAlso (t(i - 1).IsWord("UNION", "EXCEPT", "INTERSECT") OrElse (i > 1 AndAlso t(i - 1).IsWord("ALL") AndAlso t(i - 2).IsWord("UNION")))
    End Function

    ''' <summary>The column's SQLite text, its text values converted to the first part's type where that is numeric.</summary>
    Public Function Coerce(sql As String, firstPart As List(Of SqlType), index As Integer) As String
        If firstPart Is Nothing OrElse index >= firstPart.Count OrElse firstPart(index) Is Nothing OrElse Not firstPart(index).IsNumeric Then Return sql
        ' The CAST gives the column numeric affinity, so the compound's column compares with text
        ' columns as SQL Server's converted value would.
        Return $"CAST(CASE WHEN typeof({sql}) = 'text' THEN tsql_convert({sql}, {StrLit(firstPart(index).ToString())}, NULL, 'nvarchar(4000)', 0) ELSE {sql} END AS NUMERIC)"
    End Function

End Module
