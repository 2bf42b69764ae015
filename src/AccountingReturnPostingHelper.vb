''' <summary>
''' Posts reviewed sales returns as journal entries and keeps a revision chain for each return.
''' Revision 1 lives in AccountingReturnPosting, later revisions live in AccountingReturnCorrection,
''' and reversals of either go into two reversal tables. BuildReturnJournal turns a fully matched
''' allocation into debit and credit rows. SaveReviewedReturn checks the reviewed snapshot hash
''' against the stored chain, then writes the journal, its lines and the version row through one
''' caller-supplied command. A return can be corrected only after its newest version is reversed,
''' and only while no later return on the same invoice stays unreversed.
''' </summary>
Public Module AccountingReturnPostingHelper
    ''' <summary>
    ''' Every stored version of a return as one row set; the posting table has no RevisionNo column,
    ''' so its rows appear as revision 1, while corrections must be above 1 by their CHECK
    ''' constraint.
    ''' </summary>
    Friend Const ReturnVersionsSql = "(SELECT ReturnID,InvoiceID,SaleJournalID,1 AS RevisionNo,JournalID,SourceHash,PrefixHash,SourceSnapshot,ReviewedBy,ReviewedAt FROM dbo.AccountingReturnPosting UNION ALL SELECT ReturnID,InvoiceID,SaleJournalID,RevisionNo,JournalID,SourceHash,PrefixHash,SourceSnapshot,ReviewedBy,ReviewedAt FROM dbo.AccountingReturnCorrection)"
    ''' <summary>
    ''' Reversals of original postings and of corrections as one row set, matched to a version
    ''' through OriginalJournalID.
    ''' </summary>
    Friend Const ReturnReversalsSql = "(SELECT ReturnID,OriginalJournalID,ReversalJournalID,Reason,ReviewedBy,ReviewedAt FROM dbo.AccountingReturnReversal UNION ALL SELECT ReturnID,OriginalJournalID,ReversalJournalID,Reason,ReviewedBy,ReviewedAt FROM dbo.AccountingReturnCorrectionReversal)"
    ''' <summary>
    ''' Keeps a version only when no version of the same ReturnID has a higher RevisionNo; a return
    ''' with revisions 1, 2 and 3 yields only the row for 3.
    ''' </summary>
    Friend Const ReturnLatestSql = "(SELECT v.* FROM (SELECT ReturnID,InvoiceID,SaleJournalID,1 AS RevisionNo,JournalID,SourceHash,PrefixHash,SourceSnapshot,ReviewedBy,ReviewedAt FROM dbo.AccountingReturnPosting UNION ALL SELECT ReturnID,InvoiceID,SaleJournalID,RevisionNo,JournalID,SourceHash,PrefixHash,SourceSnapshot,ReviewedBy,ReviewedAt FROM dbo.AccountingReturnCorrection) v WHERE NOT EXISTS(SELECT 1 FROM " & ReturnVersionsSql & " n WHERE n.ReturnID=v.ReturnID AND n.RevisionNo>v.RevisionNo))"

    ''' <summary>
    ''' Creates each of the four return tables only if it is missing, so repeated calls leave
    ''' existing tables and their rows untouched.
    ''' </summary>
    Public Sub EnsureAccountingReturnPostingSchema(cs As String)
        ' The exclusive, transaction-owned app lock serializes concurrent setup; if sp_getapplock
        ' returns a negative code within 3000 ms, the batch rolls back and raises error 50001. The
        ' posting table is created first because the other three reference it, and the UNIQUE
        ' PreviousReversalJournalID lets one reversal seed at most one correction.
        AccountingJournalHelper.ReadAccountingTable(cs, "SET XACT_ABORT ON; BEGIN TRAN;
DECLARE @r int; EXEC @r=sp_getapplock @Resource=N'AccountingReturnPostingSchema',@LockMode='Exclusive',@LockOwner='Transaction',@LockTimeout=3000;
IF @r<0 BEGIN ROLLBACK; THROW 50001,N'تعذر تجهيز اعتماد المرتجعات.',1; END;
IF OBJECT_ID('dbo.AccountingReturnPosting','U') IS NULL CREATE TABLE dbo.AccountingReturnPosting(
ReturnID int PRIMARY KEY,InvoiceID int NOT NULL,SaleJournalID int NOT NULL REFERENCES dbo.AccountingJournal(JournalID),
JournalID int NOT NULL UNIQUE REFERENCES dbo.AccountingJournal(JournalID),SourceHash varchar(64) NOT NULL,PrefixHash varchar(64) NOT NULL,
SourceSnapshot nvarchar(max) NOT NULL,ReviewedBy nvarchar(150) NOT NULL,ReviewedAt datetime NOT NULL DEFAULT(GETDATE()));
IF OBJECT_ID('dbo.AccountingReturnReversal','U') IS NULL CREATE TABLE dbo.AccountingReturnReversal(
ReturnID int PRIMARY KEY REFERENCES dbo.AccountingReturnPosting(ReturnID),OriginalJournalID int NOT NULL UNIQUE REFERENCES dbo.AccountingJournal(JournalID),
ReversalJournalID int NOT NULL UNIQUE REFERENCES dbo.AccountingJournal(JournalID),Reason nvarchar(500) NOT NULL,
ReviewedBy nvarchar(150) NOT NULL,ReviewedAt datetime NOT NULL DEFAULT(GETDATE()));
IF OBJECT_ID('dbo.AccountingReturnCorrection','U') IS NULL CREATE TABLE dbo.AccountingReturnCorrection(
ReturnID int NOT NULL REFERENCES dbo.AccountingReturnPosting(ReturnID),InvoiceID int NOT NULL,
SaleJournalID int NOT NULL REFERENCES dbo.AccountingJournal(JournalID),RevisionNo int NOT NULL CHECK(RevisionNo>1),
JournalID int NOT NULL UNIQUE REFERENCES dbo.AccountingJournal(JournalID),
PreviousReversalJournalID int NOT NULL UNIQUE REFERENCES dbo.AccountingJournal(JournalID),
SourceHash varchar(64) NOT NULL,PrefixHash varchar(64) NOT NULL,SourceSnapshot nvarchar(max) NOT NULL,
Reason nvarchar(500) NOT NULL,ReviewedBy nvarchar(150) NOT NULL,ReviewedAt datetime NOT NULL DEFAULT(GETDATE()),PRIMARY KEY(ReturnID,RevisionNo));
IF OBJECT_ID('dbo.AccountingReturnCorrectionReversal','U') IS NULL CREATE TABLE dbo.AccountingReturnCorrectionReversal(
ReturnID int NOT NULL REFERENCES dbo.AccountingReturnPosting(ReturnID),
OriginalJournalID int NOT NULL PRIMARY KEY REFERENCES dbo.AccountingJournal(JournalID),
ReversalJournalID int NOT NULL UNIQUE REFERENCES dbo.AccountingJournal(JournalID),Reason nvarchar(500) NOT NULL,
ReviewedBy nvarchar(150) NOT NULL,ReviewedAt datetime NOT NULL DEFAULT(GETDATE()));
COMMIT;")
    End Sub


    ''' <summary>
    ''' Hashes the snapshot of this return together with every lower-numbered return, so a change to
    ''' an earlier return also changes the result; with id 7, rows for returns 3, 7 and 9 keep 3 and
    ''' 7. Every input row needs a non-null ReturnID.
    ''' </summary>
    Friend Function ReturnPrefixHash(startDate As DateTime, id As Integer, headers As DataTable, details As DataTable, movements As DataTable) As String
        Dim versions As New List(Of DataTable)
        For Each source In {headers, details, movements}
            ' Clone copies only the columns, so each filtered copy starts empty and the caller's
            ' tables are left as they were.
            Dim copy = source.Clone()
            For Each row As DataRow In source.Rows
                If CInt(row("ReturnID")) <= id Then copy.ImportRow(row)
            Next
            versions.Add(copy)
        Next
        Return SalesSnapshotHash(SalesSnapshot(startDate, versions.ToArray()))
    End Function


    ' بناء قيد ميزان المراجعة التلقائي للمرتجع من التوزيع السطري دون تحميل ذاكرة التخزين المؤقت.
    Friend Function BuildReturnJournal(header As DataRow, basis As DataSet, allocation As DataTable) As DataTable
        ' Nothing is built unless there is at least one allocation row and every row has the
        ' matched status, so a partly matched allocation never reaches the journal.
        If allocation.Rows.Count = 0 OrElse allocation.Select("[الحالة]<>'مطابق'").Length > 0 Then _
            Throw New ApplicationException("توزيع المرتجع لا يطابق الصافي المحفوظ؛ راجع الفروق قبل اعتماد القيد.")
        Dim accounts As New DataTable()
        accounts.Columns.Add("الحساب", GetType(Integer))
        accounts.Columns.Add("البيان")
        accounts.Columns.Add("مدين", GetType(Decimal))
        accounts.Columns.Add("دائن", GetType(Decimal))
        ' Resolves a role key through the Maps table saved with the approved sale; a line with
        ' both sides zero is dropped before the lookup, so a missing mapping fails only for an
        ' amount that is actually posted, and zero or several matches are rejected.
        Dim addAccount = Sub(key As String, label As String, debit As Decimal, credit As Decimal)
                             If debit = 0D AndAlso credit = 0D Then Return
                             Dim found = basis.Tables("Maps").Select("RoleKey='" & key & "'")
                             If found.Length <> 1 Then Throw New ApplicationException("حساب " & label & " غير محفوظ مع البيع المعتمد.")
                             accounts.Rows.Add(CInt(found(0)("AccountID")), label, debit, credit)
                         End Sub

        ' Totals are summed across all allocation rows, and the net must equal the header
        ' GrandTotal exactly before any line is added.
        Dim grossSales As Decimal = CDec(allocation.Compute("SUM([مبيعات قبل الخصم])", ""))
        Dim discount As Decimal = CDec(allocation.Compute("SUM([خصم مردود])", ""))
        Dim tax As Decimal = CDec(allocation.Compute("SUM([ضريبة مردودة])", ""))
        Dim cogs As Decimal = CDec(allocation.Compute("SUM([تكلفة مستردة])", ""))
        Dim net As Decimal = CDec(allocation.Compute("SUM([صافي موزع])", ""))
        If net <> CDec(header("GrandTotal")) Then Throw New ApplicationException("صافي توزيع المرتجع لا يطابق رأس المرتجع.")
        ' Reverses the sale by debiting gross sales and tax and crediting the discount and the
        ' refund. With gross 1000, discount 100 and tax 135, net is 1035 and both sides total
        ' 1135; the sides balance only when gross minus discount plus tax equals net, which this
        ' function does not check.
        addAccount("SALES", "رد إيراد المبيعات", grossSales, 0D)
        addAccount("DISCOUNT", "عكس الخصم الخاص بالمرتجع", 0D, discount)
        addAccount("TAX", "رد ضريبة المبيعات", tax, 0D)
        ' Credit and contract modes reduce the customer balance by the net; any other mode refunds
        ' through the header's mapped account, and a zero net adds no refund line, so no mapped
        ' account is needed then.
        Select Case CStr(header("PaymentMode")).Trim()
            Case "أجل", "تعاقد"
                addAccount("CUSTOMERS", "تخفيض حساب العميل", 0D, net)
            Case Else
                If net > 0D Then
                    If IsDBNull(header("MappedAccountID")) Then Throw New ApplicationException("حساب رد المبلغ غير مربوط.")
                    accounts.Rows.Add(CInt(header("MappedAccountID")), "رد المبلغ من الحساب المالي الفعلي", 0D, net)
                End If
        End Select
        ' Cost moves from cost of sales back to inventory in equal amounts, so these two lines
        ' never unbalance the entry and both drop out when cost is zero.
        addAccount("INVENTORY", "رد تكلفة الأصناف للمخزون", cogs, 0D)
        addAccount("COGS", "تخفيض تكلفة المبيعات", 0D, cogs)
        Return accounts
    End Function

    ' حفظ المرتجع والتسويات الإدارية أو قيد عكسه في نفس المعاملة مع سلسلة التدقيق.
    Friend Function SaveReviewedReturn(cmd As SqlClient.SqlCommand, header As DataRow, preview As DataTable, saleJournalId As Integer, snapshot As String, prefixHash As String, expectedHash As String, reviewer As String, Optional previousReversalId As Integer = 0, Optional correctionDate As Nullable(Of DateTime) = Nothing, Optional correctionReason As String = Nothing) As Integer
        Dim entryDate = CDate(header("Date"))
        If correctionDate.HasValue Then entryDate = correctionDate.Value.Date
        ' Reads the newest version of this return with its reversal and that reversal's entry
        ' date, if any; an empty result means the return was never posted.
        Const selectSql = "SELECT TOP(1) p.JournalID,p.SourceHash,p.RevisionNo,r.ReversalJournalID,j.EntryDate AS ReversalDate FROM " & ReturnVersionsSql & " p LEFT JOIN " & ReturnReversalsSql & " r ON r.OriginalJournalID=p.JournalID LEFT JOIN dbo.AccountingJournal j ON j.JournalID=r.ReversalJournalID WHERE p.ReturnID=@id ORDER BY p.RevisionNo DESC"
        Dim actualHash = SalesSnapshotHash(snapshot)
        ' The snapshot is rehashed and compared ordinally with the hash shown at preview, so a
        ' missing expected hash or any change since review stops the save.
        If String.IsNullOrWhiteSpace(expectedHash) OrElse Not String.Equals(actualHash, expectedHash, StringComparison.Ordinal) Then _
            Throw New ApplicationException("تغيرت بيانات المرتجع أو الربط بعد المعاينة؛ أعد المعاينة والمراجعة أولًا.")
        Dim currentRows As New DataTable(), nextRevision = 1
        cmd.CommandText = selectSql
        Using adapter As New SqlClient.SqlDataAdapter(cmd)
            adapter.Fill(currentRows)
        End Using

        ' تصحيح الإداري بإنشاء إصدار جديد من مفتاح الحالة الحالية فقط بعد عكس آخر قيد معتمد.
        If previousReversalId > 0 Then
            If currentRows.Rows.Count <> 1 Then Throw New ApplicationException("لا يوجد قيد سابق لتصحيحه.")
            cmd.Parameters.AddWithValue("@previousReversal", previousReversalId)
            ' Looks for a correction already seeded by this reversal journal.
            cmd.CommandText = "SELECT c.JournalID,c.SourceHash,j.EntryDate,c.Reason FROM dbo.AccountingReturnCorrection c JOIN dbo.AccountingJournal j ON j.JournalID=c.JournalID WHERE c.ReturnID=@id AND c.PreviousReversalJournalID=@previousReversal"
            Using reader = cmd.ExecuteReader()
                If reader.Read() Then
                    ' The same hash, date and reason mean this correction was already saved. Its
                    ' journal is returned only while it is still the newest, unreversed version;
                    ' otherwise the displayed cycle is out of date.
                    If CStr(reader("SourceHash")) = actualHash AndAlso CDate(reader("EntryDate")).Date = correctionDate.Value.Date AndAlso CStr(reader("Reason")) = correctionReason.Trim() Then
                        If CInt(currentRows.Rows(0)("JournalID")) <> CInt(reader("JournalID")) OrElse Not IsDBNull(currentRows.Rows(0)("ReversalJournalID")) Then _
                            Throw New ApplicationException("دورة التصحيح المعروضة قديمة؛ أعد المعاينة.")
                        Return CInt(reader("JournalID"))
                    End If
                    ' A different correction has already consumed this reversal.
                    Throw New ApplicationException("تم استخدام قيد العكس في تصحيح سابق؛ أعد عرض الحالة الحالية.")
                End If
            End Using
            Dim currentHeader = currentRows.Rows(0)
            ' The reversal being corrected must be exactly the one recorded against the newest
            ' version.
            If IsDBNull(currentHeader("ReversalJournalID")) OrElse CInt(currentHeader("ReversalJournalID")) <> previousReversalId Then _
                Throw New ApplicationException("يجب عكس آخر قيد معتمد أولًا؛ أعد المعاينة.")
            ' The correction must fall on or after both the reversal date and the return date; a
            ' reversal dated the 10th rejects a correction dated the 9th.
            If correctionDate.Value.Date < CDate(currentHeader("ReversalDate")).Date OrElse correctionDate.Value.Date < CDate(header("Date")).Date Then _
                Throw New ApplicationException("تاريخ التصحيح لا يسبق تاريخ العكس أو تاريخ المرتجع.")
            entryDate = correctionDate.Value.Date
            nextRevision = CInt(currentHeader("RevisionNo")) + 1
        Else
            ' Without a correction, an unreversed version with the same hash makes the call
            ' idempotent and returns its journal; a reversed or changed return must go through the
            ' correction path instead.
            If currentRows.Rows.Count > 0 Then
                Dim current = currentRows.Rows(0)
                If Not IsDBNull(current("ReversalJournalID")) Then Throw New ApplicationException("القيد الحالي معكوس؛ استخدم اعتماد القيد المصحح بعد المعاينة.")
                If CStr(current("SourceHash")) <> actualHash Then Throw New ApplicationException("المرتجع تغيرت بعد اعتماد قيدها؛ اعكس القيد السابق وراجع التصحيح.")
                Return CInt(current("JournalID"))
            End If
        End If

        ' لا يسمح بعكس أقدم قبل معالجة أي مرتجع لاحق على نفس الفاتورة.
        If nextRevision > 1 Then
            ' Counts later returns on the same invoice whose newest version has no reversal; any
            ' such return blocks the correction.
            cmd.CommandText = "SELECT COUNT(*) FROM " & ReturnLatestSql & " p WHERE p.InvoiceID=@sale AND p.ReturnID>@id AND NOT EXISTS(SELECT 1 FROM " & ReturnReversalsSql & " r WHERE r.OriginalJournalID=p.JournalID)"
            If CInt(cmd.ExecuteScalar()) > 0 Then Throw New ApplicationException("اعكس المرتجعات اللاحقة أولًا قبل تصحيح مرتجع أقدم.")
            ' MAX over no rows yields DBNull, which skips the date check when no later return has
            ' been reversed.
            cmd.CommandText = "SELECT MAX(j.EntryDate) FROM " & ReturnReversalsSql & " r JOIN " & ReturnVersionsSql & " p ON p.JournalID=r.OriginalJournalID JOIN dbo.AccountingJournal j ON j.JournalID=r.ReversalJournalID WHERE p.InvoiceID=@sale AND p.ReturnID>@id"
            Dim latestReversal = cmd.ExecuteScalar()
            If Not IsDBNull(latestReversal) AndAlso entryDate.Date < CDate(latestReversal).Date Then _
                Throw New ApplicationException("تاريخ التصحيح لا يسبق عكس المرتجعات اللاحقة.")
        End If

        Dim lines As New List(Of AccountingJournalLine)
        For Each row As DataRow In preview.Rows
            lines.Add(New AccountingJournalLine With {.AccountID = CInt(row("الحساب")), .Debit = CDec(row("مدين")), .Credit = CDec(row("دائن")), .Description = CStr(row("البيان"))})
        Next
        ' The previewed rows are posted as they are, after validation, rather than being rebuilt
        ' here.
        AccountingJournalHelper.ValidateJournal("مرتجع بيع معتمد", lines)
        ' One @account parameter serves every account check and, later, every line insert.
        cmd.Parameters.Add("@account", SqlDbType.Int)
        For Each line In lines
            cmd.Parameters("@account").Value = line.AccountID
            cmd.CommandText = "SELECT COUNT(*) FROM dbo.AccountingAccount WHERE AccountID=@account AND IsActive=1 AND IsGroup=0"
            ' Each account must exist exactly once as an active, non-group account.
            If CInt(cmd.ExecuteScalar()) <> 1 Then Throw New ApplicationException("أحد حسابات المرتجع غير نشط أو غير صالح.")
        Next
        cmd.Parameters.AddWithValue("@date", entryDate)
        ' Revision 1 gets the approved-return wording, and later revisions name their number;
        ' @description is then overwritten with each line's text below.
        cmd.Parameters.AddWithValue("@description", $"{If(nextRevision = 1, "مرتجع بيع معتمد", "تصحيح مرتجع إصدار " & nextRevision.ToString())} — معرف {Convert.ToString(header("SR_ID"))}")
        cmd.Parameters.AddWithValue("@reviewer", reviewer)
        cmd.CommandText = "INSERT dbo.AccountingJournal(EntryDate,Description,CreatedBy) VALUES(@date,@description,@reviewer); " & AccountingJournalHelper.JournalAuditSql()
        ' The first value returned by the batch is taken as the new journal ID.
        Dim journalId = CInt(cmd.ExecuteScalar())
        cmd.Parameters.AddWithValue("@journal", journalId)
        Dim pDebit = cmd.Parameters.Add("@debit", SqlDbType.Decimal) : pDebit.Precision = 18 : pDebit.Scale = 2
        Dim pCredit = cmd.Parameters.Add("@credit", SqlDbType.Decimal) : pCredit.Precision = 18 : pCredit.Scale = 2
        For Each line In lines
            cmd.Parameters("@account").Value = line.AccountID
            cmd.Parameters("@description").Value = line.Description
            pDebit.Value = line.Debit : pCredit.Value = line.Credit
            cmd.CommandText = "INSERT dbo.AccountingJournalLine(JournalID,AccountID,Debit,Credit,Description) VALUES(@journal,@account,@debit,@credit,@description)"
            cmd.ExecuteNonQuery()
        Next
        cmd.Parameters.AddWithValue("@saleJournal", saleJournalId)
        cmd.Parameters.AddWithValue("@hash", actualHash)
        cmd.Parameters.AddWithValue("@prefix", prefixHash)
        cmd.Parameters.Add("@snapshot", SqlDbType.NVarChar, -1).Value = snapshot
        ' Revision 1 is stored in the posting table. For a correction, the command text is
        ' replaced so that the single insert goes to the correction table instead, linked to the
        ' reversal it follows.
        cmd.CommandText = "INSERT dbo.AccountingReturnPosting(ReturnID,InvoiceID,SaleJournalID,JournalID,SourceHash,PrefixHash,SourceSnapshot,ReviewedBy) VALUES(@id,@sale,@saleJournal,@journal,@hash,@prefix,@snapshot,@reviewer)"
        If nextRevision > 1 Then
            cmd.Parameters.AddWithValue("@revision", nextRevision)
            cmd.Parameters.AddWithValue("@reason", correctionReason.Trim())
            cmd.CommandText = "INSERT dbo.AccountingReturnCorrection(ReturnID,InvoiceID,SaleJournalID,RevisionNo,JournalID,PreviousReversalJournalID,SourceHash,PrefixHash,SourceSnapshot,Reason,ReviewedBy) VALUES(@id,@sale,@saleJournal,@revision,@journal,@previousReversal,@hash,@prefix,@snapshot,@reason,@reviewer)"
        End If
        cmd.ExecuteNonQuery()
        Return journalId
    End Function

End Module
