' Server-level commands with the plainest answers that let the program run: databases (files),
' BACKUP/RESTORE (file copies), logins/users/roles (accepted, logins listed), DBCC, GRANT, and the
' system procedures the program calls (sp_getapplock, sp_rename, xp_create_subdir, ...).
Public Module ServerCommands
    Private ReadOnly loginsGate As New Object()

    Public Function Logins() As List(Of String)
        Dim list As New List(Of String) From {"sa"}
        SyncLock loginsGate
            Using cn = Session.OpenSqlite(Databases.PathOf("master"))
                Catalog.EnsureMetaTable(cn)
                list.AddRange(Catalog.Rows(cn, $"SELECT name FROM {Catalog.MetaTable} WHERE kind = 'login' ORDER BY rowid").Select(Function(r) CStr(r(0))))
            End Using
        End SyncLock
        Return list
    End Function

    Private Sub SetLogin(name As String, add As Boolean)
        SyncLock loginsGate
            Using cn = Session.OpenSqlite(Databases.PathOf("master"))
                Catalog.EnsureMetaTable(cn)
                Catalog.Exec(cn, $"DELETE FROM {Catalog.MetaTable} WHERE kind = 'login' AND name = $1", name)
                If add Then Catalog.Exec(cn, $"INSERT INTO {Catalog.MetaTable}(kind, name) VALUES ('login', $1)", name)
            End Using
        End SyncLock
    End Sub

    Public Sub RunDdl(s As Session, interp As Interpreter, toks As List(Of Token), verb As String, what As String)
        Dim i = toks.FindIndex(Function(x) x.IsWord(what)) + 1
        Select Case what
            Case "DATABASE"
                Select Case verb
                    Case "CREATE"
                        Databases.Create(toks(i).Text)
                    Case "DROP"
                        If toks(i).IsWord("IF") Then i += 2
                        For Each el In SplitCommas(toks, i, toks.Count)
                            Dim name = el.Last().Text
                            If toks(2).IsWord("IF") AndAlso Databases.PathOf(name) Is Nothing Then Continue For
                            If name.Equals(s.Database, StringComparison.OrdinalIgnoreCase) Then Throw New TsqlError(3702, $"Cannot drop database ""{name}"" because it is currently in use.")
                            Databases.Drop(name)
                        Next
                    Case Else ' ALTER DATABASE ... SET / MODIFY / COLLATE: accepted
                        Dim name = toks(i).Text
                        If Not name.Equals("CURRENT", StringComparison.OrdinalIgnoreCase) AndAlso Databases.PathOf(name) Is Nothing Then
                            Throw New TsqlError(5011, $"User does not have permission to alter database '{name}', the database does not exist, or the database is not in a state that allows access checks.", 14)
                        End If
                End Select
            Case "LOGIN"
                Dim name = toks(i).Text
                If verb = "CREATE" Then
                    If Logins().Any(Function(x) x.Equals(name, StringComparison.OrdinalIgnoreCase)) Then Throw New TsqlError(15025, $"The server principal '{name}' already exists.")
                    SetLogin(name, True)
                ElseIf verb = "DROP" Then
                    ' Dropping a login that does not exist succeeds silently here, whereas SQL
                    ' Server raises an error.
                    SetLogin(name, False)
                End If
            Case Else ' USER, ROLE, SCHEMA, TYPE ...: accepted
        End Select
    End Sub

    Private Function ValueAfter(interp As Interpreter, toks As List(Of Token), word As String) As String
        Dim i = toks.FindIndex(Function(x) x.IsWord(word))
        If i < 0 Then Return Nothing
        i += 1
        If i < toks.Count AndAlso toks(i).IsOp("=") Then i += 1
        Dim t As SqlType = Nothing
        Return Convert.ToString(interp.EvalScalar(New List(Of Token) From {toks(i)}, t))
    End Function

    Public Sub Run(s As Session, interp As Interpreter, toks As List(Of Token))
        Dim verb = toks(0).Text.ToUpperInvariant()
        Select Case verb
            Case "BACKUP"
                If Not toks(1).IsWord("DATABASE") Then Return ' BACKUP LOG: accepted
                Dim path = ValueAfter(interp, toks, "DISK")
                Databases.Backup(NameValue(interp, toks(2)), path, s)
                s.WriteInfo($"BACKUP DATABASE successfully processed.")
            Case "RESTORE"
                Dim kind = toks(1).Text.ToUpperInvariant()
                Dim path = ValueAfter(interp, toks, "DISK")
                Select Case kind
                    Case "FILELISTONLY"
                        CheckBackup(path)
                        Dim baseName = IO.Path.GetFileNameWithoutExtension(path)
                        Dim res As New QueryResult()
                        For Each c In {"LogicalName nvarchar(128)", "PhysicalName nvarchar(260)", "Type char(1)", "FileGroupName nvarchar(128)", "Size decimal(20,0)", "MaxSize decimal(20,0)", "FileId bigint"}
                            Dim p = c.Split(" "c)
                            res.Columns.Add(New ResultColumn(p(0), SqlType.Parse(p(1))))
                        Next
                        ' Only seven of the columns SQL Server returns for FILELISTONLY appear,
                        ' and the values are fixed or derived from the file itself: the log row is
                        ' always listed with size 0, and MaxSize is always 0.
                        res.Rows.Add(New Object() {baseName, path, "D", "PRIMARY", CDbl(New IO.FileInfo(path).Length), 0.0, 1L})
                        res.Rows.Add(New Object() {baseName & "_log", path & "-wal", "L", Nothing, 0.0, 0.0, 2L})
                        interp.Emit(res)
                    Case "HEADERONLY"
                        CheckBackup(path)
                        Dim res As New QueryResult()
                        For Each c In {"BackupName nvarchar(128)", "BackupType smallint", "DatabaseName nvarchar(128)", "BackupStartDate datetime", "BackupFinishDate datetime", "ServerName nvarchar(128)", "Position smallint"}
                            Dim p = c.Split(" "c)
                            res.Columns.Add(New ResultColumn(p(0), SqlType.Parse(p(1))))
                        Next
                        Dim whenText = DateText(IO.File.GetLastWriteTime(path), False)
                        ' SQL Server reads these fields from the backup header, but here
                        ' BackupType is always 1, both names are the file name, and both dates are
                        ' the file's last write time.
                        res.Rows.Add(New Object() {IO.Path.GetFileNameWithoutExtension(path), 1L, IO.Path.GetFileNameWithoutExtension(path), whenText, whenText, ServerName, 1L})
                        interp.Emit(res)
                    Case "VERIFYONLY"
                        CheckBackup(path)
                        ' Verification here only checks that the file exists and is an SQLite
                        ' file.
                        s.WriteInfo("The backup set on file 1 is valid.")
                    Case "DATABASE"
                        Dim name = NameValue(interp, toks(2))
                        If name.Equals(s.Database, StringComparison.OrdinalIgnoreCase) Then Throw New TsqlError(3101, "Exclusive access could not be obtained because the database is in use.")
                        RestoreExclusive.WaitForExclusiveUse(s, name)
                        Databases.Restore(name, path)
                        s.WriteInfo($"RESTORE DATABASE successfully processed.")
                    Case Else ' RESTORE LOG etc.
                End Select
            Case "DBCC"
                ' Any DBCC other than CHECKIDENT does nothing, and CHECKIDENT prints no identity
                ' information message, unlike SQL Server; without RESEED it changes nothing at
                ' all.
                If toks(1).IsWord("CHECKIDENT") Then
                    Dim open = 2
                    Dim close = MatchParen(toks, open)
                    Dim args = SplitCommas(toks, open + 1, close)
                    Dim t As SqlType = Nothing
                    Dim table = Convert.ToString(interp.EvalScalar(args(0), t)).Replace("[", "").Replace("]", "").Split("."c).Last()
                    If args.Count >= 2 AndAlso args(1)(0).IsWord("RESEED") Then
                        Dim seed = If(args.Count >= 3, Values.ToLong(interp.EvalScalar(args(2), t)), 0L)
                        If args.Count < 3 Then
                            Dim ti = Catalog.GetTable(s.Cn, s.DbPath, table)
                            If ti IsNot Nothing AndAlso ti.Identity IsNot Nothing Then seed = Values.ToLong(If(Catalog.Scalar(s.Cn, $"SELECT ifnull(max({Quote(ti.Identity.Name)}),0) FROM {Quote(ti.Name)}"), 0L))
                        End If
                        s.Exec($"DELETE FROM sqlite_sequence WHERE name = {StrLit(table)} COLLATE NOCASE")
                        s.Exec($"INSERT INTO sqlite_sequence(name, seq) VALUES ({StrLit(table)}, {seed})")
                    End If
                End If
            Case Else ' GRANT / DENY / REVOKE: accepted
        End Select
    End Sub

    Private Function NameValue(interp As Interpreter, tok As Token) As String
        If tok.Kind = TokKind.Var Then
            Dim t As SqlType = Nothing
            Return Convert.ToString(interp.EvalScalar(New List(Of Token) From {tok}, t))
        End If
        Return tok.Text
    End Function

    Private Sub CheckBackup(path As String)
        If path Is Nothing OrElse Not IO.File.Exists(path) Then Throw New TsqlError(3201, $"Cannot open backup device '{path}'. Operating system error 2(The system cannot find the file specified.).")
        If Not Databases.IsSqliteFile(path) Then Throw New TsqlError(3241, $"The media family on device '{path}' is incorrectly formed. SQL Server cannot process this media family.")
    End Sub

    ''' <summary>EXEC of a system procedure or a stored procedure; returns its status.</summary>
    Public Function RunProcedure(s As Session, interp As Interpreter, procName As String, parts As List(Of Token), args As List(Of Tuple(Of String, List(Of Token), Boolean))) As Integer
        Dim t As SqlType = Nothing
        Dim arg = Function(k As Integer) As Object
                      If k >= args.Count Then Return Nothing
                      Return interp.EvalScalar(args(k).Item2, t)
                  End Function
        Dim named = Function(name As String, pos As Integer) As Object
                        Dim k = args.FindIndex(Function(a) a.Item1 IsNot Nothing AndAlso a.Item1.Equals(name, StringComparison.OrdinalIgnoreCase))
                        If k < 0 Then k = If(pos < args.Count AndAlso args(pos).Item1 Is Nothing, pos, -1)
                        Return If(k < 0, Nothing, interp.EvalScalar(args(k).Item2, t))
                    End Function
        Select Case procName.ToLowerInvariant()
            Case "sp_getapplock", "sp_releaseapplock"
                ' Returns success without taking or releasing any lock, so unlike SQL Server these
                ' calls give no exclusion between sessions.
                Return 0
            Case "sp_rename"
                Ddl.Rename(s, Convert.ToString(named("@objname", 0)), Convert.ToString(named("@newname", 1)), If(Convert.ToString(named("@objtype", 2)), ""))
                Return 0
            Case "sp_tablecollations_100", "sp_tablecollations_90", "sp_tablecollations"
                Dim name = Convert.ToString(arg(0)).Replace("[", "").Replace("]", "").Split("."c).Last()
                Dim ti = If(name.StartsWith("#"), Catalog.GetTable(s.Cn, s.DbPath, name, "temp"), Catalog.GetTable(s.Cn, s.DbPath, name))
                Dim res As New QueryResult()
                res.Columns.Add(New ResultColumn("colid", SqlType.Int))
                res.Columns.Add(New ResultColumn("name", SqlType.NVarChar(128)))
                res.Columns.Add(New ResultColumn("tds_collation_100", New SqlType("varbinary", 5)))
                res.Columns.Add(New ResultColumn("collation_name", SqlType.NVarChar(128)))
                If ti IsNot Nothing Then
                    For Each c In ti.Columns
                        ' Every string column reports the same fixed collation, whatever collation
                        ' the table declared.
                        res.Rows.Add(New Object() {CLng(c.Ordinal), c.Name, If(c.Type.IsString, TdsWriter.Collation, Nothing), If(c.Type.IsString, "SQL_Latin1_General_CP1_CI_AS", Nothing)})
                    Next
                End If
                interp.Emit(res)
                Return 0
            Case "xp_create_subdir"
                Try
                    IO.Directory.CreateDirectory(Convert.ToString(arg(0)))
                Catch ex As Exception
                    ' Any failure is reported as access denied, where SQL Server reports the
                    ' actual operating system error.
                    Throw New TsqlError(22048, "xp_create_subdir() returned error 5, 'Access is denied.'")
                End Try
                Return 0
            Case "xp_fileexist"
                Dim p = Convert.ToString(arg(0))
                Dim exists = IO.File.Exists(p), isDir = IO.Directory.Exists(p)
                Dim parentOk = IO.Directory.Exists(IO.Path.GetDirectoryName(IO.Path.GetFullPath(p)))
                If args.Count > 1 AndAlso args(1).Item3 AndAlso args(1).Item2(0).Kind = TokKind.Var Then
                    interp.SetVar(args(1).Item2(0).Text, If(exists, 1L, 0L))
                    Return 0
                End If
                Dim res As New QueryResult()
                res.Columns.Add(New ResultColumn("File Exists", SqlType.Int))
                res.Columns.Add(New ResultColumn("File is a Directory", SqlType.Int))
                res.Columns.Add(New ResultColumn("Parent Directory Exists", SqlType.Int))
                res.Rows.Add(New Object() {If(exists, 1L, 0L), If(isDir, 1L, 0L), If(parentOk, 1L, 0L)})
                interp.Emit(res)
                Return 0
            Case "xp_cmdshell"
                ' The call is always refused; enabling xp_cmdshell through sp_configure has no
                ' effect here, because sp_configure does nothing.
                Throw New TsqlError(15281, "SQL Server blocked access to procedure 'sys.xp_cmdshell' of component 'xp_cmdshell' because this component is turned off as part of the security configuration for this server.")
            Case "xp_regread", "xp_instance_regread", "xp_regwrite", "xp_instance_regwrite", "xp_dirtree", "xp_subdirs", "xp_msver", "xp_fixeddrives", "xp_logininfo",
                 "sp_addsrvrolemember", "sp_dropsrvrolemember", "sp_addrolemember", "sp_droprolemember", "sp_addlogin", "sp_droplogin", "sp_grantdbaccess",
                 "sp_revokedbaccess", "sp_change_users_login", "sp_defaultdb", "sp_password", "sp_configure", "reconfigure", "sp_dboption", "sp_updatestats",
                 "sp_recompile", "sp_refreshview", "sp_set_session_context", "sp_flush_log", "sp_changedbowner", "sp_who", "sp_who2", "sp_helpdb",
                 "sp_spaceused", "sp_adduser", "sp_dropuser", "sp_addextendedproperty", "sp_updateextendedproperty", "sp_dropextendedproperty",
                 "sp_setapprole", "sp_detach_db", "sp_attach_db", "sp_resetstatus", "sp_msforeachtable", "sp_msforeachdb", "sp_reset_connection"
                ' These calls do nothing and return no result sets, unlike SQL Server, where
                ' procedures such as sp_who, sp_helpdb and sp_spaceused return rows.
                Return 0
        End Select
        Dim def = Catalog.ModuleDefinition(s.Cn, procName)
        If def Is Nothing Then Throw New TsqlError(2812, $"Could not find stored procedure '{String.Join(".", parts.Select(Function(p) p.Text))}'.")
        Return interp.RunStoredProcedure(def, args)
    End Function
End Module
