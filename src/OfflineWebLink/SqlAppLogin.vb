Namespace OfflineWebLink
''' <summary>
''' Central behavior for the shared SQL authentication login used by the application.
''' </summary>
Public Module SqlAppLogin
    Public Const AppLoginName As String = "appuser"
    Public Const AppLoginPassword As String = "<APP_LOGIN_PASSWORD>"

    ''' <summary>
    ''' Adds the app credential to a connection string that omitted
    ''' UserID and Password. Connection strings that already declare another UserID are
    ''' preserved so local/development overrides remain intact.
    ''' </summary>
    Public Function WithAppLogin(connectionString As String) As String
        If String.IsNullOrWhiteSpace(connectionString) Then Return connectionString

        Try
            Dim builder As New Data.SqlClient.SqlConnectionStringBuilder(connectionString)
            ' Windows Authentication strings need no login, so they come back unchanged.
            If builder.IntegratedSecurity Then Return connectionString

            Dim configuredLoginName As String = (If(builder.UserID, String.Empty)).Trim()
            ' An empty UserID, or the shared login with no password, gets the shared credential.
            ' Any other login is kept so local overrides still work.
            If String.IsNullOrEmpty(configuredLoginName) OrElse
               (String.Equals(configuredLoginName, AppLoginName, StringComparison.OrdinalIgnoreCase) AndAlso
                String.IsNullOrEmpty(builder.Password)) Then
                builder.UserID = AppLoginName
                builder.Password = AppLoginPassword
                Return builder.ConnectionString
            End If

            Return connectionString
        Catch
            ' A string the builder cannot parse is returned as given rather than failing the
            ' caller.
            Return connectionString
        End Try
    End Function

    ''' <summary>
    ''' Removes the shared app password before connection text is displayed or
    ''' persisted in editable configuration.
    ''' </summary>
    Public Function WithoutAppPassword(connectionString As String) As String
        If String.IsNullOrWhiteSpace(connectionString) Then Return connectionString

        Try
            Dim builder As New Data.SqlClient.SqlConnectionStringBuilder(connectionString)
            If builder.IntegratedSecurity OrElse
               Not String.Equals((If(builder.UserID, String.Empty)).Trim(), AppLoginName,
                                 StringComparison.OrdinalIgnoreCase) Then
                Return connectionString
            End If

            ' Only the shared login loses its password here; other logins keep theirs.
            builder.Remove("Password")
            Return builder.ConnectionString
        Catch
            Return connectionString
        End Try
    End Function

    ''' <summary>
    ''' Determines whether the connection string, once completed, uses the shared
    ''' app login and its password rather than Windows Authentication or another login.
    ''' </summary>
    Public Function UsesAppLogin(connectionString As String) As Boolean
        Try
            ' The string is completed first, so one naming no user at all counts as using the
            ' shared login. The password must then match exactly.
            Dim builder As New Data.SqlClient.SqlConnectionStringBuilder(WithAppLogin(connectionString))
            Return Not builder.IntegratedSecurity AndAlso
                   String.Equals((If(builder.UserID, String.Empty)).Trim(), AppLoginName,
                                 StringComparison.OrdinalIgnoreCase) AndAlso
                   builder.Password = AppLoginPassword
        Catch
            ' Text that cannot be parsed never counts as using the shared login.
            Return False
        End Try
    End Function
End Module
End Namespace
