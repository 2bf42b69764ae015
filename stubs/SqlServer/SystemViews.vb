' sys.* and INFORMATION_SCHEMA.* views, built on demand as TEMP tables from the stand-in's catalogue.
Public Module SystemViews
    Private Class ViewDef
        Public Columns As (String, String)()
        Public Rows As Func(Of Session, IEnumerable(Of Object()))
    End Class

    Private ReadOnly Defs As New Dictionary(Of String, ViewDef)(StringComparer.OrdinalIgnoreCase)
    Public ReadOnly LiveSessions As New List(Of Session)

    Private Sub Def(name As String, cols As String, rows As Func(Of Session, IEnumerable(Of Object())))
        Dim list = cols.Split(","c).Select(Function(c)
                                               Dim p = c.Trim().Split(" "c)
                                               Return (p(0), p(1))
                                           End Function).ToArray()
        Defs(name) = New ViewDef With {.Columns = list, .Rows = rows}
    End Sub

    Private Function Created(s As Session, name As String) As String
        Dim v = Catalog.Scalar(s.Cn, $"SELECT created FROM {Catalog.MetaTable} WHERE kind = 'created' AND tbl = $1", name)
        ' An object with no recorded creation time gets one fixed timestamp here, not its real
        ' creation time as in SQL Server.
        Return If(v Is Nothing, "2024-01-01 00:00:00.000", CStr(v))
    End Function

    Private Function TypeDesc(t As String) As String
        Select Case t
            Case "U" : Return "USER_TABLE"
            Case "V" : Return "VIEW"
            Case "P" : Return "SQL_STORED_PROCEDURE"
            Case "FN" : Return "SQL_SCALAR_FUNCTION"
            Case "TR" : Return "SQL_TRIGGER"
            Case "D" : Return "DEFAULT_CONSTRAINT"
            Case "PK" : Return "PRIMARY_KEY_CONSTRAINT"
            Case "UQ" : Return "UNIQUE_CONSTRAINT"
            Case "F" : Return "FOREIGN_KEY_CONSTRAINT"
            Case "C" : Return "CHECK_CONSTRAINT"
        End Select
        Return t
    End Function

    Private Iterator Function AllColumns(s As Session) As IEnumerable(Of Tuple(Of TableInfo, ColumnInfo))
        For Each name In Catalog.TableNames(s.Cn).Concat(Catalog.Rows(s.Cn, "SELECT name FROM sqlite_master WHERE type='view'").Select(Function(r) CStr(r(0))))
            Dim t = Catalog.GetTable(s.Cn, s.DbPath, name)
            If t Is Nothing Then Continue For
            For Each c In t.Columns
                Yield Tuple.Create(t, c)
            Next
        Next
    End Function

    Sub New()
        Dim oid = Function(n As String) CObj(Catalog.ObjectId(n))
        ' create_date and modify_date are filled from the same value in these views, unlike SQL
        ' Server, where modify_date moves on each ALTER.
        Def("tables", "name nvarchar(128), object_id int, schema_id int, parent_object_id int, type char(2), type_desc nvarchar(60), create_date datetime, modify_date datetime, is_ms_shipped bit, temporal_type tinyint",
            Function(s) Catalog.TableNames(s.Cn).Select(Function(n) New Object() {n, oid(n), 1L, 0L, "U", "USER_TABLE", Created(s, n), Created(s, n), 0L, 0L}))
        Def("views", "name nvarchar(128), object_id int, schema_id int, type char(2), type_desc nvarchar(60), create_date datetime, modify_date datetime",
            Function(s) Catalog.Objects(s.Cn).Where(Function(o) o.Type = "V").Select(Function(o) New Object() {o.Name, oid(o.Name), 1L, "V", "VIEW", Created(s, o.Name), Created(s, o.Name)}))
        For Each nm In {"objects", "all_objects"}
            Def(nm, "name nvarchar(128), object_id int, schema_id int, parent_object_id int, type char(2), type_desc nvarchar(60), create_date datetime, modify_date datetime, is_ms_shipped bit",
                Function(s) Catalog.Objects(s.Cn).Select(Function(o) New Object() {o.Name, oid(o.Name), 1L, If(o.Parent Is Nothing, 0L, oid(o.Parent)), o.Type, TypeDesc(o.Type), Created(s, o.Name), Created(s, o.Name), 0L}))
        Next
        Def("procedures", "name nvarchar(128), object_id int, schema_id int, type char(2), type_desc nvarchar(60), create_date datetime, modify_date datetime",
            Function(s) Catalog.Objects(s.Cn).Where(Function(o) o.Type = "P").Select(Function(o) New Object() {o.Name, oid(o.Name), 1L, "P", TypeDesc("P"), Created(s, o.Name), Created(s, o.Name)}))
        Def("triggers", "name nvarchar(128), object_id int, parent_id int, type char(2), is_disabled bit, is_instead_of_trigger bit",
            Function(s) Catalog.Objects(s.Cn).Where(Function(o) o.Type = "TR").Select(Function(o) New Object() {o.Name, oid(o.Name), If(o.Parent Is Nothing, 0L, oid(o.Parent)), "TR", If(Triggers.IsDisabled(s, o.Name), 1L, 0L), 0L}))
        Def("sql_modules", "object_id int, definition nvarchar(-1)",
            Function(s) Catalog.Objects(s.Cn).Where(Function(o) o.Definition IsNot Nothing AndAlso {"P", "FN", "TR", "V"}.Contains(o.Type)).Select(Function(o) New Object() {oid(o.Name), o.Definition}))
        For Each nm In {"columns", "all_columns"}
            ' precision is 10 for every integer type and 0 for float and date types, while SQL
            ' Server gives, for example, 5 for smallint, 19 for bigint and 53 for float;
            ' is_computed is always 0.
            Def(nm, "object_id int, name nvarchar(128), column_id int, system_type_id tinyint, user_type_id int, max_length smallint, precision tinyint, scale tinyint, is_nullable bit, is_identity bit, is_computed bit, default_object_id int, collation_name nvarchar(128)",
                Function(s) AllColumns(s).Select(Function(x) New Object() {oid(x.Item1.Name), x.Item2.Name, CLng(x.Item2.Ordinal), CLng(x.Item2.Type.SystemTypeId()), CLng(x.Item2.Type.SystemTypeId()), CLng(x.Item2.Type.MaxBytes()),
                                                                          CLng(If(x.Item2.Type.IsExact, x.Item2.Type.Precision, If(x.Item2.Type.IsInteger, 10, 0))), CLng(x.Item2.Type.Scale), If(x.Item2.Nullable, 1L, 0L), If(x.Item2.IsIdentity, 1L, 0L), 0L,
                                                                          If(x.Item2.DefaultName Is Nothing, 0L, oid(x.Item2.DefaultName)), If(x.Item2.Type.IsString, "SQL_Latin1_General_CP1_CI_AS", Nothing)}))
        Next
        ' seed_value and increment_value are always 1 here, whatever the column declared, while
        ' SQL Server reports the declared seed and increment.
        Def("identity_columns", "object_id int, name nvarchar(128), column_id int, seed_value bigint, increment_value bigint, last_value bigint",
            Function(s) AllColumns(s).Where(Function(x) x.Item2.IsIdentity).Select(Function(x) New Object() {oid(x.Item1.Name), x.Item2.Name, CLng(x.Item2.Ordinal), 1L, 1L, Catalog.Scalar(s.Cn, "SELECT seq FROM sqlite_sequence WHERE name = $1", x.Item1.Name)}))
        Def("default_constraints", "name nvarchar(128), object_id int, schema_id int, parent_object_id int, parent_column_id int, type char(2), type_desc nvarchar(60), definition nvarchar(-1), is_system_named bit",
            Function(s) AllColumns(s).Where(Function(x) x.Item2.DefaultName IsNot Nothing).Select(Function(x) New Object() {x.Item2.DefaultName, oid(x.Item2.DefaultName), 1L, oid(x.Item1.Name), CLng(x.Item2.Ordinal), "D", "DEFAULT_CONSTRAINT", x.Item2.DefaultSql, If(x.Item2.DefaultName.StartsWith("DF__"), 1L, 0L)}))
        Def("indexes", "object_id int, name nvarchar(128), index_id int, type tinyint, type_desc nvarchar(60), is_unique bit, is_primary_key bit, is_unique_constraint bit, has_filter bit, filter_definition nvarchar(-1), is_disabled bit, is_hypothetical bit, fill_factor tinyint",
            Function(s) IndexRows(s))
        Def("index_columns", "object_id int, index_id int, index_column_id int, column_id int, key_ordinal tinyint, is_included_column bit, is_descending_key bit",
            Function(s) IndexColumnRows(s))
        ' unique_index_id is always 1 here, while SQL Server gives the id of the index that backs
        ' the constraint.
        Def("key_constraints", "name nvarchar(128), object_id int, parent_object_id int, type char(2), type_desc nvarchar(60), unique_index_id int, schema_id int",
            Function(s) Catalog.Objects(s.Cn).Where(Function(o) o.Type = "PK" OrElse o.Type = "UQ").Select(Function(o) New Object() {o.Name, oid(o.Name), oid(o.Parent), o.Type, TypeDesc(o.Type), 1L, 1L}))
        Def("foreign_keys", "name nvarchar(128), object_id int, parent_object_id int, referenced_object_id int, type char(2), is_disabled bit",
            Function(s) Catalog.Objects(s.Cn).Where(Function(o) o.Type = "F").Select(Function(o) New Object() {o.Name, oid(o.Name), oid(o.Parent), If(String.IsNullOrEmpty(o.Definition), 0L, oid(o.Definition)), "F", 0L}))
        Def("check_constraints", "name nvarchar(128), object_id int, parent_object_id int, type char(2), definition nvarchar(-1), is_disabled bit",
            Function(s) Catalog.Objects(s.Cn).Where(Function(o) o.Type = "C").Select(Function(o) New Object() {o.Name, oid(o.Name), oid(o.Parent), "C", o.Definition, 0L}))
        Def("schemas", "name nvarchar(128), schema_id int, principal_id int",
            Function(s) {New Object() {"dbo", 1L, 1L}, New Object() {"guest", 2L, 2L}, New Object() {"INFORMATION_SCHEMA", 3L, 3L}, New Object() {"sys", 4L, 4L}})
        ' Each type takes max_length from a SqlType with no length, and precision and scale are 0,
        ' so varchar and nvarchar show 0 and decimal shows precision 0, unlike SQL Server's
        ' sys.types.
        Def("types", "name nvarchar(128), system_type_id tinyint, user_type_id int, schema_id int, max_length smallint, precision tinyint, scale tinyint, is_nullable bit, is_user_defined bit",
            Function(s) SqlType.AllTypeNames.Select(Function(n) New Object() {n, CLng(New SqlType(n).SystemTypeId()), CLng(New SqlType(n).SystemTypeId()), 4L, CLng(New SqlType(n).MaxBytes()), 0L, 0L, 1L, 0L}))
        Def("databases", "name nvarchar(128), database_id int, source_database_id int, owner_sid varbinary(85), create_date datetime, compatibility_level tinyint, collation_name nvarchar(128), user_access tinyint, user_access_desc nvarchar(60), is_read_only bit, is_auto_close_on bit, is_auto_shrink_on bit, state tinyint, state_desc nvarchar(60), recovery_model tinyint, recovery_model_desc nvarchar(60), is_trustworthy_on bit",
            Function(s) Databases.Names().Select(Function(n, i) New Object() {n, CLng(i + 1), Nothing, New Byte() {1}, DateText(IO.File.GetCreationTime(Databases.PathOf(n)), False), 160L, "Arabic_CI_AS", 0L, "MULTI_USER", 0L, 0L, 0L, 0L, "ONLINE", 3L, "SIMPLE", 0L}))
        Def("master_files", "database_id int, file_id int, type tinyint, type_desc nvarchar(60), name nvarchar(128), physical_name nvarchar(260), size int, state tinyint, state_desc nvarchar(60)",
            Function(s) Databases.Names().SelectMany(Function(n, i) {New Object() {CLng(i + 1), 1L, 0L, "ROWS", n, Databases.PathOf(n), 1024L, 0L, "ONLINE"}, New Object() {CLng(i + 1), 2L, 1L, "LOG", n & "_log", Databases.PathOf(n) & "-wal", 128L, 0L, "ONLINE"}}))
        Def("database_files", "file_id int, type tinyint, type_desc nvarchar(60), name nvarchar(128), physical_name nvarchar(260), size int, state tinyint, state_desc nvarchar(60)",
            Function(s) {New Object() {1L, 0L, "ROWS", s.Database, s.DbPath, 1024L, 0L, "ONLINE"}, New Object() {2L, 1L, "LOG", s.Database & "_log", s.DbPath & "-wal", 128L, 0L, "ONLINE"}})
        For Each nm In {"server_principals", "sql_logins", "syslogins"}
            Def(nm, "name nvarchar(128), principal_id int, sid varbinary(85), type char(1), type_desc nvarchar(60), is_disabled bit, default_database_name nvarchar(128), loginname nvarchar(128)",
                Function(s) ServerCommands.Logins().Select(Function(n, i) New Object() {n, CLng(i + 1), New Byte() {CByte((i + 1) Mod 256)}, "S", "SQL_LOGIN", 0L, "master", n}))
        Next
        Def("database_principals", "name nvarchar(128), principal_id int, sid varbinary(85), type char(1), type_desc nvarchar(60), default_schema_name nvarchar(128)",
            Function(s) ServerCommands.Logins().Select(Function(n, i) New Object() {If(i = 0, "dbo", n), CLng(i + 1), New Byte() {CByte((i + 1) Mod 256)}, "S", "SQL_USER", "dbo"}))
        Def("server_role_members", "role_principal_id int, member_principal_id int", Function(s) New List(Of Object()))
        Def("database_role_members", "role_principal_id int, member_principal_id int", Function(s) New List(Of Object()))
        ' login_time and last_request_start_time are the time of the query, and status is always
        ' sleeping, even for the session running it, unlike SQL Server.
        Def("dm_exec_sessions", "session_id smallint, login_time datetime, host_name nvarchar(128), program_name nvarchar(128), login_name nvarchar(128), status nvarchar(30), database_id smallint, is_user_process bit, last_request_start_time datetime",
            Function(s) SessionsSnapshot().Select(Function(x) New Object() {CLng(x.Spid), DateText(Date.Now, False), x.HostName, x.AppName, x.UserName, "sleeping", Databases.IdOf(x.Database), 1L, DateText(Date.Now, False)}))
        Def("sysprocesses", "spid smallint, dbid smallint, program_name nchar(128), hostname nchar(128), loginame nchar(128), status nchar(30), login_time datetime, last_batch datetime",
            Function(s) SessionsSnapshot().Select(Function(x) New Object() {CLng(x.Spid), Databases.IdOf(x.Database), x.AppName, x.HostName, x.UserName, "sleeping", DateText(Date.Now, False), DateText(Date.Now, False)}))
        Def("dm_exec_connections", "session_id int, client_net_address varchar(48), local_net_address varchar(48), local_tcp_port int, net_transport nvarchar(40)",
            Function(s) SessionsSnapshot().Select(Function(x) New Object() {CLng(x.Spid), "127.0.0.1", "127.0.0.1", CLng(Port), "TCP"}))
        ' There is one row per table with index_id 1, even for heaps, which SQL Server lists with
        ' index_id 0, and there are no rows for nonclustered indexes; partition_id repeats the
        ' object id.
        Def("partitions", "partition_id bigint, object_id int, index_id int, partition_number int, rows bigint",
            Function(s) Catalog.TableNames(s.Cn).Select(Function(n) New Object() {oid(n), oid(n), 1L, 1L, Catalog.Scalar(s.Cn, $"SELECT count(*) FROM {Quote(n)}")}))
        Def("dm_db_partition_stats", "object_id int, index_id int, row_count bigint, used_page_count bigint, reserved_page_count bigint",
            Function(s) Catalog.TableNames(s.Cn).Select(Function(n) New Object() {oid(n), 1L, Catalog.Scalar(s.Cn, $"SELECT count(*) FROM {Quote(n)}"), 1L, 1L}))
        Def("configurations", "configuration_id int, name nvarchar(35), value int, value_in_use int", Function(s) New List(Of Object()))
        Def("sequences", "name nvarchar(128), object_id int", Function(s) New List(Of Object()))
        Def("synonyms", "name nvarchar(128), object_id int, base_object_name nvarchar(1035)", Function(s) New List(Of Object()))
        Def("table_types", "name nvarchar(128), user_type_id int, type_table_object_id int", Function(s) New List(Of Object()))
        ' These views are always empty here, so, for one, procedures and functions show no
        ' parameters, unlike SQL Server.
        Def("parameters", "object_id int, name nvarchar(128), parameter_id int, system_type_id tinyint, max_length smallint, is_output bit", Function(s) New List(Of Object()))
        ' INFORMATION_SCHEMA
        Def("is_tables", "TABLE_CATALOG nvarchar(128), TABLE_SCHEMA nvarchar(128), TABLE_NAME nvarchar(128), TABLE_TYPE varchar(10)",
            Function(s) Catalog.Objects(s.Cn).Where(Function(o) o.Type = "U" OrElse o.Type = "V").Select(Function(o) New Object() {s.Database, "dbo", o.Name, If(o.Type = "U", "BASE TABLE", "VIEW")}))
        ' DATETIME_PRECISION is 3 for every date type, and NUMERIC_PRECISION is 10 for every
        ' integer type except bigint, whereas SQL Server gives, for example, 0 for date and 5 for
        ' smallint.
        Def("is_columns", "TABLE_CATALOG nvarchar(128), TABLE_SCHEMA nvarchar(128), TABLE_NAME nvarchar(128), COLUMN_NAME nvarchar(128), ORDINAL_POSITION int, COLUMN_DEFAULT nvarchar(4000), IS_NULLABLE varchar(3), DATA_TYPE nvarchar(128), CHARACTER_MAXIMUM_LENGTH int, CHARACTER_OCTET_LENGTH int, NUMERIC_PRECISION tinyint, NUMERIC_SCALE int, DATETIME_PRECISION smallint, COLLATION_NAME nvarchar(128)",
            Function(s) AllColumns(s).Select(Function(x) New Object() {s.Database, "dbo", x.Item1.Name, x.Item2.Name, CLng(x.Item2.Ordinal), x.Item2.DefaultSql, If(x.Item2.Nullable, "YES", "NO"), x.Item2.Type.Name,
                                                                      If(x.Item2.Type.IsString OrElse x.Item2.Type.IsBinary, CObj(CLng(x.Item2.Type.Length)), Nothing), If(x.Item2.Type.IsString OrElse x.Item2.Type.IsBinary, CObj(CLng(x.Item2.Type.MaxBytes())), Nothing),
                                                                      If(x.Item2.Type.IsExact, CObj(CLng(x.Item2.Type.Precision)), If(x.Item2.Type.IsInteger, CObj(If(x.Item2.Type.Name = "bigint", 19L, 10L)), Nothing)),
                                                                      If(x.Item2.Type.IsExact OrElse x.Item2.Type.IsInteger, CObj(CLng(x.Item2.Type.Scale)), Nothing), If(x.Item2.Type.IsDate, CObj(3L), Nothing), If(x.Item2.Type.IsString, "SQL_Latin1_General_CP1_CI_AS", Nothing)}))
        Def("is_views", "TABLE_CATALOG nvarchar(128), TABLE_SCHEMA nvarchar(128), TABLE_NAME nvarchar(128), VIEW_DEFINITION nvarchar(4000)",
            Function(s) Catalog.Objects(s.Cn).Where(Function(o) o.Type = "V").Select(Function(o) New Object() {s.Database, "dbo", o.Name, Catalog.ModuleDefinition(s.Cn, o.Name)}))
        Def("is_routines", "ROUTINE_CATALOG nvarchar(128), ROUTINE_SCHEMA nvarchar(128), ROUTINE_NAME nvarchar(128), ROUTINE_TYPE nvarchar(20), ROUTINE_DEFINITION nvarchar(4000)",
            Function(s) Catalog.Objects(s.Cn).Where(Function(o) o.Type = "P" OrElse o.Type = "FN").Select(Function(o) New Object() {s.Database, "dbo", o.Name, If(o.Type = "P", "PROCEDURE", "FUNCTION"), o.Definition}))
        Def("is_table_constraints", "CONSTRAINT_CATALOG nvarchar(128), CONSTRAINT_SCHEMA nvarchar(128), CONSTRAINT_NAME nvarchar(128), TABLE_CATALOG nvarchar(128), TABLE_SCHEMA nvarchar(128), TABLE_NAME nvarchar(128), CONSTRAINT_TYPE varchar(11)",
            Function(s) Catalog.Objects(s.Cn).Where(Function(o) {"PK", "UQ", "F", "C"}.Contains(o.Type)).Select(Function(o) New Object() {s.Database, "dbo", o.Name, s.Database, "dbo", o.Parent, If(o.Type = "PK", "PRIMARY KEY", If(o.Type = "UQ", "UNIQUE", If(o.Type = "F", "FOREIGN KEY", "CHECK")))}))
        ' This view is always empty here, though SQL Server lists the columns of each primary key,
        ' unique and foreign key constraint.
        Def("is_key_column_usage", "CONSTRAINT_NAME nvarchar(128), TABLE_SCHEMA nvarchar(128), TABLE_NAME nvarchar(128), COLUMN_NAME nvarchar(128), ORDINAL_POSITION int",
            Function(s) New List(Of Object()))
        ' Only dbo is listed here, while SQL Server's SCHEMATA lists each schema of the database.
        Def("is_schemata", "CATALOG_NAME nvarchar(128), SCHEMA_NAME nvarchar(128), SCHEMA_OWNER nvarchar(128)",
            Function(s) {New Object() {s.Database, "dbo", "dbo"}})
    End Sub

    Private Function SessionsSnapshot() As List(Of Session)
        SyncLock LiveSessions
            Return LiveSessions.ToList()
        End SyncLock
    End Function

    Private Iterator Function IndexRows(s As Session) As IEnumerable(Of Object())
        For Each t In Catalog.TableNames(s.Cn)
            Dim id = Catalog.ObjectId(t)
            Dim n = 1L
            Dim list = Catalog.Indexes(s.Cn, t)
            If Not list.Any(Function(x) x.Item3) Then Yield New Object() {id, Nothing, 0L, 0L, "HEAP", 0L, 0L, 0L, 0L, Nothing, 0L, 0L, 0L}
            For Each ix In list
                Dim shown = ix.Item1
                If shown.StartsWith(t & "$", StringComparison.OrdinalIgnoreCase) Then shown = shown.Substring(t.Length + 1)
                Dim filter = Catalog.Scalar(s.Cn, "SELECT sql FROM sqlite_master WHERE type='index' AND name=$1", ix.Item1)
                Dim hasFilter = filter IsNot Nothing AndAlso CStr(filter).IndexOf(" WHERE ", StringComparison.OrdinalIgnoreCase) > 0
                Yield New Object() {id, shown, If(ix.Item3, 1L, n + 1), If(ix.Item3, 1L, 2L), If(ix.Item3, "CLUSTERED", "NONCLUSTERED"), If(ix.Item2, 1L, 0L), If(ix.Item3, 1L, 0L), If(shown.StartsWith("UQ", StringComparison.OrdinalIgnoreCase), 1L, 0L), If(hasFilter, 1L, 0L),
                                    If(hasFilter, CStr(filter).Substring(CStr(filter).IndexOf(" WHERE ", StringComparison.OrdinalIgnoreCase) + 7), Nothing), 0L, 0L, 0L}
                If Not ix.Item3 Then n += 1
            Next
        Next
    End Function

    Private Iterator Function IndexColumnRows(s As Session) As IEnumerable(Of Object())
        For Each t In Catalog.TableNames(s.Cn)
            Dim ti = Catalog.GetTable(s.Cn, s.DbPath, t)
            Dim n = 1L
            For Each ix In Catalog.Indexes(s.Cn, t)
                Dim indexId = If(ix.Item3, 1L, n + 1)
                If Not ix.Item3 Then n += 1
                For k = 0 To ix.Item4.Count - 1
                    Dim c = ti.Column(ix.Item4(k))
                    ' is_included_column and is_descending_key are always 0, and key_ordinal just
                    ' counts the columns, so included and descending columns show as plain
                    ' ascending keys.
                    Yield New Object() {Catalog.ObjectId(t), indexId, CLng(k + 1), If(c Is Nothing, 0L, CLng(c.Ordinal)), CLng(k + 1), 0L, 0L}
                Next
            Next
        Next
    End Function

    Private Function Key(schemaName As String, name As String) As String
        Return If(schemaName.Equals("INFORMATION_SCHEMA", StringComparison.OrdinalIgnoreCase), "is_" & name.ToLowerInvariant(), name.ToLowerInvariant())
    End Function

    ''' <summary>Column shape of a system view, for expression typing.</summary>
    Public Function Shape(schemaName As String, name As String) As TableInfo
        Dim d As ViewDef = Nothing
        If Not Defs.TryGetValue(Key(schemaName, name), d) Then Return Nothing
        Dim t As New TableInfo With {.Name = name, .Schema = "temp"}
        For Each c In d.Columns
            t.Columns.Add(New ColumnInfo With {.Name = c.Item1, .Type = SqlType.Parse(c.Item2)})
        Next
        Return t
    End Function

    ''' <summary>(Re)builds the view as a TEMP table and returns the SQLite name to use in its place.</summary>
    Public Function Materialize(s As Session, schemaName As String, name As String, dbName As String) As String
        Dim k = Key(schemaName, name)
        Dim d As ViewDef = Nothing
        If Not Defs.TryGetValue(k, d) Then Throw New TsqlError(208, $"Invalid object name '{schemaName}.{name}'.")
        Dim tname = "sys$" & k
        s.Exec($"DROP TABLE IF EXISTS temp.{Quote(tname)}")
        s.Exec($"CREATE TEMP TABLE {Quote(tname)} ({String.Join(", ", d.Columns.Select(Function(c) Quote(c.Item1) & " " & SqlType.Parse(c.Item2).ToSqliteDecl() & If(SqlType.Parse(c.Item2).IsString, " COLLATE NOCASE", "")))})")
        Dim saved = s.Cn
        Dim other As Microsoft.Data.Sqlite.SqliteConnection = Nothing
        Dim rows As List(Of Object())
        ' A view asked for under master, or under the current database, is filled from the
        ' session's own database, so master.sys.tables shows this database's tables, unlike SQL
        ' Server.
        If dbName IsNot Nothing AndAlso Not dbName.Equals(s.Database, StringComparison.OrdinalIgnoreCase) AndAlso Not dbName.Equals("master", StringComparison.OrdinalIgnoreCase) AndAlso Databases.PathOf(dbName) IsNot Nothing Then
            other = Session.OpenSqlite(Databases.PathOf(dbName))
            Dim savedPath = s.DbPath
            s.Cn = other : s.DbPath = Databases.PathOf(dbName)
            Try
                rows = d.Rows(s).ToList()
            Finally
                s.Cn = saved : s.DbPath = savedPath
                other.Dispose()
            End Try
        Else
            rows = d.Rows(s).ToList()
        End If
        s.Interp.InsertRows(tname, "temp", d.Columns.Select(Function(c) c.Item1).ToList(), rows)
        Return "temp." & Quote(tname)
    End Function
End Module
