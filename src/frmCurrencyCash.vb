''' <summary>
''' Shows the foreign-currency cash accounts (safes and point-of-sale drawers) in a grid with their
''' foreign balance, book cost in pounds, average rate, value at today's rate and revaluation
''' difference, and hosts the actions that change them. The five money actions (opening, transfer,
''' exchange, payout, count) each follow the same path: check a permission key, take the selected
''' row from _accounts, collect input through the nested InputDialog, run the helper call inside
''' Task.Run, then await LoadAsync to rebuild the grid and totals. _accounts is the shared state; it
''' is replaced on every successful load, so balances and transfer targets used in dialogs are those
''' of the last load. Creating cash accounts, creating drawers and editing also queue a master-data
''' sync to branches, and their buttons are disabled when the load reports branch read-only mode.
''' The statement window lists movements for a date range, reverses a chosen one and triggers a
''' reload when something changed.
''' </summary>
Public Class frmCurrencyCash

    ''' <summary>
    ''' Rows from LoadCurrencyCashAccounts (AccountID, AccountName, CurrencyCode, ForeignBalance,
    ''' BookValueEgp, TodayValueEgp, TodayRate, IsActive and others); it starts empty, so before the
    ''' first load SelectedAccount finds nothing.
    ''' </summary>
    Private _accounts As New DataTable()
    ''' <summary>
    ''' Set on each load from BranchReadOnlyHelper and used only to enable or disable the three
    ''' master-data buttons.
    ''' </summary>
    Private _isBranch As Boolean

    Public Sub New()
        Text = "خزن وأدراج العملات الأجنبية"
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        Font = New Font("Tahoma", 10.0!)
        ClientSize = New Size(1100, 560)
        MinimumSize = New Size(900, 420)
        StartPosition = FormStartPosition.CenterParent

        ' Wrapping toolbar; the two blank 16-pixel labels act as spacers separating the
        ' master-data buttons, the money actions and the refresh controls.
        Dim toolbar As New FlowLayoutPanel() With {
            .Dock = DockStyle.Top, .Padding = New Padding(6), .WrapContents = True,
            .AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink
        }
        toolbar.Controls.AddRange(New Control() {
            btnNewSafe, btnDrawers, btnEdit, New Label() With {.Width = 16},
            btnOpening, btnTransfer, btnExchange, btnPayout, btnCount, btnStatement,
            New Label() With {.Width = 16}, btnRefresh, chkInactive
        })
        ' Fixed explanation for the user of the difference between the counted foreign balance,
        ' the pound cost carried in the books and the display-only value at today's rate.
        Dim note As New Label() With {
            .Dock = DockStyle.Top, .Height = 26, .Padding = New Padding(8, 4, 8, 0),
            .ForeColor = Color.DimGray,
            .Text = "الرصيد بالعملة هو اللي بيتعد. التكلفة بالجنيه هي اللي في الحسابات، وبتتغير بس لما فلوس تدخل أو تخرج. القيمة بسعر النهارده للعرض بس."
        }
        grid.ColumnHeadersDefaultCellStyle.Font = New Font("Tahoma", 10.0!, FontStyle.Bold)
        ' WinForms docks the control added last first, so toolbar ends up at the very top with
        ' note under it; BringToFront then moves grid to the front of the z-order so it is laid
        ' out after the docked bars.
        Controls.Add(grid)
        Controls.Add(lblTotals)
        Controls.Add(note)
        Controls.Add(toolbar)
        grid.BringToFront()

        ' Handlers are Async Sub lambdas, so nothing awaits them; LoadAsync wraps its whole body
        ' in Try and reports failures in lblTotals.
        AddHandler btnRefresh.Click, Async Sub() Await LoadAsync()
        ' Toggling the checkbox reloads, and LoadAsync reads the checkbox at that moment to decide
        ' whether inactive accounts are included.
        AddHandler chkInactive.CheckedChanged, Async Sub() Await LoadAsync()
        AddHandler btnNewSafe.Click, Async Sub() Await NewSafeAsync()
        AddHandler btnDrawers.Click, Async Sub() Await CreateDrawersAsync()
        AddHandler btnEdit.Click, Async Sub() Await EditAsync()
        AddHandler btnOpening.Click, Async Sub() Await OpeningAsync()
        AddHandler btnTransfer.Click, Async Sub() Await TransferAsync()
        AddHandler btnExchange.Click, Async Sub() Await ExchangeAsync()
        AddHandler btnCount.Click, Async Sub() Await CountAsync()
        AddHandler btnPayout.Click, Async Sub() Await PayoutAsync()
        AddHandler btnStatement.Click, Sub() ShowStatement()
        ' RowIndex is -1 for a double-click on the column header, which must not open a statement.
        AddHandler grid.CellDoubleClick, Sub(s, e)
                                             If e.RowIndex >= 0 Then ShowStatement()
                                         End Sub
        ' The first load runs on Shown, after the window is visible, so the schema check and query
        ' do not delay showing the form.
        AddHandler Shown, Async Sub() Await LoadAsync()
    End Sub

    Public Sub Reset()
    End Sub

    ''' <summary>
    ''' Formats nullable statement values: Nothing or DBNull gives an empty cell instead of a
    ''' conversion exception; for example 1234.5 with the default "N2" gives 1,234.50 in the current
    ''' culture, while rates pass "0.####" to drop trailing zeros.
    ''' </summary>
    Private Shared Function Money(value As Object, Optional format As String = "N2") As String
        If value Is Nothing OrElse IsDBNull(value) Then Return ""
        Return Convert.ToDecimal(value).ToString(format)
    End Function

    ''' <summary>
    ''' Returns 0 as the "nothing selected" value when there is no current row or the grid has no
    ''' columns yet; otherwise reads the hidden colId cell. LoadAsync also calls it to remember the
    ''' selection across a rebuild.
    ''' </summary>
    Private Function SelectedAccountId() As Integer
        If grid.CurrentRow Is Nothing OrElse grid.Columns.Count = 0 Then Return 0
        Return Convert.ToInt32(grid.CurrentRow.Cells("colId").Value)
    End Function

    Private Function SelectedAccount() As DataRow
        Dim id = SelectedAccountId()
        If id <= 0 Then
            MessageBox.Show("اختار خزنة الأول.", Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return Nothing
        End If
        ' Looks the id up in _accounts rather than reading grid cells, so callers get the raw
        ' decimals (ForeignBalance, TodayRate) instead of formatted text; returns Nothing if the
        ' id is not in the current table.
        Return _accounts.Rows.Cast(Of DataRow)().FirstOrDefault(Function(r) CInt(r("AccountID")) = id)
    End Function

    ''' <summary>
    ''' Reads the user from the first open frmMainMenu's label; no menu or any exception yields an
    ''' empty string. The value feeds the permission check and is passed to the exchange, payout and
    ''' reversal helpers.
    ''' </summary>
    Private Shared Function CurrentUserId() As String
        Try
            Dim menu = Application.OpenForms.OfType(Of frmMainMenu)().FirstOrDefault()
            If menu IsNot Nothing Then Return menu.lblUser.Text.Trim()
        Catch
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Returns True at once when the main menu shows the user type Admin (compared
    ''' case-insensitively); otherwise asks EmployeeHelper about the key for the current user, and
    ''' on refusal shows a warning naming the action in what and returns False so the caller stops.
    ''' </summary>
    Private Function EnsureCurrencyPermission(key As String, what As String) As Boolean
        Try
            Dim menu = Application.OpenForms.OfType(Of frmMainMenu)().FirstOrDefault()
            If menu IsNot Nothing AndAlso menu.lblUserType.Text.Trim().Equals("Admin", StringComparison.OrdinalIgnoreCase) Then Return True
        Catch
        End Try
        If EmployeeHelper.UserHasPermissionKey(cs, CurrentUserId(), key) Then Return True
        MessageBox.Show("ليس لك صلاحية " & what & "." & vbCrLf &
                        "الصلاحية من «الأدوار والصلاحيات ← حسابات».", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Return False
    End Function

    ''' <summary>
    ''' Queues an UPSERT of the account's master record for every branch. Any exception is
    ''' swallowed, so a failed queue never fails the create or edit that already succeeded. Only
    ''' master-data changes call this; money movements do not.
    ''' </summary>
    Private Shared Sub QueueSync(connection As String, accountId As Integer)
        Try
            FinanceAccountMasterSyncHelper.QueueFinanceAccountMasterSyncForAllBranches(connection, accountId, "UPSERT", "", "", "", 0, False)
        Catch
        End Try
    End Sub

    Private Shared Function TryParseAmount(text As String, ByRef value As Decimal) As Boolean
        ' Normalises user input before parsing: null becomes empty, the Arabic decimal separator
        ' becomes '.', and commas are removed as thousands separators, then parsing uses the
        ' invariant culture. Example: "1,250٫75" becomes "1250.75" and parses to 1250.75; a comma
        ' is never a decimal point, so "12,5" parses as 125.
        Dim t = (If(text, "")).Trim().Replace("٫", ".").Replace(",", "")
        Return Decimal.TryParse(t, Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, value)
    End Function

    ' ---- A small typed dialog factory so the operational dialogs stay short. ----
    Private Class InputDialog
        Inherits Form

        ''' <summary>
        ''' Two-column layout: captions in a fixed 170-pixel column, editors filling the rest; each
        ''' Add call appends exactly one row, so fields appear in call order.
        ''' </summary>
        Private ReadOnly _table As New TableLayoutPanel() With {.Dock = DockStyle.Top, .AutoSize = True, .ColumnCount = 2, .Padding = New Padding(10)}
        Private ReadOnly _ok As New Button() With {.Text = "موافق", .Width = 90, .Height = 30}
        ''' <summary>
        ''' Called when OK is clicked; an empty string accepts and closes the dialog, any other
        ''' string is shown as a warning and the dialog stays open. When no validator is set, OK
        ''' always accepts.
        ''' </summary>
        Public Property Validator As Func(Of String)

        Public Sub New(title As String)
            Me.Text = title
            Me.RightToLeft = RightToLeft.Yes
            Me.RightToLeftLayout = True
            Me.Font = New Font("Tahoma", 10.0!)
            Me.FormBorderStyle = FormBorderStyle.FixedDialog
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.StartPosition = FormStartPosition.CenterParent
            Me.AutoSize = False
            ' Placeholder size only; the Load handler replaces the height once all rows have been
            ' added.
            Me.ClientSize = New Size(520, 300)
            _table.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 170.0!))
            _table.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))

            Dim cancel As New Button() With {.Text = "إلغاء", .Width = 90, .Height = 30, .DialogResult = DialogResult.Cancel}
            Dim buttons As New FlowLayoutPanel() With {.Dock = DockStyle.Top, .AutoSize = True, .Padding = New Padding(10, 0, 10, 10)}
            buttons.Controls.AddRange(New Control() {_ok, cancel})
            ' buttons is added before _table and both dock Top, so _table (docked first) sits
            ' above the button row.
            Me.Controls.Add(buttons)
            Me.Controls.Add(_table)

            ' Runs on Load, after the caller has added its rows but before the dialog paints, so
            ' the height counts every row; 16 pixels are added on top of the two preferred
            ' heights.
            AddHandler Load, Sub()
                                 ' Let the labels reflow (MaximumSize in AddNote) before sizing.
                                 Me.ClientSize = New Size(520, _table.GetPreferredSize(New Size(520, 0)).Height +
                                                          buttons.GetPreferredSize(New Size(520, 0)).Height + 16)
                             End Sub
            ' Enter triggers _ok, which has no DialogResult of its own, so the dialog closes only
            ' when the Click handler below sets OK after validation; Esc maps to cancel, whose
            ' DialogResult.Cancel closes it directly.
            Me.AcceptButton = _ok
            Me.CancelButton = cancel
            AddHandler _ok.Click, Sub()
                                      Dim message As String = If(Validator IsNot Nothing, Validator.Invoke(), "")
                                      If message <> "" Then
                                          MessageBox.Show(message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                      Else
                                          Me.DialogResult = DialogResult.OK
                                      End If
                                  End Sub
        End Sub

        ''' <summary>
        ''' The new row's index is the RowCount before incrementing, so the first call fills row 0,
        ''' the next row 1, and so on; the editor is docked to fill its cell.
        ''' </summary>
        Private Sub AddRow(caption As String, editor As Control)
            Dim r = _table.RowCount
            _table.RowCount += 1
            _table.Controls.Add(New Label() With {.Text = caption, .AutoSize = True, .Margin = New Padding(3, 7, 3, 0)}, 0, r)
            editor.Dock = DockStyle.Fill
            _table.Controls.Add(editor, 1, r)
        End Sub

        ''' <summary>
        ''' The label spans both columns; MaximumSize width 480 with height 0 makes the auto-sized
        ''' label wrap at 480 pixels instead of widening the dialog.
        ''' </summary>
        Public Sub AddNote(text As String)
            Dim r = _table.RowCount
            _table.RowCount += 1
            Dim l As New Label() With {
                .Text = text, .AutoSize = True, .MaximumSize = New Size(480, 0),
                .ForeColor = Color.DimGray, .Margin = New Padding(3, 3, 3, 6)
            }
            _table.Controls.Add(l, 0, r)
            _table.SetColumnSpan(l, 2)
        End Sub

        ' A note row whose label the caller keeps and updates live.
        Public Function AddNoteLabel() As Label
            ' MinimumSize height 22 reserves the row while the label is still empty, because the
            ' dialog height is fixed once at Load and later text must fit.
            Dim r = _table.RowCount
            _table.RowCount += 1
            Dim l As New Label() With {.AutoSize = True, .MinimumSize = New Size(0, 22),
                                        .Font = New Font("Tahoma", 10.0!, FontStyle.Bold),
                                        .Margin = New Padding(3, 6, 3, 6)}
            _table.Controls.Add(l, 0, r)
            _table.SetColumnSpan(l, 2)
            Return l
        End Function

        Public Function AddText(caption As String, value As String) As TextBox
            Dim t As New TextBox() With {.Text = value}
            AddRow(caption, t)
            Return t
        End Function

        ''' <summary>
        ''' DropDownList restricts the value to list items; the first item is selected when the list
        ''' is not empty, so callers can index their parallel lists by SelectedIndex right away. An
        ''' empty list leaves SelectedIndex at -1.
        ''' </summary>
        Public Function AddCombo(caption As String, items As Object()) As ComboBox
            Dim c As New ComboBox() With {.DropDownStyle = ComboBoxStyle.DropDownList}
            c.Items.AddRange(items)
            If c.Items.Count > 0 Then c.SelectedIndex = 0
            AddRow(caption, c)
            Return c
        End Function

        ''' <summary>
        ''' Plain caption plus checkbox row, returned so the caller can read Checked after the
        ''' dialog closes.
        ''' </summary>
        Public Function AddCheck(caption As String, value As Boolean) As CheckBox
            Dim c As New CheckBox() With {.Checked = value, .AutoSize = True}
            AddRow(caption, c)
            Return c
        End Function

    End Class

    ''' <summary>
    ''' Reloads everything: captures UI values on the UI thread, runs the schema check and queries
    ''' on a worker thread, then rebuilds the grid columns and rows, computes per-currency totals
    ''' and restores the previous selection. Any failure is shown in lblTotals instead of a message
    ''' box.
    ''' </summary>
    Private Async Function LoadAsync() As Task
        Dim conn = cs
        Dim showInactive = chkInactive.Checked
        ' Captured before the grid is cleared, because the rebuild loses the current row and it
        ' must be restored afterwards.
        Dim selectedId = SelectedAccountId()
        Dim loaded As Tuple(Of DataTable, Boolean)
        Try
            ' Schema check, account query and branch flag run together in one background call;
            ' controls are not touched inside it, which is why cs and the checkbox were copied to
            ' locals first.
            loaded = Await Task.Run(Function()
                                        CurrencyCashHelper.EnsureCurrencyCashSchema(conn)
                                        Return Tuple.Create(CurrencyCashHelper.LoadCurrencyCashAccounts(conn, showInactive), BranchReadOnlyHelper.IsBranchMasterDataReadOnly(conn))
                                    End Function)
            _accounts = loaded.Item1
            _isBranch = loaded.Item2
            ' On a branch the safes' master data is read-only: disable creating and editing safes.
            btnNewSafe.Enabled = Not _isBranch
            btnDrawers.Enabled = Not _isBranch
            btnEdit.Enabled = Not _isBranch

            ' Columns are dropped and recreated on every load; later code finds cells by the names
            ' given here (colId, colName, colRevaluation), so renaming one breaks those lookups.
            grid.Columns.Clear()
            grid.Rows.Clear()
            grid.Columns.Add("colId", "") : grid.Columns("colId").Visible = False
            grid.Columns.Add("colName", "الخزنة / الدرج") : grid.Columns("colName").FillWeight = 200
            grid.Columns.Add("colKind", "النوع") : grid.Columns("colKind").FillWeight = 50
            grid.Columns.Add("colCurrency", "العملة") : grid.Columns("colCurrency").FillWeight = 50
            grid.Columns.Add("colForeign", "الرصيد بالعملة")
            grid.Columns.Add("colBook", "التكلفة بالجنيه")
            grid.Columns.Add("colAvg", "متوسط السعر") : grid.Columns("colAvg").FillWeight = 70
            grid.Columns.Add("colToday", "بسعر النهارده (جنيه)")
            grid.Columns.Add("colRevaluation", "فرق التقييم") : grid.Columns("colRevaluation").FillWeight = 80
            grid.Columns.Add("colState", "الحالة") : grid.Columns("colState").FillWeight = 50
            grid.Columns("colForeign").DefaultCellStyle.Font = New Font("Tahoma", 10.0!, FontStyle.Bold)

            ' Per currency code: running foreign sum, book sum in pounds, today's sum in pounds,
            ' and the symbol. Tuples are immutable, so each row replaces the entry with a new one.
            Dim totals As New Dictionary(Of String, Tuple(Of Decimal, Decimal, Decimal, String))()
            For Each r As DataRow In _accounts.Rows
                Dim foreignBal = Convert.ToDecimal(r("ForeignBalance"))
                Dim bookEgp = Convert.ToDecimal(r("BookValueEgp"))
                Dim todayEgp = Convert.ToDecimal(r("TodayValueEgp"))
                Dim code As String = Convert.ToString(r("CurrencyCode"))
                Dim symbol As String = Convert.ToString(r("Symbol"))

                ' Average rate is book cost divided by foreign balance and is left blank at zero
                ' balance to avoid dividing by zero; revaluation is today's value minus book cost.
                ' Example: 100 USD costing 4,850 shows 48.5, and a today value of 5,000 shows a
                ' difference of 150.00.
                Dim idx = grid.Rows.Add(r("AccountID"), r("AccountName"), r("KindText"), code,
                                        foreignBal.ToString("N2") & " " & symbol,
                                        bookEgp.ToString("N2"),
                                        If(foreignBal <> 0D, (bookEgp / foreignBal).ToString("0.####"), ""),
                                        todayEgp.ToString("N2"),
                                        (todayEgp - bookEgp).ToString("N2"),
                                        If(Convert.ToBoolean(r("IsActive")), "", "ملغية"))
                ' Inactive accounts appear only when the checkbox includes them; the whole row
                ' turns grey in addition to the state text.
                If Not Convert.ToBoolean(r("IsActive")) Then grid.Rows(idx).DefaultCellStyle.ForeColor = Color.Gray
                ' A revaluation loss shows in red, a gain in green.
                grid.Rows(idx).Cells("colRevaluation").Style.ForeColor = If(todayEgp - bookEgp < 0D, Color.Firebrick, Color.DarkGreen)

                Dim total As Tuple(Of Decimal, Decimal, Decimal, String) = Nothing
                If Not totals.TryGetValue(code, total) Then total = Tuple.Create(0D, 0D, 0D, symbol)
                ' The symbol comes from the latest row for that code, and inactive rows are summed
                ' too when they are loaded.
                totals(code) = Tuple.Create(total.Item1 + foreignBal, total.Item2 + bookEgp, total.Item3 + todayEgp, symbol)
            Next

            ' One segment per currency joined by a separator, each with foreign total, cost and
            ' today's value; with no rows the label instead tells the user to enable currencies
            ' and create an account or drawers.
            lblTotals.Text = If(totals.Count > 0,
                "الإجمالي:  " & String.Join("     |     ",
                    totals.Select(Function(kv) kv.Key & ": " & kv.Value.Item1.ToString("N2") & " " & kv.Value.Item4 &
                        "  (تكلفة " & kv.Value.Item2.ToString("N2") & " ج — النهارده " & kv.Value.Item3.ToString("N2") & " ج)")),
                "مفيش خزن عملات. فعّل العملات من «العملات وأسعار الصرف» وبعدين اعمل خزنة أو أدراج لنقاط البيع.")

            ' Setting CurrentCell moves the current row back to the account selected before the
            ' reload; if that account is no longer in the list (for example deactivated while
            ' inactive ones are hidden), the grid keeps its default row.
            If selectedId > 0 Then
                For Each row As DataGridViewRow In grid.Rows
                    If CInt(row.Cells("colId").Value) = selectedId Then
                        grid.CurrentCell = row.Cells("colName")
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
            lblTotals.Text = "تعذر التحميل: " & ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Modal statement for the selected account over a date range (last 30 days by default), with a
    ''' button to reverse the chosen movement. Reversals set a flag and, once the window closes, a
    ''' reload of the main grid is started.
    ''' </summary>
    Private Sub ShowStatement()
        Dim rowData = SelectedAccount()
        If rowData Is Nothing Then Return
        Dim accountId As Integer = CInt(rowData("AccountID"))
        Dim code As String = Convert.ToString(rowData("CurrencyCode"))

        ' VB anonymous-type properties without Key are writable, so the lambdas below can set
        ' st.Changed and the code after the dialog can read it.
        Dim st = New With {.AccountId = accountId, .CurrencyCode = code, .Changed = False}
        Using dlg As New Form() With {.Text = "كشف حساب — " & Convert.ToString(rowData("AccountName")),
                                       .RightToLeft = RightToLeft.Yes, .RightToLeftLayout = True,
                                       .Font = Font, .ClientSize = New Size(1080, 520),
                                       .StartPosition = FormStartPosition.CenterParent}
            Dim fromPick As New DateTimePicker() With {.Format = DateTimePickerFormat.Short, .Width = 120, .Value = DateTime.Today.AddDays(-30)}
            Dim toPick As New DateTimePicker() With {.Format = DateTimePickerFormat.Short, .Width = 120, .Value = DateTime.Today}
            Dim showBtn As New Button() With {.Text = "عرض", .Width = 80, .Height = 28}
            Dim reverseBtn As New Button() With {.Text = "إلغاء الحركة المختارة", .AutoSize = True, .Height = 28, .ForeColor = Color.Firebrick, .Margin = New Padding(30, 3, 3, 3)}
            Dim top As New FlowLayoutPanel() With {.Dock = DockStyle.Top, .Height = 40, .Padding = New Padding(6), .WrapContents = False}
            top.Controls.AddRange(New Control() {New Label() With {.Text = "من:", .AutoSize = True, .Margin = New Padding(3, 7, 3, 0)},
                                                  fromPick,
                                                  New Label() With {.Text = "إلى:", .AutoSize = True, .Margin = New Padding(10, 7, 3, 0)},
                                                  toPick, showBtn, reverseBtn})
            Dim stGrid As New DataGridView() With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False,
                                                    .RowHeadersVisible = False, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill,
                                                    .BackgroundColor = Color.White, .BorderStyle = BorderStyle.None}
            dlg.Controls.Add(stGrid)
            dlg.Controls.Add(top)

            ' Runs on the UI thread (no Task.Run) and rebuilds columns each time: eleven visible
            ' ones named c0 to c10 from the running column count, then two hidden ones holding the
            ' movement id and type; the values in Rows.Add must stay in that column order.
            Dim refresh As Action =
                Sub()
                    Dim dt As DataTable
                    Try
                        dt = CurrencyCashHelper.LoadCurrencyCashStatement(cs, accountId, fromPick.Value, toPick.Value)
                        stGrid.Columns.Clear()
                        For Each header In {"التاريخ", "الحركة", "داخل " & st.CurrencyCode, "خارج " & st.CurrencyCode, "الرصيد " & st.CurrencyCode,
                                             "بالجنيه", "السعر", "الرصيد بالجنيه", "الطرف التاني", "ملاحظات", "بواسطة"}
                            stGrid.Columns.Add("c" & stGrid.Columns.Count, header)
                        Next
                        stGrid.Columns.Add("colMoveId", "") : stGrid.Columns("colMoveId").Visible = False
                        stGrid.Columns.Add("colMoveType", "") : stGrid.Columns("colMoveType").Visible = False
                        For Each r As DataRow In dt.Rows
                            ' The sign of ForeignDelta chooses the column: +50 shows 50.00 under
                            ' In, -20 shows 20.00 under Out.
                            Dim delta = Convert.ToDecimal(r("ForeignDelta"))
                            Dim reversed = Convert.ToInt32(r("ReversedCount")) > 0
                            ' For a movement already reversed, the hidden type cell gets an empty
                            ' string instead of the real type, so the reverse button's type check
                            ' does not see the original type.
                            Dim idx = stGrid.Rows.Add(Convert.ToDateTime(r("MovementDate")).ToString("yyyy/MM/dd hh:mm tt"),
                                                       CurrencyCashHelper.GetCurrencyMovementTypeName(Convert.ToString(r("MovementType"))) & If(reversed, " (اتلغت)", ""),
                                                       If(delta > 0D, delta.ToString("N2"), ""),
                                                       If(delta < 0D, (-delta).ToString("N2"), ""),
                                                       Money(r("ForeignAfter")), Money(r("EgpDelta")), Money(r("Rate"), "0.####"), Money(r("EgpAfter")),
                                                       r("OtherAccount"), r("Notes"), r("EmployeeName"), r("ID"),
                                                       If(reversed, "", Convert.ToString(r("MovementType"))))
                            ' A reversed row and a reversal row read grey.
                            If reversed OrElse Convert.ToString(r("MovementType")) = "REVERSAL" Then stGrid.Rows(idx).DefaultCellStyle.ForeColor = Color.Gray
                        Next
                    Catch ex As Exception
                        MessageBox.Show("تعذر تحميل الكشف." & vbCrLf & ex.Message, dlg.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End Try
                End Sub
            AddHandler showBtn.Click, Sub() refresh()
            AddHandler reverseBtn.Click,
                Sub()
                    ' Nothing to do without a current row, or when the statement failed to load
                    ' and has no columns.
                    If stGrid.CurrentRow Is Nothing OrElse stGrid.Columns.Count = 0 Then Return
                    Dim mType = Convert.ToString(stGrid.CurrentRow.Cells("colMoveType").Value)
                    ' Only types listed by CurrencyCashHelper can be reversed here; the message
                    ' sends invoice, return and shift movements back to their source documents.
                    If Not CurrencyCashHelper.ReversibleCurrencyMovementTypes.Contains(mType) Then
                        MessageBox.Show("بيتلغي من هنا الرصيد الافتتاحي والتحويل والتصريف بس، واللي ما اتلغاش قبل كده." & _
                                        vbCrLf & "حركات الفواتير والمرتجعات والورديات بتتصلّح من المستند نفسه.",
                                        dlg.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Return
                    End If
                    ' Reversal reuses the currency_opening permission key rather than a key of its
                    ' own.
                    If Not EnsureCurrencyPermission("currency_opening", "إلغاء حركات خزن العملات") Then Return
                    Using box As New InputDialog("إلغاء «" & CurrencyCashHelper.GetCurrencyMovementTypeName(mType) & "»")
                        ' For an exchange the note adds that the pounds received will also leave
                        ' the account that received them.
                        Dim note As String = "هتتعمل حركة عكسية بنفس المبلغ ونفس القيمة بالجنيه، وقيدها عكس قيد الحركة الأصلية." & _
                                             If(mType = "EXCHANGE", vbCrLf & "والجنيه اللي اتستلم هيخرج من الخزنة اللي استلمته.", "")
                        box.AddNote(note)
                        Dim txtReason = box.AddText("سبب الإلغاء:", "")
                        ' A non-blank reason is required before OK closes the dialog.
                        box.Validator = Function() If(txtReason.Text.Trim() = "", "اكتب سبب الإلغاء.", "")
                        If box.ShowDialog(dlg) <> DialogResult.OK Then Return
                        Try
                            ' The movement id comes from the hidden column as Int64; on success
                            ' the flag is set and the statement reloads in place so the reversed
                            ' row turns grey.
                            CurrencyCashHelper.ReverseCurrencyMovement(cs, Convert.ToInt64(stGrid.CurrentRow.Cells("colMoveId").Value),
                                                                       txtReason.Text, CurrentUserId())
                            st.Changed = True
                            refresh()
                        Catch ex As Exception
                            MessageBox.Show(ex.Message, dlg.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        End Try
                    End Using
                End Sub
            ' First fill happens before ShowDialog so the window opens with data.
            refresh()
            dlg.ShowDialog(Me)
        End Using
        If st.Changed Then
            ' ShowStatement is a plain Sub, so the reload is started without being awaited;
            ' LoadAsync catches its own errors into lblTotals.
            Dim reloading As Task = LoadAsync()
        End If
    End Sub

    ''' <summary>
    ''' Creates a new cash account for one currency: loads currencies in the background, asks for
    ''' currency and name, creates the account, queues its branch sync and reloads.
    ''' </summary>
    Private Async Function NewSafeAsync() As Task
        Dim conn = cs
        Dim currencies As List(Of CurrencyHelper.CurrencyInfo)
        Try
            ' The list comes back on the worker thread; a failure shows a warning and stops before
            ' any dialog opens.
            currencies = Await Task.Run(Function() CurrencyHelper.LoadCurrencies(conn, True))
        Catch ex As Exception
            MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End Try
        If currencies.Count = 0 Then
            MessageBox.Show("مفيش عملة مفعّلة. فعّلها الأول من «العملات وأسعار الصرف».", Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        Using box As New InputDialog("خزنة عملة جديدة")
            ' Combo items are built from currencies in order, so SelectedIndex indexes currencies
            ' directly both here and after the dialog.
            Dim cboCurrency = box.AddCombo("العملة:", currencies.Select(Function(c) CObj(c.DisplayName)).ToArray())
            Dim txtName = box.AddText("الاسم:", "خزنة " & currencies(0).NameAr)
            ' Picking another currency overwrites the name with the default for that currency,
            ' discarding any name already typed.
            AddHandler cboCurrency.SelectedIndexChanged, Sub() txtName.Text = "خزنة " & currencies(cboCurrency.SelectedIndex).NameAr
            If box.ShowDialog(Me) <> DialogResult.OK Then Return
            Dim code As String = currencies(cboCurrency.SelectedIndex).CurrencyCode
            Dim name As String = txtName.Text
            Dim accountId As Integer
            Try
                ' Values were copied to locals first so the background call does not read dialog
                ' controls; the returned id is what QueueSync sends to branches.
                accountId = Await Task.Run(Function() CurrencyCashHelper.CreateCurrencyCashAccount(conn, code, 0, name, 0))
                QueueSync(conn, accountId)
                Await LoadAsync()
            Catch ex As Exception
                MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Asks for confirmation, then in one background call creates a drawer for each point of sale
    ''' that lacks one for an enabled currency and queues a sync for each new id; the count of new
    ''' drawers decides the message.
    ''' </summary>
    Private Async Function CreateDrawersAsync() As Task
        Dim conn = cs
        If MessageBox.Show("هيتعمل درج لكل عملة مفعّلة في كل نقطة بيع لسه مالهاش درج بالعملة دي." & vbCrLf & "تكمّل؟",
                            Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return
        Try
            Dim created = Await Task.Run(Function()
                                             Dim ids = CurrencyCashHelper.CreateMissingPosCurrencyDrawers(conn)
                                             For Each id In ids
                                                 ' Sync queuing happens on the worker thread inside
                                                 ' the same task; QueueSync swallows its own errors,
                                                 ' so one failure does not stop the rest.
                                                 QueueSync(conn, id)
                                             Next
                                             Return ids
                                         End Function)
            MessageBox.Show(If(created.Count = 0, "كل نقاط البيع عندها أدراج لكل العملات المفعّلة.",
                "اتعمل " & created.Count & " درج."), Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Await LoadAsync()
        Catch ex As Exception
            MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Function

    ''' <summary>
    ''' Edits only the name and active flag of the selected account; update and branch sync run in
    ''' one background task, followed by a reload.
    ''' </summary>
    Private Async Function EditAsync() As Task
        Dim rowData = SelectedAccount()
        If rowData Is Nothing Then Return
        Dim conn = cs
        Using box As New InputDialog("تعديل «" & Convert.ToString(rowData("AccountName")) & "»")
            Dim txtName = box.AddText("الاسم:", Convert.ToString(rowData("AccountName")))
            Dim chkActive = box.AddCheck("نشطة", Convert.ToBoolean(rowData("IsActive")))
            If box.ShowDialog(Me) <> DialogResult.OK Then Return
            Dim accountId As Integer = CInt(rowData("AccountID"))
            Dim name As String = txtName.Text
            Dim isActive As Boolean = chkActive.Checked
            Try
                Await Task.Run(Sub()
                                   CurrencyCashHelper.UpdateCurrencyCashAccount(conn, accountId, name, isActive)
                                   QueueSync(conn, accountId)
                               End Sub)
                Await LoadAsync()
            Catch ex As Exception
                MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Records money already present in the account before tracking began, at a rate the user
    ''' confirms; the note states its pound value as amount times rate.
    ''' </summary>
    Private Async Function OpeningAsync() As Task
        If Not EnsureCurrencyPermission("currency_opening", "إدخال رصيد افتتاحي") Then Return
        Dim rowData = SelectedAccount()
        If rowData Is Nothing Then Return
        Dim conn = cs
        Dim code As String = Convert.ToString(rowData("CurrencyCode"))
        Using box As New InputDialog("رصيد افتتاحي — " & Convert.ToString(rowData("AccountName")))
            box.AddNote("للفلوس الموجودة فعلاً في الخزنة قبل ما نبدأ. قيمتها بالجنيه = المبلغ × السعر.")
            Dim txtAmount = box.AddText("المبلغ (" & code & "):", "")
            ' Today's rate is written with the invariant culture so TryParseAmount can read it
            ' back; a culture with a comma decimal would give text like "48,5", which the parser
            ' turns into 485.
            Dim txtRate = box.AddText("سعر الصرف (جنيه):", Convert.ToDecimal(rowData("TodayRate")).ToString("0.######", Globalization.CultureInfo.InvariantCulture))
            Dim txtNotes = box.AddText("ملاحظات:", "")
            box.Validator = Function()
                                Dim amount As Decimal, rate As Decimal
                                If Not TryParseAmount(txtAmount.Text, amount) OrElse amount <= 0D Then Return "اكتب المبلغ."
                                If Not TryParseAmount(txtRate.Text, rate) OrElse rate <= 0D Then Return "اكتب سعر الصرف."
                                Return ""
                            End Function
            If box.ShowDialog(Me) <> DialogResult.OK Then Return
            Dim amountValue As Decimal, rateValue As Decimal
            ' The validator already proved both values parse and are positive, so the return
            ' values are not checked again here.
            TryParseAmount(txtAmount.Text, amountValue)
            TryParseAmount(txtRate.Text, rateValue)
            ' A second confirmation shows the pound value from CurrencyHelper.ForeignToEgp before
            ' anything is written; No leaves the dialog closed with nothing recorded.
            If MessageBox.Show("رصيد افتتاحي " & amountValue.ToString("N2") & " " & code & " بقيمة " & CurrencyHelper.ForeignToEgp(amountValue, rateValue).ToString("N2") & " جنيه؟",
                                Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return
            Dim accountId As Integer = CInt(rowData("AccountID"))
            Dim notes As String = txtNotes.Text
            Try
                Await Task.Run(Function() CurrencyCashHelper.RecordCurrencyOpeningBalance(conn, accountId, amountValue, rateValue, notes))
                Await LoadAsync()
            Catch ex As Exception
                MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Moves foreign cash from the selected account to another active account of the same currency.
    ''' </summary>
    Private Async Function TransferAsync() As Task
        If Not EnsureCurrencyPermission("currency_transfer", "التحويل بين خزن العملات") Then Return
        Dim rowData = SelectedAccount()
        If rowData Is Nothing Then Return
        Dim conn = cs
        Dim fromId As Integer = CInt(rowData("AccountID"))
        Dim code As String = Convert.ToString(rowData("CurrencyCode"))
        ' Targets come from _accounts as of the last load: same currency code, a different id, and
        ' IsActive true; with none the action stops with a message.
        Dim targets = _accounts.Rows.Cast(Of DataRow)().
            Where(Function(r) CInt(r("AccountID")) <> fromId AndAlso
                               Convert.ToString(r("CurrencyCode")) = code AndAlso
                               Convert.ToBoolean(r("IsActive"))).ToList()
        If targets.Count = 0 Then
            MessageBox.Show("مفيش خزنة تانية نشطة بعملة " & code & ".", Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        Using box As New InputDialog("تحويل " & code & " من «" & Convert.ToString(rowData("AccountName")) & "»")
            ' The balance shown is the one from the last load; the validator checks only that the
            ' amount parses and is positive.
            box.AddNote("الرصيد: " & Convert.ToDecimal(rowData("ForeignBalance")).ToString("N2") & " " & code)
            Dim cboTo = box.AddCombo("إلى:", targets.Select(Function(r) CObj(Convert.ToString(r("AccountName")))).ToArray())
            Dim txtAmount = box.AddText("المبلغ (" & code & "):", "")
            Dim txtNotes = box.AddText("ملاحظات:", "")
            box.Validator = Function()
                                Dim amount As Decimal
                                If Not TryParseAmount(txtAmount.Text, amount) OrElse amount <= 0D Then Return "اكتب المبلغ."
                                Return ""
                            End Function
            If box.ShowDialog(Me) <> DialogResult.OK Then Return
            Dim amountValue As Decimal
            TryParseAmount(txtAmount.Text, amountValue)
            ' The combo lists target names in the same order as targets, so SelectedIndex maps
            ' back to the target row and its AccountID.
            Dim toId As Integer = CInt(targets(cboTo.SelectedIndex)("AccountID"))
            Dim notes As String = txtNotes.Text
            Try
                Await Task.Run(Function() CurrencyCashHelper.TransferCurrencyCash(conn, fromId, toId, amountValue, notes))
                Await LoadAsync()
            Catch ex As Exception
                MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Sells foreign cash for pounds received into a pound cash or bank account; the difference
    ''' between pounds received and the cost of the sold amount is reported as gain or loss.
    ''' </summary>
    Private Async Function ExchangeAsync() As Task
        If Not EnsureCurrencyPermission("currency_exchange", "تصريف العملة") Then Return
        Dim rowData = SelectedAccount()
        If rowData Is Nothing Then Return
        Dim conn = cs
        Dim fromId As Integer = CInt(rowData("AccountID"))
        Dim code As String = Convert.ToString(rowData("CurrencyCode"))
        Dim foreignBalance As Decimal = Convert.ToDecimal(rowData("ForeignBalance"))
        Dim bookEgp As Decimal = Convert.ToDecimal(rowData("BookValueEgp"))
        ' A zero or negative balance stops the action, since nothing can be sold.
        If foreignBalance <= 0D Then
            MessageBox.Show("«" & Convert.ToString(rowData("AccountName")) & "» مفيهاش رصيد.", Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        Dim egpTargets As DataTable
        Try
            ' Receiving accounts are the finance accounts of type Safe or Bank, loaded in the
            ' background.
            egpTargets = Await Task.Run(Function()
                                            Return FinanceAccountHelper.GetFinanceAccountsForCombo(conn, FinanceAccountType.Safe, FinanceAccountType.Bank)
                                        End Function)
        Catch ex As Exception
            MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End Try
        If egpTargets.Rows.Count = 0 Then
            MessageBox.Show("مفيش خزنة أو بنك بالجنيه يستلم.", Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        ' Average cost per unit; the zero branch cannot occur after the balance check above but
        ' keeps the division guarded.
        Dim avgRate As Decimal = If(foreignBalance <> 0D, bookEgp / foreignBalance, 0D)
        Using box As New InputDialog("تصريف " & code & " من «" & Convert.ToString(rowData("AccountName")) & "»")
            box.AddNote("الرصيد: " & foreignBalance.ToString("N2") & " " & code & " بتكلفة " & bookEgp.ToString("N2") & " جنيه (متوسط " & avgRate.ToString("0.####") & ")." & vbCrLf & "الفرق بين الجنيه المستلم والتكلفة بيتقيّد ربح أو خسارة فروق عملة.")
            ' The amount defaults to the whole balance, written with up to two decimals in the
            ' invariant culture so it parses back.
            Dim txtAmount = box.AddText("المبلغ (" & code & "):", foreignBalance.ToString("0.##", Globalization.CultureInfo.InvariantCulture))
            Dim txtRate = box.AddText("سعر البيع الفعلي:", Convert.ToDecimal(rowData("TodayRate")).ToString("0.####", Globalization.CultureInfo.InvariantCulture))
            Dim txtEgp = box.AddText("الجنيه المستلم:", "")
            Dim cboTarget = box.AddCombo("يدخل:", egpTargets.Rows.Cast(Of DataRow)().Select(Function(r) CObj(Convert.ToString(r("DisplayText")))).ToArray())
            Dim txtNotes = box.AddText("ملاحظات:", "")
            Dim lblGain = box.AddNoteLabel()
            ' Recomputes pounds received as amount times rate rounded to 2 decimals whenever
            ' amount or rate changes and both parse positive; the user may then overwrite the
            ' pound figure by hand.
            Dim refreshEgp As New Action(
                Sub()
                    Dim amount As Decimal, rate As Decimal
                    If TryParseAmount(txtAmount.Text, amount) AndAlso TryParseAmount(txtRate.Text, rate) AndAlso amount > 0D AndAlso rate > 0D Then
                        txtEgp.Text = Math.Round(amount * rate, 2).ToString("0.00", Globalization.CultureInfo.InvariantCulture)
                    End If
                End Sub)
            ' Previews gain or loss whenever the pound figure changes. Selling the whole balance
            ' uses the full book cost so no rounding remainder is left; a part uses the
            ' proportional cost rounded to 2. Example: 100 USD costing 4,850, selling 40 for 2,000
            ' gives cost 1,940 and a gain of 60.00 in green.
            Dim refreshGain As New Action(
                Sub()
                    Dim amount As Decimal, egp As Decimal
                    If Not TryParseAmount(txtAmount.Text, amount) OrElse Not TryParseAmount(txtEgp.Text, egp) OrElse amount <= 0D OrElse amount > foreignBalance Then
                        lblGain.Text = ""
                    Else
                        Dim cost As Decimal = If(amount = foreignBalance, bookEgp, Math.Round(bookEgp * amount / foreignBalance, 2))
                        Dim diff As Decimal = egp - cost
                        lblGain.Text = (If(diff >= 0D, "ربح فروق عملة: ", "خسارة فروق عملة: ") & Math.Abs(diff).ToString("N2") & " جنيه")
                        lblGain.ForeColor = If(diff >= 0D, Color.DarkGreen, Color.Firebrick)
                    End If
                End Sub)
            AddHandler txtAmount.TextChanged, Sub() refreshEgp()
            AddHandler txtRate.TextChanged, Sub() refreshEgp()
            AddHandler txtEgp.TextChanged, Sub() refreshGain()
            ' Handlers are attached first, so this initial fill of txtEgp raises TextChanged and
            ' the gain preview appears on opening.
            refreshEgp()
            ' Rejects a non-positive amount, an amount above the last-loaded balance, and a
            ' missing or non-positive pound figure.
            box.Validator = Function()
                                Dim amount As Decimal, egp As Decimal
                                If Not TryParseAmount(txtAmount.Text, amount) OrElse amount <= 0D Then Return "اكتب المبلغ."
                                If amount > foreignBalance Then Return "المبلغ أكبر من الرصيد."
                                If Not TryParseAmount(txtEgp.Text, egp) OrElse egp <= 0D Then Return "اكتب الجنيه المستلم."
                                Return ""
                            End Function
            If box.ShowDialog(Me) <> DialogResult.OK Then Return
            Dim amountValue As Decimal : TryParseAmount(txtAmount.Text, amountValue)
            Dim egpValue As Decimal : TryParseAmount(txtEgp.Text, egpValue)
            ' Combo items were built from egpTargets rows in order, so SelectedIndex picks the
            ' matching AccountID.
            Dim targetId As Integer = CInt(egpTargets.Rows(cboTarget.SelectedIndex)("AccountID"))
            Dim notes As String = txtNotes.Text
            Dim user As String = CurrentUserId()
            Dim result As CurrencyAccountingHelper.CurrencyExchangeResult
            Try
                result = Await Task.Run(Function() CurrencyAccountingHelper.ExchangeCurrencyToEgp(conn, fromId, amountValue, egpValue, targetId, notes, user))
                ' The message uses the received, cost and gain values returned by
                ' ExchangeCurrencyToEgp, not the dialog's preview.
                MessageBox.Show("اتصرف " & amountValue.ToString("N2") & " " & code & " بـ " & result.ReceivedEgp.ToString("N2") & " جنيه." & vbCrLf & "التكلفة: " & result.CostEgp.ToString("N2") & " — " & If(result.GainEgp >= 0D, "ربح ", "خسارة ") & Math.Abs(result.GainEgp).ToString("N2") & " جنيه.",
                                Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Await LoadAsync()
            Catch ex As Exception
                MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Pays foreign cash to a supplier, an expense item or an employee at a pound value the user
    ''' confirms; the selected account needs a positive balance.
    ''' </summary>
    Private Async Function PayoutAsync() As Task
        If Not EnsureCurrencyPermission("currency_payout", "الصرف من خزن العملات") Then Return
        Dim rowData = SelectedAccount()
        If rowData Is Nothing Then Return
        Dim conn = cs
        Dim accountId As Integer = CInt(rowData("AccountID"))
        Dim code As String = Convert.ToString(rowData("CurrencyCode"))
        Dim foreignBalance As Decimal = Convert.ToDecimal(rowData("ForeignBalance"))
        If foreignBalance <= 0D Then
            MessageBox.Show("«" & Convert.ToString(rowData("AccountName")) & "» مفيهاش رصيد.", Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        ' Payout targets: a supplier's balance, an expense line, or an employee.
        Dim types = {"SUPPLIER", "OTHER", "EMPLOYEE"}
        ' Parallel to types: index 0 supplier, 1 expense item, 2 employee, so
        ' cboType.SelectedIndex indexes both arrays and drives the default reason.
        Dim typeNames = {"مورد", "بند مصروف", "موظف (سلفة / مسحوبات)"}
        ' Shared by refreshPeople and the code after the dialog; it must hold the same list the
        ' name combo was filled from.
        Dim people As DataTable = Nothing
        Using box As New InputDialog("صرف " & code & " من «" & Convert.ToString(rowData("AccountName")) & "»")
            box.AddNote("الرصيد: " & foreignBalance.ToString("N2") & " " & code & vbCrLf &
                        "القيمة بالجنيه هي اللي بتنزل من حساب المورد أو بتتقيّد مصروف؛ والفرق بينها وبين تكلفة العملة فرق عملة.")
            Dim cboType = box.AddCombo("لـ:", typeNames.Cast(Of Object)().ToArray())
            Dim cboName = box.AddCombo("الاسم:", New Object() {})
            ' Editable with autocomplete for searching, but the validator accepts only a name
            ' whose SelectedIndex points into the list.
            cboName.DropDownStyle = ComboBoxStyle.DropDown
            cboName.AutoCompleteMode = AutoCompleteMode.SuggestAppend
            cboName.AutoCompleteSource = AutoCompleteSource.ListItems
            Dim txtAmount = box.AddText("المبلغ (" & code & "):", "")
            Dim txtRate = box.AddText("السعر:", Convert.ToDecimal(rowData("TodayRate")).ToString("0.####", Globalization.CultureInfo.InvariantCulture))
            Dim txtEgp = box.AddText("القيمة بالجنيه:", "")
            Dim txtReason = box.AddText("السبب:", "")
            Dim txtNotes = box.AddText("ملاحظات:", "")
            ' Runs on the UI thread when the type changes: reloads the entities for that type (an
            ' error gives an empty table), refills the names in row order and resets the reason to
            ' the type's default.
            Dim refreshPeople As New Action(
                Sub()
                    Try
                        people = FinanceMovementHelper.GetFinanceMovementEntities(conn, types(cboType.SelectedIndex))
                    Catch
                        people = New DataTable()
                    End Try
                    cboName.Items.Clear()
                    ' Without a DisplayText column no names are added, so the validator blocks OK.
                    If people.Columns.Contains("DisplayText") Then
                        For Each r As DataRow In people.Rows
                            cboName.Items.Add(Convert.ToString(r("DisplayText")))
                        Next
                    End If
                    txtReason.Text = If(cboType.SelectedIndex = 0, "دفعة مورد", If(cboType.SelectedIndex = 1, "مصروف عام", "مسحوبات"))
                End Sub)
            AddHandler cboType.SelectedIndexChanged, Sub() refreshPeople()
            refreshPeople()
            ' Same pound recomputation as in the exchange: amount times rate rounded to 2 whenever
            ' both parse positive, still editable by hand.
            Dim refreshEgp As New Action(
                Sub()
                    Dim amount As Decimal, rate As Decimal
                    If TryParseAmount(txtAmount.Text, amount) AndAlso TryParseAmount(txtRate.Text, rate) AndAlso amount > 0D AndAlso rate > 0D Then
                        txtEgp.Text = Math.Round(amount * rate, 2).ToString("0.00", Globalization.CultureInfo.InvariantCulture)
                    End If
                End Sub)
            AddHandler txtAmount.TextChanged, Sub() refreshEgp()
            AddHandler txtRate.TextChanged, Sub() refreshEgp()
            box.Validator = Function()
                                Dim amount As Decimal, egp As Decimal
                                If cboName.SelectedIndex < 0 Then Return "اختار الاسم من القايمة."
                                If Not TryParseAmount(txtAmount.Text, amount) OrElse amount <= 0D Then Return "اكتب المبلغ."
                                If amount > foreignBalance Then Return "المبلغ أكبر من الرصيد."
                                If Not TryParseAmount(txtEgp.Text, egp) OrElse egp <= 0D Then Return "اكتب القيمة بالجنيه."
                                Return ""
                            End Function
            If box.ShowDialog(Me) <> DialogResult.OK Then Return
            Dim amountValue As Decimal : TryParseAmount(txtAmount.Text, amountValue)
            Dim egpValue As Decimal : TryParseAmount(txtEgp.Text, egpValue)
            ' Valid only because names were added in row order from the same people table;
            ' EntityID may be DBNull, which becomes a null Integer? for the helper.
            Dim person As DataRow = people.Rows(cboName.SelectedIndex)
            Dim personType As String = types(cboType.SelectedIndex)
            Dim entityId As Integer? = If(IsDBNull(person("EntityID")), CType(Nothing, Integer?), Convert.ToInt32(person("EntityID")))
            Dim entityCode As String = Convert.ToString(person("EntityCode"))
            Dim entityName As String = Convert.ToString(person("EntityName"))
            Dim reason As String = txtReason.Text, notes As String = txtNotes.Text, user As String = CurrentUserId()
            Try
                Await Task.Run(Function() CurrencyCashHelper.PayFromCurrency(conn, accountId, amountValue, egpValue,
                                                                             personType, entityId, entityCode, entityName,
                                                                             reason, notes, user))
                MessageBox.Show("اتصرف " & amountValue.ToString("N2") & " " & code & " لـ " & entityName & " بقيمة " & egpValue.ToString("N2") & " جنيه.",
                                Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Await LoadAsync()
            Catch ex As Exception
                MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Records a physical count: the live label shows shortage or surplus against the last-loaded
    ''' balance, and the helper posts the difference. Counting reuses the currency_opening
    ''' permission key.
    ''' </summary>
    Private Async Function CountAsync() As Task
        If Not EnsureCurrencyPermission("currency_opening", "جرد خزن العملات") Then Return
        Dim rowData = SelectedAccount()
        If rowData Is Nothing Then Return
        Dim conn = cs
        Dim accountId As Integer = CInt(rowData("AccountID"))
        Dim code As String = Convert.ToString(rowData("CurrencyCode"))
        Dim foreignBalance As Decimal = Convert.ToDecimal(rowData("ForeignBalance"))
        Using box As New InputDialog("جرد «" & Convert.ToString(rowData("AccountName")) & "»")
            box.AddNote("الرصيد في الدفتر: " & foreignBalance.ToString("N2") & " " & code & vbCrLf &
                        "العجز بيخرج بمتوسط التكلفة (عجز نقدية)، والزيادة بتدخل بسعر النهارده (زيادة نقدية). الجرد ممكن يتلغي من كشف الحساب.")
            Dim txtAmount = box.AddText("المعدود (" & code & "):", "")
            Dim txtNotes = box.AddText("ملاحظات:", "")
            Dim lblResult = box.AddNoteLabel()
            AddHandler txtAmount.TextChanged, Sub()
                                                  Dim counted As Decimal
                                                  If Not TryParseAmount(txtAmount.Text, counted) Then
                                                      lblResult.Text = ""
                                                  Else
                                                      ' Example: balance 500 and 480 counted gives a
                                                      ' shortage of 20.00 in red; an equal count shows a
                                                      ' match in green.
                                                      Dim diff = counted - foreignBalance
                                                      lblResult.Text = If(diff = 0D, "مطابق", If(diff < 0D, "عجز ", "زيادة ") & Math.Abs(diff).ToString("N2") & " " & code)
                                                      lblResult.ForeColor = If(diff = 0D, Color.DarkGreen, Color.Firebrick)
                                                  End If
                                              End Sub
            box.Validator = Function()
                                Dim counted As Decimal
                                ' Zero is accepted, so an empty account can be recorded; only
                                ' negative or unreadable counts are rejected.
                                If Not TryParseAmount(txtAmount.Text, counted) OrElse counted < 0D Then Return "اكتب المعدود."
                                Return ""
                            End Function
            If box.ShowDialog(Me) <> DialogResult.OK Then Return
            Dim countedValue As Decimal : TryParseAmount(txtAmount.Text, countedValue)
            Dim notes As String = txtNotes.Text
            Dim difference As Decimal
            Try
                ' The message uses the difference returned by RecordCurrencyCount rather than the
                ' preview, and zero is reported as a match with no movement.
                difference = Await Task.Run(Function() CurrencyCashHelper.RecordCurrencyCount(conn, accountId, countedValue, notes))
                MessageBox.Show(If(difference = 0D, "الجرد مطابق؛ مفيش حركة.",
                    "اتسجل " & (If(difference < 0D, "عجز ", "زيادة ")) & Math.Abs(difference).ToString("N2") & " " & code & "."),
                    Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Await LoadAsync()
            Catch ex As Exception
                MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End Using
    End Function

End Class
