' Adds delivery-status support to the suspended sales invoices form: a read-only status column in
' the invoice grid, a status filter combo box centred between the search button and the
' auto-search checkbox, and a delivery log group with its own grid beside the items group.
' EnsureDeliveryStatusUi builds these controls, checking for each one before creating it.
' FleetSchemaReady runs the fleet schema check once and caches the result, and that result gates
' both order promotion and log loading. ApplyDeliveryStatusCell formats one invoice row's status,
' LoadSelectedInvoiceDeliveryLog fills the log for the current invoice, and small option classes
' supply display text through ToString.
Imports System.Data.SqlClient

Partial Public Class frmSuspendedSalesInvoices
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    ''' <summary>
    ''' Each of the three blocks first checks that its control does not exist yet, so repeated calls
    ''' add no duplicate column, combo box, group or handlers. The new controls copy fonts from
    ''' cmbPaymentMethodFilter, grpItems and dgwItems, so those controls must already exist when
    ''' this runs.
    ''' </summary>
    Private Sub EnsureDeliveryStatusUi()
        If dgwInvoices IsNot Nothing AndAlso
           Not dgwInvoices.Columns.Contains(InvoiceDeliveryStatusColumnName) Then
            Dim columnDeliveryStatus As New DataGridViewTextBoxColumn() With {
                .Name = InvoiceDeliveryStatusColumnName,
                .HeaderText = "حالة التوصيل",
                .Width = 125,
                .ReadOnly = True,
                .SortMode = DataGridViewColumnSortMode.Automatic
            }
            dgwInvoices.Columns.Add(columnDeliveryStatus)
            dgwInvoices.ShowCellToolTips = True

            ' Puts the status column right after the salesman column in display order. Math.Min
            ' keeps the index valid: with 10 columns and the salesman column at DisplayIndex 9,
            ' the result is Min(9, 10) = 9.
            If dgwInvoices.Columns.Contains("colSalesmanName") Then
                columnDeliveryStatus.DisplayIndex =
                    Math.Min(dgwInvoices.Columns.Count - 1,
                             dgwInvoices.Columns("colSalesmanName").DisplayIndex + 1)
            End If
        End If

        If cmbDeliveryStatusFilter Is Nothing Then
            ' Location and Size are only starting values; PlaceDeliveryStatusFilter later
            ' recomputes Left, Top and Width from the search controls.
            cmbDeliveryStatusFilter = New ComboBox() With {
                .Name = "cmbDeliveryStatusFilter",
                .DropDownStyle = ComboBoxStyle.DropDownList,
                .Font = cmbPaymentMethodFilter.Font,
                .RightToLeft = RightToLeft.Yes,
                .Anchor = AnchorStyles.Top Or AnchorStyles.Right,
                .Location = New Point(153, 20),
                .Size = New Size(135, 24)
            }
            ' The first option has a Nothing code and means "no filter".
            ' GetSelectedDeliveryStatusFilter returns Nothing for it, and
            ' ResetDeliveryStatusFilter returns to it by selecting index 0.
            Dim statusOptions As New List(Of DeliveryStatusFilterOption) From {
                New DeliveryStatusFilterOption() With {.Code = Nothing, .Text = "كل حالات التوصيل"},
                New DeliveryStatusFilterOption() With {.Code = "new", .Text = FleetManagementHelper.GetFleetStatusText("new")},
                New DeliveryStatusFilterOption() With {.Code = "preparing", .Text = FleetManagementHelper.GetFleetStatusText("preparing")},
                New DeliveryStatusFilterOption() With {.Code = "ready", .Text = FleetManagementHelper.GetFleetStatusText("ready")},
                New DeliveryStatusFilterOption() With {.Code = "out_for_delivery", .Text = FleetManagementHelper.GetFleetStatusText("out_for_delivery")},
                New DeliveryStatusFilterOption() With {.Code = "delivered", .Text = FleetManagementHelper.GetFleetStatusText("delivered")},
                New DeliveryStatusFilterOption() With {.Code = "failed", .Text = FleetManagementHelper.GetFleetStatusText("failed")}
            }
            ' DisplayMember is set before DataSource so the list shows Text as soon as it binds.
            ' The SelectedIndexChanged handler is attached only after binding, so selection
            ' changes raised while binding do not start a search.
            cmbDeliveryStatusFilter.DisplayMember = "Text"
            cmbDeliveryStatusFilter.DataSource = statusOptions
            pnlFilters.Controls.Add(cmbDeliveryStatusFilter)
            cmbDeliveryStatusFilter.BringToFront()
            AddHandler cmbDeliveryStatusFilter.SelectedIndexChanged, AddressOf DeliveryStatusFilterChanged
            ' The combo box is repositioned on panel resize, Load and Shown because the search
            ' button and checkbox it is centred between can move whenever layout runs.
            AddHandler pnlFilters.Resize, Sub() PlaceDeliveryStatusFilter()
            AddHandler Me.Shown, Sub() PlaceDeliveryStatusFilter()
            AddHandler Me.Load, Sub() PlaceDeliveryStatusFilter()
        End If

        ' The log group docks Left inside splitMain.Panel2 with a fixed width of 560.
        If grpDeliveryLog Is Nothing Then
            grpDeliveryLog = New GroupBox() With {
                .Name = "grpDeliveryLog",
                .Text = "سجل متابعة الأوردر (حركات المندوب)",
                .Dock = DockStyle.Left,
                .Width = 560,
                .Font = grpItems.Font,
                .ForeColor = grpItems.ForeColor,
                .Padding = New Padding(10, 8, 10, 10),
                .RightToLeft = RightToLeft.Yes
            }

            dgwDeliveryLog = New DataGridView() With {
                .Name = "dgwDeliveryLog",
                .Dock = DockStyle.Fill,
                .ReadOnly = True,
                .AllowUserToAddRows = False,
                .AllowUserToDeleteRows = False,
                .AllowUserToResizeRows = False,
                .RowHeadersVisible = False,
                .MultiSelect = False,
                .SelectionMode = DataGridViewSelectionMode.FullRowSelect,
                .BackgroundColor = Color.White,
                .BorderStyle = BorderStyle.Fixed3D,
                .EnableHeadersVisualStyles = False,
                .ColumnHeadersHeight = 30,
                .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing,
                .RightToLeft = RightToLeft.Yes,
                .ShowCellToolTips = True,
                .Font = dgwItems.Font
            }
            dgwDeliveryLog.RowTemplate.Height = 26
            dgwDeliveryLog.ColumnHeadersDefaultCellStyle.BackColor = Color.DarkSlateGray
            dgwDeliveryLog.ColumnHeadersDefaultCellStyle.ForeColor = Color.White
            dgwDeliveryLog.ColumnHeadersDefaultCellStyle.SelectionBackColor = Color.DarkSlateGray
            dgwDeliveryLog.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            dgwDeliveryLog.DefaultCellStyle.ForeColor = Color.Black
            dgwDeliveryLog.DefaultCellStyle.SelectionBackColor = Color.SteelBlue
            dgwDeliveryLog.DefaultCellStyle.SelectionForeColor = Color.White

            dgwDeliveryLog.Columns.Add(New DataGridViewTextBoxColumn() With {.Name = "colLogDate", .HeaderText = "التاريخ", .Width = 120})
            dgwDeliveryLog.Columns.Add(New DataGridViewTextBoxColumn() With {.Name = "colLogStatus", .HeaderText = "الحالة", .Width = 95})
            dgwDeliveryLog.Columns.Add(New DataGridViewTextBoxColumn() With {.Name = "colLogActor", .HeaderText = "بواسطة", .Width = 95})
            dgwDeliveryLog.Columns.Add(New DataGridViewTextBoxColumn() With {.Name = "colLogNote", .HeaderText = "ملاحظات", .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill})
            ' Sorting is turned off so log entries stay in the order LoadFleetHistory returns
            ' them.
            For Each column As DataGridViewColumn In dgwDeliveryLog.Columns
                column.SortMode = DataGridViewColumnSortMode.NotSortable
            Next

            AddHandler dgwDeliveryLog.CellDoubleClick, AddressOf DeliveryLog_CellDoubleClick
            grpDeliveryLog.Controls.Add(dgwDeliveryLog)
            splitMain.Panel2.Controls.Add(grpDeliveryLog)
            ' WinForms docks controls from the back of the z-order forward. Bringing grpItems to
            ' the front lets the log group claim its left strip first.
            grpItems.BringToFront()
        End If
    End Sub

    ''' <summary>
    ''' Centres the filter combo box in the horizontal gap between btnSearch and chkAutoSearch and
    ''' centres it vertically on the button. It does nothing until all three controls exist.
    ''' </summary>
    Private Sub PlaceDeliveryStatusFilter()
        If cmbDeliveryStatusFilter Is Nothing OrElse
           btnSearch Is Nothing OrElse
           chkAutoSearch Is Nothing Then
            Exit Sub
        End If

        Dim gap As Integer = 8
        ' These defaults apply when the two controls overlap horizontally; the branches below
        ' replace them whenever there is a clear gap on either side.
        Dim areaRight As Integer = Math.Min(btnSearch.Right, chkAutoSearch.Right) + gap
        Dim areaLeft As Integer = Math.Max(btnSearch.Left, chkAutoSearch.Left) - gap

        ' areaRight becomes the left boundary of the gap and areaLeft its right boundary. Example:
        ' button 300–380 and checkbox 500–600 give areaRight 388 and areaLeft 492, a 104-pixel
        ' gap.
        If chkAutoSearch.Left > btnSearch.Right Then
            areaRight = btnSearch.Right + gap
            areaLeft = chkAutoSearch.Left - gap
        ElseIf btnSearch.Left > chkAutoSearch.Right Then
            areaRight = chkAutoSearch.Right + gap
            areaLeft = btnSearch.Left - gap
        End If

        ' The width is the gap width capped at 170 pixels scaled by DPI (255 at 144 DPI), but
        ' never below 110. With the 104-pixel gap above, the width is 110 and the combo box
        ' overruns the gap.
        Dim comboWidth As Integer = Math.Max(110, Math.Min(areaLeft - areaRight,
                                     CInt(170 * DeviceDpi / 96.0R)))
        cmbDeliveryStatusFilter.Width = comboWidth
        ' Centring uses integer division, and the offset is clamped at 0 so an over-wide combo box
        ' starts at the gap's left boundary: (104 − 110) \ 2 = −3 becomes 0, so Left = 388.
        cmbDeliveryStatusFilter.Left = areaRight + Math.Max(0, (areaLeft - areaRight - comboWidth) \ 2)
        cmbDeliveryStatusFilter.Top = btnSearch.Top + (btnSearch.Height - cmbDeliveryStatusFilter.Height) \ 2
        cmbDeliveryStatusFilter.BringToFront()
    End Sub

    ''' <summary>
    ''' Calls the helper only after a successful schema check, and discards any exception so the
    ''' form keeps working.
    ''' </summary>
    Private Sub PromoteAssignedOrdersQuietly()
        If Not FleetSchemaReady() Then Exit Sub

        Try
            FleetManagementHelper.PromoteAssignedFleetOrders(cs)
        Catch
        End Try
    End Sub

    Private Sub DeliveryStatusFilterChanged(sender As Object, e As EventArgs)
        TriggerAutoSearch()
    End Sub

    ''' <summary>
    ''' Returns Nothing when the combo box has not been created, when nothing is selected, or when
    ''' the "all statuses" option is selected.
    ''' </summary>
    Private Function GetSelectedDeliveryStatusFilter() As String
        If cmbDeliveryStatusFilter Is Nothing Then Return Nothing
        Dim selectedOption = TryCast(cmbDeliveryStatusFilter.SelectedItem, DeliveryStatusFilterOption)
        Return If(selectedOption Is Nothing, Nothing, selectedOption.Code)
    End Function

    Private Sub ResetDeliveryStatusFilter()
        ' The Items.Count check is needed because setting SelectedIndex to 0 on an empty list
        ' throws.
        If cmbDeliveryStatusFilter IsNot Nothing AndAlso cmbDeliveryStatusFilter.Items.Count > 0 Then
            cmbDeliveryStatusFilter.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' The checked flag is set before the attempt, so a failed check is cached as False and is not
    ''' retried while the form is open.
    ''' </summary>
    Private Function FleetSchemaReady() As Boolean
        If Not _fleetSchemaChecked Then
            _fleetSchemaChecked = True
            Try
                FleetManagementHelper.EnsureFleetSchema(cs)
                _fleetSchemaReady = True
            Catch
                _fleetSchemaReady = False
            End Try
        End If
        Return _fleetSchemaReady
    End Function

    ''' <summary>
    ''' Builds a T-SQL fragment that uses ft.DeliveryStatus when it is not null. Otherwise it yields
    ''' 'new' when the payment expression equals 2, and NULL for any other value. The caller's query
    ''' must alias the fleet table as ft. paymentMethodExpr is inserted verbatim as SQL text; for
    ''' example, "i.PaymentMethod" produces ISNULL(ft.DeliveryStatus, CASE WHEN i.PaymentMethod=2
    ''' THEN N'new' END).
    ''' </summary>
    Private Function GetFleetStatusSqlExpression(paymentMethodExpr As String) As String
        Return "ISNULL(ft.DeliveryStatus, " +
               "CASE WHEN " & paymentMethodExpr & "=" & "2" &
               " THEN N'new' END)"
    End Function

    ''' <summary>
    ''' A blank code shows a gray dash. Any other code is normalized, shown as its display text and
    ''' coloured by status; "new" and unlisted codes get DimGray. The tooltip shows the trimmed last
    ''' note if there is one, otherwise the status text.
    ''' </summary>
    Private Sub ApplyDeliveryStatusCell(row As DataGridViewRow, statusCode As String, lastNote As String)
        If row Is Nothing OrElse Not dgwInvoices.Columns.Contains(InvoiceDeliveryStatusColumnName) Then Exit Sub

        Dim statusCell = row.Cells(InvoiceDeliveryStatusColumnName)
        If String.IsNullOrWhiteSpace(statusCode) Then
            statusCell.Value = "—"
            statusCell.Style.ForeColor = Color.Gray
            statusCell.ToolTipText = "مش طلب توصيل"
            Exit Sub
        End If

        Dim normalizedStatus = FleetManagementHelper.NormalizeFleetStatus(statusCode)
        statusCell.Value = FleetManagementHelper.GetFleetStatusText(normalizedStatus)
        Select Case normalizedStatus
            Case "preparing"
                statusCell.Style.ForeColor = Color.DarkOrange
            Case "ready"
                statusCell.Style.ForeColor = Color.SeaGreen
            Case "out_for_delivery"
                statusCell.Style.ForeColor = Color.RoyalBlue
            Case "delivered"
                statusCell.Style.ForeColor = Color.Green
            Case "failed"
                statusCell.Style.ForeColor = Color.Firebrick
            Case Else
                statusCell.Style.ForeColor = Color.DimGray
        End Select
        statusCell.ToolTipText = If(String.IsNullOrWhiteSpace(lastNote), statusCell.Value.ToString(), lastNote.Trim())
    End Sub

    ''' <summary>
    ''' While _loadingInvoices is set, the log is skipped unless force is True. The grid and title
    ''' are reset before the id check, so an invoice with no usable id leaves the log empty.
    ''' </summary>
    Private Sub LoadSelectedInvoiceDeliveryLog(Optional force As Boolean = False)
        If dgwDeliveryLog Is Nothing OrElse (_loadingInvoices AndAlso Not force) Then Exit Sub
        dgwDeliveryLog.Rows.Clear()

        Dim invoiceId As Integer = GetSelectedInvoiceId()

        Dim invoiceNoText As String = ""
        If dgwInvoices.CurrentRow IsNot Nothing AndAlso dgwInvoices.Columns.Contains("colInvoiceNo") Then
            invoiceNoText = Convert.ToString(dgwInvoices.CurrentRow.Cells("colInvoiceNo").Value).Trim()
        End If
        grpDeliveryLog.Text = "سجل متابعة الأوردر (حركات المندوب)" &
                              If(invoiceNoText = "", "", " — " & invoiceNoText)

        ' History is not loaded for ids of zero or less, or when the schema check failed. In that
        ' case the title shows only the invoice number.
        If invoiceId <= 0 OrElse Not FleetSchemaReady() Then Exit Sub

        Try
            For Each entry As FleetManagementHelper.FleetStatusLogInfo In FleetManagementHelper.LoadFleetHistory(cs, invoiceId)
                ' Cells show a short day/month time; the date tooltip holds the full timestamp,
                ' which DeliveryLog_CellDoubleClick reuses as the dialog title.
                Dim rowIndex As Integer = dgwDeliveryLog.Rows.Add(entry.CreatedAt.ToString("dd/MM HH:mm"),
                                                                  entry.StatusText,
                                                                  entry.ActorName,
                                                                  entry.NoteText)
                dgwDeliveryLog.Rows(rowIndex).Cells("colLogNote").ToolTipText = entry.NoteText
                dgwDeliveryLog.Rows(rowIndex).Cells("colLogDate").ToolTipText = entry.CreatedAt.ToString("dd/MM/yyyy HH:mm:ss")
            Next
            If dgwDeliveryLog.Rows.Count = 0 Then grpDeliveryLog.Text &= " — مفيش حركات"
        Catch ex As Exception
            ' A load error is shown in the group title instead of a dialog, and any rows added
            ' before the failure stay in the grid.
            grpDeliveryLog.Text &= " — تعذر التحميل: " & ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Ignores header clicks (RowIndex −1) and rows without a note. Otherwise it shows the note in
    ''' a right-to-left message box titled with the full timestamp and the status.
    ''' </summary>
    Private Sub DeliveryLog_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs)
        If e.RowIndex < 0 Then Exit Sub
        Dim row As DataGridViewRow = dgwDeliveryLog.Rows(e.RowIndex)
        Dim noteText As String = Convert.ToString(row.Cells("colLogNote").Value)
        If String.IsNullOrWhiteSpace(noteText) Then Exit Sub
        MessageBox.Show(noteText, Convert.ToString(row.Cells("colLogDate").ToolTipText) & " — " &
                        Convert.ToString(row.Cells("colLogStatus").Value),
                        MessageBoxButtons.OK, MessageBoxIcon.Information,
                        MessageBoxDefaultButton.Button1,
                        MessageBoxOptions.RightAlign Or MessageBoxOptions.RtlReading)
    End Sub

    ''' <summary>
    ''' Code is nullable, and ToString returns Text so a combo box bound without DisplayMember still
    ''' shows the label.
    ''' </summary>
    Private Class PaymentMethodOption

        Public Property Text As String = ""

        Public Property Code As Integer?

        Public Overrides Function ToString() As String
            Return Text
        End Function
    End Class

    ''' <summary>
    ''' Both ids are nullable, so an option can carry neither id; ToString returns Text.
    ''' </summary>
    Private Class DeliveryEmployeeFilterOption
        Public Property LinkId As Integer?

        Public Property EmployeeId As Integer?

        Public Property Text As String = ""

        Public Overrides Function ToString() As String
            Return Text
        End Function
    End Class

    Private Class InvoiceLookupOption
        Public Property Code As String = ""

        Public Property Name As String = ""

        Public Property Id As Integer

        Public Property EmployeeId As Integer

        ''' <summary>
        ''' Joins trimmed code and name as "code - name", or returns whichever one is non-empty.
        ''' Code " A1 " with an empty Name gives "A1".
        ''' </summary>
        Public ReadOnly Property DisplayText As String
            Get
                Dim cleanCode = Code.Trim()
                Dim cleanName = Name.Trim()
                If cleanCode <> "" AndAlso cleanName <> "" Then
                    Return $"{cleanCode} - {cleanName}"
                End If
                If cleanName <> "" Then Return cleanName
                Return cleanCode
            End Get
        End Property

        ''' <summary>
        ''' Case-insensitive substring match against the display text, code or name. A Nothing or
        ''' blank search matches every option.
        ''' </summary>
        Public Function MatchesSearch(searchText As String) As Boolean
            Dim cleanSearch = If(searchText, "").Trim().ToLowerInvariant()
            If cleanSearch = "" Then Return True

            Return DisplayText.ToLowerInvariant().Contains(cleanSearch) _
                   OrElse Code.ToLowerInvariant().Contains(cleanSearch) _
                   OrElse Name.ToLowerInvariant().Contains(cleanSearch)
        End Function

        Public Overrides Function ToString() As String
            Return DisplayText
        End Function
    End Class

    ''' <summary>
    ''' A Nothing Code means no delivery-status filter; Text is the label shown in the combo box.
    ''' </summary>
    Private Class DeliveryStatusFilterOption

        Public Property Code As String

        Public Property Text As String = ""

        Public Overrides Function ToString() As String
            Return Text
        End Function
    End Class

End Class
