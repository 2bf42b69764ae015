''' <summary>
''' Compares a branch database with head office and lets the user push data to head office again. On
''' Shown, LoadContextAsync fetches the branch-to-HQ context. If there is none, the action buttons
''' are disabled; otherwise outbox status, backup status and a day-by-day sales comparison load in
''' turn. Each action button except Refresh runs its helper under Task.Run, copying control values
''' and _context into locals first so the worker never reads the UI. BeginWork and EndWork wrap
''' those actions, setting and clearing _busy so only one runs at a time and colouring lblStatus
''' grey while working, then green or red.
''' </summary>
Public Class frmBranchReconcile

#Region "Design - all controls built in code"

    Public Sub New()
        Me.Text = "مطابقة الفرع مع الإدارة"
        Me.RightToLeft = RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.Font = New Font("Tahoma", 10.0!)
        Me.ClientSize = New Size(860, 560)
        Me.StartPosition = FormStartPosition.CenterParent

        ' ----- top area (in layout order so nothing overlaps) -----
        Dim topArea As New Panel() With {.Dock = DockStyle.Top, .Height = 80, .Padding = New Padding(8, 4, 8, 0)}
        ' Only the three status labels live in this fixed-height strip, so long error text shares
        ' the 80-pixel band instead of pushing the date row down.
        topArea.Controls.Add(lblLastError)
        topArea.Controls.Add(lblQueue)
        topArea.Controls.Add(lblBranch)

        Dim dateRow As New FlowLayoutPanel() With {.Dock = DockStyle.Top, .Height = 42, .Padding = New Padding(6), .WrapContents = False}
        dateRow.Controls.Add(New Label() With {.Text = "من", .AutoSize = True, .Margin = New Padding(4, 8, 4, 0)})
        dateRow.Controls.Add(dtFrom)
        dateRow.Controls.Add(New Label() With {.Text = "إلى", .AutoSize = True, .Margin = New Padding(4, 8, 4, 0)})
        dateRow.Controls.Add(dtTo)
        dateRow.Controls.Add(btnCompare)

        Dim bottomButtons As New FlowLayoutPanel() With {.Dock = DockStyle.Bottom, .Height = 46, .Padding = New Padding(6), .WrapContents = False}
        ' Buttons are added as one batch, so their flow order is the array order, laid out from
        ' the right because the form is right-to-left.
        bottomButtons.Controls.AddRange(New Control() {btnResendSales, btnCheckBalance, btnResendBalance, btnRetryFailed, btnRefresh})

        ' ----- grid columns -----
        grid.Columns.Add("colDay", "اليوم")
        grid.Columns.Add("colBranchCount", "عدد الفواتير في الفرع")
        grid.Columns.Add("colBranchTotal", "إجمالي الفرع")
        grid.Columns.Add("colHqCount", "عدد الفواتير عند الإدارة")
        grid.Columns.Add("colHqTotal", "إجمالي الإدارة")
        grid.Columns.Add("colState", "الحالة")
        grid.ColumnHeadersDefaultCellStyle.Font = New Font("Tahoma", 10.0!, FontStyle.Bold)

        ' ----- backup folder row -----
        Dim backupRow As New FlowLayoutPanel() With {.Dock = DockStyle.Bottom, .Height = 42, .Padding = New Padding(6), .WrapContents = False}
        backupRow.Controls.Add(New Label() With {.Text = "فولدر النسخ الاحتياطي عند الإدارة:", .AutoSize = True, .Margin = New Padding(4, 8, 4, 0)})
        backupRow.Controls.Add(txtBackupShare)
        backupRow.Controls.Add(btnSaveShare)

        ' Add Fill control first so DockStyle.Top/Bottom panels lay out correctly.
        Me.Controls.Add(grid)
        Me.Controls.Add(lblStatus)
        Me.Controls.Add(lblBackup)
        Me.Controls.Add(backupRow)
        Me.Controls.Add(bottomButtons)
        Me.Controls.Add(dateRow)
        Me.Controls.Add(topArea)

        ' BringToFront moves the grid to the front of the z-order, so it docks last and fills only
        ' the space the edge panels leave.
        grid.BringToFront()

        ' The default window starts six days before today and ends today, and CompareSalesAsync
        ' reads it as whole days.
        dtFrom.Value = Date.Today.AddDays(-6)
        dtTo.Value = Date.Today

        ' Handlers are async lambdas, so the UI thread stays responsive while each awaited method
        ' waits on its Task.Run work.
        AddHandler btnCompare.Click, Async Sub() Await CompareSalesAsync()
        AddHandler btnResendSales.Click, Async Sub() Await ResendSalesAsync()
        AddHandler btnCheckBalance.Click, Async Sub() Await CheckBalanceAsync()
        AddHandler btnResendBalance.Click, Async Sub() Await ResendBalanceAsync()
        AddHandler btnRetryFailed.Click, Async Sub() Await RetryFailedAsync()
        ' Refresh only re-reads the outbox and backup status, without BeginWork, so it still works
        ' while another action holds _busy.
        AddHandler btnRefresh.Click, Async Sub()
                                         Await RefreshStatusAsync()
                                         Await RefreshBackupStatusAsync()
                                     End Sub
        AddHandler btnSaveShare.Click, Async Sub() Await SaveBackupShareAsync()
        ' Loading on Shown rather than in the constructor lets the window appear before the first
        ' database round-trip.
        AddHandler Me.Shown, Async Sub() Await LoadContextAsync()
    End Sub

#End Region

    ''' <summary>
    ''' Stays Nothing when the database is not a branch linked to head office. The compare and
    ''' resend methods check it and return at once.
    ''' </summary>
    Private _context As BranchReconcileHelper.BranchHqContext
    ''' <summary>
    ''' Set only by BeginWork and cleared only by EndWork, so a second click while an action runs is
    ''' ignored.
    ''' </summary>
    Private _busy As Boolean

    Public Sub Reset()
    End Sub

    Private Shared Function FormatWhen(ByVal value As DateTime?) As String
        ' Uses a 12-hour clock with an AM/PM marker. A missing value shows a fixed placeholder
        ' text.
        If value.HasValue Then Return value.Value.ToString("yyyy/MM/dd hh:mm tt")
        Return "لا يوجد"
    End Function

    Private Function BeginWork(ByVal message As String) As Boolean
        ' Returns False without touching the UI, and callers simply return, so the running
        ' action's status text is left alone.
        If _busy Then Return False
        _busy = True
        Me.UseWaitCursor = True
        lblStatus.ForeColor = Color.DimGray
        lblStatus.Text = message
        Return True
    End Function

    ''' <summary>
    ''' Every action that got True from BeginWork calls this on both its success and its catch path,
    ''' so _busy cannot stay set after an exception.
    ''' </summary>
    Private Sub EndWork(ByVal message As String, ByVal isProblem As Boolean)
        _busy = False
        Me.UseWaitCursor = False
        lblStatus.ForeColor = If(isProblem, Color.DarkRed, Color.DarkGreen)
        lblStatus.Text = message
    End Sub

    Private Async Function LoadContextAsync() As Task
        Dim cs As String = ModCS.cs
        Try
            ' Reads ModCS.cs on the UI thread before the lambda runs, so the worker only sees the
            ' captured copy.
            Me._context = Await Task.Run(Function() BranchReconcileHelper.GetBranchHqContext(cs))
        Catch loadEx As Exception
            Me._context = Nothing
            lblLastError.Text = loadEx.Message
        End Try
        If Me._context Is Nothing Then
            lblBranch.Text = "القاعدة دي مش فرع متوصل بالإدارة. الشاشة دي بتتفتح على قاعدة الفرع بس."
            ' btnRefresh is left out of the list, so queue status can still be refreshed on a
            ' database that is not linked.
            For Each b As Button In {btnCompare, btnResendSales, btnCheckBalance, btnResendBalance, btnRetryFailed, btnSaveShare}
                b.Enabled = False
            Next
            Await RefreshStatusAsync()
        Else
            lblBranch.Text = "الفرع: " & Me._context.BranchWarehouseName & "   ·   سيرفر الإدارة: " & Me._context.HqServerAddress
            Await RefreshStatusAsync()
            Await RefreshBackupStatusAsync()
            ' Runs after the two refreshes have finished, so its BeginWork is the first to take
            ' _busy.
            Await CompareSalesAsync()
        End If
    End Function

#Region "Backup to HQ share status"

    Private Async Function RefreshBackupStatusAsync() As Task
        Dim cs As String = ModCS.cs
        Try
            Dim status As BranchBackupHelper.BranchBackupStatus = Await Task.Run(Function() BranchBackupHelper.GetBranchBackupStatus(cs))
            ' Pre-fill the folder box with the configured share (if any).
            If txtBackupShare.Text.Trim = "" Then txtBackupShare.Text = status.HqShare
            ' An empty share means backup to head office is not set up. The label turns orange and
            ' the upload fields are skipped.
            If status.HqShare = "" Then
                lblBackup.ForeColor = Color.DarkOrange
                lblBackup.Text = "النسخ الاحتياطي للإدارة مش متفعّل: اكتب مسار فولدر مشترك عند الإدارة، مثلاً \\192.168.1.10\BranchBackups"
                Return
            End If
            ' Red when the helper reported any error, else green. The error text and a note that
            ' copies are made on another machine are appended only when they apply.
            lblBackup.ForeColor = If(status.LastError <> "", Color.DarkRed, Color.DarkGreen)
            lblBackup.Text = "آخر نسخة كاملة وصلت: " & FormatWhen(status.LastFullUploadedAt) & "   ·   آخر نسخة فرق: " & FormatWhen(status.LastDiffUploadedAt) & "   ·   مستنية النقل: " & status.PendingUploads.ToString & If(status.LastError <> "", "   ·   خطأ: " & status.LastError, "") & If(status.RunsOnThisPc, "", "   ·   (النسخ بيتعمل من جهاز السيرفر بس)")
        Catch backupEx As Exception
            lblBackup.ForeColor = Color.DarkRed
            lblBackup.Text = "تعذر قراءة حالة النسخ الاحتياطي: " & backupEx.Message
        End Try
    End Function

    Private Async Function SaveBackupShareAsync() As Task
        If Not BeginWork("جاري تجربة الفولدر...") Then Return
        Dim cs As String = ModCS.cs
        Dim share As String = txtBackupShare.Text.Trim
        Try
            ' An empty string from the test means this machine could write to the folder. Any
            ' other text is the reason it failed.
            Dim fail As String = Await Task.Run(Function() BranchBackupHelper.TestHqBackupShare(share))
            If fail <> "" Then
                EndWork("الجهاز ده مش قادر يكتب في الفولدر: " & fail, True)
                Return
            End If
            ' Saving happens only after the write test passes, so a folder this machine cannot
            ' write to is never stored.
            Await Task.Run(Sub() BranchBackupHelper.SetHqBackupShare(cs, share))
            EndWork("اتحفظ. أول نسخة كاملة هتتعمل وتتنقل في الخلفية خلال 5 دقايق (من جهاز السيرفر).", False)
            ' Called after EndWork, so the backup label refresh runs with _busy already cleared.
            Await RefreshBackupStatusAsync()
        Catch saveEx As Exception
            EndWork("تعذر الحفظ: " & saveEx.Message, True)
        End Try
    End Function

#End Region

    Private Async Function RefreshStatusAsync() As Task
        Dim cs As String = ModCS.cs
        Try
            Dim status As BranchOutboxStatus = Await Task.Run(Function() BranchReconcileHelper.GetOutboxStatus(cs))
            lblQueue.Text = "رسايل مستنية الإرسال: " & status.PendingCount.ToString & "   ·   فاشلة: " & status.FailedCount.ToString & "   ·   آخر إرسال ناجح: " & If(status.LastSuccessAt.HasValue, status.LastSuccessAt.Value.ToString("yyyy/MM/dd hh:mm:ss tt"), "لا يوجد")
            ' Failures outrank pending items. For example, 0 failed and 3 pending gives orange,
            ' and any failure gives red whatever the pending count.
            lblQueue.ForeColor = If(status.FailedCount > 0, Color.DarkRed, If(status.PendingCount > 0, Color.DarkOrange, Color.DarkGreen))
            lblLastError.Text = If(status.LastError = "", "", "آخر خطأ: " & status.LastError)
        Catch statusEx As Exception
            lblQueue.Text = "تعذر قراءة حالة الرسايل: " & statusEx.Message
        End Try
    End Function

    Private Async Function CompareSalesAsync() As Task
        If Me._context Is Nothing Then Return
        If Not BeginWork("جاري المطابقة مع الإدارة...") Then Return
        Dim cs As String = ModCS.cs
        ' The context and the dates are copied into locals because the Task.Run lambda must not
        ' read form fields or controls off the UI thread.
        Dim context As BranchReconcileHelper.BranchHqContext = Me._context
        Dim fromDay As Date = dtFrom.Value.Date
        Dim toDay As Date = dtTo.Value.Date
        Try
            Dim rows As List(Of BranchReconcileDayRow) = Await Task.Run(Function() BranchReconcileHelper.CompareDailySales(cs, context, fromDay, toDay))
            ' The grid is cleared only after the comparison returns, so a failed call leaves the
            ' previous results visible.
            grid.Rows.Clear()
            Dim differences As Integer = 0
            For Each dayRow As BranchReconcileDayRow In rows
                ' Counts go in as boxed objects and totals as N2 text, so 1234.5 shows as 1,234.50
                ' in an en-US culture. Rows.Add returns the new row's index, which is used to tint
                ' mismatched days.
                Dim rowIndex As Integer = grid.Rows.Add(dayRow.Day.ToString("yyyy/MM/dd"), CType(dayRow.BranchCount, Object), dayRow.BranchTotal.ToString("N2"), CType(dayRow.HqCount, Object), dayRow.HqTotal.ToString("N2"), If(dayRow.IsMatched, "مطابق", "فرق"))
                If Not dayRow.IsMatched Then
                    differences += 1
                    grid.Rows(rowIndex).DefaultCellStyle.BackColor = Color.MistyRose
                    grid.Rows(rowIndex).DefaultCellStyle.ForeColor = Color.DarkRed
                End If
            Next
            ' The message counts mismatched days. For example, 2 of 7 days differing shows "2" and
            ' red, and zero differences shows green.
            EndWork(If(differences = 0, "كل الأيام مطابقة.", differences.ToString & " يوم فيه فرق. استنى دقيقة لو فيه رسايل مستنية، أو اضغط إعادة إرسال مبيعات الفترة."), differences > 0)
        Catch compareEx As Exception
            EndWork("تعذر الاتصال بالإدارة: " & compareEx.Message, True)
        End Try
    End Function

    Private Async Function ResendSalesAsync() As Task
        If Me._context Is Nothing Then Return
        Dim fromDay As Date = dtFrom.Value.Date
        Dim toDay As Date = dtTo.Value.Date
        ' The confirmation comes before BeginWork, so declining never sets _busy or changes the
        ' status text.
        If MessageBox.Show("إعادة إرسال كل فواتير البيع من " & fromDay.ToString("yyyy/MM/dd") & " إلى " & toDay.ToString("yyyy/MM/dd") & " للإدارة؟" & vbCrLf & "الإدارة هتستبدل الفواتير اللي عندها ومش هتكررها.", Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> Windows.Forms.DialogResult.Yes Then Return
        If Not BeginWork("جاري تجهيز الفواتير...") Then Return
        Dim cs As String = ModCS.cs
        ' The callback may be called from the Task.Run worker, so it posts the label update to the
        ' UI thread with BeginInvoke. The IsDisposed check stops posts to a form that has been
        ' closed.
        Dim progress As Action(Of Integer, Integer) = Sub(done As Integer, total As Integer)
                                                          If Me.IsDisposed Then Return
                                                          Me.BeginInvoke(New MethodInvoker(Sub() lblStatus.Text = "جاري تجهيز الفواتير: " & done.ToString & " من " & total.ToString))
                                                      End Sub
        Try
            Dim enqueued As Integer = Await Task.Run(Function() BranchReconcileHelper.ResendSalesForPeriod(cs, fromDay, toDay, progress))
            EndWork(enqueued.ToString & " فاتورة اتجهزت للإرسال، وهتتبعت في الخلفية خلال دقيقة.", False)
            Await RefreshStatusAsync()
        Catch resendEx As Exception
            EndWork("تعذر إعادة الإرسال: " & resendEx.Message, True)
        End Try
    End Function

#Region "Balance"

    Private Async Function CheckBalanceAsync() As Task
        ' OrElse short-circuits, so with no context BeginWork is never called and _busy stays
        ' clear.
        If Me._context Is Nothing OrElse Not BeginWork("جاري فحص الرصيد...") Then Return
        Dim cs As String = ModCS.cs
        Dim context As BranchReconcileHelper.BranchHqContext = Me._context
        Try
            Dim balanceResult As BranchBalanceCheckResult = Await Task.Run(Function() BranchReconcileHelper.CompareBalances(cs, context))
            ' Missing-at-HQ items and differing balances are counted together. For example, 3
            ' differing and 1 missing gives 4 problems and a red message.
            Dim problems As Integer = balanceResult.MismatchCount + balanceResult.MissingAtHqCount
            EndWork(If(problems = 0, "رصيد " & balanceResult.ProductsChecked.ToString & " صنف مطابق عند الإدارة.", "من " & balanceResult.ProductsChecked.ToString & " صنف: " & balanceResult.MismatchCount.ToString & " رصيده مختلف، و" & balanceResult.MissingAtHqCount.ToString & " مش موجود عند الإدارة. لو الفرق مستمر اضغط إعادة إرسال الرصيد كله."), problems > 0)
        Catch balanceEx As Exception
            EndWork("تعذر الاتصال بالإدارة: " & balanceEx.Message, True)
        End Try
    End Function

    Private Async Function ResendBalanceAsync() As Task
        If Me._context Is Nothing Then Return
        If MessageBox.Show("إعادة إرسال رصيد كل الأصناف للإدارة من الأول؟" & vbCrLf & "الإرسال بيتم في الخلفية على دفعات، ومش بيأثر على البيع.", Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> Windows.Forms.DialogResult.Yes Then Return
        If Not BeginWork("جاري التجهيز...") Then Return
        Dim cs As String = ModCS.cs
        Try
            ' This only resets the stored watermark and waits for no sending. The message tells
            ' the user the balances go out later in the background.
            Await Task.Run(Sub() BranchReconcileHelper.ResetBranchBalanceWatermark(cs))
            EndWork("الرصيد هيتبعت من الأول في الخلفية خلال الدقايق الجاية.", False)
        Catch resendEx As Exception
            EndWork("تعذر: " & resendEx.Message, True)
        End Try
    End Function

#End Region

    Private Async Function RetryFailedAsync() As Task
        ' Needs no _context, but LoadContextAsync disables btnRetryFailed when the context is
        ' missing.
        If Not BeginWork("جاري التجهيز...") Then Return
        Dim cs As String = ModCS.cs
        Try
            ' The returned count is the number of failed outbox messages re-queued.
            ' RefreshStatusAsync then updates the pending and failed counts to show them.
            Dim requeued As Integer = Await Task.Run(Function() BranchReconcileHelper.RetryFailedOutbox(cs))
            EndWork(requeued.ToString & " رسالة هتتبعت تاني في الدورة الجاية.", False)
            Await RefreshStatusAsync()
        Catch retryEx As Exception
            EndWork("تعذر: " & retryEx.Message, True)
        End Try
    End Function

End Class
