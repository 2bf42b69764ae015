Imports System.Data.SqlClient
Imports System.Globalization

' "تنفيذ التحويل": runs the migration the screen prepares, entity by entity in the plan's order,
' and the table helpers of the receiving-database reset.
Partial Public Class frmDataMigrationCenter

    ''' <summary>
    ''' Click handler for the migration run. Before anything changes, it checks the source program
    ''' and inputs, resolves the plan, and loads the schema and product rows. Only after the user
    ''' confirms does it pause automatic accounting and run each planned entity. Any exception
    ''' thrown inside the Try ends in the Catch below, so this Async Sub reports failures in the log
    ''' and a dialog.
    ''' </summary>
    Private Async Sub btnStartMigration_Click(sender As Object, e As EventArgs) Handles btnStartMigration.Click
        If Not EnsureSupportedSourceProgramSelected() Then Return
        If Not ValidateSourceInputs() Then Return

        Dim userSelected = GetCheckedTargetEntities()
        ' The resolved plan can hold entities the user did not tick; GetAutoAddedTargetEntities
        ' compares the two so the confirmation can list them. An empty plan stops here with only
        ' an information message.
        Dim plan = BuildResolvedTargetEntityExecutionPlan(userSelected)
        If plan.Count = 0 Then
            MessageBox.Show("اختر البيانات المطلوب تحويلها أولًا.", "تحويل البيانات", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        ' Set only once the user has confirmed. The returns before that point leave it False, so
        ' the Finally does not call SetMigrationRunning(False) or clear the accounting pause for a
        ' run that never started.
        Dim migrating As Boolean = False
        Try
            UseWaitCursor = True
            AppendLog("تجهيز التحويل...", True)
            Dim schema As SourceSchemaInfo = Nothing
            Dim productRows As List(Of SourceProductMigrationRow) = Nothing
            ' The schema is read only when units or products are planned. Otherwise it stays
            ' Nothing, and only the units migration receives it.
            If plan.Contains(TargetEntityUnits) OrElse plan.Contains(TargetEntityProducts) Then
                schema = GetSourceSchemaInfo()
                UpdateSchemaStatus(schema)
            End If
            ' Product rows are loaded once, before confirmation. The same list feeds
            ' ExecuteUnitsMigration and ExecuteProductsMigration, and its count goes into the
            ' confirmation text.
            If plan.Contains(TargetEntityProducts) Then
                If Not schema.CanImportProducts Then
                    Throw New InvalidOperationException("لا يمكن تحويل الأصناف قبل اكتمال الجداول المطلوبة: " & GetProductSchemaRequirementText())
                End If
                productRows = LoadEligibleSourceProducts(schema)
                If productRows.Count = 0 Then
                    AppendLog(GetNoEligibleProductsLogMessage(), False)
                    MessageBox.Show(GetNoEligibleProductsDialogMessage(), "تحويل البيانات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return
                End If
            End If
            ' The wait cursor is turned off while the confirmation dialog waits for the user, then
            ' turned back on when work starts.
            UseWaitCursor = False

            ' When products are not planned, the count is passed as an empty Integer?, not as 0.
            Dim confirmation As String = BuildSelectedTargetEntityConfirmationMessage(plan, GetAutoAddedTargetEntities(userSelected, plan),
                                                                                     If(productRows Is Nothing, CType(Nothing, Integer?), productRows.Count))
            If MessageBox.Show(confirmation, "تحويل البيانات", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
                AppendLog("تم إلغاء التحويل.", False)
                Return
            End If

            migrating = True
            SetMigrationRunning(True)
            UseWaitCursor = True
            ' The pause runs on a worker thread so the form keeps repainting while it waits, with
            ' 120 passed as its argument. If it returns False the run throws. Because migrating is
            ' already True, the Finally still clears the paused flag and the running state.
            If Not Await Task.Run(Function() AccountingOperationalPostingHelper.PauseAutomaticAccounting(120)) Then
                Throw New InvalidOperationException("الترحيل المحاسبي التلقائي لسه شغال على القاعدة؛ استنى دقيقة وأعد التحويل.")
            End If

            ' Entities run one at a time in plan order. If one throws, the loop stops and the
            ' entities after it do not run.
            For Each entity As String In plan
                AppendLog("", False)
                AppendLog("===== " & entity & " =====", False)
                Select Case entity
                    Case TargetEntityCustomerPaymentsOnly
                        ExecuteCustomerPaymentsOnlyMigration(LoadSourceCustomerPayments())
                    Case TargetEntityCashBanksAndPos
                        ' Finance accounts are read from the source connection and written to the
                        ' log as a preview. They are then turned into rows and imported into the
                        ' target, which returns the count that is logged.
                        Dim accounts = GeniusFinanceMigration.LoadGeniusFinanceAccounts(BuildSourceConnectionString())
                        AppendFinanceMigrationPreview(accounts)
                        Dim imported As Integer = GeniusFinanceMigration.ImportGeniusFinanceAccounts(GetTargetConnectionString(), GeniusFinanceMigration.BuildGeniusFinanceRows(accounts))
                        AppendLog("الخزن والبنوك ونقاط البيع: تم نقل " & imported.ToString("N0", CultureInfo.InvariantCulture) & " حساب.", False)
                    Case TargetEntityCompanyProfile
                        ExecuteCompanyProfileMigration()
                    Case TargetEntityWarehouses
                        ExecuteWarehousesMigration()
                    Case TargetEntityUnits
                        ExecuteUnitsMigration(schema, productRows)
                    Case TargetEntityCustomers
                        ExecuteCustomersMigration()
                        ' Customer addresses are imported only for the Rx source, and only after
                        ' its customers.
                        If IsRxSelected Then RxImportCustomerAddresses()
                    Case TargetEntityCustomerCurrentBalances
                        ExecuteCustomerCurrentBalanceMigration()
                    Case TargetEntityCustomerOriginDiscounts
                        ExecuteCustomerOriginDiscountMigration()
                    Case TargetEntitySuppliers
                        ' No Case below handles TargetEntitySupplierCurrentBalances, so that
                        ' entity acts only through this flag passed to the suppliers migration.
                        ExecuteSuppliersMigration(plan.Contains(TargetEntitySupplierCurrentBalances))
                    Case TargetEntityProducts
                        ' For sources other than Rx, the five lookup definition migrations run
                        ' before ExecuteProductsMigration.
                        If Not IsRxSelected Then
                            ExecuteScientificGroupsMigration()
                            ExecuteProductDescriptionsMigration()
                            ExecuteUsageCausesMigration()
                            ExecuteActiveIngredientsMigration()
                            ExecuteProducerCompaniesMigration()
                        End If
                        ExecuteProductsMigration(productRows)
                    Case TargetEntityOpeningStockByExpiry
                        ' Opening stock is the only step that is awaited; every other Case runs
                        ' synchronously on the UI thread.
                        Await ExecuteOpeningStockMigrationAsync()
                    Case TargetEntityAccountingStart
                        StartAccountingAfterMigration()
                End Select
            Next

            lblStatusValue.Text = "اكتمل التحويل"
            AppendLog("", False)
            AppendLog("اكتمل التحويل.", False)
            MessageBox.Show("اكتمل التحويل.", "تحويل البيانات", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            lblStatusValue.Text = "فشل التحويل"
            AppendLog("فشل التحويل: " & ex.Message, False)
            MessageBox.Show(ex.Message, "تحويل البيانات", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' The progress bar goes back to Blocks on every exit path. The accounting pause is
            ' ended by clearing the helper's flag directly.
            progressMigration.Style = ProgressBarStyle.Blocks
            If migrating Then
                AccountingOperationalPostingHelper.AutomaticAccountingPaused = False
                SetMigrationRunning(False)
            End If
            UseWaitCursor = False
        End Try
    End Sub

    ''' <summary>
    ''' Starts accounting from today with a provisional opening of the moved balances, when every
    ''' stock line has a cost and a unit factor; otherwise the start day is saved and the lines are
    ''' left for the accounting start wizard.
    ''' </summary>
    Private Sub StartAccountingAfterMigration()
        Dim targetConnectionString As String = GetTargetConnectionString()
        Dim state = AccountingStartWizardHelper.ReadAccountingStartState(targetConnectionString)
        ' If accounting is already running on the target, the start day is left as it is.
        If state.Running Then
            AppendLog("المحاسبة شغالة بالفعل على القاعدة؛ لم يتم تغيير البداية.", False)
            Return
        End If
        Dim reviewer As String = FinanceRuntimeContext.LoggedInUserId()
        ' An empty logged-in user id falls back to "admin", and an empty branch name falls back to
        ' the main branch text.
        If reviewer = "" Then reviewer = "admin"
        ' The start is prepared before the draft is read, so the start day stays saved even when
        ' the check below finds problem lines.
        AccountingAutomationHelper.PrepareImportedAccountingStart(targetConnectionString, Date.Today, If(state.BranchName <> "", state.BranchName, "الفرع الرئيسي"), reviewer)
        Dim draft As DataSet = AccountingStartWizardHelper.PrepareAccountingStartDraft(targetConnectionString)
        ' A line counts as a problem when StockLineProblem returns any non-empty text. A single
        ' problem line stops the whole draft from being posted.
        Dim problems = draft.Tables("Lines").Rows.Cast(Of DataRow)().Where(Function(r) AccountingStartWizardHelper.StockLineProblem(r) <> "").ToList()
        If problems.Count > 0 Then
            AppendLog("بدء المحاسبة: تم حفظ يوم البداية " & Date.Today.ToString("yyyy/MM/dd", CultureInfo.InvariantCulture) & "، لكن " & problems.Count.ToString("N0", CultureInfo.InvariantCulture) & " صنف ناقصهم تكلفة أو وحدة؛ كمّلهم من شاشة بدء الحسابات.", False)
            Return
        End If
        Dim journalId As Integer = AccountingStartWizardHelper.StartAccountingFromDraft(targetConnectionString, draft, reviewer)
        AppendLog("بدء المحاسبة: تم تسجيل الافتتاحي المؤقت بالقيد " & journalId.ToString(CultureInfo.InvariantCulture) & " تحت مراجعة المحاسب.", False)
    End Sub

    ''' <summary>
    ''' TRUNCATE empties a table at once when no foreign key points at it; otherwise the caller
    ''' deletes in batches.
    ''' </summary>
    Private Function TryTruncateTableForReset(connection As SqlConnection, tableName As String) As Boolean
        Return TryTruncateTableForReset(connection, Nothing, tableName)
    End Function

    ''' <summary>
    ''' The overload above passes Nothing, so its check and truncate run outside any transaction.
    ''' </summary>
    Private Function TryTruncateTableForReset(connection As SqlConnection, transaction As SqlTransaction, tableName As String) As Boolean
        ' Counts foreign keys in the database that reference this table. For example, one
        ' referencing foreign key makes the function return False without touching any rows.
        Using command As New SqlCommand("SELECT COUNT(*) FROM sys.foreign_keys WHERE referenced_object_id = OBJECT_ID(@Table)", connection, transaction)
            command.Parameters.AddWithValue("@Table", "dbo." & tableName)
            If Convert.ToInt32(command.ExecuteScalar()) > 0 Then Return False
        End Using
        ExecuteMigrationResetNonQuery(connection, transaction, "TRUNCATE TABLE dbo." & EscapeSqlIdentifier(tableName), "تفريغ الجدول " & tableName)
        Return True
    End Function

    ''' <summary>
    ''' Turns the constraints of each table off or back on. Turning on runs in a Finally, so a table
    ''' that fails is logged and the rest still get their constraints back.
    ''' </summary>
    Private Sub ToggleConstraintsWithLogging(connection As SqlConnection, tableNames As IEnumerable(Of String), enable As Boolean)
        ' When disabling, the first failing table throws and the remaining tables are not touched.
        ' When enabling, each table's failure is caught and logged, and the loop moves on to the
        ' next table.
        For Each tableName As String In tableNames
            ' WITH CHECK makes SQL Server re-validate the existing rows when constraints are
            ' turned back on. Rows that break a constraint make that table's statement fail, and
            ' the failure is logged below.
            Dim sql As String = "ALTER TABLE dbo." & EscapeSqlIdentifier(tableName) & If(enable, " WITH CHECK CHECK CONSTRAINT ALL", " NOCHECK CONSTRAINT ALL")
            If Not enable Then
                ExecuteMigrationResetNonQuery(connection, sql, "تعطيل القيود على " & tableName)
                Continue For
            End If
            Try
                ExecuteMigrationResetNonQuery(connection, sql, "تفعيل القيود على " & tableName)
            Catch ex As Exception
                AppendLog("تعذر إعادة تفعيل القيود على " & tableName & ": " & ex.Message, False)
            End Try
        Next
    End Sub

End Class
