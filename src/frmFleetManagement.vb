''' <summary>
''' Lists delivery orders filtered by date range, status and delivery employee, lets the user move
''' the selected order through delivery statuses, and opens or closes its invoice through a POS
''' form. Every load goes through LoadFleetOrdersData, which asks FleetManagementHelper for the
''' orders, caches them in _currentOrders, then draws the grid, the summary cards and the detail and
''' history panel from that cache. The selected grid row is matched back to a cached order by
''' invoice id, so status actions use the last loaded list and reload afterwards. _isLoadingFilters
''' stops the combo boxes from triggering reloads while they are being bound, and the extra ready
''' card is built once at load, before any summary is drawn.
''' </summary>
Public Class frmFleetManagement

	''' <summary>
	''' Pairs the status code passed to the helper with the text shown in the combo. ToString
	''' returns the text, so the item still shows readably if DisplayMember is not applied.
	''' </summary>
	Private Class FleetStatusFilterOption
		Public Property StatusCode As String = ""
		Public Property DisplayText As String = ""

		Public Overrides Function ToString() As String
			Return DisplayText
		End Function
	End Class

	''' <summary>
	''' Orders from the last successful load. The grid, the summary and the selection lookup all
	''' read this list, so it is replaced before any of them is rendered.
	''' </summary>
	Private _currentOrders As New List(Of FleetManagementHelper.FleetOrderInfo)
	''' <summary>
	''' True while a combo is being rebound, so the SelectedIndexChanged events raised by setting
	''' DataSource and SelectedIndex do not start a database load.
	''' </summary>
	Private _isLoadingFilters As Boolean
	''' <summary>
	''' Built at runtime by EnsureReadyCard rather than by the designer. It stays Nothing until
	''' then, which RenderSummary checks.
	''' </summary>
	Private lblReadyValue As Label

	Private Sub frmFleetManagement_Load(sender As Object, e As EventArgs) Handles MyBase.Load
		' Keeps the designer from running the binding and database code.
		If DesignMode Then Return

		BindStatusFilter()
		BindDeliveryEmployeeFilter()
		ApplyTheme()
		EnsureReadyCard()

		' Setting a picker raises ValueChanged when the value differs, and since _isLoadingFilters
		' is False by now, FilterChanged can load orders here. That is why the combos and the
		' ready card are set up first.
		dtpDateFrom.Value = Date.Today.Date
		dtpDateTo.Value = Date.Today.Date

		' Explicit load for the case where neither date changed and no event fired.
		LoadFleetOrdersData()
	End Sub

	Private Sub ApplyTheme()
		BackColor = Color.WhiteSmoke
		dgwOrders.ColumnHeadersDefaultCellStyle.BackColor = Color.DarkSlateGray
		dgwOrders.ColumnHeadersDefaultCellStyle.ForeColor = Color.White
		dgwHistory.ColumnHeadersDefaultCellStyle.BackColor = Color.DarkSlateGray
		dgwHistory.ColumnHeadersDefaultCellStyle.ForeColor = Color.White
	End Sub

	Private Sub EnsureReadyCard()
		' Makes the method idempotent: a second call would otherwise add a duplicate card.
		If lblReadyValue IsNot Nothing Then Exit Sub

		Dim readyPanel As New Panel() With {
			.BackColor = Color.White,
			.BorderStyle = BorderStyle.FixedSingle,
			.Dock = DockStyle.Fill,
			.Name = "pnlCardReady"
		}

		' Font and padding are copied from the preparing card so the new card matches the
		' designer-built ones.
		lblReadyValue = New Label() With {
			.Dock = DockStyle.Fill,
			.Font = lblPreparingValue.Font,
			.ForeColor = Color.SeaGreen,
			.Padding = lblPreparingValue.Padding,
			.Text = "0",
			.TextAlign = ContentAlignment.MiddleCenter
		}

		Dim readyCaption As New Label() With {
			.Dock = DockStyle.Top,
			.Font = lblPreparingCaption.Font,
			.ForeColor = lblPreparingCaption.ForeColor,
			.Height = lblPreparingCaption.Height,
			.Text = "تم التجهيز – مع المندوب",
			.TextAlign = ContentAlignment.MiddleCenter
		}

		readyPanel.Controls.Add(readyCaption)
		readyPanel.Controls.Add(lblReadyValue)
		' Moves the value label to the back of the z-order, which decides the order in which the
		' two docked labels are laid out.
		lblReadyValue.SendToBack()

		' Widens the summary table to six equal columns of 100/6 ≈ 16.67% each. The out and closed
		' cards shift right to columns 4 and 5, and the ready card takes the freed column 3 in row
		' 0.
		pnlSummary.SuspendLayout()
		pnlSummary.ColumnCount = 6
		pnlSummary.ColumnStyles.Clear()
		For i As Integer = 1 To 6
			pnlSummary.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 16.666666!))
		Next
		pnlSummary.SetColumn(pnlCardClosed, 5)
		pnlSummary.SetColumn(pnlCardOut, 4)
		pnlSummary.Controls.Add(readyPanel, 3, 0)
		pnlSummary.ResumeLayout(True)
	End Sub

	Private Sub BindStatusFilter()
		_isLoadingFilters = True
		' The first entry has an empty code, meaning no status filter. It is selected by default.
		Dim items As New List(Of FleetStatusFilterOption) From {
			New FleetStatusFilterOption() With {.StatusCode = "", .DisplayText = "كل الحالات"},
			New FleetStatusFilterOption() With {.StatusCode = "new", .DisplayText = "جديد"},
			New FleetStatusFilterOption() With {.StatusCode = "preparing", .DisplayText = "قيد التجهيز"},
			New FleetStatusFilterOption() With {.StatusCode = "ready", .DisplayText = "تم التجهيز – مع المندوب"},
			New FleetStatusFilterOption() With {.StatusCode = "out_for_delivery", .DisplayText = "خرج للتوصيل"},
			New FleetStatusFilterOption() With {.StatusCode = "delivered", .DisplayText = "تم التسليم"},
			New FleetStatusFilterOption() With {.StatusCode = "failed", .DisplayText = "تعذر التسليم"}
		}

		' DataSource is cleared first so the new DisplayMember and ValueMember are not applied
		' against the old list.
		cmbStatus.DataSource = Nothing
		cmbStatus.DisplayMember = "DisplayText"
		cmbStatus.ValueMember = "StatusCode"
		cmbStatus.DataSource = items
		cmbStatus.SelectedIndex = 0
		_isLoadingFilters = False
	End Sub

	Private Sub BindDeliveryEmployeeFilter()
		_isLoadingFilters = True
		Dim employees As List(Of FleetManagementHelper.FleetDeliveryEmployeeOption) = FleetManagementHelper.GetDeliveryEmployeeOptions(cs)
		cmbDeliveryEmployee.DataSource = Nothing
		cmbDeliveryEmployee.DisplayMember = "DisplayText"
		cmbDeliveryEmployee.ValueMember = "EmployeeId"
		cmbDeliveryEmployee.DataSource = employees
		' Selects the first option. GetSelectedDeliveryEmployeeOption treats any option whose
		' EmployeeId is zero or less as no employee filter.
		cmbDeliveryEmployee.SelectedIndex = 0
		_isLoadingFilters = False
	End Sub

	Private Function GetSelectedStatusFilter() As String
		Dim selectedOption As FleetStatusFilterOption = TryCast(cmbStatus.SelectedItem, FleetStatusFilterOption)
		' Returns the same empty code as the all-statuses entry, so no selection means no status
		' filter.
		If selectedOption Is Nothing Then Return ""
		Return selectedOption.StatusCode
	End Function

	Private Function GetSelectedDeliveryEmployeeOption() As FleetManagementHelper.FleetDeliveryEmployeeOption
		Dim selectedEmployee As FleetManagementHelper.FleetDeliveryEmployeeOption = TryCast(cmbDeliveryEmployee.SelectedItem, FleetManagementHelper.FleetDeliveryEmployeeOption)
		If selectedEmployee Is Nothing OrElse selectedEmployee.EmployeeId <= 0 Then Return Nothing
		Return selectedEmployee
	End Function

	Private Sub btnRefresh_Click(sender As Object, e As EventArgs) Handles btnRefresh.Click
		LoadFleetOrdersData()
	End Sub

	''' <summary>
	''' Shared by all four filter controls, so any filter change reloads the list unless the combos
	''' are being bound.
	''' </summary>
	Private Sub FilterChanged(sender As Object, e As EventArgs) Handles dtpDateFrom.ValueChanged, dtpDateTo.ValueChanged, cmbStatus.SelectedIndexChanged, cmbDeliveryEmployee.SelectedIndexChanged
		If _isLoadingFilters Then Exit Sub
		LoadFleetOrdersData()
	End Sub

	Private Sub LoadFleetOrdersData()
		Try
			Cursor = Cursors.WaitCursor
			Dim selectedEmployee As FleetManagementHelper.FleetDeliveryEmployeeOption = GetSelectedDeliveryEmployeeOption()
			' CType(Nothing, Integer?) keeps If typed as Integer? so Nothing is passed rather than
			' 0. The link id is sent only when positive: an employee with id 7 and link 0 sends
			' (7, Nothing), and no employee sends (Nothing, Nothing).
			_currentOrders = FleetManagementHelper.LoadFleetOrders(
				cs,
				dtpDateFrom.Value.Date,
				dtpDateTo.Value.Date,
				GetSelectedStatusFilter(),
				If(selectedEmployee Is Nothing, CType(Nothing, Integer?), selectedEmployee.EmployeeId),
				If(selectedEmployee Is Nothing OrElse selectedEmployee.LegacySalesmanLinkId <= 0, CType(Nothing, Integer?), selectedEmployee.LegacySalesmanLinkId))
			' The grid must be filled before the details, because LoadSelectedOrderDetails reads
			' the selected row. If the load throws, _currentOrders keeps the previous list.
			RenderOrdersGrid()
			RenderSummary()
			LoadSelectedOrderDetails()
		Catch ex As Exception
			MessageBox.Show(ex.Message, "خطأ", MessageBoxButtons.OK, MessageBoxIcon.Error)
		Finally
			Cursor = Cursors.Default
		End Try
	End Sub

	Private Sub RenderOrdersGrid()
		' Values are added by position, so their order must match the grid's columns. The first
		' one is read back through colInvoiceId.
		dgwOrders.Rows.Clear()

		For Each info As FleetManagementHelper.FleetOrderInfo In _currentOrders
			dgwOrders.Rows.Add(
				info.InvoiceId,
				info.InvoiceNo,
				info.InvoiceDate.ToString("dd/MM/yyyy HH:mm"),
				info.CustomerName,
				info.ContactNo,
				info.DeliveryEmployeeName,
				info.GrandTotal.ToString("0.00"),
				info.Balance.ToString("0.00"),
				info.DeliveryStatusText,
				info.LastNote,
				info.UpdatedAt.ToString("dd/MM/yyyy HH:mm")
			)
		Next

		If dgwOrders.Rows.Count > 0 Then
			' Selecting row 0 raises SelectionChanged, which loads that order's details. After any
			' reload, the first row is selected rather than the previously selected order.
			dgwOrders.Rows(0).Selected = True
		End If
	End Sub

	Private Sub RenderSummary()
		Dim summary As FleetManagementHelper.FleetSummaryInfo = FleetManagementHelper.BuildFleetSummary(_currentOrders)
		lblTotalValue.Text = summary.TotalCount.ToString()
		lblNewValue.Text = summary.NewCount.ToString()
		lblPreparingValue.Text = summary.PreparingCount.ToString()
		If lblReadyValue IsNot Nothing Then lblReadyValue.Text = summary.ReadyCount.ToString()
		lblOutValue.Text = summary.OutForDeliveryCount.ToString()
		' The closed card combines both end states: 3 delivered and 2 failed shows 5.
		lblClosedValue.Text = (summary.DeliveredCount + summary.FailedCount).ToString()
	End Sub

	Private Function GetSelectedInvoiceId() As Integer
		If dgwOrders.SelectedRows.Count = 0 Then Return 0
		' Val reads the leading number, so an empty or non-numeric cell yields 0, which every
		' caller treats as no selection.
		Return CInt(Val(dgwOrders.SelectedRows(0).Cells("colInvoiceId").Value))
	End Function

	''' <summary>
	''' Looks the id up in the cached list and returns Nothing if the selected invoice is not in it.
	''' </summary>
	Private Function GetSelectedOrder() As FleetManagementHelper.FleetOrderInfo
		Dim invoiceId As Integer = GetSelectedInvoiceId()
		If invoiceId <= 0 Then Return Nothing

		For Each info As FleetManagementHelper.FleetOrderInfo In _currentOrders
			If info IsNot Nothing AndAlso info.InvoiceId = invoiceId Then
				Return info
			End If
		Next

		Return Nothing
	End Function

	Private Sub dgwOrders_SelectionChanged(sender As Object, e As EventArgs) Handles dgwOrders.SelectionChanged
		LoadSelectedOrderDetails()
	End Sub

	Private Sub LoadSelectedOrderDetails()
		Dim info As FleetManagementHelper.FleetOrderInfo = GetSelectedOrder()

		If info Is Nothing Then
			txtCustomer.Clear()
			txtPhone.Clear()
			txtAddress.Clear()
			txtRemarks.Clear()
			' The tracking note is cleared on every selection change, so a note typed for one
			' order is not saved against another.
			txtTrackingNote.Clear()
			dgwHistory.Rows.Clear()
			Exit Sub
		End If

		txtCustomer.Text = info.CustomerName
		txtPhone.Text = info.ContactNo
		txtAddress.Text = info.AddressText
		txtRemarks.Text = info.DeliveryRemarks
		txtTrackingNote.Clear()
		LoadSelectedOrderHistory(info.InvoiceId)
	End Sub

	Private Sub LoadSelectedOrderHistory(invoiceId As Integer)
		dgwHistory.Rows.Clear()
		Dim history As List(Of FleetManagementHelper.FleetStatusLogInfo) = FleetManagementHelper.LoadFleetHistory(cs, invoiceId)

		For Each log As FleetManagementHelper.FleetStatusLogInfo In history
			dgwHistory.Rows.Add(
				log.CreatedAt.ToString("dd/MM/yyyy HH:mm"),
				log.StatusText,
				log.ActorName,
				log.NoteText
			)
		Next
	End Sub

	Private Function GetCurrentActorName() As String
		Dim mainForm As frmMainMenu = GetOpenMainMenu()
		If mainForm Is Nothing Then Return ""
		' The actor name comes from the first open main menu's user label. It is an empty string
		' when no main menu is open.
		Return If(mainForm.lblUser.Text, "").Trim()
	End Function

	Private Function GetCurrentUserType() As String
		Dim mainForm As frmMainMenu = GetOpenMainMenu()
		If mainForm Is Nothing Then Return ""
		Return If(mainForm.lblUserType.Text, "").Trim()
	End Function

	Private Function GetCurrentUserSerial() As String
		Try
			' Reads the default frmPOS instance, and any exception yields an empty string.
			Return frmPOS.lblUser1.Text.Trim
		Catch
			Return ""
		End Try
	End Function

	Private Function GetOpenMainMenu() As frmMainMenu
		For Each frm As Form In Application.OpenForms
			Dim mainForm As frmMainMenu = TryCast(frm, frmMainMenu)
			' Returns the first main menu that is not disposed, or Nothing.
			If mainForm IsNot Nothing AndAlso Not mainForm.IsDisposed Then Return mainForm
		Next
		Return Nothing
	End Function

	Private Sub UpdateSelectedOrderStatus(statusCode As String)
		Dim info As FleetManagementHelper.FleetOrderInfo = GetSelectedOrder()
		If info Is Nothing Then
			MessageBox.Show("الرجاء اختيار طلب أولاً.", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
			Exit Sub
		End If

		Dim noteText As String = txtTrackingNote.Text.Trim()
		' A failed delivery requires a note. The code is normalized through the helper before the
		' comparison.
		If FleetManagementHelper.NormalizeFleetStatus(statusCode) = "failed" AndAlso noteText = "" Then
			MessageBox.Show("يرجى كتابة سبب أو ملاحظة عند تعذر التسليم.", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
			txtTrackingNote.Focus()
			Exit Sub
		End If

		Try
			Cursor = Cursors.WaitCursor
			FleetManagementHelper.UpdateFleetStatus(cs, info.InvoiceId, statusCode, noteText, GetCurrentActorName())
			' Reloading refreshes the grid, the counts and the history, and reselects the first
			' row.
			LoadFleetOrdersData()
		Catch ex As Exception
			MessageBox.Show(ex.Message, "خطأ", MessageBoxButtons.OK, MessageBoxIcon.Error)
		Finally
			Cursor = Cursors.Default
		End Try
	End Sub

	Private Sub btnMarkPreparing_Click(sender As Object, e As EventArgs) Handles btnMarkPreparing.Click
		UpdateSelectedOrderStatus("preparing")
	End Sub

	Private Sub btnMarkOut_Click(sender As Object, e As EventArgs) Handles btnMarkOut.Click
		UpdateSelectedOrderStatus("out_for_delivery")
	End Sub

	Private Sub btnMarkDelivered_Click(sender As Object, e As EventArgs) Handles btnMarkDelivered.Click
		UpdateSelectedOrderStatus("delivered")
	End Sub

	Private Sub btnMarkFailed_Click(sender As Object, e As EventArgs) Handles btnMarkFailed.Click
		UpdateSelectedOrderStatus("failed")
	End Sub

	Private Sub btnOpenInvoice_Click(sender As Object, e As EventArgs) Handles btnOpenInvoice.Click
		Dim invoiceId As Integer = GetSelectedInvoiceId()
		If invoiceId <= 0 Then
			MessageBox.Show("الرجاء اختيار طلب أولاً.", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
			Exit Sub
		End If

		' The policy check runs before any POS form is created, so a refusal leaves nothing open.
		If Not SalesSuspendPolicy.EnsureCanEditSuspendedSale(cs) Then Exit Sub

		Try
			Dim suspendedPOS As New frmPOS
			Dim mainForm As frmMainMenu = GetOpenMainMenu()
			' These flags and the user labels are set before the form is shown and the invoice is
			' loaded.
			suspendedPOS.FinalizeDeliverySuspendedOnSave = True
			suspendedPOS.PromptForSuspendedPaymentChangeOnSave = True
			suspendedPOS.SuspendedSourceForm = Nothing
			If mainForm IsNot Nothing Then
				suspendedPOS.lblUser.Text = mainForm.lblUser.Text
				suspendedPOS.lblUserType.Text = mainForm.lblUserType.Text
			End If
			Try
				suspendedPOS.lblUser1.Text = frmPOS.lblUser1.Text
			Catch
			End Try

			If mainForm IsNot Nothing AndAlso mainForm.DockPanel1 IsNot Nothing Then
				' The form opens as a document tab when the main menu has a dock panel, otherwise
				' as a standalone window.
				DockingHelper.ShowDockContent(suspendedPOS, mainForm.DockPanel1, WeifenLuo.WinFormsUI.Docking.DockState.Document)
			Else
				suspendedPOS.Show()
			End If

			' The invoice is loaded only after the form is shown. If loading fails, the form is
			' closed again.
			If Not suspendedPOS.LoadSuspendedInvoiceForExternalEdit(invoiceId) Then
				MessageBox.Show("تعذر فتح الفاتورة المحددة.", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
				suspendedPOS.Close()
			End If
		Catch ex As Exception
			MessageBox.Show(ex.Message, "خطأ", MessageBoxButtons.OK, MessageBoxIcon.Error)
		End Try
	End Sub

	Private Sub btnFinalizeDirect_Click(sender As Object, e As EventArgs) Handles btnFinalizeDirect.Click
		Dim info As FleetManagementHelper.FleetOrderInfo = GetSelectedOrder()
		If info Is Nothing Then
			MessageBox.Show("الرجاء اختيار طلب أولاً.", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
			Exit Sub
		End If

		' No is the default button, so pressing Enter does not close the invoice.
		Dim confirm As DialogResult = MessageBox.Show(
			"سيتم إقفال الفاتورة نهائياً بنفس بيانات السداد الحالية." & vbCrLf &
			"إذا كنت تريد تعديل السداد افتح الفاتورة أولاً.",
			"تأكيد",
			MessageBoxButtons.YesNo,
			MessageBoxIcon.Question,
			MessageBoxDefaultButton.Button2,
			MessageBoxOptions.RightAlign Or MessageBoxOptions.RtlReading)
		If confirm <> DialogResult.Yes Then Exit Sub

		Try
			Cursor = Cursors.WaitCursor
			' The POS form is never shown here; Using disposes it after the direct finalization.
			Using suspendedPOS As New frmPOS
				Dim finalized As Boolean = suspendedPOS.FinalizeSuspendedInvoiceDirectly(
					info.InvoiceId,
					Nothing,
					GetCurrentActorName(),
					GetCurrentUserType(),
					GetCurrentUserSerial(),
					Nothing,
					0,
					0,
					"",
					"",
					False,
					False)

				' Delivered is logged only when finalization succeeds, using a fixed note when the
				' user typed none.
				If finalized Then
					FleetManagementHelper.UpdateFleetStatus(
						cs,
						info.InvoiceId,
						"delivered",
						If(txtTrackingNote.Text.Trim() = "", "تم الإقفال المباشر من شاشة الفليت", txtTrackingNote.Text.Trim()),
						GetCurrentActorName())
					LoadFleetOrdersData()
				End If
			End Using
		Catch ex As Exception
			MessageBox.Show(ex.Message, "خطأ", MessageBoxButtons.OK, MessageBoxIcon.Error)
		Finally
			Cursor = Cursors.Default
		End Try
	End Sub

	Private Sub lblSubtitle_Click(sender As Object, e As EventArgs) Handles lblSubtitle.Click

	End Sub
End Class
