' Keeps a local SQL Server change log for pushing ERP rows to a cloud endpoint and holds an
' exclusive session lock so only one sync runs against a database at a time. The constructor takes
' the lock and applies the embedded schema. Bind pins the database to one source. Capture diffs a
' full snapshot against stored hashes and writes versioned change batches to an outbox in one
' transaction. Pending, Acknowledge and RepairPending drain and adjust that outbox, and Dispose
' releases the lock on the still-open connection.
Imports System.Data.SqlClient
Imports System.IO
Imports Newtonsoft.Json.Linq
Namespace OfflineWebLink
Public Class ErpCloudStore
    Implements IDisposable
    ''' <summary>
    ''' Kept open for the object's lifetime, because the app lock below is owned by this
    ''' connection's session.
    ''' </summary>
    Public ReadOnly Connection As SqlConnection
    ''' <summary>
    ''' True only once sp_getapplock succeeded, so Dispose does not try to release a lock it never
    ''' took.
    ''' </summary>
    Private ReadOnly lockHeld As Boolean
    Public Sub New(connectionString As String)
        Connection = New SqlConnection(connectionString)
        Try
            Connection.Open()
            ' With LockTimeout=0 the call returns at once; a negative result means another session
            ' already holds the lock, and construction fails instead of waiting.
            Using command As New SqlCommand("DECLARE @r int; EXEC @r=sys.sp_getapplock @Resource=N'Fenvizo.ErpCloud.Sync.v1',@LockMode='Exclusive',@LockOwner='Session',@LockTimeout=0; SELECT @r;", Connection)
                If Convert.ToInt32(command.ExecuteScalar()) < 0 Then Throw New InvalidOperationException("المزامنة قيد التشغيل من جهاز آخر على نفس قاعدة البيانات.")
            End Using
            lockHeld = True
            ' Runs the embedded schema script on every construction, outside any transaction, so
            ' the script must be safe to run again on an existing database.
            Using resource = GetType(ErpCloudStore).Assembly.GetManifestResourceStream("Sales_and_Inventory_System.OfflineWebLink.schema.sql")
                If resource Is Nothing Then Throw New InvalidOperationException("ملف تهيئة الربط غير موجود داخل البرنامج.")
                Using reader As New StreamReader(resource)
                    Execute(reader.ReadToEnd(), Nothing)
                End Using
            End Using
        Catch
            Connection.Dispose()
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' The binding is a single row with Id=1; the first call records the settings, and later calls
    ''' only check that BaseUrl, SourceIdentity and the HistoryFrom date still match, without
    ''' updating anything.
    ''' </summary>
    Public Sub Bind(settings As ErpCloudSettings)
        Dim bindingTable = Table("SELECT * FROM dbo.ErpCloudBinding WHERE Id=1")
        If bindingTable.Rows.Count = 0 Then
            Execute("INSERT dbo.ErpCloudBinding(Id,BaseUrl,SourceIdentity,HistoryFrom) VALUES(1,@a,@b,@c)", Nothing, settings.BaseUrl, settings.SourceIdentity, settings.HistoryFrom.Date)
        Else
            Dim current = bindingTable.Rows(0)
            If CStr(current("BaseUrl")) <> settings.BaseUrl OrElse CStr(current("SourceIdentity")) <> settings.SourceIdentity Then Throw New InvalidOperationException("قاعدة البيانات مرتبطة بمصدر مختلف. لا يمكن إرسال بياناتها إلى صيدلية أو فرع آخر. تجديد مفتاح نفس المصدر مسموح.")
            If CDate(current("HistoryFrom")).Date <> settings.HistoryFrom.Date Then Throw New InvalidOperationException("تاريخ بداية الرفع مثبت مع الربط لحماية البيانات المرفوعة. استخدم التاريخ المحفوظ: " & CDate(current("HistoryFrom")).ToString("yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture))
        End If
    End Sub
    ''' <summary>
    ''' Returns the number of change records queued; unchanged rows add nothing, so 0 means the
    ''' outbox did not grow.
    ''' </summary>
    Public Function Capture(rows As List(Of ErpCloudRow), Optional progress As Action(Of String, Integer) = Nothing) As Integer
        ' A no-op callback lets the rest of the method call progress unconditionally; -1 is passed
        ' for phases that have no percentage.
        If progress Is Nothing Then
            progress = Sub(message, percent)
                       End Sub
        End If
        progress("جارٍ مقارنة البيانات وتجهيز التغييرات", -1)
        ErpCloudSnapshot.ValidateUniqueRows(rows)
        ' The duplicate check is repeated here because the dictionary below needs unique keys to
        ' decide what counts as deleted.
        Dim current As New Dictionary(Of String, ErpCloudRow)(StringComparer.Ordinal)
        For Each row In rows
            If current.ContainsKey(row.Key) Then Throw New InvalidOperationException("معرف سجل مكرر في بيانات المصدر؛ لم يتم تجهيز الدفعة.")
            current.Add(row.Key, row)
        Next
        Using tx = Connection.BeginTransaction()
            Try
                Dim known As New Dictionary(Of String, DataRow)(StringComparer.Ordinal)
                For Each record As DataRow In Table("SELECT * FROM dbo.ErpCloudRecords", tx).Rows
                    ' Stored records are keyed as Entity:ExternalId, so a source row matches only
                    ' when its Key has exactly that form.
                    known.Add(CStr(record("Entity")) & ":" & CStr(record("ExternalId")), record)
                Next
                ' This is microseconds since the Unix epoch: ticks are 100 ns units, so dividing
                ' the difference by 10 gives microseconds.
                Dim currentTicks = (DateTime.UtcNow.Ticks - New DateTime(1970, 1, 1).Ticks) \ 10
                Dim sourceLast = Convert.ToInt64(Table("SELECT LastVersion FROM dbo.ErpCloudBinding WHERE Id=1", tx).Rows(0)(0))
                ' Versions keep increasing even if the clock goes back; with LastVersion 5000 and
                ' a clock value of 4000, version starts at 5001 and the first change gets 5002.
                Dim version = Math.Max(currentTicks, sourceLast + 1)
                Dim batch As New JArray()
                Dim added = 0
                Dim inspected = 0
                Dim total = rows.Count + known.Count
                For Each row In rows
                    inspected += 1
                    ' Progress covers both loops; with 250 total, the 200th item reports
                    ' floor(100*200/250) = 80.
                    If inspected Mod 100 = 0 Then progress("مقارنة البيانات: " & inspected & " من " & total, CInt(Math.Floor(100.0 * inspected / Math.Max(1, total))))
                    Dim canonical = row.Data.ToString(Newtonsoft.Json.Formatting.None)
                    Dim hash = ErpCloudSettings.Hash(canonical)
                    Dim old As DataRow = Nothing
                    known.TryGetValue(row.Key, old)
                    ' A row is skipped only when it is stored, not marked deleted and its hash
                    ' matches, so a row that comes back after deletion is sent again even if its
                    ' content is unchanged.
                    If old IsNot Nothing AndAlso Not CBool(old("Deleted")) AndAlso CStr(old("ContentHash")) = hash Then Continue For
                    version += 1
                    AddChange(tx, batch, New JObject From {{"entity", row.Entity}, {"id", row.Id}, {"version", version}, {"data", row.Data}}, hash, False, old IsNot Nothing)
                    added += 1
                Next
                For Each item In known
                    inspected += 1
                    If inspected Mod 100 = 0 Then progress("مراجعة الأرصدة والسجلات السابقة: " & inspected & " من " & total, CInt(Math.Floor(100.0 * inspected / Math.Max(1, total))))
                    ' Any stored record missing from this snapshot gets a tombstone once; records
                    ' already marked deleted are left alone.
                    If current.ContainsKey(item.Key) OrElse CBool(item.Value("Deleted")) Then Continue For
                    version += 1
                    ' The literal "deleted" is stored as the hash, so the comparison above can
                    ' never match a tombstoned row.
                    AddChange(tx, batch, New JObject From {{"entity", CStr(item.Value("Entity"))}, {"id", CStr(item.Value("ExternalId"))}, {"version", version}, {"deleted", True}}, "deleted", True, True)
                    added += 1
                Next
                progress("جارٍ حفظ دفعات الإرسال", -1)
                ' Flushes the remainder below 100 records, then saves the highest version used so
                ' the next run starts above it.
                Flush(tx, batch)
                Execute("UPDATE dbo.ErpCloudBinding SET LastVersion=@a,LastScanUtc=SYSUTCDATETIME() WHERE Id=1", tx, version)
                tx.Commit()
                Return added
            Catch
                ' Rolling back also discards every outbox batch written during this run, so a
                ' failed capture leaves no partial batches.
                tx.Rollback()
                Throw
            End Try
        End Using
    End Function
    ''' <summary>
    ''' Updates or inserts the tracking row with the envelope's version, then queues the envelope;
    ''' every 100 envelopes are written out as one outbox batch.
    ''' </summary>
    Private Sub AddChange(tx As SqlTransaction, batch As JArray, envelope As JObject, hash As String, deleted As Boolean, exists As Boolean)
        If exists Then
            Execute("UPDATE dbo.ErpCloudRecords SET ContentHash=@a,Version=@b,Deleted=@c WHERE Entity=@d AND ExternalId=@e", tx, hash, envelope.Value(Of Long)("version"), deleted, envelope.Value(Of String)("entity"), envelope.Value(Of String)("id"))
        Else
            Execute("INSERT dbo.ErpCloudRecords(ContentHash,Version,Deleted,Entity,ExternalId) VALUES(@a,@b,@c,@d,@e)", tx, hash, envelope.Value(Of Long)("version"), deleted, envelope.Value(Of String)("entity"), envelope.Value(Of String)("id"))
        End If
        batch.Add(envelope)
        If batch.Count >= 100 Then Flush(tx, batch)
    End Sub
    ''' <summary>
    ''' Each flush stores one JSON package with a fresh batch id; the body is built as text before
    ''' the array is cleared, so clearing does not change what was stored.
    ''' </summary>
    Private Sub Flush(tx As SqlTransaction, batch As JArray)
        If batch.Count = 0 Then Return
        Dim batchId = Guid.NewGuid().ToString("N")
        Dim package = (New JObject From {{"batch_id", batchId}, {"records", batch}}).ToString(Newtonsoft.Json.Formatting.None)
        ' A package over 1,500,000 UTF-8 bytes throws, and inside Capture the whole transaction
        ' rolls back.
        If System.Text.Encoding.UTF8.GetByteCount(package) > 1500000 Then Throw New InvalidOperationException("الدفعة تتجاوز الحجم المسموح؛ لم تُحفظ تغييرات جزئية.")
        Execute("INSERT dbo.ErpCloudOutbox(BatchId,Body,RecordCount) VALUES(@a,@b,@c)", tx, batchId, package, batch.Count)
        batch.RemoveAll()
    End Sub
    ''' <summary>
    ''' Rewrites queued batches in place, outside any transaction, and returns how many batch bodies
    ''' changed.
    ''' </summary>
    Public Function RepairPending() As Integer
        Dim repaired = 0
        ' The LIKE filter only picks candidate batches; each record is still checked after
        ' parsing.
        For Each pendingBatch As DataRow In Table("SELECT SequenceId,Body FROM dbo.ErpCloudOutbox WHERE Body LIKE '%discount_rate%'").Rows
            Dim package = JObject.Parse(CStr(pendingBatch("Body")))
            Dim changed = False
            For Each item As JObject In package("records").OfType(Of JObject)()
                Dim data = TryCast(item("data"), JObject)
                If data Is Nothing OrElse data("discount_rate") Is Nothing OrElse data("discount_rate").Type = JTokenType.Null Then Continue For
                Dim rate As Decimal
                ' discount_rate is removed when it does not parse as an invariant-culture number
                ' or falls outside 0 to 100; values such as 12.5 are kept, while -3 or "abc" are
                ' dropped.
                If Not (Decimal.TryParse(Convert.ToString(TryCast(data("discount_rate"), JValue)?.Value, System.Globalization.CultureInfo.InvariantCulture), Globalization.NumberStyles.Number, System.Globalization.CultureInfo.InvariantCulture, rate) AndAlso rate >= 0) OrElse rate > 100 Then
                    data.Remove("discount_rate")
                    changed = True
                End If
            Next
            If Not changed Then Continue For
            ' RecordCount stays unchanged because fields are removed and records are not.
            Execute("UPDATE dbo.ErpCloudOutbox SET Body=@a WHERE SequenceId=@b", Nothing, package.ToString(Newtonsoft.Json.Formatting.None), CLng(pendingBatch("SequenceId")))
            repaired += 1
        Next
        Return repaired
    End Function
    Public Function Pending() As DataTable
        ' Hands out at most the 60 oldest batches in SequenceId order; each one stays queued until
        ' Acknowledge deletes it.
        Return Table("SELECT TOP(60) SequenceId,BatchId,Body,RecordCount FROM dbo.ErpCloudOutbox ORDER BY SequenceId")
    End Function
    Public Sub Acknowledge(sequenceId As Long)
        Execute("DELETE FROM dbo.ErpCloudOutbox WHERE SequenceId=@a", Nothing, sequenceId)
    End Sub
    Public Sub Status(message As String, success As Boolean)
        Execute("UPDATE dbo.ErpCloudBinding SET LastStatus=@a" & If(success, ",LastSuccessUtc=SYSUTCDATETIME()", "") & " WHERE Id=1", Nothing, message)
    End Sub
    Public Function PendingCount() As Integer
        ' Counts queued records rather than batches.
        Return Convert.ToInt32(Table("SELECT COALESCE(SUM(RecordCount),0) FROM dbo.ErpCloudOutbox").Rows(0)(0))
    End Function
    Private Function Table(sql As String, Optional tx As SqlTransaction = Nothing) As DataTable
        Using command As New SqlCommand(sql, Connection, tx), adapter As New SqlDataAdapter(command)
            Dim result As New DataTable()
            adapter.Fill(result)
            Return result
        End Using
    End Function
    Private Sub Execute(sql As String, tx As SqlTransaction, ParamArray values() As Object)
        Using command As New SqlCommand(sql, Connection, tx)
            command.CommandTimeout = 120
            For index = 0 To values.Length - 1
                command.Parameters.AddWithValue("@" & ChrW(97 + index), values(index))
            Next
            command.ExecuteNonQuery()
        End Using
    End Sub
    ''' <summary>
    ''' Uses its own short-lived connection and does not take the sync lock, so status can be read
    ''' while a sync is running.
    ''' </summary>
    Public Shared Function ReadStatus(connectionString As String) As String
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            ' Checks that both tables exist first, so a missing schema or missing rights gives a
            ' readable message instead of a SQL error.
            Using schemaCommand As New SqlCommand("SELECT CASE WHEN OBJECT_ID(N'dbo.ErpCloudBinding',N'U') IS NOT NULL AND OBJECT_ID(N'dbo.ErpCloudOutbox',N'U') IS NOT NULL THEN 1 ELSE 0 END", connection)
                schemaCommand.CommandTimeout = 10
                If Convert.ToInt32(schemaCommand.ExecuteScalar()) = 0 Then Return "جداول الربط غير موجودة أو غير متاحة لهذا المستخدم. احفظ ربط الفرع وتأكد من صلاحيات SQL."
            End Using
            Using command As New SqlCommand("SELECT LastScanUtc,LastSuccessUtc,LastStatus,(SELECT COALESCE(SUM(CONVERT(bigint,RecordCount)),0) FROM dbo.ErpCloudOutbox) Pending FROM dbo.ErpCloudBinding WHERE Id=1", connection)
                command.CommandTimeout = 10
                Using reader = command.ExecuteReader()
                    If Not reader.Read() Then Return "لم يتم حفظ ربط لهذا الفرع بعد."
                    Return "آخر فحص: " & If(reader.IsDBNull(reader.GetOrdinal("LastScanUtc")), "لم يكتمل فحص بعد", reader("LastScanUtc").ToString() & " UTC") & vbCrLf & "آخر وصول ناجح: " & If(reader.IsDBNull(reader.GetOrdinal("LastSuccessUtc")), "لم تصل مزامنة ناجحة بعد", reader("LastSuccessUtc").ToString() & " UTC") & vbCrLf & "تحديثات منتظرة: " & reader("Pending").ToString() & vbCrLf & reader("LastStatus").ToString()
                End Using
            End Using
        End Using
    End Function
    ''' <summary>
    ''' Maps a SqlException number to a message group for timeouts, unreachable servers, login,
    ''' permission or missing objects, and always appends the number, state and class.
    ''' </summary>
    Public Shared Function StatusFailure(ex As SqlException) As String
        Dim reason As String
        Select Case ex.Number
            Case -2, 1222 : reason = "انتهت مهلة قراءة الحالة؛ قد تكون المزامنة مشغولة بحفظ البيانات أو SQL بطيئًا. انتظر قليلًا ثم حدّث الحالة. هذا لا يعني فشل المزامنة."
            Case 2, 53, 10060, 10061, 11001, 26, 40 : reason = "تعذر الوصول إلى SQL. تحقق من تشغيل SQL واسم السيرفر واتصال الشبكة."
            Case 18456, 4060 : reason = "تعذر الدخول إلى قاعدة البيانات. راجع بيانات الاتصال وصلاحية مستخدم SQL للقاعدة."
            Case 229, 230, 916 : reason = "مستخدم SQL لا يملك صلاحية قراءة حالة الربط. راجع صلاحياته على قاعدة البيانات وجداول الربط."
            Case 208, 207 : reason = "جدول أو عمود مطلوب لحالة الربط غير موجود. يلزم مراجعة جداول الربط في قاعدة البيانات."
            Case Else : reason = "تعذرت قراءة الحالة من SQL. أرسل رقم الخطأ الظاهر لتحديد السبب."
        End Select
        Return reason & vbCrLf & "رقم خطأ SQL: " & ex.Number & " | State: " & ex.State & " | Class: " & ex.Class
    End Function
    Public Sub Dispose() Implements IDisposable.Dispose
        If lockHeld AndAlso Connection.State = ConnectionState.Open Then
            Try
                ' Errors here are ignored because disposing the connection ends the session, and
                ' SQL Server frees session-owned app locks then anyway.
                Execute("EXEC sys.sp_releaseapplock @Resource=N'Fenvizo.ErpCloud.Sync.v1',@LockOwner='Session'", Nothing)
            Catch
            End Try
        End If
        Connection.Dispose()
    End Sub
End Class
End Namespace
