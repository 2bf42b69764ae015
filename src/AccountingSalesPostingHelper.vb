' Records reviewed sales-invoice journals, their reversals and corrected re-postings as a
' versioned trail in SQL Server. SalesSnapshot turns the invoice data tables into canonical text,
' and SalesSnapshotHash hashes that text. SaveReviewedSalesJournal posts only when that hash still
' equals the one seen at preview. Revision 1 lives in AccountingSalesPosting and later revisions
' in AccountingSalesCorrection; a new revision needs the previous one to have been reversed by
' ReverseSaleInTransaction first. EnsureAccountingSalesPostingSchema must have run so the tables
' exist, and ReadPostedSale returns the latest version together with its history.
Imports System.Security.Cryptography
Imports System.Data.SqlClient

Public Module AccountingSalesPostingHelper
    ''' <summary>
    ''' Derived table of every posted version of an invoice: the first posting is labelled
    ''' RevisionNo 1 and corrections keep their own RevisionNo, which the table check keeps above 1,
    ''' so ORDER BY RevisionNo DESC yields the latest journal.
    ''' </summary>
    Friend Const SalesVersionsSql = "(SELECT InvoiceID,1 AS RevisionNo,JournalID,SourceHash,SourceSnapshot,ReviewedBy,ReviewedAt FROM dbo.AccountingSalesPosting UNION ALL SELECT InvoiceID,RevisionNo,JournalID,SourceHash,SourceSnapshot,ReviewedBy,ReviewedAt FROM dbo.AccountingSalesCorrection)"
    ''' <summary>
    ''' Derived table of all reversals, of first postings and of corrections alike, each keyed by
    ''' the journal it reverses (OriginalJournalID).
    ''' </summary>
    Friend Const SalesReversalsSql = "(SELECT InvoiceID,OriginalJournalID,ReversalJournalID,Reason,ReviewedBy,ReviewedAt FROM dbo.AccountingSalesReversal UNION ALL SELECT InvoiceID,OriginalJournalID,ReversalJournalID,Reason,ReviewedBy,ReviewedAt FROM dbo.AccountingSalesCorrectionReversal)"
    ''' <summary>
    ''' Column left out of snapshots (matched case-insensitively), so changes to it never alter the
    ''' hash.
    ''' </summary>
    Friend Const SnapshotIgnoredColumn = "ByEmployeeID"

    ''' <summary>
    ''' Creates any of the five tables that are missing and leaves existing ones unaltered. The
    ''' exclusive application lock, owned by the transaction, makes concurrent callers wait so two
    ''' sessions cannot both see a table missing and race to create it. If the lock is not granted
    ''' within 3 seconds the batch rolls back and throws 50001; XACT_ABORT rolls back the whole
    ''' batch on any other error.
    ''' </summary>
    Public Sub EnsureAccountingSalesPostingSchema(cs As String)
        ' Keys shape the versioning: one first posting per invoice; one reversal per first
        ' posting; corrections keyed by (InvoiceID, RevisionNo); and PreviousReversalJournalID is
        ' unique, so each reversal can lead to at most one correction.
        AccountingJournalHelper.ReadAccountingTable(cs, "SET XACT_ABORT ON; BEGIN TRAN;
DECLARE @r int; EXEC @r=sp_getapplock @Resource=N'AccountingSalesPostingSchema',@LockMode='Exclusive',@LockOwner='Transaction',@LockTimeout=3000;
IF @r<0 BEGIN ROLLBACK; THROW 50001,N'تعذر تجهيز اعتماد المبيعات.',1; END;
IF OBJECT_ID('dbo.AccountingSalesPosting','U') IS NULL CREATE TABLE dbo.AccountingSalesPosting(
InvoiceID int NOT NULL PRIMARY KEY,JournalID int NOT NULL UNIQUE REFERENCES dbo.AccountingJournal(JournalID),
SourceHash varchar(64) NOT NULL,SourceSnapshot nvarchar(max) NOT NULL,ReviewedBy nvarchar(150) NOT NULL,
ReviewedAt datetime NOT NULL DEFAULT(GETDATE()));
IF OBJECT_ID('dbo.AccountingSalesReversal','U') IS NULL CREATE TABLE dbo.AccountingSalesReversal(
InvoiceID int NOT NULL PRIMARY KEY REFERENCES dbo.AccountingSalesPosting(InvoiceID),
OriginalJournalID int NOT NULL UNIQUE REFERENCES dbo.AccountingJournal(JournalID),
ReversalJournalID int NOT NULL UNIQUE REFERENCES dbo.AccountingJournal(JournalID),
Reason nvarchar(500) NOT NULL,ReviewedBy nvarchar(150) NOT NULL,ReviewedAt datetime NOT NULL DEFAULT(GETDATE()));
IF OBJECT_ID('dbo.AccountingSalesCorrection','U') IS NULL CREATE TABLE dbo.AccountingSalesCorrection(
InvoiceID int NOT NULL REFERENCES dbo.AccountingSalesPosting(InvoiceID),RevisionNo int NOT NULL CHECK(RevisionNo>1),
JournalID int NOT NULL UNIQUE REFERENCES dbo.AccountingJournal(JournalID),
PreviousReversalJournalID int NOT NULL UNIQUE REFERENCES dbo.AccountingJournal(JournalID),
SourceHash varchar(64) NOT NULL,SourceSnapshot nvarchar(max) NOT NULL,Reason nvarchar(500) NOT NULL,
ReviewedBy nvarchar(150) NOT NULL,ReviewedAt datetime NOT NULL DEFAULT(GETDATE()),PRIMARY KEY(InvoiceID,RevisionNo));
IF OBJECT_ID('dbo.AccountingSalesCorrectionReversal','U') IS NULL CREATE TABLE dbo.AccountingSalesCorrectionReversal(
InvoiceID int NOT NULL REFERENCES dbo.AccountingSalesPosting(InvoiceID),
OriginalJournalID int NOT NULL PRIMARY KEY REFERENCES dbo.AccountingJournal(JournalID),
ReversalJournalID int NOT NULL UNIQUE REFERENCES dbo.AccountingJournal(JournalID),
Reason nvarchar(500) NOT NULL,ReviewedBy nvarchar(150) NOT NULL,ReviewedAt datetime NOT NULL DEFAULT(GETDATE()));
IF OBJECT_ID('dbo.AccountingSalesBasis','U') IS NULL CREATE TABLE dbo.AccountingSalesBasis(
JournalID int NOT NULL PRIMARY KEY REFERENCES dbo.AccountingJournal(JournalID),BasisXml nvarchar(max) NOT NULL);
COMMIT;")
    End Sub

    ''' <summary>
    ''' Serialises the start date in round-trip format, then, for each table in argument order, its
    ''' column names and types followed by its rows. Each part is length-prefixed through
    ''' SnapshotPart, so "ab"+"c" gives "2:ab1:c" while "a"+"bc" gives "1:a2:bc", and the two cannot
    ''' collide.
    ''' </summary>
    Public Function SalesSnapshot(startDate As Date, ParamArray tables() As DataTable) As String
        Dim s As New Text.StringBuilder(startDate.ToString("O", Globalization.CultureInfo.InvariantCulture))
        For Each table In tables
            s.Append("|TABLE|")
            For Each col As DataColumn In table.Columns
                ' Ignored columns are skipped both here and in the row loop, keeping header and
                ' row values aligned.
                If IsSnapshotIgnoredColumn(col) Then Continue For
                SnapshotPart(s, col.ColumnName)
                SnapshotPart(s, col.DataType.FullName)
            Next
            Dim rows As New List(Of String)
            For Each row As DataRow In table.Rows
                Dim r As New Text.StringBuilder
                For Each col As DataColumn In table.Columns
                    If IsSnapshotIgnoredColumn(col) Then Continue For
                    Dim v = row(col)
                    ' DBNull is written as the bare marker "N;" with no length prefix; a text
                    ' value "N;" would be written as "2:N;", so null and text stay distinct.
                    If IsDBNull(v) Then
                        r.Append("N;")
                    ElseIf TypeOf v Is Date Then
                        SnapshotPart(r, CDate(v).ToString("O", Globalization.CultureInfo.InvariantCulture))
                    ElseIf TypeOf v Is Byte() Then
                        SnapshotPart(r, Convert.ToBase64String(CType(v, Byte())))
                    Else
                        SnapshotPart(r, Convert.ToString(v, Globalization.CultureInfo.InvariantCulture))
                    End If
                Next
                rows.Add(r.ToString)
            Next
            ' Ordinal sorting makes the text independent of row order and culture collation;
            ' duplicate rows are kept, so row counts still change the hash.
            rows.Sort(StringComparer.Ordinal)
            For Each r In rows
                SnapshotPart(s, r)
            Next
        Next
        Return s.ToString
    End Function

    ''' <summary>
    ''' Also excludes every column whose name begins with "Trk", matched case-sensitively, unlike
    ''' the named column.
    ''' </summary>
    Private Function IsSnapshotIgnoredColumn(column As DataColumn) As Boolean
        Return String.Equals(column.ColumnName, SnapshotIgnoredColumn, StringComparison.OrdinalIgnoreCase) OrElse
            column.ColumnName.StartsWith("Trk", StringComparison.Ordinal)
    End Function

    ''' <summary>
    ''' Writes the length in UTF-16 characters, a colon, then the value itself.
    ''' </summary>
    Private Sub SnapshotPart(target As Text.StringBuilder, value As String)
        target.Append(value.Length.ToString(Globalization.CultureInfo.InvariantCulture)).Append(":"c).Append(value)
    End Sub

    ''' <summary>
    ''' Returns SHA-256 of the snapshot's UTF-8 bytes as 64 uppercase hex characters, fitting
    ''' SourceHash varchar(64); hashes are compared ordinally elsewhere, so the casing matters.
    ''' </summary>
    Public Function SalesSnapshotHash(snapshot As String) As String
        Using sha = SHA256.Create
            Return BitConverter.ToString(sha.ComputeHash(Text.Encoding.UTF8.GetBytes(snapshot))).Replace("-", "")
        End Using
    End Function

    Friend Function SaveReviewedSalesJournal(cmd As SqlCommand, invoiceId As Integer, entryDate As Date, preview As DataTable,
                                             snapshot As String, expectedHash As String, reviewer As String,
                                             Optional previousReversalId As Integer = 0, Optional correctionDate As Date? = Nothing,
                                             Optional correctionReason As String = Nothing) As Integer
        Dim currentHash = SalesSnapshotHash(snapshot)
        ' A blank expected hash also fails, so posting without a prior preview is refused.
        If String.IsNullOrWhiteSpace(expectedHash) OrElse Not String.Equals(currentHash, expectedHash, StringComparison.Ordinal) Then Throw New ApplicationException("تغيرت بيانات الفاتورة أو الربط بعد المعاينة؛ أعد المعاينة والمراجعة أولًا.")
        Dim revision = 1
        ' Fetches only the latest version, with its reversal and that reversal's date if any; no
        ' rows means the invoice was never posted.
        cmd.CommandText = "SELECT TOP(1) p.JournalID,p.SourceHash,p.RevisionNo,r.ReversalJournalID,j.EntryDate AS ReversalDate FROM " & SalesVersionsSql & " p LEFT JOIN " & SalesReversalsSql & " r ON r.OriginalJournalID=p.JournalID LEFT JOIN dbo.AccountingJournal j ON j.JournalID=r.ReversalJournalID WHERE p.InvoiceID=@id ORDER BY p.RevisionNo DESC"
        Dim versions As New DataTable
        Using adapter As New SqlDataAdapter(cmd)
            adapter.Fill(versions)
        End Using
        ' Correction path: previousReversalId names the reversal journal that the new revision
        ' follows.
        If previousReversalId > 0 Then
            If versions.Rows.Count <> 1 Then Throw New ApplicationException("لا يوجد قيد سابق لتصحيحه.")
            cmd.Parameters.AddWithValue("@previousReversal", previousReversalId)
            ' If a correction already used this reversal, the call is a repeat: it returns that
            ' journal only when hash, date and trimmed reason match and that correction is still
            ' the latest, unreversed version; otherwise it throws.
            cmd.CommandText = "SELECT c.JournalID,c.SourceHash,j.EntryDate,c.Reason FROM dbo.AccountingSalesCorrection c JOIN dbo.AccountingJournal j ON j.JournalID=c.JournalID WHERE c.InvoiceID=@id AND c.PreviousReversalJournalID=@previousReversal"
            Using reader = cmd.ExecuteReader
                If reader.Read Then
                    If CStr(reader("SourceHash")) <> currentHash OrElse CDate(reader("EntryDate")).Date <> correctionDate.Value.Date OrElse CStr(reader("Reason")) <> correctionReason.Trim Then Throw New ApplicationException("تم استخدام قيد العكس في تصحيح سابق؛ أعد عرض الحالة الحالية.")
                    If CInt(versions.Rows(0)("JournalID")) <> CInt(reader("JournalID")) OrElse Not IsDBNull(versions.Rows(0)("ReversalJournalID")) Then Throw New ApplicationException("دورة التصحيح المعروضة قديمة؛ أعد المعاينة.")
                    Return CInt(reader("JournalID"))
                End If
            End Using
            Dim current = versions.Rows(0)
            ' No correction yet, so the latest version must already be reversed, and by exactly
            ' this reversal journal.
            If IsDBNull(current("ReversalJournalID")) OrElse CInt(current("ReversalJournalID")) <> previousReversalId Then Throw New ApplicationException("يجب عكس آخر قيد معتمد أولًا؛ أعد المعاينة.")
            ' E.g. reversal on the 10th and invoice on the 5th: a correction dated the 9th is
            ' rejected, while the 10th is accepted and becomes the entry date.
            If correctionDate.Value.Date < CDate(current("ReversalDate")).Date OrElse correctionDate.Value.Date < entryDate.Date Then Throw New ApplicationException("تاريخ التصحيح لا يسبق تاريخ العكس أو تاريخ الفاتورة.")
            entryDate = correctionDate.Value.Date
            ' Latest RevisionNo 1 gives 2, satisfying CHECK(RevisionNo>1).
            revision = CInt(current("RevisionNo")) + 1
        ElseIf versions.Rows.Count > 0 Then
            Dim current = versions.Rows(0)
            If Not IsDBNull(current("ReversalJournalID")) Then Throw New ApplicationException("القيد الحالي معكوس؛ استخدم اعتماد القيد المصحح بعد المعاينة.")
            If CStr(current("SourceHash")) <> currentHash Then Throw New ApplicationException("الفاتورة تغيرت بعد اعتماد قيدها؛ اعكس القيد السابق وراجع التصحيح.")
            Return CInt(current("JournalID"))
        End If
        ' Reached only for the first posting of an invoice or for a new correction.
        If Not AccountingAutomationHelper.AccountingOpeningReady(cmd) Then Throw New ApplicationException("اعتمد الأرصدة الافتتاحية بتاريخ البداية قبل اعتماد قيود البيع.")
        Dim lines As New List(Of AccountingJournalLine)
        ' Preview rows are read by their Arabic column headers for account, debit, credit and
        ' description; the values must convert to Integer, Decimal and String.
        For Each r As DataRow In preview.Rows
            lines.Add(New AccountingJournalLine With {.AccountID = CInt(r("الحساب")), .Debit = CDec(r("مدين")), .Credit = CDec(r("دائن")), .Description = CStr(r("البيان"))})
        Next
        ' The journal description tells a first posting from correction revision N and carries the
        ' invoice ID.
        Dim description = If(revision = 1, "بيع معتمد بالمراجعة", "تصحيح بيع إصدار " & revision.ToString) & " — فاتورة داخلية " & invoiceId.ToString
        AccountingJournalHelper.ValidateJournal(description, lines)
        ' One @account parameter is reused; every line's account must be active and not a group
        ' account.
        cmd.Parameters.Add("@account", SqlDbType.Int)
        For Each line In lines
            cmd.Parameters("@account").Value = line.AccountID
            cmd.CommandText = "SELECT COUNT(*) FROM dbo.AccountingAccount WHERE AccountID=@account AND IsActive=1 AND IsGroup=0"
            If CInt(cmd.ExecuteScalar) <> 1 Then Throw New ApplicationException("أحد حسابات القيد غير نشط أو غير صالح.")
        Next
        cmd.Parameters.AddWithValue("@date", entryDate)
        cmd.Parameters.AddWithValue("@description", description)
        cmd.Parameters.AddWithValue("@reviewer", reviewer)
        ' Inserts the journal header; the batch's first returned value is taken as the new
        ' JournalID.
        cmd.CommandText = "INSERT dbo.AccountingJournal(EntryDate,Description,CreatedBy) VALUES(@date,@description,@reviewer); " & AccountingJournalHelper.JournalAuditSql()
        Dim journalId = CInt(cmd.ExecuteScalar)
        cmd.Parameters.AddWithValue("@journal", journalId)
        ' Amounts are sent typed as decimal(18,2).
        Dim debit = cmd.Parameters.Add("@debit", SqlDbType.Decimal) : debit.Precision = 18 : debit.Scale = 2
        Dim credit = cmd.Parameters.Add("@credit", SqlDbType.Decimal) : credit.Precision = 18 : credit.Scale = 2
        For Each line In lines
            cmd.Parameters("@account").Value = line.AccountID
            ' @description held the journal description for the header insert; here it is
            ' overwritten with each line's own description.
            cmd.Parameters("@description").Value = line.Description
            debit.Value = line.Debit : credit.Value = line.Credit
            cmd.CommandText = "INSERT dbo.AccountingJournalLine(JournalID,AccountID,Debit,Credit,Description) VALUES(@journal,@account,@debit,@credit,@description)"
            cmd.ExecuteNonQuery()
        Next
        cmd.Parameters.AddWithValue("@hash", currentHash)
        cmd.Parameters.Add("@snapshot", SqlDbType.NVarChar, -1).Value = snapshot
        ' For revision 1 this inserts the first-posting row; for corrections the text is replaced
        ' below, so only a correction row is written, linked to the reversal it follows.
        cmd.CommandText = "INSERT dbo.AccountingSalesPosting(InvoiceID,JournalID,SourceHash,SourceSnapshot,ReviewedBy) VALUES(@id,@journal,@hash,@snapshot,@reviewer)"
        If revision > 1 Then
            cmd.Parameters.AddWithValue("@revision", revision)
            cmd.Parameters.AddWithValue("@reason", correctionReason.Trim)
            cmd.CommandText = "INSERT dbo.AccountingSalesCorrection(InvoiceID,RevisionNo,JournalID,PreviousReversalJournalID,SourceHash,SourceSnapshot,Reason,ReviewedBy) VALUES(@id,@revision,@journal,@previousReversal,@hash,@snapshot,@reason,@reviewer)"
        End If
        cmd.ExecuteNonQuery()
        ' Marks the preview table only when a new journal was written; the early returns for
        ' repeat calls leave the flag untouched.
        preview.ExtendedProperties("NewJournalCreated") = True
        Return journalId
    End Function

    Public Function ReadPostedSale(cs As String, invoiceId As Integer) As DataSet
        Dim result As New DataSet
        Using cn As New SqlConnection(cs)
            cn.Open()
            Using tx = cn.BeginTransaction(System.Data.IsolationLevel.Serializable)
                Using cmd As New SqlCommand("SET LOCK_TIMEOUT 3000; SET DEADLOCK_PRIORITY LOW;
DECLARE @latest int=(SELECT TOP(1) JournalID FROM " & SalesVersionsSql & " v WHERE InvoiceID=@id ORDER BY RevisionNo DESC);
SELECT p.InvoiceID,p.JournalID,p.RevisionNo,j.EntryDate,j.Description,p.ReviewedBy,p.ReviewedAt,r.ReversalJournalID,r.Reason
FROM " & SalesVersionsSql & " p JOIN dbo.AccountingJournal j ON j.JournalID=p.JournalID
LEFT JOIN " & SalesReversalsSql & " r ON r.OriginalJournalID=p.JournalID WHERE p.InvoiceID=@id AND p.JournalID=@latest;
SELECT a.Code AS [كود الحساب],a.Name AS [الحساب],l.Debit AS [مدين],l.Credit AS [دائن],l.Description AS [البيان]
FROM dbo.AccountingJournalLine l JOIN dbo.AccountingAccount a ON a.AccountID=l.AccountID WHERE l.JournalID=@latest ORDER BY l.LineID;
SELECT p.RevisionNo AS [الإصدار],p.JournalID AS [قيد البيع],j.EntryDate AS [تاريخ القيد],
" & AccountingJournalHelper.ReviewerSql(cn, tx, "p.ReviewedBy") & " AS [المراجع],r.ReversalJournalID AS [قيد العكس],r.Reason AS [سبب العكس],c.PreviousReversalJournalID AS [العكس السابق],c.Reason AS [سبب التصحيح]
FROM " & SalesVersionsSql & " p JOIN dbo.AccountingJournal j ON j.JournalID=p.JournalID LEFT JOIN " & SalesReversalsSql & " r ON r.OriginalJournalID=p.JournalID LEFT JOIN dbo.AccountingSalesCorrection c ON c.JournalID=p.JournalID WHERE p.InvoiceID=@id ORDER BY p.RevisionNo;", cn, tx)
                    cmd.Parameters.AddWithValue("@id", invoiceId)
                    Using adapter As New SqlDataAdapter(cmd)
                        adapter.Fill(result)
                    End Using
                End Using
                ' Nothing is written; committing just ends the read transaction and releases its
                ' locks.
                tx.Commit()
            End Using
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Checks the input, opens a serializable transaction, delegates to ReverseSaleInTransaction
    ''' and commits. An exception leaves the transaction uncommitted, so disposal rolls it back.
    ''' Returns the reversal JournalID.
    ''' </summary>
    Public Function ReverseReviewedSale(cs As String, invoiceId As Integer, expectedJournalId As Integer,
                                        reversalDate As Date, reason As String, reviewer As String) As Integer
        If invoiceId <= 0 OrElse expectedJournalId <= 0 Then Throw New ApplicationException("اعرض القيد المعتمد أولًا.")
        If String.IsNullOrWhiteSpace(reason) OrElse reason.Trim.Length > 500 Then Throw New ApplicationException("اكتب سبب العكس (حتى 500 حرف).")
        If String.IsNullOrWhiteSpace(reviewer) OrElse reviewer.Length > 150 Then Throw New ApplicationException("اسم المراجع غير صالح.")
        Using cn As New SqlConnection(cs)
            cn.Open()
            Using tx = cn.BeginTransaction(System.Data.IsolationLevel.Serializable)
                Dim journalId = ReverseSaleInTransaction(cn, tx, invoiceId, expectedJournalId, reversalDate, reason, reviewer)
                tx.Commit()
                Return journalId
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Reverses one posted version inside the caller's transaction and repeats the input checks for
    ''' callers that come here directly. The per-invoice application lock lasts until the
    ''' transaction ends and makes callers using the same lock name take turns.
    ''' </summary>
    Friend Function ReverseSaleInTransaction(cn As SqlConnection, tx As SqlTransaction, invoiceId As Integer,
                                             expectedJournalId As Integer, reversalDate As Date, reason As String,
                                             reviewer As String) As Integer
        If invoiceId <= 0 OrElse expectedJournalId <= 0 Then Throw New ApplicationException("اعرض القيد المعتمد أولًا.")
        If String.IsNullOrWhiteSpace(reason) OrElse reason.Trim.Length > 500 Then Throw New ApplicationException("اكتب سبب العكس (حتى 500 حرف).")
        If String.IsNullOrWhiteSpace(reviewer) OrElse reviewer.Length > 150 Then Throw New ApplicationException("اسم المراجع غير صالح.")
        Using cmd As New SqlCommand("SET LOCK_TIMEOUT 3000; SET DEADLOCK_PRIORITY LOW;
DECLARE @r int; EXEC @r=sp_getapplock @Resource=@lock,@LockMode='Exclusive',@LockOwner='Transaction',@LockTimeout=3000;
IF @r<0 THROW 50001,N'الفاتورة قيد المعالجة في جلسة أخرى.',1;", cn, tx)
            cmd.Parameters.AddWithValue("@lock", "AccountingSale:" & invoiceId.ToString)
            cmd.ExecuteNonQuery()
            cmd.Parameters.AddWithValue("@id", invoiceId)
            cmd.Parameters.AddWithValue("@original", expectedJournalId)
            cmd.CommandText = "SELECT j.EntryDate FROM " & SalesVersionsSql & " p JOIN dbo.AccountingJournal j ON j.JournalID=p.JournalID WHERE p.InvoiceID=@id AND p.JournalID=@original"
            Dim originalDate = cmd.ExecuteScalar
            ' The expected journal must be one of this invoice's versions.
            If originalDate Is Nothing Then Throw New ApplicationException("القيد المعروض لا يطابق الفاتورة؛ أعد تحميله.")
            cmd.CommandText = "SELECT ReversalJournalID FROM " & SalesReversalsSql & " r WHERE InvoiceID=@id AND OriginalJournalID=@original"
            Dim existing = cmd.ExecuteScalar
            ' Already reversed: the existing reversal journal is returned, so repeating the call
            ' creates nothing.
            If existing IsNot Nothing Then Return CInt(existing)
            ' Counts active return postings on this sale journal: for each return its latest
            ' revision (none with a higher RevisionNo) that has no reversal. When the return
            ' tables do not exist it yields 0, and any nonzero count blocks the reversal.
            cmd.CommandText = "IF OBJECT_ID('dbo.AccountingReturnPosting','U') IS NOT NULL SELECT COUNT(*) FROM (SELECT v.* FROM (SELECT ReturnID,InvoiceID,SaleJournalID,1 AS RevisionNo,JournalID,SourceHash,PrefixHash,SourceSnapshot,ReviewedBy,ReviewedAt FROM dbo.AccountingReturnPosting UNION ALL SELECT ReturnID,InvoiceID,SaleJournalID,RevisionNo,JournalID,SourceHash,PrefixHash,SourceSnapshot,ReviewedBy,ReviewedAt FROM dbo.AccountingReturnCorrection) v WHERE NOT EXISTS(SELECT 1 FROM (SELECT ReturnID,InvoiceID,SaleJournalID,1 AS RevisionNo,JournalID,SourceHash,PrefixHash,SourceSnapshot,ReviewedBy,ReviewedAt FROM dbo.AccountingReturnPosting UNION ALL SELECT ReturnID,InvoiceID,SaleJournalID,RevisionNo,JournalID,SourceHash,PrefixHash,SourceSnapshot,ReviewedBy,ReviewedAt FROM dbo.AccountingReturnCorrection) n WHERE n.ReturnID=v.ReturnID AND n.RevisionNo>v.RevisionNo)) p WHERE SaleJournalID=@original AND NOT EXISTS(SELECT 1 FROM (SELECT ReturnID,OriginalJournalID,ReversalJournalID,Reason,ReviewedBy,ReviewedAt FROM dbo.AccountingReturnReversal UNION ALL SELECT ReturnID,OriginalJournalID,ReversalJournalID,Reason,ReviewedBy,ReviewedAt FROM dbo.AccountingReturnCorrectionReversal) r WHERE r.OriginalJournalID=p.JournalID) ELSE SELECT 0"
            If CInt(cmd.ExecuteScalar) <> 0 Then Throw New ApplicationException("قيد البيع عليه مرتجع محاسبي معتمد؛ يجب تسوية المرتجعات أولًا قبل عكس البيع.")
            ' Latest reversal date among returns linked to this sale, or NULL when there are none
            ' or the tables do not exist; the sale reversal may not be dated earlier.
            cmd.CommandText = "IF OBJECT_ID('dbo.AccountingReturnReversal','U') IS NOT NULL SELECT MAX(j.EntryDate) FROM (SELECT ReturnID,OriginalJournalID,ReversalJournalID,Reason,ReviewedBy,ReviewedAt FROM dbo.AccountingReturnReversal UNION ALL SELECT ReturnID,OriginalJournalID,ReversalJournalID,Reason,ReviewedBy,ReviewedAt FROM dbo.AccountingReturnCorrectionReversal) r JOIN (SELECT ReturnID,InvoiceID,SaleJournalID,1 AS RevisionNo,JournalID,SourceHash,PrefixHash,SourceSnapshot,ReviewedBy,ReviewedAt FROM dbo.AccountingReturnPosting UNION ALL SELECT ReturnID,InvoiceID,SaleJournalID,RevisionNo,JournalID,SourceHash,PrefixHash,SourceSnapshot,ReviewedBy,ReviewedAt FROM dbo.AccountingReturnCorrection) p ON p.JournalID=r.OriginalJournalID JOIN dbo.AccountingJournal j ON j.JournalID=r.ReversalJournalID WHERE p.SaleJournalID=@original ELSE SELECT CAST(NULL AS datetime)"
            Dim relatedReturn = cmd.ExecuteScalar
            If Not IsDBNull(relatedReturn) AndAlso reversalDate.Date < CDate(relatedReturn).Date Then Throw New ApplicationException("تاريخ عكس البيع لا يسبق عكس المرتجعات المرتبطة به.")
            ' Only the latest version may be reversed, which also confirms the caller viewed the
            ' current state.
            cmd.CommandText = "SELECT TOP(1) JournalID FROM " & SalesVersionsSql & " p WHERE InvoiceID=@id ORDER BY RevisionNo DESC"
            If CInt(cmd.ExecuteScalar) <> expectedJournalId Then Throw New ApplicationException("القيد المعروض ليس آخر إصدار؛ أعد تحميله.")
            If reversalDate.Date < CDate(originalDate).Date Then Throw New ApplicationException("تاريخ العكس لا يسبق تاريخ القيد الأصلي.")
            cmd.CommandText = "SELECT StartDate FROM dbo.AccountingCutover WHERE ID=1"
            Dim startDate = cmd.ExecuteScalar
            ' A missing cutover row is rejected as well, and the reversal may not precede the
            ' accounting start date.
            If startDate Is Nothing OrElse reversalDate.Date < CDate(startDate).Date Then Throw New ApplicationException("تاريخ العكس يجب أن يقع داخل فترة المحاسبة.")
            cmd.CommandText = "SELECT AccountID,Debit,Credit,Description FROM dbo.AccountingJournalLine WHERE JournalID=@original ORDER BY LineID"
            Dim lines As New List(Of AccountingJournalLine)
            Using reader = cmd.ExecuteReader
                Do While reader.Read
                    ' Debit and credit are swapped so the reversal cancels the original: a 100
                    ' debit to one account becomes a 100 credit to it.
                    lines.Add(New AccountingJournalLine With {.AccountID = CInt(reader("AccountID")), .Debit = CDec(reader("Credit")), .Credit = CDec(reader("Debit")), .Description = Convert.ToString(reader("Description"))})
                Loop
            End Using
            AccountingJournalHelper.ValidateJournal("عكس قيد بيع", lines)
            cmd.Parameters.AddWithValue("@date", reversalDate.Date)
            cmd.Parameters.AddWithValue("@description", "عكس قيد البيع " & expectedJournalId.ToString & " — فاتورة داخلية " & invoiceId.ToString)
            cmd.Parameters.AddWithValue("@reviewer", reviewer)
            cmd.CommandText = "INSERT dbo.AccountingJournal(EntryDate,Description,CreatedBy) VALUES(@date,@description,@reviewer); " & AccountingJournalHelper.JournalAuditSql()
            Dim journalId = CInt(cmd.ExecuteScalar)
            cmd.Parameters.AddWithValue("@reversal", journalId)
            cmd.Parameters.Add("@account", SqlDbType.Int)
            Dim debit = cmd.Parameters.Add("@debit", SqlDbType.Decimal) : debit.Precision = 18 : debit.Scale = 2
            Dim credit = cmd.Parameters.Add("@credit", SqlDbType.Decimal) : credit.Precision = 18 : credit.Scale = 2
            For Each line In lines
                cmd.Parameters("@account").Value = line.AccountID
                cmd.Parameters("@description").Value = line.Description
                debit.Value = line.Debit : credit.Value = line.Credit
                cmd.CommandText = "INSERT dbo.AccountingJournalLine(JournalID,AccountID,Debit,Credit,Description) VALUES(@reversal,@account,@debit,@credit,@description)"
                cmd.ExecuteNonQuery()
            Next
            cmd.Parameters.AddWithValue("@reason", reason.Trim)
            ' The original's own table decides the target: a first posting's reversal goes to
            ' AccountingSalesReversal, limited to one per invoice, and a correction's reversal
            ' goes to AccountingSalesCorrectionReversal.
            cmd.CommandText = "IF EXISTS(SELECT 1 FROM dbo.AccountingSalesPosting WHERE InvoiceID=@id AND JournalID=@original)
INSERT dbo.AccountingSalesReversal(InvoiceID,OriginalJournalID,ReversalJournalID,Reason,ReviewedBy) VALUES(@id,@original,@reversal,@reason,@reviewer)
ELSE INSERT dbo.AccountingSalesCorrectionReversal(InvoiceID,OriginalJournalID,ReversalJournalID,Reason,ReviewedBy) VALUES(@id,@original,@reversal,@reason,@reviewer)"
            cmd.ExecuteNonQuery()
            Return journalId
        End Using
    End Function
End Module
