' DDL: CREATE/ALTER/DROP TABLE, INDEX, VIEW, PROCEDURE, FUNCTION, TRIGGER, TRUNCATE, sp_rename.
' Tables are created in SQLite with declared types that keep the T-SQL type (SqlType.ToSqliteDecl).
' Changes SQLite's ALTER TABLE cannot make (ALTER COLUMN, ADD CONSTRAINT ... DEFAULT, NOT NULL or
' non-constant defaults on added columns) edit the stored CREATE TABLE text (writable_schema),
' which SQLite allows for changes that do not alter the stored rows.
Imports System.Text

Public Module Ddl
    Public Sub Run(s As Session, interp As Interpreter, toks As List(Of Token))
        Dim verb = toks(0).Text.ToUpperInvariant()
        Dim i = 1
        If verb = "CREATE" AndAlso toks(1).IsWord("OR") Then i = 3 ' CREATE OR ALTER
        While i < toks.Count AndAlso toks(i).IsWord("UNIQUE", "CLUSTERED", "NONCLUSTERED")
            i += 1
        End While
        Dim what = toks(i).Text.ToUpperInvariant()
        If verb = "TRUNCATE" Then
            Dim parts = NameParts(toks, 2)
            Dim t = TableRef(s, parts)
            ' TRUNCATE becomes a plain DELETE with no check for other tables that reference this
            ' one, whereas SQL Server refuses TRUNCATE TABLE on a table referenced by a foreign
            ' key.
            s.Exec($"DELETE FROM {t}")
            Try
                s.Exec($"DELETE FROM sqlite_sequence WHERE name = {StrLit(parts.Last().Text)}")
            Catch
            End Try
            Return
        End If
        Select Case what
            Case "DATABASE", "LOGIN", "USER", "ROLE", "SCHEMA", "TYPE", "SYNONYM", "STATISTICS", "FULLTEXT", "ASSEMBLY", "SERVER", "CERTIFICATE", "MASTER", "CREDENTIAL", "PARTITION", "SEQUENCE", "EVENT", "XML", "AUTHORIZATION", "APPLICATION"
                ServerCommands.RunDdl(s, interp, toks, verb, what)
            Case "TABLE"
                If verb = "CREATE" Then
                    Dim parts = NameParts(toks, i + 1)
                    Dim open = i + 1 + parts.Count * 2 - 1
                    CreateTable(s, parts, toks.Skip(open).ToList(), parts.Last().Text.StartsWith("#"))
                ElseIf verb = "ALTER" Then
                    AlterTable(s, toks, i + 1)
                Else
                    DropObjects(s, toks, i + 1, "table")
                End If
            Case "INDEX"
                If verb = "CREATE" Then
                    CreateIndex(s, toks)
                ElseIf verb = "DROP" Then
                    DropIndex(s, toks, i + 1)
                End If
            Case "VIEW" : If verb = "DROP" Then DropObjects(s, toks, i + 1, "view") Else CreateView(s, toks, i + 1)
            Case "PROC", "PROCEDURE", "FUNCTION", "TRIGGER"
                Dim code = If(what = "FUNCTION", "FN", If(what = "TRIGGER", "TR", "P"))
                If verb = "DROP" Then
                    DropObjects(s, toks, i + 1, code)
                Else
                    StoreModule(s, toks, i + 1, code)
                End If
            Case Else
                Throw New TsqlError(343, $"Unknown object type '{what}' used in a CREATE, DROP, or ALTER statement.", 15)
        End Select
    End Sub

    Public Function NameParts(t As List(Of Token), i As Integer) As List(Of Token)
        Dim parts As New List(Of Token)
        While i < t.Count AndAlso (t(i).IsName OrElse t(i).Kind = TokKind.Var)
            parts.Add(t(i))
            If i + 1 < t.Count AndAlso t(i + 1).IsOp(".") Then
                i += 2
                If i < t.Count AndAlso t(i).IsOp(".") Then i += 1
            Else
                Exit While
            End If
        End While
        Return parts
    End Function

    ''' <summary>schema-qualified SQLite reference for a T-SQL table name.</summary>
    Public Function TableRef(s As Session, parts As List(Of Token)) As String
        Dim name = parts.Last().Text
        If name.StartsWith("#") Then Return "temp." & Quote(name)
        Return New Rewriter(s).EmitTableName(parts)
    End Function

    Private Function Bump(s As Session) As Integer
        Catalog.Invalidate(s.DbPath)
        Return 0
    End Function

    Private Function Meta(s As Session, kind As String, tbl As String, name As String, col As String, info As String) As Integer
        Catalog.Exec(s.Cn, $"INSERT INTO {Catalog.MetaTable}(kind, tbl, name, col, info) VALUES ($1,$2,$3,$4,$5)", kind, tbl, name, col, info)
        Return 0
    End Function

    Private Function DefaultName(table As String, col As String) As String
        Return $"DF__{table}__{col}__{(Catalog.ObjectId(table & "." & col) And &HFFFFFF):X6}"
    End Function

    ' ---------------- CREATE TABLE ----------------

    Private Class ColDef
        Public Name As String
        Public Type As SqlType
        Public NotNull As Boolean
        Public Identity As Boolean
        Public DefaultSql As String
        Public DefaultTsql As String
        Public DefaultName As String
        Public Pk As Boolean
        Public Unique As Boolean
        Public CheckSql As String
        Public RefSql As String
        Public Computed As String
    End Class

    Private Function ParseColDef(s As Session, table As String, el As List(Of Token)) As ColDef
        Dim c As New ColDef With {.Name = el(0).Text}
        Dim i = 1
        If i < el.Count AndAlso el(i).IsWord("AS") Then
            Dim t As SqlType = Nothing
            Dim exprToks = el.Skip(2).TakeWhile(Function(x) Not x.IsWord("PERSISTED")).ToList()
            c.Computed = Rewriter.Expression(s, exprToks, t)
            c.Type = If(t, SqlType.NVarChar(4000))
            Return c
        End If
        Dim typeEnd = i + 1
        If typeEnd < el.Count AndAlso el(typeEnd).IsOp("(") Then typeEnd = MatchParen(el, typeEnd) + 1
        c.Type = SqlType.Parse(String.Join("", el.Skip(i).Take(typeEnd - i).Select(Function(x) x.Text)))
        If c.Type Is Nothing Then Throw New TsqlError(2715, $"Column, parameter, or variable #1: Cannot find data type {el(i).Text}.")
        i = typeEnd
        Dim constraintName As String = Nothing
        While i < el.Count
            Dim k = el(i)
            If k.IsWord("IDENTITY") Then
                c.Identity = True : i += 1
                ' Seed and increment in IDENTITY(seed, increment) are skipped, so identity values
                ' start at 1 and step by 1 here whatever the declaration says, unlike SQL Server.
                If i < el.Count AndAlso el(i).IsOp("(") Then i = MatchParen(el, i) + 1
            ElseIf k.IsWord("NOT") AndAlso i + 1 < el.Count AndAlso el(i + 1).IsWord("NULL") Then
                c.NotNull = True : i += 2
            ElseIf k.IsWord("NULL") Then
                i += 1
            ElseIf k.IsWord("CONSTRAINT") Then
                constraintName = el(i + 1).Text : i += 2
            ElseIf k.IsWord("DEFAULT") Then
                Dim p As New ExprParser(el, i + 1)
                p.ParseExpr()
                Dim exprToks = el.GetRange(i + 1, p.Pos - i - 1)
                Dim t As SqlType = Nothing
                c.DefaultSql = Rewriter.Expression(s, exprToks, t)
                c.DefaultTsql = "(" & CompactText(exprToks) & ")"
                c.DefaultName = If(constraintName, DefaultName(table, c.Name))
                constraintName = Nothing
                i = p.Pos
            ElseIf k.IsWord("PRIMARY") Then
                c.Pk = True : i += 2
                If constraintName IsNot Nothing Then Meta(s, "constraint", table, constraintName, "PK", "") : constraintName = Nothing
            ElseIf k.IsWord("UNIQUE") Then
                c.Unique = True : i += 1
                If constraintName IsNot Nothing Then Meta(s, "constraint", table, constraintName, "UQ", "") : constraintName = Nothing
            ElseIf k.IsWord("CHECK") Then
                Dim close = MatchParen(el, i + 1)
                Dim t As SqlType = Nothing
                c.CheckSql = Rewriter.Expression(s, el.GetRange(i + 2, close - i - 2), t)
                If constraintName IsNot Nothing Then Meta(s, "constraint", table, constraintName, "C", "") : constraintName = Nothing
                i = close + 1
            ElseIf k.IsWord("FOREIGN") Then
                i += 2
            ElseIf k.IsWord("REFERENCES") Then
                Dim parts = NameParts(el, i + 1)
                i += 1 + parts.Count * 2 - 1
                Dim refCols = ""
                If i < el.Count AndAlso el(i).IsOp("(") Then
                    Dim close = MatchParen(el, i)
                    refCols = "(" & String.Join(",", SplitCommas(el, i + 1, close).Select(Function(x) Quote(x.Last().Text))) & ")"
                    i = close + 1
                End If
                c.RefSql = $"REFERENCES {Quote(parts.Last().Text)}{refCols}" & RefActions(el, i)
                If constraintName IsNot Nothing Then Meta(s, "constraint", table, constraintName, "F", parts.Last().Text) : constraintName = Nothing
            ElseIf k.IsOp("(") Then
                i = MatchParen(el, i) + 1
            Else
                i += 1 ' CLUSTERED, NONCLUSTERED, ASC, COLLATE x, ROWGUIDCOL, SPARSE, WITH ...
                ' A column COLLATE clause is skipped, and ColumnSql gives every string and
                ' uniqueidentifier column NOCASE, so a column declared with a case-sensitive
                ' collation still compares case-insensitively, unlike SQL Server.
                If k.IsWord("COLLATE") Then i += 1
            End If
        End While
        Return c
    End Function

    Private Function RefActions(el As List(Of Token), ByRef i As Integer) As String
        Dim sb As New StringBuilder()
        While i + 2 < el.Count AndAlso el(i).IsWord("ON") AndAlso el(i + 1).IsWord("DELETE", "UPDATE")
            Dim ev = el(i + 1).Text.ToUpperInvariant()
            i += 2
            If el(i).IsWord("CASCADE") Then
                sb.Append($" ON {ev} CASCADE") : i += 1
            ElseIf el(i).IsWord("SET") Then
                sb.Append($" ON {ev} SET {el(i + 1).Text.ToUpperInvariant()}") : i += 2
            ElseIf el(i).IsWord("NO") Then
                i += 2
            End If
        End While
        If i < el.Count AndAlso el(i).IsWord("NOT") Then i += 3 ' NOT FOR REPLICATION
        Return sb.ToString()
    End Function

    Private Function ColumnSql(c As ColDef, identityPk As Boolean) As String
        If c.Computed IsNot Nothing Then Return $"{Quote(c.Name)} {c.Type.ToSqliteDecl()} GENERATED ALWAYS AS ({c.Computed}) VIRTUAL"
        Dim sb As New StringBuilder(Quote(c.Name))
        If identityPk Then
            sb.Append(" INTEGER PRIMARY KEY AUTOINCREMENT")
        Else
            sb.Append(" " & c.Type.ToSqliteDecl())
            If c.Type.IsString OrElse c.Type.Name = "uniqueidentifier" Then sb.Append(" COLLATE NOCASE")
            If c.NotNull AndAlso Not c.Identity Then sb.Append(" NOT NULL")
            If c.Pk Then sb.Append(" PRIMARY KEY")
            ' SQLite lets a UNIQUE column hold many NULLs, while a SQL Server unique constraint
            ' treats NULLs as equal and allows only one.
            If c.Unique Then sb.Append(" UNIQUE")
        End If
        If c.DefaultSql IsNot Nothing Then sb.Append($" DEFAULT ({c.DefaultSql})")
        If c.CheckSql IsNot Nothing Then sb.Append($" CHECK ({c.CheckSql})")
        If c.RefSql IsNot Nothing Then sb.Append(" " & c.RefSql)
        Return sb.ToString()
    End Function

    Public Sub CreateTable(s As Session, parts As List(Of Token), body As List(Of Token), temp As Boolean)
        Dim name = parts.Last().Text
        If Not body(0).IsOp("(") Then Throw New TsqlError(102, $"Incorrect syntax near '{name}'.", 15)
        If Catalog.GetTable(s.Cn, s.DbPath, name, If(temp, "temp", "main")) IsNot Nothing Then
            Throw New TsqlError(2714, $"There is already an object named '{name}' in the database.")
        End If
        If Not temp Then Catalog.Exec(s.Cn, $"DELETE FROM {Catalog.MetaTable} WHERE tbl = $1", name)
        Dim close = MatchParen(body, 0)
        Dim elements = SplitCommas(body, 1, close)
        Dim cols As New List(Of ColDef)
        Dim tableConstraints As New List(Of String)
        Dim pkCols As List(Of String) = Nothing
        Dim pkName As String = Nothing
        Dim metaRows As New List(Of String())
        Dim indexes As New List(Of String)
        For Each el In elements
            If el.Count = 0 Then Continue For
            Dim cname As String = Nothing
            Dim j = 0
            If el(0).IsWord("CONSTRAINT") Then cname = el(1).Text : j = 2
            Dim k = el(j)
            If k.IsWord("PRIMARY", "UNIQUE", "FOREIGN", "CHECK", "INDEX") AndAlso el(0).Kind = TokKind.Ident Then
                If k.IsWord("INDEX") Then
                    Dim open = el.FindIndex(Function(x) x.IsOp("("))
                    Dim c2 = MatchParen(el, open)
                    Dim ic = String.Join(",", SplitCommas(el, open + 1, c2).Select(Function(x) Quote(x(0).Text)))
                    indexes.Add($"CREATE {If(el.Any(Function(x) x.IsWord("UNIQUE")), "UNIQUE ", "")}INDEX {If(temp, "temp.", "")}{Quote(name & "$" & el(j + 1).Text)} ON {Quote(name)} ({ic})")
                    Continue For
                End If
                Dim open2 = el.FindIndex(j, Function(x) x.IsOp("("))
                Dim close2 = MatchParen(el, open2)
                If k.IsWord("CHECK") Then
                    Dim t As SqlType = Nothing
                    tableConstraints.Add("CHECK (" & Rewriter.Expression(s, el.GetRange(open2 + 1, close2 - open2 - 1), t) & ")")
                    If cname IsNot Nothing Then metaRows.Add({"constraint", cname, "C"})
                    Continue For
                End If
                Dim colList = SplitCommas(el, open2 + 1, close2).Select(Function(x) x(0).Text).ToList()
                Dim colSql = String.Join(",", colList.Select(Function(x) Quote(x)))
                If k.IsWord("PRIMARY") Then
                    pkCols = colList : pkName = cname
                ElseIf k.IsWord("UNIQUE") Then
                    tableConstraints.Add($"UNIQUE ({colSql})")
                    If cname IsNot Nothing Then metaRows.Add({"constraint", cname, "UQ"})
                Else
                    Dim refIdx = el.FindIndex(Function(x) x.IsWord("REFERENCES"))
                    Dim rparts = NameParts(el, refIdx + 1)
                    Dim p = refIdx + 1 + rparts.Count * 2 - 1
                    Dim refCols = ""
                    If p < el.Count AndAlso el(p).IsOp("(") Then
                        Dim c3 = MatchParen(el, p)
                        refCols = "(" & String.Join(",", SplitCommas(el, p + 1, c3).Select(Function(x) Quote(x.Last().Text))) & ")"
                        p = c3 + 1
                    End If
                    tableConstraints.Add($"FOREIGN KEY ({colSql}) REFERENCES {Quote(rparts.Last().Text)}{refCols}{RefActions(el, p)}")
                    If cname IsNot Nothing Then metaRows.Add({"constraint", cname, "F", rparts.Last().Text})
                End If
                Continue For
            End If
            cols.Add(ParseColDef(s, name, el))
        Next
        Dim identity = cols.FirstOrDefault(Function(c) c.Identity)
        Dim identityPk = identity IsNot Nothing AndAlso (identity.Pk OrElse (pkCols IsNot Nothing AndAlso pkCols.Count = 1 AndAlso pkCols(0).Equals(identity.Name, StringComparison.OrdinalIgnoreCase)))
        Dim defs As New List(Of String)
        For Each c In cols
            defs.Add(ColumnSql(c, identityPk AndAlso c Is identity))
        Next
        If pkCols IsNot Nothing AndAlso Not identityPk Then defs.Add($"PRIMARY KEY ({String.Join(",", pkCols.Select(Function(x) Quote(x)))})")
        defs.AddRange(tableConstraints)
        Dim sql = $"CREATE {If(temp, "TEMP ", "")}TABLE {If(temp, "", "")}{If(temp, Quote(name), TableRef(s, parts))} ({String.Join(", ", defs)})"
        s.Exec(sql)
        If temp Then s.Dirty = True
        For Each ix In indexes : s.Exec(ix) : Next
        If Not temp Then
            If pkName IsNot Nothing Then Meta(s, "constraint", name, pkName, "PK", "")
            For Each m In metaRows : Meta(s, m(0), name, m(1), m(2), If(m.Length > 3, m(3), "")) : Next
            For Each c In cols
                If c.DefaultName IsNot Nothing Then Meta(s, "default", name, c.DefaultName, c.Name, c.DefaultTsql)
                If c.Identity AndAlso (Not identityPk OrElse c.Type.Name <> "int") Then Meta(s, "identity", name, If(identityPk, "rowid", "trigger"), c.Name, c.Type.ToString())
            Next
            If identity IsNot Nothing AndAlso Not identityPk Then IdentityTrigger(s, name, identity.Name)
            Meta(s, "created", name, name, "U", "")
        ElseIf identity IsNot Nothing AndAlso Not identityPk Then
            IdentityTrigger(s, name, identity.Name, True)
        End If
        Bump(s)
    End Sub

    ''' <summary>Identity for a column that is not the single-column primary key: filled after insert.</summary>
    Private Sub IdentityTrigger(s As Session, table As String, col As String, Optional temp As Boolean = False)
        Dim trg = Quote("__identity_" & table)
        ' The value is max(col) + 1 at insert time, so after the row with the highest value is
        ' deleted, that value is handed out again, whereas SQL Server does not reuse identity
        ' values after a delete.
        s.Exec($"CREATE {If(temp, "TEMP ", "")}TRIGGER IF NOT EXISTS {trg} AFTER INSERT ON {Quote(table)} FOR EACH ROW WHEN NEW.{Quote(col)} IS NULL BEGIN " &
               $"UPDATE {Quote(table)} SET {Quote(col)} = (SELECT ifnull(max({Quote(col)}), 0) + 1 FROM {Quote(table)}) WHERE rowid = NEW.rowid; END")
    End Sub

    Public Sub CreateTableFromResult(s As Session, target As String, res As QueryResult)
        Dim temp = target.StartsWith("#")
        Dim cols = res.Columns.Select(Function(c, i) $"{Quote(If(c.Name = "", "Column" & (i + 1).ToString(), c.Name))} {c.Type.ToSqliteDecl()}{If(c.Type.IsString, " COLLATE NOCASE", "")}")
        s.Exec($"CREATE {If(temp, "TEMP ", "")}TABLE {Quote(target)} ({String.Join(", ", cols)})")
        If temp Then s.Dirty = True
        Bump(s)
    End Sub

    ' ---------------- ALTER TABLE ----------------

    Private Sub AlterTable(s As Session, toks As List(Of Token), i As Integer)
        Dim parts = NameParts(toks, i)
        Dim table = parts.Last().Text
        Dim schema = If(table.StartsWith("#"), "temp", "main")
        Dim ti = Catalog.GetTable(s.Cn, s.DbPath, table, schema)
        If ti Is Nothing Then Throw New TsqlError(4902, $"Cannot find the object ""{table}"" because it does not exist or you do not have permissions.")
        table = ti.Name
        i += parts.Count * 2 - 1
        If toks(i).IsWord("WITH") Then i += 2 ' WITH CHECK / WITH NOCHECK
        Dim action = toks(i).Text.ToUpperInvariant()
        Select Case action
            Case "ADD"
                For Each el In SplitCommas(toks, i + 1, toks.Count)
                    If el.Count = 0 Then Continue For
                    If el(0).IsWord("CONSTRAINT") OrElse el(0).IsWord("PRIMARY", "UNIQUE", "FOREIGN", "CHECK", "DEFAULT") AndAlso el(0).Kind = TokKind.Ident Then
                        AddConstraint(s, ti, el)
                    Else
                        AddColumn(s, ti, el)
                        ti = Catalog.GetTable(s.Cn, s.DbPath, table, schema)
                    End If
                Next
            Case "ALTER"
                Dim el = toks.Skip(i + 2).ToList()
                Dim c = ParseColDef(s, table, el)
                Dim existing = ti.Column(c.Name)
                If existing Is Nothing Then Throw New TsqlError(4924, $"ALTER TABLE ALTER COLUMN failed because column '{c.Name}' does not exist in table '{table}'.")
                ' Only the declared column text is rewritten. Stored values are not converted to
                ' the new type, and NOT NULL is not checked against existing rows, whereas SQL
                ' Server converts the data and fails the ALTER when a value does not fit or a NULL
                ' is present.
                EditColumn(s, table, c.Name, Function(old)
                                                     Dim keep = KeepClauses(old)
                                                     Dim def = ColumnSql(New ColDef With {.Name = existing.Name, .Type = c.Type, .NotNull = c.NotNull}, False)
                                                     If existing.IsIdentity AndAlso ti.IdentityRowid Then Return Render(old)
                                                     Return def & keep
                                                 End Function)
            Case "DROP"
                Dim j = i + 1
                If toks(j).IsWord("COLUMN") Then
                    j += 1
                    Dim ifExists = False
                    If toks(j).IsWord("IF") Then ifExists = True : j += 2
                    For Each el In SplitCommas(toks, j, toks.Count)
                        Dim col = el.Last().Text
                        If ti.Column(col) Is Nothing Then
                            If ifExists Then Continue For
                            Throw New TsqlError(4924, $"ALTER TABLE DROP COLUMN failed because column '{col}' does not exist in table '{table}'.")
                        End If
                        For Each ix In Catalog.Rows(s.Cn, $"SELECT name FROM sqlite_master WHERE type='index' AND tbl_name=$1 AND sql IS NOT NULL", table)
                            Dim ixCols = Catalog.Rows(s.Cn, $"PRAGMA index_info({Quote(CStr(ix(0)))})").Select(Function(x) CStr(If(x(2), ""))).ToList()
                            ' Indexes on the column are dropped along with it, whereas SQL Server
                            ' refuses to drop a column that an index depends on.
                            If ixCols.Any(Function(x) x.Equals(col, StringComparison.OrdinalIgnoreCase)) Then s.Exec($"DROP INDEX {Quote(CStr(ix(0)))}")
                        Next
                        s.Exec($"ALTER TABLE {Quote(table)} DROP COLUMN {Quote(col)}")
                        Catalog.Exec(s.Cn, $"DELETE FROM {Catalog.MetaTable} WHERE tbl = $1 AND col = $2 AND kind IN ('default','identity')", table, col)
                    Next
                Else
                    If toks(j).IsWord("CONSTRAINT") Then j += 1
                    Dim ifExists = False
                    If toks(j).IsWord("IF") Then ifExists = True : j += 2
                    For Each el In SplitCommas(toks, j, toks.Count)
                        DropConstraint(s, ti, el.Last().Text, ifExists)
                    Next
                End If
            ' These ALTER TABLE forms are accepted and do nothing here, whereas SQL Server acts on
            ' them: constraint checking, trigger enabling, table options, rebuilds and partition
            ' switches.
            Case "NOCHECK", "CHECK", "ENABLE", "DISABLE", "SET", "REBUILD", "SWITCH"
            Case Else
                Throw New TsqlError(102, $"Incorrect syntax near '{toks(i).Text}'.", 15)
        End Select
        Bump(s)
    End Sub

    ''' <summary>Clauses of an existing SQLite column definition that ALTER COLUMN keeps (DEFAULT, CHECK, REFERENCES).</summary>
    Private Function KeepClauses(old As List(Of Token)) As String
        Dim sb As New StringBuilder()
        Dim i = 2
        While i < old.Count
            If old(i).IsWord("DEFAULT", "CHECK", "REFERENCES") Then
                Dim j = i + 1
                If j < old.Count AndAlso old(j).IsOp("(") Then j = MatchParen(old, j) + 1 Else j += 1
                If old(i).IsWord("REFERENCES") Then
                    While j < old.Count AndAlso Not old(j).IsWord("DEFAULT", "CHECK") : j += 1 : End While
                End If
                sb.Append(" " & Render(old.GetRange(i, j - i)))
                i = j
            Else
                i += 1
            End If
        End While
        Return sb.ToString()
    End Function

    Private Sub AddColumn(s As Session, ti As TableInfo, el As List(Of Token))
        If el(0).IsWord("COLUMN") Then el = el.Skip(1).ToList()
        Dim c = ParseColDef(s, ti.Name, el)
        If ti.Column(c.Name) IsNot Nothing Then Throw New TsqlError(2705, $"Column names in each table must be unique. Column name '{c.Name}' in table 'dbo.{ti.Name}' is specified more than once.")
        Dim q = Quote(ti.Name), qc = Quote(c.Name)
        Dim tq = If(ti.Schema = "temp", "temp.", "") & q
        Dim plain As New ColDef With {.Name = c.Name, .Type = c.Type, .RefSql = c.RefSql, .Computed = c.Computed}
        s.Exec($"ALTER TABLE {tq} ADD COLUMN {ColumnSql(plain, False)}")
        If c.Computed IsNot Nothing Then Return
        Dim withValues = el.Any(Function(x) x.IsWord("VALUES"))
        If c.DefaultSql IsNot Nothing AndAlso (c.NotNull OrElse withValues) Then s.Exec($"UPDATE {tq} SET {qc} = ({c.DefaultSql})")
        If c.Identity Then
            s.Exec($"UPDATE {tq} SET {qc} = (SELECT count(*) FROM {tq} AS x WHERE x.rowid <= {tq}.rowid)")
            If ti.Schema <> "temp" Then Meta(s, "identity", ti.Name, "trigger", c.Name, c.Type.ToString())
            IdentityTrigger(s, ti.Name, c.Name, ti.Schema = "temp")
        End If
        If c.DefaultSql IsNot Nothing OrElse (c.NotNull AndAlso Not c.Identity) OrElse c.CheckSql IsNot Nothing Then
            Dim full As New ColDef With {.Name = c.Name, .Type = c.Type, .NotNull = c.NotNull AndAlso Not c.Identity, .DefaultSql = c.DefaultSql, .CheckSql = c.CheckSql, .RefSql = c.RefSql}
            EditColumn(s, ti.Name, c.Name, Function(old) ColumnSql(full, False), ti.Schema)
        End If
        If c.DefaultName IsNot Nothing AndAlso ti.Schema <> "temp" Then Meta(s, "default", ti.Name, c.DefaultName, c.Name, c.DefaultTsql)
        If c.Pk OrElse c.Unique Then
            s.Exec($"CREATE UNIQUE INDEX {Quote(IndexName(s, ti.Name, (If(c.Pk, "PK_", "UQ_")) & ti.Name & "_" & c.Name))} ON {q} ({qc})")
        End If
    End Sub

    Private Sub AddConstraint(s As Session, ti As TableInfo, el As List(Of Token))
        Dim j = 0
        Dim cname As String = Nothing
        If el(0).IsWord("CONSTRAINT") Then cname = el(1).Text : j = 2
        Dim k = el(j)
        If k.IsWord("DEFAULT") Then
            Dim forIdx = el.FindLastIndex(Function(x) x.IsWord("FOR"))
            Dim col = el(forIdx + 1).Text
            Dim exprToks = el.GetRange(j + 1, forIdx - j - 1)
            Dim t As SqlType = Nothing
            Dim sql = Rewriter.Expression(s, exprToks, t)
            Dim ci = ti.Column(col)
            If ci Is Nothing Then Throw New TsqlError(1752, $"Column '{col}' in table '{ti.Name}' is invalid for creating a default constraint.")
            If ci.DefaultName IsNot Nothing Then Throw New TsqlError(1781, $"Column already has a DEFAULT bound to it.")
            EditColumn(s, ti.Name, ci.Name, Function(old) SetDefault(old, sql))
            Meta(s, "default", ti.Name, If(cname, DefaultName(ti.Name, col)), ci.Name, "(" & CompactText(exprToks) & ")")
            Return
        End If
        Dim open = el.FindIndex(j, Function(x) x.IsOp("("))
        If k.IsWord("PRIMARY", "UNIQUE") Then
            Dim close = MatchParen(el, open)
            Dim cols = SplitCommas(el, open + 1, close).Select(Function(x) Quote(x(0).Text))
            If k.IsWord("PRIMARY") AndAlso (ti.IdentityRowid OrElse ti.Columns.Any(Function(c) c.IsPk)) Then
                Throw New TsqlError(1779, $"Table '{ti.Name}' already has a primary key defined on it.")
            End If
            Dim nm = IndexName(s, ti.Name, If(cname, If(k.IsWord("PRIMARY"), "PK_", "UQ_") & ti.Name))
            ' A PRIMARY KEY or UNIQUE added later becomes only a unique index. Its columns are not
            ' made NOT NULL and several NULLs are allowed, unlike SQL Server, which requires
            ' non-null primary key columns and allows one NULL under a unique constraint.
            s.Exec($"CREATE UNIQUE INDEX {Quote(nm)} ON {Quote(ti.Name)} ({String.Join(",", cols)})")
            If cname IsNot Nothing Then Meta(s, "constraint", ti.Name, cname, If(k.IsWord("PRIMARY"), "PK", "UQ"), nm)
            Return
        End If
        ' A CHECK or FOREIGN KEY added by ALTER TABLE is only recorded by name, and only when
        ' named, and is not enforced on existing or new rows, unlike SQL Server.
        If cname IsNot Nothing Then Meta(s, "constraint", ti.Name, cname, If(k.IsWord("CHECK"), "C", "F"), If(k.IsWord("CHECK") OrElse el.FindIndex(Function(x) x.IsWord("REFERENCES")) < 0, "", NameParts(el, el.FindIndex(Function(x) x.IsWord("REFERENCES")) + 1).Last().Text))
    End Sub

    Private Function SetDefault(old As List(Of Token), sql As String) As String
        Dim res As New List(Of Token)
        Dim i = 0
        While i < old.Count
            If old(i).IsWord("DEFAULT") Then
                Dim j = i + 1
                If j < old.Count AndAlso old(j).IsOp("(") Then j = MatchParen(old, j) + 1 Else j += 1
                i = j : Continue While
            End If
            res.Add(old(i)) : i += 1
        End While
        Return Render(res) & If(sql Is Nothing, "", $" DEFAULT ({sql})")
    End Function

    Private Sub DropConstraint(s As Session, ti As TableInfo, name As String, ifExists As Boolean)
        Dim row = Catalog.Rows(s.Cn, $"SELECT kind, col, info FROM {Catalog.MetaTable} WHERE tbl = $1 AND name = $2 AND kind IN ('default','constraint')", ti.Name, name).FirstOrDefault()
        Dim indexName = If(row IsNot Nothing AndAlso CStr(If(row(2), "")) <> "", CStr(row(2)), name)
        Dim isIndex = Catalog.Scalar(s.Cn, "SELECT 1 FROM sqlite_master WHERE type = 'index' AND name = $1", indexName) IsNot Nothing
        If row Is Nothing AndAlso Not isIndex Then
            If ifExists Then Return
            Throw New TsqlError(3728, $"'{name}' is not a constraint.")
        End If
        If row IsNot Nothing AndAlso CStr(row(0)) = "default" Then
            EditColumn(s, ti.Name, CStr(row(1)), Function(old) SetDefault(old, Nothing))
        ElseIf isIndex Then
            s.Exec($"DROP INDEX {Quote(indexName)}")
        End If
        Catalog.Exec(s.Cn, $"DELETE FROM {Catalog.MetaTable} WHERE tbl = $1 AND name = $2", ti.Name, name)
    End Sub

    ''' <summary>Replaces one column definition in the stored CREATE TABLE text.</summary>
    Private Sub EditColumn(s As Session, table As String, col As String, change As Func(Of List(Of Token), String), Optional schema As String = "main")
        Dim master = If(schema = "temp", "sqlite_temp_master", "sqlite_master")
        Dim sql = CStr(Catalog.Scalar(s.Cn, $"SELECT sql FROM {master} WHERE type = 'table' AND name = $1", table))
        Dim t = Tokenize(sql)
        Dim open = t.FindIndex(Function(x) x.IsOp("("))
        Dim close = MatchParen(t, open)
        Dim els = SplitCommas(t, open + 1, close)
        Dim found = False
        Dim parts As New List(Of String)
        For Each el In els
            If Not found AndAlso el.Count > 0 AndAlso el(0).IsName AndAlso el(0).Text.Equals(col, StringComparison.OrdinalIgnoreCase) Then
                parts.Add(change(el)) : found = True
            Else
                parts.Add(Render(el))
            End If
        Next
        Dim newSql = Render(t.Take(open)) & " (" & String.Join(", ", parts) & ")" & Render(t.Skip(close + 1))
        Dim version = CLng(Catalog.Scalar(s.Cn, $"PRAGMA {schema}.schema_version"))
        s.Exec("PRAGMA writable_schema = ON")
        Try
            Catalog.Exec(s.Cn, $"UPDATE {master} SET sql = $1 WHERE type = 'table' AND name = $2", newSql, table)
        Finally
            s.Exec("PRAGMA writable_schema = OFF")
        End Try
        s.Exec($"PRAGMA {schema}.schema_version = {version + 1}")
        If schema = "main" Then
            ' re-read the schema now so this connection sees the edit
            s.Exec("PRAGMA main.table_info(sqlite_master)")
        End If
    End Sub

    ' ---------------- indexes ----------------

    Private Function IndexName(s As Session, table As String, name As String) As String
        Dim owner = Catalog.Scalar(s.Cn, "SELECT tbl_name FROM sqlite_master WHERE type = 'index' AND name = $1", name)
        If owner Is Nothing Then Return name
        Return table & "$" & name
    End Function

    Private Sub CreateIndex(s As Session, toks As List(Of Token))
        Dim unique = toks.TakeWhile(Function(x) Not x.IsWord("INDEX")).Any(Function(x) x.IsWord("UNIQUE"))
        Dim idx = toks.FindIndex(Function(x) x.IsWord("INDEX"))
        Dim name = toks(idx + 1).Text
        Dim onIdx = idx + 2
        Dim parts = NameParts(toks, onIdx + 1)
        Dim open = onIdx + 1 + parts.Count * 2 - 1
        Dim close = MatchParen(toks, open)
        Dim cols = SplitCommas(toks, open + 1, close).Select(Function(x) Quote(x(0).Text) & If(x.Count > 1 AndAlso x(1).IsWord("DESC"), " DESC", "")).ToList()
        Dim whereSql = ""
        Dim w = Interpreter.FindTop(toks, close + 1, Function(x) x.IsWord("WHERE"))
        If w > 0 Then
            Dim e = Interpreter.FindTop(toks, w + 1, Function(x) x.IsWord("WITH", "ON", "INCLUDE"))
            If e < 0 Then e = toks.Count
            Dim t As SqlType = Nothing
            whereSql = " WHERE " & Rewriter.Expression(s, toks.GetRange(w + 1, e - w - 1), t)
        End If
        Dim table = parts.Last().Text
        Dim temp = table.StartsWith("#")
        Dim ixName = If(temp, name, IndexName(s, table, name))
        If Not temp AndAlso Catalog.Scalar(s.Cn, "SELECT 1 FROM sqlite_master WHERE type='index' AND name=$1 AND tbl_name=$2 COLLATE NOCASE", ixName, table) IsNot Nothing Then
            Throw New TsqlError(1913, $"The operation failed because an index or statistics with name '{name}' already exists on table 'dbo.{table}'.")
        End If
        s.Exec($"CREATE {If(unique, "UNIQUE ", "")}INDEX {If(temp, "temp.", "")}{Quote(ixName)} ON {Quote(table)} ({String.Join(", ", cols)}){whereSql}")
    End Sub

    Private Sub DropIndex(s As Session, toks As List(Of Token), i As Integer)
        Dim ifExists = False
        If toks(i).IsWord("IF") Then ifExists = True : i += 2
        For Each el In SplitCommas(toks, i, toks.Count)
            Dim name As String, table As String
            Dim onIdx = el.FindIndex(Function(x) x.IsWord("ON"))
            If onIdx > 0 Then
                name = el(0).Text : table = NameParts(el, onIdx + 1).Last().Text
            Else
                Dim p = NameParts(el, 0)
                name = p.Last().Text : table = If(p.Count > 1, p(p.Count - 2).Text, "")
            End If
            Dim actual = CStr(Catalog.Scalar(s.Cn, "SELECT name FROM sqlite_master WHERE type='index' AND (name = $1 OR name = $2 || '$' || $1) AND ($2 = '' OR tbl_name = $2 COLLATE NOCASE)", name, table))
            If actual Is Nothing Then
                If ifExists Then Continue For
                Throw New TsqlError(3701, $"Cannot drop the index '{table}.{name}', because it does not exist or you do not have permission.", 11)
            End If
            s.Exec($"DROP INDEX {Quote(actual)}")
        Next
    End Sub

    ' ---------------- views and modules ----------------

    Private Sub CreateView(s As Session, toks As List(Of Token), i As Integer)
        Dim parts = NameParts(toks, i)
        Dim name = parts.Last().Text
        Dim asIdx = Interpreter.FindTop(toks, i, Function(x) x.IsWord("AS"))
        Dim body = toks.Skip(asIdx + 1).ToList()
        Dim rw = Rewriter.Query(s, body)
        ' An existing view of the same name is replaced without error, whereas in SQL Server a
        ' plain CREATE VIEW fails when the name exists and only CREATE OR ALTER or ALTER VIEW
        ' replace it.
        s.Exec($"DROP VIEW IF EXISTS {Quote(name)}")
        s.Exec($"CREATE VIEW {Quote(name)} AS {rw.Sql}")
        Catalog.Exec(s.Cn, $"DELETE FROM {Catalog.MetaTable} WHERE (kind = 'module' AND name = $1) OR (kind = 'viewcol' AND tbl = $1)", name)
        Meta(s, "module", name, name, "V", TsqlText(toks))
        If rw.Hints IsNot Nothing Then
            For k = 0 To rw.Hints.Count - 1
                If rw.Hints(k) IsNot Nothing Then Meta(s, "viewcol", name, rw.Names(k), rw.Names(k), rw.Hints(k).ToString())
            Next
        End If
        Bump(s)
    End Sub

    Private Sub StoreModule(s As Session, toks As List(Of Token), i As Integer, code As String)
        Dim parts = NameParts(toks, i)
        Dim name = parts.Last().Text
        Dim parent As String = Nothing
        If code = "TR" Then
            Dim onIdx = toks.FindIndex(Function(x) x.IsWord("ON"))
            parent = NameParts(toks, onIdx + 1).Last().Text
        End If
        Dim exists = Catalog.Scalar(s.Cn, $"SELECT 1 FROM {Catalog.MetaTable} WHERE kind = 'module' AND name = $1", name) IsNot Nothing
        If exists AndAlso toks(0).IsWord("CREATE") AndAlso Not toks(1).IsWord("OR") Then
            Throw New TsqlError(2714, $"There is already an object named '{name}' in the database.")
        End If
        Dim def = TsqlText(toks)
        If toks(0).IsWord("ALTER") OrElse toks(1).IsWord("OR") Then
            Dim k = toks.FindIndex(Function(x) x.IsWord("PROC", "PROCEDURE", "FUNCTION", "TRIGGER"))
            def = "CREATE " & TsqlText(toks.Skip(k))
        End If
        Catalog.Exec(s.Cn, $"DELETE FROM {Catalog.MetaTable} WHERE kind = 'module' AND name = $1", name)
        ' The module body is stored as text with no check here, whereas SQL Server rejects a
        ' procedure, function or trigger with syntax errors at CREATE time.
        Meta(s, "module", parent, name, code, def)
    End Sub

    Private Sub DropObjects(s As Session, toks As List(Of Token), i As Integer, kind As String)
        Dim ifExists = False
        If i + 1 < toks.Count AndAlso toks(i).IsWord("IF") AndAlso toks(i + 1).IsWord("EXISTS") Then ifExists = True : i += 2
        For Each el In SplitCommas(toks, i, toks.Count)
            Dim parts = NameParts(el, 0)
            If parts.Count = 0 Then Continue For
            Dim name = parts.Last().Text
            Select Case kind
                Case "table", "view"
                    Dim temp = name.StartsWith("#")
                    Dim ti = Catalog.GetTable(s.Cn, s.DbPath, name, If(temp, "temp", "main"))
                    If ti Is Nothing OrElse ti.IsView <> (kind = "view") Then
                        If ifExists Then Continue For
                        Throw New TsqlError(3701, $"Cannot drop the {kind} '{name}', because it does not exist or you do not have permission.", 11)
                    End If
                    s.Exec($"DROP {kind.ToUpperInvariant()} {If(temp, "temp.", "")}{Quote(ti.Name)}")
                    If Not temp Then
                        Catalog.Exec(s.Cn, $"DELETE FROM {Catalog.MetaTable} WHERE tbl = $1 OR (kind = 'module' AND name = $1)", ti.Name)
                        Try
                            s.Exec($"DELETE FROM sqlite_sequence WHERE name = {StrLit(ti.Name)}")
                        Catch
                        End Try
                    End If
                Case Else
                    Dim n = Catalog.Scalar(s.Cn, $"SELECT count(*) FROM {Catalog.MetaTable} WHERE kind = 'module' AND name = $1", name)
                    If CLng(n) = 0 AndAlso Not ifExists Then Throw New TsqlError(3701, $"Cannot drop the object '{name}', because it does not exist or you do not have permission.", 11)
                    Catalog.Exec(s.Cn, $"DELETE FROM {Catalog.MetaTable} WHERE kind = 'module' AND name = $1", name)
            End Select
        Next
        Bump(s)
    End Sub

    ''' <summary>sp_rename 'table.column', 'new', 'COLUMN' / sp_rename 'table', 'new' / index rename.</summary>
    Public Sub Rename(s As Session, objName As String, newName As String, kind As String)
        Dim parts = objName.Replace("[", "").Replace("]", "").Split("."c).Where(Function(x) Not x.Equals("dbo", StringComparison.OrdinalIgnoreCase)).ToArray()
        If kind.Equals("COLUMN", StringComparison.OrdinalIgnoreCase) Then
            s.Exec($"ALTER TABLE {Quote(parts(0))} RENAME COLUMN {Quote(parts(1))} TO {Quote(newName)}")
            Catalog.Exec(s.Cn, $"UPDATE {Catalog.MetaTable} SET col = $3 WHERE tbl = $1 AND col = $2", parts(0), parts(1), newName)
        ElseIf kind.Equals("INDEX", StringComparison.OrdinalIgnoreCase) Then
            Dim sql = CStr(Catalog.Scalar(s.Cn, "SELECT sql FROM sqlite_master WHERE type='index' AND name=$1", parts.Last()))
            If sql Is Nothing Then Throw New TsqlError(15248, "Either the parameter @objname is ambiguous or the claimed @objtype (INDEX) is wrong.", 11)
            s.Exec($"DROP INDEX {Quote(parts.Last())}")
            Dim t = Tokenize(sql)
            Dim k = t.FindIndex(Function(x) x.IsWord("INDEX"))
            t(k + 1) = New Token(TokKind.QIdent, newName)
            s.Exec(Render(t))
        ElseIf Catalog.Scalar(s.Cn, $"SELECT 1 FROM {Catalog.MetaTable} WHERE name = $1 AND kind IN ('default','constraint')", parts.Last()) IsNot Nothing Then
            Catalog.Exec(s.Cn, $"UPDATE {Catalog.MetaTable} SET name = $2 WHERE name = $1 AND kind IN ('default','constraint')", parts.Last(), newName)
        Else
            s.Exec($"ALTER TABLE {Quote(parts.Last())} RENAME TO {Quote(newName)}")
            Catalog.Exec(s.Cn, $"UPDATE {Catalog.MetaTable} SET tbl = $2 WHERE tbl = $1", parts.Last(), newName)
        End If
        Bump(s)
    End Sub
End Module
