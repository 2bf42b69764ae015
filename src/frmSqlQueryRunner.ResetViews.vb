' Returns the query runner form's views to their empty starting state. ResetForm covers the free
' query area, and the other three routines cover the stock issues, stock comparison and stock
' doctor views. Each routine drops its cached table field, unbinds its grid, sets count labels to
' "0", puts a prompt back in its status label and disables the action button that works on loaded
' data. The comparison and doctor routines check every control for Nothing before touching it, but
' ResetForm and ResetStockIssuesView use their controls directly.
Partial Public Class frmSqlQueryRunner
    Inherits System.Windows.Forms.Form

    Public Sub ResetForm()
        txtQuery.Clear()
        dgwResult.DataSource = Nothing
        lblResult.Text = "النتيجة ستظهر هنا"
        ' Focus is set last, so the user can type a new query straight away.
        txtQuery.Focus()
    End Sub

    Private Sub ResetStockIssuesView()
        _stockIssuesTable = Nothing
        dgwStockIssues.DataSource = Nothing
        lblTempNegativeCount.Text = "0"
        lblMovementNegativeCount.Text = "0"
        lblRepairableCount.Text = "0"
        lblStockIssuesStatus.Text = "اضغط تحديث لتحميل المشاكل الحالية."
        ' Repair is switched off because the table it would act on has just been cleared.
        btnSafeRepairStockIssues.Enabled = False
    End Sub

    Private Sub ResetStockComparisonView()
        _stockComparisonTable = Nothing

        If dgwStockComparison IsNot Nothing Then
            dgwStockComparison.DataSource = Nothing
        End If

        If lblStockComparisonDiffCount IsNot Nothing Then lblStockComparisonDiffCount.Text = "0"
        If lblStockComparisonTempOnlyCount IsNot Nothing Then lblStockComparisonTempOnlyCount.Text = "0"
        If lblStockComparisonMovementOnlyCount IsNot Nothing Then lblStockComparisonMovementOnlyCount.Text = "0"
        If lblStockComparisonUnsafeCount IsNot Nothing Then lblStockComparisonUnsafeCount.Text = "0"

        If lblStockComparisonStatus IsNot Nothing Then
            lblStockComparisonStatus.Text = "اضغط تحديث لتحليل الرصيد الحالي من StockMovement."
        End If

        If cboStockComparisonFilter IsNot Nothing Then
            ' The filter list is cleared before AddRange, so repeated resets do not pile up
            ' duplicate entries.
            cboStockComparisonFilter.Items.Clear()
            cboStockComparisonFilter.Items.AddRange(New Object() {"الكل", IssueTypeNegativeCurrent, "هبوط أثناء التسلسل", "بدون مرجع", "بدون باركود", "بدون صلاحية", "جاهز للتصحيح", "مراجعة يدوية"})
            ' Index 0 selects the first entry, the catch-all option, so no filter is applied after
            ' a reset.
            If cboStockComparisonFilter.Items.Count > 0 Then cboStockComparisonFilter.SelectedIndex = 0
        End If

        If btnExportStockComparison IsNot Nothing Then
            btnExportStockComparison.Enabled = False
        End If
    End Sub

    Private Sub ResetStockDoctorView()
        ' A product id of 0 marks that no product is chosen, matching the caption set below.
        _stockDoctorProductId = 0
        _stockDoctorSummaryTable = Nothing
        _stockDoctorMovementsTable = Nothing

        If dgwStockDoctorSummary IsNot Nothing Then dgwStockDoctorSummary.DataSource = Nothing
        If dgwStockDoctorMovements IsNot Nothing Then dgwStockDoctorMovements.DataSource = Nothing
        If lblStockDoctorProductCaption IsNot Nothing Then lblStockDoctorProductCaption.Text = "لم يتم اختيار صنف بعد."
        If lblStockDoctorMovementBalance IsNot Nothing Then lblStockDoctorMovementBalance.Text = "0"
        If lblStockDoctorTempBalance IsNot Nothing Then lblStockDoctorTempBalance.Text = "0"
        If lblStockDoctorNegativeSteps IsNot Nothing Then lblStockDoctorNegativeSteps.Text = "0"
        If lblStockDoctorStatus IsNot Nothing Then lblStockDoctorStatus.Text = "اكتب كود الصنف أو الباركود ثم اضغط تشخيص."

        ' Sync stays off until a product's balances are loaded again.
        If btnSyncStockDoctorTemp IsNot Nothing Then btnSyncStockDoctorTemp.Enabled = False
    End Sub

End Class
