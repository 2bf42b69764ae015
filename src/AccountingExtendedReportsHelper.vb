' Builds read-only accounting reports and a status notice from the journal and automation tables,
' using the caller's connection and transaction. ReadAutomationReportNotice counts failed
' automation attempts and source documents not yet examined since the cutover date.
' LoadExtendedAccountingReport picks one SQL query per report kind and runs it over a half-open
' date range. It fills the caller's result object with a title, the rows, appended notice text and
' a summary line.
Imports System.Data.SqlClient

Public Module AccountingExtendedReportsHelper
    ''' <summary>
    ''' Returns an empty string when the attempt table does not exist, so callers can append the
    ''' result without checking. Otherwise the text carries two counts: attempts in ERROR state, and
    ''' source documents that have no attempt row yet.
    ''' </summary>
    Friend Function ReadAutomationReportNotice(cn As SqlConnection, tx As SqlTransaction) As String
        Using c As New SqlCommand("SELECT OBJECT_ID('dbo.AccountingAutoAttempt','U')", cn, tx)
            If IsDBNull(c.ExecuteScalar()) Then Return ""
            c.CommandText = "SELECT COUNT(*) FROM dbo.AccountingAutoAttempt WHERE State='ERROR'"
            Dim attempts = CInt(c.ExecuteScalar()), pending = 0
            For Each spec In AccountingOperationalPostingHelper.AccountingSources
                ' Each source spec is pipe-separated. Field 0 is the kind stored in SourceKind,
                ' field 1 the table, field 2 the ID column matched against SourceID, and field 3
                ' the date column compared with the cutover start.
                Dim p = spec.Split("|"c)
                c.CommandText = "SELECT OBJECT_ID('dbo." & p(1) & "','U')"
                ' A source whose table is absent is skipped rather than failing the whole count.
                If IsDBNull(c.ExecuteScalar()) Then Continue For
                ' For ADJUSTMENT only movement types 5 and 6 are counted, and for SHIFT only
                ' status 1 with a positive transfer amount. Every other kind counts all rows on or
                ' after the cutover.
                Dim condition = If(p(0) = "ADJUSTMENT", " AND s.MovementType IN(5,6)", If(p(0) = "SHIFT", " AND s.Status=1 AND s.TransferAmount>0", ""))
                ' The cutover row with ID=1 supplies the start date. With no such row the cross
                ' join yields nothing, so that source adds zero.
                c.CommandText = "SELECT COUNT(*) FROM dbo.[" & p(1) & "] s CROSS JOIN dbo.AccountingCutover c WHERE c.ID=1 AND s.[" & p(3) & "]>=c.StartDate" & condition & " AND NOT EXISTS(SELECT 1 FROM dbo.AccountingAutoAttempt a WHERE a.SourceKind='" & p(0) & "' AND a.SourceID=s.[" & p(2) & "])"
                pending += CInt(c.ExecuteScalar())
            Next
            Return " يحتاج معالجة: " & attempts.ToString() & "؛ لم يفحص بعد: " & pending.ToString() & ". الأرقام تشمل القيود المرحلة حتى آخر دورة معالجة."
        End Using
    End Function

    Friend Sub LoadExtendedAccountingReport(cn As SqlConnection, tx As SqlTransaction, kind As JournalReportKind, start As Date, finish As Date, result As JournalReportResult)
        Dim sql As String
        Select Case kind
            Case JournalReportKind.JournalBook
                result.Title = "دفتر اليومية"
                sql = "SELECT j.EntryDate [التاريخ],j.JournalID [القيد],a.Code [الكود],a.Name [الحساب],j.Description [البيان],l.Debit [مدين],l.Credit [دائن]," & AccountingJournalHelper.JournalUserSql(cn, tx) & " [المستخدم] FROM dbo.AccountingJournal j JOIN dbo.AccountingJournalLine l ON l.JournalID=j.JournalID JOIN dbo.AccountingAccount a ON a.AccountID=l.AccountID WHERE j.EntryDate>=@from AND j.EntryDate<@to ORDER BY j.EntryDate,j.JournalID,l.LineID"
            Case JournalReportKind.CashMovement
                result.Title = "حركة وأرصدة النقدية والبنوك"
                ' Only accounts mapped in AccountingFinanceMap appear, with debit-minus-credit
                ' balances. For example, opening 500 plus 200 received minus 50 paid gives a
                ' closing balance of 650.
                sql = "SELECT a.Code [الكود],a.Name [الحساب],SUM(CASE WHEN j.EntryDate<@from THEN l.Debit-l.Credit ELSE 0 END) [أول الفترة],SUM(CASE WHEN j.EntryDate>=@from THEN l.Debit ELSE 0 END) [مقبوضات],SUM(CASE WHEN j.EntryDate>=@from THEN l.Credit ELSE 0 END) [مدفوعات],SUM(l.Debit-l.Credit) [آخر الفترة] FROM dbo.AccountingJournalLine l JOIN dbo.AccountingJournal j ON j.JournalID=l.JournalID JOIN dbo.AccountingAccount a ON a.AccountID=l.AccountID WHERE j.EntryDate<@to AND EXISTS(SELECT 1 FROM dbo.AccountingFinanceMap m WHERE m.AccountID=a.AccountID) GROUP BY a.AccountID,a.Code,a.Name ORDER BY a.Code"
                result.Notice &= " يشمل التحويلات الداخلية؛ هذا كشف نقدية وليس قائمة تدفقات مصنفة إلى تشغيل واستثمار وتمويل."
            Case JournalReportKind.EquityChanges
                result.Title = "التغيرات في حقوق الملكية"
                ' Equity accounts (category 3) are listed with credit-minus-debit balances. One
                ' extra row totals categories 4 and 5 as unclosed results, and COALESCE keeps that
                ' row at zero rather than null when it has no lines.
                sql = "SELECT a.Code [الكود],a.Name [الحساب],SUM(CASE WHEN j.EntryDate<@from THEN l.Credit-l.Debit ELSE 0 END) [أول الفترة],SUM(CASE WHEN j.EntryDate>=@from THEN l.Credit-l.Debit ELSE 0 END) [صافي التغير],SUM(l.Credit-l.Debit) [آخر الفترة] FROM dbo.AccountingJournalLine l JOIN dbo.AccountingJournal j ON j.JournalID=l.JournalID JOIN dbo.AccountingAccount a ON a.AccountID=l.AccountID WHERE j.EntryDate<@to AND a.Category=3 GROUP BY a.AccountID,a.Code,a.Name UNION ALL SELECT '',N'نتائج متراكمة غير مقفلة',COALESCE(SUM(CASE WHEN j.EntryDate<@from THEN l.Credit-l.Debit ELSE 0 END),0),COALESCE(SUM(CASE WHEN j.EntryDate>=@from THEN l.Credit-l.Debit ELSE 0 END),0),COALESCE(SUM(l.Credit-l.Debit),0) FROM dbo.AccountingJournalLine l JOIN dbo.AccountingJournal j ON j.JournalID=l.JournalID JOIN dbo.AccountingAccount a ON a.AccountID=l.AccountID WHERE j.EntryDate<@to AND a.Category IN(4,5)"
            Case JournalReportKind.PostingStatus
                result.Title = "متابعة الترحيل المحاسبي"
                result.Notice &= " الحالة تخص آخر فحص؛ الحركات الجديدة قد تنتظر دورة الترحيل التالية."
                sql = "SELECT SourceKind [المصدر],SourceID [رقم المستند],LastAttempt [آخر فحص],CASE State WHEN 'ERROR' THEN N'يحتاج معالجة' ELSE N'تمت المطابقة' END [الحالة],Message [التفاصيل] FROM dbo.AccountingAutoAttempt ORDER BY CASE State WHEN 'ERROR' THEN 0 ELSE 1 END,LastAttempt DESC"
            Case Else
                Throw New ArgumentException("نوع التقرير غير معروف.")
        End Select
        If kind = JournalReportKind.CashMovement OrElse kind = JournalReportKind.EquityChanges Then
            ' Each Replace hits every occurrence, including both halves of the equity union. As a
            ' result, lines of journals listed in AccountingOpening always land in the opening
            ' column whatever their entry date, and they drop out of the period movement. The
            ' closing column is unaffected.
            sql = sql.Replace("JOIN dbo.AccountingAccount a", "LEFT JOIN dbo.AccountingOpening o ON o.JournalID=j.JournalID JOIN dbo.AccountingAccount a").Replace("j.EntryDate<@from THEN", "(j.EntryDate<@from OR o.JournalID IS NOT NULL) THEN").Replace("j.EntryDate>=@from THEN", "(j.EntryDate>=@from AND o.JournalID IS NULL) THEN")
        End If
        result.Rows = New DataTable
        Using c As New SqlCommand(sql, cn, tx)
            c.Parameters.AddWithValue("@from", start) : c.Parameters.AddWithValue("@to", finish)
            Using a As New SqlDataAdapter(c) : a.Fill(result.Rows) : End Using
        End Using
        result.Summary = "عدد السطور: " & result.Rows.Rows.Count.ToString()
        ' For the journal book the summary shows debit and credit totals and their difference. For
        ' example, 1,200.00 debit against 1,150.00 credit shows 50.00.
        If kind = JournalReportKind.JournalBook Then
            Dim d As Decimal = 0D, k As Decimal = 0D
            For Each row As DataRow In result.Rows.Rows
                d += CDec(row("مدين")) : k += CDec(row("دائن"))
            Next
            result.Summary = String.Format("مدين: {0:N2} | دائن: {1:N2} | الفرق: {2:N2}", d, k, d - k)
        End If
    End Sub
End Module
