' Windows Forms screen for preparing, reviewing, saving, loading and approving a draft of opening
' balances for a new accounting client. Lines come from AccountingClientStartHelper, either
' freshly prepared or loaded as a saved draft, and BindLines makes them the grid's data source.
' The user edits cost, unit factor, account, notes and review flags, directly or through the
' filter bar. CalculateTotals writes stock debits, saving records the draft id in savedId, and
' both approval actions need that id. Any row change resets savedId and the completion checkbox,
' so the draft must be saved again before approving. The busy flag keeps async actions and the
' startup load from overlapping.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Threading.Tasks

Public Class frmAccountingClientStart

    ''' <summary>
    ''' Connection string handed to every helper call and query on this screen.
    ''' </summary>
    Private ReadOnly cs As String
    ''' <summary>
    ''' Current user, passed as the reviewer when saving, approving and completing the review.
    ''' </summary>
    Private ReadOnly reviewer As String
    ''' <summary>
    ''' Row adding and deleting are turned off, so the only new rows are the OTHER rows that the
    ''' toolbar action puts straight into the bound table.
    ''' </summary>
    Private ReadOnly grid As New DataGridView With {
        .Dock = DockStyle.Fill,
        .AllowUserToAddRows = False,
        .AllowUserToDeleteRows = False,
        .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill,
        .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None}
    ''' <summary>
    ''' Shared message area: progress, results, totals and caught exception messages all end up
    ''' here.
    ''' </summary>
    Private ReadOnly status As New Label With {.Dock = DockStyle.Bottom, .Height = 95, .Padding = New Padding(8)}
    ''' <summary>
    ''' Final approval requires this to be ticked. BindLines and every row change clear it, so the
    ''' tick only holds for data left unedited since it was set.
    ''' </summary>
    Private ReadOnly complete As New CheckBox With {.AutoSize = True, .Text = "أكدت اكتمال النقل ومطابقة الأرصدة والموردين والنقدية وباقي الأصول والالتزامات"}
    ''' <summary>
    ''' Draft number used by the load action. Save and every load overwrite it. With a minimum of 1
    ''' it can never hold 0.
    ''' </summary>
    Private ReadOnly draftId As New NumericUpDown With {.Minimum = 1, .Maximum = 2147483647, .Width = 90}
    ''' <summary>
    ''' Bound lines table, Nothing until a draft is prepared or loaded. FinishEdit throws while it
    ''' is Nothing, and that blocks most actions.
    ''' </summary>
    Private lines As DataTable
    ''' <summary>
    ''' Copied from the SourceHash extended property of the prepared or loaded data and passed back
    ''' unchanged when saving.
    ''' </summary>
    Private sourceHashValue As String
    ''' <summary>
    ''' Id of the saved draft that matches the grid, or 0 when the shown lines are unsaved. Both
    ''' approval actions refuse to run at 0.
    ''' </summary>
    Private savedId As Integer
    ''' <summary>
    ''' Re-entrancy guard checked by AddAsyncAction buttons and LoadLatestDraftAsync. Synchronous
    ''' AddAction buttons do not check it.
    ''' </summary>
    Private busy As Boolean
    ''' <summary>
    ''' Cached account list for the account combo column. When it is Nothing, BindLines reads the
    ''' list itself on the UI thread.
    ''' </summary>
    Private preparedAccounts As DataTable
    ''' <summary>
    ''' Its item index lines up with KindFilterOptions, because BuildGroupBar adds the captions in
    ''' the same order.
    ''' </summary>
    Private ReadOnly kindFilter As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 190}
    ''' <summary>
    ''' Each entry is a pair: a DataView RowFilter expression, then its caption. Index 0 has an
    ''' empty filter, so every row shows. Index 2 is the same stock-problem test that
    ''' CalculateTotals counts, and LoadLatestDraftAsync reuses it with DataTable.Select. Examples:
    ''' Qty 10 with Cost 0 matches, Qty -3 matches, Qty 0 never matches.
    ''' </summary>
    Private Shared ReadOnly KindFilterOptions As String()() = {
        New String() {"", "الكل"},
        New String() {"Kind='STOCK'", "مخزون"},
        New String() {"Kind='STOCK' AND (Qty<0 OR (Qty>0 AND (Cost<=0 OR Factor<=0)))", "مخزون محتاج مراجعة"},
        New String() {"Kind='CUSTOMER'", "عملاء"},
        New String() {"Kind='SUPPLIER'", "موردين"},
        New String() {"Kind='FINANCE'", "حسابات مالية"},
        New String() {"Kind='OTHER'", "أرصدة إضافية"}}

    ''' <summary>
    ''' Builds the whole UI in code. With initialDraftId above 0 the Load handler opens that draft.
    ''' Otherwise the Shown handler opens the latest draft.
    ''' </summary>
    Public Sub New(connectionString As String, currentUser As String, Optional initialDraftId As Integer = 0)
        cs = connectionString
        reviewer = currentUser
        Text = "تجهيز بداية عميل جديد"
        Size = New Size(1250, 760)
        MinimumSize = New Size(1000, 650)
        Font = New Font("Tahoma", 10)
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        StartPosition = FormStartPosition.CenterParent

        Dim toolbar As New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True, .Padding = New Padding(8)}
        ' Asks before replacing only when lines are already shown. Both reads run on the thread
        ' pool, and the IsDisposed check stops the code from touching a form closed during the
        ' wait.
        AddAsyncAction(toolbar, "تجهيز من بيانات النقل", Async Function()
            If lines IsNot Nothing AndAlso MessageBox.Show("سيتم استبدال المعروض؛ احفظ المسودة أولًا لو محتاج ترجع لها. هل تستمر؟", Text, MessageBoxButtons.YesNo) <> DialogResult.Yes Then Return
            status.Text = "جارٍ قراءة بيانات النقل وتجهيز الأرصدة…"
            Dim prepared = Await Task.Run(Function() AccountingClientStartHelper.NewClientStartDraft(cs))
            ' The account list is read before BindLines, so the combo column is built from the
            ' fresh list rather than a stale cache.
            preparedAccounts = Await Task.Run(Function() ReadStartAccounts())
            If IsDisposed Then Return
            sourceHashValue = CStr(prepared.ExtendedProperties("SourceHash"))
            ' BindLines sets savedId back to 0, so a freshly prepared draft must be saved before
            ' either approval.
            BindLines(prepared.Tables("Lines"))
            ' Reads StartDate from the first Plan row. An empty Plan table throws, and
            ' AddAsyncAction reports that.
            status.Text = "مسودة بتاريخ " & CDate(prepared.Tables("Plan").Rows(0)("StartDate")).ToString("yyyy/MM/dd") &
                If(AccountingClientStartHelper.IsCountOpeningSource(prepared),
                   ". مفيش أرصدة نقل، فالكميات من رصيد المخزون قبل البداية وجرد يوم البداية؛",
                   ". الكميات من افتتاحيات النقل فقط؛") &
                " العملاء من أرصدة البطاقات. راجع التكلفة ومعامل الوحدة. لا يُضاف فرق تلقائي لرأس المال."
        End Function)
        ' The filter is reset to "all" first; under a filter such as Kind='STOCK' the new OTHER
        ' row would drop out of view right after being added. A 32-digit GUID suffix keeps each
        ' Key unique. Adding the row fires RowChanged, which clears savedId.
        AddAction(toolbar, "إضافة أصل / التزام / حقوق ملكية", Sub()
                                                                    If lines Is Nothing Then Throw New ApplicationException("جهز المسودة أولًا.")
                                                                    If kindFilter.SelectedIndex <> 0 Then kindFilter.SelectedIndex = 0
                                                                    Dim r = lines.NewRow()
                                                                    r("Key") = "OTHER:" & Guid.NewGuid.ToString("N")
                                                                    r("Kind") = "OTHER"
                                                                    r("Label") = "أدخل بيان الرصيد وحسابه"
                                                                    lines.Rows.Add(r)
                                                                End Sub)
        AddAction(toolbar, "حساب قيمة المخزون والإجماليات", Sub() CalculateTotals())
        ' FinishEdit commits any cell still in edit before saving. If the save throws, savedId and
        ' draftId keep their previous values.
        AddAction(toolbar, "حفظ مسودة", Sub()
                                            FinishEdit()
                                            savedId = AccountingClientStartHelper.SaveClientStartDraft(cs, lines, sourceHashValue, reviewer)
                                            draftId.Value = savedId
                                            status.Text = "تم حفظ المسودة رقم " & savedId.ToString() & ". لم يُنشأ قيد؛ يمكنك إغلاق الشاشة واستكمالها لاحقًا."
                                        End Sub)
        toolbar.Controls.Add(New Label With {.Text = "رقم المسودة", .AutoSize = True, .Padding = New Padding(5)})
        toolbar.Controls.Add(draftId)
        ' Loads the number typed in draftId. savedId is set only after BindLines, because
        ' BindLines zeroes it.
        AddAsyncAction(toolbar, "تحميل مسودة", Async Function()
            If lines IsNot Nothing AndAlso MessageBox.Show("تحميل المسودة سيستبدل التعديلات المعروضة. هل تستمر؟", Text, MessageBoxButtons.YesNo) <> DialogResult.Yes Then Return
            Dim id = CInt(draftId.Value)
            status.Text = "جارٍ تحميل المسودة…"
            Dim loaded = Await Task.Run(Function() AccountingClientStartHelper.LoadClientStartDraft(cs, id))
            preparedAccounts = Await Task.Run(Function() ReadStartAccounts())
            If IsDisposed Then Return
            sourceHashValue = CStr(loaded.ExtendedProperties("SourceHash"))
            BindLines(loaded)
            savedId = CInt(draftId.Value)
            status.Text = "تم تحميل المسودة. أي تغيير في بيانات النقل أو الربط يتطلب إعادة التجهيز."
        End Function)
        toolbar.Controls.Add(complete)
        Dim reviewNote As New TextBox With {.Width = 220, .MaxLength = 500}
        toolbar.Controls.Add(New Label With {.Text = "ملاحظة المراجعة النهائية", .AutoSize = True})
        toolbar.Controls.Add(reviewNote)
        ' Runs on the UI thread and does not require lines to be loaded. The note and the checkbox
        ' state go to the helper as they are.
        AddAction(toolbar, "إنهاء مراجعة الافتتاحي المؤقت", Sub()
                                                                AccountingClientStartHelper.CompleteProvisionalOpeningReview(cs, reviewer, reviewNote.Text, complete.Checked)
                                                                status.Text = "تم توثيق انتهاء المراجعة. قيد البداية وقيود التسوية محفوظة."
                                                            End Sub)
        ' FinishEdit also throws when nothing is loaded. Compared with final approval, this call
        ' passes False for the completion flag and True for the last argument.
        AddAsyncAction(toolbar, "اعتماد افتتاحي مؤقت", Async Function()
            FinishEdit()
            If savedId <= 0 Then Throw New ApplicationException("احفظ المسودة الحالية أولًا.")
            If MessageBox.Show("سيبدأ الترحيل بأرصدة مؤقتة. النقدية غير المنقولة لا تعتبر صفرًا مؤكدًا. يوضع فرق القيد في حساب فروق افتتاحية تحت المراجعة، وليس رأس المال. يستكمل المحاسب الأرصدة بقيود تسوية. هل تبدأ؟",
                               Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return
            ' savedId is copied to a local before Task.Run, so the background call uses the id
            ' from the moment of the click even if a row change resets the field.
            Dim id = savedId
            Dim entry = Await Task.Run(Function() AccountingClientStartHelper.ApproveClientStartDraft(cs, id, reviewer, False, True))
            If Not IsDisposed Then status.Text = "تم تسجيل القيد " & entry.ToString() & ". راجع حالة الافتتاحي في التقارير؛ لا تعدّل المسودة المعتمدة، واستكمل الأرصدة بقيود تسوية."
        End Function)
        ' Runs synchronously on the UI thread. The guards below mean complete.Checked is always
        ' True when it reaches the helper.
        AddAction(toolbar, "اعتماد الافتتاحي", Sub()
                                                  FinishEdit()
                                                  If Not complete.Checked Then Throw New ApplicationException("أكد اكتمال المراجعة أولًا.")
                                                  If savedId <= 0 Then Throw New ApplicationException("احفظ تعديلات المسودة قبل الاعتماد.")
                                                  If MessageBox.Show("سيُحفظ افتتاحي المحاسبة الجديدة فقط. أرصدة الموردين والنقدية المدخلة هنا لا تُحدّث كشوف التشغيل؛ جهزها من شاشاتها وطابقها. هل تعتمد المسودة المحفوظة بعد مراجعة كل الأرصدة؟",
                                                                     Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return
                                                  Dim entry = AccountingClientStartHelper.ApproveClientStartDraft(cs, savedId, reviewer, complete.Checked, False)
                                                  status.Text = "تم اعتماد الافتتاحي بالقيد " & entry.ToString() & ". راجعه في سجل القيود وميزان المراجعة الجديد. راجع كذلك أرصدة الموردين والنقدية في شاشات التشغيل؛ هذه المسودة لا تكتب فيها ولا تكمل ترحيل الحركات."
                                              End Sub)

        ' Wrapping plus a 52-pixel row template give long labels and notes room for several lines.
        grid.DefaultCellStyle.WrapMode = DataGridViewTriState.True
        grid.RowTemplate.Height = 52
        ' Sets which columns each row kind may edit. Label and account are editable only on OTHER
        ' rows, and Cost and Factor only on STOCK rows. Debit and Credit are locked on STOCK rows,
        ' whose debit comes from CalculateTotals, and on CUSTOMER rows. Reviewed and Note stay
        ' editable everywhere. The switch uses DataPropertyName, so it covers the account combo
        ' column that replaces the hidden AccountID column.
        AddHandler grid.CellBeginEdit, Sub(sender As Object, e As DataGridViewCellCancelEventArgs)
                                           ' A row with no bound DataRowView gets no per-kind
                                           ' rule.
                                           Dim rowView = TryCast(grid.Rows(e.RowIndex).DataBoundItem, DataRowView)
                                           If rowView Is Nothing Then Return
                                           Dim kind = CStr(rowView("Kind"))
                                           Select Case grid.Columns(e.ColumnIndex).DataPropertyName
                                               Case "Label", "AccountID"
                                                   e.Cancel = kind <> "OTHER"
                                               Case "Cost", "Factor"
                                                   e.Cancel = kind <> "STOCK"
                                               Case "Debit", "Credit"
                                                   e.Cancel = kind = "STOCK" OrElse kind = "CUSTOMER"
                                           End Select
                                       End Sub

        grid.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        ' StockValue is unbound, so its text is recomputed from the row each time it is formatted,
        ' and edits to Cost or Factor show up without a recalculation.
        AddHandler grid.CellFormatting, Sub(sender As Object, e As DataGridViewCellFormattingEventArgs)
                                            If e.ColumnIndex >= 0 AndAlso e.RowIndex >= 0 AndAlso grid.Columns(e.ColumnIndex).Name = "StockValue" Then
                                                Dim rv = TryCast(grid.Rows(e.RowIndex).DataBoundItem, DataRowView)
                                                If rv IsNot Nothing Then
                                                    Dim txt As String = StockValueText(rv.Row)
                                                    e.Value = txt
                                                    e.FormattingApplied = True
                                                    ' The "0 — " prefix is the one StockValueText puts
                                                    ' on problem lines, and those cells are shown in
                                                    ' red.
                                                    If txt.StartsWith("0 — ", StringComparison.Ordinal) Then e.CellStyle.ForeColor = Color.Firebrick
                                                End If
                                            ElseIf e.ColumnIndex >= 0 AndAlso grid.Columns(e.ColumnIndex).Name = "Kind" AndAlso e.Value IsNot Nothing Then
                                                ' Same kind-to-caption mapping as ExportShownRows. A
                                                ' kind not in the map is shown as stored.
                                                Dim labels As New Dictionary(Of String, String) From {
                                                    {"STOCK", "مخزون"}, {"CUSTOMER", "عميل"}, {"SUPPLIER", "مورد"},
                                                    {"FINANCE", "حساب مالي"}, {"OTHER", "رصيد إضافي"}}
                                                If labels.ContainsKey(Convert.ToString(e.Value)) Then
                                                    e.Value = labels(Convert.ToString(e.Value))
                                                    e.FormattingApplied = True
                                                End If
                                            End If
                                        End Sub

        ' The grid is added first, so its Fill docking takes whatever space is left after the
        ' later-added bars. The status label sits at the bottom, and the toolbar sits above the
        ' group bar.
        Dim groupBar As FlowLayoutPanel = BuildGroupBar()
        Controls.Add(grid)
        Controls.Add(groupBar)
        Controls.Add(toolbar)
        Controls.Add(status)
        status.Text = "احفظ خطة البداية من شاشة المحاسبة، ثم جهز الأرصدة هنا. الموردون والنقدية يُراجعون يدويًا حتى لو كان الرصيد صفرًا. لا يتغير حفظ البيع أو الشراء أو المخزون."
        ' The schema check must pass before anything else. On any failure the message is shown and
        ' the form closes.
        AddHandler Load, Sub()
                             Try
                                 AccountingClientStartHelper.EnsureClientStartSchema(cs)
                                 If initialDraftId > 0 Then
                                     Dim loaded = AccountingClientStartHelper.LoadClientStartDraft(cs, initialDraftId)
                                     preparedAccounts = ReadStartAccounts()
                                     sourceHashValue = CStr(loaded.ExtendedProperties("SourceHash"))
                                     BindLines(loaded)
                                     savedId = initialDraftId
                                     draftId.Value = initialDraftId
                                     status.Text = "مسودة النقل محفوظة. استكمل تكلفة ووحدات المخزون، ثم ابدأ مؤقتًا أو اعتمد بعد مراجعة جميع الأرصدة."
                                 End If
                             Catch ex As Exception
                                 MessageBox.Show(ex.Message, Text)
                                 Close()
                             End Try
                         End Sub
        ' The latest-draft load is hooked up only when no draft id was given, so it cannot replace
        ' the draft opened in Load.
        If initialDraftId <= 0 Then AddHandler Shown, Async Sub() Await LoadLatestDraftAsync()
        ' Catches typed-value errors, such as text in a decimal column. It suppresses the
        ' exception, shows a message and cancels the commit of the bad value.
        AddHandler grid.DataError, Sub(sender As Object, e As DataGridViewDataErrorEventArgs)
                                       e.ThrowException = False
                                       MessageBox.Show("القيمة غير صالحة لهذا الحقل؛ أدخل رقمًا صحيحًا أو مبلغًا مناسبًا.", Text)
                                       e.Cancel = True
                                   End Sub
    End Sub

    ''' <summary>
    ''' Builds the second bar. Its filter, review, note, factor and export actions work only on rows
    ''' that pass the current filter.
    ''' </summary>
    Private Function BuildGroupBar() As FlowLayoutPanel
        Dim bar As New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True, .Padding = New Padding(8, 0, 8, 6)}
        bar.Controls.Add(New Label With {.Text = "عرض:", .AutoSize = True, .Padding = New Padding(5, 8, 0, 0)})
        For Each [option] In KindFilterOptions
            kindFilter.Items.Add([option](1))
        Next
        ' The index is set before the handler is attached, so building the bar applies no filter.
        kindFilter.SelectedIndex = 0
        AddHandler kindFilter.SelectedIndexChanged, Sub() ApplyKindFilter()
        bar.Controls.Add(kindFilter)
        AddAction(bar, "تحديد المعروض كمراجع", Sub() SetReviewedForShown(True))
        AddAction(bar, "إلغاء مراجعة المعروض", Sub() SetReviewedForShown(False))

        Dim noteBox As New TextBox With {.Width = 220, .MaxLength = 500}
        bar.Controls.Add(New Label With {.Text = "ملاحظة:", .AutoSize = True, .Padding = New Padding(5, 8, 0, 0)})
        bar.Controls.Add(noteBox)
        ' The note is trimmed, and a blank note is refused before any row changes.
        AddAction(bar, "تطبيق الملاحظة على المعروض", Sub()
                                                          If noteBox.Text.Trim() = "" Then Throw New ApplicationException("اكتب الملاحظة أولًا.")
                                                          Dim changed = ForEachShownRow(Sub(r) r("Note") = noteBox.Text.Trim())
                                                          status.Text = "تم تطبيق الملاحظة على " & changed.ToString() & " سطر. احفظ المسودة."
                                                      End Sub)

        ' Default unit factor for stock rows, from 1 upward with two decimals.
        Dim factorBox As New NumericUpDown With {.Minimum = 1, .Maximum = 1000000, .DecimalPlaces = 2, .Value = 1, .Width = 90}
        bar.Controls.Add(New Label With {.Text = "عدد الصغرى:", .AutoSize = True, .Padding = New Padding(5, 8, 0, 0)})
        bar.Controls.Add(factorBox)
        ' Changes only shown STOCK rows whose Factor is 0 or less, and leaves factors already set
        ' alone. The reported count is all shown rows, including those left unchanged.
        AddAction(bar, "تطبيقه على المخزون المعروض الفارغ", Sub()
                                                                Dim f As Decimal = factorBox.Value
                                                                Dim changed = ForEachShownRow(Sub(r)
                                                                                                  If CStr(r("Kind")) = "STOCK" AndAlso CDec(r("Factor")) <= 0 Then r("Factor") = f
                                                                                              End Sub)
                                                                status.Text = "تم ضبط عدد الصغرى = " & f.ToString("0.##") & " لأصناف المخزون المعروضة اللي كانت صفر. اضغط «حساب قيمة المخزون» ثم احفظ المسودة."
                                                            End Sub)
        AddAction(bar, "تصدير المعروض Excel", Sub() ExportShownRows())
        Return bar
    End Function

    ''' <summary>
    ''' EndEdit commits a pending cell edit before the view is filtered again. Math.Max turns an
    ''' index of -1 into 0, the show-all entry.
    ''' </summary>
    Private Sub ApplyKindFilter()
        If lines Is Nothing Then Return
        grid.EndEdit()
        Dim i As Integer = Math.Max(0, kindFilter.SelectedIndex)
        lines.DefaultView.RowFilter = KindFilterOptions(i)(0)
    End Sub

    ''' <summary>
    ''' Returns an empty string for rows that are not stock. A stock line the wizard helper reports
    ''' as having a problem gets "0 — " plus the problem. Otherwise the helper's computed value is
    ''' shown to two decimals.
    ''' </summary>
    Private Shared Function StockValueText(row As DataRow) As String
        If CStr(row("Kind")) <> "STOCK" Then Return ""
        Dim problem As String = AccountingStartWizardHelper.StockLineProblem(row)
        If problem <> "" Then Return "0 — " & problem
        Return AccountingStartWizardHelper.StockLineValue(row).ToString("N2")
    End Function

    ''' <summary>
    ''' Exports only the rows in the current filtered view. Quantity, cost, factor, value, debit and
    ''' credit are Decimal columns, so they stay numeric in the workbook. Values are added by
    ''' position, so the header order and the Rows.Add arguments must be changed together.
    ''' </summary>
    Private Sub ExportShownRows()
        FinishEdit()
        Dim export As New DataTable("المراجعة")
        Dim headers = New String() {"نوع الرصيد", "البيان", "كمية النقل بالصغرى", "تكلفة الوحدة",
              "عدد الصغرى في وحدة التكلفة", "قيمة المخزون", "ملاحظة القيمة",
              "مدين", "دائن", "تمت المراجعة", "ملاحظة المراجعة"}
        For Each header In headers
            export.Columns.Add(header, If(header = "كمية النقل بالصغرى" OrElse header = "تكلفة الوحدة" OrElse
                                          header = "عدد الصغرى في وحدة التكلفة" OrElse header = "قيمة المخزون" OrElse
                                          header = "مدين" OrElse header = "دائن", GetType(Decimal), GetType(String)))
        Next
        Dim labels As New Dictionary(Of String, String) From {
            {"STOCK", "مخزون"}, {"CUSTOMER", "عميل"}, {"SUPPLIER", "مورد"},
            {"FINANCE", "حساب مالي"}, {"OTHER", "رصيد إضافي"}}
        For Each line As DataRowView In lines.DefaultView
            Dim row = line.Row
            Dim kind As String = CStr(row("Kind"))
            Dim isStock As Boolean = kind = "STOCK"
            ' The problem text is computed only for stock rows, and non-stock rows get DBNull as
            ' their value, which leaves that cell empty.
            Dim problem As String = If(isStock, AccountingStartWizardHelper.StockLineProblem(row), "")
            export.Rows.Add(If(labels.ContainsKey(kind), labels(kind), kind), row("Label"), row("Qty"), row("Cost"), row("Factor"),
                            If(isStock, CObj(AccountingStartWizardHelper.StockLineValue(row)), CObj(DBNull.Value)),
                            If(problem = "", "", "اتحسب بصفر: " & problem),
                            row("Debit"), row("Credit"), If(CBool(row("Reviewed")), "نعم", "لا"), row("Note"))
        Next
        ' Cancelling the dialog returns before anything is written. The workbook title includes
        ' the filter caption and, once saved, the draft number.
        Using dialog = New SaveFileDialog With {.Filter = "Excel (*.xlsx)|*.xlsx", .FileName = "مراجعة الأرصدة المنقولة.xlsx"}
            If dialog.ShowDialog(Me) <> DialogResult.OK Then Return
            AccountingClientStartExport.SaveClientStartReviewWorkbook(export,
                Text & " — " & kindFilter.Text & If(savedId > 0, " — مسودة " & savedId.ToString(), ""),
                dialog.FileName)
            status.Text = "تم تصدير " & export.Rows.Count.ToString() & " سطر إلى " & dialog.FileName
        End Using
    End Sub

    ''' <summary>
    ''' Rows are copied to a list before any change is made. A change can move a row out of the
    ''' filtered view, for example setting Factor under the "needs review" filter, and changing the
    ''' view while enumerating it would skip or break rows. Returns the number of shown rows.
    ''' </summary>
    Private Function ForEachShownRow(change As Action(Of DataRow)) As Integer
        FinishEdit()
        Dim rows As New List(Of DataRow)
        For Each rowView As DataRowView In lines.DefaultView ' الفلتر بيدّي المعروض بس
            rows.Add(rowView.Row)
        Next
        For Each row In rows
            change(row)
        Next
        Return rows.Count
    End Function

    ''' <summary>
    ''' Flags or unflags every shown row. Each change fires RowChanged, so the draft must be saved
    ''' again.
    ''' </summary>
    Private Sub SetReviewedForShown(value As Boolean)
        Dim changed = ForEachShownRow(Sub(row) row("Reviewed") = value)
        status.Text = If(value, "تم تحديد ", "تم إلغاء مراجعة ") & changed.ToString() & " سطر. احفظ المسودة."
    End Sub

    ''' <summary>
    ''' Active, non-group accounts with Category up to 3, captioned as code and name. The extra row
    ''' with id 0 gives the combo a display item for lines whose AccountID is 0, so those values can
    ''' be shown instead of raising a combo data error.
    ''' </summary>
    Private Function ReadStartAccounts() As DataTable
        Return AccountingJournalHelper.ReadAccountingTable(cs,
         "SELECT AccountID,Code+N' - '+Name AS Caption FROM dbo.AccountingAccount WHERE IsActive=1 AND IsGroup=0 AND Category<=3 UNION ALL SELECT 0,N'اختر حسابًا'")
    End Function

    ''' <summary>
    ''' Disables only the bar that owns the button, plus the grid, while the action runs. The busy
    ''' flag makes other async buttons and the startup load return at once. Errors are caught inside
    ''' the Async Sub, and re-enabling is skipped once the form is disposed.
    ''' </summary>
    Private Sub AddAsyncAction(bar As FlowLayoutPanel, caption As String, action As Func(Of Task))
        Dim actionButton As New Button With {.Text = caption, .AutoSize = True, .Height = 36}
        AddHandler actionButton.Click, Async Sub()
                                           If busy Then Return
                                           busy = True
                                           bar.Enabled = False
                                           grid.Enabled = False
                                           UseWaitCursor = True
                                           Try
                                               Await action()
                                           Catch ex As Exception
                                               If Not IsDisposed Then
                                                   status.Text = "تعذر التجهيز: " & ex.Message
                                                   MessageBox.Show(status.Text, Text, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                                               End If
                                           Finally
                                               busy = False
                                               If Not IsDisposed Then
                                                   bar.Enabled = True
                                                   grid.Enabled = True
                                                   UseWaitCursor = False
                                               End If
                                           End Try
                                       End Sub
        bar.Controls.Add(actionButton)
    End Sub

    ''' <summary>
    ''' Synchronous wrapper. Validation ApplicationExceptions and other errors end up in the status
    ''' label and a message box. It does not check or set busy.
    ''' </summary>
    Private Sub AddAction(bar As FlowLayoutPanel, caption As String, action As Action)
        Dim actionButton As New Button With {.Text = caption, .AutoSize = True, .Height = 36}
        AddHandler actionButton.Click, Sub()
                                           Try
                                               action()
                                           Catch ex As Exception
                                               status.Text = ex.Message
                                               MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                                           End Try
                                       End Sub
        bar.Controls.Add(actionButton)
    End Sub

    ''' <summary>
    ''' Commits the grid's cell edit and then the binding's current-row edit, so the DataTable holds
    ''' the typed values and RowChanged has fired before anything reads the lines.
    ''' </summary>
    Private Sub FinishEdit()
        If lines Is Nothing Then Throw New ApplicationException("جهز أو حمّل مسودة أولًا.")
        If Not grid.EndEdit() Then Throw New ApplicationException("أكمل تعديل الخلية أولًا.")
        BindingContext(lines).EndCurrentEdit()
    End Sub

    ''' <summary>
    ''' Replaces the bound table and rebuilds every column. It expects Key, Kind, Label, Qty, Cost,
    ''' Factor, Debit, Credit, AccountID, Reviewed and Note, and a missing one throws. It zeroes
    ''' savedId, so callers opening a saved draft set savedId afterwards.
    ''' </summary>
    Private Sub BindLines(t As DataTable)
        grid.SuspendLayout()
        Try
            lines = t
            savedId = 0
            complete.Checked = False
            grid.DataSource = Nothing
            grid.Columns.Clear()
            grid.DataSource = lines
            ' The raw AccountID column is hidden and replaced by a combo column bound to the same
            ' field, so users pick accounts by caption.
            grid.Columns("Key").Visible = False
            Dim headers As New Dictionary(Of String, String) From {
                {"Kind", "نوع الرصيد"}, {"Label", "البيان"}, {"Qty", "كمية النقل بالصغرى"}, {"Cost", "تكلفة الوحدة المراجعة"},
                {"Factor", "عدد الصغرى في وحدة التكلفة"}, {"Debit", "مدين"}, {"Credit", "دائن"},
                {"AccountID", "الحساب"}, {"Reviewed", "تمت المراجعة"}, {"Note", "ملاحظة المراجعة"}}
            For Each item In headers
                grid.Columns(item.Key).HeaderText = item.Value
            Next
            grid.Columns("Kind").ReadOnly = True
            grid.Columns("Qty").ReadOnly = True
            grid.Columns("AccountID").Visible = False
            ' Uses the cached account list when one exists. Otherwise it queries synchronously on
            ' the UI thread.
            Dim accounts = If(preparedAccounts, ReadStartAccounts())
            Dim account As New DataGridViewComboBoxColumn With {
                .DataPropertyName = "AccountID", .HeaderText = "الحساب", .DataSource = accounts,
                .DisplayMember = "Caption", .ValueMember = "AccountID", .FillWeight = 140,
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill}
            grid.Columns.Add(account)
            ' Every visible column, the new combo included, first gets a baseline weight of 65.
            ' That is why the account weight is set to 140 again afterwards.
            For Each column As DataGridViewColumn In grid.Columns
                If column.Visible Then column.FillWeight = 65
            Next
            grid.Columns("Label").FillWeight = 170
            grid.Columns("Note").FillWeight = 190
            account.FillWeight = 140
            grid.Columns("Reviewed").FillWeight = 55
            Dim stockValue As New DataGridViewTextBoxColumn With {
                .Name = "StockValue", .HeaderText = "قيمة المخزون", .ReadOnly = True, .FillWeight = 110}
            ' The computed value column is placed right after Factor.
            grid.Columns.Insert(grid.Columns("Factor").Index + 1, stockValue)
            ' Any row change, including those from CalculateTotals and the bulk bar actions, marks
            ' the draft unsaved and clears the completion tick. Each BindLines call attaches this
            ' handler to its own new table.
            AddHandler lines.RowChanged, Sub()
                                             savedId = 0
                                             complete.Checked = False
                                         End Sub
            ApplyKindFilter()
        Finally
            grid.ResumeLayout()
        End Try
    End Sub

    ''' <summary>
    ''' Covers all rows, not only the filtered view. A stock debit is computed only when quantity,
    ''' cost and factor are all positive: for example 120 × 30 ÷ 12 = 300.00, and 7 × 10 ÷ 3 =
    ''' 23.333, which is stored as 23.33. Other stock rows get a debit of 0, and stock credit is
    ''' always 0.
    ''' </summary>
    Private Sub CalculateTotals()
        FinishEdit()
        Dim debit As Decimal = 0D, credit As Decimal = 0D, zeroRows As Integer = 0
        For Each row As DataRow In lines.Rows
            If CStr(row("Kind")) = "STOCK" Then
                Dim qty As Decimal = CDec(row("Qty"))
                Dim unitCost As Decimal = CDec(row("Cost"))
                Dim factor As Decimal = CDec(row("Factor"))
                row("Debit") = If(qty > 0 AndAlso unitCost > 0 AndAlso factor > 0,
                                  Math.Round(Math.Max(0D, qty) * unitCost / If(factor > 0, factor, 1D), 2, MidpointRounding.AwayFromZero), 0D)
                row("Credit") = 0D
                ' Counts negative quantities, and positive quantities that lack cost or factor,
                ' the same test as KindFilterOptions(2).
                If qty < 0 OrElse (qty > 0 AndAlso (unitCost <= 0 OrElse factor <= 0)) Then zeroRows += 1
            End If
            ' Unreviewed rows of any kind are also counted, so a stock row with a problem that is
            ' not yet reviewed adds 2.
            If Not CBool(row("Reviewed")) Then zeroRows += 1
            debit += CDec(row("Debit")) : credit += CDec(row("Credit"))
        Next
        ' The difference is only reported, nothing is posted. The recalculated debits fire
        ' RowChanged, so the draft must be saved again afterwards.
        status.Text = "مدين: " & debit.ToString("N2") & " | دائن: " & credit.ToString("N2") & " | الفرق: " & (debit - credit).ToString("N2") &
                      " | ملاحظات تحتاج مراجعة: " & zeroRows.ToString() & ". لا يُرحّل الفرق تلقائيًا لأي حساب. احفظ المسودة بعد تعديلها."
    End Sub

    ''' <summary>
    ''' Picks one draft: unapproved drafts (JournalID NULL) first, then the highest DraftID. With
    ''' drafts 5 and 7 approved and 6 unapproved, it opens 6.
    ''' </summary>
    Private Async Function LoadLatestDraftAsync() As Task
        If busy OrElse IsDisposed Then Return
        busy = True
        UseWaitCursor = True
        Try
            Dim available As DataTable = Await Task.Run(Function() AccountingJournalHelper.ReadAccountingTable(cs,
                "SELECT TOP(1) DraftID,JournalID FROM dbo.AccountingClientStartDraft ORDER BY CASE WHEN JournalID IS NULL THEN 1 ELSE 0 END,DraftID DESC"))
            ' Does nothing when no drafts exist or when lines are already bound.
            If IsDisposed OrElse available.Rows.Count = 0 OrElse lines IsNot Nothing Then Return
            Dim id As Integer = CInt(available.Rows(0)("DraftID"))
            Dim loaded As DataTable = Await Task.Run(Function() AccountingClientStartHelper.LoadClientStartDraft(cs, id))
            Dim accounts As DataTable = Await Task.Run(Function() ReadStartAccounts())
            ' Checked again after the awaits, so a table bound in the meantime is not replaced.
            If IsDisposed OrElse lines IsNot Nothing Then Return
            preparedAccounts = accounts
            sourceHashValue = CStr(loaded.ExtendedProperties("SourceHash"))
            BindLines(loaded)
            savedId = id
            draftId.Value = id
            ' Counts stock lines needing review with the same expression the "needs review" filter
            ' uses.
            Dim reviewCount As Integer = loaded.Select(KindFilterOptions(2)(0)).Length
            status.Text = "اتفتحت آخر مسودة رقم " & id.ToString() &
                If(IsDBNull(available.Rows(0)("JournalID")), " (لسه متعتمدتش)",
                   " (معتمدة بالقيد " & available.Rows(0)("JournalID").ToString() & ")") &
                ". اختار من «عرض» النوع اللي عايز تراجعه" &
                If(reviewCount > 0, "؛ فيه " & reviewCount.ToString() & " صنف محتاج مراجعة (اختار «مخزون محتاج مراجعة»).", ".")
        Catch ex As Exception
            ' Failures go only to the status label, and the form stays open and empty.
            If Not IsDisposed Then status.Text = "تعذر فتح آخر مسودة: " & ex.Message
        Finally
            busy = False
            If Not IsDisposed Then UseWaitCursor = False
        End Try
    End Function
End Class
