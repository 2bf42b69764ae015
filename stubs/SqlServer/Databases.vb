' Databases as SQLite files in the data folder: lookup, create, drop, backup, restore.
Imports System.IO

Public Module Databases
    Public Const Extension As String = ".sqlite"
    Private ReadOnly gate As New Object()

    Public Sub EnsureMaster()
        For Each name In {"master", "msdb", "tempdb", "model"}
            If PathOf(name) Is Nothing Then Create(name)
        Next
        Using cn = Session.OpenSqlite(PathOf("msdb"))
            Using cmd = cn.CreateCommand()
                cmd.CommandText = "CREATE TABLE IF NOT EXISTS backupset (backup_set_id INTEGER PRIMARY KEY AUTOINCREMENT, database_name nvarchar(128) COLLATE NOCASE, backup_start_date datetime_text, backup_finish_date datetime_text, type char(1), backup_size decimal_float(20,0), name nvarchar(128), user_name nvarchar(128), server_name nvarchar(128), is_copy_only bit);" &
                                  "CREATE TABLE IF NOT EXISTS backupmediafamily (media_set_id int, physical_device_name nvarchar(260));"
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Public Function Names() As List(Of String)
        Dim list As New List(Of String)
        For Each f In Directory.GetFiles(DataDir, "*" & Extension)
            list.Add(Path.GetFileNameWithoutExtension(f))
        Next
        Dim fixedOrder = {"master", "tempdb", "model", "msdb"}
        Return list.OrderBy(Function(n) If(Array.IndexOf(fixedOrder, n.ToLowerInvariant()) >= 0, Array.IndexOf(fixedOrder, n.ToLowerInvariant()), 10)).ThenBy(Function(n) n, StringComparer.OrdinalIgnoreCase).ToList()
    End Function

    Public Function CanonicalName(name As String) As String
        For Each n In Names()
            If n.Equals(name, StringComparison.OrdinalIgnoreCase) Then Return n
        Next
        Return name
    End Function

    Public Function PathOf(name As String) As String
        If String.IsNullOrWhiteSpace(name) OrElse name.IndexOfAny({"/"c, "\"c, ControlChars.NullChar}) >= 0 Then Return Nothing
        Dim c = CanonicalName(name)
        Dim p = Path.Combine(DataDir, c & Extension)
        Return If(File.Exists(p), p, Nothing)
    End Function

    ''' <summary>database_id: 1-4 for the system databases, then by name order.</summary>
    Public Function IdOf(name As String) As Object
        ' Ids are positions in the sorted Names() list, so creating or dropping a database whose
        ' name sorts earlier renumbers every database after it, unlike SQL Server, where a
        ' database keeps the database_id it was given when created.
        Dim all = Names()
        For i = 0 To all.Count - 1
            If all(i).Equals(name, StringComparison.OrdinalIgnoreCase) Then Return CLng(i + 1)
        Next
        Return Nothing
    End Function

    Public Function NameOf_(id As Long) As String
        Dim all = Names()
        If id >= 1 AndAlso id <= all.Count Then Return all(CInt(id - 1))
        Return Nothing
    End Function

    Public Sub Create(name As String)
        SyncLock gate
            If name.IndexOfAny({"/"c, "\"c, ControlChars.NullChar}) >= 0 OrElse name.Trim() = "" Then
                Throw New TsqlError(102, $"Incorrect syntax near '{name}'.", 15)
            End If
            If PathOf(name) IsNot Nothing Then
                Throw New TsqlError(1801, $"Database '{name}' already exists. Choose a different database name.")
            End If
            Dim p = Path.Combine(DataDir, name & Extension)
            Using cn = Session.OpenSqlite(p)
                Catalog.EnsureMetaTable(cn)
            End Using
        End SyncLock
    End Sub

    Public Sub Drop(name As String)
        SyncLock gate
            Dim p = PathOf(name)
            If p Is Nothing Then Throw New TsqlError(3701, $"Cannot drop the database '{name}', because it does not exist or you do not have permission.", 11)
            If {"master", "tempdb", "model", "msdb"}.Contains(name.ToLowerInvariant()) Then Throw New TsqlError(3708, $"Cannot drop the {name} database because it is a system database.")
            Microsoft.Data.Sqlite.SqliteConnection.ClearAllPools()
            For Each suffix In {"", "-wal", "-shm", "-journal"}
                If File.Exists(p & suffix) Then File.Delete(p & suffix)
            Next
            Catalog.Forget(p)
        End SyncLock
    End Sub

    ''' <summary>BACKUP DATABASE: a consistent copy of the SQLite file at the given path.</summary>
    Public Sub Backup(name As String, target As String, session As Session)
        Dim p = PathOf(name)
        If p Is Nothing Then Throw New TsqlError(911, $"Database '{name}' does not exist. Make sure that the name is entered correctly.")
        Dim dir = Path.GetDirectoryName(Path.GetFullPath(target))
        If Not Directory.Exists(dir) Then Throw New TsqlError(3201, $"Cannot open backup device '{target}'. Operating system error 3(The system cannot find the path specified.).")
        ' An existing file at the target is deleted and replaced, unlike SQL Server, where BACKUP
        ' without INIT or FORMAT appends a new backup set to the media already there.
        If File.Exists(target) Then File.Delete(target)
        Using src = Session.OpenSqlite(p), dst = Session.OpenSqlite(target)
            src.BackupDatabase(dst)
        End Using
        Microsoft.Data.Sqlite.SqliteConnection.ClearPool(New Microsoft.Data.Sqlite.SqliteConnection("Data Source=" & target))
        Try
            Using cn = Session.OpenSqlite(PathOf("msdb")), cmd = cn.CreateCommand()
                cmd.CommandText = "INSERT INTO backupset(database_name, backup_start_date, backup_finish_date, type, backup_size, name, user_name, server_name, is_copy_only) VALUES ($d, $t, $t, 'D', $s, $d, $u, $srv, 0); INSERT INTO backupmediafamily VALUES (last_insert_rowid(), $p)"
                cmd.Parameters.AddWithValue("$d", CanonicalName(name))
                cmd.Parameters.AddWithValue("$t", DateText(Date.Now, False))
                cmd.Parameters.AddWithValue("$s", New FileInfo(target).Length)
                cmd.Parameters.AddWithValue("$u", session.UserName)
                cmd.Parameters.AddWithValue("$srv", ServerName)
                cmd.Parameters.AddWithValue("$p", target)
                cmd.ExecuteNonQuery()
            End Using
        Catch
        End Try
    End Sub

    ''' <summary>RESTORE DATABASE: the backup file (a SQLite file written by BACKUP) becomes the database.</summary>
    Public Sub Restore(name As String, source As String)
        If Not File.Exists(source) Then Throw New TsqlError(3201, $"Cannot open backup device '{source}'. Operating system error 2(The system cannot find the file specified.).")
        If Not IsSqliteFile(source) Then Throw New TsqlError(3241, $"The media family on device '{source}' is incorrectly formed. SQL Server cannot process this media family.")
        SyncLock gate
            Dim p = If(PathOf(name), Path.Combine(DataDir, name & Extension))
            Microsoft.Data.Sqlite.SqliteConnection.ClearAllPools()
            For Each suffix In {"-wal", "-shm", "-journal"}
                If File.Exists(p & suffix) Then File.Delete(p & suffix)
            Next
            File.Copy(source, p, True)
            Catalog.Forget(p)
        End SyncLock
    End Sub

    Public Function IsSqliteFile(p As String) As Boolean
        Try
            Using f = File.OpenRead(p)
                Dim b = New Byte(15) {}
                Return f.Read(b, 0, 16) = 16 AndAlso Text.Encoding.ASCII.GetString(b, 0, 15) = "SQLite format 3"
            End Using
        Catch
            Return False
        End Try
    End Function
End Module
