' Reads a posted sales-return journal for display and posts a reversing journal for a reviewed
' return. ReadPostedReturn fills three result tables in one serializable transaction.
' ReverseReviewedReturn opens its own serializable transaction, hands the work to
' ReverseReturnInTransaction and commits only if that call succeeds. The reversal locks the
' invoice, returns an existing reversal instead of posting a second one, enforces newest-first
' order and date rules, then inserts the mirrored lines and a reversal record.
Imports System.Data.SqlClient

Public Module AccountingReturnReversalHelper
    ''' <summary>
    ''' Fills three tables in order: the current revision's header with any reversal, its lines with
    ''' original and swapped amounts, and every revision ordered by RevisionNo. An unknown return
    ''' gives empty tables, not an exception.
    ''' </summary>
    Public Function ReadPostedReturn(cs As String, returnId As Integer) As DataSet

        Dim ds As New DataSet()
        Using cn As New SqlConnection(cs)
            cn.Open()
            ' Serializable keeps the three selects consistent with each other, while the 3-second
            ' lock timeout and low deadlock priority make this read the session that gives way.
            Using tx As SqlTransaction = cn.BeginTransaction(IsolationLevel.Serializable)
                Using cmd As New SqlCommand(
                "SET LOCK_TIMEOUT 3000; SET DEADLOCK_PRIORITY LOW;
SELECT p.ReturnID,p.InvoiceID,p.JournalID,p.SaleJournalID,p.RevisionNo,j.EntryDate,p.ReviewedBy,p.ReviewedAt,r.ReversalJournalID,r.Reason
FROM " & AccountingJournalHelper.CurrentReturnJournalSql & " p JOIN dbo.AccountingJournal j ON j.JournalID=p.JournalID
LEFT JOIN " & AccountingJournalHelper.ReturnReversalUnionSql & " r ON r.OriginalJournalID=p.JournalID
WHERE p.ReturnID=@id;
SELECT a.Code AS [كود الحساب],a.Name AS [الحساب],l.Debit AS [مدين أصلي],l.Credit AS [دائن أصلي],l.Credit AS [مدين العكس],l.Debit AS [دائن العكس],l.Description AS [البيان]
FROM " & AccountingJournalHelper.CurrentReturnJournalSql & " p JOIN dbo.AccountingJournalLine l ON l.JournalID=p.JournalID JOIN dbo.AccountingAccount a ON a.AccountID=l.AccountID
WHERE p.ReturnID=@id ORDER BY l.LineID;
SELECT p.RevisionNo AS [الإصدار],p.JournalID AS [القيد],j.EntryDate AS [التاريخ]," & AccountingJournalHelper.ReviewerSql(cn, tx, "p.ReviewedBy") & " AS [المراجع],r.ReversalJournalID AS [قيد العكس],r.Reason AS [سبب العكس],c.Reason AS [سبب التصحيح]
FROM " & AccountingJournalHelper.ReturnJournalUnionSql & " p JOIN dbo.AccountingJournal j ON j.JournalID=p.JournalID
LEFT JOIN " & AccountingJournalHelper.ReturnReversalUnionSql & " r ON r.OriginalJournalID=p.JournalID
LEFT JOIN dbo.AccountingReturnCorrection c ON c.JournalID=p.JournalID
WHERE p.ReturnID=@id ORDER BY p.RevisionNo;", cn, tx)
                    cmd.Parameters.AddWithValue("@id", returnId)
                    ' Filling from a batch with three SELECT statements creates one DataTable per
                    ' statement, in batch order.
                    Using adp As New SqlDataAdapter(cmd) : adp.Fill(ds) : End Using
                End Using
                tx.Commit()
            End Using
        End Using
        Return ds
    End Function

    ''' <summary>
    ''' Returns the reversal's JournalID, which is either newly posted or the one already recorded
    ''' for this return and journal.
    ''' </summary>
    Public Function ReverseReviewedReturn(cs As String, returnId As Integer,
        expectedJournal As Integer, day As Date, reason As String,
        reviewer As String) As Integer

        If returnId <= 0 OrElse expectedJournal <= 0 Then
            Throw New ApplicationException("اعرض القيد المعتمد أولًا.")
        End If
        ' The reason's length is measured after trimming, and the trimmed text is what gets
        ' stored; the reviewer's length is measured untrimmed.
        If String.IsNullOrWhiteSpace(reason) OrElse reason.Trim().Length > 500 Then
            Throw New ApplicationException("اكتب سبب العكس حتى 500 حرف.")
        End If

        If String.IsNullOrWhiteSpace(reviewer) OrElse reviewer.Length > 150 Then
            Throw New ApplicationException("اسم المراجع غير صالح.")
        End If
        Using cn As New SqlConnection(cs)
            cn.Open()
            Using tx As SqlTransaction = cn.BeginTransaction(
                IsolationLevel.Serializable)

                Dim journal = ReverseReturnInTransaction(cn, tx, returnId,
                    expectedJournal, day, reason, reviewer)
                ' If the inner call throws, Commit is skipped and disposing the transaction rolls
                ' back every insert it made.
                tx.Commit()
                Return journal

            End Using
        End Using
    End Function

    ''' <summary>
    ''' Does all checks and writes on the caller's connection and transaction and commits nothing,
    ''' so the caller decides between commit and rollback.
    ''' </summary>
    Friend Function ReverseReturnInTransaction(cn As SqlConnection,
        tx As SqlTransaction, returnId As Integer, expectedJournal As Integer,
        day As Date, reason As String, reviewer As String) As Integer

        If returnId <= 0 OrElse expectedJournal <= 0 Then
            Throw New ApplicationException("اعرض القيد المعتمد أولًا.")
        End If
        If String.IsNullOrWhiteSpace(reason) OrElse reason.Trim().Length > 500 Then
            Throw New ApplicationException("اكتب سبب العكس حتى 500 حرف.")
        End If

        If String.IsNullOrWhiteSpace(reviewer) OrElse reviewer.Length > 150 Then
            Throw New ApplicationException("اسم المراجع غير صالح.")
        End If

        ' Matches the journal against all revisions of the return, so a stale screen is detected,
        ' and yields the invoice the return belongs to.
        Using cmd As New SqlCommand(
                    "SET LOCK_TIMEOUT 3000; " &
                    "SET DEADLOCK_PRIORITY LOW; " &
                    "SELECT InvoiceID FROM " &
                    AccountingJournalHelper.ReturnJournalUnionSql &
                    " p WHERE ReturnID=@id AND JournalID=@original", cn, tx)

            cmd.Parameters.AddWithValue("@id", returnId)
            cmd.Parameters.AddWithValue("@original", expectedJournal)
            Dim sale = cmd.ExecuteScalar()
            If sale Is Nothing Then
                Throw New ApplicationException(
                             "القيد المعروض لا يطابق المرتجع؛ أعد تحميله.")
            End If

            ' One command is reused for every step, so parameters accumulate and later statements
            ' can use @id, @original and @sale. For invoice 42 the lock name is
            ' "AccountingSale:42", so returns of one invoice run one at a time while other
            ' invoices proceed.
            cmd.Parameters.AddWithValue("@sale", CInt(sale))
            cmd.Parameters.AddWithValue("@lock",
                                        "AccountingSale:" &
                                        Convert.ToString(sale))
            ' A transaction-owned lock is held until commit or rollback. A negative result, such
            ' as a timeout, is raised as error 50001.
            cmd.CommandText =
            "DECLARE @r int; EXEC @r=sp_getapplock " &
            "@Resource=@lock,@LockMode='Exclusive'," &
            "@LockOwner='Transaction',@LockTimeout=3000; " &
            "IF @r<0 THROW 50001,N'الفاتورة قيد المعالجة " &
            "في جلسة أخرى.',1;"
            cmd.ExecuteNonQuery()

            ' This check runs after the lock is taken, so a concurrent second call sees the first
            ' call's reversal and returns its journal id.
            cmd.CommandText =
                "SELECT ReversalJournalID FROM " &
                AccountingJournalHelper.ReturnReversalUnionSql &
                " r WHERE ReturnID=@id AND OriginalJournalID=@original"
            Dim existing = cmd.ExecuteScalar()
            If existing IsNot Nothing Then Return CInt(existing)

            ' Only the current revision may be reversed. A superseded revision that has no
            ' reversal is rejected here.
            cmd.CommandText =
            "SELECT RevisionNo FROM " &
            AccountingJournalHelper.CurrentReturnJournalSql &
            " p WHERE ReturnID=@id AND JournalID=@original"

            Dim returnRevision = cmd.ExecuteScalar()
            If returnRevision Is Nothing Then
                Throw New ApplicationException(
                    "أعد عرض آخر إصدار من قيد المرتجع.")
            End If

            ' Counts later returns on the same invoice that are not yet reversed. With returns 10
            ' and 12, reversing 10 fails until 12 is reversed.
            cmd.CommandText =
                "SELECT COUNT(*) FROM " &
                AccountingJournalHelper.CurrentReturnJournalSql &
                " p WHERE InvoiceID=@sale AND ReturnID>@id AND NOT EXISTS" &
                "(SELECT 1 FROM " &
                AccountingJournalHelper.ReturnReversalUnionSql &
                " r WHERE r.OriginalJournalID=p.JournalID)"

            Dim laterReturns = CInt(cmd.ExecuteScalar())
            If laterReturns > 0 Then
                Throw New ApplicationException(
                             "يوجد مرتجع لاحق معتمد لنفس الفاتورة؛ " &
                             "اعكس المرتجعات من الأحدث إلى الأقدم " &
                             "للحفاظ على ترتيب التوزيع.")
            End If

            cmd.CommandText = "SELECT EntryDate FROM dbo.AccountingJournal " &
                "WHERE JournalID=@original"
            ' Only the date part is compared, so a reversal on the same day as the original is
            ' allowed.
            Dim originalDate = CDate(cmd.ExecuteScalar()).Date

            If day.Date < originalDate Then
                Throw New ApplicationException(
                             "تاريخ العكس لا يسبق تاريخ قيد المرتجع.")
            End If

            cmd.CommandText = "SELECT StartDate FROM dbo.AccountingCutover " &
                "WHERE ID=1"
            ' A missing cutover row is treated like a date before the period start, so the
            ' reversal is refused.
            Dim cutover = cmd.ExecuteScalar()
            If cutover Is Nothing OrElse day.Date < CDate(cutover).Date Then
                Throw New ApplicationException(
                             "تاريخ العكس خارج فترة المحاسبة.")
            End If

            ' Finds the latest reversal date among later returns of the same invoice. MAX yields
            ' DBNull when there is none, which is why IsDBNull is checked rather than Nothing. If
            ' return 12 was reversed on day 15, reversing 10 needs day 15 or later.
            cmd.CommandText =
                "SELECT MAX(j.EntryDate) FROM " &
                AccountingJournalHelper.ReturnReversalUnionSql & " r " &
                "JOIN " & AccountingJournalHelper.ReturnJournalUnionSql &
                " p ON p.JournalID=r.OriginalJournalID " &
                "JOIN dbo.AccountingJournal j " &
                "ON j.JournalID=r.ReversalJournalID " &
                "WHERE p.InvoiceID=@sale AND p.ReturnID>@id"
            Dim laterReversal = cmd.ExecuteScalar()
            If Not IsDBNull(laterReversal) AndAlso
               day.Date < CDate(laterReversal).Date Then
                Throw New ApplicationException(
                             "تاريخ العكس لا يسبق عكس المرتجعات اللاحقة.")
            End If

            cmd.CommandText =
                "SELECT AccountID,Debit,Credit,Description FROM " &
                "dbo.AccountingJournalLine WHERE JournalID=@original " &
                "ORDER BY LineID"

            ' Debit and credit are swapped while reading, so a debit of 100 on the original
            ' becomes a credit of 100 on the reversal.
            Dim lines As New List(Of AccountingJournalLine)()
            Using reader = cmd.ExecuteReader()

                While reader.Read()
                    lines.Add(New AccountingJournalLine With {
                        .AccountID = CInt(reader("AccountID")),
                        .Debit = CDec(reader("Credit")),
                        .Credit = CDec(reader("Debit")),
                        .Description = Convert.ToString(reader("Description"))})
                End While
            End Using

            ' Validation runs on the swapped lines before anything is inserted.
            AccountingJournalHelper.ValidateJournal("عكس مرتجع بيع", lines)
            ' @description holds the header text here and is overwritten with each line's own
            ' description inside the loop.
            cmd.Parameters.AddWithValue("@date", day.Date)
            cmd.Parameters.AddWithValue("@description",
                                        "عكس قيد مرتجع " & returnId.ToString() &
                                        " — القيد الأصلي " & expectedJournal.ToString())
            cmd.Parameters.AddWithValue("@reviewer", reviewer)
            cmd.CommandText =
                "INSERT dbo.AccountingJournal(EntryDate,Description,CreatedBy) " &
                "VALUES(@date,@description,@reviewer); " &
                AccountingJournalHelper.JournalAuditSql()
            ' The scalar returned by the insert batch, which ends with the audit SQL, is taken as
            ' the new journal's id and links its lines and the reversal record.
            Dim journalId = CInt(cmd.ExecuteScalar())

            cmd.Parameters.AddWithValue("@journal", journalId)
            cmd.Parameters.Add("@account", SqlDbType.Int)
            ' The decimal(18,2) parameters are created once and given new values for each line.
            Dim debit = cmd.Parameters.Add("@debit", SqlDbType.Decimal)
            debit.Precision = 18 : debit.Scale = 2
            Dim credit = cmd.Parameters.Add("@credit", SqlDbType.Decimal)
            credit.Precision = 18 : credit.Scale = 2
            For Each line In lines
                cmd.Parameters("@account").Value = line.AccountID
                cmd.Parameters("@description").Value = line.Description
                debit.Value = line.Debit
                credit.Value = line.Credit
                cmd.CommandText =
                    "INSERT dbo.AccountingJournalLine(JournalID,AccountID,Debit,Credit,Description) " &
                    "VALUES(@journal,@account,@debit,@credit,@description)"
                cmd.ExecuteNonQuery()
            Next

            cmd.Parameters.AddWithValue("@reason", reason.Trim())
            ' Revision 1 is recorded in AccountingReturnReversal and later revisions in
            ' AccountingReturnCorrectionReversal. The earlier reversal lookups read
            ' ReturnReversalUnionSql, so the existing-reversal check covers both tables.
            cmd.CommandText =
                "INSERT dbo." &
                If(CInt(returnRevision) = 1,
                   "AccountingReturnReversal",
                   "AccountingReturnCorrectionReversal") &
                    "(ReturnID,OriginalJournalID,ReversalJournalID," &
                    "Reason,ReviewedBy) " &
                    "VALUES(@id,@original,@journal,@reason,@reviewer)"
            cmd.ExecuteNonQuery()
            Return journalId
        End Using
    End Function

End Module
