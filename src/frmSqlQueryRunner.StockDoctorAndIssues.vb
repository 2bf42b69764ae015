' Diagnoses negative stock balances for this form, proposes repairs, and wires its startup and
' button handlers. LoadStockDoctor resolves one product from typed text, fills a summary table and
' a movements table, adds display-text columns and shows totals. LoadStockIssues and
' LoadStockComparison fill the list views and their counters. The two repair routines insert
' positive adjustment movements in one transaction and then reload the views. They act only on
' rows already cached in _stockDoctorSummaryTable or _stockIssuesTable, so a load must succeed
' before a repair can do anything.
Imports System.Data.SqlClient

Partial Public Class frmSqlQueryRunner
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Adds three text columns and fills them for each summary row from the raw quantity columns.
    ''' The same three quantities drive both the state text and the suggested action, so the two
    ''' texts always agree on which case applies.
    ''' </summary>
    Private Sub PrepareStockDoctorSummaryTable(dt As DataTable)
        ' Each column is added only if it is missing, so running this twice on the same table does
        ' not throw a duplicate-column error.
        If Not dt.Columns.Contains("ExpiryDateText") Then
            dt.Columns.Add("ExpiryDateText", GetType(String))
        End If
        If Not dt.Columns.Contains("StateText") Then
            dt.Columns.Add("StateText", GetType(String))
        End If
        If Not dt.Columns.Contains("SuggestedAction") Then
            dt.Columns.Add("SuggestedAction", GetType(String))
        End If

        For Each dr As DataRow In dt.Rows
            ' TempQty is used as total incoming quantity, MovementQty as current balance and
            ' DifferenceQty as lowest running balance. A null in any of them counts as zero, which
            ' can move a row into the "no activity" case.
            Dim totalInQty As Decimal = If(dr.IsNull("TempQty"), 0D, Convert.ToDecimal(dr("TempQty")))
            Dim currentQty As Decimal = If(dr.IsNull("MovementQty"), 0D, Convert.ToDecimal(dr("MovementQty")))
            Dim minRunningBalance As Decimal = If(dr.IsNull("DifferenceQty"), 0D, Convert.ToDecimal(dr("DifferenceQty")))

            ' A null ExpiryDate is passed as DBNull so the formatter returns an empty string
            ' instead of failing on the conversion.
            dr("ExpiryDateText") = GetExpiryDateDisplayText(If(dr.IsNull("ExpiryDate"), DBNull.Value, dr("ExpiryDate")))
            dr("StateText") = GetStockDoctorStateText(totalInQty, currentQty, minRunningBalance)
            dr("SuggestedAction") = GetStockDoctorSuggestedAction(totalInQty, currentQty, minRunningBalance)
        Next
    End Sub

    ''' <summary>
    ''' Fills display columns for the movement grid: expiry as month/year, reference ID as a plain
    ''' integer string, and movement date as a 12-hour timestamp. Null sources become empty strings.
    ''' </summary>
    Private Sub PrepareStockDoctorMovementsTable(dt As DataTable)
        If Not dt.Columns.Contains("ExpiryDateText") Then
            dt.Columns.Add("ExpiryDateText", GetType(String))
        End If
        If Not dt.Columns.Contains("ReferenceIDText") Then
            dt.Columns.Add("ReferenceIDText", GetType(String))
        End If
        If Not dt.Columns.Contains("MovementDateText") Then
            dt.Columns.Add("MovementDateText", GetType(String))
        End If

        For Each dr As DataRow In dt.Rows
            dr("ExpiryDateText") = GetExpiryDateDisplayText(If(dr.IsNull("ExpiryDate"), DBNull.Value, dr("ExpiryDate")))
            ' ReferenceID goes through Convert.ToInt32, so a stored decimal such as 42.0 shows as
            ' "42".
            If dr.IsNull("ReferenceID") Then
                dr("ReferenceIDText") = ""
            Else
                dr("ReferenceIDText") = Convert.ToInt32(dr("ReferenceID")).ToString()
            End If
            If dr.IsNull("MovementDate") Then
                dr("MovementDateText") = ""
            Else
                ' The "tt" specifier appends the culture's AM/PM designator because "hh" is a
                ' 12-hour clock. The "/" characters become the current culture's date separator.
                dr("MovementDateText") = Convert.ToDateTime(dr("MovementDate")).ToString("yyyy/MM/dd hh:mm:ss tt")
            End If
        Next
    End Sub

    ''' <summary>
    ''' Formats an expiry value as two-digit month and four-digit year. The value is turned into
    ''' text and re-parsed with the current culture. Text that does not parse is returned unchanged,
    ''' so odd stored values still appear rather than being hidden.
    ''' </summary>
    Private Function GetExpiryDateDisplayText(value As Object) As String
        If value Is Nothing OrElse value Is DBNull.Value Then
            Return ""
        End If
        Dim dt As DateTime
        If Date.TryParse(value.ToString(), dt) Then
            Return dt.ToString("MM/yyyy")
        End If
        ' Reached only when the value is not a recognisable date; the raw text is shown as is.
        Return value.ToString()
    End Function


    ''' <summary>
    ''' Chooses a state label by priority: negative current balance, then a running balance that
    ''' dipped below zero, then no activity, else healthy. For example, current 5 with minimum
    ''' running -1 gives the dip label, while current -3 gives the negative label whatever the other
    ''' values are.
    ''' </summary>
    Private Function GetStockDoctorStateText(totalInQty As Decimal, currentQty As Decimal, minRunningBalance As Decimal) As String
        If currentQty < 0D Then
            Return "الرصيد الحالي سالب"
        End If

        If minRunningBalance < 0D Then
            Return "هبط تحت الصفر أثناء التسلسل"
        End If

        ' Both zero counts as inactive here, e.g. total in 0 and current 0. A positive current
        ' balance with no incoming quantity falls through to healthy.
        If totalInQty <= 0D AndAlso currentQty <= 0D Then
            Return "لا توجد حركة فعالة"
        End If

        Return "سليم"
    End Function

    ''' <summary>
    ''' Uses the same priority order as GetStockDoctorStateText. Only the negative-current case
    ''' carries a quantity, which is the size of the positive correction that a repair would insert.
    ''' </summary>
    Private Function GetStockDoctorSuggestedAction(totalInQty As Decimal, currentQty As Decimal, minRunningBalance As Decimal) As String
        If currentQty < 0D Then
            ' Formats with "0.####" so the amount shows up to four decimals with no trailing
            ' zeros. For example, -2.5 becomes "2.5" and -1.23456 becomes "1.2346".
            Return "يمكن إضافة حركة تصحيح موجبة بمقدار " & Math.Abs(currentQty).ToString("0.####") & " بعد مراجعة السبب."
        End If

        If minRunningBalance < 0D Then
            Return "راجع ترتيب الحركات المرجعية لأن الصنف مرّ على رصيد سالب ثم تعافى لاحقًا."
        End If

        If totalInQty <= 0D AndAlso currentQty <= 0D Then
            Return "لا يلزم إجراء."
        End If

        Return "لا يلزم إجراء."
    End Function

    ''' <summary>
    ''' True only when a product is loaded and at least one cached summary row has a negative
    ''' MovementQty. It enables the repair button and guards RepairStockDoctorProduct, so both use
    ''' the same rule.
    ''' </summary>
    Private Function CanRepairStockDoctorProduct() As Boolean
        If _stockDoctorProductId <= 0 OrElse _stockDoctorSummaryTable Is Nothing Then
            Return False
        End If

        ' Stops at the first negative row. Rows with a null MovementQty count as zero and never
        ' qualify.
        For Each dr As DataRow In _stockDoctorSummaryTable.Rows
            Dim currentQty As Decimal = If(dr.IsNull("MovementQty"), 0D, Convert.ToDecimal(dr("MovementQty")))
            If currentQty < 0D Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Runs a full diagnosis for the typed product: schema check, product lookup, summary and
    ''' movements queries, decoration of both tables, then labels and status. Any exception resets
    ''' the view and shows the message, so a partial load never stays on screen.
    ''' </summary>
    Private Sub LoadStockDoctor()
        ' If() turns a Nothing text into an empty string before Trim, so whitespace-only input
        ' also takes the empty-input path.
        Dim lookup As String = If(txtStockDoctorLookup.Text, "").Trim()
        If lookup = "" Then
            ResetStockDoctorView()
            lblStockDoctorStatus.Text = "اكتب كود الصنف أو الباركود ثم اضغط تشخيص."
            txtStockDoctorLookup.Focus()
            Exit Sub
        End If

        ' The schema helper must succeed before any query runs, because the summary and movement
        ' queries read that table.
        If Not StockMovementHelper.EnsureStockMovementSchema(cs) Then
            ResetStockDoctorView()
            lblStockDoctorStatus.Text = "تعذر تجهيز جدول StockMovement."
            Exit Sub
        End If

        Try
            Dim productCode As String = ""
            Dim productName As String = ""
            Dim barcode As String = ""

            Using con As New SqlConnection(cs)
                con.Open()

                ' Exact code or barcode matches sort first (rank 0) ahead of partial name matches
                ' (rank 1), and PID breaks ties. Typing "12" therefore picks a product coded "12"
                ' over one whose name merely contains "12". TOP 1 keeps only the best hit.
                Using productCommand As New SqlCommand("SELECT TOP 1 PID, RTRIM(ISNULL(ProductCode,N'')) AS ProductCode, RTRIM(ISNULL(ProductName,N'')) AS ProductName, RTRIM(ISNULL(Barcode,N'')) AS Barcode FROM dbo.Product WHERE RTRIM(ISNULL(ProductCode,N''))=@Lookup    OR RTRIM(ISNULL(Barcode,N''))=@Lookup    OR RTRIM(ISNULL(ProductName,N'')) LIKE @LookupLike ORDER BY CASE WHEN RTRIM(ISNULL(ProductCode,N''))=@Lookup OR RTRIM(ISNULL(Barcode,N''))=@Lookup THEN 0 ELSE 1 END, PID", con)
                    productCommand.Parameters.AddWithValue("@Lookup", lookup)
                    ' The lookup is wrapped in % for a contains-match on the name. Any % or _
                    ' typed by the user also acts as a LIKE wildcard.
                    productCommand.Parameters.AddWithValue("@LookupLike", "%" & lookup & "%")

                    Using reader As SqlDataReader = productCommand.ExecuteReader()
                        ' Exit Sub inside the Using blocks still disposes the reader, command and
                        ' connection.
                        If Not reader.Read() Then
                            ResetStockDoctorView()
                            lblStockDoctorStatus.Text = "لم يتم العثور على الصنف."
                            Exit Sub
                        End If

                        ' The product ID is stored in the field here, before the summary and
                        ' movements load. Later queries, the repair routine and the refresh
                        ' handler all read it.
                        _stockDoctorProductId = Convert.ToInt32(reader("PID"))
                        productCode = reader("ProductCode").ToString().Trim()
                        productName = reader("ProductName").ToString().Trim()
                        barcode = reader("Barcode").ToString().Trim()
                    End Using
                End Using

                ' Both queries take the same @ProductID and run on the already open connection.
                ' The adapters therefore do not open or close it themselves.
                Dim summaryCommand As New SqlCommand(BuildStockDoctorSummaryQuery(), con)
                summaryCommand.Parameters.AddWithValue("@ProductID", _stockDoctorProductId)
                Dim summaryAdapter As New SqlDataAdapter(summaryCommand)
                Dim summaryTable As New DataTable()
                summaryAdapter.Fill(summaryTable)

                ' The movement query builder is passed True, and its result feeds the
                ' RunningBalance count below.
                Dim movementsCommand As New SqlCommand(BuildStockDoctorMovementsQuery(True), con)
                movementsCommand.Parameters.AddWithValue("@ProductID", _stockDoctorProductId)
                Dim movementsAdapter As New SqlDataAdapter(movementsCommand)
                Dim movementsTable As New DataTable()
                movementsAdapter.Fill(movementsTable)

                ' Decoration runs before the tables are cached and bound, so the grids see the
                ' text columns on first bind.
                PrepareStockDoctorSummaryTable(summaryTable)
                PrepareStockDoctorMovementsTable(movementsTable)

                _stockDoctorSummaryTable = summaryTable
                _stockDoctorMovementsTable = movementsTable
            End Using

            dgwStockDoctorSummary.DataSource = _stockDoctorSummaryTable
            dgwStockDoctorMovements.DataSource = _stockDoctorMovementsTable

            Dim currentBalance As Decimal = 0D
            Dim tempBalance As Decimal = 0D
            Dim tempBalanceLoaded As Boolean = False

            ' Sums MovementQty over all summary rows for the displayed current balance, and keeps
            ' the smallest DifferenceQty. For example, rows with DifferenceQty 4, -2 and 1 give
            ' -2. The flag makes the first row seed the minimum instead of starting from zero.
            For Each row As DataRow In _stockDoctorSummaryTable.Rows
                currentBalance += If(row.IsNull("MovementQty"), 0D, Convert.ToDecimal(row("MovementQty")))

                Dim differenceValue As Decimal = If(row.IsNull("DifferenceQty"), 0D, Convert.ToDecimal(row("DifferenceQty")))
                If Not tempBalanceLoaded Then
                    tempBalance = differenceValue
                    tempBalanceLoaded = True
                Else
                    tempBalance = Math.Min(tempBalance, differenceValue)
                End If
            Next

            Dim negativeSteps As Integer = 0
            If _stockDoctorMovementsTable IsNot Nothing Then
                ' DataTable.Select counts movement rows whose RunningBalance is negative. A
                ' missing column throws, which the Catch below handles.
                negativeSteps = _stockDoctorMovementsTable.Select("RunningBalance < 0").Length
            End If

            lblStockDoctorProductCaption.Text = "الصنف: " & productCode &
                If(productName <> "", " - " & productName, "") &
                If(barcode <> "", " | الباركود: " & barcode, "")
            lblStockDoctorMovementBalance.Text = currentBalance.ToString("N2")
            ' With no summary rows the minimum was never seeded, so "0" is shown instead of a
            ' formatted default.
            lblStockDoctorTempBalance.Text = If(tempBalanceLoaded, tempBalance.ToString("N2"), "0")
            lblStockDoctorNegativeSteps.Text = negativeSteps.ToString()
            ' Repair is offered only when some summary row is negative, even if the summed balance
            ' shown is not.
            btnSyncStockDoctorTemp.Enabled = CanRepairStockDoctorProduct()

            ' Priority matches the per-row state text: a negative current balance first, then any
            ' historical dip, found either by negative running steps or by a negative minimum
            ' DifferenceQty.
            If currentBalance < 0D Then
                lblStockDoctorStatus.Text = "يوجد رصيد حالي سالب لهذا الصنف. يمكن إضافة حركة تصحيح، لكن الأفضل مراجعة السبب أولاً."
            ElseIf negativeSteps > 0 OrElse tempBalance < 0D Then
                lblStockDoctorStatus.Text = "لا يوجد سالب حالي، لكن التسلسل التاريخي مرّ على رصيد سالب ويحتاج مراجعة."
            Else
                lblStockDoctorStatus.Text = "لا توجد مشكلة سالبة حالية لهذا الصنف."
            End If
        Catch ex As Exception
            ' Clearing the view here keeps stale grids and labels from an earlier product from
            ' looking current after a failed load.
            ResetStockDoctorView()
            lblStockDoctorStatus.Text = "تعذر تحميل تشخيص الصنف."
            MessageBox.Show(ex.Message, "تشخيص صنف", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


    ''' <summary>
    ''' Inserts one positive adjustment per negative summary row of the diagnosed product, all in
    ''' one transaction. It then reloads the doctor, issues and comparison views so they show the
    ''' new movements.
    ''' </summary>
    Private Sub RepairStockDoctorProduct()
        If _stockDoctorProductId <= 0 OrElse _stockDoctorSummaryTable Is Nothing Then
            MessageBox.Show("شغل التشخيص أولاً ثم أعد المحاولة.", "تشخيص صنف", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        ' Rechecked here because the cached table may have changed since the button was last
        ' enabled.
        If Not CanRepairStockDoctorProduct() Then
            MessageBox.Show("لا يوجد رصيد حالي سالب يحتاج تصحيحًا تلقائيًا لهذا الصنف.", "تشخيص صنف", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        ' Button2 makes the negative answer the default, so pressing Enter does not start the
        ' repair.
        If MessageBox.Show("سيتم إدخال حركة أو أكثر لتصحيح الرصيد الحالي السالب لهذا الصنف فقط." & vbCrLf &
"لن يتم حذف أي حركة قديمة من StockMovement." & vbCrLf &
"هل تريد الاستمرار؟", "تصحيح رصيد الصنف", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then
            Exit Sub
        End If

        Try
            Using con As New SqlConnection(cs)
                con.Open()
                ' If any insert throws, Commit is never reached and disposing the transaction
                ' rolls back every insert made so far. No partial repair is left.
                Using transaction As SqlTransaction = con.BeginTransaction()
                    ' All rows in one run share this reference, stamped to the second, so the
                    ' inserted movements can be grouped later.
                    Dim referenceNo As String = "SQLRUNNER-REPAIR-" & DateTime.Now.ToString("yyyyMMddHHmmss")

                    For Each row As DataRow In _stockDoctorSummaryTable.Rows
                        Dim movementQty As Decimal = If(row.IsNull("MovementQty"), 0D, Convert.ToDecimal(row("MovementQty")))
                        ' Only negative rows are corrected. For example, rows -3, 5 and -1.5
                        ' produce two inserts of 3 and 1.5.
                        If movementQty >= 0D Then Continue For

                        ' Warehouse, barcode and expiry come from the same summary row, so each
                        ' correction lands on the bucket that went negative. A WarehouseID of zero
                        ' or null is passed as Nothing. CType(Nothing, Integer?) keeps If() from
                        ' inferring Integer, which would turn Nothing into 0.
                        StockMovementHelper.ApplyStockChange(cs,
                                                            StockMovementHelper.UnifiedStockChangeType.AdjustmentIn,
                                                            _stockDoctorProductId,
                                                            Math.Abs(movementQty),
                                                            DateTime.Now,
                                                            If(row.IsNull("WarehouseName"), "", row("WarehouseName").ToString()),
                                                            If(row.IsNull("Barcode"), "", row("Barcode").ToString()),
                                                            If(row.IsNull("ExpiryDate"), DBNull.Value, row("ExpiryDate")),
                                                            "",
                                                            "SQL Runner negative balance repair",
                                                            referenceNo,
                                                            Nothing,
                                                            If(Not row.IsNull("WarehouseID") AndAlso Convert.ToInt32(row("WarehouseID")) > 0, Convert.ToInt32(row("WarehouseID")), CType(Nothing, Integer?)),
                                                            "",
                                                            Nothing,
                                                            con,
                                                            transaction,
                                                            False,
                                                            False,
                                                            False,
                                                            False)
                    Next

                    ' Commit happens once, after every row succeeded.
                    transaction.Commit()
                End Using
            End Using

            MessageBox.Show("تمت إضافة حركة تصحيح للصنف بنجاح.", "تصحيح رصيد الصنف", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' LoadStockDoctor reads the lookup textbox again, so the reload diagnoses whatever
            ' text is currently typed.
            LoadStockDoctor()
            LoadStockIssues()
            LoadStockComparison()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "تصحيح رصيد الصنف", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


    ''' <summary>
    ''' Loads the comparison list, then decorates it, caches it, updates counters and applies the
    ''' filter, in that order. A failure resets the comparison view.
    ''' </summary>
    Private Sub LoadStockComparison()
        If Not StockMovementHelper.EnsureStockMovementSchema(cs) Then
            lblStockComparisonStatus.Text = "تعذر تجهيز جدول StockMovement."
            Exit Sub
        End If

        Try
            Dim dt As New DataTable()
            Using con As New SqlConnection(cs)
                con.Open()
                Using da As New SqlDataAdapter(BuildStockComparisonQuery(), con)
                    da.Fill(dt)
                End Using
            End Using

            ' The table is prepared before it is cached, so the summary and filter steps see the
            ' prepared columns.
            PrepareStockComparisonTable(dt)
            _stockComparisonTable = dt
            UpdateStockComparisonSummary(dt)
            ApplyStockComparisonFilter()
        Catch ex As Exception
            ResetStockComparisonView()
            lblStockComparisonStatus.Text = "تعذر تحميل تحليل الرصيد."
            MessageBox.Show(ex.Message, "تحليل الرصيد", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


    ''' <summary>
    ''' Counts rows by DifferenceType and RootCauseCode for the counter labels. Export is enabled
    ''' only when there is at least one row.
    ''' </summary>
    Private Sub UpdateStockComparisonSummary(dt As DataTable)
        Dim totalCount As Integer = dt.Rows.Count
        Dim negativeBalanceCount As Integer = dt.Select("DifferenceType = 'NegativeBalance'").Length
        Dim negativeStepCount As Integer = dt.Select("DifferenceType = 'NegativeStep'").Length
        ' Rows whose root cause is any of the three missing-data codes are counted together in one
        ' figure.
        Dim unsafeCount As Integer = dt.Select("RootCauseCode = 'MissingReference' OR RootCauseCode = 'MissingBarcode' OR RootCauseCode = 'MissingExpiry'").Length

        lblStockComparisonDiffCount.Text = totalCount.ToString()
        lblStockComparisonTempOnlyCount.Text = negativeBalanceCount.ToString()
        lblStockComparisonMovementOnlyCount.Text = negativeStepCount.ToString()
        lblStockComparisonUnsafeCount.Text = unsafeCount.ToString()
        btnExportStockComparison.Enabled = (totalCount > 0)

        ' The status label is set only for the empty case; otherwise it keeps its current text.
        If totalCount = 0 Then
            lblStockComparisonStatus.Text = "لا توجد تنبيهات حالية في StockMovement."
        End If
    End Sub


    ''' <summary>
    ''' Fills the issues grid from the issues query, sorted by product code and barcode. The result
    ''' is cached in _stockIssuesTable, which RunSafeStockRepair works from.
    ''' </summary>
    Private Sub LoadStockIssues()
        If Not StockMovementHelper.EnsureStockMovementSchema(cs) Then
            lblStockIssuesStatus.Text = "تعذر تجهيز جدول حركات المخزون."
            Exit Sub
        End If

        Try
            Dim dt As New DataTable()

            Using con As New SqlConnection(cs)
                con.Open()
                Using da As New SqlDataAdapter(BuildStockIssuesQuery(), con)
                    da.Fill(dt)
                End Using
            End Using

            ' Sorting the DefaultView and calling ToTable gives a new table already in sorted
            ' order, which replaces the unsorted one.
            If dt.Columns.Contains("ProductCode") Then
                dt.DefaultView.Sort = "ProductCode ASC, Barcode ASC"
                dt = dt.DefaultView.ToTable()
            End If

            ' The sorted copy is both cached and bound, so repair selection and the grid see the
            ' same rows.
            _stockIssuesTable = dt
            dgwStockIssues.DataSource = dt

            UpdateStockIssuesSummary(dt)

        Catch ex As Exception
            ResetStockIssuesView()
            lblStockIssuesStatus.Text = "تعذر تحميل مشاكل الاستوك."
            MessageBox.Show(ex.Message, "مشاكل الاستوك", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Computes the counters for the issues tab and enables safe repair only when at least one row
    ''' has CanSafeRepair set.
    ''' </summary>
    Private Sub UpdateStockIssuesSummary(dt As DataTable)

        ' Single quotes in the issue-type constants are doubled so the value stays a valid string
        ' literal in the DataTable filter expression.
        Dim tempNegativeCount As Integer = dt.Select("IssueType = '" & IssueTypeNegativeStep.Replace("'", "''") & "'").Length
        Dim movementNegativeCount As Integer = dt.Select("IssueType = '" & IssueTypeNegativeCurrent.Replace("'", "''") & "'").Length
        ' Only rows with CanSafeRepair true count; rows where it is null or false are excluded.
        Dim repairableCount As Integer = dt.Select("CanSafeRepair = true").Length

        lblTempNegativeCount.Text = tempNegativeCount.ToString()
        lblMovementNegativeCount.Text = movementNegativeCount.ToString()
        lblRepairableCount.Text = repairableCount.ToString()

        btnSafeRepairStockIssues.Enabled = (repairableCount > 0)

        ' The timestamp shows when this summary ran, in a 12-hour format with the AM/PM
        ' designator.
        If dt.Rows.Count = 0 Then
            lblStockIssuesStatus.Text = "لا توجد مشاكل سالبة حرجة حالياً."
        Else
            lblStockIssuesStatus.Text = "تم العثور على " & dt.Rows.Count.ToString() & " حالة حرجة. آخر تحديث: " & DateTime.Now.ToString("yyyy/MM/dd hh:mm tt")
        End If
    End Sub

    ''' <summary>
    ''' Inserts positive adjustments for cached issue rows that are both marked safe to repair and
    ''' have a negative MovementQty, all in one transaction. It then reloads the views.
    ''' </summary>
    Private Sub RunSafeStockRepair()

        If _stockIssuesTable Is Nothing OrElse _stockIssuesTable.Rows.Count = 0 Then
            MessageBox.Show("لا توجد مشاكل محملة حالياً.", "مشاكل الاستوك", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        ' Rows are chosen from the cached table as loaded, not re-queried, so a refresh should
        ' come before repair if data may have changed.
        Dim repairableRows() As DataRow = _stockIssuesTable.Select("CanSafeRepair = true")

        If repairableRows.Length = 0 Then
            MessageBox.Show("لا توجد حالات قابلة للإصلاح الآمن حالياً.", "مشاكل الاستوك", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        If MessageBox.Show("سيتم إصلاح الحالات القابلة للإصلاح الآمن فقط." & vbCrLf &
                            "سيتم إدخال حركات تسوية جديدة فقط بدون حذف أو تعديل الحركات القديمة." & vbCrLf &
                            "هل تريد الاستمرار؟", "إصلاح آمن", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then
            Exit Sub
        End If

        Dim repairedCount As Integer = 0
        Try
            Using con As New SqlConnection(cs)
                con.Open()
                Using tx As SqlTransaction = con.BeginTransaction()

                    ' One reference for the whole batch, stamped to the second, as in the
                    ' single-product repair.
                    Dim referenceNo As String = "SQLRUNNER-REPAIR-" & DateTime.Now.ToString("yyyyMMddHHmmss")

                    For Each row As DataRow In repairableRows
                        Dim missingQty As Decimal = If(row.IsNull("MovementQty"), 0D, Convert.ToDecimal(row("MovementQty")))
                        ' A row marked repairable but with a zero or positive quantity is skipped
                        ' and not counted in repairedCount.
                        If missingQty >= 0D Then Continue For

                        ' Unlike the doctor repair, the product ID comes from each row, and the
                        ' barcode is trimmed before insert.
                        StockMovementHelper.ApplyStockChange(cs,
                                                            StockMovementHelper.UnifiedStockChangeType.AdjustmentIn,
                                                            Convert.ToInt32(row("ProductID")),
                                                            Math.Abs(missingQty),
                                                            DateTime.Now,
                                                            If(row.IsNull("WarehouseName"), "", row("WarehouseName").ToString()),
                                                            If(row.IsNull("Barcode"), "", row("Barcode").ToString().Trim()),
                                                            If(row.IsNull("ExpiryDate"), DBNull.Value, row("ExpiryDate")),
                                                            "",
                                                            "SQL Runner negative balance repair",
                                                            referenceNo,
                                                            Nothing,
                                                            If(Not row.IsNull("WarehouseID") AndAlso Convert.ToInt32(row("WarehouseID")) > 0, Convert.ToInt32(row("WarehouseID")), CType(Nothing, Integer?)),
                                                            "",
                                                            Nothing,
                                                            con,
                                                            tx,
                                                            False,
                                                            False,
                                                            False,
                                                            False)

                        ' Counts only inserted adjustments, so the message reports corrections
                        ' made, not rows selected.
                        repairedCount += 1
                    Next
                    ' Committed once after the loop; an exception before here rolls back all
                    ' inserts when the transaction is disposed.
                    tx.Commit()
                End Using
            End Using

            MessageBox.Show("تمت إضافة تسويات آمنة لعدد " & repairedCount.ToString() & " حالة.", "إصلاح آمن", MessageBoxButtons.OK, MessageBoxIcon.Information)
            LoadStockIssues()
            LoadStockComparison()
            ' The doctor reloads only if a product was diagnosed earlier; otherwise it would
            ' report the empty-lookup status.
            If _stockDoctorProductId > 0 Then
                LoadStockDoctor()
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "خطأ أثناء الإصلاح الآمن", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Access is checked before any UI setup, and the form closes if it is refused. On success
    ''' every view is reset first and then the issues, comparison and legacy lists are loaded.
    ''' </summary>
    Private Sub frmSqlQueryRunner_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' RequestAccess runs only when the flag is not already set, so a granted state skips the
        ' prompt.
        If Not accessGranted Then
            accessGranted = RequestAccess()
        End If
        If accessGranted = False Then
            Me.Close()
            Exit Sub
        End If

        ' The legacy tab is initialised before its view is reset and loaded.
        EnsureLegacyReconciliationTabInitialized()
        ApplyGridStyles()
        ResetForm()
        ResetStockIssuesView()
        ResetStockDoctorView()
        ResetStockComparisonView()
        ResetLegacyReconciliationView()
        LoadStockIssues()
        LoadStockComparison()
        LoadLegacyReconciliationIssues()

    End Sub

    ''' <summary>
    ''' Clearing the flag makes the next Load call RequestAccess again.
    ''' </summary>
    Private Sub frmSqlQueryRunner_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        accessGranted = False
    End Sub

    Private Sub btnExecute_Click(sender As Object, e As EventArgs) Handles btnExecute.Click
        ExecuteQuery()
    End Sub

    Private Sub btnClear_Click(sender As Object, e As EventArgs) Handles btnClear.Click
        ResetForm()
    End Sub

    ''' <summary>
    ''' Refreshes the issues and comparison lists, and the doctor view only when a product was
    ''' diagnosed before.
    ''' </summary>
    Private Sub btnRefreshStockIssues_Click(sender As Object, e As EventArgs) Handles btnRefreshStockIssues.Click
        LoadStockIssues()
        LoadStockComparison()
        ' LoadStockDoctor uses the textbox text, not the stored ID, so edited text changes which
        ' product is reloaded.
        If _stockDoctorProductId > 0 Then
            LoadStockDoctor()
        End If
    End Sub

    Private Sub btnSafeRepairStockIssues_Click(sender As Object, e As EventArgs) Handles btnSafeRepairStockIssues.Click
        RunSafeStockRepair()
    End Sub

    ''' <summary>
    ''' Tints each issues row by the text in its safe-repair cell: one tint when it equals the
    ''' available marker, another for every other value, including empty.
    ''' </summary>
    Private Sub dgwStockIssues_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles dgwStockIssues.DataBindingComplete

        For Each row As DataGridViewRow In dgwStockIssues.Rows
            ' If() turns a Nothing cell value into an empty string before ToString, so unbound
            ' cells get the second tint.
            Dim safeRepairState As String = If(row.Cells("colSafeRepairState").Value, "").ToString()

            If safeRepairState = "متاح" Then
                row.DefaultCellStyle.BackColor = Color.FromArgb(237, 249, 241)
            Else
                row.DefaultCellStyle.BackColor = Color.FromArgb(255, 243, 243)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Tints comparison rows by priority: negative balance, then negative step, then
    ''' auto-repairable, else the default tint.
    ''' </summary>
    Private Sub dgwStockComparison_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles dgwStockComparison.DataBindingComplete

        For Each row As DataGridViewRow In dgwStockComparison.Rows
            Dim diffType As String = String.Empty
            Dim canAutoRepair As Boolean = False

            ' Column presence and DBNull are checked, so rows that are not bound to a DataRowView,
            ' or that lack these columns, fall through to the default tint.
            If row.DataBoundItem IsNot Nothing AndAlso TypeOf row.DataBoundItem Is DataRowView Then
                Dim drv As DataRowView = DirectCast(row.DataBoundItem, DataRowView)

                If drv.Row.Table.Columns.Contains("DifferenceType") AndAlso Not IsDBNull(drv("DifferenceType")) Then
                    diffType = drv("DifferenceType").ToString()
                End If

                If drv.Row.Table.Columns.Contains("CanAutoRepair") AndAlso Not IsDBNull(drv("CanAutoRepair")) Then
                    canAutoRepair = CBool(drv("CanAutoRepair"))
                End If
            End If

            ' DifferenceType is checked before CanAutoRepair, so a negative row keeps its warning
            ' tint even when it is auto-repairable.
            If diffType = "NegativeBalance" Then
                row.DefaultCellStyle.BackColor = Color.FromArgb(255, 232, 232)
            ElseIf diffType = "NegativeStep" Then
                row.DefaultCellStyle.BackColor = Color.FromArgb(255, 248, 232)
            ElseIf canAutoRepair Then
                row.DefaultCellStyle.BackColor = Color.FromArgb(245, 250, 255)
            Else
                row.DefaultCellStyle.BackColor = Color.FromArgb(255, 243, 243)
            End If
        Next

    End Sub

    Private Sub btnAnalyzeStockDoctor_Click(sender As Object, e As EventArgs) Handles btnAnalyzeStockDoctor.Click
        LoadStockDoctor()
    End Sub

    ''' <summary>
    ''' This button runs the single-product repair, and its enabled state comes from
    ''' CanRepairStockDoctorProduct after each diagnosis.
    ''' </summary>
    Private Sub btnSyncStockDoctorTemp_Click(sender As Object, e As EventArgs) Handles btnSyncStockDoctorTemp.Click
        RepairStockDoctorProduct()
    End Sub

End Class
