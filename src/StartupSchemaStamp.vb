' Records in the database which build of the program has already prepared the schemas, so later
' runs of that same build can skip the table checks. The key is the running assembly's module
' version id, which differs between builds. IsStartupStampCurrent looks that key up in
' dbo.AppStartupStamp, and MarkStartupStamp creates the table if needed and inserts the key. A
' blank connection string, an empty key or any SQL error makes the check return False and the
' marking do nothing, so a failure only means the checks run again.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Reflection

''' <summary>
''' بصمة بناء البرنامج: لو موجودة بالبصمة الحالية فالاسكيمات تم تجهيزها بنسخة البرنامج دي
''' فلا نكرر فحوص الجداول عند كل فتح لأي نافذة.
''' </summary>
Public Module StartupSchemaStamp
    ''' <summary>
    ''' The key is computed once, when the module is first used, and is reused for every connection.
    ''' </summary>
    Private ReadOnly _buildKey As String = CreateBuildKey()

    Private Function CreateBuildKey() As String
        Try
            ' The "N" format gives 32 hex digits without hyphens, which fits the NVARCHAR(64)
            ' column.
            Return Assembly.GetExecutingAssembly().ManifestModule.ModuleVersionId.ToString("N")
        Catch
            Return ""
        End Try
    End Function

    Public Function IsStartupStampCurrent(connectionString As String) As Boolean
        If String.IsNullOrWhiteSpace(connectionString) OrElse _buildKey = "" Then Return False
        Try
            Using conn As New SqlConnection(connectionString)
                conn.Open()
                ' If the table does not exist the batch returns 0 instead of failing, so on a
                ' fresh database the stamp reads as not current.
                Using cmd As New SqlCommand("IF OBJECT_ID(N'dbo.AppStartupStamp', N'U') IS NULL SELECT 0 ELSE SELECT COUNT(*) FROM dbo.AppStartupStamp WHERE StampKey = @Key", conn)
                    cmd.CommandTimeout = 15
                    cmd.Parameters.Add("@Key", SqlDbType.NVarChar, 64).Value = _buildKey
                    Return Convert.ToInt32(cmd.ExecuteScalar()) > 0
                End Using
            End Using
        Catch
            Return False
        End Try
    End Function

    Public Sub MarkStartupStamp(connectionString As String)
        If String.IsNullOrWhiteSpace(connectionString) OrElse _buildKey = "" Then Exit Sub
        Try
            Using conn As New SqlConnection(connectionString)
                conn.Open()
                ' Table creation and insert run as one batch. The IF NOT EXISTS guard lets this be
                ' called repeatedly for the same build without breaking the primary key, and
                ' PreparedAt is filled by its default.
                Using cmd As New SqlCommand("IF OBJECT_ID(N'dbo.AppStartupStamp', N'U') IS NULL CREATE TABLE dbo.AppStartupStamp (StampKey NVARCHAR(64) NOT NULL CONSTRAINT PK_AppStartupStamp PRIMARY KEY, PreparedAt DATETIME NOT NULL CONSTRAINT DF_AppStartupStamp_PreparedAt DEFAULT (GETDATE()), MachineName NVARCHAR(100) NULL); " &
                                            "IF NOT EXISTS (SELECT 1 FROM dbo.AppStartupStamp WHERE StampKey = @Key) INSERT INTO dbo.AppStartupStamp (StampKey, MachineName) VALUES (@Key, @Machine);", conn)
                    cmd.CommandTimeout = 15
                    cmd.Parameters.Add("@Key", SqlDbType.NVarChar, 64).Value = _buildKey
                    cmd.Parameters.Add("@Machine", SqlDbType.NVarChar, 100).Value = Environment.MachineName
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch
        End Try
    End Sub
End Module
