' The stand-in's own schema catalogue. SQLite keeps tables, columns (declared with their T-SQL type,
' see SqlType.ToSqliteDecl), indexes and views; the table __standin_meta keeps what SQLite cannot:
' identity columns, named default constraints, other constraint names, and stored modules
' (procedures, functions, triggers). sys.* and INFORMATION_SCHEMA views are built from this.
Imports Microsoft.Data.Sqlite

Public Class ColumnInfo
    Public Name As String
    Public Type As SqlType
    Public Nullable As Boolean = True
    Public IsIdentity As Boolean
    Public DefaultName As String
    Public DefaultSql As String
    Public Ordinal As Integer
    Public IsPk As Boolean
End Class

Public Class TableInfo
    Public Name As String
    Public Schema As String = "main"
    Public IsView As Boolean
    Public Columns As New List(Of ColumnInfo)
    Public IdentityRowid As Boolean

    Public Function Column(name As String) As ColumnInfo
        For Each c In Columns
            If c.Name.Equals(name, StringComparison.OrdinalIgnoreCase) Then Return c
        Next
        Return Nothing
    End Function

    Public ReadOnly Property Identity As ColumnInfo
        Get
            Return Columns.FirstOrDefault(Function(c) c.IsIdentity)
        End Get
    End Property
End Class

Public Class DbObject
    Public Name As String
    Public Type As String      ' U, V, P, FN, TR, PK, UQ, D, F, C
    Public Parent As String
    Public Definition As String
End Class

Public Module Catalog
    Public Const MetaTable As String = "__standin_meta"
    Private ReadOnly cache As New Dictionary(Of String, Dictionary(Of String, TableInfo))(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly versions As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)

    Public Sub EnsureMetaTable(cn As SqliteConnection)
        Using cmd = cn.CreateCommand()
            cmd.CommandText = $"CREATE TABLE IF NOT EXISTS {MetaTable} (kind TEXT NOT NULL, tbl TEXT COLLATE NOCASE, name TEXT COLLATE NOCASE, col TEXT COLLATE NOCASE, info TEXT, created TEXT DEFAULT (strftime('%Y-%m-%d %H:%M:%f','now','localtime')))"
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Public Function ObjectId(name As String) As Long
        ' Ids come from a hash of the lower-cased name, kept to 30 bits and offset by 1000, so a
        ' name maps to the same id in every database and after a drop and re-create, whereas SQL
        ' Server gives each created object its own id.
        Dim h As UInteger = 2166136261UI
        For Each ch In name.ToLowerInvariant()
            h = CUInt((CULng(h Xor AscW(ch)) * 16777619UL) And &HFFFFFFFFUL)
        Next
        Return CLng(h And &H3FFFFFFFUI) + 1000L
    End Function

    Public Sub Forget(path As String)
        SyncLock cache
            cache.Remove(path)
            versions(path) = If(versions.ContainsKey(path), versions(path), 0) + 1
        End SyncLock
    End Sub

    ''' <summary>Drops cached table shapes after DDL (all sessions see the change).</summary>
    Public Sub Invalidate(path As String)
        Forget(path)
    End Sub

    Public Function Version(path As String) As Integer
        SyncLock cache
            Dim v = 0
            versions.TryGetValue(path, v)
            Return v
        End SyncLock
    End Function

    Public Function Scalar(cn As SqliteConnection, sql As String, ParamArray args As Object()) As Object
        Using cmd = cn.CreateCommand()
            cmd.CommandText = sql
            For i = 0 To args.Length - 1
                cmd.Parameters.AddWithValue("$" & (i + 1).ToString(), If(args(i), DBNull.Value))
            Next
            Dim r = cmd.ExecuteScalar()
            Return If(TypeOf r Is DBNull, Nothing, r)
        End Using
    End Function

    Public Sub Exec(cn As SqliteConnection, sql As String, ParamArray args As Object())
        Using cmd = cn.CreateCommand()
            cmd.CommandText = sql
            For i = 0 To args.Length - 1
                cmd.Parameters.AddWithValue("$" & (i + 1).ToString(), If(args(i), DBNull.Value))
            Next
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Public Function Rows(cn As SqliteConnection, sql As String, ParamArray args As Object()) As List(Of Object())
        Dim list As New List(Of Object())
        Using cmd = cn.CreateCommand()
            cmd.CommandText = sql
            For i = 0 To args.Length - 1
                cmd.Parameters.AddWithValue("$" & (i + 1).ToString(), If(args(i), DBNull.Value))
            Next
            Using r = cmd.ExecuteReader()
                While r.Read()
                    Dim row = New Object(r.FieldCount - 1) {}
                    r.GetValues(row)
                    For i = 0 To row.Length - 1
                        If TypeOf row(i) Is DBNull Then row(i) = Nothing
                    Next
                    list.Add(row)
                End While
            End Using
        End Using
        Return list
    End Function

    ''' <summary>Table (or view) shape by name in the given schema (main, temp or an attached alias).</summary>
    Public Function GetTable(cn As SqliteConnection, path As String, name As String, Optional schema As String = "main") As TableInfo
        If name Is Nothing Then Return Nothing
        Dim key = schema & "." & name
        If schema = "main" Then
            SyncLock cache
                Dim d As Dictionary(Of String, TableInfo) = Nothing
                If cache.TryGetValue(path, d) AndAlso d.ContainsKey(key) Then Return d(key)
            End SyncLock
        End If
        Dim t = LoadTable(cn, name, schema)
        If schema = "main" AndAlso t IsNot Nothing Then
            SyncLock cache
                If Not cache.ContainsKey(path) Then cache(path) = New Dictionary(Of String, TableInfo)(StringComparer.OrdinalIgnoreCase)
                cache(path)(key) = t
            End SyncLock
        End If
        Return t
    End Function

    Private Function LoadTable(cn As SqliteConnection, name As String, schema As String) As TableInfo
        Dim q = Lexer.Quote(schema)
        Dim master = If(schema = "temp", "sqlite_temp_master", q & ".sqlite_master")
        Dim kind = Scalar(cn, $"SELECT type FROM {master} WHERE type IN ('table','view') AND name = $1 COLLATE NOCASE", name)
        If kind Is Nothing Then Return Nothing
        Dim t As New TableInfo With {.Name = CStr(Scalar(cn, $"SELECT name FROM {master} WHERE type IN ('table','view') AND name = $1 COLLATE NOCASE", name)), .Schema = schema, .IsView = CStr(kind) = "view"}
        Dim meta As New List(Of Object())
        If schema <> "temp" AndAlso Scalar(cn, $"SELECT 1 FROM {master} WHERE name = '{MetaTable}'") IsNot Nothing Then
            meta = Rows(cn, $"SELECT kind, name, col, info FROM {q}.{MetaTable} WHERE tbl = $1 AND kind IN ('identity','default','viewcol')", t.Name)
        End If
        For Each r In Rows(cn, $"PRAGMA {q}.table_xinfo({Lexer.Quote(t.Name)})")
            Dim c As New ColumnInfo With {.Ordinal = CInt(CLng(r(0))) + 1, .Name = CStr(r(1)), .Nullable = CLng(r(3)) = 0, .IsPk = CLng(r(5)) > 0}
            Dim decl = If(r(2), "").ToString()
            c.Type = If(SqlType.Parse(decl), New SqlType("sql_variant"))
            ' A column declared INTEGER PRIMARY KEY is reported as an identity column even without
            ' IDENTITY, because SQLite fills it from the rowid, whereas in SQL Server an int
            ' primary key is an identity only when declared so.
            If decl.Equals("INTEGER", StringComparison.OrdinalIgnoreCase) AndAlso c.IsPk Then
                c.IsIdentity = True : c.Nullable = False : t.IdentityRowid = True
            End If
            t.Columns.Add(c)
        Next
        For Each m In meta
            Dim c = t.Column(CStr(m(2)))
            If c Is Nothing Then Continue For
            If CStr(m(0)) = "viewcol" Then
                If c.Type.Name = "sql_variant" Then c.Type = If(SqlType.Parse(CStr(m(3))), c.Type)
            ElseIf CStr(m(0)) = "identity" Then
                c.IsIdentity = True : c.Nullable = False
                Dim ty = SqlType.Parse(CStr(If(m(3), "int")))
                If ty IsNot Nothing Then c.Type = ty
            Else
                c.DefaultName = CStr(m(1)) : c.DefaultSql = CStr(m(3))
            End If
        Next
        Return t
    End Function

    ''' <summary>Every non-table object recorded in the meta table, plus views and indexes from SQLite.</summary>
    Public Function Objects(cn As SqliteConnection, Optional schema As String = "main") As List(Of DbObject)
        Dim q = Lexer.Quote(schema)
        Dim list As New List(Of DbObject)
        For Each r In Rows(cn, $"SELECT type, name, tbl_name FROM {q}.sqlite_master WHERE type IN ('table','view') AND name NOT LIKE 'sqlite%' AND name <> '{MetaTable}'")
            list.Add(New DbObject With {.Name = CStr(r(1)), .Type = If(CStr(r(0)) = "view", "V", "U")})
        Next
        If Scalar(cn, $"SELECT 1 FROM {q}.sqlite_master WHERE name = '{MetaTable}'") IsNot Nothing Then
            For Each r In Rows(cn, $"SELECT kind, tbl, name, col, info FROM {q}.{MetaTable} WHERE kind IN ('default','constraint','module')")
                Select Case CStr(r(0))
                    Case "default" : list.Add(New DbObject With {.Name = CStr(r(2)), .Type = "D", .Parent = CStr(r(1)), .Definition = CStr(r(4))})
                    Case "constraint" : list.Add(New DbObject With {.Name = CStr(r(2)), .Type = CStr(r(3)), .Parent = CStr(r(1)), .Definition = CStr(r(4))})
                    Case "module"
                        If CStr(r(3)) <> "V" Then list.Add(New DbObject With {.Name = CStr(r(2)), .Type = CStr(r(3)), .Parent = CStr(r(1)), .Definition = CStr(r(4))})
                End Select
            Next
        End If
        Return list
    End Function

    Public Function FindObject(cn As SqliteConnection, name As String, Optional schema As String = "main") As DbObject
        Return Objects(cn, schema).FirstOrDefault(Function(o) o.Name.Equals(name, StringComparison.OrdinalIgnoreCase))
    End Function

    Public Function ModuleDefinition(cn As SqliteConnection, name As String) As String
        Return CStr(Scalar(cn, $"SELECT info FROM {MetaTable} WHERE kind = 'module' AND name = $1", name))
    End Function

    Public Function TableNames(cn As SqliteConnection, Optional schema As String = "main") As List(Of String)
        Dim master = If(schema = "temp", "sqlite_temp_master", Lexer.Quote(schema) & ".sqlite_master")
        Return Rows(cn, $"SELECT name FROM {master} WHERE type = 'table' AND name NOT LIKE 'sqlite%' AND name <> '{MetaTable}' ORDER BY name").Select(Function(r) CStr(r(0))).ToList()
    End Function

    ''' <summary>Indexes of a table: name, unique, is primary key, columns (in order), filter text.</summary>
    Public Function Indexes(cn As SqliteConnection, table As String, Optional schema As String = "main") As List(Of Tuple(Of String, Boolean, Boolean, List(Of String)))
        Dim q = Lexer.Quote(schema)
        Dim list As New List(Of Tuple(Of String, Boolean, Boolean, List(Of String)))
        For Each r In Rows(cn, $"PRAGMA {q}.index_list({Lexer.Quote(table)})")
            Dim idx = CStr(r(1))
            Dim cols = Rows(cn, $"PRAGMA {q}.index_info({Lexer.Quote(idx)})").Select(Function(x) CStr(If(x(2), ""))).ToList()
            Dim origin = CStr(r(3))
            Dim shownName = idx
            If origin <> "c" Then
                Dim named = Scalar(cn, $"SELECT name FROM {q}.{MetaTable} WHERE kind = 'constraint' AND tbl = $1 AND col = $2", table, If(origin = "pk", "PK", "UQ"))
                ' Unnamed keys get fixed names, PK_ plus the table, or UQ_ plus the table and
                ' SQLite's own index name, whereas SQL Server generates key names with a
                ' hexadecimal suffix.
                shownName = If(named IsNot Nothing, CStr(named), If(origin = "pk", "PK_" & table, "UQ_" & table & "_" & idx))
            End If
            list.Add(Tuple.Create(shownName, CLng(r(2)) <> 0, origin = "pk", cols))
        Next
        Dim t = LoadTable(cn, table, schema)
        If t IsNot Nothing AndAlso t.IdentityRowid AndAlso Not list.Any(Function(x) x.Item3) Then
            Dim named = Scalar(cn, $"SELECT name FROM {q}.{MetaTable} WHERE kind = 'constraint' AND tbl = $1 AND col = 'PK'", table)
            list.Insert(0, Tuple.Create(If(named IsNot Nothing, CStr(named), "PK_" & table), True, True, New List(Of String) From {t.Identity.Name}))
        End If
        Return list
    End Function
End Module
