' One login session: its SQLite connection, variables, transaction state, and the handling of each
' request type (SQLBatch, RPC, TransactionManager, BulkLoad). Statements run through the raw SQLite
' API so that declared column types (which carry the T-SQL type) are visible for result typing.
Imports System.Text
Imports Microsoft.Data.Sqlite
Imports SQLitePCL

Public Class Variable
    Public Type As SqlType
    Public Value As Object
    Public TableName As String   ' table variables live as TEMP tables
End Class

Public Class QueryResult
    Public Columns As New List(Of ResultColumn)
    Public Rows As New List(Of Object())
    Public IsRowset As Boolean
    Public Changes As Integer
End Class

Public Class Session
    Public ReadOnly Spid As Integer
    Public ReadOnly UserName As String
    Public ReadOnly AppName As String
    Public ReadOnly HostName As String
    Private ReadOnly initialDb As String
    Public Database As String
    Public DbPath As String
    Public Cn As SqliteConnection
    Public Vars As New Dictionary(Of String, Variable)(StringComparer.OrdinalIgnoreCase)
    Public TranCount As Integer
    Private tranDescriptor As Long
    Private tranVisible As Boolean
    ' the open transaction's undo log (RowChanges), its savepoints (name -> log length)
    Public ReadOnly Changes As New List(Of RowChange)
    Public ReadOnly Savepoints As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
    Public Replaying As Boolean
    Public CaptureVersion As Long = -1
    Public ReadOnly TriggerStack As New List(Of TriggerFrame)
    Public NoCount, XactAbort, FmtOnly As Boolean
    Public LastIdentity As Object
    Public RowCount As Long
    Public LastErrorNumber As Integer
    Public CatchError As TsqlError
    Public Out As TdsWriter
    Public InRpc As Boolean
    Public Dirty As Boolean
    Public BulkTarget As BulkTarget
    Public ReadOnly Attached As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    Public ReadOnly Interp As Interpreter

    Public Sub New(spid As Integer, user As String, app As String, host As String, db As String)
        Me.Spid = spid : UserName = user : AppName = app : HostName = host : initialDb = db
        Interp = New Interpreter(Me)
        UseDatabase(db)
        SyncLock SystemViews.LiveSessions
            SystemViews.LiveSessions.Add(Me)
        End SyncLock
    End Sub

    Public Shared Function OpenSqlite(path As String) As SqliteConnection
        Dim cn As New SqliteConnection(New SqliteConnectionStringBuilder With {.DataSource = path, .Pooling = False}.ToString())
        cn.Open()
        Using cmd = cn.CreateCommand()
            cmd.CommandText = "PRAGMA busy_timeout = 20000; PRAGMA journal_mode = WAL; PRAGMA synchronous = NORMAL; PRAGMA foreign_keys = ON;"
            cmd.ExecuteNonQuery()
        End Using
        ' "x" must always be an identifier (an unknown column is an error, not a string)
        Dim ignored As Integer
        raw.sqlite3_db_config(cn.Handle, 1013, 0, ignored)
        raw.sqlite3_db_config(cn.Handle, 1014, 0, ignored)
        Return cn
    End Function

    Public Sub UseDatabase(name As String)
        Dim p = Databases.PathOf(name)
        If p Is Nothing Then Throw New TsqlError(911, $"Database '{name}' does not exist. Make sure that the name is entered correctly.")
        ' SQL Server accepts USE inside an open transaction, but this stub refuses it with error
        ' 3013.
        If TranCount > 0 Then Throw New TsqlError(3013, "USE is not allowed inside a transaction in this stand-in.")
        If Cn IsNot Nothing Then Cn.Dispose()
        Cn = OpenSqlite(p)
        Catalog.EnsureMetaTable(Cn)
        SqlFunctions.Register(Cn, Me)
        RowChanges.Register(Cn, Me)
        XmlMethods.Register(Cn)
        CaptureVersion = -1
        Database = Databases.CanonicalName(name) : DbPath = p
        Attached.Clear()
        ' msdb (backup history) is reachable by three-part names even inside transactions
        If Not Database.Equals("msdb", StringComparison.OrdinalIgnoreCase) Then
            Exec($"ATTACH DATABASE {Lexer.StrLit(Databases.PathOf("msdb"))} AS ""db_msdb""")
            Attached.Add("db_msdb")
        End If
    End Sub

    Public Sub Close()
        ' The session counts as live until its SQLite connection is closed: a RESTORE waiting for
        ' the database must not copy the file while this connection can still checkpoint into it.
        Try
            If TranCount > 0 Then RollbackAll(False)
            If Cn IsNot Nothing Then Cn.Dispose()
        Catch
        End Try
        SyncLock SystemViews.LiveSessions
            SystemViews.LiveSessions.Remove(Me)
        End SyncLock
    End Sub

    ''' <summary>Pooled reuse (RESETCONNECTION): roll back, forget temp objects, options and database.</summary>
    Private Sub Reset()
        If TranCount > 0 Then RollbackAll(False)
        Vars.Clear()
        NoCount = False : XactAbort = False : FmtOnly = False
        LastIdentity = Nothing : RowCount = 0 : CatchError = Nothing
        If Dirty OrElse Not Database.Equals(initialDb, StringComparison.OrdinalIgnoreCase) Then
            UseDatabase(initialDb)
            Dirty = False
        End If
    End Sub

    Public Function Handle(type As Integer, status As Integer, payload As Byte()) As Byte()
        Out = New TdsWriter()
        InRpc = False
        Try
            If (status And 8) <> 0 Then Reset()
            Select Case type
                Case 1
                    Dim r As New TdsReader(payload)
                    r.SkipAllHeaders()
                    Dim text = Encoding.Unicode.GetString(payload, r.Pos, payload.Length - r.Pos)
                    Log($"spid {Spid} batch: {text.Replace(vbCr, " ").Replace(vbLf, " ")}")
                    RunBatchText(text, Nothing)
                Case 3 : HandleRpc(payload)
                Case 14 : HandleTransaction(payload)
                Case 7 : Bulk.Load(Me, payload)
                Case Else
                    WriteError(New TsqlError(40000, $"Unsupported TDS packet type {type}."))
                    Out.Done(&HFD, 2, 0, 0)
            End Select
        Catch ex As Exception
            Console.WriteLine($"spid {Spid}: internal error {ex}")
            WriteError(New TsqlError(50000, "Stand-in internal error: " & ex.Message))
            Out.Done(&HFD, 2, 0, 0)
        End Try
        Return Out.ToArray()
    End Function

    ''' <summary>Runs a batch and closes it with the final DONE (ERROR bit when it failed).</summary>
    Private Sub RunBatchText(text As String, params As Dictionary(Of String, Variable))
        Dim failed = Not Interp.RunBatch(text, params)
        Out.Done(If(InRpc, &HFE, &HFD), If(failed, 2, 0), 0, 0)
    End Sub

    Public Sub WriteError(e As TsqlError)
        Log($"spid {Spid} error {e.Number}: {e.Message}")
        LastErrorNumber = e.Number
        Out.Message(True, e.Number, e.State, e.Severity, e.Message, ServerName, "", 1)
    End Sub

    Public Sub WriteInfo(text As String)
        Out.Message(False, 0, 1, 0, text, ServerName, "", 1)
    End Sub

    ' ---- RPC ----

    Private Sub HandleRpc(payload As Byte())
        Dim r As New TdsReader(payload)
        r.SkipAllHeaders()
        InRpc = True
        Dim nameLen = r.U16()
        Dim procName As String
        If nameLen = &HFFFF Then
            Dim id = r.U16()
            ' Only procedure id 10 gets a name, sp_executesql. SQL Server also accepts other
            ' well-known procedures by id, such as sp_prepare and sp_execute, but here those
            ' become "#n" names and go down the stored-procedure path.
            procName = If(id = 10, "sp_executesql", "#" & id.ToString())
        Else
            procName = Encoding.Unicode.GetString(r.Take(nameLen * 2))
        End If
        r.U16() ' option flags
        Dim ps As New List(Of Tuple(Of String, Integer, TdsReader.WireType, Object))
        While Not r.AtEnd
            If r.Data(r.Pos) = &H80 OrElse r.Data(r.Pos) = &HFF OrElse r.Data(r.Pos) = &HFE Then Exit While
            Dim pname = r.BVarChar()
            Dim pstatus = r.B()
            Dim w = r.ReadTypeInfo()
            Dim v = r.ReadValue(w)
            ps.Add(Tuple.Create(pname, pstatus, w, v))
        End While
        Log($"spid {Spid} rpc {procName}: {If(ps.Count > 0, Convert.ToString(ps(0).Item4), "")}")
        Dim bare = procName.Split("."c).Last().Trim("["c, "]"c)
        Dim vars As New Dictionary(Of String, Variable)(StringComparer.OrdinalIgnoreCase)
        Dim failed As Boolean
        If bare.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) Then
            Dim stmt = If(ps.Count > 0, Convert.ToString(ps(0).Item4), "")
            For i = 2 To ps.Count - 1
                vars(ps(i).Item1) = New Variable With {.Type = ps(i).Item3.ToSqlType(), .Value = ps(i).Item4}
            Next
            failed = Not Interp.RunBatch(stmt, vars)
        Else
            For Each p In ps
                vars(If(p.Item1 = "", "@p" & vars.Count.ToString(), p.Item1)) = New Variable With {.Type = p.Item3.ToSqlType(), .Value = p.Item4}
            Next
            failed = Not Interp.RunProcedureRpc(procName, vars)
        End If
        ' The return status is always sent as 0, whatever the procedure did. SQL Server sends the
        ' procedure's RETURN value instead.
        Out.ReturnStatus(0)
        For i = 0 To ps.Count - 1
            If (ps(i).Item2 And 1) = 0 Then Continue For
            Dim v As Variable = Nothing
            vars.TryGetValue(ps(i).Item1, v)
            Dim t = ps(i).Item3.ToSqlType()
            Out.B(&HAC) : Out.U16(i) : Out.BVarChar(ps(i).Item1) : Out.B(1) : Out.I32(0) : Out.U16(9)
            Out.TypeInfo(t)
            Out.Value(t, If(v Is Nothing, Nothing, v.Value))
        Next
        Out.Done(&HFE, If(failed, 2, 0), &HE0, 0)
    End Sub

    ' ---- transactions ----

    Private Sub HandleTransaction(payload As Byte())
        Dim r As New TdsReader(payload)
        r.SkipAllHeaders()
        Dim req = r.U16()
        Try
            Select Case req
                Case 5 ' begin
                    BeginTran()
                Case 7 ' commit
                    If TranCount > 0 Then CommitAll()
                Case 8 ' rollback (optionally to a savepoint)
                    Dim name = If(r.AtEnd, "", r.BVarChar())
                    If name <> "" AndAlso TranCount > 0 Then
                        RollbackTo(name)
                    ElseIf TranCount > 0 Then
                        RollbackAll(True)
                    End If
                Case 9 ' save
                    Dim name = If(r.AtEnd, "", r.BVarChar())
                    If TranCount > 0 Then Savepoints(name) = Changes.Count
            End Select
            Out.Done(&HFD, 0, 0, 0)
        Catch ex As TsqlError
            WriteError(ex)
            Out.Done(&HFD, 2, 0, 0)
        End Try
    End Sub

    ''' <summary>notify: False for the transaction the stand-in opens around one statement (the client never sees it).</summary>
    Public Sub BeginTran(Optional notify As Boolean = True)
        If TranCount = 0 Then
            Changes.Clear() : Savepoints.Clear()
            tranDescriptor = (CLng(Spid) << 32) Or (Environment.TickCount And &H7FFFFFFF)
            tranVisible = notify
            If notify Then Out.EnvChangeBin(8, BitConverter.GetBytes(tranDescriptor), Nothing)
        End If
        TranCount += 1
    End Sub

    Public Sub CommitOne()
        If TranCount = 0 Then Throw New TsqlError(3902, "The COMMIT TRANSACTION request has no corresponding BEGIN TRANSACTION.")
        If TranCount = 1 Then
            CommitAll()
        Else
            TranCount -= 1
        End If
    End Sub

    Public Sub CommitAll(Optional notify As Boolean = True)
        Changes.Clear() : Savepoints.Clear()
        TranCount = 0
        If notify AndAlso tranVisible Then Out.EnvChangeBin(9, Nothing, BitConverter.GetBytes(tranDescriptor))
    End Sub

    Public Sub RollbackAll(notify As Boolean)
        Try
            RowChanges.Undo(Me, 0)
        Catch ex As Exception
            Log($"spid {Spid} rollback: {ex.Message}")
        End Try
        Savepoints.Clear()
        TranCount = 0
        If notify AndAlso tranVisible AndAlso Out IsNot Nothing Then Out.EnvChangeBin(10, Nothing, BitConverter.GetBytes(tranDescriptor))
    End Sub

    Public Sub RollbackTo(name As String)
        RowChanges.Undo(Me, Savepoints(name))
    End Sub

    ' ---- SQLite execution ----

    Public Sub Exec(sql As String)
        Run(sql, Nothing, Nothing)
    End Sub

    ''' <summary>Runs one SQLite statement with the session variables bound. hints type result columns that have no declared type.</summary>
    Public Function Run(sql As String, hints As IList(Of SqlType), names As IList(Of String)) As QueryResult
        If TranCount > 0 AndAlso Not Replaying Then RowChanges.Ensure(Me)
        Dim db = Cn.Handle
        Dim st As sqlite3_stmt = Nothing
        Dim mark = Changes.Count
        Dim rc = raw.sqlite3_prepare_v2(db, sql, st)
        If rc <> raw.SQLITE_OK Then Throw MapError(rc, raw.sqlite3_errmsg(db).utf8_to_string(), sql)
        Try
            Dim n = raw.sqlite3_bind_parameter_count(st)
            For i = 1 To n
                Dim pname = raw.sqlite3_bind_parameter_name(st, i).utf8_to_string()
                Dim v As Variable = Nothing
                If Not Vars.TryGetValue(pname, v) Then Throw New TsqlError(137, $"Must declare the scalar variable ""{pname}"".", 15, 2)
                Bind(st, i, v.Value)
            Next
            Dim res As New QueryResult()
            Dim cols = raw.sqlite3_column_count(st)
            res.IsRowset = cols > 0
            Dim decls = New String(cols - 1) {}
            Dim origins = New String(cols - 1) {}
            For i = 0 To cols - 1
                decls(i) = raw.sqlite3_column_decltype(st, i).utf8_to_string()
                If decls(i) IsNot Nothing AndAlso decls(i).Equals("INTEGER", StringComparison.OrdinalIgnoreCase) Then
                    origins(i) = raw.sqlite3_column_table_name(st, i).utf8_to_string() & "|" & raw.sqlite3_column_origin_name(st, i).utf8_to_string()
                End If
            Next
            Do
                rc = raw.sqlite3_step(st)
                If rc = raw.SQLITE_ROW Then
                    Dim row = New Object(cols - 1) {}
                    For i = 0 To cols - 1
                        row(i) = ColumnValue(st, i)
                    Next
                    res.Rows.Add(row)
                ElseIf rc = raw.SQLITE_DONE Then
                    Exit Do
                Else
                    Throw MapError(rc, raw.sqlite3_errmsg(db).utf8_to_string(), sql)
                End If
            Loop
            res.Changes = raw.sqlite3_changes(db)
            If cols > 0 Then
                For i = 0 To cols - 1
                    Dim name = raw.sqlite3_column_name(st, i).utf8_to_string()
                    If names IsNot Nothing AndAlso i < names.Count AndAlso names(i) IsNot Nothing Then name = names(i)
                    Dim t As SqlType = Nothing
                    If decls(i) IsNot Nothing Then
                        If origins(i) IsNot Nothing Then
                            Dim parts = origins(i).Split("|"c)
                            Dim ti = Catalog.GetTable(Cn, DbPath, parts(0))
                            Dim ci = If(ti Is Nothing, Nothing, ti.Column(parts(1)))
                            t = If(ci Is Nothing, SqlType.Int, ci.Type)
                        Else
                            t = SqlType.Parse(decls(i))
                        End If
                    End If
                    If t Is Nothing AndAlso hints IsNot Nothing AndAlso i < hints.Count AndAlso Fits(hints(i), res.Rows, i) Then t = hints(i)
                    If t Is Nothing Then t = TypeFromValues(res.Rows, i)
                    res.Columns.Add(New ResultColumn(name, t))
                Next
            End If
            Return res
        Catch ex As TsqlError
            ' SQLite undid the failed statement, so its captured rows never changed
            Changes.RemoveRange(mark, Changes.Count - mark)
            Throw
        Finally
            raw.sqlite3_finalize(st)
        End Try
    End Function

    Public Shared Function ColumnValue(st As sqlite3_stmt, i As Integer) As Object
        Select Case raw.sqlite3_column_type(st, i)
            Case raw.SQLITE_INTEGER : Return raw.sqlite3_column_int64(st, i)
            Case raw.SQLITE_FLOAT : Return raw.sqlite3_column_double(st, i)
            Case raw.SQLITE_TEXT : Return raw.sqlite3_column_text(st, i).utf8_to_string()
            Case raw.SQLITE_BLOB : Return raw.sqlite3_column_blob(st, i).ToArray()
        End Select
        Return Nothing
    End Function

    Private Shared Sub Bind(st As sqlite3_stmt, i As Integer, v As Object)
        v = Values.ForSqlite(v)
        If TypeOf v Is DBNull Then
            raw.sqlite3_bind_null(st, i)
        ElseIf TypeOf v Is Long Then
            raw.sqlite3_bind_int64(st, i, CLng(v))
        ElseIf TypeOf v Is Double Then
            raw.sqlite3_bind_double(st, i, CDbl(v))
        ElseIf TypeOf v Is Byte() Then
            raw.sqlite3_bind_blob(st, i, CType(v, Byte()))
        Else
            raw.sqlite3_bind_text(st, i, Convert.ToString(v, Values.Inv))
        End If
    End Sub

    ''' <summary>False when an inferred type cannot hold the values SQLite produced (then the values decide).</summary>
    Private Shared Function Fits(t As SqlType, rows As List(Of Object()), i As Integer) As Boolean
        If t Is Nothing Then Return False
        If Not (t.IsNumeric OrElse t.IsDate OrElse t.Name = "uniqueidentifier") Then Return True
        Dim d As Double, dt As Date, g As Guid
        For Each r In rows
            Dim v = r(i)
            If TypeOf v Is Byte() Then Return False
            If TypeOf v IsNot String Then Continue For
            Dim s = CStr(v).Trim()
            If t.IsNumeric AndAlso Not Double.TryParse(s, Globalization.NumberStyles.Float, Values.Inv, d) AndAlso Not (t.Name = "bit" AndAlso (s.Equals("true", StringComparison.OrdinalIgnoreCase) OrElse s.Equals("false", StringComparison.OrdinalIgnoreCase))) Then Return False
            If t.IsDate AndAlso Not Values.TryDate(s, dt) Then Return False
            If t.Name = "uniqueidentifier" AndAlso Not Guid.TryParse(s, g) Then Return False
        Next
        Return True
    End Function

    Private Shared ReadOnly DateLike As New RegularExpressions.Regex("^\d{4}-\d{2}-\d{2} \d{2}:\d{2}:\d{2}(\.\d+)?$")

    Public Shared Function TypeFromValues(rows As List(Of Object()), i As Integer) As SqlType
        Dim sawInt = False, sawReal = False, sawText = False, sawBlob = False, allDates = True, big = False
        Dim maxLen = 1, scale = 0
        For Each r In rows
            Dim v = r(i)
            If v Is Nothing Then Continue For
            If TypeOf v Is Long Then
                sawInt = True
                If CLng(v) > Integer.MaxValue OrElse CLng(v) < Integer.MinValue Then big = True
            ElseIf TypeOf v Is Double Then
                sawReal = True
                Dim s = CDbl(v).ToString("0.##########", Values.Inv)
                Dim p = s.IndexOf("."c)
                If p >= 0 Then scale = Math.Max(scale, Math.Min(8, s.Length - p - 1))
            ElseIf TypeOf v Is String Then
                sawText = True
                maxLen = Math.Max(maxLen, CStr(v).Length)
                If Not DateLike.IsMatch(CStr(v)) Then allDates = False
            Else
                sawBlob = True
            End If
        Next
        If sawBlob Then Return SqlType.VarBinaryMax
        If sawText Then Return If(allDates AndAlso Not sawInt AndAlso Not sawReal, SqlType.DateTime, SqlType.NVarChar(If(maxLen > 4000, -1, 4000)))
        If sawReal Then Return SqlType.Dec(38, Math.Max(scale, 2))
        If big Then Return SqlType.BigInt
        Return SqlType.Int
    End Function

    Public Function MapError(rc As Integer, msg As String, sql As String) As TsqlError
        Log($"sqlite error {rc}: {msg} in {sql}")
        Dim m As RegularExpressions.Match
        m = RegularExpressions.Regex.Match(msg, "^\[(\d+)\] (.*)$", RegularExpressions.RegexOptions.Singleline)
        If m.Success Then Return New TsqlError(CInt(m.Groups(1).Value), m.Groups(2).Value)
        m = RegularExpressions.Regex.Match(msg, "no such table: (?:\w+\.)?(.+)$")
        If m.Success Then Return New TsqlError(208, $"Invalid object name '{m.Groups(1).Value}'.")
        m = RegularExpressions.Regex.Match(msg, "no such column: ""?([^"" ]+)""?")
        If m.Success Then Return New TsqlError(207, $"Invalid column name '{m.Groups(1).Value.Split("."c).Last().Trim(""""c)}'.")
        m = RegularExpressions.Regex.Match(msg, "UNIQUE constraint failed: (\w+)\.")
        If m.Success OrElse msg.StartsWith("UNIQUE constraint failed") Then
            Dim tbl = If(m.Success, m.Groups(1).Value, "")
            Dim colsPart = msg.Substring(msg.IndexOf(":"c) + 1).Split(","c).Select(Function(x) x.Trim().Split("."c).Last()).ToList()
            Dim byIndex = tbl <> "" AndAlso Catalog.Rows(Cn, $"PRAGMA index_list({Lexer.Quote(tbl)})").Any(Function(ix) CStr(ix(3)) = "c" AndAlso CLng(ix(2)) = 1 AndAlso
                Catalog.Rows(Cn, $"PRAGMA index_info({Lexer.Quote(CStr(ix(1)))})").Select(Function(x) CStr(If(x(2), ""))).SequenceEqual(colsPart, StringComparer.OrdinalIgnoreCase))
            If byIndex OrElse msg.Contains("index '") Then Return New TsqlError(2601, $"Cannot insert duplicate key row in object 'dbo.{tbl}' with unique index. ({msg})", 14)
            Return New TsqlError(2627, $"Violation of PRIMARY KEY or UNIQUE KEY constraint on 'dbo.{tbl}'. Cannot insert duplicate key in object 'dbo.{tbl}'. ({msg})", 14)
        End If
        If msg.Contains("FOREIGN KEY constraint failed") Then Return New TsqlError(547, "The statement conflicted with the FOREIGN KEY constraint.")
        If msg.Contains("CHECK constraint failed") Then Return New TsqlError(547, "The statement conflicted with the CHECK constraint. (" & msg & ")")
        m = RegularExpressions.Regex.Match(msg, "NOT NULL constraint failed: (\w+)\.(\w+)")
        If m.Success Then Return New TsqlError(515, $"Cannot insert the value NULL into column '{m.Groups(2).Value}', table '{Database}.dbo.{m.Groups(1).Value}'; column does not allow nulls. INSERT fails.")
        If rc = raw.SQLITE_BUSY OrElse rc = raw.SQLITE_LOCKED OrElse msg.Contains("database is locked") Then Return New TsqlError(1222, "Lock request time out period exceeded.")
        m = RegularExpressions.Regex.Match(msg, "no such function: (\w+)")
        If m.Success Then Return New TsqlError(195, $"'{m.Groups(1).Value}' is not a recognized built-in function name.", 15)
        m = RegularExpressions.Regex.Match(msg, "(?:table|view) ""?(\S+?)""? already exists")
        If m.Success Then Return New TsqlError(2714, $"There is already an object named '{m.Groups(1).Value}' in the database.")
        If msg.Contains("duplicate column name") Then Return New TsqlError(2705, "Column names in each table must be unique. " & msg)
        If msg.Contains("index") AndAlso msg.Contains("already exists") Then Return New TsqlError(1913, "The operation failed because an index or statistics with that name already exists. " & msg)
        If msg.Contains("syntax error") OrElse msg.Contains("incomplete input") Then Return New TsqlError(102, $"Incorrect syntax ({msg}). Stand-in SQL: {sql}", 15)
        If msg.Contains("interrupted") Then Return New TsqlError(3617, msg, 25)
        Return New TsqlError(50000, $"{msg} (stand-in SQL: {sql})")
    End Function

    ' ---- results ----

    Public Sub EmitRowset(res As QueryResult)
        ' encoded aside first, so a value that cannot be converted raises an error, not a torn stream
        Dim w As New TdsWriter()
        w.ColMetadata(res.Columns)
        If Not FmtOnly Then
            Try
                For Each r In res.Rows
                    w.Row(res.Columns, r)
                Next
            Catch ex As TsqlError
                Throw
            Catch ex As Exception
                Throw New TsqlError(8114, "Error converting a result value: " & ex.Message)
            End Try
        End If
        Out.Bytes(w.ToArray())
        Out.Done(If(InRpc, &HFF, &HFD), &H11, &HC1, If(FmtOnly, 0, res.Rows.Count))
    End Sub

    Public Sub EmitCount(count As Long, curCmd As Integer)
        Out.Done(If(InRpc, &HFF, &HFD), If(NoCount, &H1, &H11), curCmd, count)
    End Sub
End Class
