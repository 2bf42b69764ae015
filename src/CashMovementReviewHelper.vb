' Records reviews of cash-touching finance movements and closed POS shifts, and reports their
' review and accounting-posting status. ReviewSourceSql builds one row set from both source
' tables, each row carrying an XML snapshot of its source row, and SnapshotHash fingerprints that
' snapshot. LoadCashMovementReviews pairs each source with its latest review and compares
' fingerprints to flag sources changed since review, then AddAccountingReviewState adds posting
' status. SaveCashMovementReview re-reads the source under lock and inserts a review only if both
' the fingerprint and the latest ReviewID still match what the caller loaded.
' EnsureCashMovementReviewSchema must have run before anything reads or writes the review table.
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.RegularExpressions

Public Module CashMovementReviewHelper
    ''' <summary>
    ''' Creates the review table and index only when absent. The transaction-owned app lock
    ''' serializes concurrent callers so two clients cannot both attempt CREATE TABLE; if the lock
    ''' is not granted within 10 seconds, sp_getapplock returns a negative code and THROW aborts.
    ''' The two CHECK constraints enforce the same kind and state values that SaveCashMovementReview
    ''' validates.
    ''' </summary>
    Public Sub EnsureCashMovementReviewSchema(connectionString As String)
        Using conn As New SqlConnection(connectionString)
            conn.Open()
            Using tx = conn.BeginTransaction()
                Using cmd As New SqlCommand("
DECLARE @lock int;
EXEC @lock=sys.sp_getapplock @Resource=N'CashMovementReview.Schema',@LockMode='Exclusive',@LockOwner='Transaction',@LockTimeout=10000;
IF @lock<0 THROW 50001,N'تعذر تجهيز سجل المراجعة.',1;
IF OBJECT_ID(N'dbo.CashMovementReview',N'U') IS NULL
BEGIN
 CREATE TABLE dbo.CashMovementReview(
  ReviewID bigint IDENTITY PRIMARY KEY,
  SourceKind varchar(10) NOT NULL,
  SourceID int NOT NULL,
  SourceHash varchar(64) NOT NULL,
  SourceSnapshot nvarchar(max) NOT NULL,
  ReviewState nvarchar(30) NOT NULL,
  ReviewNote nvarchar(1000) NOT NULL,
  ReviewerID nvarchar(50) NOT NULL,
  ReviewerName nvarchar(150) NOT NULL,
  ReviewedAt datetime NOT NULL DEFAULT GETDATE(),
  DeviceName nvarchar(128) NOT NULL DEFAULT HOST_NAME(),
  CONSTRAINT CK_CashMovementReview_Source CHECK(SourceKind IN('MOVEMENT','SHIFT')),
  CONSTRAINT CK_CashMovementReview_State CHECK(ReviewState IN(N'تمت المراجعة',N'تحتاج توضيح')));
 CREATE INDEX IX_CashMovementReview_Source ON dbo.CashMovementReview(SourceKind,SourceID,ReviewID DESC);
END", conn, tx)
                    cmd.ExecuteNonQuery()
                End Using
                ' Committing also releases the app lock, because its owner is the transaction.
                tx.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Returns SQL with one row per source in a shared column layout. Shift rows fill ExpectedCash,
    ''' ActualCash and Difference, while movement rows leave them NULL. Movements qualify when
    ''' either side has one of the four type keys, and shifts qualify when Status=1 and ClosedAt is
    ''' set. With lockSource, both tables get UPDLOCK,HOLDLOCK, so rows read inside a transaction
    ''' cannot change before it ends. SourceSnapshot is the whole source row as XML, and that is
    ''' what gets hashed.
    ''' </summary>
    Private Function ReviewSourceSql(connectionString As String, lockSource As Boolean) As String
        Dim lock As String = If(lockSource, " WITH(UPDLOCK,HOLDLOCK)", "")
        Return "SELECT 'MOVEMENT' AS SourceKind,fm.MovementID AS SourceID,fm.MovementDate,
 fm.OperationName,ISNULL(fm.FromEntityName,N'') AS FromName,ISNULL(fm.ToEntityName,N'') AS ToName,
 fm.Amount,CAST(NULL AS decimal(18,4)) AS ExpectedCash,CAST(NULL AS decimal(18,4)) AS ActualCash,
 CAST(NULL AS decimal(18,4)) AS Difference," & AccountingJournalHelper.DisplayEmployeeSql(connectionString, "FinanceMovement", "fm", "ByEmployeeID", "ISNULL(fm.CreatedByUserName,fm.CreatedByUserID)") & " AS EmployeeName,
 ISNULL(fm.Reason,N'') AS Reason,ISNULL(fm.Notes,N'') AS SourceNotes,
 CONVERT(nvarchar(max),(SELECT fm.* FOR XML PATH('Source'),TYPE)) AS SourceSnapshot
 FROM dbo.FinanceMovement fm" & lock & "
 WHERE (fm.FromTypeKey IN('SAFE','POS_POINT','BANK','EWALLET') OR fm.ToTypeKey IN('SAFE','POS_POINT','BANK','EWALLET'))
 UNION ALL
 SELECT 'SHIFT',ps.ShiftID,ps.ClosedAt,N'تسليم درج',ISNULL(ps.CashPointName,N''),ISNULL(ps.DestinationAccountName,N''),
 ps.TransferAmount,ps.ExpectedCashAmount,ps.ActualCashAmount,ps.DifferenceAmount,
 " & AccountingJournalHelper.DisplayEmployeeSql(connectionString, "PosShift", "ps", "TrkClosedByEmployeeID", "ISNULL(ps.ClosedByUserName,ps.ClosedByUserID)") & ",N'إغلاق وتسليم الشيفت',ISNULL(ps.Notes,N''),
 CONVERT(nvarchar(max),(SELECT ps.* FOR XML PATH('Source'),TYPE))
 FROM dbo.PosShift ps" & lock & " WHERE ps.Status=1 AND ps.ClosedAt IS NOT NULL"
    End Function

    Private Function SnapshotHash(snapshot As String) As String
        ' Drops ByEmployeeID and Trk-prefixed elements with their text, so edits to only those
        ' columns leave the hash unchanged; \1 requires the matching closing tag. For example,
        ' "<Amount>5</Amount><TrkX>7</TrkX>" hashes the same as "<Amount>5</Amount>". The result
        ' is 64 uppercase hex characters, which fits SourceHash varchar(64).
        Dim normalized = Regex.Replace(snapshot, "<(ByEmployeeID|Trk\w+)>[^<]*</\1>", "")
        Using sha = SHA256.Create()
            Return BitConverter.ToString(sha.ComputeHash(Encoding.UTF8.GetBytes(normalized))).Replace("-", "")
        End Using
    End Function

    Public Function LoadCashMovementReviews(connectionString As String, dateFrom As Date, dateTo As Date) As DataTable
        If dateTo.Date < dateFrom.Date Then Throw New ArgumentException("تاريخ النهاية يجب ألا يسبق تاريخ البداية.")
        Dim dt As New DataTable()
        Using conn As New SqlConnection(connectionString)
            conn.Open()
            Using cmd As New SqlCommand("SELECT s.*,ISNULL(r.ReviewID,0) AS ReviewID,r.SourceHash AS ReviewedHash,
 r.ReviewState,r.ReviewNote," & AccountingJournalHelper.DisplayEmployeeSql(connectionString, "CashMovementReview", "r", "TrkReviewerEmployeeID", "r.ReviewerName") & " AS ReviewerName,r.ReviewedAt
 FROM (" & ReviewSourceSql(connectionString, False) & ") s
 OUTER APPLY(SELECT TOP 1 * FROM dbo.CashMovementReview r WHERE r.SourceKind=s.SourceKind AND r.SourceID=s.SourceID ORDER BY r.ReviewID DESC) r
 WHERE s.MovementDate>=@From AND s.MovementDate<@To ORDER BY s.MovementDate DESC,s.SourceKind,s.SourceID DESC", conn)
                cmd.Parameters.AddWithValue("@From", dateFrom.Date)
                cmd.Parameters.AddWithValue("@To", dateTo.Date.AddDays(1))
                Using da As New SqlDataAdapter(cmd) : da.Fill(dt) : End Using
            End Using
        End Using
        ' CurrentHash and ReviewID are what a caller passes back to SaveCashMovementReview as
        ' expectedHash and expectedReviewId.
        dt.Columns.Add("CurrentHash", GetType(String))
        dt.Columns.Add("ReviewStatus", GetType(String))
        For Each r As DataRow In dt.Rows
            r("CurrentHash") = SnapshotHash(CStr(r("SourceSnapshot")))
            ' Status is chosen in order. With no review, the row gets the pending text. If the
            ' latest review's stored hash differs from the current one, it gets the
            ' changed-after-review text. Otherwise it shows the saved review state.
            r("ReviewStatus") = If(CLng(r("ReviewID")) = 0, "بانتظار المراجعة", If(CStr(r("CurrentHash")) <> Convert.ToString(r("ReviewedHash")), "تغيرت بعد المراجعة", Convert.ToString(r("ReviewState"))))
        Next
        AddAccountingReviewState(connectionString, dt)
        Return dt
    End Function

    ''' <summary>
    ''' Expects SourceKind, SourceID, CurrentHash and MovementDate columns, with CurrentHash as
    ''' added by LoadCashMovementReviews. Call it once per table, since adding the two columns again
    ''' raises a duplicate-name error. Each optional table is read only if OBJECT_ID finds it;
    ''' otherwise cutover stays Nothing or the posting set stays empty.
    ''' </summary>
    Public Sub AddAccountingReviewState(connectionString As String, table As DataTable)
        table.Columns.Add("AccountingStatus", GetType(String))
        table.Columns.Add("AccountingJournalID", GetType(Integer))
        Dim cutover As Date? = Nothing
        Dim postingTable As New DataTable()
        Using conn As New SqlConnection(connectionString)
            conn.Open()
            Using checkCmd As New SqlCommand("SELECT OBJECT_ID('dbo.AccountingCutover','U')", conn)
                If Not IsDBNull(checkCmd.ExecuteScalar()) Then
                    checkCmd.CommandText = "SELECT StartDate FROM dbo.AccountingCutover WHERE ID=1"
                    Dim raw = checkCmd.ExecuteScalar()
                    If raw IsNot Nothing AndAlso Not IsDBNull(raw) Then cutover = CDate(raw)
                End If
            End Using
            Using checkCmd As New SqlCommand("SELECT OBJECT_ID('dbo.AccountingSourcePosting','U')", conn)
                If Not IsDBNull(checkCmd.ExecuteScalar()) Then
                    checkCmd.CommandText = "SELECT SourceKind,SourceID,SourceHash,JournalID FROM dbo.AccountingSourcePosting"
                    Using da As New SqlDataAdapter(checkCmd) : da.Fill(postingTable) : End Using
                End If
            End Using
        End Using

        ' Keys look like "SHIFT:42". Dictionary.Add throws on a repeated key, so each kind/ID pair
        ' may appear only once in the posting table.
        Dim rowsLookup As New Dictionary(Of String, DataRow)(StringComparer.Ordinal)
        For Each p As DataRow In postingTable.Rows
            rowsLookup.Add(CStr(p("SourceKind")) & ":" & CInt(p("SourceID")).ToString(), p)
        Next
        For Each row As DataRow In table.Rows
            Dim key = CStr(row("SourceKind")) & ":" & CInt(row("SourceID")).ToString()
            ' A posting takes precedence over every date rule. A posted row is compared against
            ' the hash stored at posting time, which is computed by the same SnapshotHash, to tell
            ' posted from changed after posting. Unposted rows then fall through: no cutover set,
            ' no date, before the cutover, or awaiting posting.
            If rowsLookup.ContainsKey(key) Then
                Dim posting = rowsLookup(key)
                row("AccountingJournalID") = posting("JournalID")
                row("AccountingStatus") = If(CStr(posting("SourceHash")) = CStr(row("CurrentHash")), "تم الترحيل", "تغيرت بعد الترحيل — تحتاج معالجة")
            ElseIf Not cutover.HasValue Then
                row("AccountingStatus") = "لم يُحدد تاريخ بدء المحاسبة"
            ElseIf IsDBNull(row("MovementDate")) Then
                row("AccountingStatus") = "بلا تاريخ — تحتاج مراجعة"
            ElseIf CDate(row("MovementDate")) < cutover.Value.Date Then
                row("AccountingStatus") = "حركة سابقة لتاريخ البداية — تحت المراجعة"
            Else
                row("AccountingStatus") = "لم يُرحّل — بانتظار الربط المحاسبي"
            End If
        Next
    End Sub

    ''' <summary>
    ''' All validation runs before connecting. A null note becomes an empty string and is trimmed
    ''' before the length check, and the clarification state requires a non-empty note.
    ''' </summary>
    Public Sub SaveCashMovementReview(connectionString As String, sourceKind As String, sourceId As Integer, expectedHash As String,
                                      expectedReviewId As Long, state As String, note As String, reviewerId As String, reviewerName As String)
        If sourceKind <> "MOVEMENT" AndAlso sourceKind <> "SHIFT" Then Throw New ArgumentException("نوع الحركة غير صحيح.")
        If state <> "تمت المراجعة" AndAlso state <> "تحتاج توضيح" Then Throw New ArgumentException("حالة المراجعة غير صحيحة.")
        note = If(note, "").Trim()
        If String.IsNullOrWhiteSpace(reviewerId) Then Throw New ArgumentException("يجب تسجيل الدخول أولاً.")
        If note.Length > 1000 Then Throw New ArgumentException("الملاحظة يجب ألا تتجاوز 1000 حرف.")
        If state = "تحتاج توضيح" AndAlso note = "" Then Throw New ArgumentException("اكتب الملاحظة المطلوب توضيحها.")

        Using conn As New SqlConnection(connectionString)
            conn.Open()
            Using tx = conn.BeginTransaction()
                Dim snapshot As String
                ' Re-reads the source with update and hold locks that last until commit. If the
                ' source is gone or no longer matches the filters, ExecuteScalar gives Nothing,
                ' which Convert.ToString turns into "".
                Using cmd As New SqlCommand("SELECT SourceSnapshot FROM (" & ReviewSourceSql(connectionString, True) & ") s WHERE SourceKind=@Kind AND SourceID=@ID", conn, tx)
                    cmd.Parameters.AddWithValue("@Kind", sourceKind) : cmd.Parameters.AddWithValue("@ID", sourceId)
                    snapshot = Convert.ToString(cmd.ExecuteScalar())
                End Using
                ' Because expectedHash must equal the fresh snapshot's hash, the stored SourceHash
                ' always describes the stored snapshot.
                If snapshot = "" OrElse SnapshotHash(snapshot) <> expectedHash Then Throw New InvalidOperationException("الحركة تغيرت أو لم تعد موجودة. حدّث القائمة وراجعها من جديد.")
                ' The range lock on this source's review rows makes a concurrent saver wait here.
                ' expectedReviewId must equal the current maximum, with 0 meaning no review yet.
                ' For example, if a caller loaded ReviewID 0 and another user has since inserted
                ' review 15, this call sees 15 ≠ 0 and throws.
                Using cmd As New SqlCommand("SELECT ISNULL(MAX(ReviewID),0) FROM dbo.CashMovementReview WITH(UPDLOCK,HOLDLOCK) WHERE SourceKind=@Kind AND SourceID=@ID", conn, tx)
                    cmd.Parameters.AddWithValue("@Kind", sourceKind) : cmd.Parameters.AddWithValue("@ID", sourceId)
                    If CLng(cmd.ExecuteScalar()) <> expectedReviewId Then Throw New InvalidOperationException("تمت مراجعة الحركة من مستخدم آخر. حدّث القائمة أولاً.")
                End Using
                Using cmd As New SqlCommand("INSERT dbo.CashMovementReview(SourceKind,SourceID,SourceHash,SourceSnapshot,ReviewState,ReviewNote,ReviewerID,ReviewerName)
 VALUES(@Kind,@ID,@Hash,@Snapshot,@State,@Note,@User,@Name)", conn, tx)
                    cmd.Parameters.AddWithValue("@Kind", sourceKind) : cmd.Parameters.AddWithValue("@ID", sourceId)
                    cmd.Parameters.AddWithValue("@Hash", expectedHash) : cmd.Parameters.AddWithValue("@Snapshot", snapshot)
                    cmd.Parameters.AddWithValue("@State", state) : cmd.Parameters.AddWithValue("@Note", note)
                    ' A Nothing reviewerName falls back to reviewerId untrimmed, while ReviewerID
                    ' itself is stored trimmed.
                    cmd.Parameters.AddWithValue("@User", reviewerId.Trim()) : cmd.Parameters.AddWithValue("@Name", If(reviewerName, reviewerId))
                    cmd.ExecuteNonQuery()
                End Using
                tx.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Returns every review of one source, newest first, and an empty table if there are none. The
    ''' connection is not opened explicitly because Fill opens a closed connection and closes it
    ''' again.
    ''' </summary>
    Public Function LoadCashReviewHistory(connectionString As String, sourceKind As String, sourceId As Integer) As DataTable
        Dim dt As New DataTable()
        Using conn As New SqlConnection(connectionString)
            Using cmd As New SqlCommand("SELECT ReviewedAt,ReviewerName,ReviewState,ReviewNote FROM dbo.CashMovementReview WHERE SourceKind=@Kind AND SourceID=@ID ORDER BY ReviewID DESC", conn)
                cmd.Parameters.AddWithValue("@Kind", sourceKind) : cmd.Parameters.AddWithValue("@ID", sourceId)
                Using da As New SqlDataAdapter(cmd) : da.Fill(dt) : End Using
            End Using
        End Using
        Return dt
    End Function
End Module
