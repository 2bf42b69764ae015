Imports System.Data.SqlClient

''' <summary>The tests' own reads and writes of a database, parameters named @p0, @p1, ...</summary>
Public Module TestSql

    Private Function Run(Of T)(cs As String, sql As String, args As Object(), work As Func(Of SqlCommand, T)) As T
        Using cn As New SqlConnection(cs), cmd As New SqlCommand(sql, cn)
            For i = 0 To args.Length - 1
                cmd.Parameters.AddWithValue("@p" & i.ToString(), args(i))
            Next
            cn.Open()
            Return work(cmd)
        End Using
    End Function

    Public Sub Exec(cs As String, sql As String, ParamArray args As Object())
        Run(cs, sql, args, Function(cmd) cmd.ExecuteNonQuery())
    End Sub

    Public Function Scalar(cs As String, sql As String, ParamArray args As Object()) As Object
        ' ExecuteScalar returns the first column of the first row, or Nothing when no row comes
        ' back.
        Return Run(cs, sql, args, Function(cmd) cmd.ExecuteScalar())
    End Function

    Public Function Rows(cs As String, sql As String, ParamArray args As Object()) As DataTable
        Return Run(cs, sql, args, Function(cmd)
                                      Dim table As New DataTable()
                                      Using da As New SqlDataAdapter(cmd)
                                          ' Fill runs while Run still holds the connection open,
                                          ' so the table is complete before the connection is
                                          ' disposed.
                                          da.Fill(table)
                                      End Using
                                      Return table
                                  End Function)
    End Function

End Module
