' A tabbed accounting workspace for editing the chart of accounts, posting manual journal entries,
' browsing journal history, planning the accounting start and reconciling parties. It also maps
' finance and sales accounts, and reviews, posts, corrects and reverses sale and return journals.
' The constructor calls one Build method per tab. Each Build method creates its controls and wires
' lambdas that share captured locals, such as a reviewed id, a source hash or a journal to
' reverse, between a preview button and a post button. Posting is only possible after a preview
' has stored those values, and changing any input clears them. The Load handler reads setup, the
' saved start plan and the chart on a background thread, then ApplyChart fills the tree, the
' parent list and the journal account column. Every successful save ends by refreshing the history
' grid.
Imports System.Data.SqlClient

Public Class frmAccountingJournal

    ''' <summary>
    ''' Passed unchanged to every helper call and SQL read on every tab; it is set once in the
    ''' constructor.
    ''' </summary>
    Private ReadOnly connectionString As String
    ''' <summary>
    ''' Passed to the save, post, correct and reverse helpers as the acting user, and to the
    ''' automation and start dialogs.
    ''' </summary>
    Private ReadOnly userName As String
    ''' <summary>
    ''' The chart table last given to ApplyChart. SuggestCodeForParent reads it and does nothing
    ''' while it is Nothing, which is the case until the first load finishes.
    ''' </summary>
    Private chart As DataTable
    ''' <summary>
    ''' AccountID of the account opened from the tree, or 0 while a new account is being entered.
    ''' SaveChartAccount receives it to choose between update and insert. SuggestCodeForParent stays
    ''' silent when it is nonzero. The background relink in Load only re-applies the chart while it
    ''' is 0.
    ''' </summary>
    Private editingId As Integer
    ''' <summary>
    ''' Set to True by cell edits, row removal and description edits in the journal tab, and reset
    ''' only by ClearEntry. ResetEntry and FormClosing ask before discarding when it is True.
    ''' </summary>
    Private dirty As Boolean
    ''' <summary>
    ''' In ApplyChart a group node is expanded only if it has this many children or fewer. A group
    ''' with 50 children opens, and one with 51 stays collapsed.
    ''' </summary>
    Private Const ExpandedGroupLimit As Integer = 50
    ''' <summary>
    ''' The code SuggestCodeForParent last wrote into codeBox. Comparing against it tells an
    ''' untouched suggestion from a code the user typed. For example, if "1101" was suggested and is
    ''' still in the box, picking another parent replaces it; if the user changed it to "1105", it
    ''' is left alone.
    ''' </summary>
    Private suggestedCode As String = ""

    ''' <summary>
    ''' Builds every tab synchronously, so the form is complete before Load runs. Each Build method
    ''' appends its own page, which makes the tab order follow the call order below.
    ''' </summary>
    Public Sub New(ByVal db As String, ByVal currentUser As String)
        connectionString = db
        userName = currentUser
        Text = "شجرة الحسابات والقيود اليومية"
        Size = New Size(1150, 760)
        MinimumSize = New Size(950, 650)
        StartPosition = FormStartPosition.CenterParent
        ' RightToLeftLayout mirrors only the control it is set on, so the form, the tab control
        ' and the tree each get it separately.
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        tabs.RightToLeftLayout = True
        tree.RightToLeftLayout = True
        Font = New Font("Tahoma", 10.0F)
        Controls.Add(tabs)
        BuildChartTab()
        ' This page is created here but only added after all the Build calls, so it ends up as the
        ' last tab.
        Dim autoTab As New TabPage("التشغيل التلقائي")
        Dim autoButton As New Button() With {.Text = "إعداد ومتابعة الترحيل التلقائي", .Dock = DockStyle.Top, .Height = 45}
        autoTab.Controls.Add(autoButton)
        ' The automation dialog is modal and is disposed by Using once it closes. Nothing on this
        ' form is refreshed afterwards.
        AddHandler autoButton.Click, Sub()
                                         Using automation As New frmAccountingAutomation(connectionString, userName)
                                             automation.ShowDialog(Me)
                                         End Using
                                     End Sub
        BuildJournalTab()
        BuildHistoryTab()
        BuildCutoverTab()
        BuildPartyReconciliationTab()
        BuildFinanceMapTab()
        BuildSalesReviewTab()
        BuildSalesMapTab()
        BuildSalesReversalTab()
        BuildReturnReviewTab()
        BuildReturnReversalTab()
        tabs.TabPages.Add(autoTab)
        ' Runs in two phases. The first phase disables the tabs until setup, the plan and the
        ' chart are loaded; if it fails, the error is shown and the form closes. The second phase
        ' tries to add automatic account links and silently ignores any failure. Only the first
        ' phase can block the user.
        AddHandler Load, Async Sub()
                             ' تجهيز الإعدادات والخطة أولاً لظهور الشاشة سريعاً، ثم الشجرة بعدها.
                             UseWaitCursor = True : tabs.Enabled = False
                             ' These locals are assigned inside the background lambda and read
                             ' after the Await. The Await guarantees that the lambda has finished
                             ' before they are used.
                             Dim earlyPlan As DataTable = Nothing
                             Dim loaded As DataTable = Nothing
                             Try
                                 Await Task.Run(Sub()
                                                    Using span = OpenPerfTrace.StepTimer("AccountingJournal", "open: setup + plan")
                                                        ' Setup runs before the plan and chart are read,
                                                        ' within the same background task, so the reads see
                                                        ' whatever the setup call prepared.
                                                        AccountingAutomationHelper.EnsureAccountingSetup(connectionString)
                                                        earlyPlan = AccountingCutoverHelper.ReadAccountingCutoverPlan(connectionString)
                                                    End Using
                                                    Using span = OpenPerfTrace.StepTimer("AccountingJournal", "open: chart")
                                                        loaded = AccountingJournalHelper.ReadChart(connectionString)
                                                    End Using
                                                End Sub)
                                 ' The user may close the form while the background read is
                                 ' running. Returning here avoids touching disposed controls.
                                 If IsDisposed Then Return
                                 ' This timer is disposed by hand after ApplyChart, so it measures
                                 ' only the UI work of filling the tree and lists.
                                 Dim traceTree = OpenPerfTrace.StepTimer("AccountingJournal", "open: show tree")
                                 ' Only the first plan row is used. An empty plan leaves the
                                 ' default date and branch untouched.
                                 If earlyPlan.Rows.Count > 0 Then
                                     cutoverDate.Value = CDate(earlyPlan.Rows(0)("StartDate"))
                                     branchBox.Text = CStr(earlyPlan.Rows(0)("BranchName"))
                                     ' Assigning the date can raise cutoverDate.ValueChanged,
                                     ' whose handler clears the grid and writes a "date changed"
                                     ' status. Setting the status after the date keeps this load
                                     ' message instead.
                                     cutoverStatus.Text = "تم تحميل خطة البداية؛ اضغط فحص الحركات لعرض الوضع الحالي."
                                 End If
                                 ' ApplyChart ends with NewAccount, so the account editor starts
                                 ' empty with a suggested code.
                                 ApplyChart(loaded)
                                 traceTree.Dispose()
                             Catch ex As Exception
                                 If IsDisposed Then Return
                                 ' Closing here still runs the Finally block. The Finally block
                                 ' checks IsDisposed before re-enabling anything.
                                 ShowError(ex) : Close() : Return
                             Finally
                                 If Not IsDisposed Then
                                     UseWaitCursor = False : tabs.Enabled = True
                                 End If
                             End Try
                             Try
                                 ' لا نُعطّل واجهة المحاسبة بسبب مسائل الربط التي قد تحتاج مطابقة يدوية؛
                                 ' هذه مسائل تشغيل منفصلة والواجهة تبقى متاحة.
                                 Dim linked = Await Task.Run(Function()
                                                                 ' The counts returned by both helpers are summed. A
                                                                 ' party failure is swallowed, so the finance count
                                                                 ' still decides whether the chart is re-read.
                                                                 Dim count As Integer = AccountingAutoMapHelper.EnsureAutomaticFinanceMaps(connectionString)
                                                                 Try
                                                                     count += AccountingPartyAccountHelper.EnsurePartyAccounts(connectionString, 30)
                                                                 Catch
                                                                     ' تعذر ربط الأطراف لا يمنع باقي الربط.
                                                                 End Try
                                                                 ' When the sum is 0, no second chart read happens
                                                                 ' and Nothing is returned, so nothing is re-applied.
                                                                 ' For example, 0 from finance and 0 from parties
                                                                 ' gives Nothing, while 0 and 3 gives a fresh chart.
                                                                 Return If(count > 0, AccountingJournalHelper.ReadChart(connectionString), Nothing)
                                                             End Function)
                                 ' ApplyChart ends in NewAccount, which clears codeBox and
                                 ' nameBox. The refresh is therefore skipped while an existing
                                 ' account is open or the user has started typing a new name, so
                                 ' their input is not wiped.
                                 If linked IsNot Nothing AndAlso Not IsDisposed AndAlso editingId = 0 AndAlso nameBox.Text.Trim() = "" Then ApplyChart(linked)
                             Catch
                             End Try
                         End Sub
        ' Cancels the close only when a journal entry has unsaved changes and the user does not
        ' answer Yes.
        AddHandler FormClosing, Sub(sender, e)
                                    If dirty AndAlso MessageBox.Show("يوجد قيد لم يُحفظ. هل تريد إغلاق الشاشة؟", Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then e.Cancel = True
                                End Sub
    End Sub

    ''' <summary>
    ''' Shared factory for the result grids: read-only, no add or delete rows, single full-row
    ''' selection and columns stretched to fill the width.
    ''' </summary>
    Private Shared Function ReadOnlyGrid() As DataGridView
        Return New DataGridView() With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .AllowUserToDeleteRows = False, .MultiSelect = False, .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill}
    End Function

    ''' <summary>
    ''' Sale-return review and posting. The captured locals reviewedReturnId,
    ''' latestReversalJournalId and current hold what the last successful preview allows to be
    ''' posted. There are two posting paths: a first post of an unposted return, or a corrected
    ''' version after the previous journal was reversed.
    ''' </summary>
    Private Sub BuildReturnReviewTab()
        Dim page As New TabPage("فحص مرتجع بيع")
        Dim bar = Toolbar()
        ' The return id that produced the stored hash. The post handler uses this value, not the
        ' numeric box, and any change to the box clears the candidate anyway.
        Dim reviewedReturnId As Integer
        ' Nonzero only when the preview found a reversed earlier version. It switches the post to
        ' the correction call and makes a reason mandatory.
        Dim latestReversalJournalId As Integer
        Dim reviewNumber As New NumericUpDown() With {.Minimum = 1, .Maximum = Integer.MaxValue, .Width = 140}
        AddField(bar, "المعرف الداخلي للمرتجع", reviewNumber)
        Dim runReview As New Button() With {.Text = "فحص المرتجع", .AutoSize = True, .Height = 36}
        bar.Controls.Add(runReview)
        Dim includeSaleDistribution As New CheckBox() With {.Text = "معاينة توزيع الخصم والضريبة والتكلفة من البيع المعتمد", .AutoSize = True}
        bar.Controls.Add(includeSaleDistribution)
        Dim includePosting As New CheckBox() With {.Text = "معاينة القيد للاعتماد", .AutoSize = True}
        bar.Controls.Add(includePosting)
        Dim postButton As New Button() With {.Text = "اعتماد قيد المرتجع", .AutoSize = True, .Height = 36, .Enabled = False}
        bar.Controls.Add(postButton)
        Dim reversalDate As New DateTimePicker() With {.Format = DateTimePickerFormat.Short, .Width = 140, .Enabled = False}
        Dim reversalReason As New TextBox() With {.Width = 300, .MaxLength = 500, .Enabled = False}
        AddField(bar, "تاريخ القيد المصحح", reversalDate)
        AddField(bar, "سبب التصحيح", reversalReason)
        ' SourceHash from the last journal preview. Nothing or blank means there is nothing to
        ' post, and the post handler exits at once.
        Dim current As String = Nothing
        ' Resets everything the post button depends on: hash, correction target, caption and the
        ' enabled state of the date and reason. It is wired to every input that changes what a
        ' preview means.
        Dim clearCandidate As Action = Sub()
                                           current = Nothing : postButton.Enabled = False : latestReversalJournalId = 0 : postButton.Text = "اعتماد قيد المرتجع" : reversalDate.Enabled = False : reversalReason.Enabled = False
                                       End Sub
        ' Changing the id or either option after a preview discards the candidate, so a hash is
        ' never posted for inputs other than the ones it was read with.
        AddHandler reviewNumber.ValueChanged, Sub() clearCandidate()
        AddHandler includeSaleDistribution.CheckedChanged, Sub() clearCandidate()
        AddHandler includePosting.CheckedChanged, Sub() clearCandidate()
        Dim grid = ReadOnlyGrid()
        grid.DefaultCellStyle.WrapMode = DataGridViewTriState.True
        grid.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCells
        Dim note As New Label() With {.Dock = DockStyle.Bottom, .Height = 80, .Padding = New Padding(8), .Text = "الفحص لا يعدّل المرتجع ولا ينشئ قيدًا. توزيع الخصم والضريبة يحتاج مراجعة مع القيد الأصلي قبل الترحيل."}
        AddHandler runReview.Click, Async Sub()
                                        ' The inputs are copied before the Await, and the controls
                                        ' are disabled, so the background read uses exactly the
                                        ' values shown when the button was pressed.
                                        Dim returnId = Convert.ToInt32(reviewNumber.Value), includeDistribution = includeSaleDistribution.Checked, includeJournal = includePosting.Checked
                                        ' The candidate is cleared before the read, so a failed or
                                        ' partial review leaves no stale hash behind.
                                        clearCandidate()
                                        includePosting.Enabled = False : runReview.Enabled = False : reviewNumber.Enabled = False : includeSaleDistribution.Enabled = False
                                        grid.DataSource = Nothing : note.Text = "جارٍ فحص المرتجع " & returnId.ToString()
                                        Try
                                            Dim result = Await Task.Run(Function() AccountingReturnReviewHelper.ReadAccountingReturnReview(connectionString, returnId, includeDistribution, includeJournal))
                                            If IsDisposed Then Return
                                            grid.DataSource = result
                                            note.Text = "فحص المرتجع " & returnId.ToString() & ": لم تُعدّل بيانات ولم يُنشأ قيد. المطابقة مع بيانات التشغيل الحالية، وليست اعتمادًا للتوزيع المحاسبي."
                                            ' The notes overwrite each other in order: the plain
                                            ' note, then the distribution note, then any journal
                                            ' note. The last case that applies is the one shown.
                                            If includeDistribution Then note.Text = "معاينة توزيع من قيد البيع " & Convert.ToString(result.ExtendedProperties("SaleJournalID")) & ". التوزيع تراكمي بترتيب معرفات المرتجعات؛ أي فرق مع الصافي المحفوظ يحتاج مراجعة. لم يُحفظ توزيع أو قيد."
                                            ' A hash is only stored when the journal preview
                                            ' option is checked. A review without it never enables
                                            ' the post button.
                                            If includeJournal Then
                                                ' There are three outcomes. The return may already
                                                ' be posted and not reversed, which shows a note
                                                ' only and offers no post. It may be posted and
                                                ' reversed, which offers a correction. Or it may not
                                                ' be posted yet, which offers a first post.
                                                If result.ExtendedProperties.ContainsKey("JournalID") Then
                                                    note.Text = "المرتجع معتمد بالقيد " & Convert.ToString(result.ExtendedProperties("JournalID")) & If(CBool(result.ExtendedProperties("ChangedAfterPosting")), ". البيانات تغيرت؛ يلزم تسوية ولا يتكرر القيد.", ". لا يتكرر القيد عند إعادة الطلب.")
                                                    If result.ExtendedProperties.ContainsKey("ReversalJournalID") Then
                                                        ' The id of the latest reversal becomes the
                                                        ' correction target. Its presence later forces a
                                                        ' reason and routes the post to
                                                        ' CorrectReviewedAccountingReturn.
                                                        latestReversalJournalId = CInt(result.ExtendedProperties("ReversalJournalID"))
                                                        current = CStr(result.ExtendedProperties("SourceHash"))
                                                        reviewedReturnId = returnId
                                                        postButton.Text = "اعتماد قيد المرتجع المصحح"
                                                        postButton.Enabled = True
                                                        reversalDate.Enabled = True
                                                        reversalReason.Enabled = True
                                                        note.Text = "آخر إصدار معكوس بالقيد " & latestReversalJournalId.ToString() & ". راجع المعاينة وأدخل تاريخ وسبب التصحيح؛ سيُحفظ إصدار جديد مع بقاء الإصدارات السابقة."
                                                    End If
                                                Else
                                                    ' An unposted return: the hash and id are stored and
                                                    ' the plain post is enabled. The date and reason
                                                    ' stay disabled because no correction is involved.
                                                    current = CStr(result.ExtendedProperties("SourceHash"))
                                                    reviewedReturnId = returnId
                                                    postButton.Enabled = True
                                                    note.Text = "معاينة قيد المرتجع: راجع الحسابات والتوزيع وطريقة رد المبلغ قبل الاعتماد. لم يُحفظ قيد بعد."
                                                End If
                                            End If
                                        Catch ex As Exception
                                            If Not IsDisposed Then note.Text = "تعذر الفحص: " & ex.Message
                                        Finally
                                            ' Re-enables the review inputs whatever happened. The
                                            ' post button is not touched here, so it stays as the
                                            ' branch above left it.
                                            If Not IsDisposed Then runReview.Enabled = True : reviewNumber.Enabled = True : includeSaleDistribution.Enabled = True : includePosting.Enabled = True
                                        End Try
                                    End Sub
        ' Posts the reviewed candidate. It asks for confirmation, then a reason when correcting,
        ' and calls the helper in the background.
        AddHandler postButton.Click, Async Sub()
                                         If String.IsNullOrWhiteSpace(current) Then Exit Sub
                                         If MessageBox.Show("هل راجعت توزيع المرتجع وحساب رد المبلغ أو تخفيض العميل؟ سيُحفظ القيد المعروض والتوزيع المعتمد دون تعديل المرتجع أو المخزون أو النقدية. تسوية أي تعديل لاحق تحتاج مراجعة مستقلة.", "اعتماد مرتجع البيع", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Exit Sub
                                         ' A reason is required only on the correction path. It is
                                         ' checked after the confirmation dialog, so the user may
                                         ' be asked twice.
                                         If latestReversalJournalId > 0 AndAlso String.IsNullOrWhiteSpace(reversalReason.Text) Then MessageBox.Show("اكتب سبب تصحيح المرتجع أولًا.", Text) : Exit Sub
                                         ' These values are copied before clearCandidate, which
                                         ' zeroes current and latestReversalJournalId. The
                                         ' background call uses the copies.
                                         Dim id = reviewedReturnId, hash = current, reversalToCorrect = latestReversalJournalId, correctionDate = reversalDate.Value.Date, correctionReason = reversalReason.Text
                                         ' Clearing here means a second click cannot submit the
                                         ' same hash. After success or failure, a new preview is
                                         ' needed before posting again.
                                         clearCandidate()
                                         ' Disabling the whole bar blocks both review and post
                                         ' while the background call is running.
                                         bar.Enabled = False
                                         Try
                                             Dim journalId = Await Task.Run(Function()
                                                                                ' The path is chosen by the copied target. For
                                                                                ' example, a preview that found ReversalJournalID 42
                                                                                ' leads to the correction call with 42, the chosen
                                                                                ' date and the reason; a target of 0 leads to the
                                                                                ' plain post.
                                                                                If reversalToCorrect > 0 Then Return AccountingReturnReviewHelper.CorrectReviewedAccountingReturn(connectionString, id, hash, reversalToCorrect, correctionDate, correctionReason, userName, True)
                                                                                Return AccountingReturnReviewHelper.PostReviewedAccountingReturn(connectionString, id, hash, userName, True)
                                                                            End Function)
                                             If IsDisposed Then Return
                                             note.Text = "تم اعتماد المرتجع " & id.ToString() & " بالقيد " & journalId.ToString() & ". لم تتغير بيانات التشغيل."
                                             ' A failed refresh is reported in its own message
                                             ' box, so the success note above stays visible.
                                             ReloadHistoryAfterSave()
                                         Catch ex As Exception
                                             If Not IsDisposed Then note.Text = "تعذر الاعتماد: " & ex.Message & " أعد المعاينة للتحقق من الحالة."
                                         Finally
                                             If Not IsDisposed Then bar.Enabled = True
                                         End Try
                                     End Sub
        ' The Fill grid is added first so that the later top bar and bottom note take their edges
        ' before the grid fills the remaining space.
        page.Controls.Add(grid)
        page.Controls.Add(bar)
        page.Controls.Add(note)
        tabs.TabPages.Add(page)
    End Sub

    ''' <summary>
    ''' Full reversal of a posted return journal. The preview reads the posted journal and stores
    ''' its id and the return id; the post reverses that journal. Both buttons that read data run
    ''' synchronously through AddButton, so their errors appear as message boxes.
    ''' </summary>
    Private Sub BuildReturnReversalTab()
        Dim page As New TabPage("عكس قيد مرتجع بيع")
        Dim bar = Toolbar()
        ' postedReturn is the return id that was previewed. journalToReverse is the journal a post
        ' would reverse. The post handler requires both to match the current state.
        Dim postedReturn As Integer, journalToReverse As Integer
        Dim clearPreview As Action
        Dim returnNumber As New NumericUpDown() With {.Minimum = 1, .Maximum = Integer.MaxValue, .Width = 130}
        Dim reversalJournalDate As New DateTimePicker() With {.Format = DateTimePickerFormat.Short, .Width = 140}
        Dim reversalJournalReason As New TextBox() With {.Width = 350, .MaxLength = 500}
        Dim grid = ReadOnlyGrid()
        Dim noteLabel As New Label() With {.Dock = DockStyle.Bottom, .Height = 90, .Padding = New Padding(8), .Text = "اعرض القيد الأصلي ومعاينة عكسه. العكس المحاسبي لا يغير المرتجع أو المخزون أو النقدية. اعكس المرتجعات المعتمدة من الأحدث للأقدم؛ بعد العكس اعتمد التصحيح من فحص مرتجع بيع، من الأقدم للأحدث."}
        Dim postButton As New Button() With {.Text = "اعتماد عكس المرتجع", .AutoSize = True, .Height = 36, .Enabled = False}
        ' Wired to changes of the return id, so a preview for one return can never be posted while
        ' another id is shown.
        clearPreview = Sub()
                           postButton.Enabled = False
                           journalToReverse = 0
                           grid.DataSource = Nothing
                       End Sub
        AddField(bar, "المعرف الداخلي للمرتجع", returnNumber)
        ' Clears the previous target first, so an early exit leaves nothing postable.
        AddButton(bar, "عرض القيد ومعاينة العكس", Sub()
                                                      postButton.Enabled = False
                                                      journalToReverse = 0
                                                      grid.DataSource = Nothing
                                                      ' Tables(0) is read as the posted journal header,
                                                      ' Tables(1) as the lines shown for review and
                                                      ' Tables(2) as the version history used by the
                                                      ' history button.
                                                      Dim source As DataSet = AccountingReturnReversalHelper.ReadPostedReturn(connectionString, Convert.ToInt32(returnNumber.Value))
                                                      ' Exactly one header row is required. Zero rows, or
                                                      ' more than one, is treated as "no posted journal"
                                                      ' and nothing is enabled.
                                                      If source.Tables(0).Rows.Count <> 1 Then
                                                          noteLabel.Text = "لا يوجد قيد مرتجع معتمد لهذا المعرف."
                                                          Exit Sub
                                                      End If
                                                      Dim journal = source.Tables(0).Rows(0)
                                                      postedReturn = Convert.ToInt32(returnNumber.Value)
                                                      ' journalToReverse holds the id of the posted journal
                                                      ' that a reversal would target. Zero means there is
                                                      ' nothing to post.
                                                      journalToReverse = CInt(journal("JournalID"))
                                                      grid.DataSource = source.Tables(1)
                                                      ' A null ReversalJournalID means this journal has
                                                      ' not been reversed, so posting is enabled.
                                                      ' Otherwise the earlier reversal and its reason are
                                                      ' shown and the button stays disabled.
                                                      If IsDBNull(journal("ReversalJournalID")) Then
                                                          noteLabel.Text = "القيد الأصلي " & journalToReverse.ToString() & " بتاريخ " & CDate(journal("EntryDate")).ToString("yyyy/MM/dd") & ". راجع مبالغ العكس وأدخل السبب والتاريخ. لن يُنشأ قيد بديل."
                                                          postButton.Enabled = True
                                                      Else
                                                          noteLabel.Text = "عُكس المرتجع بالفعل بالقيد " & Convert.ToString(journal("ReversalJournalID")) & ". السبب: " & Convert.ToString(journal("Reason"))
                                                      End If
                                                  End Sub)
        ' Showing the history replaces the preview grid, so it also drops the target. A new
        ' preview is needed before reversing.
        AddButton(bar, "سجل إصدارات المرتجع", Sub()
                                                  postButton.Enabled = False
                                                  journalToReverse = 0
                                                  Dim source As DataSet = AccountingReturnReversalHelper.ReadPostedReturn(connectionString, Convert.ToInt32(returnNumber.Value))
                                                  grid.DataSource = source.Tables(2)
                                                  noteLabel.Text = "سجل جميع الإصدارات والعكس وأسباب التصحيح. اعرض معاينة العكس مجددًا قبل الاعتماد."
                                              End Sub)
        AddField(bar, "تاريخ العكس", reversalJournalDate)
        AddField(bar, "سبب العكس", reversalJournalReason)
        bar.Controls.Add(postButton)
        AddHandler returnNumber.ValueChanged, Sub() clearPreview()
        AddHandler postButton.Click, Async Sub()
                                         ' Rejects the click unless a preview set a target and the
                                         ' id box still shows the previewed return.
                                         If journalToReverse <= 0 OrElse postedReturn <> Convert.ToInt32(returnNumber.Value) Then Exit Sub
                                         If String.IsNullOrWhiteSpace(reversalJournalReason.Text) Then MessageBox.Show("اكتب سبب عكس المرتجع أولًا.", Text) : Exit Sub
                                         If MessageBox.Show("سيُحفظ عكس كامل للقيد " & journalToReverse.ToString() & " بتاريخ " & reversalJournalDate.Value.ToString("yyyy/MM/dd") & ". لن يتغير المرتجع أو المخزون أو النقدية. هل تعتمد المبالغ المعروضة؟", "عكس قيد مرتجع", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Exit Sub
                                         ' Copied before the Await so that edits made during the
                                         ' background call do not reach the helper.
                                         Dim id = postedReturn, journal = journalToReverse, journalDate = reversalJournalDate.Value.Date, reason = reversalJournalReason.Text
                                         bar.Enabled = False
                                         Try
                                             Dim reversalId = Await Task.Run(Function() AccountingReturnReversalHelper.ReverseReviewedReturn(connectionString, id, journal, journalDate, reason, userName))
                                             ' ReloadHistoryAfterSave is part of the single-line
                                             ' If, so it only runs while the form is still open.
                                             If Not IsDisposed Then noteLabel.Text = "تم حفظ قيد العكس " & reversalId.ToString() & ". القيد الأصلي محفوظ؛ لم تتغير بيانات التشغيل." : ReloadHistoryAfterSave()
                                         Catch ex As Exception
                                             If Not IsDisposed Then noteLabel.Text = "تعذر إكمال العكس: " & ex.Message & " أعد عرض القيد للتحقق من الحالة."
                                         Finally
                                             ' After success or failure the target is dropped and
                                             ' the button disabled, so a second reversal needs a
                                             ' new preview.
                                             If Not IsDisposed Then bar.Enabled = True : postButton.Enabled = False : journalToReverse = 0
                                         End Try
                                     End Sub
        page.Controls.Add(grid)
        page.Controls.Add(bar)
        page.Controls.Add(noteLabel)
        tabs.TabPages.Add(page)
    End Sub

    ''' <summary>
    ''' Sale review and posting, shaped like the return review. Two checkboxes decide how far the
    ''' preview goes. Only a preview that includes cost can store a hash and enable posting, either
    ''' as a first post or as a correction after a reversal.
    ''' </summary>
    Private Sub BuildSalesReviewTab()
        Dim page As New TabPage("فحص فاتورة بيع")
        Dim bar = Toolbar()
        ' reviewedSale is the sale id behind the stored hash. reversalSale is the latest reversal
        ' journal; nonzero switches to the correction call and requires a reason.
        Dim reviewedSale As Integer, reversalSale As Integer
        Dim reviewNumber As New NumericUpDown() With {.Minimum = 1, .Maximum = Integer.MaxValue, .Width = 140}
        AddField(bar, "المعرف الداخلي للفاتورة", reviewNumber)
        Dim runSaleReview As New Button() With {.Text = "فحص القيم المحفوظة", .AutoSize = True, .Height = 36}
        bar.Controls.Add(runSaleReview)
        Dim includeCosts As New CheckBox() With {.Text = "معاينة قيد الإيراد فقط (دون قيد التكلفة)", .AutoSize = True}
        bar.Controls.Add(includeCosts)
        Dim allowCostPreview As New CheckBox() With {.Text = "إضافة معاينة التكلفة بعد مطابقة المخزون", .AutoSize = True}
        bar.Controls.Add(allowCostPreview)
        Dim postPanel As New Button() With {.Text = "اعتماد قيد البيع بعد المراجعة", .AutoSize = True, .Height = 36, .Enabled = False}
        bar.Controls.Add(postPanel)
        Dim reversalDate As New DateTimePicker() With {.Format = DateTimePickerFormat.Short, .Width = 140, .Enabled = False}
        Dim reversalReason As New TextBox() With {.Width = 300, .MaxLength = 500, .Enabled = False}
        AddField(bar, "تاريخ القيد المصحح", reversalDate)
        AddField(bar, "سبب التصحيح", reversalReason)
        ' SourceHash of the last posting-capable preview. Nothing means the post button has
        ' nothing to submit.
        Dim pendingSaleHash As String = Nothing
        ' Resets the hash, the correction target, the caption and the date and reason fields. It
        ' runs on every input change and before each review or post.
        Dim clearSaleCandidate As Action = Sub()
                                               pendingSaleHash = Nothing : postPanel.Enabled = False : reversalSale = 0
                                               postPanel.Text = "اعتماد قيد البيع بعد المراجعة"
                                               reversalDate.Enabled = False : reversalReason.Enabled = False
                                           End Sub
        AddHandler reviewNumber.ValueChanged, Sub() clearSaleCandidate()
        AddHandler includeCosts.CheckedChanged, Sub() clearSaleCandidate()
        AddHandler allowCostPreview.CheckedChanged, Sub() clearSaleCandidate()
        Dim saleReviewGrid = ReadOnlyGrid()
        saleReviewGrid.DefaultCellStyle.WrapMode = DataGridViewTriState.True
        saleReviewGrid.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCells
        Dim saleReviewNote As New Label() With {.Dock = DockStyle.Bottom, .Height = 80, .Padding = New Padding(8), .Text = "الفحص والمعاينة لا يحفظان قيدًا. الاعتماد متاح بعد معاينة الإيراد والتكلفة ومراجعتها واعتماد الافتتاحي. الترحيل التلقائي للمبيعات غير مفعّل."}
        AddHandler runSaleReview.Click, Async Sub()
                                            runSaleReview.Enabled = False
                                            clearSaleCandidate()
                                            reviewNumber.Enabled = False : includeCosts.Enabled = False : allowCostPreview.Enabled = False
                                            Dim saleId As Integer = Convert.ToInt32(reviewNumber.Value)
                                            Dim includeCost As Boolean = allowCostPreview.Checked
                                            ' The ledger preview runs when either box is checked,
                                            ' and the cost preview only with allowCostPreview. For
                                            ' example, allowCostPreview alone gives ledger and
                                            ' cost, includeCosts alone gives ledger only, and
                                            ' neither gives a plain check of stored values.
                                            Dim includeLedger As Boolean = includeCosts.Checked OrElse includeCost
                                            saleReviewGrid.DataSource = Nothing
                                            saleReviewNote.Text = "جارٍ فحص الفاتورة " & saleId.ToString() & "..."
                                            Try
                                                ' The id and flags are locals captured before the
                                                ' Await, so changing the controls during the read
                                                ' has no effect on it.
                                                Dim table = Await Task.Run(Function() AccountingSalesReviewHelper.ReadAccountingSalesReview(connectionString, saleId, includeLedger, includeCost))
                                                If IsDisposed Then Return
                                                saleReviewGrid.DataSource = table
                                                saleReviewNote.Text = "الفاتورة " & saleId.ToString() & If(includeCost, ": معاينة الإيراد والتكلفة المحفوظة، بعد مطابقة الكميات. تصنيف الخدمات من بطاقة الصنف الحالية ويحتاج مراجعة تاريخية. ", If(includeLedger, ": معاينة الإيراد فقط دون التكلفة. ", ": فحص القيم المحفوظة. ")) & "لم يُحفظ قيد ولم تُعدّل الفاتورة."
                                                ' A revenue-only or plain review stops here. Without
                                                ' the cost preview no hash is stored, and posting
                                                ' stays disabled.
                                                If includeCost Then
                                                    ' There are three outcomes. The sale may be posted
                                                    ' and not reversed, which shows a note only. It may
                                                    ' be posted with a reversal, which offers a
                                                    ' correction. Or it may be unposted, which offers a
                                                    ' first post.
                                                    If table.ExtendedProperties.ContainsKey("JournalID") Then
                                                        saleReviewNote.Text = "الفاتورة معتمدة بالقيد " & Convert.ToString(table.ExtendedProperties("JournalID")) & If(CBool(table.ExtendedProperties("ChangedAfterPosting")), "؛ البيانات تغيرت بعد الاعتماد وتحتاج مراجعة وتسوية. لن يُنشأ قيد آخر.", "؛ لم تتغير بياناتها منذ الاعتماد ولن يتكرر القيد.")
                                                        If table.ExtendedProperties.ContainsKey("ReversalJournalID") Then
                                                            reversalSale = CInt(table.ExtendedProperties("ReversalJournalID"))
                                                            saleReviewNote.Text = "آخر إصدار معكوس بالقيد " & reversalSale.ToString() & ". المعروض معاينة الفاتورة الحالية؛ راجعها وأدخل تاريخ وسبب التصحيح لاعتماد إصدار جديد."
                                                            pendingSaleHash = CStr(table.ExtendedProperties("SourceHash"))
                                                            reviewedSale = saleId
                                                            postPanel.Text = "اعتماد القيد المصحح بعد العكس"
                                                            postPanel.Enabled = True
                                                            reversalDate.Enabled = True
                                                            reversalReason.Enabled = True
                                                        End If
                                                    Else
                                                        ' An unposted sale: the hash and id are stored, and
                                                        ' the plain post is enabled without date or reason.
                                                        pendingSaleHash = CStr(table.ExtendedProperties("SourceHash")) : reviewedSale = saleId : postPanel.Enabled = True
                                                    End If
                                                End If
                                            Catch ex As Exception
                                                If Not IsDisposed Then saleReviewNote.Text = "تعذر فحص الفاتورة " & saleId.ToString() & ": " & ex.Message
                                            Finally
                                                If Not IsDisposed Then runSaleReview.Enabled = True : reviewNumber.Enabled = True : includeCosts.Enabled = True : allowCostPreview.Enabled = True
                                            End Try
                                        End Sub
        AddHandler postPanel.Click, Async Sub()
                                        If String.IsNullOrWhiteSpace(pendingSaleHash) Then Exit Sub
                                        ' A reason is only demanded on the correction path, and it
                                        ' is checked before the confirmation dialog.
                                        If reversalSale > 0 AndAlso String.IsNullOrWhiteSpace(reversalReason.Text) Then MessageBox.Show("اكتب سبب التصحيح أولًا.", Text) : Exit Sub
                                        ' The extra sentence in the confirmation appears only when
                                        ' correcting. It names the reversal journal and the chosen
                                        ' date.
                                        Dim correction = If(reversalSale > 0, "سيُحفظ إصدار جديد بعد قيد العكس " & reversalSale.ToString() & " بتاريخ " & reversalDate.Value.ToString("yyyy/MM/dd") & ". ", "")
                                        If MessageBox.Show(correction & "هل راجعت القيد المعروض، وتكلفة الأصناف المحفوظة، وتصنيف الخدمات وقت البيع؟ سيتم حفظ الإيراد والتكلفة معًا دون تعديل الفاتورة.", "اعتماد قيد البيع", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Exit Sub
                                        ' Copied before clearSaleCandidate, which resets
                                        ' pendingSaleHash and reversalSale; the background call
                                        ' then uses the copies.
                                        Dim hash = pendingSaleHash, sale = reviewedSale, correctsId = reversalSale, correctionDate = reversalDate.Value.Date, correctionReason = reversalReason.Text
                                        clearSaleCandidate()
                                        ' The review inputs are disabled one by one. The post
                                        ' button and the correction fields were already disabled
                                        ' by clearSaleCandidate just above.
                                        runSaleReview.Enabled = False : reviewNumber.Enabled = False : includeCosts.Enabled = False : allowCostPreview.Enabled = False
                                        Try
                                            Dim id = Await Task.Run(Function()
                                                                        ' A nonzero copied reversal id sends the post to the
                                                                        ' correction helper with date and reason; zero sends
                                                                        ' it to the plain post helper.
                                                                        If correctsId > 0 Then Return AccountingSalesReviewHelper.CorrectReviewedAccountingSale(connectionString, sale, hash, correctsId, correctionDate, correctionReason, userName, True)
                                                                        Return AccountingSalesReviewHelper.PostReviewedAccountingSale(connectionString, sale, hash, userName, True)
                                                                    End Function)
                                            If IsDisposed Then Return
                                            saleReviewNote.Text = "تم اعتماد الفاتورة " & sale.ToString() & " بالقيد " & id.ToString() & ". لم تُعدّل الفاتورة أو المخزون."
                                            ReloadHistoryAfterSave()
                                        Catch ex As Exception
                                            ' On failure the user is told to preview again,
                                            ' because the candidate was already cleared before the
                                            ' call.
                                            If Not IsDisposed Then saleReviewNote.Text = "لم يكتمل الاعتماد: " & ex.Message & " أعد المعاينة للتحقق من الحالة قبل المحاولة."
                                        Finally
                                            If Not IsDisposed Then runSaleReview.Enabled = True : reviewNumber.Enabled = True : includeCosts.Enabled = True : allowCostPreview.Enabled = True
                                        End Try
                                    End Sub
        page.Controls.Add(saleReviewGrid)
        page.Controls.Add(bar)
        page.Controls.Add(saleReviewNote)
        tabs.TabPages.Add(page)
    End Sub

    ''' <summary>
    ''' Full reversal of a posted sale journal. The preview shows the journal lines with added
    ''' reversal columns; the post reverses the previewed journal id. The captured postedSale and
    ''' journalToReverse carry the preview into the post.
    ''' </summary>
    Private Sub BuildSalesReversalTab()
        Dim page As New TabPage("مراجعة وعكس قيد بيع")
        Dim bar = Toolbar()
        Dim postedSale As Integer, journalToReverse As Integer
        Dim clearSalePreview As Action
        Dim saleNumber As New NumericUpDown() With {.Minimum = 1, .Maximum = Integer.MaxValue, .Width = 130}
        Dim saleDate As New DateTimePicker() With {.Format = DateTimePickerFormat.Short, .Width = 140}
        Dim saleReason As New TextBox() With {.Width = 350, .MaxLength = 500}
        Dim saleGrid = ReadOnlyGrid()
        Dim saleNote As New Label() With {.Dock = DockStyle.Bottom, .Height = 80, .Padding = New Padding(8), .Text = "اعرض القيد المحاسبي حتى لو الفاتورة اتعدلت أو اتحذفت. العكس يلغي أثر القيد كاملًا فقط؛ لا يلغي البيع ولا يرجع مخزونًا أو نقدية، ولا ينشئ قيدًا بديلًا."}
        Dim postSaleReversal As New Button() With {.Text = "اعتماد قيد العكس", .AutoSize = True, .Height = 36, .Enabled = False}
        clearSalePreview = Sub()
                               postSaleReversal.Enabled = False
                               journalToReverse = 0
                               saleGrid.DataSource = Nothing
                           End Sub
        AddField(bar, "المعرف الداخلي للفاتورة", saleNumber)
        ' Every preview starts by dropping the previous target, so an early exit or an exception
        ' leaves nothing postable.
        AddButton(bar, "عرض القيد ومعاينة العكس", Sub()
                                                      postSaleReversal.Enabled = False
                                                      journalToReverse = 0
                                                      saleGrid.DataSource = Nothing
                                                      Dim source = AccountingSalesPostingHelper.ReadPostedSale(connectionString, Convert.ToInt32(saleNumber.Value))
                                                      ' Exactly one posted-journal row is required;
                                                      ' otherwise nothing is enabled.
                                                      If source.Tables(0).Rows.Count <> 1 Then
                                                          saleNote.Text = "لا يوجد قيد بيع معتمد لهذا المعرف."
                                                          Exit Sub
                                                      End If
                                                      Dim journal = source.Tables(0).Rows(0)
                                                      postedSale = Convert.ToInt32(saleNumber.Value)
                                                      journalToReverse = CInt(journal("JournalID"))
                                                      Dim mainTab = source.Tables(1)
                                                      ' The two added columns swap each line's sides to
                                                      ' show the reversal. For example, a line with debit
                                                      ' 100 and credit 0 shows reversal debit 0 and
                                                      ' reversal credit 100.
                                                      mainTab.Columns.Add("مدين العكس", GetType(Decimal))
                                                      mainTab.Columns.Add("دائن العكس", GetType(Decimal))
                                                      For Each mainRow As DataRow In mainTab.Rows
                                                          mainRow("مدين العكس") = mainRow("دائن")
                                                          mainRow("دائن العكس") = mainRow("مدين")
                                                      Next
                                                      saleGrid.DataSource = mainTab
                                                      ' Posting is enabled only when the journal has no
                                                      ' reversal yet. An existing reversal is shown with
                                                      ' its recorded reason instead.
                                                      If IsDBNull(journal("ReversalJournalID")) Then
                                                          saleNote.Text = "القيد الأصلي " & journalToReverse.ToString() & " بتاريخ " & CDate(journal("EntryDate")).ToString("yyyy/MM/dd") & ". راجع أعمدة العكس وأدخل السبب والتاريخ. العكس كامل ولا يعالج الفاتورة البديلة أو المرتجع تلقائيًا."
                                                          postSaleReversal.Enabled = True
                                                      Else
                                                          saleNote.Text = "تم العكس بالفعل بالقيد " & Convert.ToString(journal("ReversalJournalID")) & ". السبب: " & Convert.ToString(journal("Reason"))
                                                      End If
                                                  End Sub)
        AddField(bar, "تاريخ العكس", saleDate)
        ' The version history comes from Tables(2) of the same read. It replaces the preview and
        ' drops the target, so reversing needs a new preview.
        AddButton(bar, "سجل إصدارات الفاتورة", Sub()
                                                   postSaleReversal.Enabled = False
                                                   journalToReverse = 0
                                                   saleGrid.DataSource = AccountingSalesPostingHelper.ReadPostedSale(connectionString, Convert.ToInt32(saleNumber.Value)).Tables(2)
                                                   saleNote.Text = "سجل الأصل والتصحيحات والعكس؛ كل إصدار محفوظ دون استبدال بياناته. اعرض القيد الحالي مجددًا قبل العكس."
                                               End Sub)
        AddField(bar, "سبب العكس", saleReason)
        bar.Controls.Add(postSaleReversal)
        AddHandler saleNumber.ValueChanged, Sub() clearSalePreview()
        AddHandler postSaleReversal.Click, Async Sub()
                                               ' Requires a previewed target and an id box that
                                               ' still shows the previewed sale.
                                               If journalToReverse <= 0 OrElse postedSale <> Convert.ToInt32(saleNumber.Value) Then Exit Sub
                                               If String.IsNullOrWhiteSpace(saleReason.Text) Then MessageBox.Show("اكتب سبب العكس أولًا.", Text) : Exit Sub
                                               If MessageBox.Show("سيُحفظ قيد يعكس كامل القيد " & journalToReverse.ToString() & " بتاريخ " & saleDate.Value.ToString("yyyy/MM/dd") & ". لا تُعدّل الفاتورة أو المخزون أو النقدية، ولا يُنشأ قيد بديل. هل تعتمد العكس المعروض؟", "اعتماد عكس قيد بيع", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Exit Sub
                                               ' Copied before the Await, so changes to the date or
                                               ' reason during the call are ignored.
                                               Dim sale = postedSale, id = journalToReverse, reversalDate = saleDate.Value.Date, reason = saleReason.Text
                                               bar.Enabled = False
                                               Try
                                                   Dim reversalId = Await Task.Run(Function() AccountingSalesPostingHelper.ReverseReviewedSale(connectionString, sale, id, reversalDate, reason, userName))
                                                   ' The history refresh is inside the single-line If,
                                                   ' so it is skipped once the form is disposed.
                                                   If Not IsDisposed Then saleNote.Text = "تم حفظ قيد العكس رقم " & reversalId.ToString() & ". القيد الأصلي محفوظ للمراجعة." : ReloadHistoryAfterSave()
                                               Catch ex As Exception
                                                   If Not IsDisposed Then saleNote.Text = "تعذر إكمال العكس: " & ex.Message & " أعد عرض القيد للتحقق من حالته."
                                               Finally
                                                   ' The target is dropped whatever the result, so a
                                                   ' repeated click cannot reverse twice without a new
                                                   ' preview.
                                                   If Not IsDisposed Then bar.Enabled = True : postSaleReversal.Enabled = False : journalToReverse = 0
                                               End Try
                                           End Sub
        page.Controls.Add(saleGrid)
        page.Controls.Add(bar)
        page.Controls.Add(saleNote)
        tabs.TabPages.Add(page)
    End Sub

    ''' <summary>
    ''' Links each sales role to a chart account. The role list drives which accounts are offered,
    ''' and the grid shows every role with its current mapping. Saving writes one role-to-account
    ''' link and reloads the tab.
    ''' </summary>
    Private Sub BuildSalesMapTab()
        Dim page As New TabPage("ربط حسابات المبيعات")
        Dim bar = Toolbar()
        Dim roleBox As New ComboBox() With {.Width = 300, .DropDownStyle = ComboBoxStyle.DropDownList}
        roleBox.DisplayMember = "Name"
        roleBox.ValueMember = "RoleKey"
        roleBox.DataSource = AccountingSalesMapHelper.SalesAccountRoles()
        Dim accountBox As New ComboBox() With {.Width = 300, .DropDownStyle = ComboBoxStyle.DropDownList}
        Dim grid = ReadOnlyGrid()
        AddField(bar, "الغرض المحاسبي", roleBox)
        AddField(bar, "حساب الشجرة", accountBox)
        ' Requires a selected role, because it reads the role row's Category and RoleKey. It is
        ' run by the reload button, by a user role change and after each save.
        Dim reload As Action = Sub()
                                   Dim category As Integer = CInt(CType(roleBox.SelectedItem, DataRowView)("Category"))
                                   accountBox.DisplayMember = "DisplayName"
                                   accountBox.ValueMember = "AccountID"
                                   ' Roles listed in PartyRoleKeys may also map to group accounts
                                   ' that have a parent. Every other role is limited to non-group
                                   ' accounts. For a party role the filter becomes IsGroup=0 OR
                                   ' (IsGroup=1 AND ParentID IS NOT NULL).
                                   Dim partyRole As Boolean = Array.IndexOf(AccountingPartyAccountHelper.PartyRoleKeys, CStr(CType(roleBox.SelectedItem, DataRowView)("RoleKey"))) >= 0
                                   accountBox.DataSource = AccountingJournalHelper.ReadAccountingTable(connectionString, "SELECT AccountID,Code+N' - '+Name AS DisplayName FROM dbo.AccountingAccount WHERE IsActive=1 AND (IsGroup=0" & If(partyRole, " OR (IsGroup=1 AND ParentID IS NOT NULL)", "") & ") AND Category=@category ORDER BY Code", New SqlParameter("@category", category))
                                   ' A fresh role table is built on every reload, so the added
                                   ' display column is never added twice.
                                   Dim result As DataTable = AccountingSalesMapHelper.SalesAccountRoles()
                                   result.Columns.Add("الحساب المرتبط")
                                   Dim mappedAccounts = AccountingJournalHelper.ReadAccountingTable(connectionString, "SELECT m.RoleKey,a.Code+N' - '+a.Name AS DisplayName FROM dbo.AccountingSalesMap m JOIN dbo.AccountingAccount a ON a.AccountID=m.AccountID")
                                   For Each row As DataRow In result.Rows
                                       ' A role shows its mapped account only when exactly one
                                       ' mapping row matches. Zero matches shows the "not linked"
                                       ' text.
                                       Dim match = mappedAccounts.Select("RoleKey='" & CStr(row("RoleKey")) & "'")
                                       row("الحساب المرتبط") = If(match.Length = 1, CStr(match(0)("DisplayName")), "لم يُربط")
                                   Next
                                   grid.DataSource = result
                                   ' The key and category columns are hidden; they stay in the
                                   ' table because reload reads them.
                                   grid.Columns("RoleKey").Visible = False : grid.Columns("Category").Visible = False : grid.Columns("Name").HeaderText = "الغرض المحاسبي"
                               End Sub
        AddButton(bar, "تحميل / تحديث", reload)
        ' SelectionChangeCommitted fires only for a user's choice, not when the data source is
        ' set. It is not routed through AddButton, so it catches errors itself.
        AddHandler roleBox.SelectionChangeCommitted, Sub()
                                                         Try
                                                             reload()
                                                         Catch ex As Exception
                                                             ShowError(ex)
                                                         End Try
                                                     End Sub
        AddButton(bar, "حفظ الربط", Sub()
                                        ' Thrown ApplicationException reaches AddButton's handler
                                        ' and is shown as a message, which is how validation is
                                        ' reported across this form.
                                        If accountBox.SelectedValue Is Nothing Then Throw New ApplicationException("حمّل الحسابات واختر الحساب المناسب.")
                                        AccountingSalesMapHelper.SaveAccountingSalesMap(connectionString, CStr(roleBox.SelectedValue), CInt(accountBox.SelectedValue), userName)
                                        reload()
                                    End Sub)
        page.Controls.Add(grid)
        page.Controls.Add(bar)
        page.Controls.Add(New Label() With {.Dock = DockStyle.Bottom, .Height = 65, .Padding = New Padding(8), .Text = "أنشئ الحسابات الناقصة من الشجرة. لكل غرض حساب مستقل. حفظ الربط لا ينشئ قيودًا ولا يفعّل الترحيل. يمكن إضافة معاينة التكلفة من فحص فاتورة البيع بعد مطابقة كميات المخزون."})
        tabs.TabPages.Add(page)
    End Sub


    ''' <summary>
    ''' Links finance accounts to chart accounts, and starts, stops and monitors the background
    ''' transfer posting. The reload refills both pickers and the mapping grid; the bottom panel
    ''' controls the worker and lists posting attempts.
    ''' </summary>
    Private Sub BuildFinanceMapTab()
        Dim page As New TabPage("ربط الحسابات المالية")
        Dim bar = Toolbar()
        Dim financeBox As New ComboBox() With {.Width = 280, .DropDownStyle = ComboBoxStyle.DropDownList}
        Dim treeBox As New ComboBox() With {.Width = 280, .DropDownStyle = ComboBoxStyle.DropDownList}
        Dim grid = ReadOnlyGrid()
        Dim reload As Action = Sub()
                                   ' Automatic maps are ensured first, so the grid read afterwards
                                   ' includes them.
                                   AccountingAutoMapHelper.EnsureAutomaticFinanceMaps(connectionString)
                                   financeBox.DisplayMember = "DisplayName" : financeBox.ValueMember = "AccountID"
                                   financeBox.DataSource = AccountingJournalHelper.ReadAccountingTable(connectionString, "SELECT AccountID,AccountName AS DisplayName FROM dbo.FinanceAccount WHERE IsActive=1 ORDER BY AccountType,AccountName")
                                   treeBox.DisplayMember = "DisplayName" : treeBox.ValueMember = "AccountID"
                                   ' Only active, non-group accounts of Category 1 are offered as
                                   ' targets.
                                   treeBox.DataSource = AccountingJournalHelper.ReadAccountingTable(connectionString, "SELECT AccountID,Code+N' - '+Name AS DisplayName FROM dbo.AccountingAccount WHERE Category=1 AND IsGroup=0 AND IsActive=1 ORDER BY Code")
                                   grid.DataSource = AccountingJournalHelper.ReadAccountingTable(connectionString, "SELECT f.AccountName AS [الحساب المالي],a.Code AS [الكود],a.Name AS [الحساب المحاسبي] FROM dbo.AccountingFinanceMap m JOIN dbo.FinanceAccount f ON f.AccountID=m.FinanceAccountID JOIN dbo.AccountingAccount a ON a.AccountID=m.AccountID")
                               End Sub
        AddField(bar, "الحساب المالي", financeBox) : AddField(bar, "حساب الشجرة", treeBox)
        AddButton(bar, "تجهيز الربط التلقائي / تحديث", reload)
        AddButton(bar, "حفظ الربط", Sub()
                                        If financeBox.SelectedValue Is Nothing OrElse treeBox.SelectedValue Is Nothing Then Throw New ApplicationException("اختر الحساب المالي وحساب الشجرة.")
                                        AccountingTransferHelper.SaveAccountingFinanceMap(connectionString, CInt(financeBox.SelectedValue), CInt(treeBox.SelectedValue))
                                        reload()
                                    End Sub)
        Dim status As New Label() With {.AutoSize = True, .Padding = New Padding(8)}
        ' A second toolbar docked at the bottom holds the worker controls and the status label.
        Dim controlPanel = Toolbar() : controlPanel.Dock = DockStyle.Bottom
        ' Reads the worker row with ID 1. If that row is missing, the label keeps its previous
        ' text.
        Dim showStatus As Action = Sub()
                                       Dim statusTable = AccountingJournalHelper.ReadAccountingTable(connectionString, "SELECT Enabled,LastRun,LastResult FROM dbo.AccountingTransferWorker WHERE ID=1")
                                       If statusTable.Rows.Count = 1 Then status.Text = "التحويلات تلقائيًا: " & If(CBool(statusTable.Rows(0)("Enabled")), "مفعّل", "متوقف") & " | آخر تشغيل: " & Convert.ToString(statusTable.Rows(0)("LastRun")) & " | " & Convert.ToString(statusTable.Rows(0)("LastResult"))
                                   End Sub
        ' Both enable and disable refresh the status afterwards, so the label shows the stored
        ' state rather than the intent.
        AddButton(controlPanel, "تشغيل ترحيل التحويلات وتسليم الشيفت", Sub()
                                                                          AccountingTransferWorker.SetTransferWorkerEnabled(connectionString, True, userName)
                                                                          showStatus()
                                                                      End Sub)
        AddButton(controlPanel, "إيقاف الترحيل التلقائي", Sub()
                                                             AccountingTransferWorker.SetTransferWorkerEnabled(connectionString, False, userName)
                                                             showStatus()
                                                         End Sub)
        AddButton(controlPanel, "حالة المعالجة", showStatus)
        AddButton(controlPanel, "نتائج التحويلات", Sub()
                                                      ' Combines transfer and shift attempts into one
                                                      ' list, newest attempt first, and limits it to 500
                                                      ' rows.
                                                      grid.DataSource = AccountingJournalHelper.ReadAccountingTable(connectionString, "SELECT TOP(500) * FROM (SELECT N'تحويل مالي' AS [المصدر],MovementID AS [رقم الحركة],LastAttempt AS [آخر محاولة],Result AS [النتيجة],JournalID AS [رقم القيد] FROM dbo.AccountingTransferAttempt UNION ALL SELECT N'تسليم شيفت',MovementID,LastAttempt,Result,JournalID FROM dbo.AccountingShiftAttempt) a ORDER BY [آخر محاولة] DESC,[رقم الحركة] DESC")
                                                  End Sub)
        controlPanel.Controls.Add(status)
        controlPanel.Controls.Add(New Label() With {.AutoSize = True, .Text = "يعمل كل دقيقة أثناء فتح البرنامج للتحويلات وتسليم الشيفت بلا فروق. الفواتير غير مشمولة."})
        page.Controls.Add(grid) : page.Controls.Add(bar) : page.Controls.Add(controlPanel)
        tabs.TabPages.Add(page)
    End Sub

    ''' <summary>
    ''' Accounting start planning and review of older movements. branchBox, cutoverDate, cutoverGrid
    ''' and cutoverStatus are shared with the Load handler, which fills the date and branch from the
    ''' saved plan.
    ''' </summary>
    Private Sub BuildCutoverTab()
        Dim page As New TabPage("بداية المحاسبة ومراجعة القديم")
        Dim bar = Toolbar()
        AddButton(bar, "بدء الحسابات خطوة بخطوة (الأسهل)",
                  Sub()
                      ' The wizard is modal and disposed by Using. The history is reloaded after
                      ' it closes, whatever its result.
                      Using wizard As New frmAccountingStartWizard(connectionString, userName, Nothing)
                          wizard.ShowDialog(Me)
                      End Using
                      ReloadHistory()
                  End Sub)
        AddField(bar, "الفرع", branchBox)
        AddField(bar, "تاريخ بداية المحاسبة", cutoverDate)
        AddButton(bar, "تجهيز بداية عميل جديد",
                  Sub()
                      ' Same pattern as the wizard: a modal dialog, disposal, then a history
                      ' reload.
                      Using start As New frmAccountingClientStart(connectionString, userName, 0)
                          start.ShowDialog(Me)
                      End Using
                      ReloadHistory()
                  End Sub)
        AddButton(bar, "فحص جاهزية البداية", Sub()
                                                 ' The readiness grid gets wrapped text and
                                                 ' auto-sized rows on each click, so long messages
                                                 ' stay readable.
                                                 cutoverGrid.DataSource = AccountingTrialBalanceHelper.ReadAccountingReadiness(connectionString)
                                                 cutoverGrid.DefaultCellStyle.WrapMode = DataGridViewTriState.True
                                                 cutoverGrid.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCells
                                                 cutoverStatus.Text = "الفحص يقرأ الخطة المحفوظة؛ لا ينقل أرصدة ولا يفعّل الترحيل. اكتمال الربط وحده لا يكفي لبدء حسابات كاملة."
                                             End Sub)
        AddButton(bar, "حفظ خطة البداية", Sub()
                                              ' Saves only the date and branch text, as entered at
                                              ' the time of the click.
                                              AccountingCutoverHelper.SaveAccountingCutoverPlan(connectionString, cutoverDate.Value, branchBox.Text, userName)
                                              cutoverStatus.Text = "تم حفظ خطة البداية فقط؛ لم تُنشأ أرصدة افتتاحية أو قيود تلقائية."
                                          End Sub)
        Dim inventoryButton As New Button() With {.Text = "فحص الحركات", .AutoSize = True, .Height = 36}
        bar.Controls.Add(inventoryButton)
        ' The cutoff is taken as a date only, before the Await, so the check and the status text
        ' use the same day even if the picker changes meanwhile.
        AddHandler inventoryButton.Click, Async Sub()
                                              inventoryButton.Enabled = False
                                              Dim cutoff = cutoverDate.Value.Date
                                              cutoverGrid.DataSource = Nothing
                                              cutoverStatus.Text = "جارٍ فحص الحركات بتاريخ " & cutoff.ToString("yyyy/MM/dd") & "..."
                                              Try
                                                  Dim result = Await Task.Run(Function() AccountingCutoverHelper.ReadCutoverInventory(connectionString, cutoff))
                                                  If IsDisposed Then Return
                                                  cutoverGrid.DataSource = result
                                                  cutoverStatus.Text = "نتيجة الفحص لتاريخ " & cutoff.ToString("yyyy/MM/dd") & " — التصنيف للمراجعة فقط، وليس اعتمادًا أو ترحيلًا."
                                              Catch ex As Exception
                                                  If Not IsDisposed Then cutoverStatus.Text = "تعذر الفحص: " & ex.Message
                                              Finally
                                                  If Not IsDisposed Then inventoryButton.Enabled = True
                                              End Try
                                          End Sub
        ' The status label sits in this bottom strip, so every button on the tab reports here.
        Dim reviewStrip = Toolbar()
        reviewStrip.Dock = DockStyle.Bottom
        reviewStrip.Controls.Add(cutoverStatus)
        reviewStrip.Controls.Add(New Label() With {.AutoSize = True, .Text = "القديم تحت المراجعة. أعداد المخزون والفواتير متداخلة ولا تُجمع. التقارير الحالية لا تشمل القديم تلقائيًا.", .Padding = New Padding(8)})
        cutoverStatus.Text = "حدد تاريخ البداية واسم الفرع؛ الخطة مستقلة عن حفظ عمليات التشغيل."
        page.Controls.Add(cutoverGrid)
        page.Controls.Add(bar)
        page.Controls.Add(reviewStrip)
        tabs.TabPages.Add(page)
        ' A date change clears the grid and asks for a save and a new check, so an old result is
        ' not read as belonging to the new date.
        AddHandler cutoverDate.ValueChanged, Sub()
                                                 cutoverGrid.DataSource = Nothing
                                                 cutoverStatus.Text = "تغيّر تاريخ البداية؛ احفظ الخطة وأعد الفحص."
                                             End Sub
    End Sub


    ''' <summary>
    ''' Compares party balances in the chart with party statements, and converts an old summary
    ''' account into detailed party accounts. The captured data table holds the last reconciliation.
    ''' It is cleared whenever the side changes or a conversion runs, so the export never writes
    ''' stale results.
    ''' </summary>
    Private Sub BuildPartyReconciliationTab()
        Dim page As New TabPage("مطابقة الموردين والعملاء")
        Dim bar = Toolbar()
        Dim partySide As New ComboBox() With {.Width = 140, .DropDownStyle = ComboBoxStyle.DropDownList}
        partySide.Items.AddRange(New Object() {"الموردين", "العملاء"}) : partySide.SelectedIndex = 0
        Dim onlyDiff As New CheckBox() With {.Text = "الفروق بس", .AutoSize = True, .Padding = New Padding(6, 8, 0, 0)}
        Dim grid = ReadOnlyGrid()
        Dim statusLabel As New Label() With {.Dock = DockStyle.Bottom, .Height = 70, .Padding = New Padding(8)}
        Dim data As DataTable = Nothing
        ' Does nothing when there is no data. Otherwise it filters the default view to rows with a
        ' nonzero difference when the box is checked, and formats decimal columns with two
        ' decimals. For example, a row with difference 0 is hidden while the box is checked.
        Dim bindGrid As Action = Sub()
                                     If data Is Nothing Then Exit Sub
                                     data.DefaultView.RowFilter = If(onlyDiff.Checked, "[الفرق]<>0", "")
                                     grid.DataSource = data.DefaultView
                                     For Each col As DataGridViewColumn In grid.Columns
                                         If col.ValueType Is GetType(Decimal) Then col.DefaultCellStyle.Format = "N2"
                                     Next
                                 End Sub
        AddField(bar, "النوع", partySide)
        bar.Controls.Add(onlyDiff)
        AddButton(bar, "عرض المطابقة", Sub()
                                           ' The wait cursor is reset in Finally, so it also
                                           ' clears when the read throws; the exception then
                                           ' reaches AddButton.
                                           UseWaitCursor = True
                                           Try
                                               Try
                                                   AccountingPartyAccountHelper.EnsurePartyAccounts(connectionString, 30)
                                               Catch
                                                   ' تعذر ربط الأطراف لا يعطّل المطابقة؛ العرض يعمل بما هو مرتبط فعلاً.
                                               End Try
                                               ' Index 0 selects suppliers and sends "SUPPLIER";
                                               ' any other index sends "CUSTOMER".
                                               data = AccountingPartyAccountHelper.ReadPartyReconciliation(connectionString, If(partySide.SelectedIndex = 0, "SUPPLIER", "CUSTOMER"))
                                               bindGrid()
                                               statusLabel.Text = CStr(data.ExtendedProperties("Summary")) & ControlChars.CrLf & If(partySide.SelectedIndex = 0, "الموجب = لهم عندنا.", "الموجب = عليهم لينا.") & " الفرق = رصيد الشجرة − رصيد الكشف."
                                           Finally
                                               UseWaitCursor = False
                                           End Try
                                       End Sub)
        AddButton(bar, "تصدير Excel", Sub()
                                          If data Is Nothing Then Throw New ApplicationException("اعرض المطابقة الأول.")
                                          ' The export takes DefaultView.ToTable, so the file
                                          ' holds exactly the rows the difference filter currently
                                          ' shows.
                                          Dim tbl = data.DefaultView.ToTable()
                                          Using dlg As New SaveFileDialog()
                                              dlg.Filter = "Excel (*.xlsx)|*.xlsx" : dlg.FileName = "مطابقة " & partySide.Text & ".xlsx"
                                              If dlg.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
                                              AccountingClientStartExport.SaveClientStartReviewWorkbook(tbl, "مطابقة " & partySide.Text & " — " & Date.Today.ToString("yyyy/MM/dd"), dlg.FileName)
                                          End Using
                                      End Sub)
        ' ─── تحويل حساب تفصيلي قديم لحسابات تفصيلية ───────────────────────────────────
        Dim convertSide As New ComboBox() With {.Width = 150, .DropDownStyle = ComboBoxStyle.DropDownList}
        ' The order of these items must match the roles array in the handler below, because the
        ' role is picked by SelectedIndex.
        convertSide.Items.AddRange(New Object() {"الموردين (201)", "العملاء (103)", "مصروفات التشغيل (502)"}) : convertSide.SelectedIndex = 0
        AddField(bar, "تفصيل حساب قديم", convertSide)
        AddButton(bar, "معاينة وتحويل", Sub()
                                            Dim roles As String() = {"SUPPLIERS", "CUSTOMERS", "EXPENSE"}
                                            Dim role As String = roles(convertSide.SelectedIndex)
                                            ' The first call, with True, produces the table shown
                                            ' as the preview. The call with False runs only after
                                            ' the user answers Yes.
                                            Dim preview As DataTable = AccountingPartyAccountHelper.ConvertPartyRole(connectionString, role, userName, True)
                                            ' Sums the debit column of the preview for the dialog.
                                            ' For example, rows with debits 100, 250 and 0 give
                                            ' 350.00.
                                            Dim moved As Decimal = 0D
                                            For Each r As DataRow In preview.Rows
                                                moved += CDec(r("مدين"))
                                            Next
                                            grid.DataSource = preview
                                            statusLabel.Text = CStr(preview.ExtendedProperties("Summary"))
                                            ' The default button is No (Button2), so pressing
                                            ' Enter does not start a conversion that cannot be
                                            ' undone.
                                            Dim ans = MessageBox.Show(CStr(preview.ExtendedProperties("Summary")) & ControlChars.CrLf & ControlChars.CrLf & If(preview.Rows.Count > 0, "قيد التحويل معروض في الجدول: " & preview.Rows.Count.ToString() & " سطر، إجمالي " & moved.ToString("N2") & "." & ControlChars.CrLf, "") & "التحويل مش بيتلغي. نكمّل؟", "تحويل لحسابات تفصيلية", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2)
                                            If ans <> DialogResult.Yes Then Exit Sub
                                            Dim converted As DataTable = AccountingPartyAccountHelper.ConvertPartyRole(connectionString, role, userName, False)
                                            ' The chart is re-read so the new accounts appear, and
                                            ' data is cleared so the old reconciliation can no
                                            ' longer be filtered or exported.
                                            ReloadChart()
                                            data = Nothing
                                            statusLabel.Text = "تم التحويل" & If(converted.ExtendedProperties.ContainsKey("JournalID"), " بالقيد " & converted.ExtendedProperties("JournalID").ToString(), "") & ". القيود التلقائية القديمة هتتعاد على حسابات الأطراف في الخلفية؛ اعرض المطابقة بعد شوية."
                                        End Sub)
        AddHandler onlyDiff.CheckedChanged, Sub() bindGrid()
        ' Switching side discards the old result and empties the grid until the user shows the
        ' reconciliation again.
        AddHandler partySide.SelectedIndexChanged, Sub()
                                                       data = Nothing
                                                       grid.DataSource = Nothing
                                                       statusLabel.Text = "اضغط «عرض المطابقة»."
                                                   End Sub
        statusLabel.Text = "اختار النوع واضغط «عرض المطابقة». الطرف اللي فيه فرق بيظهر الأول."
        page.Controls.Add(grid) : page.Controls.Add(bar) : page.Controls.Add(statusLabel)
        tabs.TabPages.Add(page)
    End Sub

    ''' <summary>
    ''' Top-docked, auto-sizing flow panel that wraps its controls; used for every button row on the
    ''' form.
    ''' </summary>
    Private Function Toolbar() As FlowLayoutPanel
        Return New FlowLayoutPanel() With {.Dock = DockStyle.Top, .AutoSize = True, .Padding = New Padding(8), .FlowDirection = FlowDirection.LeftToRight, .WrapContents = True}
    End Function
    ''' <summary>
    ''' Every button created here runs its action inside Try, so any exception, including the
    ''' ApplicationException thrown for validation, is shown as a message instead of escaping the
    ''' click.
    ''' </summary>
    Private Sub AddButton(ByVal bar As FlowLayoutPanel, ByVal caption As String, ByVal clickAction As Action)
        Dim b As New Button() With {.Text = caption, .AutoSize = True, .Height = 36}
        AddHandler b.Click, Sub()
                                Try
                                    clickAction()
                                Catch ex As Exception
                                    ShowError(ex)
                                End Try
                            End Sub
        bar.Controls.Add(b)
    End Sub
    ''' <summary>
    ''' Adds a caption label followed by the field, so each field appears with its caption in the
    ''' toolbar's flow order.
    ''' </summary>
    Private Sub AddField(ByVal bar As FlowLayoutPanel, ByVal caption As String, ByVal field As Control)
        bar.Controls.Add(New Label() With {.Text = caption, .AutoSize = True, .Padding = New Padding(4, 7, 4, 0)})
        bar.Controls.Add(field)
    End Sub

    ''' <summary>
    ''' The chart editor: code, name, parent, group and active fields over the tree. Picking a tree
    ''' node loads an account; the new, save and refresh buttons work on that editor state.
    ''' </summary>
    Private Sub BuildChartTab()
        Dim page As New TabPage("شجرة الحسابات")
        Dim bar = Toolbar()
        AddField(bar, "الكود", codeBox)
        AddField(bar, "الاسم", nameBox)
        AddField(bar, "الحساب الأب", parentBox)
        bar.Controls.Add(groupCheck)
        bar.Controls.Add(activeBox)
        AddButton(bar, "حساب جديد", AddressOf NewAccount)
        AddButton(bar, "حفظ الحساب", AddressOf SaveAccount)
        AddButton(bar, "تحديث", AddressOf ReloadChart)
        page.Controls.Add(tree)
        page.Controls.Add(bar)
        tabs.TabPages.Add(page)
        AddHandler tree.AfterSelect, AddressOf SelectAccount
        ' SelectionChangeCommitted is not raised when code sets SelectedValue, so NewAccount and
        ' SelectAccount do not trigger a suggestion here. NewAccount calls SuggestCodeForParent
        ' itself.
        AddHandler parentBox.SelectionChangeCommitted, Sub() SuggestCodeForParent()
    End Sub

    ''' <summary>
    ''' Manual journal entry: a lines grid with account, debit, credit and line description, a
    ''' running total, and buttons to post or discard.
    ''' </summary>
    Private Sub BuildJournalTab()
        Dim page As New TabPage("قيد يومية جديد")
        Dim bar = Toolbar()
        AddField(bar, "التاريخ", entryDate)
        AddField(bar, "البيان", descriptionBox)
        bar.Controls.Add(openingCheck)
        AddButton(bar, "حفظ وترحيل", AddressOf SaveEntry)
        AddButton(bar, "قيد جديد", AddressOf ResetEntry)
        ' The account column's list is assigned later by ApplyChart, and holds non-group accounts
        ' only.
        linesGrid.Columns.Add(New DataGridViewComboBoxColumn() With {.Name = "AccountID", .HeaderText = "الحساب", .ValueType = GetType(Integer), .DisplayMember = "DisplayName", .ValueMember = "AccountID", .FillWeight = 160.0F})
        linesGrid.Columns.Add("Debit", "مدين")
        linesGrid.Columns.Add("Credit", "دائن")
        linesGrid.Columns.Add("Description", "بيان السطر")
        CType(linesGrid.Columns("Description"), DataGridViewTextBoxColumn).MaxInputLength = 500
        Dim bottomBar = Toolbar()
        bottomBar.Dock = DockStyle.Bottom
        bottomBar.Controls.Add(totalLabel)
        bottomBar.Controls.Add(New Label() With {.Text = "القيود اليدوية مستقلة عن حركات الفواتير والخزن الحالية. القيد المرحّل لا يُعدّل؛ تصحيحه بقيد عكسي.", .AutoSize = True, .Padding = New Padding(8)})
        page.Controls.Add(linesGrid)
        page.Controls.Add(bar)
        page.Controls.Add(bottomBar)
        tabs.TabPages.Add(page)
        ' Any cell edit marks the entry unsaved and recomputes the totals.
        AddHandler linesGrid.CellValueChanged, Sub()
                                                   dirty = True
                                                   UpdateTotals()
                                               End Sub
        ' Removing rows also marks the entry dirty. This is why ClearEntry has to reset the flag
        ' after clearing the rows.
        AddHandler linesGrid.RowsRemoved, Sub()
                                              dirty = True
                                              UpdateTotals()
                                          End Sub
        AddHandler descriptionBox.TextChanged, Sub() dirty = True
        ' When a cell value cannot be shown or committed, the default error dialog is suppressed
        ' and the totals label shows a prompt instead. The next UpdateTotals overwrites that
        ' prompt.
        AddHandler linesGrid.DataError, Sub(sender, e)
                                            e.ThrowException = False
                                            e.Cancel = True
                                            totalLabel.Text = "اختر حسابًا صحيحًا من القائمة."
                                        End Sub
        ' Shows the zero totals in red before any line is entered.
        UpdateTotals()
    End Sub

    ''' <summary>
    ''' Journal list for a date range in the upper pane; the lines of the selected journal appear in
    ''' the lower pane.
    ''' </summary>
    Private Sub BuildHistoryTab()
        Dim page As New TabPage("سجل القيود")
        Dim bar = Toolbar()
        AddField(bar, "من", fromDate)
        AddField(bar, "إلى", toDate)
        AddButton(bar, "عرض القيود", AddressOf ReloadHistory)
        Dim splitter As New SplitContainer() With {
            .Dock = DockStyle.Fill,
            .Orientation = Orientation.Horizontal,
            .Size = New Size(1000, 500),
            .SplitterDistance = 250
        }
        splitter.Panel1.Controls.Add(historyGrid)
        splitter.Panel2.Controls.Add(detailsGrid)
        page.Controls.Add(splitter)
        page.Controls.Add(bar)
        tabs.TabPages.Add(page)
        ' Loads the lines of whichever journal is current, ordered by LineID. It reads the journal
        ' number from the grid's journal-number column and shows any read error as a message.
        AddHandler historyGrid.SelectionChanged, Sub()
                                                     Try
                                                         If historyGrid.CurrentRow Is Nothing Then
                                                             detailsGrid.DataSource = Nothing
                                                         Else
                                                             Dim id As Integer = CInt(historyGrid.CurrentRow.Cells("رقم القيد").Value)
                                                             detailsGrid.DataSource = AccountingJournalHelper.ReadAccountingTable(connectionString, "SELECT a.Code AS [الكود],a.Name AS [الحساب],l.Debit AS [مدين],l.Credit AS [دائن],l.Description AS [البيان] FROM dbo.AccountingJournalLine l JOIN dbo.AccountingAccount a ON a.AccountID=l.AccountID WHERE l.JournalID=@id ORDER BY l.LineID", New SqlParameter("@id", id))
                                                         End If
                                                     Catch ex As Exception
                                                         ShowError(ex)
                                                     End Try
                                                 End Sub
    End Sub

    ''' <summary>
    ''' Reads the chart synchronously on the UI thread. It is used after an account save, a party
    ''' conversion and the refresh button.
    ''' </summary>
    Private Sub ReloadChart()
        ApplyChart(AccountingJournalHelper.ReadChart(connectionString))
    End Sub

    ''' <summary>
    ''' Stores the chart and derives three views from it: the parent list, the journal account
    ''' column and the tree. It finishes by resetting the account editor.
    ''' </summary>
    Private Sub ApplyChart(ByVal data As DataTable)
        chart = data
        ' ToTable gives the combo its own copy of the active accounts sorted by code, so later
        ' changes to chart do not shift its items.
        parentBox.DataSource = New DataView(chart, "IsActive=True", "Code", DataViewRowState.CurrentRows).ToTable()
        parentBox.DisplayMember = "DisplayName"
        parentBox.ValueMember = "AccountID"
        ' The journal account list is filtered only on IsGroup, so it holds all non-group accounts
        ' sorted by code.
        CType(linesGrid.Columns("AccountID"), DataGridViewComboBoxColumn).DataSource = New DataView(chart, "IsGroup=False", "Code", DataViewRowState.CurrentRows).ToTable()
        ' The first pass creates one node per account, keyed by AccountID. The second pass
        ' attaches nodes to their parents, so a child row may come before its parent row in the
        ' table.
        Dim nodes As New Dictionary(Of Integer, TreeNode)()
        For Each row As DataRow In chart.Rows
            ' The DataRow is kept in Tag; SelectAccount and NewAccount read the account's fields
            ' from it.
            Dim node = New TreeNode(CStr(row("DisplayName")) & If(CBool(row("IsActive")), "", " (معطّل)")) With {.Tag = row}
            nodes.Add(CInt(row("AccountID")), node)
        Next
        Dim roots As New List(Of TreeNode)()
        Dim children As New Dictionary(Of TreeNode, List(Of TreeNode))()
        For Each row As DataRow In chart.Rows
            Dim node = nodes(CInt(row("AccountID")))
            If IsDBNull(row("ParentID")) Then
                roots.Add(node)
            Else
                Dim parentNode = nodes(CInt(row("ParentID")))
                Dim group As List(Of TreeNode) = Nothing
                If Not children.TryGetValue(parentNode, group) Then
                    group = New List(Of TreeNode)() : children.Add(parentNode, group)
                End If
                group.Add(node)
            End If
        Next
        ' BeginUpdate stops repainting while thousands of nodes may be added, and Finally makes
        ' sure EndUpdate runs even if adding fails.
        tree.BeginUpdate()
        Try
            tree.Nodes.Clear()
            ' Children are attached before the roots are added. Expansion waits until the roots
            ' are in the tree.
            For Each item In children
                item.Key.Nodes.AddRange(item.Value.ToArray())
            Next
            tree.Nodes.AddRange(roots.ToArray())
            For Each item In children
                ' For example, a group with 12 children is expanded and one with 300 stays
                ' collapsed.
                If item.Value.Count <= ExpandedGroupLimit Then item.Key.Expand()
            Next
        Finally
            tree.EndUpdate()
        End Try
        NewAccount()
    End Sub

    ''' <summary>
    ''' Switches the editor to a new account. If the selected tree node is active, it is offered as
    ''' the parent, and then a code is suggested for that parent.
    ''' </summary>
    Private Sub NewAccount()
        editingId = 0
        codeBox.Clear()
        nameBox.Clear()
        parentBox.Enabled = True
        groupCheck.Enabled = True
        groupCheck.Checked = False
        activeBox.Checked = True
        If tree.SelectedNode IsNot Nothing Then
            Dim row = CType(tree.SelectedNode.Tag, DataRow)
            ' An inactive selected account is not offered as a parent, because parentBox only
            ' lists active accounts.
            If CBool(row("IsActive")) Then parentBox.SelectedValue = row("AccountID")
        End If
        SuggestCodeForParent()
        nameBox.Focus()
    End Sub


    ''' <summary>
    ''' Fills in a suggested child code only when creating a new account, when the chart is loaded
    ''' and when the selected parent value is an Integer; otherwise it returns without change.
    ''' </summary>
    Private Sub SuggestCodeForParent()
        If editingId <> 0 OrElse chart Is Nothing OrElse parentBox.SelectedValue Is Nothing OrElse Not (TypeOf parentBox.SelectedValue Is Integer) Then Exit Sub
        ' The code box is overwritten only when it is empty or still holds the last suggestion, so
        ' a code the user typed survives a change of parent.
        If codeBox.Text.Trim() <> "" AndAlso codeBox.Text.Trim() <> suggestedCode Then Exit Sub
        suggestedCode = AccountingJournalHelper.SuggestChildAccountCode(chart, CInt(parentBox.SelectedValue))
        codeBox.Text = suggestedCode
    End Sub
    ''' <summary>
    ''' Loads the clicked account into the editor and sets editingId, so the next save updates it.
    ''' The parent and group flag are locked because only the code, name and active state are
    ''' editable for an existing account. A root account sets the parent value to -1.
    ''' </summary>
    Private Sub SelectAccount(ByVal sender As Object, ByVal e As TreeViewEventArgs)
        Dim row = CType(e.Node.Tag, DataRow)
        editingId = CInt(row("AccountID"))
        codeBox.Text = CStr(row("Code"))
        nameBox.Text = CStr(row("Name"))
        parentBox.SelectedValue = If(IsDBNull(row("ParentID")), -1, CInt(row("ParentID")))
        parentBox.Enabled = False
        groupCheck.Checked = CBool(row("IsGroup"))
        groupCheck.Enabled = False
        activeBox.Checked = CBool(row("IsActive"))
    End Sub

    Private Sub SaveAccount()
        ' A missing parent is sent as 0. Validation and save errors come from the helper and are
        ' shown through AddButton.
        AccountingJournalHelper.SaveChartAccount(connectionString, editingId, codeBox.Text, nameBox.Text, If(parentBox.SelectedValue Is Nothing, 0, CInt(parentBox.SelectedValue)), groupCheck.Checked, activeBox.Checked)
        ' ReloadChart ends in NewAccount, so after a save the editor switches back to creating a
        ' new account.
        ReloadChart()
        MessageBox.Show("تم حفظ الحساب.", Text)
    End Sub

    ''' <summary>
    ''' Blank or Nothing counts as 0. Any other text must parse as a Decimal under the current
    ''' culture, or an ApplicationException is thrown. For example, "" gives 0, "250.5" gives 250.5
    ''' and "abc" throws.
    ''' </summary>
    Private Function Amount(ByVal value As Object) As Decimal
        If value Is Nothing OrElse String.IsNullOrWhiteSpace(value.ToString()) Then Return 0D
        Dim result As Decimal
        If Not Decimal.TryParse(value.ToString(), result) Then Throw New ApplicationException("أدخل مبلغًا رقميًا صحيحًا في المدين والدائن.")
        Return result
    End Function

    ''' <summary>
    ''' Sums debit and credit over real rows, skipping the new-row placeholder. The label is green
    ''' only when the two are equal and above zero: 100/100 is green, 0/0 is red, and 100/90 is red
    ''' with a difference of 10.00.
    ''' </summary>
    Private Sub UpdateTotals()
        Try
            Dim debit As Decimal = 0D, credit As Decimal = 0D
            For Each row As DataGridViewRow In linesGrid.Rows
                If row.IsNewRow Then Continue For
                debit += Amount(row.Cells("Debit").Value)
                credit += Amount(row.Cells("Credit").Value)
            Next
            totalLabel.Text = "مدين: " & debit.ToString("N2") & "     دائن: " & credit.ToString("N2") & "     الفرق: " & (debit - credit).ToString("N2")
            totalLabel.ForeColor = If(debit = credit AndAlso debit > 0D, Color.DarkGreen, Color.Firebrick)
        Catch ex As ApplicationException
            totalLabel.Text = ex.Message
            totalLabel.ForeColor = Color.Firebrick
        End Try
    End Sub

    Private Sub SaveEntry()
        ' EndEdit commits the cell being edited so its value is included. If it cannot be
        ' committed, saving stops.
        If Not linesGrid.EndEdit() Then Throw New ApplicationException("راجع الخلية الحالية.")
        Dim lines As New List(Of AccountingJournalLine)()
        For Each row As DataGridViewRow In linesGrid.Rows
            If row.IsNewRow Then Continue For
            ' A row with no account selected is sent with AccountID 0, and its amounts go through
            ' the same parsing as the totals.
            lines.Add(New AccountingJournalLine() With {
                .AccountID = If(row.Cells("AccountID").Value Is Nothing, 0, CInt(row.Cells("AccountID").Value)),
                .Debit = Amount(row.Cells("Debit").Value),
                .Credit = Amount(row.Cells("Credit").Value),
                .Description = Convert.ToString(row.Cells("Description").Value)
            })
        Next
        ' Validation runs before any confirmation, so an invalid entry never reaches the dialogs.
        AccountingJournalHelper.ValidateJournal(descriptionBox.Text, lines)
        If MessageBox.Show("سيتم ترحيل القيد ولن يمكن تعديله بعد الحفظ. هل تريد المتابعة؟", Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Exit Sub
        ' The opening-balance entry asks for a second confirmation; answering No here cancels the
        ' whole save.
        If openingCheck.Checked AndAlso MessageBox.Show("هل تمت مطابقة هذه الأرصدة مع كشف النقل والمخزون والنقدية؟ سيُعتمد افتتاحي واحد ولن تُضاف الأرصدة القديمة تلقائيًا فوقه.", Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Exit Sub
        ' The entry is posted with the picker's date and the opening flag; the returned journal id
        ' is shown to the user.
        Dim id As Integer = AccountingJournalHelper.PostJournal(connectionString, entryDate.Value, descriptionBox.Text, userName, lines, openingCheck.Checked)
        ' Cleared before the message, so closing the form afterwards does not warn about unsaved
        ' changes. If the history refresh below fails, the entry is already posted and the error
        ' reaches AddButton.
        ClearEntry()
        MessageBox.Show("تم ترحيل القيد رقم " & id.ToString(), Text)
        ReloadHistory()
    End Sub

    Private Sub ResetEntry()
        ' Asks only when something was entered; a clean entry resets without a prompt.
        If dirty AndAlso MessageBox.Show("تجاهل القيد غير المحفوظ؟", Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Exit Sub
        ClearEntry()
    End Sub

    ''' <summary>
    ''' Clearing the rows raises RowsRemoved and clearing the description raises TextChanged, and
    ''' both set dirty. The flag is therefore reset after them, then the totals are redrawn.
    ''' </summary>
    Private Sub ClearEntry()
        linesGrid.Rows.Clear()
        descriptionBox.Clear()
        entryDate.Value = Date.Today
        openingCheck.Checked = False
        dirty = False
        UpdateTotals()
    End Sub

    Private Sub ReloadHistory()
        ' Both pickers are reduced to dates, and ReadHistoryTable rejects a range whose start is
        ' after its end.
        ApplyHistory(ReadHistoryTable(fromDate.Value.Date, toDate.Value.Date))
    End Sub

    ''' <summary>
    ''' Refreshes the history after a committed save. A refresh failure is shown on its own and
    ''' does not change the caller's saved-status text.
    ''' </summary>
    Private Sub ReloadHistoryAfterSave()
        Try
            ReloadHistory()
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Clears the details pane first, because its lines belong to the previous list. Formats are
    ''' applied only to columns that exist in the new table.
    ''' </summary>
    Private Sub ApplyHistory(ByVal data As DataTable)
        detailsGrid.DataSource = Nothing
        historyGrid.DataSource = data
        If historyGrid.Columns.Contains("التاريخ") Then historyGrid.Columns("التاريخ").DefaultCellStyle.Format = "yyyy/MM/dd"
        If historyGrid.Columns.Contains("وقت التسجيل") Then historyGrid.Columns("وقت التسجيل").DefaultCellStyle.Format = "yyyy/MM/dd  hh:mm tt"
        For Each moneyColumn In New String() {"المدين", "الدائن"}
            If historyGrid.Columns.Contains(moneyColumn) Then historyGrid.Columns(moneyColumn).DefaultCellStyle.Format = "N2"
        Next
    End Sub

    ''' <summary>
    ''' The end day is inclusive. The query uses EntryDate less than the day after toDay, so
    ''' choosing the same day for both bounds returns exactly that day's entries.
    ''' </summary>
    Private Function ReadHistoryTable(ByVal fromDay As Date, ByVal toDay As Date) As DataTable
        If fromDay > toDay Then Throw New ApplicationException("تاريخ البداية يجب ألا يتجاوز تاريخ النهاية.")
        ' Shows the logged-in user when it is not empty. Otherwise it shows CreatedBy, except that
        ' the two system creators are shown as a dash.
        Dim userSql As String = "COALESCE(NULLIF(j.LoggedInUser,N''),CASE WHEN j.CreatedBy IN(N'AUTO-ACCOUNTING',N'DATA-MIGRATION') THEN N'—' ELSE j.CreatedBy END)"
        Dim userSelect As String = AccountingJournalHelper.DisplayEmployeeSql(connectionString, "AccountingJournal", "j", "ByEmployeeID", userSql)
        ' When the helper returns a different expression, j.ByEmployeeID is added to GROUP BY. Its
        ' column name was passed to the helper, and every non-aggregated column in the select list
        ' must be grouped. When userSql comes back unchanged, the grouping stays as it is.
        Dim employeeGroup As String = If(userSelect = userSql, "", ",j.ByEmployeeID")
        ' Joins the lines and sums debit and credit per journal, newest entry date first. A
        ' journal with no lines is left out by the inner join.
        Return AccountingJournalHelper.ReadAccountingTable(
            connectionString,
            "SELECT j.JournalID AS [رقم القيد],j.EntryDate AS [التاريخ],j.CreatedAt AS [وقت التسجيل],j.Description AS [البيان],SUM(l.Debit) AS [المدين],SUM(l.Credit) AS [الدائن]," & userSelect & " AS [المستخدم],ISNULL(j.Workstation,N'') AS [الجهاز],j.CreatedBy AS [المصدر] FROM dbo.AccountingJournal j JOIN dbo.AccountingJournalLine l ON l.JournalID=j.JournalID WHERE j.EntryDate>=@from AND j.EntryDate<@to GROUP BY j.JournalID,j.EntryDate,j.CreatedAt,j.Description,j.LoggedInUser,j.Workstation,j.CreatedBy" & employeeGroup & " ORDER BY j.EntryDate DESC,j.JournalID DESC",
            New SqlParameter("@from", fromDay), New SqlParameter("@to", toDay.AddDays(1)))
    End Function

    ''' <summary>
    ''' Shows the exception's message with the form's title. Every button handler and selection
    ''' handler on this form reports errors this way.
    ''' </summary>
    Private Sub ShowError(ByVal ex As Exception)
        MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
    End Sub
End Class
