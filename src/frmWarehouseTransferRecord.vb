' Lists past stock transfers for a date range and optional source and destination warehouse
' filters, merging two sources into one grid. LoadTransfers clears the grid and reads
' WarehouseTransfer rows, then AddIssueVoucherRows appends BranchStockTransfer vouchers where this
' node is sender or receiver. The merged rows are sorted by date, newest first. Legacy rows carry
' their TransferID in the first column, while voucher rows put 0 there and keep their TransferGuid
' in the row Tag. OpenSelectedTransfer uses that difference to choose which review method to call
' on the owning frmWarehouseTransfer.
Imports System.ComponentModel
Imports System.Data.SqlClient

Public Class frmWarehouseTransferRecord
    ' ── شاشة استرجاع التحويلات السابقة مع فلاتر ────────────

    Private Sub frmWarehouseTransferRecord_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Both combos must be filled before ResetFilters, because ResetFilters sets their
        ' SelectedValue and then runs the first search.
        WarehouseHelper.LoadWarehousesIntoFilterCombo(cmbFromWarehouseFilter, cs, "")
        WarehouseHelper.LoadWarehousesIntoFilterCombo(cmbToWarehouseFilter, cs, "")
        ResetFilters()
    End Sub

    ' ── إعادة ضبط الفلاتر ──────────────────────────────────────────────────
    Private Sub ResetFilters()
        ' Both pickers default to today, so the first load shows only today's transfers.
        dtpDateFrom.Value = Date.Today
        dtpDateTo.Value = Date.Today
        cmbFromWarehouseFilter.SelectedValue = 0
        cmbToWarehouseFilter.SelectedValue = 0
        LoadTransfers()
    End Sub

    ' ── تنسيق التاريخ والوقت ────────────────────────────────────────────────
    Private Function FormatDateTimeWithArabicPeriod(value As DateTime) As String
        ' Hours 0–11 get the morning label and 12–23 the evening label; with the 12-hour "hh"
        ' format, 13:05:00 shows as 01:05:00 followed by the evening label.
        Dim period As String = If(value.Hour < 12, "صباحا", "مساء")
        Return value.ToString("dd/MM/yyyy hh:mm:ss") & " " & period
    End Function

    ' ── تحميل التحويلات حسب الفلاتر ────────────────────────────────────────
    Private Sub LoadTransfers()
        Try
            ' Each search replaces the grid contents rather than appending to them.
            dgw.Rows.Clear()

            Using cn As New SqlConnection(cs)
                cn.Open()
                ' CAST to DATE with BETWEEN keeps both end days whole; a From date later than the
                ' To date returns no rows.
                Dim sql As String = _
                    "SELECT TransferID, TransferNo, TransferDate, " & _
                    "FromWarehouseID, FromWarehouseName, ToWarehouseID, ToWarehouseName, " & _
                    "ISNULL(ItemsCount,0) AS ItemsCount, " & _
                    "RTRIM(" & AccountingJournalHelper.DisplayEmployeeSql(cs, "WarehouseTransfer", "", "ByEmployeeID", "ISNULL(CreatedBy,'')") & ") AS CreatedBy, " & _
                    "RTRIM(ISNULL(Remarks,'')) AS Remarks " & _
                    "FROM dbo.WarehouseTransfer " & _
                    "WHERE CAST(TransferDate AS DATE) BETWEEN @DateFrom AND @DateTo "

                Dim fromID As Integer? = WarehouseHelper.GetSelectedWarehouseId(cmbFromWarehouseFilter)
                Dim toID As Integer? = WarehouseHelper.GetSelectedWarehouseId(cmbToWarehouseFilter)

                ' A warehouse clause and its parameter are added only when the helper returns a
                ' value, so an empty selection means no warehouse restriction.
                If fromID.HasValue Then sql &= "AND FromWarehouseID=@FromWarehouseID "
                If toID.HasValue Then sql &= "AND ToWarehouseID=@ToWarehouseID "
                sql &= "ORDER BY TransferDate DESC, TransferID DESC"

                Using cmd As New SqlCommand(sql, cn)
                    cmd.Parameters.AddWithValue("@DateFrom", dtpDateFrom.Value.Date)
                    cmd.Parameters.AddWithValue("@DateTo", dtpDateTo.Value.Date)
                    If fromID.HasValue Then cmd.Parameters.AddWithValue("@FromWarehouseID", fromID.Value)
                    If toID.HasValue Then cmd.Parameters.AddWithValue("@ToWarehouseID", toID.Value)

                    Using dr As SqlDataReader = cmd.ExecuteReader()
                        While dr.Read()
                            ' Column order matters: index 2 holds the date, and the sort and
                            ' CellFormatting both depend on that position.
                            dgw.Rows.Add( _
                                dr("TransferID"), _
                                dr("TransferNo").ToString(), _
                                dr("TransferDate"), _
                                dr("FromWarehouseName").ToString(), _
                                dr("ToWarehouseName").ToString(), _
                                dr("ItemsCount"), _
                                dr("CreatedBy").ToString(), _
                                dr("Remarks").ToString() _
                            )
                        End While
                    End Using
                End Using
            End Using

            ' ── إذونات الصرف الجديدة (BranchStockTransfer) ─────────────────
            AddIssueVoucherRows()

            Try
                ' The sort interleaves legacy and voucher rows by date; any sort failure is
                ' ignored so the rows already loaded still display.
                dgw.Sort(dgw.Columns(2), System.ComponentModel.ListSortDirection.Descending)
            Catch
            End Try

            UpdateCountLabel()

        Catch ex As Exception
            ' An error in either query ends the load here; rows added before the failure stay in
            ' the grid.
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ' ── إذونات الصرف الجديدة (BranchStockTransfer) اللي تخصك كمُرسِل أو مستلم ─
    Private Sub AddIssueVoucherRows()
        ' The voucher tables are ensured before they are queried.
        BranchStockTransferHelper.EnsureBranchStockTransferSchema(cs)

        Dim fromID As Integer? = WarehouseHelper.GetSelectedWarehouseId(cmbFromWarehouseFilter)
        Dim toID As Integer? = WarehouseHelper.GetSelectedWarehouseId(cmbToWarehouseFilter)

        Using cn As New SqlConnection(cs)
            cn.Open()
            Dim sql As String = _
                "SELECT t.TransferGuid, t.TransferNo, t.SentAt, t.FromNodeID, t.FromName, t.FromWarehouseName, t.ToNodeID, t.ToName, t.ToWarehouseName," & Microsoft.VisualBasic.vbLf & _
                "       CAST(ISNULL(t.IsInternal, 0) AS BIT) AS IsInternal, t.Status, ISNULL(t.SentBy, N'') AS SentBy, ISNULL(t.Notes, N'') AS Notes," & Microsoft.VisualBasic.vbLf & _
                "       (SELECT COUNT(*) FROM dbo.BranchStockTransferLine l WHERE l.TransferGuid = t.TransferGuid) AS LineCount" & Microsoft.VisualBasic.vbLf & _
                "FROM dbo.BranchStockTransfer t" & Microsoft.VisualBasic.vbLf & _
                "WHERE CAST(t.SentAt AS DATE) BETWEEN @DateFrom AND @DateTo" & Microsoft.VisualBasic.vbLf & _
                "  AND (t.FromNodeID = @Me OR t.ToNodeID = @Me)"
            If fromID.HasValue Then sql &= " AND t.FromWarehouseID = @FromWarehouseID"
            If toID.HasValue Then sql &= " AND t.ToWarehouseID = @ToWarehouseID"

            Using cmd As New SqlCommand(sql, cn)
                cmd.Parameters.AddWithValue("@DateFrom", dtpDateFrom.Value.Date)
                cmd.Parameters.AddWithValue("@DateTo", dtpDateTo.Value.Date)
                ' The node ID is passed twice through one parameter, once for each side of the OR.
                cmd.Parameters.AddWithValue("@Me", BranchCashTransferHelper.GetMyNodeId(cs))
                If fromID.HasValue Then cmd.Parameters.AddWithValue("@FromWarehouseID", fromID.Value)
                If toID.HasValue Then cmd.Parameters.AddWithValue("@ToWarehouseID", toID.Value)
                Using dr As SqlDataReader = cmd.ExecuteReader()
                    Dim myNodeId As Integer = BranchCashTransferHelper.GetMyNodeId(cs)
                    While dr.Read()
                        Dim isInternal As Boolean = Convert.ToBoolean(dr("IsInternal"))
                        ' Outbound means this node sent the voucher, and that decides how both
                        ' warehouse columns are labelled.
                        Dim isOutbound As Boolean = (Convert.ToInt32(dr("FromNodeID")) = myNodeId)
                        ' Outbound rows show only the source warehouse; inbound rows prefix the
                        ' sender's name, so the receiver can see who sent the voucher.
                        Dim myWhDisplay As String = If(isOutbound, dr("FromWarehouseName").ToString(), dr("FromName").ToString() & " — " & dr("FromWarehouseName").ToString())
                        ' Internal vouchers always show the destination warehouse. External
                        ' outbound vouchers show a fixed label when ToNodeID is 0, otherwise the
                        ' target branch name. External inbound vouchers show the destination
                        ' warehouse.
                        Dim otherWhDisplay As String = If(isInternal, dr("ToWarehouseName").ToString(), If(isOutbound, If(Convert.ToInt32(dr("ToNodeID")) = 0, "الإدارة", "فرع: " & dr("ToName").ToString()), dr("ToWarehouseName").ToString()))
                        ' The ID column is set to 0 so the integer path in OpenSelectedTransfer
                        ' cannot treat this row as a legacy transfer. The status text goes in
                        ' brackets ahead of the notes in the remarks column.
                        Dim newIdx As Integer = dgw.Rows.Add(0, dr("TransferNo").ToString(), dr("SentAt"), myWhDisplay, otherWhDisplay, dr("LineCount"), dr("SentBy").ToString(), "[" & IssueVoucherStatusText(dr("Status").ToString()) & "] " & dr("Notes").ToString())
                        ' The Guid in the Tag is what routes this row to
                        ' LoadIssueVoucherForReview.
                        dgw.Rows(newIdx).Tag = dr("TransferGuid")
                    End While
                End Using
            End Using
        End Using
    End Sub

    Public Shared Function IssueVoucherStatusText(status As String) As String
        ' Known status codes map to display text, and any other code is returned unchanged.
        Select Case status
            Case "SENT" : Return "في الطريق"
            Case "RECEIVED" : Return "اتستلم"
            Case "PARTIAL" : Return "اتستلم جزء"
            Case "REJECTED" : Return "اترفض"
            Case Else : Return status
        End Select
    End Function

    Private Sub UpdateCountLabel()
        ' The count covers rows from both sources. N0 adds group separators, so 1234 becomes
        ' "1,234" under a culture that uses commas.
        lblTransferCount.Text = "عدد التحويلات خلال الفترة: " & dgw.Rows.Count.ToString("N0")
    End Sub

    ' ── فتح التحويل المحدد في شاشة النقل المخزني ───────────────────────────
    Private Sub OpenSelectedTransfer()
        If dgw.SelectedRows.Count = 0 Then
            MessageBox.Show("اختر تحويلًا أولاً.", "التحويل المخزني", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        ' The form must have been shown with a frmWarehouseTransfer as its owner; otherwise
        ' opening does nothing and shows no message.
        Dim parentForm = TryCast(Me.Owner, frmWarehouseTransfer)
        If parentForm Is Nothing Then Return

        ' The Tag type separates voucher rows from legacy rows.
        If TypeOf dgw.SelectedRows(0).Tag Is Guid Then
            ' إذن صرف جديد (BranchStockTransfer) — يُفتح في وضع المراجعة داخل الشاشة الأم
            parentForm.Show()
            parentForm.BringToFront()
            parentForm.LoadIssueVoucherForReview(DirectCast(dgw.SelectedRows(0).Tag, Guid))
            Me.Close()
        Else
            ' Val turns an empty or non-numeric cell into 0, and the next line then returns
            ' without opening anything.
            Dim transferID As Integer = CInt(Val(dgw.SelectedRows(0).Cells("colTransferID").Value))
            If transferID <= 0 Then Return
            parentForm.Show()
            parentForm.BringToFront()
            parentForm.LoadTransferForReview(transferID)
            Me.Close()
        End If
    End Sub

#Region "Events"

    Private Sub btnSearch_Click(sender As Object, e As EventArgs) Handles btnSearch.Click
        LoadTransfers()
    End Sub

    Private Sub btnReset_Click(sender As Object, e As EventArgs) Handles btnReset.Click
        ResetFilters()
    End Sub

    Private Sub btnOpenTransfer_Click(sender As Object, e As EventArgs) Handles btnOpenTransfer.Click
        OpenSelectedTransfer()
    End Sub

    Private Sub btnCloseForm_Click(sender As Object, e As EventArgs) Handles btnCloseForm.Click
        Me.Close()
    End Sub

    ' ── فتح التحويل بالضغط المزدوج على الصف ────────────────────────────────
    Private Sub dgw_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles dgw.MouseDoubleClick
        ' With an empty grid nothing happens, which avoids the no-selection warning on a stray
        ' double-click.
        If dgw.Rows.Count = 0 Then Return
        OpenSelectedTransfer()
    End Sub

    ' ── تنسيق تاريخ التحويل في العرض ───────────────────────────────────────
    Private Sub dgw_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles dgw.CellFormatting
        ' Only the date column (index 2) is formatted; header cells and null or DBNull values keep
        ' the grid's default display.
        If e.RowIndex < 0 OrElse e.ColumnIndex <> 2 OrElse e.Value Is Nothing OrElse e.Value Is DBNull.Value Then Return

        Dim dt As DateTime
        ' DateTime values are used directly, string values are parsed, and values that fail to
        ' parse keep their default display.
        If TypeOf e.Value Is DateTime Then
            dt = CType(e.Value, DateTime)
        ElseIf Not DateTime.TryParse(e.Value.ToString(), dt) Then
            Return
        End If

        e.Value = FormatDateTimeWithArabicPeriod(dt)
        ' Setting FormattingApplied tells the grid to use this text as it stands.
        e.FormattingApplied = True
    End Sub

#End Region

End Class
