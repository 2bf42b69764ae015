' Previews a migration and keeps the checked list of target entities consistent with their
' dependencies. A check change goes through clbTargetEntities_ItemCheck, which unchecks dependents
' when something is unchecked, and then queues ApplySmartTargetEntitySelectionRules. That method
' re-resolves the whole selection with ResolveTargetEntityDependencies and rewrites the check
' states. The shared _isAdjustingTargetEntitySelection flag stops ItemCheck from reacting while
' code is setting checks itself. The execution plan, auto-added list and confirmation text are all
' built from that same resolution, and the template loaders fill the mapping grids with source
' table names chosen by the selected source program.
Partial Public Class frmDataMigrationCenter
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Both guards run before the wait cursor is set, so a rejected click leaves the form
    ''' untouched. Each branch below appends to the log rather than clearing it, so one preview can
    ''' stack several sections.
    ''' </summary>
    Private Sub btnPreviewMigration_Click(sender As Object, e As EventArgs) Handles btnPreviewMigration.Click
        If Not EnsureSupportedSourceProgramSelected() Then Return
        If Not ValidateSourceInputs() Then Return

        Try
            Me.UseWaitCursor = True
            AppendLog("جاري تجهيز معاينة الأصناف المؤهلة للتحويل...", True)
            ' The payments-only preview ends the method only when it is the single checked entity.
            ' If other entities are also checked, the code falls through to the checks below.
            If GetCheckedTargetEntities().Contains(TargetEntityCustomerPaymentsOnly) Then
                Dim sourceCustomerPayments = LoadSourceCustomerPayments()
                AppendLog("معاينة طرق الدفع: " & sourceCustomerPayments.Rows.Count.ToString() & " عميل بكود وطريقة دفع معروفة. سيتم تحديث المطابقين فقط.", False)
                If GetCheckedTargetEntities().Count = 1 Then
                    lblStatusValue.Text = "المعاينة جاهزة"
                    Return
                End If
            End If
            ' SetEquals needs the selection to be exactly the cash/banks entity. With
            ' payments-only and cash/banks both checked, the count is 2, so neither early return
            ' fires and the product schema preview runs instead.
            If GetCheckedTargetEntities().SetEquals({TargetEntityCashBanksAndPos}) Then
                Dim financeAccounts = GeniusFinanceMigration.LoadGeniusFinanceAccounts(BuildSourceConnectionString())
                AppendFinanceMigrationPreview(financeAccounts)
                lblStatusValue.Text = "المعاينة جاهزة"
                Return
            End If

            ' Products are the default preview, so any selection not caught above needs a schema
            ' that can import products. Otherwise the preview fails.
            Dim sourceSchema = GetSourceSchemaInfo()
            UpdateSchemaStatus(sourceSchema)
            AppendSchemaSummary(sourceSchema)

            If Not sourceSchema.CanImportProducts Then
                ' Throwing here lands in the Catch below, which sets the failure status, logs the
                ' message and shows it in a message box.
                Throw New InvalidOperationException("لا يمكن معاينة الأصناف قبل اكتمال الجداول المطلوبة: " & GetProductSchemaRequirementText())
            End If

            Dim eligibleRows = LoadEligibleSourceProducts(sourceSchema)
            progressMigration.Value = 0

            AppendLog("عدد الأصناف المؤهلة: " & eligibleRows.Count.ToString("N0", Globalization.CultureInfo.InvariantCulture), False)
            AppendLog(GetProductEligibilitySummaryText(), False)
            If eligibleRows.Count = 0 Then
                AppendLog(GetNoEligibleProductsLogMessage(), False)
            Else
                AppendLog("", False)
                AppendLog("أمثلة من الأصناف التي سيتم تحويلها:", False)
                ' At most 20 sample rows are logged, numbered from 1. With 7 eligible rows, all 7
                ' appear as 1. to 7.; with 500 rows, only the first 20 appear.
                Dim previewCount = Math.Min(eligibleRows.Count, 20)
                For i As Integer = 0 To previewCount - 1
                    Dim row = eligibleRows(i)
                    AppendLog(String.Format(Globalization.CultureInfo.InvariantCulture, "{0}. {1} | عربي: {2} | English: {3}", i + 1, row.ProductCode, SafePreviewText(row.NameAr), SafePreviewText(row.NameEn)), False)
                Next
            End If
            ' The RX preview is added after the product samples, and only on this product path;
            ' the two early returns skip it.
            If IsRxSelected Then
                RxAppendPreview()
            End If

            lblStatusValue.Text = "المعاينة جاهزة"
        Catch ex As Exception
            lblStatusValue.Text = "فشل المعاينة"
            AppendLog("تعذر تنفيذ المعاينة: " & ex.Message, False)
            MessageBox.Show(ex.Message, "خطأ", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Finally also runs on the early Return statements above, so the cursor is reset on
            ' every exit path.
            Me.UseWaitCursor = False
        End Try
    End Sub

    ''' <summary>
    ''' _migrationRunning is also read by MigrationFormClosing, so this method both locks the
    ''' controls and blocks closing the window. Pass False when the run ends to unlock both.
    ''' </summary>
    Private Sub SetMigrationRunning(running As Boolean)
        _migrationRunning = running
        btnStartMigration.Enabled = Not running
        btnPreviewMigration.Enabled = Not running
        btnSaveTemplate.Enabled = Not running
        btnClose.Enabled = Not running

        ' Every tab except tabRun is disabled so the user can still watch the run's progress and
        ' log.
        For Each tab As TabPage In tabMain.TabPages
            If tab IsNot tabRun Then
                tab.Enabled = Not running
            End If
        Next
    End Sub

    Private Sub MigrationFormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' This cancels every close while a run is in progress, including the title-bar close
        ' button, which btnClose's disabled state does not cover.
        If _migrationRunning Then
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Sets a fixed default selection. Everything is unchecked first, so only the entities set to
    ''' True below end up checked. Entities missing from the list are skipped silently by
    ''' SetCheckedEntity.
    ''' </summary>
    Private Sub ApplyTemporaryScopeSelection()
        If clbTargetEntities Is Nothing Then Return

        ' With the flag set, the nested ItemCheck events return at once, so no dependency cascade
        ' or queued rule pass runs during the reset.
        _isAdjustingTargetEntitySelection = True
        Try
            For i As Integer = 0 To clbTargetEntities.Items.Count - 1
                clbTargetEntities.SetItemChecked(i, False)
            Next

            SetCheckedEntity(TargetEntityCompanyProfile, False)
            SetCheckedEntity(TargetEntityWarehouses, True)
            SetCheckedEntity(TargetEntityUnits, True)
            SetCheckedEntity(TargetEntityMainCategories, False)
            SetCheckedEntity(TargetEntitySubCategories, False)
            SetCheckedEntity(TargetEntityProducts, True)
            SetCheckedEntity(TargetEntityOpeningBalances, False)
            SetCheckedEntity(TargetEntityOpeningStockByExpiry, True)
            SetCheckedEntity(TargetEntityCustomerPaymentsOnly, False)
            SetCheckedEntity(TargetEntityCustomers, True)
            SetCheckedEntity(TargetEntityCustomerCurrentBalances, True)
            SetCheckedEntity(TargetEntityCustomerOriginDiscounts, False)
            SetCheckedEntity(TargetEntitySuppliers, True)
            SetCheckedEntity(TargetEntitySupplierCurrentBalances, True)
            SetCheckedEntity(TargetEntityAccountingStart, True)
            SetCheckedEntity(TargetEntitySalesRepresentatives, False)
            ' Cash/banks is checked only for program 1, matching IsTargetEntitySupported.
            SetCheckedEntity(TargetEntityCashBanksAndPos, IsProgram1Selected)
        Finally
            _isAdjustingTargetEntitySelection = False
        End Try
    End Sub

    ''' <summary>
    ''' ItemCheck fires before the new state is committed, so CheckedItems still shows the old state
    ''' here. That is why the follow-up rule pass is posted with BeginInvoke instead of run
    ''' directly.
    ''' </summary>
    Private Sub clbTargetEntities_ItemCheck(sender As Object, e As ItemCheckEventArgs) Handles clbTargetEntities.ItemCheck
        If _isAdjustingTargetEntitySelection OrElse clbTargetEntities Is Nothing Then Return
        If e.Index < 0 Then Return

        Dim changedEntity = clbTargetEntities.Items(e.Index).ToString()

        ' Unchecking an entity also unchecks every other checked entity whose resolved
        ' dependencies include it. For example, unchecking Units removes Products and Opening
        ' stock by expiry, because resolving Opening stock pulls in Products and then Units.
        If e.NewValue = CheckState.Unchecked Then
            ' SetItemChecked inside the loop raises ItemCheck again; the flag makes those nested
            ' calls return at the first line.
            _isAdjustingTargetEntitySelection = True
            Try
                For i As Integer = 0 To clbTargetEntities.Items.Count - 1
                    If i = e.Index OrElse Not clbTargetEntities.GetItemChecked(i) Then Continue For

                    Dim checkedEntity = clbTargetEntities.Items(i).ToString()
                    If ResolveTargetEntityDependencies({checkedEntity}).Contains(changedEntity) Then
                        clbTargetEntities.SetItemChecked(i, False)
                    End If
                Next
            Finally
                _isAdjustingTargetEntitySelection = False
            End Try
        End If

        ' Checking accounting start is handled after the event, once the check is committed. The
        ' deferred call checks the recommended set and then runs the normal rule pass. Without a
        ' window handle, nothing extra is checked.
        If e.NewValue = CheckState.Checked AndAlso String.Equals(changedEntity, TargetEntityAccountingStart, StringComparison.OrdinalIgnoreCase) AndAlso IsHandleCreated Then
            BeginInvoke(New MethodInvoker(Sub()
                                              _isAdjustingTargetEntitySelection = True
                                              Try
                                                  For Each entity In AccountingStartRecommended()
                                                      SetCheckedEntity(entity, True)
                                                  Next
                                              Finally
                                                  _isAdjustingTargetEntitySelection = False
                                              End Try

                                              ApplySmartTargetEntitySelectionRules()
                                          End Sub))
        End If

        ' Setting e.NewValue cancels the check before it is committed. The message box is posted
        ' so it does not open in the middle of the check event.
        If e.NewValue = CheckState.Checked AndAlso Not IsTargetEntitySupported(changedEntity) Then
            e.NewValue = CheckState.Unchecked
            lblStatusValue.Text = "عنصر غير مدعوم"
            If IsHandleCreated AndAlso Not IsDisposed Then
                BeginInvoke(New MethodInvoker(Sub()
                                                  MessageBox.Show(
                                                      "اختيار '" & changedEntity & "' غير مدعوم في نسخة التحويل الحالية.",
                                                      "تحويل البيانات",
                                                      MessageBoxButtons.OK,
                                                      MessageBoxIcon.Information)
                                              End Sub))
            End If
            ' The early return skips the rule pass, because the selection has not changed.
            Return
        End If

        ' Every accepted change, checked or unchecked, ends in a deferred full re-resolution of
        ' the selection.
        QueueApplySmartTargetEntitySelectionRules()
    End Sub

    ''' <summary>
    ''' This is the set checked together with accounting start. Cash/banks is added only for program
    ''' 1, the same rule IsTargetEntitySupported applies, so the rule pass will not drop it again.
    ''' </summary>
    Private Function AccountingStartRecommended() As List(Of String)
        Dim entities As New List(Of String) From {
            TargetEntityWarehouses,
            TargetEntityProducts,
            TargetEntityOpeningStockByExpiry,
            TargetEntityCustomers,
            TargetEntityCustomerCurrentBalances,
            TargetEntitySuppliers,
            TargetEntitySupplierCurrentBalances
        }

        If IsProgram1Selected Then
            entities.Add(TargetEntityCashBanksAndPos)
        End If

        Return entities
    End Function

    ''' <summary>
    ''' Only the first case-insensitive match is changed. If the text is not in the list, nothing
    ''' happens.
    ''' </summary>
    Private Sub SetCheckedEntity(entityText As String, isChecked As Boolean)
        For i As Integer = 0 To clbTargetEntities.Items.Count - 1
            If String.Equals(clbTargetEntities.Items(i).ToString(), entityText, StringComparison.OrdinalIgnoreCase) Then
                clbTargetEntities.SetItemChecked(i, isChecked)
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Each loader clears its own grid before filling it, so reloading does not duplicate rows.
    ''' </summary>
    Private Sub LoadTemporaryMappingTemplate()
        LoadMainTablesTemplate()
        LoadRelatedTablesTemplate()
        LoadMainFieldsTemplate()
        LoadRelatedFieldsTemplate()
    End Sub

    ''' <summary>
    ''' Each grid is checked for Nothing on its own, so a form missing some grids can still clear
    ''' the rest.
    ''' </summary>
    Private Sub ClearTemporaryMappingTemplate()
        If dgvMainTables IsNot Nothing Then dgvMainTables.Rows.Clear()
        If dgvRelatedTables IsNot Nothing Then dgvRelatedTables.Rows.Clear()
        If dgvFieldMapMaster IsNot Nothing Then dgvFieldMapMaster.Rows.Clear()
        If dgvFieldMapDetails IsNot Nothing Then dgvFieldMapDetails.Rows.Clear()
    End Sub


    ''' <summary>
    ''' Nothing is treated as an empty string and the text is trimmed before matching. Any entity
    ''' not listed, such as main or sub categories, opening balances or sales representatives, falls
    ''' to Case Else and is unsupported.
    ''' </summary>
    Private Function IsTargetEntitySupported(entityText As String) As Boolean
        Select Case If(entityText, "").Trim()
            Case TargetEntityCompanyProfile
                ' The company profile is allowed for every source except RX.
                Return Not IsRxSelected
            Case TargetEntityWarehouses,
                 TargetEntityUnits,
                 TargetEntityProducts,
                 TargetEntityOpeningStockByExpiry,
                 TargetEntityCustomers,
                 TargetEntityCustomerCurrentBalances,
                 TargetEntitySuppliers,
                 TargetEntitySupplierCurrentBalances
                Return True
            Case TargetEntityAccountingStart
                Return True
            Case TargetEntityCustomerPaymentsOnly,
                 TargetEntityCashBanksAndPos
                Return IsProgram1Selected
            Case TargetEntityCustomerOriginDiscounts
                Return IsProgram1Selected
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' The caller must stop when this returns False. A status text and a message box are shown here
    ''' first, so the caller does not need to report anything.
    ''' </summary>
    Private Function EnsureSupportedSourceProgramSelected() As Boolean
        If IsProgram1Selected OrElse IsProgram2Selected OrElse IsRxSelected Then Return True

        lblStatusValue.Text = "المصدر غير مدعوم"
        MessageBox.Show(
            "الترحيل الحالي يدعم البرنامج 1 والبرنامج 2 والبرنامج 3 (RX). البرنامج 4 لسه غير مفعّل.",
            "تحويل البيانات",
            MessageBoxButtons.OK,
            MessageBoxIcon.Information)
        Return False
    End Function

    ''' <summary>
    ''' Adds the newer options only when they are missing, so calling this again changes nothing.
    ''' Items.Contains compares the exact item value, not a trimmed or case-insensitive form.
    ''' </summary>
    Private Sub EnsureTargetEntityOptionsConfigured()
        If clbTargetEntities Is Nothing Then Return

        If Not clbTargetEntities.Items.Contains(TargetEntityCustomerPaymentsOnly) Then
            clbTargetEntities.Items.Add(TargetEntityCustomerPaymentsOnly)
        End If

        If Not clbTargetEntities.Items.Contains(TargetEntityAccountingStart) Then
            clbTargetEntities.Items.Add(TargetEntityAccountingStart)
        End If

        If Not clbTargetEntities.Items.Contains(TargetEntityCustomerOriginDiscounts) Then
            ' The entity goes directly after Customers, or at the end if Customers is not in the
            ' list.
            Dim insertAt = clbTargetEntities.Items.Count
            For i As Integer = 0 To clbTargetEntities.Items.Count - 1
                If String.Equals(clbTargetEntities.Items(i).ToString(), TargetEntityCustomers, StringComparison.OrdinalIgnoreCase) Then
                    insertAt = i + 1
                    Exit For
                End If
            Next
            clbTargetEntities.Items.Insert(insertAt, TargetEntityCustomerOriginDiscounts)
        End If

        ' This inserts at the same position after Customers. If both options were missing, the
        ' final order is Customers, customer current balances, origin discounts.
        If Not clbTargetEntities.Items.Contains(TargetEntityCustomerCurrentBalances) Then
            Dim insertAt = clbTargetEntities.Items.Count
            For i As Integer = 0 To clbTargetEntities.Items.Count - 1
                If String.Equals(clbTargetEntities.Items(i).ToString(), TargetEntityCustomers, StringComparison.OrdinalIgnoreCase) Then
                    insertAt = i + 1
                    Exit For
                End If
            Next
            clbTargetEntities.Items.Insert(insertAt, TargetEntityCustomerCurrentBalances)
        End If

        If Not clbTargetEntities.Items.Contains(TargetEntitySupplierCurrentBalances) Then
            Dim insertAt = clbTargetEntities.Items.Count
            For i As Integer = 0 To clbTargetEntities.Items.Count - 1
                If String.Equals(clbTargetEntities.Items(i).ToString(), TargetEntitySuppliers, StringComparison.OrdinalIgnoreCase) Then
                    insertAt = i + 1
                    Exit For
                End If
            Next
            clbTargetEntities.Items.Insert(insertAt, TargetEntitySupplierCurrentBalances)
        End If
    End Sub

    ''' <summary>
    ''' Runs the rules on the next message-loop pass when the window exists. Before the handle is
    ''' created, for example during setup, it runs them immediately.
    ''' </summary>
    Private Sub QueueApplySmartTargetEntitySelectionRules()
        If IsHandleCreated AndAlso Not IsDisposed Then
            BeginInvoke(New MethodInvoker(AddressOf ApplySmartTargetEntitySelectionRules))
        Else
            ApplySmartTargetEntitySelectionRules()
        End If
    End Sub

    ''' <summary>
    ''' Makes the checkboxes match the resolved selection. Dependencies are added, and unsupported
    ''' entities are removed by the resolver, so a checked unsupported item gets unchecked here.
    ''' </summary>
    Private Sub ApplySmartTargetEntitySelectionRules()
        If clbTargetEntities Is Nothing OrElse _isAdjustingTargetEntitySelection Then Return

        Dim userSelected = GetCheckedTargetEntities()
        Dim resolvedSelection = ResolveTargetEntityDependencies(userSelected)

        _isAdjustingTargetEntitySelection = True
        Try
            For i As Integer = 0 To clbTargetEntities.Items.Count - 1
                Dim entityText = clbTargetEntities.Items(i).ToString()
                Dim shouldCheck = resolvedSelection.Contains(entityText)
                ' Only items whose state differs are touched, which avoids raising ItemCheck for
                ' unchanged rows.
                If clbTargetEntities.GetItemChecked(i) <> shouldCheck Then
                    clbTargetEntities.SetItemChecked(i, shouldCheck)
                End If
            Next
        Finally
            _isAdjustingTargetEntitySelection = False
        End Try

        ' If the user checked only Opening stock by expiry, Warehouses, Products and Units get
        ' checked here and the status reads as a smart selection.
        UpdateTargetEntitySelectionStatus(userSelected, resolvedSelection)
    End Sub

    ''' <summary>
    ''' Returns a case-insensitive set of trimmed, non-blank checked texts. The set is empty when
    ''' the list control is missing.
    ''' </summary>
    Private Function GetCheckedTargetEntities() As HashSet(Of String)
        Dim selected As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        If clbTargetEntities Is Nothing Then Return selected

        For Each item In clbTargetEntities.CheckedItems
            Dim normalized = If(item, "").ToString().Trim()
            If normalized <> "" Then
                selected.Add(normalized)
            End If
        Next

        Return selected
    End Function

    ''' <summary>
    ''' Filters out unsupported entities and then adds each one's required entities. Nothing input
    ''' gives an empty set.
    ''' </summary>
    Private Function ResolveTargetEntityDependencies(selectedEntities As IEnumerable(Of String)) As HashSet(Of String)
        Dim resolved As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

        If selectedEntities Is Nothing Then Return resolved

        For Each entityText In selectedEntities
            If IsTargetEntitySupported(entityText) Then
                resolved.Add(entityText.Trim())
            End If
        Next

        ' The order of these rules matters: the Products rule comes after this one, so Products
        ' added here still pulls in Units in the same single pass.
        If resolved.Contains(TargetEntityOpeningStockByExpiry) Then
            resolved.Add(TargetEntityWarehouses)
            resolved.Add(TargetEntityProducts)
        End If

        If resolved.Contains(TargetEntitySupplierCurrentBalances) Then
            resolved.Add(TargetEntitySuppliers)
        End If

        If resolved.Contains(TargetEntityProducts) Then
            resolved.Add(TargetEntityUnits)
        End If

        Return resolved
    End Function

    ''' <summary>
    ''' The plan follows this fixed order, whatever order the user checked items in. A resolved
    ''' entity that is not in the array is left out of the plan.
    ''' </summary>
    Private Function BuildResolvedTargetEntityExecutionPlan(selectedEntities As IEnumerable(Of String)) As List(Of String)
        Dim resolved = ResolveTargetEntityDependencies(selectedEntities)
        ' Dependencies come before the entities that need them, and accounting start comes last.
        ' Selecting only supplier current balances gives the plan: suppliers, then supplier
        ' current balances.
        Dim ordered As String() = {
            TargetEntityCustomerPaymentsOnly,
            TargetEntityCashBanksAndPos,
            TargetEntityCompanyProfile,
            TargetEntityWarehouses,
            TargetEntityUnits,
            TargetEntityCustomers,
            TargetEntityCustomerCurrentBalances,
            TargetEntityCustomerOriginDiscounts,
            TargetEntitySuppliers,
            TargetEntitySupplierCurrentBalances,
            TargetEntityProducts,
            TargetEntityOpeningStockByExpiry,
            TargetEntityAccountingStart
        }

        Dim plan As New List(Of String)
        For Each entity In ordered
            If resolved.Contains(entity) Then
                plan.Add(entity)
            End If
        Next

        Return plan
    End Function

    ''' <summary>
    ''' Returns the plan items the user did not pick, in plan order, compared without regard to
    ''' case. A Nothing plan gives an empty list; a Nothing user selection makes every plan item
    ''' count as auto-added.
    ''' </summary>
    Private Function GetAutoAddedTargetEntities(userSelected As IEnumerable(Of String), executionPlan As IEnumerable(Of String)) As List(Of String)
        Dim userSet As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        If userSelected IsNot Nothing Then
            For Each item In userSelected
                userSet.Add(item)
            Next
        End If

        Dim autoAdded As New List(Of String)
        If executionPlan Is Nothing Then Return autoAdded

        For Each item In executionPlan
            If Not userSet.Contains(item) Then
                autoAdded.Add(item)
            End If
        Next

        Return autoAdded
    End Function

    ''' <summary>
    ''' Builds a multi-line prompt. It lists the plan, then auto-added entities when there are any,
    ''' then the product count when one is given, and then a note on accounting start when the plan
    ''' includes it. The prompt always ends with the yes/no question.
    ''' </summary>
    Private Function BuildSelectedTargetEntityConfirmationMessage(executionPlan As IEnumerable(Of String), autoAddedEntities As IEnumerable(Of String), Optional productCount As Integer? = Nothing) As String
        Dim builder As New System.Text.StringBuilder()
        Dim orderedExecution = If(executionPlan Is Nothing, New List(Of String)(), executionPlan.ToList())
        Dim orderedAutoAdded = If(autoAddedEntities Is Nothing, New List(Of String)(), autoAddedEntities.ToList())

        builder.AppendLine("سيتم تنفيذ العناصر التالية:")
        For Each entity In orderedExecution
            builder.AppendLine("- " & entity)
        Next

        If orderedAutoAdded.Count > 0 Then
            builder.AppendLine()
            builder.AppendLine("تمت إضافتها تلقائيًا بسبب التبعيات:")
            For Each entity In orderedAutoAdded
                builder.AppendLine("- " & entity)
            Next
        End If

        If productCount.HasValue Then
            builder.AppendLine()
            builder.AppendLine("عدد الأصناف المؤهلة للنقل: " & productCount.Value.ToString("N0", Globalization.CultureInfo.InvariantCulture))
        End If

        builder.AppendLine()
        If orderedExecution.Contains(TargetEntityAccountingStart) Then
            builder.AppendLine("سيبدأ الترحيل بتاريخ اليوم بافتتاحي مؤقت إذا صحت تكلفة ووحدة المخزون. تُنقل أرصدة الخزن والبنوك ونقاط البيع عند اختيارها. أرصدة الموردين وباقي الافتتاحيات تحت المراجعة، والتقارير غير نهائية حتى مراجعة المحاسب.")
        End If
        builder.Append("هل تريد المتابعة؟")

        Return builder.ToString()
    End Function

    ''' <summary>
    ''' Picks one of three statuses: nothing resolved, dependencies were added, or the selection
    ''' stands exactly as the user picked it.
    ''' </summary>
    Private Sub UpdateTargetEntitySelectionStatus(userSelected As HashSet(Of String), resolvedSelection As HashSet(Of String))
        If lblStatusValue Is Nothing Then Return

        If resolvedSelection Is Nothing OrElse resolvedSelection.Count = 0 Then
            lblStatusValue.Text = "اختر البيانات"
            Return
        End If

        Dim autoAdded = GetAutoAddedTargetEntities(userSelected, resolvedSelection)
        If autoAdded.Count > 0 Then
            lblStatusValue.Text = "اختيار ذكي"
            Return
        End If

        lblStatusValue.Text = "جاهز"
    End Sub

    ''' <summary>
    ''' Each row has four columns: target entity, source table, target description and a False flag.
    ''' The customer current balance source is a view for most programs and a column path for
    ''' program 2.
    ''' </summary>
    Private Sub LoadMainTablesTemplate()
        If dgvMainTables Is Nothing Then Return

        dgvMainTables.Rows.Clear()
        dgvMainTables.Rows.Add(TargetEntityProducts, GetActiveSourceItemsTableName(), "Product", False)
        dgvMainTables.Rows.Add(TargetEntityUnits, GetActiveSourceUnitsTableName(), "UnitMaster / Product Units", False)
        dgvMainTables.Rows.Add(TargetEntityCustomers, GetActiveSourceCustomersTableName(), "Customer", False)
        If Not IsProgram2Selected Then
            dgvMainTables.Rows.Add(TargetEntityCustomerCurrentBalances, SourceCustomerCurrentBalanceViewName, "Customer + LedgerBook", False)
        Else
            dgvMainTables.Rows.Add(TargetEntityCustomerCurrentBalances, "Customer.customer_current_money", "Customer + LedgerBook", False)
        End If
        dgvMainTables.Rows.Add(TargetEntityWarehouses, GetActiveSourceStoresTableName(), "Warehouses", False)
        dgvMainTables.Rows.Add(TargetEntityOpeningStockByExpiry, GetActiveSourceStockBalanceTableName(), "Opening stock by expiry / warehouse", False)
        dgvMainTables.Rows.Add(TargetEntitySuppliers, GetActiveSourceVendorsTableName(), "Supplier", False)
    End Sub

    ''' <summary>
    ''' For each related source, the table name and the explanation text are chosen by
    ''' IsProgram2Selected. The other programs get the item-catalog field names shown in the notes.
    ''' </summary>
    Private Sub LoadRelatedTablesTemplate()
        If dgvRelatedTables Is Nothing Then Return

        dgvRelatedTables.Rows.Clear()
        dgvRelatedTables.Rows.Add("ربط وحدات الصنف", GetActiveSourceUnitsTableName(), "UnitMaster + Product unit fields", If(IsProgram2Selected, "الربط سيتم من حقول product_unit1 / product_unit2 / product_unit3 داخل " & GetActiveSourceItemsTableName(), "الربط سيتم من حقول itm_unit1 / itm_unit2 / itm_unit3 داخل Item_Catalog"))
        dgvRelatedTables.Rows.Add(If(IsProgram2Selected, "أسماء الأصناف المباشرة", "أسماء الأصناف المفكوكة"), If(IsProgram2Selected, GetActiveSourceItemsTableName(), SourceItemNamesTableName), "Product Arabic/English names", If(IsProgram2Selected, "سيتم أخذ الاسم العربي والإنجليزي مباشرة من جدول Products وفق الأعمدة المكتشفة في قاعدة المصدر.", "سيتم أخذ الاسم العربي والإنجليزي من cat_n عن طريق ربط code مع itm_code."))
        dgvRelatedTables.Rows.Add("مجموعة علمية", If(IsProgram2Selected, GetActiveSourceItemsTableName(), SourceScientificGroupsTableName), "Product scientific group", "تم تثبيت اسم الجدول، وينقصنا فقط أمثلة بيانات لو احتجنا.")
        dgvRelatedTables.Rows.Add("الشكل الدوائي", GetActiveSourceProductDescriptionTableName(), "Product dosage form", If(IsProgram2Selected, "سيتم أخذ الشكل الدوائي من Product_description بالربط على أعمدة الوصف المكتشفة.", "سيتم أخذ الشكل الدوائي من Item_Formats بالربط على itm_itf_id."))
        dgvRelatedTables.Rows.Add("طريقة الاستخدام", SourceUsageGroupsTableName, "Usage manner reference", "سيتم أخذ استخدام الصنف من Usage_Causes بالربط على itm_usage_manner_id.")
        dgvRelatedTables.Rows.Add("منشأ الصنف", GetActiveSourceItemsTableName(), "ProductOrigin", If(IsProgram2Selected, "المنشأ لا يأتي من جدول مرجعي منفصل في البرنامج 2 إلا إذا توفرت أعمدة مناسبة.", "المنشأ ظاهر حاليًا كحقل itm_origin داخل جدول الصنف."))
        dgvRelatedTables.Rows.Add("المادة الفعالة", GetActiveSourceItemsTableName(), "Active ingredient mapping", If(IsProgram2Selected, "المادة الفعالة ستؤخذ من العمود العلمي المباشر إذا كان موجودًا في جدول Products.", "المادة الفعالة ظاهرة حاليًا داخل الحقول itm_effictive و itm_effictive_perc."))
        dgvRelatedTables.Rows.Add("أرصدة الصلاحية", GetActiveSourceStockBalanceTableName(), "Opening stock by expiry", If(IsProgram2Selected, "هذا الجدول مهم جدًا لأنه يحتوي أرصدة المخزون حسب المنتج/المخزن/الصلاحية في نسخة ES.", "هذا الجدول مهم جدًا لأنه يحتوي sto_id و itm_expiry_date و itm_qty."))
        If Not IsProgram2Selected Then
            dgvRelatedTables.Rows.Add(TargetEntityCustomerCurrentBalances, SourceCustomerCurrentBalanceViewName, "Customer opening balance + LedgerBook", "سيتم الربط بين v_CustTransClass وجدول " & GetActiveSourceCustomersTableName() & " عن طريق مسلسل العميل القديم لاستخراج الكود ثم تحديث العميل محليًا بالكود.")
        Else
            dgvRelatedTables.Rows.Add(TargetEntityCustomerCurrentBalances, "Customer.customer_current_money", "Customer opening balance + LedgerBook", "الربط بكود customer_code مع CustomerID؛ الموجب مدين والسالب دائن.")
        End If
    End Sub

End Class
