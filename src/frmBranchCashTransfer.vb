''' <summary>
''' A Windows form that moves cash between branch nodes. The user sends an amount from a local
''' account to another branch, and transfers addressed to this node can be received into a chosen
''' account or rejected. Every database call goes through BranchCashTransferHelper inside Task.Run,
''' using the ModCS.cs connection string, and the awaited results are applied to the controls
''' afterwards. LoadAllAsync is the one reload path: it reads the node, accounts, destinations and
''' transfers, and both the send and resolve paths call it after their helper call succeeds. The
''' shared _busy flag stops loads from overlapping, and _myNode decides which rows count as
''' incoming.
''' </summary>
Public Class frmBranchCashTransfer
    Inherits Form

    ''' <summary>
    ''' Passed unchanged as the acting user to the send, receive and reject helpers; it stays an
    ''' empty string if the caller never sets it.
    ''' </summary>
    Public Property CurrentUserId As String = ""

    Private ReadOnly lblWho As New Label() With {
        .AutoSize = False, .Dock = DockStyle.Top, .Height = 26,
        .Font = New Font("Tahoma", 10, FontStyle.Bold),
        .ForeColor = Color.Navy, .TextAlign = ContentAlignment.MiddleRight}
    Private ReadOnly cmbSource As New ComboBox() With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 230}
    ''' <summary>
    ''' Filled with BranchNodeInfo objects, which SendAsync casts back from SelectedItem; no
    ''' DisplayMember is set for it.
    ''' </summary>
    Private ReadOnly cmbDestination As New ComboBox() With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 190}
    ''' <summary>
    ''' Overrides the form's right-to-left setting for this box only.
    ''' </summary>
    Private ReadOnly txtAmount As New TextBox() With {.Width = 100, .RightToLeft = RightToLeft.No}
    Private ReadOnly txtNotes As New TextBox() With {.Width = 200}
    Private ReadOnly btnSend As New Button() With {.Text = "إرسال", .Width = 90, .Height = 30}
    Private ReadOnly lblSourceBalance As New Label() With {.AutoSize = True, .ForeColor = Color.DimGray, .Margin = New Padding(4, 8, 4, 0)}
    Private ReadOnly grid As New DataGridView() With {
        .Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False,
        .AllowUserToDeleteRows = False, .RowHeadersVisible = False,
        .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .MultiSelect = False,
        .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill,
        .BackgroundColor = Color.White, .BorderStyle = BorderStyle.None}
    ''' <summary>
    ''' Bound to its own copy of the accounts table (see LoadAllAsync), so choosing a receiving
    ''' account never moves the source selection.
    ''' </summary>
    Private ReadOnly cmbReceiveInto As New ComboBox() With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 230}
    Private ReadOnly btnReceive As New Button() With {.Text = "استلام في الخزنة دي", .Width = 150, .Height = 30}
    Private ReadOnly btnReject As New Button() With {.Text = "رفض", .Width = 80, .Height = 30}
    Private ReadOnly btnRefresh As New Button() With {.Text = "تحديث", .Width = 80, .Height = 30}
    Private ReadOnly lblStatus As New Label() With {.AutoSize = False, .Dock = DockStyle.Bottom, .Height = 26, .TextAlign = ContentAlignment.MiddleCenter}

    ''' <summary>
    ''' Replaced by GetMyNodeId on every successful load; FillGrid compares each row's ToNodeID
    ''' against it.
    ''' </summary>
    Private _myNode As Integer = -1
    ''' <summary>
    ''' True while LoadAllAsync runs. It makes further loads return at once and keeps the receive
    ''' and reject buttons disabled.
    ''' </summary>
    Private _busy As Boolean = False

    Public Sub New()
        Me.Text = "تحويل النقدية بين الفروع"
        Me.RightToLeft = RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.Font = New Font("Tahoma", 10)
        Me.ClientSize = New Size(940, 580)
        Me.StartPosition = FormStartPosition.CenterParent

        ' The send controls are wider than the window, so the note and the send button take a
        ' second row.
        Dim sendBar As New FlowLayoutPanel() With {.Dock = DockStyle.Top, .Height = 80, .Padding = New Padding(6)}
        sendBar.Controls.AddRange(New Control() {Caption("من"), cmbSource, lblSourceBalance, Caption("إلى"), cmbDestination, Caption("المبلغ"), txtAmount, Caption("ملاحظة"), txtNotes, btnSend})
        sendBar.SetFlowBreak(txtAmount, True)
        Dim receiveBar As New FlowLayoutPanel() With {.Dock = DockStyle.Bottom, .Height = 44, .Padding = New Padding(6), .WrapContents = False}
        receiveBar.Controls.AddRange(New Control() {Caption("التحويل الوارد المحدد:"), cmbReceiveInto, btnReceive, btnReject, btnRefresh})

        grid.Columns.Add("colNo", "رقم التحويل")
        grid.Columns.Add("colFrom", "من")
        grid.Columns.Add("colTo", "إلى")
        grid.Columns.Add("colAmount", "المبلغ")
        grid.Columns.Add("colStatus", "الحالة")
        grid.Columns.Add("colSent", "اتبعت")
        grid.Columns.Add("colResolved", "اتستلم / اترفض")
        grid.Columns.Add("colNote", "ملاحظات")
        ' The two hidden columns carry each row's transfer guid and its incoming flag, which
        ' SelectedIncomingGuid reads back.
        grid.Columns.Add("colGuid", "")
        grid.Columns.Add("colIncoming", "")
        grid.Columns("colGuid").Visible = False
        grid.Columns("colIncoming").Visible = False
        grid.ColumnHeadersDefaultCellStyle.Font = New Font("Tahoma", 10, FontStyle.Bold)

        Me.Controls.Add(grid)
        Me.Controls.Add(lblStatus)
        Me.Controls.Add(receiveBar)
        Me.Controls.Add(sendBar)
        Me.Controls.Add(lblWho)
        ' The Fill-docked grid is brought to the front so it lays out last and takes only the
        ' space left between the docked bars and labels.
        grid.BringToFront()

        AddHandler cmbSource.SelectedIndexChanged, AddressOf ShowSourceBalance
        AddHandler btnSend.Click, AddressOf SendClick
        AddHandler btnReceive.Click, AddressOf ReceiveClick
        AddHandler btnReject.Click, AddressOf RejectClick
        AddHandler btnRefresh.Click, AddressOf RefreshClick
        AddHandler grid.SelectionChanged, AddressOf GridSelectionChanged
        AddHandler Me.Shown, AddressOf FrmBranchCashTransfer_Shown
    End Sub

    Private Shared Function Caption(text As String) As Label
        Return New Label() With {.Text = text, .AutoSize = True, .Margin = New Padding(4, 8, 2, 0)}
    End Function

    Public Sub Reset()
    End Sub

    ''' <summary>
    ''' DisplayMember and ValueMember are set before DataSource so the items bind with the right
    ''' columns straight away. The table must have DisplayText and AccountID columns.
    ''' </summary>
    Private Shared Sub BindAccounts(combo As ComboBox, table As DataTable)
        combo.DisplayMember = "DisplayText"
        combo.ValueMember = "AccountID"
        combo.DataSource = table
    End Sub

    Private Sub ShowSourceBalance()
        ' Items are DataRowView because the combo is bound to a DataTable. With no selection the
        ' balance label is blanked.
        Dim rowView = TryCast(cmbSource.SelectedItem, DataRowView)
        lblSourceBalance.Text = If(rowView Is Nothing, "",
            "رصيد: " & Convert.ToDecimal(rowView("CurrentBalance")).ToString("N2"))
    End Sub

    ''' <summary>
    ''' Rebuilds the grid from scratch on every load. Any status other than SENT or RECEIVED is
    ''' shown with the rejected text.
    ''' </summary>
    Private Sub FillGrid(transfers As DataTable)
        grid.Rows.Clear()
        For Each dr As DataRow In transfers.Rows
            Dim status = Convert.ToString(dr("Status"))
            ' A row is incoming only if it is still SENT and addressed to this node. For example,
            ' with _myNode 3, a SENT row with ToNodeID 3 is incoming and drawn bold on yellow,
            ' while ToNodeID 5 shows as in transit in orange.
            Dim isIncoming = (status = "SENT" AndAlso Convert.ToInt32(dr("ToNodeID")) = _myNode)
            Dim statusText As String
            If status = "SENT" Then
                statusText = If(isIncoming, "وارد — مستني استلامك", "في الطريق")
            ElseIf status = "RECEIVED" Then
                statusText = "اتستلم"
            Else
                statusText = "اترفض"
            End If
            ' Stays empty until ResolvedAt is set. Otherwise it joins the time, ResolvedBy and,
            ' when present, the receiving account name after an arrow.
            Dim resolvedText = If(IsDBNull(dr("ResolvedAt")), "",
                Convert.ToDateTime(dr("ResolvedAt")).ToString("yyyy/MM/dd hh:mm tt") & " " & Convert.ToString(dr("ResolvedBy")) &
                If(IsDBNull(dr("DestAccountName")), "", " ← " & Convert.ToString(dr("DestAccountName"))))
            ' ResolveNote wins over the sender's Notes, so a rejection reason replaces the
            ' original note in this column.
            Dim noteText = If(IsDBNull(dr("ResolveNote")), If(IsDBNull(dr("Notes")), "", Convert.ToString(dr("Notes"))), Convert.ToString(dr("ResolveNote")))
            ' Values are positional and follow the column order added in the constructor; the last
            ' two land in the hidden guid and incoming columns.
            Dim idx = grid.Rows.Add(
                Convert.ToString(dr("TransferNo")),
                Convert.ToString(dr("FromName")) & If(IsDBNull(dr("SourceAccountName")), "", " (" & Convert.ToString(dr("SourceAccountName")) & ")"),
                Convert.ToString(dr("ToName")),
                Convert.ToDecimal(dr("Amount")).ToString("N2"),
                statusText,
                Convert.ToDateTime(dr("SentAt")).ToString("yyyy/MM/dd hh:mm tt") & " " & Convert.ToString(dr("SentBy")),
                resolvedText,
                noteText,
                dr("TransferGuid").ToString(),
                isIncoming)
            If isIncoming Then
                grid.Rows(idx).DefaultCellStyle.BackColor = Color.LightYellow
                grid.Rows(idx).DefaultCellStyle.Font = New Font(grid.Font, FontStyle.Bold)
            ElseIf status = "REJECTED" Then
                grid.Rows(idx).DefaultCellStyle.ForeColor = Color.DarkRed
            ElseIf status = "SENT" Then
                grid.Rows(idx).DefaultCellStyle.ForeColor = Color.DarkOrange
            End If
        Next
    End Sub

    Private Function SelectedIncomingGuid() As Guid?
        ' Receive and reject act only on rows whose hidden incoming flag is True; any other row
        ' yields no guid.
        If grid.CurrentRow Is Nothing OrElse Not CBool(grid.CurrentRow.Cells("colIncoming").Value) Then Return Nothing
        Return Guid.Parse(Convert.ToString(grid.CurrentRow.Cells("colGuid").Value))
    End Function

    Private Sub UpdateReceiveButtons()
        Dim hasIncoming = Not _busy AndAlso SelectedIncomingGuid().HasValue
        ' Receiving also needs a target account selected, while rejecting needs only an incoming
        ' row and no load in progress.
        btnReceive.Enabled = hasIncoming AndAlso cmbReceiveInto.SelectedValue IsNot Nothing
        btnReject.Enabled = hasIncoming
    End Sub

    Private Sub GridSelectionChanged(sender As Object, e As EventArgs)
        UpdateReceiveButtons()
    End Sub

    Private Async Function LoadAllAsync() As Task
        ' A load requested while another is running is dropped, not queued.
        If _busy Then Return
        _busy = True
        UpdateReceiveButtons()
        lblStatus.ForeColor = Color.DimGray
        lblStatus.Text = "جاري التحميل..."
        ' The connection string is read on the UI thread and captured for the background lambda.
        Dim cs As String = ModCS.cs
        Try
            ' All reads run in one background task. The schema is ensured first so the following
            ' queries find their tables.
            Dim loaded = Await Task.Run(Function()
                                            BranchCashTransferHelper.EnsureBranchCashTransferSchema(cs)
                                            Return New With {
                                                .Node = BranchCashTransferHelper.GetMyNodeId(cs),
                                                .Name = BranchCashTransferHelper.GetMyNodeName(cs),
                                                .Accounts = BranchCashTransferHelper.GetTransferAccounts(cs),
                                                .Destinations = BranchCashTransferHelper.GetTransferDestinations(cs),
                                                .Transfers = BranchCashTransferHelper.LoadBranchCashTransfers(cs)}
                                        End Function)
            ' After the Await, execution is back on the UI thread, so the controls can be updated
            ' directly.
            _myNode = loaded.Node
            lblWho.Text = "إنت دلوقتي على: " & loaded.Name
            BindAccounts(cmbSource, loaded.Accounts)
            ' Copy gives the receive combo a separate data source; binding both combos to the same
            ' table would tie their selections together.
            BindAccounts(cmbReceiveInto, loaded.Accounts.Copy())
            cmbDestination.DataSource = loaded.Destinations
            ShowSourceBalance()
            FillGrid(loaded.Transfers)
            ' The incoming count comes from the hidden column and picks the status colour and
            ' message.
            Dim incoming As Integer = 0
            For Each gridRow As DataGridViewRow In grid.Rows
                If CBool(gridRow.Cells("colIncoming").Value) Then incoming += 1
            Next
            lblStatus.ForeColor = If(incoming > 0, Color.DarkOrange, Color.DarkGreen)
            lblStatus.Text = If(incoming > 0, incoming.ToString() & " تحويل وارد مستني الاستلام.", "مفيش تحويلات واردة مستنية.")
        Catch ex As Exception
            lblStatus.ForeColor = Color.DarkRed
            lblStatus.Text = "تعذر التحميل: " & ex.Message
        Finally
            ' Runs on success or failure, so the buttons are re-enabled according to the current
            ' selection.
            _busy = False
            UpdateReceiveButtons()
        End Try
    End Function

    Private Async Function SendAsync() As Task
        Dim amount As Decimal
        ' The amount must parse and be above zero, so "0", "-5" and "abc" are all refused.
        If Not Decimal.TryParse(txtAmount.Text.Trim(), amount) OrElse amount <= 0 Then
            MessageBox.Show("اكتب المبلغ.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        If cmbSource.SelectedValue Is Nothing OrElse cmbDestination.SelectedItem Is Nothing Then
            MessageBox.Show("اختار الخزنة والجهة.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        Dim sourceAccountId As Integer = Convert.ToInt32(cmbSource.SelectedValue)
        Dim destination As BranchNodeInfo = CType(cmbDestination.SelectedItem, BranchNodeInfo)
        If MessageBox.Show("إرسال " & amount.ToString("N2") & " من «" & cmbSource.Text & "» إلى «" & destination.Name & "»؟" & ControlChars.CrLf &
                           "الفلوس هتخرج من الخزنة دلوقتي وتفضل «في الطريق» لحد ما الطرف التاني يستلم.",
                           Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return
        ' Inputs are captured on the UI thread before the background call uses them.
        Dim cs As String = ModCS.cs
        Dim notes As String = txtNotes.Text
        Dim userId As String = CurrentUserId
        ' Disabled for the duration so a second click cannot start another send while this one
        ' runs.
        btnSend.Enabled = False
        Try
            Dim transferNo As String = Await Task.Run(Function() BranchCashTransferHelper.SendCashTransfer(cs, sourceAccountId, destination, amount, notes, userId))
            txtAmount.Clear()
            txtNotes.Clear()
            ' The success message is written after the reload so that it replaces the load's
            ' incoming-count text. If a load was already running, this reload returns immediately.
            Await LoadAllAsync()
            lblStatus.ForeColor = Color.DarkGreen
            lblStatus.Text = "اتبعت التحويل " & transferNo & ". هيوصل للطرف التاني في الخلفية خلال دقيقة."
        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Finally
            btnSend.Enabled = True
        End Try
    End Function

    ''' <summary>
    ''' With accept True the selected incoming transfer is received into the cmbReceiveInto account;
    ''' otherwise it is rejected with a typed reason.
    ''' </summary>
    Private Async Function ResolveAsync(accept As Boolean) As Task
        Dim transferGuid = SelectedIncomingGuid()
        If Not transferGuid.HasValue Then Return
        Dim cs As String = ModCS.cs
        Dim userId As String = CurrentUserId
        ' The amount is taken from the grid cell, already formatted, only for the confirmation
        ' text.
        Dim amountText = Convert.ToString(grid.CurrentRow.Cells("colAmount").Value)
        Try
            If accept Then
                Dim receiveAccountId As Integer = Convert.ToInt32(cmbReceiveInto.SelectedValue)
                If MessageBox.Show("استلام " & amountText & " في «" & cmbReceiveInto.Text & "»؟" & ControlChars.CrLf &
                                   "الاستلام بيبقى بالمبلغ كامل.",
                                   Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return
                Await Task.Run(Sub() BranchCashTransferHelper.ReceiveCashTransfer(cs, transferGuid.Value, receiveAccountId, userId))
            Else
                ' InputBox returns an empty string on Cancel, so cancelling and a blank reason
                ' both abort the rejection.
                Dim reason As String = InputBox("سبب الرفض؟ الفلوس هترجع لخزنة الراسل.", Me.Text, "")
                If String.IsNullOrWhiteSpace(reason) Then Return
                Await Task.Run(Sub() BranchCashTransferHelper.RejectCashTransfer(cs, transferGuid.Value, reason, userId))
            End If
            Await LoadAllAsync()
        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Function

    ''' <summary>
    ''' The Async Sub handlers only await the task methods, which catch their own errors and report
    ''' them.
    ''' </summary>
    Private Async Sub SendClick(sender As Object, e As EventArgs)
        Await SendAsync()
    End Sub

    Private Async Sub ReceiveClick(sender As Object, e As EventArgs)
        Await ResolveAsync(True)
    End Sub

    Private Async Sub RejectClick(sender As Object, e As EventArgs)
        Await ResolveAsync(False)
    End Sub

    Private Async Sub RefreshClick(sender As Object, e As EventArgs)
        Await LoadAllAsync()
    End Sub

    ''' <summary>
    ''' The first load starts once the window is shown, so the form appears before any database work
    ''' begins.
    ''' </summary>
    Private Async Sub FrmBranchCashTransfer_Shown(sender As Object, e As EventArgs)
        Await LoadAllAsync()
    End Sub

End Class
