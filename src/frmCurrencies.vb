''' <summary>
''' Maintains the currency table and the global currency settings. On Shown, LoadAsync reads the
''' currencies, the settings and the branch read-only flag off the UI thread, then fills the grid
''' and the settings controls, locking them all when read-only. Editing is gated by _readOnly and by
''' the hidden colExisting marker, which freezes the code of rows that came from storage. SaveAsync
''' commits the open edit, turns the rows into CurrencyInfo objects through ReadGrid and its
''' validation, saves currencies and settings together in the background, then reloads.
''' UpdateExample redraws a sample price line as the current row changes, and ShowLog opens a modal
''' rate-change history.
''' </summary>
Public Class frmCurrencies

    ''' <summary>
    ''' Set from the branch check in LoadAsync; when True, every cell edit is cancelled, SaveAsync
    ''' does nothing, and the Save button stays disabled after a save attempt.
    ''' </summary>
    Private _readOnly As Boolean
    ''' <summary>
    ''' Becomes True only after a load has filled the grid, so SaveAsync cannot run before the grid
    ''' has been filled at least once.
    ''' </summary>
    Private _loaded As Boolean
    ''' <summary>
    ''' The index into this array is cast to and from CurrencyReceiptLanguage, so the order must
    ''' match that enum: 0 Arabic, 1 English, 2 both.
    ''' </summary>
    Private Shared ReadOnly LanguageTexts() As String = {"عربي", "English", "عربي + English"}

    Public Sub New()
        Text = "العملات وأسعار الصرف"
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        Font = New Font("Tahoma", 10)
        ClientSize = New Size(1060, 560)
        MinimumSize = New Size(900, 480)
        StartPosition = FormStartPosition.CenterParent

        ' Columns must exist before LoadAsync adds rows, because Rows.Add passes the cell values
        ' by position in this column order.
        BuildColumns()

        Dim settingsBox As New GroupBox() With {.Text = "إعدادات عامة", .Dock = DockStyle.Bottom, .Height = 205, .Padding = New Padding(8)}
        Dim settingsTable As New TableLayoutPanel() With {.Dock = DockStyle.Fill, .ColumnCount = 2, .RowCount = 6}
        settingsTable.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        settingsTable.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        ' Item order matters because SelectedIndex is cast directly to and from
        ' CurrencyReturnRateMode and CurrencyReceiptLanguageMode.
        cmbReturnMode.Items.AddRange({"بسعر صرف فاتورة البيع", "بسعر صرف النهارده"})
        cmbReceiptMode.Items.AddRange({"حسب إعداد كل عملة", "عربي دايماً", "English دايماً", "عربي + English دايماً"})
        settingsTable.Controls.Add(New Label() With {.Text = "مرتجع فاتورة بعملة أجنبية:", .AutoSize = True, .Margin = New Padding(3, 7, 3, 0)}, 0, 0)
        settingsTable.Controls.Add(cmbReturnMode, 1, 0)
        settingsTable.Controls.Add(New Label() With {.Text = "لغة الريسيت:", .AutoSize = True, .Margin = New Padding(3, 7, 3, 0)}, 0, 1)
        settingsTable.Controls.Add(cmbReceiptMode, 1, 1)
        settingsTable.Controls.Add(chkExclude, 0, 2) : settingsTable.SetColumnSpan(chkExclude, 2)
        settingsTable.Controls.Add(chkShowPos, 0, 3) : settingsTable.SetColumnSpan(chkShowPos, 2)
        settingsTable.Controls.Add(chkShowShift, 0, 4) : settingsTable.SetColumnSpan(chkShowShift, 2)
        settingsTable.Controls.Add(chkRefundStopped, 0, 5) : settingsTable.SetColumnSpan(chkRefundStopped, 2)
        settingsBox.Controls.Add(settingsTable)

        Dim buttons As New FlowLayoutPanel() With {.Dock = DockStyle.Bottom, .Height = 44, .Padding = New Padding(6), .FlowDirection = FlowDirection.LeftToRight}
        buttons.Controls.AddRange(New Control() {btnSave, btnLog, btnClose})

        ' The grid is added first and then brought to the front, so it is docked last and its Fill
        ' takes the space left after the bottom-docked settings, buttons and labels.
        Controls.Add(grid)
        Controls.Add(lblExample)
        Controls.Add(settingsBox)
        Controls.Add(buttons)
        Controls.Add(lblHint)
        grid.BringToFront()

        AddHandler btnSave.Click, AddressOf OnSaveClick
        AddHandler btnLog.Click, AddressOf OnLogClick
        AddHandler btnClose.Click, AddressOf OnCloseClick
        AddHandler grid.CurrentCellChanged, AddressOf OnExampleUpdate
        AddHandler grid.CellEndEdit, AddressOf OnExampleUpdate
        ' Grid data errors, such as a combo cell value that is not in its item list, are swallowed
        ' instead of thrown; bad numeric text is reported later by ReadGrid.
        AddHandler grid.DataError, Sub(s, e) e.ThrowException = False
        AddHandler grid.CellBeginEdit, AddressOf Grid_CellBeginEdit
        ' Check box cells commit at once, so colActive holds the new tick without the user first
        ' leaving the cell.
        AddHandler grid.CurrentCellDirtyStateChanged, Sub()
                                                          If grid.IsCurrentCellDirty AndAlso TypeOf grid.CurrentCell Is DataGridViewCheckBoxCell Then grid.CommitEdit(DataGridViewDataErrorContexts.Commit)
                                                      End Sub

        ' Loading waits until the form is shown so the window appears first; LoadAsync catches its
        ' own errors, which matters because this is an Async Sub lambda.
        AddHandler Shown, Async Sub() Await LoadAsync()
    End Sub

    Private Sub BuildColumns()
        grid.ColumnHeadersDefaultCellStyle.Font = New Font("Tahoma", 10, FontStyle.Bold)
        ' Codes are limited to three characters, and ReadGrid upper-cases them.
        grid.Columns.Add(New DataGridViewTextBoxColumn() With {.Name = "colCode", .HeaderText = "الكود", .FillWeight = 55, .MaxInputLength = 3})
        grid.Columns.Add(New DataGridViewTextBoxColumn() With {.Name = "colNameAr", .HeaderText = "الاسم عربي", .FillWeight = 120, .MaxInputLength = 50})
        grid.Columns.Add(New DataGridViewTextBoxColumn() With {.Name = "colNameEn", .HeaderText = "الاسم إنجليزي", .FillWeight = 120, .MaxInputLength = 50})
        grid.Columns.Add(New DataGridViewTextBoxColumn() With {.Name = "colSymbol", .HeaderText = "الرمز", .FillWeight = 50, .MaxInputLength = 10})
        Dim colRate As New DataGridViewTextBoxColumn() With {.Name = "colRate", .HeaderText = "سعر الصرف (جنيه)", .FillWeight = 90}
        colRate.DefaultCellStyle.BackColor = Color.LightYellow
        colRate.DefaultCellStyle.Font = New Font("Tahoma", 10, FontStyle.Bold)
        grid.Columns.Add(colRate)
        Dim colMarkup As New DataGridViewTextBoxColumn() With {.Name = "colMarkup", .HeaderText = "الزيادة %", .FillWeight = 80, .ToolTipText = "نسبة مئوية من سعر الصنف: 10 يعني الصنف بـ 100 جنيه يتباع للأجنبي بـ 110 جنيه."}
        grid.Columns.Add(colMarkup)
        Dim colRound As New DataGridViewComboBoxColumn() With {.Name = "colRounding", .HeaderText = "التقريب", .FillWeight = 70, .FlatStyle = FlatStyle.Flat}
        ' The combo items are StepText forms of the rounding steps, and LoadAsync writes loaded
        ' rows with the same StepText so their values match an item exactly.
        For Each st As Decimal In CurrencyHelper.RoundingSteps
            colRound.Items.Add(StepText(st))
        Next
        grid.Columns.Add(colRound)
        Dim colLang As New DataGridViewComboBoxColumn() With {.Name = "colLanguage", .HeaderText = "لغة الريسيت", .FillWeight = 100, .FlatStyle = FlatStyle.Flat}
        colLang.Items.AddRange(LanguageTexts)
        grid.Columns.Add(colLang)
        grid.Columns.Add(New DataGridViewCheckBoxColumn() With {.Name = "colActive", .HeaderText = "مفعّلة", .FillWeight = 50})
        ' Hidden marker: LoadAsync writes "1" for stored rows, and rows the user adds leave it
        ' empty so their code can still be typed.
        grid.Columns.Add(New DataGridViewTextBoxColumn() With {.Name = "colExisting", .Visible = False})
    End Sub

    Private Shared Function StepText(ByVal value As Decimal) As String
        ' Uses the invariant culture with at most two decimals and no trailing zeros, e.g. 0.50
        ' gives "0.5", 1 gives "1" and 0.01 gives "0.01".
        Return value.ToString("0.##", Globalization.CultureInfo.InvariantCulture)
    End Function

    Private Sub Grid_CellBeginEdit(ByVal sender As Object, ByVal e As DataGridViewCellCancelEventArgs)
        ' In read-only mode every cell edit is refused.
        If _readOnly Then e.Cancel = True : Return
        ' Existing rows lock the code; the name, symbol and rate can still be edited.
        If grid.Columns(e.ColumnIndex).Name = "colCode" Then
            ' On a new row the marker is Nothing, Convert.ToString yields "", and the code stays
            ' editable.
            If Convert.ToString(grid.Rows(e.RowIndex).Cells("colExisting").Value) = "1" Then e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Accepts the Arabic decimal separator or a comma as the decimal point, so " 48٫75 " and
    ''' "48,75" both give 48.75; a blank cell counts as a valid zero.
    ''' </summary>
    Private Shared Function ParseDecimal(ByVal value As Object, ByRef result As Decimal) As Boolean
        Dim txt As String = Convert.ToString(value).Trim().Replace("٫", ".").Replace(",", ".")
        If txt = "" Then
            result = 0 : Return True
        End If
        ' NumberStyles.Number also allows a sign and surrounding spaces, so negative values parse;
        ' this function does no range check.
        Return Decimal.TryParse(txt, Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, result)
    End Function

    ''' <summary>
    ''' Rebuilds the list in grid order and returns "" on success or a message otherwise. On a parse
    ''' error it stops, moves the current cell to the bad cell and names the row by its count among
    ''' non-blank rows; if all rows parse, it returns the text from ValidateCurrencies.
    ''' </summary>
    Private Function ReadGrid(ByRef currencies As List(Of CurrencyHelper.CurrencyInfo)) As String
        currencies = New List(Of CurrencyHelper.CurrencyInfo)()
        Dim order As Integer = 0
        For Each row As DataGridViewRow In grid.Rows
            If row.IsNewRow Then Continue For
            Dim code As String = Convert.ToString(row.Cells("colCode").Value).Trim().ToUpperInvariant()
            ' A row with both code and Arabic name blank is skipped without advancing order, so if
            ' the second grid row is blank, the third is reported as row 2 and gets SortOrder 2.
            If code = "" AndAlso Convert.ToString(row.Cells("colNameAr").Value).Trim() = "" Then Continue For
            order += 1
            Dim rate, markup, step1 As Decimal
            If Not ParseDecimal(row.Cells("colRate").Value, rate) Then
                grid.CurrentCell = row.Cells("colRate") : Return "سعر الصرف مش رقم في السطر " & order & "."
            End If
            If Not ParseDecimal(row.Cells("colMarkup").Value, markup) Then
                grid.CurrentCell = row.Cells("colMarkup") : Return "نسبة الزيادة مش رقم في السطر " & order & "."
            End If
            Dim stepVal As String = Convert.ToString(row.Cells("colRounding").Value)
            ' An empty rounding cell means the default step of 0.01.
            If stepVal = "" Then stepVal = "0.01"
            ParseDecimal(stepVal, step1)
            Dim langIdx As Integer = Array.IndexOf(LanguageTexts, Convert.ToString(row.Cells("colLanguage").Value))
            ' A blank or unknown language text falls back to index 1, the English label.
            If langIdx < 0 Then langIdx = 1
            ' A check box cell that was never set is Nothing, which the If(..., False) turns into
            ' an inactive currency.
            currencies.Add(New CurrencyHelper.CurrencyInfo() With {
                .CurrencyCode = code,
                .NameAr = Convert.ToString(row.Cells("colNameAr").Value).Trim(),
                .NameEn = Convert.ToString(row.Cells("colNameEn").Value).Trim(),
                .Symbol = Convert.ToString(row.Cells("colSymbol").Value).Trim(),
                .Rate = rate,
                .MarkupPercent = markup,
                .RoundingStep = step1,
                .ReceiptLanguage = CType(langIdx, CurrencyHelper.CurrencyReceiptLanguage),
                .IsActive = Convert.ToBoolean(If(row.Cells("colActive").Value, False)),
                .SortOrder = order
            })
        Next
        Return CurrencyHelper.ValidateCurrencies(currencies)
    End Function

    ''' <summary>
    ''' Shows a 100-pound item priced in the current row's currency, both at the plain rate and with
    ''' the markup, each rounded to the row's step.
    ''' </summary>
    Private Sub UpdateExample()
        lblExample.Text = ""
        ' The label is cleared first, so it stays empty whenever the row cannot give a valid
        ' example.
        If grid.CurrentRow Is Nothing OrElse grid.CurrentRow.IsNewRow Then Return
        Dim row As DataGridViewRow = grid.CurrentRow
        Dim rate As Decimal
        ' No example is shown for an unparsable, zero or negative rate.
        If Not ParseDecimal(row.Cells("colRate").Value, rate) OrElse rate <= 0 Then Return
        Dim markup As Decimal
        If Not ParseDecimal(row.Cells("colMarkup").Value, markup) Then markup = 0
        Dim step1 As Decimal
        ' A Nothing cell falls back to the "0.01" text, and any step that fails to parse or is
        ' zero or less becomes 0.01.
        If Not ParseDecimal(If(row.Cells("colRounding").Value, "0.01"), step1) OrElse step1 <= 0 Then step1 = 0.01D
        Dim code As String = Convert.ToString(row.Cells("colCode").Value).Trim().ToUpperInvariant()
        Dim symbol As String = Convert.ToString(row.Cells("colSymbol").Value).Trim()
        ' When there is no symbol, the currency code is shown after the amounts.
        If symbol = "" Then symbol = code
        ' A plain-language example: a 100-EGP item, at spot, and with the markup,
        ' priced in this currency.
        Dim base As Decimal = CurrencyHelper.RoundToStep(CurrencyHelper.EgpToForeign(100D, rate), step1)
        ' The rate is shown with up to six decimals, and the converted price with up to two.
        Dim example As String = "مثال: 1 " & code & " = " & rate.ToString("0.######", Globalization.CultureInfo.InvariantCulture) & " جنيه   |   صنف بـ 100 جنيه = " & base.ToString("0.##", Globalization.CultureInfo.InvariantCulture) & " " & symbol
        If markup > 0 Then
            ' The markup is applied to the pound price before conversion, and rounding happens
            ' once on the result.
            Dim withMarkup As Decimal = CurrencyHelper.RoundToStep(CurrencyHelper.EgpToForeign(CurrencyHelper.ApplyForeignMarkup(100D, markup), rate), step1)
            example &= "   (بزيادة " & markup.ToString("0.##", Globalization.CultureInfo.InvariantCulture) & "%: " & withMarkup.ToString("0.##", Globalization.CultureInfo.InvariantCulture) & " " & symbol & ")"
        End If
        lblExample.Text = example
    End Sub

    Private Async Sub OnSaveClick(ByVal sender As Object, ByVal e As EventArgs)
        Await SaveAsync()
    End Sub

    Private Sub OnLogClick(ByVal sender As Object, ByVal e As EventArgs)
        ShowLog()
    End Sub

    Private Sub OnCloseClick(ByVal sender As Object, ByVal e As EventArgs)
        Close()
    End Sub

    Private Sub OnExampleUpdate(ByVal sender As Object, ByVal e As EventArgs)
        UpdateExample()
    End Sub

    Private Async Function LoadAsync() As Task
        ' The connection string is read on the UI thread and captured as a local for the
        ' background lambda.
        Dim cn As String = ModCS.cs
        Try
            ' Schema check, loads and read-only check run off the UI thread; the tuple carries the
            ' list as Item1, the settings as Item2 and the read-only flag as Item3.
            Dim data = Await Task.Run(Function()
                                          CurrencyHelper.EnsureCurrencySchema(cn)
                                          Dim list = CurrencyHelper.LoadCurrencies(cn, False)
                                          Dim settings = CurrencyHelper.LoadCurrencySettings(cn)
                                          Dim roAll As Boolean = BranchReadOnlyHelper.IsBranchMasterDataReadOnly(cn)
                                          Return Tuple.Create(list, settings, roAll)
                                      End Function)
            ' The screen may have been closed while the currencies loaded.
            If IsDisposed Then Return
            ' Clearing first makes the reload after a save replace the rows rather than append to
            ' them.
            grid.Rows.Clear()
            For Each cur As CurrencyHelper.CurrencyInfo In data.Item1
                ' The last value, "1", sets the colExisting marker; the rate and markup are
                ' written in the invariant culture so ParseDecimal reads them back unchanged.
                Dim rowIndex As Integer = grid.Rows.Add(cur.CurrencyCode, cur.NameAr, cur.NameEn, cur.Symbol, cur.Rate.ToString("0.######", Globalization.CultureInfo.InvariantCulture), cur.MarkupPercent.ToString("0.##", Globalization.CultureInfo.InvariantCulture), StepText(cur.RoundingStep), LanguageTexts(CInt(cur.ReceiptLanguage)), cur.IsActive, "1")
                grid.Rows(rowIndex).Cells("colCode").Style.BackColor = Color.Gainsboro ' existing code is locked
            Next
            ' Under Mono, Rows.Add starts editing the first cell before its value is set; leaving
            ' that edit open would write the empty editor text over the loaded code.
            grid.CancelEdit()
            ' The stored enum values become combo indexes, relying on the item order set in the
            ' constructor.
            cmbReturnMode.SelectedIndex = CInt(data.Item2.ReturnRateMode)
            cmbReceiptMode.SelectedIndex = CInt(data.Item2.ReceiptLanguageMode)
            chkExclude.Checked = data.Item2.ExcludeFlaggedFromMarkup
            chkShowPos.Checked = data.Item2.ShowPosForeignTotals
            chkShowShift.Checked = data.Item2.ShowShiftCurrencies
            chkRefundStopped.Checked = data.Item2.RefundInStoppedCurrency
            _readOnly = data.Item3
            If _readOnly Then
                BranchReadOnlyHelper.ApplyBranchMasterDataReadOnly(Me, cn, btnSave)
                ' In read-only mode the blank new-row line is hidden so nothing can be typed in.
                grid.AllowUserToAddRows = False
                cmbReturnMode.Enabled = False : cmbReceiptMode.Enabled = False
                chkExclude.Enabled = False : chkShowPos.Enabled = False
                chkShowShift.Enabled = False : chkRefundStopped.Enabled = False
            End If
            ' Saving is only allowed from this point on.
            _loaded = True
            ' Refreshes the sample line for whichever row is current after the grid was filled.
            UpdateExample()
        Catch ex As Exception
            MessageBox.Show("تعذر تحميل العملات." & vbCrLf & ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    Private Async Function SaveAsync() As Task
        ' Does nothing in read-only mode or before a load has filled the grid.
        If _readOnly OrElse Not _loaded Then Return
        ' EndEdit commits a cell still being typed, so ReadGrid sees its final text.
        grid.EndEdit()
        Dim items As List(Of CurrencyHelper.CurrencyInfo) = Nothing
        Dim err As String = ReadGrid(items)
        If err <> "" Then
            MessageBox.Show(err, Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If
        ' Math.Max(0, ...) turns a missing selection (-1) into the first mode, 0.
        Dim settings As New CurrencyHelper.CurrencySettingsInfo() With {
            .ReturnRateMode = CType(Math.Max(0, cmbReturnMode.SelectedIndex), CurrencyHelper.CurrencyReturnRateMode),
            .ReceiptLanguageMode = CType(Math.Max(0, cmbReceiptMode.SelectedIndex), CurrencyHelper.CurrencyReceiptLanguageMode),
            .ExcludeFlaggedFromMarkup = chkExclude.Checked,
            .ShowPosForeignTotals = chkShowPos.Checked,
            .ShowShiftCurrencies = chkShowShift.Checked,
            .RefundInStoppedCurrency = chkRefundStopped.Checked
        }
        Dim cn As String = ModCS.cs
        ' Disabling the button stops a second save while this one runs; Finally re-enables it
        ' unless the reload made the form read-only.
        btnSave.Enabled = False
        Try
            Await Task.Run(Sub() CurrencyHelper.SaveCurrencySetup(cn, items, settings))
            MessageBox.Show("اتحفظت العملات والإعدادات.", Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' Reloading turns newly added rows into locked stored rows and shows the saved values.
            Await LoadAsync()
        Catch ex As Exception
            MessageBox.Show("تعذر الحفظ." & vbCrLf & ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            btnSave.Enabled = Not _readOnly
        End Try
    End Function

    ''' <summary>
    ''' A missing value shows as a dash instead of a number.
    ''' </summary>
    Private Shared Function NumberText(ByVal value As Object, ByVal format As String) As String
        If value Is Nothing OrElse IsDBNull(value) Then Return "—"
        Return Convert.ToDecimal(value).ToString(format, Globalization.CultureInfo.InvariantCulture)
    End Function

    Private Shared Function ActiveText(ByVal value As Object) As String
        ' A missing old state is labelled as new, and any other value as active or cancelled.
        If value Is Nothing OrElse IsDBNull(value) Then Return "جديدة"
        Return If(Convert.ToBoolean(value), "مفعّلة", "ملغية")
    End Function

    ''' <summary>
    ''' Opens a modal history of rate, markup and activation changes, starting filtered to the
    ''' current row's code when there is one.
    ''' </summary>
    Private Sub ShowLog()
        Dim currentCode As String = ""
        If grid.CurrentRow IsNot Nothing AndAlso Not grid.CurrentRow.IsNewRow Then
            currentCode = Convert.ToString(grid.CurrentRow.Cells("colCode").Value).Trim().ToUpperInvariant()
        End If
        Using dlg As New Form() With {.Text = "سجل تغييرات العملات" & If(currentCode <> "", " — " & currentCode, ""), .RightToLeft = RightToLeft.Yes, .RightToLeftLayout = True, .Font = Font, .ClientSize = New Size(980, 460), .StartPosition = FormStartPosition.CenterParent}
            Dim log As New DataGridView() With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .RowHeadersVisible = False, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill, .BackgroundColor = Color.White, .BorderStyle = BorderStyle.None}
            ' With no current code the box starts checked and disabled, so the log always shows
            ' all currencies; otherwise it starts unchecked and filtered.
            Dim filterAll As New CheckBox() With {.Text = "كل العملات", .Dock = DockStyle.Top, .Checked = (currentCode = ""), .Enabled = currentCode <> "", .Padding = New Padding(8, 4, 8, 4)}
            dlg.Controls.Add(log)
            dlg.Controls.Add(filterAll)
            Dim reload As Action = Sub()
                                       Try
                                           ' An empty code is passed to request all currencies,
                                           ' and at most 500 entries are asked for.
                                           Dim dt As DataTable = CurrencyHelper.LoadCurrencyRateLog(ModCS.cs, If(filterAll.Checked, "", currentCode), 500)
                                           ' Columns are rebuilt on each reload, which also drops
                                           ' the rows from the last load.
                                           log.Columns.Clear()
                                           log.Columns.Add("c0", "التاريخ") : log.Columns.Add("c1", "العملة") : log.Columns.Add("c2", "السعر قبل")
                                           log.Columns.Add("c3", "السعر بعد") : log.Columns.Add("c4", "الزيادة قبل %") : log.Columns.Add("c5", "الزيادة بعد %")
                                           log.Columns.Add("c6", "التفعيل") : log.Columns.Add("c7", "بواسطة")
                                           For Each r As DataRow In dt.Rows
                                               Dim act As String = ActiveText(r("OldIsActive")) & " ← " & ActiveText(r("NewIsActive"))
                                               ' Entries whose Source is "HQ" are shown as a sync
                                               ' from head office, and all others show the
                                               ' employee's name.
                                               Dim who As String = If(Convert.ToString(r("Source")) = "HQ", "من الإدارة (مزامنة)", Convert.ToString(r("EmployeeName")))
                                               ' Dates use a 12-hour clock with an AM/PM marker.
                                               log.Rows.Add(Convert.ToDateTime(r("ChangedAt")).ToString("yyyy/MM/dd hh:mm tt"), r("CurrencyCode"), NumberText(r("OldRate"), "0.######"), NumberText(r("NewRate"), "0.######"), NumberText(r("OldMarkupPercent"), "0.##"), NumberText(r("NewMarkupPercent"), "0.##"), act, who)
                                           Next
                                       Catch ex As Exception
                                           MessageBox.Show("تعذر تحميل السجل." & vbCrLf & ex.Message, dlg.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                       End Try
                                   End Sub
            AddHandler filterAll.CheckedChanged, Sub() reload()
            reload()
            ' The dialog is modal to this form, and the Using block disposes it once it closes.
            dlg.ShowDialog(Me)
        End Using
    End Sub
End Class
