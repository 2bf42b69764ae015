' Shared ADO.NET connection, command, adapter, reader and data fields, reachable by name from
' anywhere in the project.
Imports System.Data.SqlClient

Module ModCommonClasses

    Public con As SqlConnection = Nothing
    Public cmd As SqlCommand
    Public cmd1 As SqlCommand
    Public adp As SqlDataAdapter
    Public dtable As DataTable
    Public rdr As SqlDataReader = Nothing
    Public ds As DataSet
    Public cn_data As String
    Public TempFileNames2 As String

End Module
