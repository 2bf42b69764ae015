' Shows branch sync messages, both outgoing and incoming, in an upper grid, and the dispatch
' attempts of the selected outgoing message in a lower grid. The Show button, Enter in the search
' box and the form's Shown event all run LoadAsync. LoadAsync reads the filters on the UI thread,
' queries the history and the summary in one background task, refills the upper grid and the
' summary label, and then calls LoadAttemptsAsync for the current row. Selection changes call
' LoadAttemptsAsync too, and the two shared fields _loading and _attemptsSeq keep refills and
' stale attempt results from overlapping. The retry button asks the helpers to requeue failed
' outbox and inbox entries and reports both counts.
Option Strict On

''' <summary>
''' سجل المزامنة بين الفروع — كل رسالة هي سطر واحد: صادر أو وارد.
''' </summary>
Public Class frmSyncHistory
    Inherits Form

    ' ── الأدوات ──
    Private ReadOnly cmbDirection As New ComboBox() With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 110}
    Private ReadOnly cmbStatus As New ComboBox() With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 120}
    Private ReadOnly cmbType As New ComboBox() With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 190}
    Private ReadOnly dtFrom As New DateTimePicker() With {.Format = DateTimePickerFormat.Short, .Width = 115}
    Private ReadOnly dtTo As New DateTimePicker() With {.Format = DateTimePickerFormat.Short, .Width = 115}
    Private ReadOnly txtSearch As New TextBox() With {.Width = 140}
    Private ReadOnly btnShow As New Button() With {.Text = "عرض", .Width = 70, .Height = 28}
    Private ReadOnly btnRetry As New Button() With {.Text = "إعادة محاولة الفاشل", .Width = 140, .Height = 28}
    Private ReadOnly lblSummary As New Label() With {.AutoSize = False, .Dock = DockStyle.Top, .Height = 28,
        .TextAlign = ContentAlignment.MiddleRight, .Padding = New Padding(8, 0, 8, 0),
        .Font = New Font("Tahoma", 10, FontStyle.Bold)}
    Private ReadOnly grid As New DataGridView() With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False,
        .AllowUserToDeleteRows = False, .RowHeadersVisible = False, .SelectionMode = DataGridViewSelectionMode.FullRowSelect,
        .MultiSelect = False, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill,
        .BackgroundColor = Color.White, .BorderStyle = BorderStyle.None}
    ' جدول تفاصيل كل محاولة إرسال للصف المحدد في الجدول العلوي.
    Private ReadOnly gridAttempts As New DataGridView() With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False,
        .AllowUserToDeleteRows = False, .RowHeadersVisible = False, .SelectionMode = DataGridViewSelectionMode.FullRowSelect,
        .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill, .BackgroundColor = Color.White, .BorderStyle = BorderStyle.None}
    Private ReadOnly lblStatus As New Label() With {.AutoSize = False, .Dock = DockStyle.Bottom, .Height = 24,
        .TextAlign = ContentAlignment.MiddleCenter, .ForeColor = Color.DimGray}
    ''' <summary>
    ''' True from the start of LoadAsync until its Finally block. A second LoadAsync returns at once
    ''' while it is set, and LoadAttemptsAsync skips its query, so the SelectionChanged events
    ''' raised by Rows.Clear and Rows.Add during a refill start no queries.
    ''' </summary>
    Private _loading As Boolean
    ' Incremented on each attempts request; only the latest request may fill the lower grid.
    Private _attemptsSeq As Integer

    ''' <summary>
    ''' A combo box entry. Key carries a string filter (direction or entity type), Value carries the
    ''' integer status filter, and ToString supplies the text the ComboBox displays.
    ''' </summary>
    Private Class Item
        Public Property Key As String = ""
        Public Property Value As Integer
        Public Property Name As String = ""
        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Class

    ''' <summary>
    ''' Builds an auto-sized filter caption whose top margin of 8 lines its text up with the taller
    ''' controls in the same row.
    ''' </summary>
    Private Shared Function Caption(value As String) As Label
        Return New Label() With {.Text = value, .AutoSize = True, .Margin = New Padding(6, 8, 2, 0)}
    End Function

    Public Sub New()

        Text = "سجل المزامنة بين الفروع"
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        Font = New Font("Tahoma", 10)
        ClientSize = New Size(1150, 640)
        StartPosition = FormStartPosition.CenterParent

        ' Each Key is passed unchanged to LoadSyncHistory as the direction filter. The default
        ' first entry has an empty Key.
        cmbDirection.Items.AddRange(New Object() {
            New Item() With {.Key = "", .Name = "صادر ووارد"},
            New Item() With {.Key = "OUT", .Name = "صادر"},
            New Item() With {.Key = "IN", .Name = "وارد"}})
        cmbDirection.SelectedIndex = 0

        ' The first entry uses -1 for its Value. The others use the helper's queue status
        ' constants, and that integer is passed to LoadSyncHistory as statusVal.
        cmbStatus.Items.AddRange(New Object() {
            New Item() With {.Value = -1, .Name = "كل الحالات"},
            New Item() With {.Value = BranchSyncHelper.SyncQueueStatusPending, .Name = "مستني"},
            New Item() With {.Value = BranchSyncHelper.SyncQueueStatusCompleted, .Name = "تمام"},
            New Item() With {.Value = BranchSyncHelper.SyncQueueStatusFailed, .Name = "فشل"}})
        cmbStatus.SelectedIndex = 0

        cmbType.Items.Add(New Item() With {.Key = "", .Name = "كل الأنواع"})
        ' Each string is both the filter Key sent to LoadSyncHistory and the input for the display
        ' name, so a new entity type needs only one entry here.
        For Each tp In {"SalesRep", "PurchaseRep", "PosShiftRep", "BranchDocRep", "BranchProductBalance",
                        "BranchFinanceBalance", "BranchCashTransfer", "BranchStockTransfer", "BranchStockRequest", "ProductMaster", "CustomerMaster",
                        "SupplierMaster", "EmployeeMaster", "SecurityRole", "FinanceAccountMaster", "WarehouseMaster",
                        "CategoryMaster", "SubCategoryMaster", "UnitMaster"}
            cmbType.Items.Add(New Item() With {.Key = tp, .Name = SyncHistoryHelper.GetSyncEntityTypeName(tp)})
        Next
        cmbType.SelectedIndex = 0

        ' The default range covers yesterday and today. LoadAsync takes .Date of both pickers, so
        ' the time of day is ignored.
        dtFrom.Value = Date.Today.AddDays(-1)
        dtTo.Value = Date.Today

        ' WrapContents False keeps every filter control in a single 42-pixel row instead of
        ' wrapping onto a hidden second line.
        Dim filter As New FlowLayoutPanel() With {.Dock = DockStyle.Top, .Height = 42, .Padding = New Padding(6), .WrapContents = False}
        filter.Controls.AddRange(New Control() {cmbDirection, cmbStatus, cmbType,
            Caption("من"), dtFrom, Caption("إلى"), dtTo, Caption("بحث"), txtSearch, btnShow, btnRetry})

        ' The column order must match the argument order of grid.Rows.Add in LoadAsync. colId
        ' holds the message ID, and colOut holds the Boolean direction flag that LoadAttemptsAsync
        ' reads.
        grid.Columns.Add("colId", "")
        grid.Columns.Add("colDir", "الاتجاه")
        grid.Columns.Add("colAt", "الوقت")
        grid.Columns.Add("colType", "النوع")
        grid.Columns.Add("colKey", "المفتاح")
        grid.Columns.Add("colOther", "المكان التاني")
        grid.Columns.Add("colStatus", "الحالة")
        grid.Columns.Add("colAttempts", "محاولات")
        grid.Columns.Add("colDone", "اتبعت / اتطبق")
        grid.Columns.Add("colError", "الخطأ")
        grid.Columns.Add("colOut", "")
        grid.Columns("colId").Visible = False
        grid.Columns("colOut").Visible = False
        grid.Columns("colDir").FillWeight = 45
        grid.Columns("colAttempts").FillWeight = 40
        grid.Columns("colError").FillWeight = 200
        grid.ColumnHeadersDefaultCellStyle.Font = New Font("Tahoma", 10, FontStyle.Bold)
        ' جدول المحاولات: كل محاولة إرسال للصف المحدد + النتيجة.
        gridAttempts.Columns.Add("colAt", "محاولة الإرسال")
        gridAttempts.Columns.Add("colNo", "رقم")
        gridAttempts.Columns.Add("colOk", "النتيجة")
        gridAttempts.Columns.Add("colTarget", "إلى")
        gridAttempts.Columns.Add("colError", "الخطأ")
        gridAttempts.Columns("colNo").FillWeight = 30
        gridAttempts.Columns("colError").FillWeight = 250

        ' SplitContainer: الجدول العلوي (الرسايل) + الجدول السفلي (محاولات الصف المحدد).
        Dim split As New SplitContainer() With {.Dock = DockStyle.Fill, .Orientation = Orientation.Horizontal}
        split.Panel1.Controls.Add(grid)
        split.Panel2.Controls.Add(gridAttempts)

        Controls.Add(split)
        Controls.Add(lblStatus)
        Controls.Add(lblSummary)
        Controls.Add(filter)
        ' Controls added later dock first. BringToFront therefore makes the Fill-docked split
        ' container take only the space left after the filter row, the summary label and the
        ' status label.
        split.BringToFront()

        AddHandler btnShow.Click, Async Sub() Await LoadAsync()
        AddHandler txtSearch.KeyDown, Async Sub(s, e)
            ' SuppressKeyPress keeps the Enter key from reaching the single-line text box, which
            ' would otherwise beep.
            If e.KeyCode = Keys.Enter Then
                e.SuppressKeyPress = True
                Await LoadAsync()
            End If
        End Sub
        ' لما تختار رسالة في الجدول العلوي، محاولاتها تظهر في الجدول السفلي.
        AddHandler grid.SelectionChanged, Async Sub() Await LoadAttemptsAsync()
        AddHandler btnRetry.Click, Async Sub() Await RetryAsync()
        AddHandler Shown, Async Sub(s, e)
            ' افتح السجل بنص الشاشة للرسايل والنص للمحاولات — بنحط النسبة مرة
            ' واحدة بعد الفتح (once) وبعد التحميل، عشان لو المستخدم غيّرها متترجعش.
            Await LoadAsync()
            ' This runs once, after the first load. For a split height of 600 the distance becomes
            ' 432, and any height below about 209 falls back to the minimum of 150. Any exception
            ' from an out-of-range distance is swallowed, leaving the default split.
            Try : split.SplitterDistance = Math.Max(150, CInt(split.Height * 0.72)) : Catch : End Try
        End Sub
    End Sub

    Public Sub Reset()
    End Sub

    ''' <summary>
    ''' Returns a dash for Nothing or DBNull. Otherwise it formats to the minute in 12-hour time
    ''' with an AM/PM designator.
    ''' </summary>
    Private Shared Function TimeText(value As Object) As String
        If value Is Nothing OrElse IsDBNull(value) Then Return "—"
        Return Convert.ToDateTime(value).ToString("yyyy/MM/dd hh:mm tt")
    End Function

    ''' <summary>
    ''' Maps Nothing and DBNull to an empty string so optional columns show blank cells.
    ''' </summary>
    Private Shared Function Txt(value As Object) As String
        If value Is Nothing OrElse IsDBNull(value) Then Return ""
        Return Convert.ToString(value)
    End Function

    Private Async Function LoadAsync() As Task
        If _loading Then Return
        _loading = True
        btnShow.Enabled = False
        lblStatus.Text = "جاري التحميل..."
        ' Every filter value is copied into a local on the UI thread, because the lambda passed to
        ' Task.Run must not touch the controls.
        Dim cs = ModCS.cs
        Dim dir = DirectCast(cmbDirection.SelectedItem, Item).Key
        Dim statusVal = DirectCast(cmbStatus.SelectedItem, Item).Value
        Dim typeKey = DirectCast(cmbType.SelectedItem, Item).Key
        Dim fromDate = dtFrom.Value.Date
        Dim toDate = dtTo.Value.Date
        Dim search = txtSearch.Text
        Try
            ' Both queries run one after the other in the same background task. The grids are
            ' touched only after the Await resumes on the UI thread.
            Dim result = Await Task.Run(Function() New With {
                .Rows = SyncHistoryHelper.LoadSyncHistory(cs, dir, statusVal, typeKey, fromDate, toDate, search),
                .Summary = SyncHistoryHelper.LoadSyncSummary(cs)})

            ' The grids are cleared only after both queries succeed. A failed query therefore
            ' leaves the previous rows on screen next to the error message.
            grid.Rows.Clear()
            gridAttempts.Rows.Clear()
            For Each r As DataRow In result.Rows.Rows
                ' Only the exact text "OUT" counts as outgoing, and every other direction is shown
                ' as incoming. Incoming rows get a blank attempts cell, and the direction also
                ' selects the status wording.
                Dim isOut = (Convert.ToString(r("Direction")) = "OUT")
                Dim st = Convert.ToInt32(r("Status"))
                Dim i = grid.Rows.Add(r("ID"), If(isOut, "صادر ←", "→ وارد"),
                    Convert.ToDateTime(r("CreatedAt")).ToString("yyyy/MM/dd hh:mm:ss tt"),
                    SyncHistoryHelper.GetSyncEntityTypeName(Convert.ToString(r("EntityType"))),
                    Txt(r("EntityKey")), Txt(r("OtherPlace")), SyncHistoryHelper.GetSyncStatusName(st, isOut),
                    If(isOut, Convert.ToString(r("Attempts")), ""),
                    If(IsDBNull(r("DoneAt")), "", Convert.ToDateTime(r("DoneAt")).ToString("yyyy/MM/dd hh:mm:ss tt")),
                    Txt(r("LastError")), isOut)
                ' Failed rows are dark red, and pending or processing rows are dark orange. Any
                ' other status keeps the default colour.
                If st = BranchSyncHelper.SyncQueueStatusFailed Then
                    grid.Rows(i).DefaultCellStyle.ForeColor = Color.DarkRed
                ElseIf st = BranchSyncHelper.SyncQueueStatusPending OrElse st = BranchSyncHelper.SyncQueueStatusProcessing Then
                    grid.Rows(i).DefaultCellStyle.ForeColor = Color.DarkOrange
                End If
            Next

            ' ملخّص الحالة فوق — صادر ووارد.
            Dim sm = result.Summary
            lblSummary.Text = "صادر: مستني " & Convert.ToString(sm("OutWaiting")) & " — فشل " & Convert.ToString(sm("OutFailed")) &
                "   |   وارد: مستني " & Convert.ToString(sm("InWaiting")) & " — فشل " & Convert.ToString(sm("InFailed")) &
                "   |   آخر إرسال ناجح: " & TimeText(sm("LastSent")) & "   |   آخر استلام: " & TimeText(sm("LastReceived"))
            ' The label turns red if either direction has any failure. For example, OutFailed 0
            ' plus InFailed 2 gives 2, which is greater than 0, so it shows dark red.
            lblSummary.ForeColor = If(
                Convert.ToInt32(sm("OutFailed")) + Convert.ToInt32(sm("InFailed")) > 0, Color.DarkRed, Color.DarkGreen)
            ' A count of 3000 or more adds a note to narrow the date range.
            lblStatus.Text = result.Rows.Rows.Count.ToString() & " رسالة" &
                If(result.Rows.Rows.Count >= 3000, " (أحدث 3000؛ ضيّق الفترة)", "") &
                ". الرسايل اللي اتبعتت بتفضل في السجل 30 يوم."
        Catch ex As Exception
            lblStatus.Text = "تعذر التحميل: " & ex.Message
        Finally
            btnShow.Enabled = True
            _loading = False
        End Try
        ' The row that became current while the grid was refilled gets its attempts here.
        Await LoadAttemptsAsync()
    End Function

    ''' <summary>يحمّل محاولات الرسالة المحددة في الجدول السفلي.</summary>
    Private Async Function LoadAttemptsAsync() As Task
        ' The counter is bumped before any early return, so even a call that skips its query
        ' invalidates older requests still running. For example, select row A (seq 1) and then row
        ' B (seq 2): when A's result arrives, 1 ≠ 2 and it is dropped.
        _attemptsSeq += 1
        Dim seq = _attemptsSeq
        ' The lower grid is cleared at once, so it never shows the previous row's attempts while
        ' the new ones load.
        gridAttempts.Rows.Clear()
        ' Incoming rows store False in colOut and have no dispatch attempts, so no query is made
        ' for them.
        If _loading OrElse grid.CurrentRow Is Nothing OrElse Not CBool(grid.CurrentRow.Cells("colOut").Value) Then Return
        ' The ID is read on the UI thread before Task.Run, because the lambda must not read grid
        ' cells.
        Dim rowId = Convert.ToInt32(grid.CurrentRow.Cells("colId").Value)
        Dim cs = ModCS.cs
        Try
            Dim t = Await Task.Run(Function() SyncHistoryHelper.GetSyncDispatchAttempts(cs, rowId))
            ' A newer selection may have started its own request meanwhile; only the latest one
            ' replaces the content.
            If seq <> _attemptsSeq Then Return
            gridAttempts.Rows.Clear()
            For Each r As DataRow In t.Rows
                gridAttempts.Rows.Add(Convert.ToDateTime(r("CreatedAt")).ToString("yyyy/MM/dd hh:mm:ss tt"),
                    r("AttemptNo"), If(CBool(r("IsSuccess")), "وصلت", "فشلت"), r("Target"), r("ErrorMessage"))
            Next
        Catch ex As Exception
            ' An error is shown only for the latest request, so a superseded failure cannot
            ' overwrite the status of a newer one.
            If seq = _attemptsSeq Then lblStatus.Text = "تعذر تحميل المحاولات: " & ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Both retry helpers run in one background task, outbox first and then inbox. The status line
    ''' reports the two counts they return.
    ''' </summary>
    Private Async Function RetryAsync() As Task
        Dim cs = ModCS.cs
        Try
            Dim n = Await Task.Run(Function() New With {
                .Out = BranchReconcileHelper.RetryFailedOutbox(cs),
                .[In] = SyncHistoryHelper.RetryFailedInbox(cs)})
            lblStatus.Text = "هتتعاد في الدورة الجاية (خلال 15 ثانية): صادر " & n.Out.ToString() & "، وارد " & n.[In].ToString() & "."
        Catch ex As Exception
            lblStatus.Text = "تعذر: " & ex.Message
        End Try
    End Function

End Class
