' Builds DataTables for accounting screens: a readiness checklist and a trial balance.
' ReadAccountingReadiness combines checks on the cutover, the opening entry and the finance
' mappings with fixed guidance rows. ReadJournalTrialBalance aggregates journal lines per account
' into opening, period and closing figures. Both read through
' AccountingJournalHelper.ReadAccountingTable.
Imports System.Data.SqlClient

''' <summary>
''' Plain container for a titled report, holding text fields and the result rows, with no logic.
''' </summary>
Public Class JournalReportResult
    Public Property Title As String
    Public Property Period As String
    Public Property Notice As String
    Public Property Summary As String
    Public Property Rows As DataTable
End Class

Public Module AccountingTrialBalanceHelper
    Public Function ReadAccountingReadiness(cs As String) As DataTable
        Dim t As New DataTable()
        t.Columns.Add("البند") : t.Columns.Add("الحالة") : t.Columns.Add("المطلوب")
        Dim cutover = AccountingCutoverHelper.ReadAccountingCutoverPlan(cs)
        t.Rows.Add("بداية المحاسبة", If(cutover.Rows.Count = 1, "محددة", "لم تُحدد"), "حدد تاريخ الأرصدة الفعلي بعد مراجعة النقل، وليس تاريخ استيراد الملف تلقائيًا.")
        Dim opening = AccountingJournalHelper.ReadAccountingTable(cs, "SELECT StartDate FROM dbo.AccountingOpening WHERE ID=1")
        t.Rows.Add("القيد الافتتاحي", If(opening.Rows.Count = 1, "معتمد", "غير معتمد"), "طابق المخزون والعملاء والموردين والخزن والبنوك والمحافظ قبل اعتماد قيد افتتاحي واحد؛ لا تجمع أرصدة البطاقات مع نفس أرصدة الدفاتر.")
        ' OBJECT_ID always returns exactly one row, NULL when the table is missing, so Rows(0)
        ' exists either way.
        Dim account = AccountingJournalHelper.ReadAccountingTable(cs, "SELECT OBJECT_ID('dbo.FinanceAccount','U') AS TableID")
        If IsDBNull(account.Rows(0)("TableID")) Then
            t.Rows.Add("الحسابات المالية", "غير متاحة", "جهّز الخزن والأدراج والبنوك والمحافظ في البرنامج ثم حدّث الربط.")
        Else
            ' Among active finance accounts, counts as invalid those with no map and those whose
            ' mapped account is missing, inactive, a group or outside category 1. COALESCE turns
            ' the NULL SUM of an empty set into 0.
            Dim map = AccountingJournalHelper.ReadAccountingTable(cs, "SELECT COUNT(*) AS Total,COALESCE(SUM(CASE WHEN a.AccountID IS NULL OR a.IsActive=0 OR a.IsGroup=1 OR a.Category<>1 THEN 1 ELSE 0 END),0) AS Invalid FROM dbo.FinanceAccount f LEFT JOIN dbo.AccountingFinanceMap m ON m.FinanceAccountID=f.AccountID LEFT JOIN dbo.AccountingAccount a ON a.AccountID=m.AccountID WHERE f.IsActive=1")
            Dim total As Integer = CInt(map.Rows(0)("Total")), invalid As Integer = CInt(map.Rows(0)("Invalid"))
            ' The status reports no active accounts when total is 0, complete when invalid is 0,
            ' and otherwise the invalid count, so 3 invalid gives a message starting with 3.
            t.Rows.Add("الحسابات المالية", If(total = 0, "لا توجد حسابات نشطة", If(invalid = 0, "الربط مكتمل", invalid.ToString() & " حساب يحتاج ربطًا صحيحًا")), "كل خزنة ودرج وبنك ومحفظة له حساب مستقل. اكتمال الربط لا يعني نقل الأرصدة أو ترحيل الحركات.")
        End If
        ' The rows from here on are fixed text and do not depend on the database.
        t.Rows.Add("البيانات القديمة", "تحتاج مطابقة", "احتفظ بها للمراجعة؛ الحركات المشمولة في الافتتاحي لا تُرحّل مرة أخرى.")
        t.Rows.Add("الترحيل المتاح", "تحويلات وتسليم شيفت بلا فروق", "يعمل بعد تفعيله وأثناء فتح البرنامج. راجع نتائج المعالجة والحركات التي تعذّر ترحيلها.")
        t.Rows.Add("فواتير البيع", "اعتماد يدوي بعد المراجعة", "اعرض الإيراد والتكلفة معًا ثم اعتمد القيد بعد مراجعة تصنيف الخدمات والتكلفة. الترحيل التلقائي للمبيعات غير مفعّل، والتغييرات اللاحقة تحتاج مراجعة وتسوية.")
        t.Rows.Add("مرتجعات البيع", "اعتماد يدوي بعد المراجعة", "قيد المرتجع متاح عند وجود تفاصيل بيع معتمدة وتوزيع مطابق. يلزم اعتماد المرتجعات بترتيب معرفاتها؛ تسوية تعديل المرتجع أو إلغائه لم تكتمل بعد.")
        t.Rows.Add("الفواتير والمخزون", "الربط المحاسبي غير مكتمل", "الشراء ومرتجعاته والجرد والتسويات ليست مشمولة بالترحيل الجديد حتى الآن؛ لا تعتمد التقارير الجديدة كحسابات كاملة للعميل.")
        Return t
    End Function

    Public Function ReadJournalTrialBalance(cs As String, dateFrom As DateTime, dateTo As DateTime) As DataTable
        ' Only the date parts are compared, so any time of day on the arguments is ignored.
        If dateFrom.Date > dateTo.Date Then Throw New ApplicationException("تاريخ البداية بعد تاريخ النهاية.")
        ' @to is the day after dateTo, so every entry on dateTo counts whatever its time. The
        ' opening journal linked from AccountingOpening and dated exactly @from counts as opening,
        ' not period movement. Nets split by sign, so an OpeningNet of -250 shows 0 debit and 250
        ' credit. ClosingNet covers all lines before @to, so it equals OpeningNet plus PeriodDebit
        ' minus PeriodCredit. Accounts with no lines before @to are dropped.
        Return AccountingJournalHelper.ReadAccountingTable(cs, "
SELECT a.Code AS [كود الحساب],a.Name AS [الحساب],
CASE WHEN ISNULL(s.OpeningNet,0)>0 THEN s.OpeningNet ELSE 0 END AS [افتتاحي مدين],
CASE WHEN ISNULL(s.OpeningNet,0)<0 THEN -s.OpeningNet ELSE 0 END AS [افتتاحي دائن],
ISNULL(s.PeriodDebit,0) AS [حركة مدين],ISNULL(s.PeriodCredit,0) AS [حركة دائن],
CASE WHEN ISNULL(s.ClosingNet,0)>0 THEN s.ClosingNet ELSE 0 END AS [ختامي مدين],
CASE WHEN ISNULL(s.ClosingNet,0)<0 THEN -s.ClosingNet ELSE 0 END AS [ختامي دائن]
FROM dbo.AccountingAccount a
LEFT JOIN (
SELECT l.AccountID,
SUM(CASE WHEN j.EntryDate<@from OR (o.JournalID IS NOT NULL AND j.EntryDate=@from) THEN l.Debit-l.Credit ELSE 0 END) OpeningNet,
SUM(CASE WHEN j.EntryDate>=@from AND NOT(o.JournalID IS NOT NULL AND j.EntryDate=@from) THEN l.Debit ELSE 0 END) PeriodDebit,
SUM(CASE WHEN j.EntryDate>=@from AND NOT(o.JournalID IS NOT NULL AND j.EntryDate=@from) THEN l.Credit ELSE 0 END) PeriodCredit,
SUM(l.Debit-l.Credit) ClosingNet
FROM dbo.AccountingJournalLine l JOIN dbo.AccountingJournal j ON j.JournalID=l.JournalID
LEFT JOIN dbo.AccountingOpening o ON o.JournalID=j.JournalID
WHERE j.EntryDate<@to GROUP BY l.AccountID) s ON s.AccountID=a.AccountID
WHERE s.AccountID IS NOT NULL ORDER BY a.Code",
            New SqlParameter("@from", dateFrom.Date), New SqlParameter("@to", dateTo.Date.AddDays(1)))
    End Function
End Module
