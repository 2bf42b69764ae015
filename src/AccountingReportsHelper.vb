' Builds accounting reports from posted journal lines in SQL Server and writes a finished report
' to an Excel sheet. ReadJournalReport checks the period and opens one connection with a
' RepeatableRead transaction. It collects notice text, then sends the work to the extended helper,
' to LoadLedger, or to ReadBalances, which feeds BuildTrial, BuildIncome or BuildPosition. Every
' loader fills the same JournalReportResult: Title, Rows (a DataTable from NewTable) and Summary,
' and it appends to Notice. Date ranges passed down are half-open, from the start date up to the
' day after dateTo, exclusive. ExportJournalReport takes a filled result and lays out four header
' rows, with the table starting at row 6.
Imports System.Data.SqlClient
Imports ClosedXML.Excel

Public Module AccountingReportsHelper
    ''' <summary>
    ''' Returns a fully populated result or throws; accountId is only read for the general ledger
    ''' kind, where it must be positive.
    ''' </summary>
    Public Function ReadJournalReport(
            ByVal db As String, ByVal kind As JournalReportKind,
            ByVal dateFrom As Date, ByVal dateTo As Date, Optional ByVal accountId As Integer = 0) As JournalReportResult
        ' Rejecting a dateTo on the last representable day also keeps the later dateTo.AddDays(1)
        ' from overflowing; the balance sheet ignores dateFrom, so only it may have dateFrom after
        ' dateTo.
        If dateTo.Date = Date.MaxValue.Date OrElse (kind <> JournalReportKind.BalanceSheet AndAlso dateFrom.Date > dateTo.Date) Then
            Throw New ArgumentException("حدد فترة صحيحة للتقرير.")
        End If
        Dim result As JournalReportResult = New JournalReportResult With {.Period = If(kind = JournalReportKind.BalanceSheet, "في " + dateTo.ToString("yyyy/MM/dd"), "من " + dateFrom.ToString("yyyy/MM/dd") + " إلى " + dateTo.ToString("yyyy/MM/dd"))}
        Using cn As New SqlConnection(db)
            cn.Open()
            ' RepeatableRead keeps rows already read by the notice and report queries from
            ' changing under later queries in the same transaction.
            Using tx = cn.BeginTransaction(IsolationLevel.RepeatableRead)
                ' OBJECT_ID yields NULL, which ExecuteScalar returns as DBNull, when the journal
                ' line table does not exist yet; the report stops there and asks the user to run
                ' the accounting setup screen first.
                Using cmd As New SqlCommand("SELECT OBJECT_ID('dbo.AccountingJournalLine','U')", cn, tx)
                    If IsDBNull(cmd.ExecuteScalar()) Then Throw New ApplicationException("افتح شاشة شجرة الحسابات والقيود اليومية لتجهيز المحاسبة أولاً.")
                    ' ExecuteScalar returns Nothing when there is no row with ID=1, and only that
                    ' case falls through to the automation fallback.
                    cmd.CommandText = "SELECT StartDate FROM dbo.AccountingOpening WHERE ID=1" : Dim openingDate = cmd.ExecuteScalar()
                    If openingDate Is Nothing Then
                        ' The IF returns NULL when the automation table is absent, and the date is
                        ' used only when ZeroOpening=1; the DBNull check on the next line filters
                        ' both out.
                        cmd.CommandText = "IF OBJECT_ID('dbo.AccountingAutomation','U') IS NULL SELECT NULL ELSE SELECT StartDate FROM dbo.AccountingAutomation WHERE ID=1 AND ZeroOpening=1" : Dim zeroAutomationDate = cmd.ExecuteScalar()
                        If zeroAutomationDate IsNot Nothing AndAlso Not IsDBNull(zeroAutomationDate) Then openingDate = zeroAutomationDate
                    End If
                    result.Notice = If(openingDate Is Nothing, "لا يوجد افتتاحي معتمد. ", "الافتتاحي المعتمد: " + CDate(openingDate).ToString("yyyy/MM/dd") + ". ")
                    If openingDate IsNot Nothing AndAlso dateTo.Date < CDate(openingDate).Date Then result.Notice += "الفترة تسبق تاريخ الافتتاحي. "
                    ' Counts provisional opening rows that have no ReviewedAt. Any such row puts
                    ' the "not final" warning at the front of the notice rather than the end.
                    cmd.CommandText = "IF OBJECT_ID('dbo.AccountingProvisionalOpening','U') IS NULL SELECT 0 ELSE SELECT COUNT(*) FROM dbo.AccountingProvisionalOpening WHERE ReviewedAt IS NULL"
                    If CInt(cmd.ExecuteScalar()) > 0 Then result.Notice = "افتتاحي مؤقت — تحت مراجعة المحاسب؛ الأرصدة والتقارير غير نهائية. " + result.Notice
                End Using
                result.Notice += "المصدر: القيود المحاسبية المسجلة فقط؛ الدفاتر القديمة والفواتير غير المرحلة غير مشمولة. راجع حالة الترحيل قبل اعتماد النتائج."
                result.Notice += AccountingExtendedReportsHelper.ReadAutomationReportNotice(cn, tx)
                ' Relies on enum order: every kind numerically at or above SegmentProfitability
                ' goes to the extended helper, so reordering the enum changes the routing.
                If kind >= JournalReportKind.SegmentProfitability Then
                    AccountingExtendedReportsHelper.LoadExtendedAccountingReport(cn, tx, kind, dateFrom.Date, dateTo.Date.AddDays(1), result)
                ElseIf kind = JournalReportKind.GeneralLedger Then
                    ' Passing dateTo + 1 day as the exclusive bound includes entries at any time
                    ' on dateTo itself.
                    LoadLedger(cn, tx, accountId, dateFrom.Date, dateTo.Date.AddDays(1), result)
                Else
                    Dim balances = ReadBalances(cn, tx, dateFrom.Date, dateTo.Date.AddDays(1))
                    Select Case kind
                        Case JournalReportKind.TrialBalance : BuildTrial(balances, result)
                        Case JournalReportKind.IncomeStatement : BuildIncome(balances, result)
                        Case JournalReportKind.BalanceSheet : BuildPosition(balances, result)
                        ' Reached by any kind below SegmentProfitability other than the three
                        ' balance reports and the ledger.
                        Case Else : Throw New ArgumentException("نوع التقرير غير صحيح.")
                    End Select
                End If
                ' If anything earlier throws, the transaction is disposed uncommitted; it only
                ' reads, so nothing is lost.
                tx.Commit()
            End Using
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Sums per account in four ways. OpeningNet covers lines dated before start plus every line of
    ''' a journal listed in AccountingOpening, whatever its date. The period columns exclude those
    ''' journals, and ClosingNet covers everything before finish. For example, an opening journal
    ''' inside the period debiting 1000, then a 300 credit, gives OpeningNet 1000, PeriodCredit 300
    ''' and ClosingNet 700. Only accounts with at least one line before finish appear.
    ''' </summary>
    Private Function ReadBalances(ByVal cn As SqlConnection, ByVal tx As SqlTransaction, ByVal start As Date, ByVal finish As Date) As DataTable
        Dim sql = "SELECT a.AccountID,a.Code,a.Name,a.Category,
SUM(CASE WHEN j.EntryDate<@from OR o.JournalID IS NOT NULL THEN l.Debit-l.Credit ELSE 0 END) OpeningNet,
SUM(CASE WHEN j.EntryDate>=@from AND o.JournalID IS NULL THEN l.Debit ELSE 0 END) PeriodDebit,
SUM(CASE WHEN j.EntryDate>=@from AND o.JournalID IS NULL THEN l.Credit ELSE 0 END) PeriodCredit,
SUM(l.Debit-l.Credit) ClosingNet
FROM dbo.AccountingJournalLine l JOIN dbo.AccountingJournal j ON j.JournalID=l.JournalID
JOIN dbo.AccountingAccount a ON a.AccountID=l.AccountID
LEFT JOIN dbo.AccountingOpening o ON o.JournalID=j.JournalID
WHERE j.EntryDate<@to GROUP BY a.AccountID,a.Code,a.Name,a.Category ORDER BY a.Code,a.AccountID"
        Return Query(cn, tx, sql, New SqlParameter("@from", start), New SqlParameter("@to", finish))
    End Function

    ''' <summary>
    ''' Runs parameterised SQL on the caller's connection and transaction with a 120-second timeout
    ''' and returns the filled table.
    ''' </summary>
    Private Function Query(ByVal cn As SqlConnection, ByVal tx As SqlTransaction, ByVal sql As String, ParamArray parameters() As SqlParameter) As DataTable
        Dim table As New DataTable()
        Using cmd As New SqlCommand(sql, cn, tx) : cmd.CommandTimeout = 120 : cmd.Parameters.AddRange(parameters)
            Using adapter As New SqlDataAdapter(cmd) : adapter.Fill(table) : End Using
        End Using
        Return table
    End Function

    ''' <summary>
    ''' Columns from index numericStart onward are Decimal and the earlier ones are String; for
    ''' example, eight names with numericStart 2 give two text and six decimal columns.
    ''' </summary>
    Private Function NewTable(ByVal names() As String, ByVal numericStart As Integer) As DataTable
        Dim t As New DataTable()
        For i = 0 To names.Length - 1 : t.Columns.Add(names(i), If(i >= numericStart, GetType(Decimal), GetType(String))) : Next
        Return t
    End Function

    ''' <summary>
    ''' Splits each signed net into debit and credit columns: a positive net goes to debit and a
    ''' negative one to credit, so OpeningNet -250 becomes 0 debit and 250 credit.
    ''' </summary>
    Private Sub BuildTrial(ByVal source As DataTable, ByVal result As JournalReportResult)
        result.Title = "ميزان مراجعة شجرة الحسابات" : result.Rows = NewTable({"كود الحساب", "الحساب", "افتتاحي مدين", "افتتاحي دائن", "حركة مدين", "حركة دائن", "ختامي مدين", "ختامي دائن"}, 2)
        ' Six running totals, parallel to the six numeric values of each row.
        Dim totals(5) As Decimal
        For Each r As DataRow In source.Rows
            Dim openingNet = CDec(r("OpeningNet")), closingNet = CDec(r("ClosingNet"))
            Dim values = {Math.Max(openingNet, 0D), Math.Max(-openingNet, 0D), CDec(r("PeriodDebit")), CDec(r("PeriodCredit")), Math.Max(closingNet, 0D), Math.Max(-closingNet, 0D)}
            result.Rows.Rows.Add(r("Code"), r("Name"), values(0), values(1), values(2), values(3), values(4), values(5))
            For i = 0 To 5 : totals(i) += values(i) : Next
        Next
        result.Rows.Rows.Add("", "الإجمالي", totals(0), totals(1), totals(2), totals(3), totals(4), totals(5))
        ' Each difference should be zero when every journal balances; a non-zero figure points to
        ' unbalanced lines in that slice.
        result.Summary = $"فرق الافتتاحي: {totals(0) - totals(1):N2} | فرق الحركة: {totals(2) - totals(3):N2} | فرق الختامي: {totals(4) - totals(5):N2}"
    End Sub

    ''' <summary>
    ''' Uses period movement only, so opening journals never reach the result. Category 4 is treated
    ''' as revenue (credit minus debit) and category 5 as expense (debit minus credit).
    ''' </summary>
    Private Sub BuildIncome(ByVal source As DataTable, ByVal result As JournalReportResult)
        result.Title = "قائمة الدخل من القيود" : result.Rows = NewTable({"القسم", "كود الحساب", "الحساب", "القيمة"}, 3) : Dim revenue As Decimal = 0D, expense As Decimal = 0D
        For Each r As DataRow In source.Rows
            Dim category = CInt(r("Category"))
            If category <> 4 AndAlso category <> 5 Then Continue For
            Dim value = If(category = 4, CDec(r("PeriodCredit")) - CDec(r("PeriodDebit")), CDec(r("PeriodDebit")) - CDec(r("PeriodCredit")))
            ' Accounts with zero movement are left out, while negative values are kept as they
            ' are.
            If value = 0 Then Continue For
            result.Rows.Rows.Add(If(category = 4, "الإيرادات", "المصروفات"), r("Code"), r("Name"), value)
            If category = 4 Then revenue += value Else expense += value
        Next
        result.Rows.Rows.Add("إجمالي", "", "الإيرادات", revenue) : result.Rows.Rows.Add("إجمالي", "", "المصروفات", expense) : result.Rows.Rows.Add("نتيجة الفترة", "", "صافي الربح / (الخسارة)", revenue - expense)
        result.Summary = $"الإيرادات: {revenue:N2} | المصروفات: {expense:N2} | صافي الربح / (الخسارة): {revenue - expense:N2}" : result.Notice += " القيد الافتتاحي مستبعد من نتيجة الفترة؛ القيم السالبة تُعرض كما هي."
    End Sub

    ''' <summary>
    ''' Shows category 1 debit-positive and categories 2 and 3 credit-positive. Categories 4 and up
    ''' fold into one unclosed-results line as the negated closing net.
    ''' </summary>
    Private Sub BuildPosition(ByVal source As DataTable, ByVal result As JournalReportResult)
        result.Title = "المركز المالي من شجرة الحسابات" : result.Rows = NewTable({"القسم", "كود الحساب", "الحساب", "القيمة"}, 3)
        Dim assets As Decimal = 0D, liabilities As Decimal = 0D, equity As Decimal = 0D, uncloseResults As Decimal = 0D
        For Each r As DataRow In source.Rows
            Dim category = CInt(r("Category")), value = CDec(r("ClosingNet"))
            ' This runs before the zero check, so result accounts are always summed; a zero adds
            ' nothing.
            If category >= 4 Then uncloseResults -= value : Continue For
            If value = 0 Then Continue For
            Dim display = If(category = 1, value, -value)
            ' The category indexes the label array, where index 0 gives an empty section label.
            result.Rows.Rows.Add({"", "الأصول", "الالتزامات", "حقوق الملكية"}(category), r("Code"), r("Name"), display)
            Select Case category
                Case 1 : assets += display
                Case 2 : liabilities += display
                Case 3 : equity += display
            End Select
        Next
        result.Rows.Rows.Add("حقوق الملكية", "", "نتائج متراكمة غير مقفلة حتى تاريخ التقرير", uncloseResults)
        result.Rows.Rows.Add("إجمالي", "", "الأصول", assets) : result.Rows.Rows.Add("إجمالي", "", "الالتزامات", liabilities)
        result.Rows.Rows.Add("إجمالي", "", "حقوق الملكية شاملة النتائج غير المقفلة", equity + uncloseResults)
        ' With assets 1000, liabilities 400, equity 500 and unclosed results 100, the balance
        ' check is 1000 - 400 - 500 - 100 = 0.
        Dim diff = assets - liabilities - equity - uncloseResults : result.Rows.Rows.Add("فحص التوازن", "", "الأصول − الالتزامات − حقوق الملكية", diff)
        result.Summary = $"الأصول: {assets:N2} | الالتزامات: {liabilities:N2} | حقوق الملكية: {equity + uncloseResults:N2} | فرق التوازن: {diff:N2}"
        result.Notice += " النتائج غير المقفلة تشمل جميع أرصدة الإيرادات والمصروفات حتى التاريخ؛ لا يفترض التقرير إقفال سنوات سابقة."
    End Sub

    ''' <summary>
    ''' Reports the chosen account together with all its descendants. Lines dated before start, or
    ''' belonging to opening journals, fold into the opening balance, and the rest are listed with a
    ''' running balance.
    ''' </summary>
    Private Sub LoadLedger(ByVal cn As SqlConnection, ByVal tx As SqlTransaction, ByVal accountId As Integer, ByVal start As Date, ByVal finish As Date, ByVal result As JournalReportResult)
        If accountId <= 0 Then Throw New ArgumentException("اختر حساب الأستاذ.")
        Dim account = Query(cn, tx, "SELECT Code,Name FROM dbo.AccountingAccount WHERE AccountID=@id", New SqlParameter("@id", accountId))
        If account.Rows.Count = 0 Then Throw New ArgumentException("الحساب غير موجود.")
        result.Title = "أستاذ الحساب: " & CStr(account.Rows(0)("Code")) & " - " & CStr(account.Rows(0)("Name"))
        ' The recursive CTE walks ParentID downward from the chosen account, and MAXRECURSION 100
        ' makes SQL Server fail the query on a tree deeper than 100 levels. JournalUserSql
        ' contributes an SQL expression that is concatenated into the text.
        Dim raw = Query(cn, tx, ";WITH Accounts AS (SELECT AccountID FROM dbo.AccountingAccount WHERE AccountID=@id UNION ALL SELECT c.AccountID FROM dbo.AccountingAccount c JOIN Accounts p ON c.ParentID=p.AccountID)
SELECT j.EntryDate,j.JournalID,l.LineID,a.Code,a.Name,j.Description,l.Description AS LineDescription,l.Debit,l.Credit," & AccountingJournalHelper.JournalUserSql(cn, tx) & " AS CreatedBy,
CASE WHEN j.EntryDate<@from OR o.JournalID IS NOT NULL THEN 1 ELSE 0 END AS IsOpening
FROM dbo.AccountingJournalLine l JOIN dbo.AccountingJournal j ON j.JournalID=l.JournalID JOIN Accounts chosen ON chosen.AccountID=l.AccountID JOIN dbo.AccountingAccount a ON a.AccountID=l.AccountID
LEFT JOIN dbo.AccountingOpening o ON o.JournalID=j.JournalID WHERE j.EntryDate<@to
ORDER BY j.EntryDate,j.JournalID,l.LineID OPTION(MAXRECURSION 100)",
            New SqlParameter("@id", accountId), New SqlParameter("@from", start), New SqlParameter("@to", finish))
        result.Rows = NewTable({"التاريخ", "رقم القيد", "كود الحساب", "الحساب", "البيان", "بيان السطر", "المستخدم", "مدين", "دائن", "الرصيد (مدين موجب)"}, 7)
        ' NewTable made this column String; its type can still be changed because the table has no
        ' rows yet.
        result.Rows.Columns("التاريخ").DataType = GetType(Date)
        Dim opening As Decimal = 0D, debit As Decimal = 0D, credit As Decimal = 0D, running As Decimal
        For Each row As DataRow In raw.Rows
            If CInt(row("IsOpening")) = 1 Then opening += CDec(row("Debit")) - CDec(row("Credit"))
        Next
        ' The first row is dated at the period start, with zero movement and the opening balance
        ' as its running balance.
        running = opening : result.Rows.Rows.Add(start, "", "", "رصيد أول الفترة", "", "", "", 0D, 0D, running)
        For Each row As DataRow In raw.Rows
            If CInt(row("IsOpening")) = 1 Then Continue For
            debit += CDec(row("Debit")) : credit += CDec(row("Credit")) : running += CDec(row("Debit")) - CDec(row("Credit"))
            result.Rows.Rows.Add(row("EntryDate"), CStr(row("JournalID")), row("Code"), row("Name"), row("Description"), row("LineDescription"), row("CreatedBy"), row("Debit"), row("Credit"), running)
        Next
        ' Period debit and credit totals exclude the opening amounts, while the final balance
        ' includes them.
        result.Rows.Rows.Add(DBNull.Value, "", "", "إجمالي الفترة / الرصيد الختامي", "", "", "", debit, credit, running)
        result.Summary = $"أول الفترة: {opening:N2} | حركة مدين: {debit:N2} | حركة دائن: {credit:N2} | آخر الفترة: {running:N2}" : result.Notice += " الحساب التجميعي يشمل فروعه مرة واحدة. الرصيد الموجب مدين والسالب دائن."
    End Sub

    ''' <summary>
    ''' Rows 1–4 hold title, period, notice and summary, each merged across the table's width, and
    ''' row 5 stays blank. The table header goes in row 6, so data occupies rows 7 to Rows.Count +
    ''' 6.
    ''' </summary>
    Public Sub ExportJournalReport(ByVal result As JournalReportResult, ByVal path As String)
        Using workbook As New XLWorkbook()
            Dim sheet = workbook.Worksheets.Add("التقرير") : sheet.RightToLeft = True
            Dim columnCount = result.Rows.Columns.Count
            For Each item In {
                New KeyValuePair(Of Integer, String)(1, result.Title),
                New KeyValuePair(Of Integer, String)(2, result.Period),
                New KeyValuePair(Of Integer, String)(3, result.Notice),
                New KeyValuePair(Of Integer, String)(4, result.Summary)}
                sheet.Cell(item.Key, 1).Value = item.Value : sheet.Range(item.Key, 1, item.Key, columnCount).Merge().Style.Alignment.WrapText = True
            Next
            sheet.Row(1).Style.Font.Bold = True : sheet.Row(1).Height = 28 : sheet.Row(3).Height = 60 : sheet.Row(4).Height = 36
            sheet.Cell(6, 1).InsertTable(result.Rows, "JournalReport", True)
            For index = 0 To columnCount - 1
                sheet.Column(index + 1).Width = If(result.Rows.Columns(index).DataType Is GetType(String), 30, 21)
                ' The row-count guard avoids an inverted range on an empty table; negative numbers
                ' show in red with a minus sign.
                If result.Rows.Rows.Count > 0 AndAlso result.Rows.Columns(index).DataType Is GetType(Decimal) Then sheet.Range(7, index + 1, result.Rows.Rows.Count + 6, index + 1).Style.NumberFormat.Format = "#,##0.00;[Red]-#,##0.00"
                If result.Rows.Rows.Count > 0 AndAlso result.Rows.Columns(index).DataType Is GetType(Date) Then sheet.Range(7, index + 1, result.Rows.Rows.Count + 6, index + 1).Style.DateFormat.Format = "yyyy/mm/dd"
            Next
            ' Freezing six rows keeps the header block and column titles visible while scrolling.
            sheet.SheetView.FreezeRows(6) : workbook.SaveAs(path)
        End Using
    End Sub
End Module
