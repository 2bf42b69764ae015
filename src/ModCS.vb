Imports System.Data.SqlClient

Module ModCS
    Private _csBase As String = Nothing
    ''' <summary>
    ''' -1 forces a rebuild on first read; VB treats the empty base as equal to Nothing.
    ''' </summary>
    Private _csEmployee As Integer = -1
    Private _csValue As String = ""

    ''' <summary>
    ''' Reads the current working database connection string from the
    ''' app runtime settings. Returns an empty string if it can't be read.
    ''' </summary>
    Public Function ReadCS() As String
        Try
            Return AppRuntimeSettings.GetConnectionStringSetting()

        Catch
        End Try

        Return ""
    End Function

    ''' <summary>
    ''' Employee whose id is written into the connection's application name
    ''' for auditing. When 0, the plain application name is used.
    ''' </summary>
    Public Property SessionEmployeeId As Integer = 0

    Public Const UserTrackingAppPrefix As String = "TorreVel|E:"

    Public ReadOnly Property cs() As String
        Get
            ' Memoize: the result is rebuilt only when the base string or the
            ' employee changes.
            Dim baseCs As String = ReadCS()
            Dim emp As Integer = SessionEmployeeId
            If baseCs = _csBase AndAlso emp = _csEmployee Then Return _csValue
            Dim result As String = baseCs
            If baseCs <> "" Then
                Try
                    Dim b As New SqlConnectionStringBuilder(baseCs)
                    ' Employee 42 gives "TorreVel|E:42"; zero or negative ids get plain "TorreVel".
                    b.ApplicationName = If(emp > 0, UserTrackingAppPrefix & emp.ToString(), "TorreVel")
                    result = b.ConnectionString
                Catch
                    ' An unparsable base string passes through unchanged.
                    result = baseCs
                End Try
            End If
            ' Fallback results are cached too, so bad strings aren't reparsed each read.
            _csBase = baseCs
            _csEmployee = emp
            _csValue = result
            Return result
        End Get
    End Property

    ''' <summary>
    ''' The drug catalogue's access stored in the database of the given connection, or Nothing
    ''' while the pharmacy is not linked to the catalogue.
    ''' </summary>
    Public Function ResolveCodnaCatalogAccess(connectionString As String) As FenvizoCatalogAccess
        Return FenvizoCatalogAccess.TryCreate(connectionString)
    End Function
End Module
