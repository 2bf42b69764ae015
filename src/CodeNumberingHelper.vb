Imports System.Data.SqlClient

Public Module CodeNumberingHelper

    ''' <summary>
    ''' Gives the next free numeric code of a table: one more than the highest all-digit value
    ''' found in any of the given columns, or "1" when none holds one. Example: codes "CASH",
    ''' "7", "0012" and a search code "40" give "41". Runs on the caller's connection and
    ''' transaction, so the caller's locks cover the read.
    ''' </summary>
    Public Function NextNumericCode(cn As SqlConnection, tr As SqlTransaction, tableName As String, ParamArray columnNames As String()) As String
        Dim highest As Long = 0
        For Each columnName As String In columnNames
            Using cmd As New SqlCommand("SELECT LTRIM(RTRIM(CONVERT(NVARCHAR(100), [" & columnName & "]))) FROM dbo.[" & tableName & "] WHERE [" & columnName & "] IS NOT NULL", cn, tr)
                Using reader As SqlDataReader = cmd.ExecuteReader()
                    While reader.Read()
                        Dim value As String = If(reader.IsDBNull(0), "", reader.GetString(0))
                        Dim number As Long
                        If value <> "" AndAlso value.All(Function(c) c >= "0"c AndAlso c <= "9"c) AndAlso Long.TryParse(value, number) AndAlso number > highest Then
                            highest = number
                        End If
                    End While
                End Using
            End Using
        Next
        Return (highest + 1).ToString()
    End Function

End Module
