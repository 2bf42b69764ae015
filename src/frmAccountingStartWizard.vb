''' <summary>
''' A four-step WinForms wizard for starting the accounts: save a start date, check stocked items,
''' fill in missing cost prices, then start. On Shown and after each action, ReloadAsync reads the
''' start state on a worker thread. If accounting is already running, it locks the form through
''' ShowRunning. Otherwise it prepares a draft DataSet and renders it through ShowDraft. Grid edits
''' are written back into the draft's Lines table, so the draft later handed to
''' StartAccountingFromDraft carries them. The fields _branch, _savedStart, _hasStock and
''' _problemCount are filled during reload and rendering, and the save and start paths read them, so
''' a reload has to happen before starting.
''' </summary>
Public Class frmAccountingStartWizard
    Inherits Form

    Private ReadOnly cs As String
    Private ReadOnly reviewer As String
    ''' <summary>
    ''' Optional callback that opens the stock count screen; when it is Nothing, the matching button
    ''' is hidden.
    ''' </summary>
    Private ReadOnly openStockCount As Action

    ''' <summary>
    ''' Stays Nothing until a reload finds a saved start date and prepares a draft, and is reset to
    ''' Nothing when no start date exists; StartAsync and ApplyProblemEdit do nothing while it is
    ''' Nothing.
    ''' </summary>
    Private draft As DataSet

    Private ReadOnly banner As New Label With {.Dock = DockStyle.Top, .Height = 56,
        .TextAlign = ContentAlignment.MiddleCenter, .Font = New Font("Tahoma", 12, FontStyle.Bold),
        .ForeColor = Color.White, .BackColor = Color.SteelBlue}

    Private ReadOnly body As New FlowLayoutPanel With {.Dock = DockStyle.Fill,
        .FlowDirection = FlowDirection.TopDown, .WrapContents = False, .AutoScroll = True, .Padding = New Padding(12)}

    Private ReadOnly step1Status As New Label With {.AutoSize = True}
    Private ReadOnly startDate As New DateTimePicker With {.Format = DateTimePickerFormat.Short, .Width = 140}
    Private ReadOnly saveDate As New Button With {.Text = "حفظ يوم البداية", .AutoSize = True, .Height = 34}

    Private ReadOnly step2Status As New Label With {.AutoSize = True, .MaximumSize = New Size(820, 0)}
    Private ReadOnly openCount As New Button With {.Text = "افتح شاشة الجرد", .AutoSize = True, .Height = 34}
    Private ReadOnly refreshButton As New Button With {.Text = "تحديث بعد الجرد", .AutoSize = True, .Height = 34}

    Private ReadOnly step3Status As New Label With {.AutoSize = True, .MaximumSize = New Size(820, 0)}
    Private ReadOnly problems As New DataGridView With {.Width = 820, .Height = 230, .AllowUserToAddRows = False,
        .AllowUserToDeleteRows = False, .RowHeadersVisible = False, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill,
        .Visible = False}
    ''' <summary>
    ''' Holds copies of only the problem stock lines; edits reach the draft through
    ''' ApplyProblemEdit, which matches on Key.
    ''' </summary>
    Private ReadOnly problemRows As New DataTable

    Private ReadOnly step4Status As New Label With {.AutoSize = True, .MaximumSize = New Size(820, 0)}
    Private ReadOnly startButton As New Button With {.Text = "ابدأ الحسابات", .Width = 220, .Height = 46,
        .BackColor = Color.ForestGreen, .ForeColor = Color.White, .FlatStyle = FlatStyle.Flat,
        .Font = New Font("Tahoma", 12, FontStyle.Bold)}

    Public Sub New(connectionString As String, user As String, Optional openCountScreen As Action = Nothing)
        cs = connectionString
        ' A blank or whitespace user name falls back to a fixed name, so the reviewer passed to
        ' the helpers is never empty.
        reviewer = If(String.IsNullOrWhiteSpace(user), "user", user)
        openStockCount = openCountScreen

        Text = "بدء الحسابات خطوة بخطوة"
        Size = New Size(900, 760)
        MinimumSize = New Size(860, 600)
        StartPosition = FormStartPosition.CenterParent
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        Font = New Font("Tahoma", 10)

        body.Controls.Add(StepBox("١- يوم بداية الحسابات",
            "اختار اليوم اللي الحسابات هتبدأ منه. صيدلية جديدة: يوم الجرد، قبل أول بيع. " +
            "صيدلية شغالة على البرنامج من قبل كده: اختار النهارده، وكل اللي قبله (البضاعة والموردين والعملاء والخزن) " +
            "يبقى رصيد افتتاحي من البرنامج نفسه.",
            step1Status, startDate, saveDate))
        body.Controls.Add(StepBox("٢- البضاعة",
            "لو الصيدلية شغالة على البرنامج، أو نقلت الأرصدة من برنامج تاني، مش محتاج تعمل حاجة. " +
            "لو صيدلية جديدة: اعمل جرد للبضاعة في يوم البداية، وبعدين دوس «تحديث بعد الجرد».",
            step2Status, openCount, refreshButton))
        Dim step3 = StepBox("٣- أسعار التكلفة",
            "البرنامج بيحسب قيمة البضاعة من سعر التكلفة في كارت الصنف. الأصناف اللي ناقصها حاجة هتظهر هنا. " +
            "تقدر تكتب سعر التكلفة دلوقتي، أو تبدأ على طول وهي تتحسب بصفر والمحاسب يراجعها بعدين.", step3Status)
        ' Step 3 has no buttons, so StepBox adds no control row and the grid is appended below the
        ' status label instead.
        step3.Controls.Add(problems)
        body.Controls.Add(step3)
        body.Controls.Add(StepBox("٤- ابدأ الحسابات",
            "بدوسة واحدة الحسابات تشتغل، وكل بيع وشراء من يوم البداية يتحسب لوحده. " +
            "أي فرق في الافتتاحي بيتحط في «فروق افتتاحية تحت المراجعة» والمحاسب يراجعه بعدين.", step4Status, startButton))

        Controls.Add(body)
        ' Docking is laid out from the last-added control backward, so the banner claims the top
        ' edge before the Fill panel takes the remaining area.
        Controls.Add(banner)

        ' Key is hidden and identifies the draft line. Qty, Cost and Factor are typed Decimal, so
        ' non-numeric input fails in the grid and is routed to its DataError handler.
        problemRows.Columns.Add("Key")
        problemRows.Columns.Add("Label")
        problemRows.Columns.Add("Qty", GetType(Decimal))
        problemRows.Columns.Add("Cost", GetType(Decimal))
        problemRows.Columns.Add("Factor", GetType(Decimal))
        problemRows.Columns.Add("Problem")
        problems.DataSource = problemRows
        ' DataBindingComplete fires again after rebinding, so the headers and read-only flags are
        ' reapplied rather than set once.
        AddHandler problems.DataBindingComplete, Sub() SetupProblemColumns()
        AddHandler problems.CellEndEdit, Sub(sender As Object, e As DataGridViewCellEventArgs) ApplyProblemEdit(e.RowIndex)
        ' Cancelling the error keeps the bad value from being committed and avoids the grid's
        ' default error dialog; the user is told to type a valid number.
        AddHandler problems.DataError, Sub(sender As Object, e As DataGridViewDataErrorEventArgs)
                                            e.Cancel = True
                                            MessageBox.Show("اكتب رقم صحيح.", Text)
                                        End Sub

        ' The button is only visible when a callback was supplied, so a click can't invoke a
        ' Nothing delegate.
        openCount.Visible = openStockCount IsNot Nothing
        AddHandler openCount.Click, Sub() openStockCount.Invoke()

        AddHandler saveDate.Click, AddressOf OnSaveDate
        AddHandler refreshButton.Click, AddressOf OnRefresh
        AddHandler startButton.Click, AddressOf OnStart
        ' The first load runs on Shown rather than in the constructor, so the form is on screen
        ' before the background read starts.
        AddHandler Shown, AddressOf OnWizardShown
    End Sub

    ''' <summary>
    ''' Turns a blank branch into Nothing so callers can supply a fallback name with If(...,
    ''' default), as SaveDateAsync does.
    ''' </summary>
    Private Function BranchOrDefault() As String
        Return If(String.IsNullOrWhiteSpace(_branch), Nothing, _branch)
    End Function

    ''' <summary>
    ''' Builds a bordered panel holding title, hint, the status label and, when controls are given,
    ''' a wrapping row of them. The box is fixed at 840 wide, so labels capped at 820 wrap inside
    ''' it.
    ''' </summary>
    Private Function StepBox(title As String, hint As String, status As Label,
                             ParamArray controls As Control()) As FlowLayoutPanel
        Dim box As New FlowLayoutPanel With {.FlowDirection = FlowDirection.TopDown, .WrapContents = False,
            .AutoSize = True, .MinimumSize = New Size(840, 0), .MaximumSize = New Size(840, 0),
            .Padding = New Padding(10), .Margin = New Padding(0, 0, 0, 10), .BorderStyle = BorderStyle.FixedSingle,
            .BackColor = Color.White}
        box.Controls.Add(New Label With {.Text = title, .AutoSize = True, .Font = New Font("Tahoma", 11, FontStyle.Bold)})
        box.Controls.Add(New Label With {.Text = hint, .AutoSize = True, .MaximumSize = New Size(820, 0), .ForeColor = Color.DimGray})
        box.Controls.Add(status)
        If controls.Length > 0 Then
            Dim row As New FlowLayoutPanel With {.AutoSize = True, .WrapContents = True}
            row.Controls.AddRange(controls)
            box.Controls.Add(row)
        End If
        Return box
    End Function

    Private Sub SetupProblemColumns()
        ' Before binding produces columns, the named lookups below would fail, so nothing is done.
        If problems.Columns.Count = 0 Then Exit Sub
        ' Only Cost and Factor stay editable; the label, quantity and problem text are read-only.
        problems.Columns("Key").Visible = False
        problems.Columns("Label").HeaderText = "الصنف"
        problems.Columns("Label").ReadOnly = True
        problems.Columns("Label").FillWeight = 220
        problems.Columns("Qty").HeaderText = "الكمية (بالوحدة الصغرى)"
        problems.Columns("Qty").ReadOnly = True
        problems.Columns("Cost").HeaderText = "سعر تكلفة وحدة الشراء"
        problems.Columns("Factor").HeaderText = "عدد الصغرى في وحدة الشراء"
        problems.Columns("Problem").HeaderText = "الناقص"
        problems.Columns("Problem").ReadOnly = True
    End Sub

    ''' <summary>
    ''' Shown when accounting already runs. The date shown prefers OpeningDate over StartDate, and
    ''' the date text is empty when both are missing. All action controls are disabled so the start
    ''' can't be changed again from this form.
    ''' </summary>
    Private Sub ShowRunning(ByVal state As AccountingStartWizardHelper.AccountingStartState)
        banner.Text = "✓ الحسابات شغالة"
        banner.BackColor = Color.ForestGreen
        Dim started As Date? = If(state.OpeningDate, state.StartDate)
        step1Status.Text = "✓ الحسابات بدأت من يوم " + If(started.HasValue, started.Value.ToString("yyyy/MM/dd"), "") _
                           + If(state.ZeroStart, " (بداية من الصفر)", "")
        step1Status.ForeColor = Color.ForestGreen
        step2Status.Text = "✓ تم."
        step3Status.Text = "✓ تم."
        problems.Visible = False
        step4Status.Text = "✓ كل بيع وشراء ومرتجع بيتحسب لوحده. أي تصحيح دلوقتي بيكون بقيد تسوية من المحاسب."
        For Each ctl As Control In New Control() {startDate, saveDate, openCount, refreshButton, startButton}
            ctl.Enabled = False
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds problemRows on every call. Each stock line with non-zero quantity counts once and
    ''' is either added to the ready value or listed as a problem. It also sets the flags StartAsync
    ''' reads.
    ''' </summary>
    Private Sub ShowDraft()
        Dim lines = draft.Tables("Lines")
        Dim stocked As Integer = 0
        Dim problemCount As Integer = 0
        Dim readyValue As Decimal = 0
        problemRows.Rows.Clear()
        For Each r As DataRow In lines.Rows
            ' Other kinds and zero-quantity stock lines are skipped. Example: 10 STOCK lines, 3
            ' with zero quantity and 2 with a problem give stocked 7, problemCount 2, and
            ' readyValue summed from the other 5.
            If CStr(r("Kind")) <> "STOCK" OrElse CDec(r("Qty")) = 0 Then Continue For
            stocked += 1
            Dim problem As String = AccountingStartWizardHelper.StockLineProblem(r)
            If problem = "" Then
                readyValue += AccountingStartWizardHelper.StockLineValue(r)
            Else
                problemCount += 1
                problemRows.Rows.Add(r("Key"), r("Label"), r("Qty"), r("Cost"), r("Factor"), problem)
            End If
        Next
        ' Counts customers with any non-zero debit or credit; it is only reported when above zero.
        Dim customers = lines.Select("Kind='CUSTOMER' AND (Debit<>0 OR Credit<>0)").Length

        If stocked = 0 Then
            step2Status.Text = "• مفيش بضاعة في البرنامج لحد دلوقتي. اعمل الجرد، أو كمّل لو الصيدلية فعلًا مفيهاش بضاعة."
            step2Status.ForeColor = Color.DarkOrange
        Else
            step2Status.Text = "✓ لقيت " & stocked.ToString("N0", System.Globalization.CultureInfo.InvariantCulture) _
                & " صنف عليهم رصيد، قيمتهم حوالي " & readyValue.ToString("N2", System.Globalization.CultureInfo.InvariantCulture) & " جنيه" _
                & If(customers > 0, "، و" & customers.ToString("N0", System.Globalization.CultureInfo.InvariantCulture) & " عميل عليهم رصيد.", ".")
            ' The RunningStart extended property marks a draft whose balances come from the
            ' program's own history, so supplier counts and a source explanation are appended.
            If draft.ExtendedProperties.ContainsKey("RunningStart") Then
                Dim suppliers = lines.Select("Kind='SUPPLIER' AND (Debit<>0 OR Credit<>0)").Length
                step2Status.Text &= vbCrLf & "الصيدلية شغالة على البرنامج قبل يوم البداية، فالأرصدة متاخدة من البرنامج نفسه " & _
                                    "لآخر يوم قبل البداية: البضاعة من حركاتها، و" & suppliers.ToString("N0", System.Globalization.CultureInfo.InvariantCulture) & _
                                    " مورد والعملاء من كشوفهم، والخزن من كشف حسابها."
            End If
            step2Status.ForeColor = Color.ForestGreen
        End If

        problems.Visible = problemCount > 0
        If problemCount = 0 Then
            step3Status.Text = "✓ كل الأصناف ليها سعر تكلفة."
            step3Status.ForeColor = Color.ForestGreen
        Else
            step3Status.Text = "• " & problemCount.ToString("N0", System.Globalization.CultureInfo.InvariantCulture) _
                & " صنف ناقصهم سعر تكلفة أو رصيدهم بالسالب. اختياري: كمّلهم في الجدول تحت، أو ابدأ وهم يتحسبوا بصفر تحت المراجعة."
            step3Status.ForeColor = Color.DarkOrange
        End If

        ' Start is enabled whenever a draft is shown, even with no stock or with problems;
        ' StartAsync asks for confirmation in those cases.
        startButton.Enabled = True
        _hasStock = stocked > 0
        _problemCount = problemCount
        ' Problem rows only come from stocked lines, so problemCount > 0 implies stocked > 0 and
        ' the three branches never overlap.
        If problemCount > 0 Then
            step4Status.Text = "جاهز. تقدر تبدأ دلوقتي؛ " _
                & problemCount.ToString("N0", System.Globalization.CultureInfo.InvariantCulture) & " صنف هيتحسبوا بصفر لحد ما المحاسب يراجعهم."
            banner.Text = "الخطوة الجاية: ابدأ الحسابات"
        ElseIf stocked = 0 Then
            step4Status.Text = "مفيش بضاعة لسه. اعمل الجرد الأول؛ ابدأ من غيره بس لو الصيدلية فعلًا مفيهاش بضاعة."
            banner.Text = "الخطوة الجاية: اعمل الجرد"
        Else
            step4Status.Text = "جاهز. دوس «ابدأ الحسابات»."
            banner.Text = "الخطوة الجاية: ابدأ الحسابات"
        End If
    End Sub

    ''' <summary>
    ''' Copies an edited grid row's Cost and Factor into the matching draft line, then re-renders.
    ''' Rows outside the grid and a missing draft are ignored.
    ''' </summary>
    Private Sub ApplyProblemEdit(ByVal rowIndex As Integer)
        If rowIndex < 0 OrElse rowIndex >= problems.Rows.Count OrElse draft Is Nothing Then Exit Sub
        Dim edit = CType(problems.Rows(rowIndex).DataBoundItem, DataRowView).Row
        ' Single quotes are doubled because the key is embedded in a DataTable.Select filter
        ' string.
        Dim found = draft.Tables("Lines").Select("Key='" & CStr(edit("Key")).Replace("'", "''") & "'")
        ' Zero or several matches leave the draft untouched.
        If found.Length <> 1 Then Exit Sub
        ' Negative entries are clamped to zero, e.g. -5 becomes 0. A cleared (DBNull) cell leaves
        ' the draft value as it was.
        If Not IsDBNull(edit("Cost")) Then found(0)("Cost") = Math.Max(0D, CDec(edit("Cost")))
        If Not IsDBNull(edit("Factor")) Then found(0)("Factor") = Math.Max(0D, CDec(edit("Factor")))
        ' BeginInvoke defers ShowDraft until the edit event has returned, because ShowDraft clears
        ' and refills the table the grid is still bound to.
        BeginInvoke(New Action(AddressOf ShowDraft))
    End Sub

    ''' <summary>
    ''' Only the date part of the picker is saved, with a fixed branch name when the state had none.
    ''' </summary>
    Private Function SaveDateAsync() As Task
        Return Task.Run(Sub()
                            AccountingCutoverHelper.SaveAccountingCutoverPlan(cs, startDate.Value.Date, If(BranchOrDefault(), "الفرع الرئيسي"), reviewer)
                        End Sub)
    End Function

    ''' <summary>
    ''' Runs the work and, if asked, a full reload with a rebuilt draft. Any exception from either
    ''' is shown as a warning, and the Finally always resets the wait cursor.
    ''' </summary>
    Private Async Function RunStep(work As Func(Of Task), reload As Boolean) As Task
        UseWaitCursor = True
        Try
            Await work()
            If reload Then Await ReloadAsync(rebuildDraft:=True)
        Catch ex As Exception
            MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Finally
            UseWaitCursor = False
        End Try
    End Function

    Private _branch As String = ""
    ''' <summary>
    ''' Set only when the state has a start date; StartAsync shows it in the final confirmation.
    ''' </summary>
    Private _savedStart As Date
    Private _hasStock As Boolean
    Private _problemCount As Integer

    ''' <summary>
    ''' Reads state off the UI thread, then updates controls after the Await on the UI context. With
    ''' no start date, it clears the draft and disables Start. Any failure turns the banner red and
    ''' puts the message in step 4.
    ''' </summary>
    Private Async Function ReloadAsync(rebuildDraft As Boolean) As Task
        UseWaitCursor = True
        Try
            Dim st = Await Task.Run(Function() AccountingStartWizardHelper.ReadAccountingStartState(cs))
            _branch = st.BranchName
            If st.Running Then
                ShowRunning(st)
            Else
                banner.BackColor = Color.SteelBlue
                If st.StartDate.HasValue Then
                    startDate.Value = st.StartDate.Value
                    _savedStart = st.StartDate.Value
                    step1Status.Text = "✓ يوم البداية: " & st.StartDate.Value.ToString("yyyy/MM/dd") & " (تقدر تغيّره قبل ما تبدأ الحسابات)"
                    step1Status.ForeColor = Color.ForestGreen
                Else
                    startDate.Value = Date.Today
                    step1Status.Text = "• لسه محددتش يوم البداية."
                    step1Status.ForeColor = Color.DarkOrange
                    ' Dropping the draft means a later Start click or grid edit does nothing until
                    ' a date is saved.
                    draft = Nothing
                    step2Status.Text = ""
                    step3Status.Text = ""
                    problems.Visible = False
                    step4Status.Text = "حدد يوم البداية الأول."
                    startButton.Enabled = False
                    banner.Text = "الخطوة الجاية: حدد يوم بداية الحسابات"
                    ' Exit Try skips draft preparation; the Finally still resets the cursor.
                    Exit Try
                End If
                ' With rebuildDraft False an existing draft, with its grid edits, is kept; every
                ' caller here passes True.
                If rebuildDraft OrElse draft Is Nothing Then
                    draft = Await Task.Run(Function() AccountingStartWizardHelper.PrepareAccountingStartDraft(cs))
                End If
                ShowDraft()
            End If
        Catch ex As Exception
            banner.Text = "فيه مشكلة لازم تتصلح"
            banner.BackColor = Color.Firebrick
            step4Status.Text = ex.Message
            startButton.Enabled = False
        Finally
            UseWaitCursor = False
        End Try
    End Function

    Private Async Function StartAsync() As Task
        If draft Is Nothing Then Exit Function
        ' Commits a pending cell edit so CellEndEdit copies it into the draft before the draft is
        ' used.
        problems.EndEdit()
        ' With no stocked items a second warning is required, and its default button is No.
        If Not _hasStock Then
            If MessageBox.Show("مفيش ولا صنف عليه رصيد في البرنامج." & vbCrLf &
                               "لو بدأت كده، البضاعة اللي هتجردها بعدين هتتحسب كأنها مكسب." & vbCrLf & vbCrLf &
                               "متأكد إن الصيدلية مفيهاش بضاعة؟", Text, MessageBoxButtons.YesNo,
                               MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then Exit Function
        End If
        ' Always asks for confirmation, naming the saved start date and, when there are problem
        ' items, how many will be valued at zero.
        If MessageBox.Show("الحسابات هتبدأ دلوقتي من يوم " & _savedStart.ToString("yyyy/MM/dd") & "." & vbCrLf &
                           If(_problemCount > 0, _problemCount.ToString("N0", System.Globalization.CultureInfo.InvariantCulture) & " صنف من غير تكلفة هيتحسبوا بصفر تحت المراجعة." & vbCrLf, "") &
                           "بعد كده مش هينفع تغيّر يوم البداية، والتصحيح بيكون بقيد من المحاسب." & vbCrLf & vbCrLf & "نبدأ؟",
                           Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Exit Function
        ' The draft reference is captured before awaiting, so a reload replacing the field doesn't
        ' change what the worker uses.
        Dim useDraft = draft
        Await RunStep(Function() Task.Run(Sub()
                                              AccountingStartWizardHelper.StartAccountingFromDraft(cs, useDraft, reviewer)
                                          End Sub), reload:=True)
    End Function

    ''' <summary>
    ''' RunStep catches its own exceptions, so this Async Sub handler doesn't rethrow into the event
    ''' loop.
    ''' </summary>
    Private Async Sub OnSaveDate()
        Await RunStep(AddressOf SaveDateAsync, reload:=True)
    End Sub

    ''' <summary>
    ''' Rebuilds the draft so stock counted in the other screen is picked up.
    ''' </summary>
    Private Async Sub OnRefresh()
        Await ReloadAsync(rebuildDraft:=True)
    End Sub

    Private Async Sub OnStart()
        Await StartAsync()
    End Sub

    ''' <summary>
    ''' Runs the first load with a freshly prepared draft.
    ''' </summary>
    Private Async Sub OnWizardShown()
        Await ReloadAsync(rebuildDraft:=True)
    End Sub

End Class
