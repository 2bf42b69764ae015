Public Module AccountingStartWizardHelper

    Public Class AccountingStartState
        Public Property StartDate As Date?
        Public Property BranchName As String = ""
        Public Property Running As Boolean            ' التشغيل مفعّل (محاسبة أوتوماتيك أو رصيد افتتاحي)
        Public Property ZeroStart As Boolean
        Public Property OpeningDate As Date?
    End Class

    Public Function ReadAccountingStartState(cs As String) As AccountingStartState
        AccountingAutomationHelper.EnsureAccountingAutomation(cs)
        AccountingClientStartHelper.EnsureClientStartSchema(cs)

        Dim state As New AccountingStartState()

        Dim cutover = AccountingJournalHelper.ReadAccountingTable(cs, "SELECT StartDate,BranchName FROM dbo.AccountingCutover WHERE ID=1")
        ' StartDate stays Nothing when there is no cutover row.
        If cutover.Rows.Count = 1 Then
            state.StartDate = CDate(cutover.Rows(0)("StartDate"))
            state.BranchName = Convert.ToString(cutover.Rows(0)("BranchName"))
        End If

        Dim automationCfg = AccountingJournalHelper.ReadAccountingTable(cs, "SELECT Enabled,ZeroOpening FROM dbo.AccountingAutomation WHERE ID=1")
        state.ZeroStart = automationCfg.Rows.Count = 1 AndAlso CBool(automationCfg.Rows(0)("ZeroOpening"))

        Dim opening = AccountingJournalHelper.ReadAccountingTable(cs, "SELECT StartDate FROM dbo.AccountingOpening WHERE ID=1")
        If opening.Rows.Count = 1 Then state.OpeningDate = CDate(opening.Rows(0)("StartDate"))

        ' Running is set when zero opening is enabled or an opening row exists.
        state.Running = state.ZeroStart OrElse Not state.OpeningDate Is Nothing
        Return state
    End Function

    ''' <summary>معامل «من السعر الكبير لوحدة الشراء»: ProductCost (بالكبير) ÷ هذا "=سعر الوحدة الصغيرة".
    ''' مثال: صنف كبيره 294 صغيرته 12 (معامل 24.5) => 1/24.5.</summary>
    Public Function ReadProductCostFactors(cs As String) As Dictionary(Of Integer, Decimal)
        Dim factors As New Dictionary(Of Integer, Decimal)
        Dim hasCols = AccountingJournalHelper.ReadAccountingTable(cs,
            "SELECT CASE WHEN COL_LENGTH('dbo.Product','DefaultPurchaseUnit') IS NOT NULL AND COL_LENGTH('dbo.Product','SmallUnitQty') IS NOT NULL AND COL_LENGTH('dbo.Product','MediumUnitQty') IS NOT NULL AND COL_LENGTH('dbo.Product','LargeUnitQty') IS NOT NULL THEN 1 ELSE 0 END")
        ' If any unit column is missing, the dictionary is empty and no line gets a factor filled
        ' in.
        If CInt(hasCols.Rows(0)(0)) = 0 Then Return factors

        Dim rows = AccountingJournalHelper.ReadAccountingTable(cs,
            "SELECT PID,CASE RTRIM(ISNULL(DefaultPurchaseUnit,'Large')) WHEN 'Small' THEN 1.0 WHEN 'Medium' THEN ISNULL(SmallUnitQty,1)/NULLIF(ISNULL(MediumUnitQty,1),0) ELSE ISNULL(SmallUnitQty,1)/NULLIF(ISNULL(LargeUnitQty,1),0) END AS Factor FROM dbo.Product")
        For Each row As DataRow In rows.Rows
            If IsDBNull(row("Factor")) Then Continue For
            Dim v = Convert.ToDecimal(row("Factor"))
            ' Zero or negative factors are dropped, so those products keep an unset factor.
            If v > 0 Then factors(CInt(row("PID"))) = Decimal.Round(v, 6)
        Next

        Return factors
    End Function

    ''' <summary>معرّف الصنف من سطر مخزون رصيد الفتتاح. المفتاح "STOCK:&lt;pid&gt;".</summary>

    Friend Function StockLineProductId(line As DataRow) As Integer
        Dim parts = CStr(line("Key")).Split(":"c)
        ' Integer.Parse throws on a non-numeric id. A key without a colon returns 0.
        If parts.Length >= 2 Then Return Integer.Parse(parts(1))
        Return 0
    End Function

    ''' <summary>يجهز مسودة بداية المحاسبة ويملأ وحدات الشراء (القطعة) ليعمل الرقم القياسي بدون تدخل.
    ''' لا يحدث أي ترحيل؛ المستخدم يراجع الأسطر المتبقية فقط.</summary>

    Public Function PrepareAccountingStartDraft(cs As String) As DataSet
        Dim draft As DataSet = AccountingClientStartHelper.NewClientStartDraft(cs)
        Dim factors = ReadProductCostFactors(cs)
        For Each line As DataRow In draft.Tables("Lines").Rows
            If Convert.ToString(line("Kind")) <> "STOCK" Then Continue For
            ' A factor that is already positive is kept. Products with no computed factor stay at
            ' zero and are later flagged as having undefined units.
            If CDec(line("Factor")) > 0 Then Continue For
            Dim f As Decimal
            If factors.TryGetValue(StockLineProductId(line), f) Then line("Factor") = f
        Next
        Return draft
    End Function

    ''' <summary>هل سطر المخزون يمنع الترحيل؟ يرجع سبب المنع أو فارغ لو الصف سليم.</summary>
    Public Function StockLineProblem(line As DataRow) As String
        If Convert.ToString(line("Kind")) <> "STOCK" Then Return ""
        Dim qty = CDec(line("Qty"))
        If qty < 0 Then Return "رصيد بالسالب؛ صححه بالجرد"
        ' A zero quantity never blocks posting, even without a cost or factor. A negative quantity
        ' is checked first.
        If qty = 0 Then Return ""
        If CDec(line("Cost")) <= 0 Then Return "مفيش سعر تكلفة"
        If CDec(line("Factor")) <= 0 Then Return "وحدات الصنف مش متعرفة"
        Return ""
    End Function

    ''' <summary>قيمة سطر المخزون (كمية بالصغير × تكلفة). 0 للأسطر الممنوعة أو السالبة.</summary>
    Public Function StockLineValue(line As DataRow) As Decimal
        If Convert.ToString(line("Kind")) = "STOCK" AndAlso StockLineProblem(line) = "" AndAlso CDec(line("Qty")) > 0 Then
            ' Value = Qty × Cost ÷ Factor, rounded to 2 places away from zero. Example: Qty 10,
            ' Cost 49, Factor 0.5 gives 980.00.
            Return Math.Round((CDec(line("Qty")) * CDec(line("Cost"))) / CDec(line("Factor")), 2, MidpointRounding.AwayFromZero)
        End If
        Return 0D
    End Function

    ''' <summary>ترحيل المسودة بعد المراجعة: حفظ ثم اعتماد.
    ''' => رقم قعد الفتتاح (JId).</summary>

    Public Function StartAccountingFromDraft(cs As String, draft As DataSet, reviewer As String) As Integer
        Dim lines As DataTable = draft.Tables("Lines")
        ' No stock and no balance (the pharmacy confirmed it holds no goods): there is no opening to
        ' post, so accounting starts from zero on the start day, as an empty database does (no journal: 0).
        If lines.Select("Qty<>0 OR Debit<>0 OR Credit<>0").Length = 0 Then
            AccountingJournalHelper.ReadAccountingTable(cs, "UPDATE dbo.AccountingAutomation SET Enabled=1,ZeroOpening=1,StartDate=(SELECT StartDate FROM dbo.AccountingCutover WHERE ID=1),LastResult=N'بداية من الصفر؛ الصيدلية مفيهاش بضاعة ولا أرصدة افتتاحية.' WHERE ID=1")
            Return 0
        End If
        ' The draft must be saved first, because approval works on the returned draft id.
        Dim draftId As Integer = AccountingClientStartHelper.SaveClientStartDraft(cs, lines, CStr(draft.ExtendedProperties("SourceHash")), reviewer)
        Return AccountingClientStartHelper.ApproveClientStartDraft(cs, draftId, reviewer, False, True)
    End Function

End Module
