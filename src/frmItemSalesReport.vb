' Builds and runs a per-product sales report window with filters, a result grid, totals,
' shortage-list actions, a per-product detail dialog and printing. LoadReport turns the filter
' controls into one SQL batch that returns raw totals per product in the smallest unit. Each total
' is stored in an ItemRow attached to its grid row through Tag. FillGrid writes the fixed text
' cells, and RefreshUnitColumns turns the raw totals into figures for the chosen unit, so changing
' the unit never queries the database again. The _last* fields hold the period and warehouse of
' the last successful run; ShowDetails and the printed header read them. Printing copies the
' grid's displayed text first, then PrintDocument draws it page by page, using counters that
' BeginPrint resets.
Imports System.Data.SqlClient
Imports System.Drawing.Printing

Public Class frmItemSalesReport
    ' ===== قيم ثابتة للـ ComboBoxes — تعديل واحد هنا لو اتغيرت =====
    Private Const AllText As String = "الكل"
    ''' <summary>
    ''' Item 1 of the platform combo: choosing it keeps only invoices that have any non-empty
    ''' app-order source, with no single platform picked.
    ''' </summary>
    Private Const AppOrdersText As String = "كل التطبيقات"
    Private Const TypeNormal As String = "عادي"
    Private Const TypeService As String = "صنف خدمة"
    Private Const TypeScheduled As String = "صنف جدول"
    Private Const TypeCold As String = "صنف ثلاجة"
    Private Const TypeShort As String = "صنف نواقص"
    ' فئة الصنف: من جدول Category ولو مش موجودة من التصنيف الفرعي
    Private Const CategorySql As String = "LTRIM(RTRIM(ISNULL(cat.CategoryName, ISNULL(sc.Category, N''))))"
    ''' <summary>
    ''' SQL list of the category names that count as drugs. The drug and non-drug checkboxes test
    ''' CategorySql against it with IN and NOT IN.
    ''' </summary>
    Private Const DrugCategoriesSql As String = "(N'دواء', N'أدوية', N'ادوية', N'دوائي')"

    ''' <summary>
    ''' Product id captured when the row context menu opens, so the edit item acts on the row that
    ''' was right-clicked even if the current row changes afterwards. It is 0 when no item was under
    ''' the menu.
    ''' </summary>
    Private _menuProductId As Integer = 0
    ' الصنف اللي جنبه زر الماوس اليمين
    Private _lastPeriodCaption As String = ""
    ''' <summary>
    ''' Date range of the last successful run. ShowDetails and the printed header use these, not the
    ''' live pickers, so their figures match the rows already in the grid.
    ''' </summary>
    Private _lastFrom, _lastTo As DateTime
    ''' <summary>
    ''' Pending-invoice flag of the last run. ShowDetails reuses it so the detail lines include or
    ''' leave out pending invoices exactly as the grid totals did.
    ''' </summary>
    Private _lastPending As Boolean
    ''' <summary>
    ''' Warehouse filter of the last run; Nothing means all warehouses. ShowDetails checks the
    ''' warehouse lock again for this id before querying.
    ''' </summary>
    Private _lastWarehouseId As Integer?
    ''' <summary>
    ''' One bold font created once and shared by every loss row in ApplyRowColor, so no new Font is
    ''' made for each row on every refresh.
    ''' </summary>
    Private ReadOnly _lossFont As Font = New Font("Tahoma", 9.5F, FontStyle.Bold)

    ''' <summary>
    ''' Builds every control in code, lays them out, fills the fixed combo lists and wires the
    ''' events. The data-backed lists wait for the Load event.
    ''' </summary>
    Public Sub New()

        cmbWarehouse = New ComboBox With {.Width = 190, .DropDownStyle = ComboBoxStyle.DropDownList}
        dtpFrom = New DateTimePicker With {.Width = 165, .Format = DateTimePickerFormat.Custom, .CustomFormat = "dd/MM/yyyy HH:mm"}
        dtpTo = New DateTimePicker With {.Width = 165, .Format = DateTimePickerFormat.Custom, .CustomFormat = "dd/MM/yyyy HH:mm"}
        cmbUnit = New ComboBox With {.Width = 110, .DropDownStyle = ComboBoxStyle.DropDownList}
        txtSearch = New TextBox With {.Width = 190}
        chkEmployee = New CheckBox With {.Text = "الموظف", .AutoSize = True}
        cmbEmployee = New ComboBox With {.Width = 170, .DropDownStyle = ComboBoxStyle.DropDownList, .Enabled = False}
        txtCustomer = New TextBox With {.Width = 190}
        cmbProductType = New ComboBox With {.Width = 130, .DropDownStyle = ComboBoxStyle.DropDownList}
        cmbCategory = New ComboBox With {.Width = 150, .DropDownStyle = ComboBoxStyle.DropDownList}
        cmbCompany = New ComboBox With {.Width = 190}
        cmbPlatform = New ComboBox With {.Width = 110, .DropDownStyle = ComboBoxStyle.DropDownList}
        cmbSalesman = New ComboBox With {.Width = 170, .DropDownStyle = ComboBoxStyle.DropDownList}
        chkPending = New CheckBox With {.Text = "فواتير معلقة", .AutoSize = True}
        chkSoldWithoutStock = New CheckBox With {.Text = "مباعة بدون رصيد", .AutoSize = True}
        chkAverageCost = New CheckBox With {.Text = "متوسط التكلفة", .AutoSize = True}
        chkShortage = New CheckBox With {.Text = "نواقص", .AutoSize = True}
        chkDrugs = New CheckBox With {.Text = "أدوية", .AutoSize = True}
        chkNonDrugs = New CheckBox With {.Text = "غير أدوية", .AutoSize = True}
        chkServices = New CheckBox With {.Text = "خدمة", .AutoSize = True}
        chkAfterDiscount = New CheckBox With {.Text = "إجمالي سعر البيع بعد الخصم", .AutoSize = True, .Checked = True}
        btnSearch = New Button With {.Text = "بحث", .Width = 110, .Height = 32, .BackColor = Color.Gold, .FlatStyle = FlatStyle.Flat}
        ' The grid is read-only and allows multi-row selection. Copying leaves out header text, so
        ' CopySelection pastes bare values.
        grid = New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .AllowUserToDeleteRows = False, .AllowUserToResizeRows = False, .RowHeadersVisible = False, .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .MultiSelect = True, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None, .BackgroundColor = Color.White, .ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableWithoutHeaderText}
        txtCount = New TextBox With {.Width = 90, .ReadOnly = True, .TextAlign = HorizontalAlignment.Center}
        txtTotalSales = New TextBox With {.Width = 130, .ReadOnly = True, .TextAlign = HorizontalAlignment.Center}
        txtTotalCost = New TextBox With {.Width = 130, .ReadOnly = True, .TextAlign = HorizontalAlignment.Center}
        txtTotalProfit = New TextBox With {.Width = 100, .ReadOnly = True, .TextAlign = HorizontalAlignment.Center}
        btnToShortage = New Button With {.Text = "إلى كشكول النواقص", .Width = 150, .Height = 32}
        btnPrint = New Button With {.Text = "طباعة", .Width = 100, .Height = 32}
        btnExcel = New Button With {.Text = "تصدير Excel", .Width = 110, .Height = 32}
        btnClose = New Button With {.Text = "إغلاق", .Width = 100, .Height = 32}
        rowMenu = New ContextMenuStrip With {.RightToLeft = RightToLeft.Yes}
        Text = "مبيعات أصناف"
        Size = New Size(1350, 760)
        MinimumSize = New Size(1000, 560)
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        Font = New Font("Tahoma", 9.5F)
        ' KeyPreview lets the form see key presses before the focused control does, for example
        ' F2, F3 and F9 while the grid has focus.
        KeyPreview = True
        BackColor = Color.White

        Dim lblTitle As New Label With {.Text = "مبيعات أصناف", .Dock = DockStyle.Top, .Height = 44, .TextAlign = ContentAlignment.MiddleCenter, .Font = New Font("Tahoma", 15, FontStyle.Bold), .BackColor = Color.FromArgb(40, 70, 70), .ForeColor = Color.White}
        Dim filters As New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink, .Padding = New Padding(8, 6, 8, 4), .WrapContents = True, .BackColor = Color.FromArgb(245, 247, 250)}
        AddField(filters, "المخزن", cmbWarehouse)
        AddField(filters, "من", dtpFrom)
        AddField(filters, "إلى", dtpTo)
        AddField(filters, "الوحدة", cmbUnit)
        ' A flow break after the unit combo starts a new line, giving three rows: period and unit,
        ' then the text and combo filters, then the checkboxes and search button.
        filters.SetFlowBreak(cmbUnit, True)
        AddField(filters, "الكود أو الإسم", txtSearch)
        filters.Controls.Add(chkEmployee)
        filters.Controls.Add(cmbEmployee)
        AddField(filters, "العميل", txtCustomer)
        AddField(filters, "نوع الصنف", cmbProductType)
        AddField(filters, "الفئة", cmbCategory)
        AddField(filters, "الشركة المنتجة", cmbCompany)
        AddField(filters, "المنصة", cmbPlatform)
        AddField(filters, "المندوب", cmbSalesman)
        filters.SetFlowBreak(cmbSalesman, True)
        ' صف الخيارات (checkboxes)
        For Each chk In New CheckBox() {chkPending, chkSoldWithoutStock, chkAverageCost, chkShortage, chkDrugs, chkNonDrugs, chkServices, chkAfterDiscount}
            ' The checkboxes get a larger top margin so they line up vertically with the label and
            ' editor pairs that AddField produces.
            chk.Margin = New Padding(6, 8, 6, 4)
            filters.Controls.Add(chk)
        Next
        btnSearch.Margin = New Padding(16, 2, 4, 2)
        filters.Controls.Add(btnSearch)

        ' ===== حقول الإجماليات في آخر الشاشة =====
        Dim totalsPanel As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 42, .Padding = New Padding(8, 6, 8, 0), .BackColor = Color.FromArgb(245, 247, 250)}
        AddField(totalsPanel, "عدد الأصناف", txtCount)
        AddField(totalsPanel, "سعر البيع", txtTotalSales)
        AddField(totalsPanel, "التكلفة", txtTotalCost)
        AddField(totalsPanel, "الربحية %", txtTotalProfit)

        Dim bottom As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 46, .Padding = New Padding(8, 6, 8, 0)}
        bottom.Controls.AddRange(New Control() {btnToShortage, btnPrint, btnExcel, btnClose})

        ' Order matters for docking: the grid is added first, so it is docked last and fills
        ' whatever space the top and bottom panels leave.
        Controls.Add(grid)
        Controls.Add(totalsPanel)
        Controls.Add(bottom)
        Controls.Add(filters)
        Controls.Add(lblTitle)

        ' Columns must exist before BuildRowMenu and the fill helpers run, because they look up
        ' cells by column name.
        BuildColumns()
        BuildRowMenu()

        ' The unit combo index maps to a unit level through SelectedUnitLevel: index 0 is level 1,
        ' index 1 is level 2, index 2 is level 3.
        cmbUnit.Items.AddRange(New Object() {"كبرى", "متوسطة", "صغرى"})
        cmbUnit.SelectedIndex = 0
        cmbProductType.Items.AddRange(New Object() {AllText, TypeNormal, TypeService, TypeScheduled, TypeCold, TypeShort})
        cmbProductType.SelectedIndex = 0
        cmbPlatform.Items.AddRange(New Object() {AllText, AppOrdersText, "انستا", "طلبات", "فيزيتا", "شفاء", "واتس اب", "أمازون", "نون", "جوميا", "برادفاست"})
        cmbPlatform.SelectedIndex = 0
        ' The period defaults to midnight on the first day of the current month up to the current
        ' moment.
        dtpFrom.Value = New DateTime(Date.Today.Year, Date.Today.Month, 1)
        dtpTo.Value = Date.Now
        ' AcceptButton lets Enter in any filter box run the search.
        AcceptButton = btnSearch
        ' The search button is the only way to run the first query. The combo handlers below
        ' re-run the report only when the grid already has rows.
        AddHandler btnSearch.Click, Sub() LoadReport()
        AddHandler btnClose.Click, Sub() Close()
        ' Exporting an empty grid is skipped. Otherwise the grid is passed as shown, with its
        ' current unit and formatting.
        AddHandler btnExcel.Click, Sub() If grid.Rows.Count > 0 Then ModFunc.ExportExcel(grid)
        AddHandler btnPrint.Click, Sub() PrintReport()
        ' The toolbar button acts on every selected row, not just the current one.
        AddHandler btnToShortage.Click, Sub() AddRowsToShortage(GetSelectedRows())
        ' The employee combo is usable only while its checkbox is ticked. LoadReport also checks
        ' the checkbox before reading the combo.
        AddHandler chkEmployee.CheckedChanged, Sub() cmbEmployee.Enabled = chkEmployee.Checked
        ' A unit change only recomputes figures from the stored raw totals; it does not re-query.
        AddHandler cmbUnit.SelectedIndexChanged, Sub() RefreshUnitColumns()
        ' تحديث فوري لما يتغير نوع الصنف أو المنصة
        AddHandler cmbProductType.SelectedIndexChanged, Sub()
                                                            ' Guarded by the row count, so setting the initial
                                                            ' SelectedIndex values in the constructor and in
                                                            ' LoadCategories and LoadSalesmen does not fire a
                                                            ' query before the first search.
                                                            If grid.Rows.Count > 0 Then LoadReport()
                                                        End Sub
        ' Category changes re-query for the same reason as the product-type combo: the category is
        ' part of the SQL WHERE clause, not a client-side filter.
        AddHandler cmbCategory.SelectedIndexChanged, Sub()
                                                         If grid.Rows.Count > 0 Then LoadReport()
                                                     End Sub
        AddHandler cmbPlatform.SelectedIndexChanged, Sub()
                                                         If grid.Rows.Count > 0 Then LoadReport()
                                                     End Sub
        AddHandler cmbSalesman.SelectedIndexChanged, Sub()
                                                         If grid.Rows.Count > 0 Then LoadReport()
                                                     End Sub
        ' Keyboard shortcuts are handled on the grid itself. The ShortcutKeyDisplayString values
        ' in the row menu only display the keys; they do not bind them.
        AddHandler grid.KeyDown, AddressOf Grid_KeyDown
        ' Double-clicking a header cell gives RowIndex -1, which is ignored. A data row opens the
        ' detail dialog for that row's ItemRow.
        AddHandler grid.CellDoubleClick, Sub(s, e)
                                             If e.RowIndex < 0 Then Exit Sub
                                             ShowDetails(GetRowItem(grid.Rows(e.RowIndex)))
                                         End Sub
        ' Filter lists that need the database are loaded on Load rather than in the constructor,
        ' so the form exists first and its handle is available for message boxes.
        AddHandler Load, AddressOf Form_Load
    End Sub


    ''' <summary>
    ''' Adds a bold caption label and its editor side by side. In the right-to-left panel the
    ''' caption sits to the right of the editor.
    ''' </summary>
    Private Shared Sub AddField(panel As FlowLayoutPanel, caption As String, editor As Control)
        Dim lbl As New Label With {.Text = caption, .AutoSize = True, .Margin = New Padding(10, 8, 2, 4), .Font = New Font("Tahoma", 9.5F, FontStyle.Bold)}
        editor.Margin = New Padding(2, 4, 6, 4)
        panel.Controls.Add(lbl)
        panel.Controls.Add(editor)
    End Sub
    Private Sub Form_Load(sender As Object, e As EventArgs)
        ' The load work runs inside a timing scope, so its duration is recorded under the report
        ' name.
        Using OpenPerfTrace.StepTimer("ItemSalesReport", "open: filters")
            LoadFilters()
        End Using
    End Sub
    ''' <summary>
    ''' Fills every database-backed filter. A warehouse failure is reported, while the other loaders
    ''' handle their own failures, so one failed list does not block the others.
    ''' </summary>
    Private Sub LoadFilters()
        Try
            WarehouseHelper.LoadWarehousesIntoFilterCombo(cmbWarehouse, cs, "")
        Catch ex As Exception
            MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        ' The employee, category and salesman loaders run synchronously on the UI thread. The
        ' customer list is loaded in the background and may arrive after the form is shown.
        LoadEmployees()
        LoadCustomerSuggestions()
        LoadCategories()
        LoadSalesmen()
        ' The company combo is set up by a shared helper. Its change handler is attached only
        ' after this call, so filling the combo does not trigger anything.
        ReportProductFilters.SetupCompanyCombo(cmbCompany, cs)
        ' الشركة المنتجة: تصفية فورية
        AddHandler cmbCompany.SelectedIndexChanged, Sub()
                                                        ' The company combo is editable, so typing can also
                                                        ' change the selection. LoadReport then rejects text
                                                        ' that does not match a list entry.
                                                        If grid.Rows.Count > 0 Then LoadReport()
                                                    End Sub
    End Sub
    ''' <summary>
    ''' Fire-and-forget loader for the customer autocomplete list. The query runs on a thread-pool
    ''' thread, and the code after Await runs back on the UI thread under the WinForms
    ''' synchronization context.
    ''' </summary>
    Private Async Sub LoadCustomerSuggestions()
        ' The connection string is copied into a local before the lambda, so the background thread
        ' reads a fixed value instead of touching form state.
        Dim connStr As String = cs
        Dim names As String() = Nothing
        Try
            ' Only names that are not blank after trimming are fetched, with duplicates removed by
            ' DISTINCT.
            names = Await Task.Run(Function()
                                       Dim list As New List(Of String)
                                       Using cn As New SqlConnection(connStr)
                                           Using cmd As New SqlCommand("SELECT DISTINCT RTRIM(Name) FROM dbo.Customer WHERE LTRIM(RTRIM(ISNULL(Name,N'')))<>N''", cn)
                                               cn.Open()
                                               Using dr = cmd.ExecuteReader()
                                                   While dr.Read()
                                                       list.Add(dr.GetString(0))
                                                   End While
                                               End Using
                                           End Using
                                       End Using
                                       Return list.ToArray()
                                   End Function)
        Catch
            ' Any failure leaves the customer box without suggestions. The customer filter still
            ' works by typed text.
            Exit Sub
        End Try
        ' The form may have been closed while the query ran, so the controls are touched only if
        ' it still exists.
        If Not IsDisposed AndAlso names IsNot Nothing Then
            Dim source As New AutoCompleteStringCollection()
            source.AddRange(names)
            txtCustomer.AutoCompleteCustomSource = source
            txtCustomer.AutoCompleteSource = AutoCompleteSource.CustomSource
            txtCustomer.AutoCompleteMode = AutoCompleteMode.SuggestAppend
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds the category list with the all entry first, followed by the distinct trimmed names
    ''' sorted alphabetically.
    ''' </summary>
    Private Sub LoadCategories()
        cmbCategory.Items.Clear()
        cmbCategory.Items.Add(AllText)
        Try
            Using cn As New SqlConnection(cs)
                Using cmd As New SqlCommand("SELECT DISTINCT LTRIM(RTRIM(CategoryName)) FROM dbo.Category WHERE LTRIM(RTRIM(ISNULL(CategoryName,N'')))<>N'' ORDER BY 1", cn)
                    cn.Open()
                    Using dr = cmd.ExecuteReader()
                        While dr.Read()
                            cmbCategory.Items.Add(dr.GetString(0))
                        End While
                    End Using
                End Using
            End Using
        Catch
        End Try
        ' Selecting index 0 here happens before any search, so the guarded change handler does
        ' nothing.
        cmbCategory.SelectedIndex = 0
    End Sub
    ''' <summary>
    ''' Builds the salesman list as a DataTable so the combo can carry an id through ValueMember
    ''' next to each display name.
    ''' </summary>
    Private Sub LoadSalesmen()
        Dim dt As New DataTable()
        ' Typed Object, so one column can hold DBNull for the all row and integer ids for the
        ' rest.
        dt.Columns.Add("Id", GetType(Object))
        dt.Columns.Add("Name", GetType(String))
        ' Row 0 means no filter at all. Row 1 has id 0, which matches invoices whose salesman id
        ' is null or 0 through ISNULL in SalesmanFilterSql.
        dt.Rows.Add(DBNull.Value, AllText)
        dt.Rows.Add(0, "بدون مندوب")
        Try
            Using cn As New SqlConnection(cs)
                Using cmd As New SqlCommand("SELECT SM_ID, RTRIM(ISNULL([Name],N'')) FROM dbo.Salesman WHERE LTRIM(RTRIM(ISNULL([Name],N'')))<>N'' ORDER BY [Name]", cn)
                    cn.Open()
                    Using dr = cmd.ExecuteReader()
                        While dr.Read()
                            dt.Rows.Add(CInt(dr.GetValue(0)), dr.GetString(1))
                        End While
                    End Using
                End Using
            End Using
        Catch
        End Try
        ' Binding happens even after a failed query, so the two fixed rows are always offered.
        cmbSalesman.DataSource = dt
        cmbSalesman.DisplayMember = "Name"
        cmbSalesman.ValueMember = "Id"
        cmbSalesman.SelectedIndex = 0
    End Sub
    Private Function SelectedSalesmanValue() As Object
        If cmbSalesman.SelectedIndex > 0 AndAlso cmbSalesman.SelectedValue IsNot Nothing AndAlso Not IsDBNull(cmbSalesman.SelectedValue) Then
            Return CInt(cmbSalesman.SelectedValue)
        End If
        Return DBNull.Value
    End Function
    Private Function SalesmanFilterSql(invoiceAlias As String) As String
        If IsDBNull(SelectedSalesmanValue()) Then Return ""
        Return " AND ISNULL(" & invoiceAlias & ".SalesmanID,0) = @salesman "
    End Function
    ''' <summary>
    ''' Loads employees that are not marked deleted into the employee combo. If the load fails, the
    ''' employee filter is switched off by disabling its checkbox.
    ''' </summary>
    Private Sub LoadEmployees()
        Try
            Dim dt As New DataTable()
            Using cn As New SqlConnection(cs)
                Using da As New SqlDataAdapter("SELECT EmployeeID, ISNULL(FullName,N'') AS FullName FROM dbo.Employee WHERE ISNULL(IsDeleted,0)=0 ORDER BY FullName", cn)
                    da.Fill(dt)
                End Using
            End Using
            cmbEmployee.DataSource = dt
            cmbEmployee.DisplayMember = "FullName"
            cmbEmployee.ValueMember = "EmployeeID"
        Catch
            chkEmployee.Enabled = False
        End Try
    End Sub
    ''' <summary>
    ''' Styles the header row and defines every column. Later code relies on these exact column
    ''' names: the fill helpers, the print column map and AddRowsToShortage.
    ''' </summary>
    Private Sub BuildColumns()
        grid.EnableHeadersVisualStyles = False
        grid.ColumnHeadersDefaultCellStyle.BackColor = Color.FromArgb(70, 130, 180)
        grid.ColumnHeadersDefaultCellStyle.ForeColor = Color.White
        grid.ColumnHeadersDefaultCellStyle.Font = New Font("Tahoma", 9.5F, FontStyle.Bold)
        grid.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        grid.ColumnHeadersHeight = 36
        grid.RowTemplate.Height = 26
        ' The last argument is a display format. An empty format marks a text column; any other
        ' value makes the column a numeric Decimal column.
        AddColumn("colCode", "الكود", 90, "")
        AddColumn("colName", "إسم الصنف", 260, "")
        AddColumn("colCompany", "الشركة", 130, "")
        AddColumn("colPrice", "س.البيع", 80, "N2")
        AddColumn("colQty", "كمية البيع", 80, "0.##")
        AddColumn("colReturned", "المرتجع", 70, "0.##")
        AddColumn("colStock", "الرصيد", 80, "0.##")
        AddColumn("colSales", "إجمالي سعر البيع", 115, "N2")
        AddColumn("colCost", "إجمالي التكلفة", 110, "N2")
        AddColumn("colProfit", "ربحية %", 75, "0.00")
        AddColumn("colUnit", "الوحدة", 70, "")
        AddColumn("colShortage", "نواقص", 55, "")
        AddColumn("colMonthly", "م.استهلاك شهري", 95, "0.##")
        AddColumn("colType", "الفئة", 75, "")
        AddColumn("colReorder", "حد الطلب", 70, "0.##")
        ' اسم الصنف يملى المساحة الفاضية
        grid.Columns("colName").AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        grid.Columns("colName").MinimumWidth = 180
    End Sub
    ''' <summary>
    ''' Formatted columns get ValueType Decimal, so automatic sorting compares numbers instead of
    ''' text. For example, 10 sorts after 9, not before it.
    ''' </summary>
    Private Sub AddColumn(name As String, header As String, width As Integer, format As String)
        Dim col As New DataGridViewTextBoxColumn With {.Name = name, .HeaderText = header, .Width = width, .SortMode = DataGridViewColumnSortMode.Automatic}
        If format <> "" Then
            col.DefaultCellStyle.Format = format
            col.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            col.ValueType = GetType(Decimal)
        End If
        grid.Columns.Add(col)
    End Sub

    ''' <summary>
    ''' Row Tag is the only link from a grid row to its data. Rows without an ItemRow, and a Nothing
    ''' row, both give Nothing.
    ''' </summary>
    Private Function GetRowItem(row As DataGridViewRow) As ItemRow
        If row Is Nothing Then Return Nothing
        Return TryCast(row.Tag, ItemRow)
    End Function
    ''' <summary>
    ''' Collects the ItemRows of the selected rows and skips rows without one. The list follows the
    ''' grid's SelectedRows order, not display order.
    ''' </summary>
    Private Function GetSelectedRows() As List(Of ItemRow)
        Return grid.SelectedRows.Cast(Of DataGridViewRow)() _
            .Select(Function(r) GetRowItem(r)).Where(Function(i) i IsNot Nothing).ToList()
    End Function
    ''' <summary>
    ''' The current row may differ from the selection. Details and the F2 edit use this row, while
    ''' shortage actions use the selection.
    ''' </summary>
    Private Function CurrentItem() As ItemRow
        Return GetRowItem(grid.CurrentRow)
    End Function
    ' ===== قائمة زر الماوس اليمين على الصف =====
    Private Sub BuildRowMenu()
        ' Builds the row context menu. The display strings next to the items only show the
        ' shortcuts; Grid_KeyDown handles the keys themselves.
        Dim miEdit As New ToolStripMenuItem("تعديل كارت الصنف") With {.ShortcutKeyDisplayString = "F2"}
        Dim miAdd As New ToolStripMenuItem("إضافة إلى كشكول النواقص") With {.ShortcutKeyDisplayString = "F9"}
        Dim miDetails As New ToolStripMenuItem("تفاصيل") With {.ShortcutKeyDisplayString = "F3"}
        Dim miCopy As New ToolStripMenuItem("نسخ") With {.ShortcutKeyDisplayString = "Ctrl+C"}
        ' The edit item uses the id stored at menu opening rather than reading the current row
        ' again when clicked.
        AddHandler miEdit.Click, Sub() EditCard(_menuProductId)
        AddHandler miAdd.Click, Sub() AddRowsToShortage(GetSelectedRows())
        AddHandler miDetails.Click, Sub() ShowDetails(CurrentItem())
        AddHandler miCopy.Click, Sub() CopySelection()
        rowMenu.Items.AddRange(New ToolStripItem() {miEdit, miAdd, miDetails, New ToolStripSeparator(), miCopy})
        ' Cancels the menu when there is no current item, for example on an empty grid, and
        ' otherwise records that item's product id.
        AddHandler rowMenu.Opening, Sub(s, e)
                                        Dim it = CurrentItem()
                                        e.Cancel = (it Is Nothing)
                                        _menuProductId = If(it Is Nothing, 0, it.ProductId)
                                    End Sub
        grid.ContextMenuStrip = rowMenu
        ' Right-clicking a row makes it current before the menu opens, so CurrentItem and the
        ' Opening handler see the row under the mouse.
        AddHandler grid.CellMouseDown, Sub(s, e)
                                           If e.Button <> MouseButtons.Right OrElse e.RowIndex < 0 Then Exit Sub
                                           Dim r = grid.Rows(e.RowIndex)
                                           ' If the clicked row is already part of a multi-row
                                           ' selection, the selection is kept so a shortage action
                                           ' can cover all of it. Otherwise only the clicked row
                                           ' ends up selected.
                                           If Not r.Selected Then grid.ClearSelection()
                                           ' ColumnIndex is -1 when the click lands outside a cell
                                           ' column, so column 0 is used to still get a valid
                                           ' current cell.
                                           grid.CurrentCell = r.Cells(If(e.ColumnIndex >= 0, e.ColumnIndex, 0))
                                           r.Selected = True
                                       End Sub
    End Sub
    ''' <summary>
    ''' F2 opens the current product's card, F3 opens its details and F9 adds the selected rows to
    ''' the shortage list. Marking each key handled stops the grid's own handling of it.
    ''' </summary>
    Private Sub Grid_KeyDown(sender As Object, e As KeyEventArgs)
        Select Case e.KeyCode
            Case Keys.F2
                Dim it = CurrentItem()
                If it IsNot Nothing Then EditCard(it.ProductId)
                e.Handled = True
            Case Keys.F3
                ShowDetails(CurrentItem())
                e.Handled = True
            Case Keys.F9
                AddRowsToShortage(GetSelectedRows())
                e.Handled = True
        End Select
    End Sub
    ''' <summary>
    ''' Copies the selected cells as the grid formats them, without headers. Nothing is copied when
    ''' no cell is selected.
    ''' </summary>
    Private Sub CopySelection()
        If grid.GetCellCount(DataGridViewElementStates.Selected) = 0 Then Exit Sub
        Dim dl = grid.GetClipboardContent()
        If dl IsNot Nothing Then Clipboard.SetDataObject(dl)
    End Sub
    ''' <summary>
    ''' Ids of 0 or less, such as the default menu id, are ignored, so no card is opened without a
    ''' real product.
    ''' </summary>
    Private Sub EditCard(productId As Integer)
        If productId <= 0 Then Exit Sub
        ProductDealingHelper.OpenProductCardForEdit(Me, productId)
    End Sub
    ''' <summary>
    ''' Adds each selected product to the open shortage list for the chosen warehouse, counts
    ''' successes and failures separately, then repaints the shortage column and row colors.
    ''' </summary>
    Private Sub AddRowsToShortage(items As List(Of ItemRow))
        If items Is Nothing OrElse items.Count = 0 Then
            MessageBox.Show("اختار صنف أو أكثر من الجدول أولاً.", Text, MessageBoxButtons.OK, MessageBoxIcon.Information) : Exit Sub
        End If
        ' Warehouse id stays Nothing when all warehouses are selected, and the name is then left
        ' empty.
        Dim warehouseId = WarehouseHelper.GetSelectedWarehouseId(cmbWarehouse)
        Dim warehouseName = If(warehouseId Is Nothing, "", WarehouseHelper.GetSelectedWarehouseName(cmbWarehouse))
        Dim assignedByName = ShortageNotebookHelper.GetShortageNotebookCurrentUserName()
        ' An item counts as added only when the helper returns a value above zero. A zero or
        ' negative result and a thrown exception both count as failed, and the loop moves on.
        Dim added = 0, failed = 0
        Cursor = Cursors.WaitCursor
        Try
            For Each itm In items
                Try
                    ' The report's own name is passed as the source label for the entry. The two
                    ' empty strings fill the helper's remaining text arguments.
                    If ShortageNotebookHelper.AddProductToShortageNotebook(cs, itm.ProductId, warehouseId, warehouseName, assignedByName, "مبيعات أصناف", "", "") > 0 Then
                        added += 1 : itm.InShortage = True
                    Else
                        failed += 1
                    End If
                Catch
                    failed += 1
                End Try
            Next
        Finally
            Cursor = Cursors.Default
        End Try
        ' Every row is refreshed, not just the selected ones, because InShortage was changed on
        ' the ItemRow objects themselves, and the shortage color takes precedence over the
        ' zero-stock color.
        For Each row As DataGridViewRow In grid.Rows
            Dim itm = GetRowItem(row)
            If itm IsNot Nothing Then
                row.Cells("colShortage").Value = If(itm.InShortage, "نعم", "لا")
                ApplyRowColor(row, itm)
            End If
        Next
        ' The warning icon and the second line appear only when at least one item failed.
        MessageBox.Show("تمت إضافة " & added.ToString() & " صنف لكشكول النواقص." _
            & If(failed > 0, vbCrLf & failed.ToString() & " صنف ما اتضافوش.", ""), "كشكول النواقص", MessageBoxButtons.OK, If(failed > 0, MessageBoxIcon.Warning, MessageBoxIcon.Information))
    End Sub
    ''' <summary>
    ''' Turns the unit combo index into a unit level from 1 to 3. An index of -1 (nothing selected)
    ''' is treated as level 1.
    ''' </summary>
    Private Function SelectedUnitLevel() As Integer
        Return Math.Max(0, cmbUnit.SelectedIndex) + 1
    End Function
    ' بيتأكد من وجود جدول الشركات المنتجة وعمود ProducerCompanyID في جدول الصنف
    Private Sub ResolveCompanySql(ByRef companyJoin As String, ByRef companyName As String)
        ' Defaults make the company column an empty literal with no join, so the main query still
        ' runs on databases without the producer-company table or column.
        companyJoin = ""
        companyName = "N''"
        Using cn As New SqlConnection(cs)
            ' COL_LENGTH returns NULL for a missing column, so all three must exist before the
            ' join is used.
            Using cmd As New SqlCommand("SELECT CASE WHEN COL_LENGTH('dbo.Companies_Vendor','ID') IS NOT NULL AND COL_LENGTH('dbo.Companies_Vendor','Name') IS NOT NULL AND COL_LENGTH('dbo.Product','ProducerCompanyID') IS NOT NULL THEN 1 ELSE 0 END", cn)
                cn.Open()
                If CInt(cmd.ExecuteScalar()) = 1 Then
                    companyJoin = " LEFT JOIN dbo.Companies_Vendor cv ON cv.ID = p.ProducerCompanyID "
                    companyName = "RTRIM(ISNULL(cv.Name,N''))"
                End If
            End Using
        End Using
    End Sub
    Private Function SelectedPlatform() As String
        If cmbPlatform.SelectedIndex <= 0 Then Return ""
        Return Convert.ToString(cmbPlatform.SelectedItem)
    End Function
    ''' <summary>
    ''' Builds the app-order platform condition on the invoice table given by the alias. It opens a
    ''' connection on every call to check that the needed columns exist.
    ''' </summary>
    Private Function PlatformFilterSql(invoiceAlias As String) As String
        Dim platform = SelectedPlatform()
        If platform = "" Then Return ""
        ' Each call runs a schema check. ShowDetails calls this twice per query, once for each
        ' UNION branch.
        Using cn As New SqlConnection(cs)
            Using cmd As New SqlCommand("SELECT CASE WHEN COL_LENGTH('dbo.InvoiceInfo','AppOrderSource') IS NOT NULL AND COL_LENGTH('dbo.InvoiceInfo','AppOrderEnabled') IS NOT NULL THEN 1 ELSE 0 END", cn)
                cn.Open()
                ' Without the app-order columns, any platform choice gives the always-false
                ' condition, so the report returns no rows instead of failing.
                If CInt(cmd.ExecuteScalar()) = 0 Then Return " AND 1=0 "
            End Using
        End Using
        ' Spaces are removed on both sides of the comparison. For example, a stored source "A B"
        ' and a selected platform "AB" match.
        Dim sourceExpr = "REPLACE(RTRIM(ISNULL(" & invoiceAlias & ".AppOrderSource,N'')),N' ',N'')"
        ' An invoice counts only when its app-order flag is 1 and its source is not empty; every
        ' specific platform adds its own test on top of this.
        Dim baseCondition = " AND ISNULL(" & invoiceAlias & ".AppOrderEnabled,0)=1 AND " & sourceExpr & "<>N'' "
        ' The every-app entry needs only the base condition, so any non-empty source passes.
        If platform = AppOrdersText Then Return baseCondition
        ' This entry accepts either of two spellings of the source instead of comparing with
        ' @platform.
        If platform = "واتس اب" Then Return baseCondition & " AND " & sourceExpr & " IN (N'واتساب',N'واتسآب') "
        Return baseCondition & " AND " & sourceExpr & " = REPLACE(@platform,N' ',N'') "
    End Function
    ''' <summary>
    ''' Runs the report: it checks the inputs, builds the SQL from the filters, reads one ItemRow
    ''' per product, saves the run's settings in the _last* fields, then fills the grid.
    ''' </summary>
    Private Sub LoadReport()
        ' The check runs before any database work; equal dates are allowed.
        If dtpTo.Value < dtpFrom.Value Then
            MessageBox.Show("تاريخ «إلى» قبل تاريخ «من».", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        ' A chosen warehouse must pass the lock check before anything is queried. Nothing (all
        ' warehouses) skips the check.
        Dim wh = WarehouseHelper.GetSelectedWarehouseId(cmbWarehouse)
        If wh IsNot Nothing AndAlso Not WarehouseLockHelper.EnsureWarehouseUnlocked(Me, wh, Nothing) Then Exit Sub
        ' DBNull makes the SQL test "@emp IS NULL" true, so all employees are included unless the
        ' checkbox is ticked.
        Dim empId As Object = DBNull.Value
        If chkEmployee.Checked Then
            If cmbEmployee.SelectedValue Is Nothing Then
                MessageBox.Show("اختار الموظف.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            empId = CInt(cmbEmployee.SelectedValue)
        End If
        ' The helper returns Nothing when typed text matches no company, an empty string for all
        ' companies, and otherwise the company name.
        Dim companyFilter As String = ReportProductFilters.SelectedCompany(cmbCompany)
        If companyFilter Is Nothing Then
            MessageBox.Show("الشركة المكتوبة مش موجودة في القائمة. اختار شركة من القائمة أو «الكل».", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            cmbCompany.Focus() : Exit Sub
        End If

        ' ================= استعلام كل الأصناف (صف واحد لكل صنف) =================
        Dim companyJoin As String = "", companyExpr As String = ""
        ' Results are collected in full before the grid is touched, so a failed query leaves the
        ' previous results on screen.
        Dim products As New List(Of ItemRow)
        Cursor = Cursors.WaitCursor
        Try
            ' Called inside the Try, so a failure of the schema check is reported like a query
            ' error.
            ResolveCompanySql(companyJoin, companyExpr)
            ' The drug, non-drug and service checkboxes are joined with OR, so ticking drugs and
            ' services keeps both. With none ticked, no such condition is added.
            Dim typeConds As New List(Of String)
            If chkDrugs.Checked Then typeConds.Add("(" & CategorySql & " IN " & DrugCategoriesSql & " AND ISNULL(p.IsServiceProduct,0)=0)")
            If chkNonDrugs.Checked Then typeConds.Add("(" & CategorySql & " NOT IN " & DrugCategoriesSql & " AND ISNULL(p.IsServiceProduct,0)=0)")
            If chkServices.Checked Then typeConds.Add("ISNULL(p.IsServiceProduct,0)=1")
            ' The product-type combo adds a further AND condition, for example services ticked
            ' with the cold type gives cold service products only.
            Dim typeWhere = If(typeConds.Count = 0, "", " AND (" & String.Join(" OR ", typeConds) & ") ")
            Select Case Convert.ToString(cmbProductType.SelectedItem)
                Case TypeService : typeWhere &= " AND ISNULL(p.IsServiceProduct,0)=1 "
                Case TypeScheduled : typeWhere &= " AND ISNULL(p.IsDrugProduct,0)=1 "
                Case TypeCold : typeWhere &= " AND ISNULL(p.IsColdProduct,0)=1 "
                Case TypeShort : typeWhere &= " AND ISNULL(p.IsShortProduct,0)=1 "
                ' The normal type means none of the four product flags is set.
                Case TypeNormal : typeWhere &= " AND ISNULL(p.IsServiceProduct,0)=0 AND ISNULL(p.IsDrugProduct,0)=0 AND ISNULL(p.IsColdProduct,0)=0 AND ISNULL(p.IsShortProduct,0)=0 "
            End Select
            ' The category filter compares the same trimmed expression as CategorySql against
            ' @category.
            Dim category = If(cmbCategory.SelectedIndex > 0, Convert.ToString(cmbCategory.SelectedItem), "")
            If category <> "" Then typeWhere &= " AND LTRIM(RTRIM(ISNULL(cat.CategoryName, ISNULL(sc.Category, N'')))) = @category "
            ' With no company join, companyExpr is an empty literal, so any specific company
            ' matches nothing.
            If companyFilter <> "" Then typeWhere &= " AND LTRIM(" & companyExpr & ") = @company "
            ' The customer filter passes when the text is empty. Otherwise it matches the
            ' invoice's customer by name with LIKE, or by exact customer code. The platform and
            ' salesman conditions are appended to it, so this clause is used in both the sales and
            ' the returns parts.
            Dim invoiceWhere = "(@cust = N'' OR EXISTS(SELECT 1 FROM dbo.Customer c WHERE c.ID = h.CustomerID AND (RTRIM(c.Name) LIKE @custLike OR RTRIM(CAST(c.CustomerID AS nvarchar(50))) = @cust)))" _
                & PlatformFilterSql("h") & SalesmanFilterSql("h")
            ' Three CTEs: sales sums invoice lines per product, rets sums return lines per
            ' product, and keys is their union. Only products with sales or returns in the period
            ' appear, and a product with returns but no sales shows a sold quantity of 0. Invoice
            ' status 1 or NULL always counts, status 3 counts only with the pending flag. In rets
            ' the invoice header is a LEFT JOIN, so when a customer, platform or salesman filter
            ' is set, returns with no linked invoice are dropped. OPTION (RECOMPILE) builds a
            ' fresh plan for each set of parameter values.
            Dim sql As String = ";WITH sales AS (
 SELECT d.ProductID,
  SUM(ISNULL(d.Qty,0)) AS BaseQty,
  SUM(CASE WHEN @afterDiscount = 1 THEN ISNULL(d.TotalAmount,0) ELSE ISNULL(d.Amount,0) END) AS Amount,
  SUM(ISNULL(d.CostPrice,0) * ISNULL(d.Qty,0) / CASE WHEN ISNULL(d.UnitQty,0) > 0 THEN d.UnitQty ELSE 1 END) AS Cost
 FROM dbo.Invoice_Product d
 JOIN dbo.InvoiceInfo h ON h.Inv_ID = d.InvoiceID
 WHERE h.InvoiceDate >= @d1 AND h.InvoiceDate <= @d2
   AND (ISNULL(h.InvoiceStatus,1) = 1 OR (@pending = 1 AND h.InvoiceStatus = 3))
   AND (@wh IS NULL OR ISNULL(h.StoreID,0) = @wh) " & WarehouseLockHelper.GetHiddenWarehouseFilterSql(Me, "h.StoreID", Nothing) & "
   AND (@emp IS NULL OR h.EmployeeID = @emp)
   AND " & invoiceWhere & "
 GROUP BY d.ProductID),
rets AS (
 SELECT r.ProductID,
  SUM(ISNULL(r.BaseReturnQty, ISNULL(r.ReturnQty,0) * CASE WHEN ISNULL(r.UnitQty,0) > 0 THEN r.UnitQty ELSE 1 END)) AS BaseQty,
  SUM(CASE WHEN @afterDiscount = 1 THEN ISNULL(r.TotalAmount,0) ELSE ISNULL(r.Price,0) * ISNULL(r.ReturnQty,0) END) AS Amount,
  SUM(ISNULL(r.CostPrice,0) * ISNULL(r.ReturnQty,0)) AS Cost
 FROM dbo.SalesReturn_Join r
 JOIN dbo.SalesReturn sr ON sr.SR_ID = r.SalesReturnID
 LEFT JOIN dbo.InvoiceInfo h ON h.Inv_ID = sr.SalesID
 WHERE sr.[Date] >= @d1 AND sr.[Date] <= @d2
   AND (@wh IS NULL OR ISNULL(sr.StoreID,0) = @wh) " & WarehouseLockHelper.GetHiddenWarehouseFilterSql(Me, "sr.StoreID", Nothing) & "
   AND (@emp IS NULL OR sr.EmployeeID = @emp)
   AND " & invoiceWhere & "
 GROUP BY r.ProductID),
keys AS (SELECT ProductID FROM sales UNION SELECT ProductID FROM rets)
SELECT p.PID, RTRIM(ISNULL(p.ProductCode,'')) AS ProductCode, RTRIM(ISNULL(p.ProductName,'')) AS ProductName, " & companyExpr & " AS Company,
 ISNULL(p.SellingPrice,0) AS SellingPrice, ISNULL(p.CostPrice,0) AS CostPrice, ISNULL(p.ReorderPoint,0) AS ReorderPoint,
 LTRIM(RTRIM(ISNULL(cat.CategoryName, ISNULL(sc.Category, N'')))) AS CategoryName, ISNULL(p.IsServiceProduct,0) AS IsService,
 ISNULL(p.LargeUnitName,N'') AS LargeUnitName, ISNULL(p.MediumUnitName,N'') AS MediumUnitName, ISNULL(p.SmallUnitName,N'') AS SmallUnitName,
 ISNULL(p.LargeUnitQty,1) AS LargeUnitQty, ISNULL(p.MediumUnitQty,1) AS MediumUnitQty, ISNULL(p.SmallUnitQty,1) AS SmallUnitQty,
 ISNULL(s.BaseQty,0) AS SoldBase, ISNULL(s.Amount,0) AS SalesAmount, ISNULL(s.Cost,0) AS LineCost,
 ISNULL(r.BaseQty,0) AS ReturnedBase, ISNULL(r.Amount,0) AS ReturnAmount, ISNULL(r.Cost,0) AS ReturnCost,
 ISNULL(st.Qty,0) AS StockBase,
 CASE WHEN EXISTS(SELECT 1 FROM dbo.ShortageNotebook sn WHERE sn.ProductID = p.PID AND sn.IsClosed = 0 AND (@wh IS NULL OR ISNULL(sn.WarehouseID,0) = @wh)) THEN 1 ELSE 0 END AS InShortage
FROM keys k
JOIN dbo.Product p ON p.PID = k.ProductID
LEFT JOIN sales s ON s.ProductID = k.ProductID
LEFT JOIN rets r ON r.ProductID = k.ProductID
LEFT JOIN dbo.SubCategory sc ON sc.ID = p.SubCategoryID
LEFT JOIN dbo.Category cat ON cat.CategoryID = sc.CategoryID
" & companyJoin & "
OUTER APPLY (SELECT SUM(m.SignedQty) AS Qty FROM dbo.StockMovement m WHERE m.ProductID = p.PID AND (@wh IS NULL OR m.WarehouseID = @wh) " & WarehouseLockHelper.GetHiddenWarehouseFilterSql(Me, "m.WarehouseID", Nothing) & ") st
WHERE (@term = N'' OR RTRIM(p.ProductName) LIKE @termLike OR RTRIM(ISNULL(p.product_name_ar,N'')) LIKE @termLike OR RTRIM(ISNULL(p.ProductCode,'')) LIKE @termLike OR RTRIM(ISNULL(p.Barcode,'')) LIKE @termLike OR " & ProductBarcodeHelper.ProductBarcodeLikeSql("p", "@termLike") & ")
 AND (@shortOnly = 0 OR EXISTS(SELECT 1 FROM dbo.ShortageNotebook sn WHERE sn.ProductID = p.PID AND sn.IsClosed = 0 AND (@wh IS NULL OR ISNULL(sn.WarehouseID,0) = @wh)))
 AND (@noStockOnly = 0 OR (OBJECT_ID('dbo.SaleWithoutStock','U') IS NOT NULL AND EXISTS(SELECT 1 FROM dbo.SaleWithoutStock w WHERE w.ProductID = p.PID AND w.SaleDate >= @d1 AND w.SaleDate <= @d2 AND (@wh IS NULL OR ISNULL(w.WarehouseID,0) = @wh))))" & typeWhere & "
ORDER BY p.ProductName
OPTION (RECOMPILE)"
            ' Search text and customer text are trimmed here, and again in BuildFilterSummary, so
            ' the printed summary shows the same values.
            Dim search As String = txtSearch.Text.Trim()
            Dim customerText As String = txtCustomer.Text.Trim()
            Using cn As New SqlConnection(cs)
                Using cmd As New SqlCommand(sql, cn)
                    ' Allows up to three minutes, since long periods may aggregate many invoice
                    ' lines.
                    cmd.CommandTimeout = 180
                    cmd.Parameters.Add("@d1", SqlDbType.DateTime).Value = dtpFrom.Value
                    cmd.Parameters.Add("@d2", SqlDbType.DateTime).Value = dtpTo.Value
                    cmd.Parameters.Add("@pending", SqlDbType.Int).Value = If(chkPending.Checked, 1, 0)
                    cmd.Parameters.Add("@afterDiscount", SqlDbType.Int).Value = If(chkAfterDiscount.Checked, 1, 0)
                    ' Nothing becomes DBNull, so the SQL "@wh IS NULL" branches include every
                    ' warehouse.
                    cmd.Parameters.Add("@wh", SqlDbType.Int).Value = If(wh.HasValue, CType(wh.Value, Object), DBNull.Value)
                    cmd.Parameters.Add("@emp", SqlDbType.Int).Value = empId
                    cmd.Parameters.Add("@cust", SqlDbType.NVarChar, 200).Value = customerText
                    ' The customer text is wrapped in % for a contains match. The 210 size leaves
                    ' room for the two wildcards.
                    cmd.Parameters.Add("@custLike", SqlDbType.NVarChar, 210).Value = "%" & customerText & "%"
                    cmd.Parameters.Add("@term", SqlDbType.NVarChar, 200).Value = search
                    ' The LIKE pattern for product search comes from a shared helper; only @term
                    ' is tested for emptiness in SQL.
                    cmd.Parameters.Add("@termLike", SqlDbType.NVarChar, 410).Value = ProductSearchHelper.BuildProductSearchPattern(search, True)
                    cmd.Parameters.Add("@shortOnly", SqlDbType.Int).Value = If(chkShortage.Checked, 1, 0)
                    ' @category is always sent, even when empty, because the SQL text is fixed
                    ' apart from the appended filter clauses.
                    cmd.Parameters.Add("@category", SqlDbType.NVarChar, 200).Value = If(cmbCategory.SelectedIndex > 0, Convert.ToString(cmbCategory.SelectedItem), "")
                    cmd.Parameters.Add("@noStockOnly", SqlDbType.Int).Value = If(chkSoldWithoutStock.Checked, 1, 0)
                    cmd.Parameters.Add("@company", SqlDbType.NVarChar, 200).Value = companyFilter
                    cmd.Parameters.Add("@platform", SqlDbType.NVarChar, 50).Value = SelectedPlatform()
                    ' @platform and @salesman are added even when their conditions are absent.
                    ' Unused parameters do no harm in SQL Server.
                    cmd.Parameters.Add("@salesman", SqlDbType.Int).Value = SelectedSalesmanValue()
                    cn.Open()
                    ' The query and the read are timed together under the report name.
                    Using OpenPerfTrace.StepTimer("ItemSalesReport", "search query + read")
                        Using dr = cmd.ExecuteReader()
                            While dr.Read()
                                ' Every quantity read here is in the smallest unit. Unit names and
                                ' unit quantities default in SQL to an empty string and 1, so the
                                ' conversion in RefreshUnitColumns always has a value to work
                                ' with.
                                products.Add(New ItemRow With {
                                    .ProductId = CInt(dr("PID")), .Code = Convert.ToString(dr("ProductCode")), .Name = Convert.ToString(dr("ProductName")),
                                    .Company = Convert.ToString(dr("Company")), .CardSellingPrice = CDec(dr("SellingPrice")), .CardCostPrice = CDec(dr("CostPrice")), .ReorderPoint = CDec(dr("ReorderPoint")),
                                    .Category = Convert.ToString(dr("CategoryName")), .IsService = Convert.ToBoolean(dr("IsService")),
                                    .Units = New ProductUnitHelper.ProductUnitInfo With {.LargeUnitName = Convert.ToString(dr("LargeUnitName")),
                                        .MediumUnitName = Convert.ToString(dr("MediumUnitName")), .SmallUnitName = Convert.ToString(dr("SmallUnitName")),
                                        .LargeUnitQty = CDec(dr("LargeUnitQty")), .MediumUnitQty = CDec(dr("MediumUnitQty")), .SmallUnitQty = CDec(dr("SmallUnitQty"))},
                                    .SoldBase = CDec(dr("SoldBase")), .SalesAmount = CDec(dr("SalesAmount")), .LineCost = CDec(dr("LineCost")),
                                    .ReturnedBase = CDec(dr("ReturnedBase")), .ReturnAmount = CDec(dr("ReturnAmount")), .ReturnCost = CDec(dr("ReturnCost")),
                                    .StockBase = CDec(dr("StockBase")), .InShortage = CInt(dr("InShortage")) = 1})
                            End While
                        End Using
                    End Using
                End Using
            End Using
        Catch ex As Exception
            ' The cursor is reset before the message because Exit Sub skips the reset at the end
            ' of the method.
            Cursor = Cursors.Default
            MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try
        ' Saved only after a successful read, so the detail dialog and the print header always
        ' describe the rows on screen.
        _lastPeriodCaption = "من " & dtpFrom.Value.ToString("dd/MM/yyyy HH:mm") & " إلى " & dtpTo.Value.ToString("dd/MM/yyyy HH:mm") & If(wh.HasValue, " — " & WarehouseHelper.GetSelectedWarehouseName(cmbWarehouse), "")
        _lastFrom = dtpFrom.Value : _lastTo = dtpTo.Value : _lastPending = chkPending.Checked : _lastWarehouseId = wh
        ' FillGrid also calls RefreshUnitColumns, which computes totals, so the totals boxes
        ' update in the same step.
        FillGrid(products)
        Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Rebuilds the grid rows from the ItemRow list and writes only the values that do not depend
    ''' on the unit. The numeric columns are filled by RefreshUnitColumns at the end.
    ''' </summary>
    Private Sub FillGrid(rows As List(Of ItemRow))
        grid.SuspendLayout()
        ' Clearing the rows also drops the old ItemRow objects and any shortage flags set on them.
        grid.Rows.Clear()
        For Each it As ItemRow In rows
            Dim i = grid.Rows.Add()
            Dim row = grid.Rows(i)
            ' Attaching the ItemRow lets every later step go back to the raw base-unit figures
            ' without re-querying.
            row.Tag = it
            row.Cells("colCode").Value = it.Code
            row.Cells("colName").Value = it.Name
            row.Cells("colCompany").Value = it.Company
            row.Cells("colShortage").Value = If(it.InShortage, "نعم", "لا")
            row.Cells("colType").Value = If(it.IsService, "خدمة", it.Category)
            row.Cells("colReorder").Value = it.ReorderPoint
        Next
        grid.ResumeLayout()
        ' Computing the numbers in a separate step lets a unit change reuse this exact code.
        RefreshUnitColumns()
    End Sub
    ' يعيد حساب كل الأرقام من البيانات الخام بالوحدة المختارة (سريع - بدون DB)
    Private Sub RefreshUnitColumns()
        ' Recomputes each row's figures for the chosen unit, along with its color, then the
        ' totals.
        Dim level = SelectedUnitLevel()
        ' The period length comes from the current date pickers, with a minimum of one day. For
        ' example, 45 days gives months = 1.5; any period of up to 30 days counts as one month.
        Dim periodDays = Math.Max(1.0, (dtpTo.Value - dtpFrom.Value).TotalDays)
        Dim months = CDec(Math.Max(1.0, periodDays / 30.0))
        For Each row As DataGridViewRow In grid.Rows
            Dim it = GetRowItem(row)
            If it Is Nothing Then Continue For
            ' Quantities are divided by this factor, so it acts as the number of base units in one
            ' unit of the chosen level. For example, SoldBase 60 with factor 20 shows a quantity
            ' of 3.
            Dim factor = ProductUnitHelper.GetFactorToSmall(it.Units, level) ' صغيرة في الوحدة المختارة
            ' A zero or negative factor from bad unit data falls back to 1, so the divisions below
            ' never divide by zero.
            If factor <= 0 Then factor = 1
            ' The card prices are treated as prices of one level-1 unit, so this level-1 factor
            ' converts them to other levels.
            Dim priceFactor = ProductUnitHelper.GetFactorToSmall(it.Units, 1) ' صغيرة في الوحدة الكبرى
            If priceFactor <= 0 Then priceFactor = 1
            ' Net quantity in base units, used for the monthly rate and for average cost. For
            ' example, 100 sold and 10 returned gives 90.
            Dim netBase = it.SoldBase - it.ReturnedBase ' صافي بالوحدة الصغيرة

            ' Net sales amount is sales minus returns, in money terms, so it does not depend on
            ' the unit.
            it.NetSales = it.SalesAmount - it.ReturnAmount
            ' Average-cost mode values the net quantity at the card cost of a level-1 unit. For
            ' example, net 50 base units with priceFactor 10 and card cost 8 gives 50/10*8 = 40.
            ' Otherwise the line costs recorded on invoices are used, minus return costs.
            it.NetCost = If(chkAverageCost.Checked,
                Math.Round(netBase / priceFactor * it.CardCostPrice, 4),
                it.LineCost - it.ReturnCost)
            ' Converts the level-1 card price to the chosen unit. For example, price 100 with
            ' priceFactor 100 and factor 10 shows 100*10/100 = 10.
            row.Cells("colPrice").Value = Math.Round(it.CardSellingPrice * factor / priceFactor, 2)
            ' The sold quantity is shown gross. Returns appear in their own column, and only the
            ' money figures are net.
            row.Cells("colQty").Value = Math.Round(it.SoldBase / factor, 4)
            row.Cells("colReturned").Value = Math.Round(it.ReturnedBase / factor, 4)
            row.Cells("colStock").Value = Math.Round(it.StockBase / factor, 4)
            row.Cells("colSales").Value = Math.Round(it.NetSales, 2)
            row.Cells("colCost").Value = Math.Round(it.NetCost, 2)
            ' Profit is a percentage of net sales. For example, sales 200 and cost 150 give
            ' (200-150)/200*100 = 25. Zero sales shows 0 to avoid dividing by zero.
            row.Cells("colProfit").Value = If(it.NetSales <> 0, Math.Round((it.NetSales - it.NetCost) / it.NetSales * 100D, 2), 0D)
            row.Cells("colUnit").Value = ProductUnitHelper.GetUnitNameByLevel(it.Units, level)
            ' Average monthly consumption in the chosen unit. For example, net 90 base units,
            ' factor 1 and 1.5 months gives 60.
            row.Cells("colMonthly").Value = Math.Round(netBase / factor / months, 2)

            ' The color is applied after NetSales and NetCost are updated, because the loss test
            ' reads them.
            ApplyRowColor(row, it)
        Next
        ' Totals are recomputed from the ItemRows rather than from the rounded cell values.
        UpdateTotals()
    End Sub
    ' أحمر = خسارة صافية | برتقالي فاتح = ناقص | أصفر = رصيد صفر أو أقل
    Private Sub ApplyRowColor(row As DataGridViewRow, item As ItemRow)
        ' The shortage background takes precedence over the zero-stock background, so a product in
        ' shortage with no stock shows orange, not yellow.
        If item.InShortage Then
            row.DefaultCellStyle.BackColor = Color.FromArgb(255, 224, 178) ' نواقص (برتقالي فاتح)
        ElseIf item.StockBase <= 0 Then
            row.DefaultCellStyle.BackColor = Color.FromArgb(255, 245, 200) ' رصيد صفر أو أقل (أصفر)
        Else
            row.DefaultCellStyle.BackColor = Color.White
        End If
        ' A loss changes the text color and font independently of the background, so a row can be
        ' orange with a red bold font. Setting Font to Nothing goes back to the grid's inherited
        ' font.
        Dim lossNet = (item.NetSales - item.NetCost) < 0
        row.DefaultCellStyle.ForeColor = If(lossNet, Color.Firebrick, Color.Black)
        row.DefaultCellStyle.Font = If(lossNet, _lossFont, Nothing)
    End Sub
    ''' <summary>
    ''' Counts the rows and sums the unrounded NetSales and NetCost of every row with an ItemRow, so
    ''' the totals can differ in the last digit from the sum of the rounded cells.
    ''' </summary>
    Private Sub UpdateTotals()
        ' Rows come from the grid rather than from a stored list, so the totals always match what
        ' is displayed.
        Dim items = grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) GetRowItem(r)).Where(Function(i) i IsNot Nothing).ToList()
        Dim totalSales = items.Sum(Function(i) i.NetSales), totalCost = items.Sum(Function(i) i.NetCost)
        txtCount.Text = items.Count.ToString("N0")
        txtTotalSales.Text = totalSales.ToString("N2")
        txtTotalCost.Text = totalCost.ToString("N2")
        ' The overall margin uses the same formula as the row margin, applied to the summed
        ' totals. Zero total sales shows 0.00 %.
        txtTotalProfit.Text = If(totalSales <> 0, Math.Round((totalSales - totalCost) / totalSales * 100D, 2).ToString("0.00") & " %", "0.00 %")
    End Sub
    ''' <summary>
    ''' Lists every sale and return line of one product for the last run's period, pending flag and
    ''' warehouse, with quantities in the currently chosen unit, in a modal dialog.
    ''' </summary>
    Private Sub ShowDetails(item As ItemRow)
        If item Is Nothing Then Exit Sub
        ' The unit and factor are read now, so the dialog follows the current unit even if it
        ' changed after the search.
        Dim level = SelectedUnitLevel()
        Dim factor = ProductUnitHelper.GetFactorToSmall(item.Units, level)
        If factor <= 0 Then factor = 1
        ' The warehouse comes from the last run rather than from the combo, and its lock is
        ' checked again before the detail query.
        Dim wh = _lastWarehouseId
        If wh IsNot Nothing AndAlso Not WarehouseLockHelper.EnsureWarehouseUnlocked(Me, wh, Nothing) Then Exit Sub
        Dim dt As New DataTable()
        Try
            Using cn As New SqlConnection(cs)
                ' Sale lines and return lines are joined with UNION ALL into the same columns;
                ' ORDER BY 3 sorts by date. Return quantities and totals are negated, so they
                ' subtract visually. The returns branch takes the customer from the linked invoice
                ' and the employee from the return. Platform and salesman conditions come from the
                ' current combos, while dates, pending flag and warehouse come from the last run.
                Using cmd As New SqlCommand("SELECT N'بيع' AS [النوع], RTRIM(ISNULL(h.InvoiceNo,'')) AS [رقم الفاتورة], h.InvoiceDate AS [التاريخ],
 RTRIM(ISNULL(c.Name,N'')) AS [العميل], RTRIM(ISNULL(e.FullName,N'')) AS [الموظف],
 CAST(ISNULL(d.Qty,0) / @factor AS decimal(18,2)) AS [الكمية], RTRIM(ISNULL(d.UnitName,N'')) AS [وحدة البيع],
 CAST(ISNULL(d.SellingPrice,0) AS decimal(18,2)) AS [السعر], CAST(ISNULL(d.TotalAmount,0) AS decimal(18,2)) AS [الإجمالي],
 CASE WHEN h.InvoiceStatus = 3 THEN N'معلقة' ELSE N'' END AS [ملاحظة]
FROM dbo.Invoice_Product d JOIN dbo.InvoiceInfo h ON h.Inv_ID = d.InvoiceID
LEFT JOIN dbo.Customer c ON c.ID = h.CustomerID LEFT JOIN dbo.Employee e ON e.EmployeeID = h.EmployeeID
WHERE d.ProductID = @pid AND h.InvoiceDate >= @d1 AND h.InvoiceDate <= @d2
  AND (ISNULL(h.InvoiceStatus,1) = 1 OR (@pending = 1 AND h.InvoiceStatus = 3))
  AND (@wh IS NULL OR ISNULL(h.StoreID,0) = @wh) " & WarehouseLockHelper.GetHiddenWarehouseFilterSql(Me, "h.StoreID", Nothing) & PlatformFilterSql("h") & SalesmanFilterSql("h") & "
UNION ALL
SELECT N'مرتجع', RTRIM(CAST(ISNULL(sr.SRNo,'') AS nvarchar(50))), sr.[Date], RTRIM(ISNULL(c.Name,N'')), RTRIM(ISNULL(e.FullName,N'')),
 CAST(-ISNULL(r.BaseReturnQty, ISNULL(r.ReturnQty,0) * CASE WHEN ISNULL(r.UnitQty,0) > 0 THEN r.UnitQty ELSE 1 END) / @factor AS decimal(18,2)),
 RTRIM(ISNULL(r.UnitName,N'')), CAST(ISNULL(r.Price,0) AS decimal(18,2)), CAST(-ISNULL(r.TotalAmount,0) AS decimal(18,2)), N''
FROM dbo.SalesReturn_Join r JOIN dbo.SalesReturn sr ON sr.SR_ID = r.SalesReturnID
LEFT JOIN dbo.InvoiceInfo h ON h.Inv_ID = sr.SalesID
LEFT JOIN dbo.Customer c ON c.ID = h.CustomerID LEFT JOIN dbo.Employee e ON e.EmployeeID = sr.EmployeeID
WHERE r.ProductID = @pid AND sr.[Date] >= @d1 AND sr.[Date] <= @d2 AND (@wh IS NULL OR ISNULL(sr.StoreID,0) = @wh) " & WarehouseLockHelper.GetHiddenWarehouseFilterSql(Me, "sr.StoreID", Nothing) & PlatformFilterSql("h") & SalesmanFilterSql("h") & "
ORDER BY 3", cn)
                    ' These parameters are always added because the filter fragments above may
                    ' refer to them.
                    cmd.Parameters.Add("@platform", SqlDbType.NVarChar, 50).Value = SelectedPlatform()
                    cmd.Parameters.Add("@salesman", SqlDbType.Int).Value = SelectedSalesmanValue()
                    cmd.Parameters.Add("@pid", SqlDbType.Int).Value = item.ProductId
                    ' Declared precision and scale keep fractional unit factors such as 2.5 exact
                    ' when the quantities are divided in SQL.
                    cmd.Parameters.Add("@factor", SqlDbType.Decimal).Value = factor : cmd.Parameters("@factor").Precision = 18 : cmd.Parameters("@factor").Scale = 4
                    ' The dates from the last run keep the detail lines consistent with the totals
                    ' in the grid.
                    cmd.Parameters.Add("@d1", SqlDbType.DateTime).Value = _lastFrom
                    cmd.Parameters.Add("@d2", SqlDbType.DateTime).Value = _lastTo
                    cmd.Parameters.Add("@pending", SqlDbType.Int).Value = If(_lastPending, 1, 0)
                    cmd.Parameters.Add("@wh", SqlDbType.Int).Value = If(wh.HasValue, CType(wh.Value, Object), DBNull.Value)
                    Using da As New SqlDataAdapter(cmd)
                        da.Fill(dt)
                    End Using
                End Using
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try
        ' The dialog uses the form's font and right-to-left layout, and is disposed when it
        ' closes.
        Using dlg As New Form With {.Text = "تفاصيل مبيعات: " & item.Name, .Size = New Size(1000, 520), .StartPosition = FormStartPosition.CenterParent, .RightToLeft = RightToLeft.Yes, .RightToLeftLayout = True, .Font = Font, .KeyPreview = True}
            Dim detailGrid As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .RowHeadersVisible = False, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill, .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .BackgroundColor = Color.White}
            detailGrid.DataSource = dt
            Dim lblPeriod As New Label With {.Dock = DockStyle.Top, .Height = 30, .TextAlign = ContentAlignment.MiddleCenter, .Text = "الكمية بوحدة «" & ProductUnitHelper.GetUnitNameByLevel(item.Units, level) & "» — " & _lastPeriodCaption}
            dlg.Controls.Add(detailGrid)
            dlg.Controls.Add(lblPeriod)
            ' The date format and the return coloring can only be applied after binding has
            ' created the columns and rows. Column 0 holds the sale or return label that is
            ' tested.
            AddHandler detailGrid.DataBindingComplete, Sub()
                                                           If detailGrid.Columns.Contains("التاريخ") Then detailGrid.Columns("التاريخ").DefaultCellStyle.Format = "dd/MM/yyyy HH:mm"
                                                           For Each rw As DataGridViewRow In detailGrid.Rows
                                                               If Convert.ToString(rw.Cells(0).Value) = "مرتجع" Then rw.DefaultCellStyle.ForeColor = Color.Firebrick
                                                           Next
                                                       End Sub
            ' KeyPreview on the dialog lets Escape close it wherever the focus is.
            AddHandler dlg.KeyDown, Sub(s, e)
                                        If e.KeyCode = Keys.Escape Then dlg.Close()
                                    End Sub
            dlg.ShowDialog(Me)
        End Using
    End Sub
    ' ============================== طباعة ==============================
    Private Class PrintColumn
        ''' <summary>
        ''' Header text printed for the column.
        ''' </summary>
        Public Header As String
        ''' <summary>
        ''' Relative width. DrawPage scales the sum of all widths to the page's margin width.
        ''' </summary>
        Public Width As Single
        ''' <summary>
        ''' True for text columns, which are aligned according to their script. False for numeric
        ''' columns, which are always right-aligned.
        ''' </summary>
        Public IsText As Boolean
        Public GridColumn As String
    End Class
    ''' <summary>
    ''' Fixed print layout. Each entry takes the formatted text of the named grid column. The widths
    ''' add up to 698, and on A4 portrait with 30-unit margins (767 wide) each is scaled by about
    ''' 1.1.
    ''' </summary>
    Private ReadOnly _printColumns As New List(Of PrintColumn) From {
        New PrintColumn With {.Header = "الكود", .Width = 55.0F, .IsText = True, .GridColumn = "colCode"},
        New PrintColumn With {.Header = "الإسم", .Width = 182.0F, .IsText = True, .GridColumn = "colName"},
        New PrintColumn With {.Header = "الشركة", .Width = 85.0F, .IsText = True, .GridColumn = "colCompany"},
        New PrintColumn With {.Header = "الكمية", .Width = 48.0F, .GridColumn = "colQty"},
        New PrintColumn With {.Header = "المرتجع", .Width = 52.0F, .GridColumn = "colReturned"},
        New PrintColumn With {.Header = "الوحدة", .Width = 42.0F, .IsText = True, .GridColumn = "colUnit"},
        New PrintColumn With {.Header = "الرصيد", .Width = 48.0F, .GridColumn = "colStock"},
        New PrintColumn With {.Header = "إجمالي س.بيع", .Width = 72.0F, .GridColumn = "colSales"},
        New PrintColumn With {.Header = "التكلفة", .Width = 68.0F, .GridColumn = "colCost"},
        New PrintColumn With {.Header = "ربحية %", .Width = 46.0F, .GridColumn = "colProfit"}}
    ''' <summary>
    ''' Snapshot of the cell text, taken when printing starts, so later changes to the grid do not
    ''' change an open preview.
    ''' </summary>
    Private _printRows As List(Of String())
    ''' <summary>
    ''' Paging state shared by BeginPrint and DrawPage: the next row to print, the page being drawn
    ''' and the total page count.
    ''' </summary>
    Private _printIndex As Integer, _printPage As Integer, _printPageCount As Integer
    ''' <summary>
    ''' Header texts read once per print job, so every page shows the same values.
    ''' </summary>
    Private _printCompanyName As String = "", _printFilterText As String = ""
    ''' <summary>
    ''' Height of one data row in page units, also used to work out rows per page.
    ''' </summary>
    Private Const PrintRowHeight As Single = 17.0F
    Private Const PrintColumnHeaderHeight As Single = 28.0F
    ''' <summary>
    ''' Space kept at the top of each page for the company line, title, date line and filter
    ''' summary.
    ''' </summary>
    Private Const PrintHeaderHeight As Single = 108.0F
    Private Const PrintTotalsHeight As Single = 30.0F
    Private Const PrintFooterHeight As Single = 18.0F
    ''' <summary>
    ''' Prints the grid through a preview dialog on A4 portrait, using the saved report printer when
    ''' it is installed.
    ''' </summary>
    Private Sub PrintReport()
        If grid.Rows.Count = 0 Then Exit Sub
        ' Each row is stored as the strings the grid displays, so the print uses the same unit,
        ' rounding and formats as the screen.
        _printRows = New List(Of String())()
        For Each row As DataGridViewRow In grid.Rows
            Dim r = row
            _printRows.Add(_printColumns.Select(Function(c) Convert.ToString(r.Cells(c.GridColumn).FormattedValue)).ToArray())
        Next
        ' The company name and the filter summary are read before the preview opens, since
        ' DrawPage may run several times.
        _printCompanyName = ReadCompanyName() : _printFilterText = BuildFilterSummary()
        Try
            Using doc As New PrintDocument()
                doc.DocumentName = "مبيعات الأصناف"
                Dim defaultPrinter = ""
                ' A failure to read the saved printer name is ignored, and the default printer
                ' stays in use.
                Try : defaultPrinter = CompanySettingsHelper.GetPersistedReportPrinterName() : Catch : End Try
                ' The saved printer is applied only if it is among the installed printers.
                ' Otherwise the system default is kept.
                If defaultPrinter <> "" AndAlso Enumerable.Contains(Of String)(PrinterSettings.InstalledPrinters.Cast(Of String)(), defaultPrinter) Then doc.PrinterSettings.PrinterName = defaultPrinter
                Dim selectedSize As PaperSize = Nothing
                ' The printer's own A4 entry is preferred. When it has none, or listing sizes
                ' fails, a custom A4 of 827 by 1169 hundredths of an inch is used.
                Try : selectedSize = doc.PrinterSettings.PaperSizes.Cast(Of PaperSize)().FirstOrDefault(Function(p) p.Kind = PaperKind.A4) : Catch : End Try
                doc.DefaultPageSettings.PaperSize = If(selectedSize, New PaperSize("A4", 827, 1169))
                doc.DefaultPageSettings.Landscape = False
                doc.DefaultPageSettings.Margins = New Printing.Margins(30, 30, 30, 30)
                ' BeginPrint fires at the start of every rendering, both in the preview and when
                ' printing from it, so the counters start again from the first row each time.
                AddHandler doc.BeginPrint, Sub()
                                               _printIndex = 0
                                               _printPage = 0
                                               _printPageCount = CountPrintPages(doc.DefaultPageSettings)
                                           End Sub
                ' DrawPage draws one page per call and uses HasMorePages to ask for the next page.
                AddHandler doc.PrintPage, AddressOf DrawPage
                ' The preview shows the target printer in its title. Printing from the preview
                ' reuses the same document and handlers.
                Using preview As New Windows.Forms.PrintPreviewDialog() With {.Document = doc, .UseAntiAlias = True, .WindowState = FormWindowState.Maximized, .Text = "معاينة الطباعة — " & doc.PrinterSettings.PrinterName}
                    preview.ShowDialog(Me)
                End Using
            End Using
        Catch ex As Exception
            MessageBox.Show("تعذرت الطباعة: " & ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Reads the company name from the first Company row by ID. Any error gives an empty header
    ''' line instead of stopping the print.
    ''' </summary>
    Private Function ReadCompanyName() As String
        Try
            Using cn As New SqlConnection(cs), cmd As New SqlCommand("SELECT TOP 1 RTRIM(ISNULL(CompanyName,N'')) FROM dbo.Company ORDER BY ID", cn)
                cn.Open() : Return Convert.ToString(cmd.ExecuteScalar())
            End Using
        Catch : Return "" : End Try
    End Function
    ''' <summary>
    ''' Builds the one-line filter summary printed under the title. It always lists the warehouse
    ''' and unit, and lists other filters only when they are set.
    ''' </summary>
    Private Function BuildFilterSummary() As String
        Dim parts As New List(Of String)
        ' The warehouse name is shown only when a warehouse id is chosen; otherwise the all text
        ' is used.
        parts.Add("المخزن: " & If(WarehouseHelper.GetSelectedWarehouseId(cmbWarehouse).HasValue, WarehouseHelper.GetSelectedWarehouseName(cmbWarehouse), AllText))
        parts.Add("الوحدة: " & Convert.ToString(cmbUnit.SelectedItem))
        If cmbProductType.SelectedIndex > 0 Then parts.Add("نوع الصنف: " & Convert.ToString(cmbProductType.SelectedItem))
        If cmbCategory.SelectedIndex > 0 Then parts.Add("الفئة: " & Convert.ToString(cmbCategory.SelectedItem))
        ' The company is read again from the combo. Nothing (unmatched text) and an empty string
        ' (all companies) are both left out of the summary.
        Dim comp As String = ReportProductFilters.SelectedCompany(cmbCompany)
        If Not String.IsNullOrEmpty(comp) Then parts.Add("الشركة: " & comp)
        If txtSearch.Text.Trim() <> "" Then parts.Add("الصنف: " & txtSearch.Text.Trim())
        If chkEmployee.Checked Then parts.Add("الموظف: " & cmbEmployee.Text)
        If txtCustomer.Text.Trim() <> "" Then parts.Add("العميل: " & txtCustomer.Text.Trim())
        If SelectedPlatform() <> "" Then parts.Add("المنصة: " & SelectedPlatform())
        If Not IsDBNull(SelectedSalesmanValue()) Then parts.Add("المندوب: " & cmbSalesman.Text)
        For Each chk In New CheckBox() {chkPending, chkSoldWithoutStock, chkAverageCost, chkShortage, chkDrugs, chkNonDrugs, chkServices, chkAfterDiscount}
            If chk.Checked Then parts.Add(chk.Text)
        Next
        ' The parts are joined with an Arabic comma.
        Return "تم الاسترجاع حسب: " & String.Join(" ، ", parts)
    End Function
    ''' <summary>
    ''' Rows that fit on a page once the header and footer are reserved. For A4 portrait, 1169 - 60
    ''' - 108 - 18 = 983, and 983 / 17 gives 57 rows. The result is never below 1.
    ''' </summary>
    Private Function RowsPerPage(settings As PageSettings) As Integer
        ' Uses the full page bounds minus the margins, which is the height of the margin area that
        ' DrawPage draws into.
        Dim usable As Single = CSng(settings.Bounds.Height - settings.Margins.Top - settings.Margins.Bottom) - PrintHeaderHeight - PrintFooterHeight
        Return Math.Max(1, CInt(Math.Floor(usable / PrintRowHeight)))
    End Function
    ''' <summary>
    ''' Counts pages from rows per page, adding a page when the totals block would not fit under the
    ''' last page's rows.
    ''' </summary>
    Private Function CountPrintPages(settings As PageSettings) As Integer
        Dim perPage = RowsPerPage(settings)
        ' An empty snapshot still counts as one page, although PrintReport exits earlier when the
        ' grid is empty.
        Dim totalPages = Math.Max(1, CInt(Math.Ceiling(CDbl(_printRows.Count) / perPage)))
        ' For example, 120 rows at 57 per page gives 3 pages, and the last page holds 120 - 114 =
        ' 6 rows.
        Dim lastPageRows = _printRows.Count - (totalPages - 1) * perPage
        ' With 114 rows the last page holds 57 rows, and 57*17 + 30 is more than 57*17, so a
        ' fourth page is added that holds only the totals.
        If lastPageRows * PrintRowHeight + PrintTotalsHeight > perPage * PrintRowHeight Then totalPages += 1
        Return totalPages
    End Function
    ''' <summary>
    ''' True when the text contains any character of the Arabic Unicode block (U+0600 to U+06FF). It
    ''' decides whether a text cell is drawn right-to-left.
    ''' </summary>
    Private Shared Function HasArabic(text As String) As Boolean
        Return Not String.IsNullOrEmpty(text) AndAlso text.Any(Function(ch) ch >= ChrW(&H600) AndAlso ch <= ChrW(&H6FF))
    End Function
    ''' <summary>
    ''' Draws one page: the header, the column header row, up to RowsPerPage data rows, the totals
    ''' on the final page only, and the page-number footer.
    ''' </summary>
    Private Sub DrawPage(sender As Object, e As PrintPageEventArgs)
        ' The page number is incremented first, so it is 1 on the first page and can be compared
        ' directly with _printPageCount.
        _printPage += 1
        Dim g As Graphics = e.Graphics, b As Rectangle = e.MarginBounds
        ' Scale factor from the relative column widths to the margin width, so the columns always
        ' span the full printable width.
        Dim scale As Single = b.Width / _printColumns.Sum(Function(c) c.Width)
        ' Fonts are created and disposed for each page, so nothing from GDI+ stays alive after
        ' printing.
        Using largeFont As New Font("Tahoma", 14.0F, FontStyle.Bold), headerInfoFont As New Font("Tahoma", 10.0F, FontStyle.Bold), infoFont As New Font("Tahoma", 7.0F),
            cellFont As New Font("Tahoma", 7.5F), headerFont As New Font("Tahoma", 8.0F, FontStyle.Bold)
            ' cc centers a single line, cf centers with wrapping for headers, cr aligns
            ' right-to-left text to the right, cl aligns left-to-right text to the left, and ce
            ' right-aligns numbers.
            Using cc As New StringFormat() With {.FormatFlags = StringFormatFlags.DirectionRightToLeft Or StringFormatFlags.NoWrap, .Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center, .Trimming = StringTrimming.EllipsisCharacter},
                cf As New StringFormat() With {.FormatFlags = StringFormatFlags.DirectionRightToLeft, .Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center},
                cr As New StringFormat() With {.FormatFlags = StringFormatFlags.DirectionRightToLeft Or StringFormatFlags.NoWrap, .Alignment = StringAlignment.Near, .LineAlignment = StringAlignment.Center, .Trimming = StringTrimming.EllipsisCharacter},
                cl As New StringFormat() With {.FormatFlags = StringFormatFlags.NoWrap, .Alignment = StringAlignment.Near, .LineAlignment = StringAlignment.Center, .Trimming = StringTrimming.EllipsisCharacter},
                ce As New StringFormat() With {.FormatFlags = StringFormatFlags.NoWrap, .Alignment = StringAlignment.Far, .LineAlignment = StringAlignment.Center},
                borderPen As New Pen(Color.Black, 0.6F), headerPen As New Pen(Color.Black, 1.2F), headerBrush As New SolidBrush(Color.FromArgb(225, 225, 225))
                ' ===== header =====
                Dim y As Single = b.Top
                ' The company name and the print time share the first line: the name is aligned
                ' right, the time is aligned left.
                g.DrawString(_printCompanyName, headerInfoFont, Brushes.Black, New RectangleF(b.Left, y, b.Width, 18), cr)
                g.DrawString(Date.Now.ToString("yyyy/MM/dd HH:mm"), infoFont, Brushes.Black, New RectangleF(b.Left, y, 150, 18), cl)
                y += 18
                ' The title line is centered and 26 units tall.
                g.DrawString("مبيعات الأصناف", largeFont, Brushes.Black, New RectangleF(b.Left, y, b.Width, 26), cc)
                y += 26
                ' صف التواريخ: "من [تاريخ] إلى [تاريخ]" بدون فاصلة
                Dim dateParts As String() = {"من", _lastFrom.ToString("yyyy/MM/dd  HH:mm"), "إلى", _lastTo.ToString("yyyy/MM/dd  HH:mm")}
                ' Gaps after each part: small gaps after the two labels, a wide gap between the
                ' from-date and the to label, and none after the last part.
                Dim gaps As Single() = {8.0F, 40.0F, 8.0F, 0.0F}
                ' Each part is measured in the font it is drawn with, so the centering below is
                ' exact.
                Dim partWidths As Single() = dateParts.Select(Function(p) g.MeasureString(p, headerInfoFont).Width).ToArray()
                ' Starts at the right edge of a block that holds all parts and gaps and is
                ' centered in the margin width. Each step moves left by a part's width, draws it,
                ' then moves by its gap, so the parts read right to left.
                Dim dateX As Single = b.Left + (b.Width + partWidths.Sum() + gaps.Sum()) / 2.0F
                For di As Integer = 0 To dateParts.Length - 1
                    dateX -= partWidths(di)
                    ' Even indexes are Arabic labels and are drawn right-to-left. Odd indexes are
                    ' dates and are drawn left-to-right. Each box is 2 units wider than measured
                    ' so no character is clipped.
                    g.DrawString(dateParts(di), headerInfoFont, Brushes.Black, New RectangleF(dateX, y, partWidths(di) + 2.0F, 18), If(di Mod 2 = 0, cr, cl))
                    dateX -= gaps(di)
                Next
                y += 18
                ' The filter summary uses the small font on a single centered line, and is cut
                ' with an ellipsis if it is too long.
                g.DrawString(_printFilterText, infoFont, Brushes.Black, New RectangleF(b.Left, y, b.Width, 12), cc)
                y += 18
                ' ===== grid =====
                Dim drawRow As Action(Of IList(Of String), Boolean) = Sub(cells, isHeader)
                                                                          ' Columns are placed from the right margin towards
                                                                          ' the left, matching the right-to-left screen grid.
                                                                          ' The y variable is shared and moves down by one row
                                                                          ' height after each row.
                                                                          Dim right As Single = b.Right, rowHeight As Single = If(isHeader, PrintColumnHeaderHeight, PrintRowHeight)
                                                                          For colIndex As Integer = 0 To _printColumns.Count - 1
                                                                              ' Each column's relative width is scaled so the
                                                                              ' columns fill the margin width exactly.
                                                                              Dim totalWidth = _printColumns(colIndex).Width * scale
                                                                              Dim cellRect = New RectangleF(right - totalWidth, y, totalWidth, rowHeight)
                                                                              If isHeader Then
                                                                                  g.FillRectangle(headerBrush, cellRect)
                                                                              End If
                                                                              g.DrawRectangle(borderPen, cellRect.X, cellRect.Y, cellRect.Width, cellRect.Height)
                                                                              Dim textRect = New RectangleF(cellRect.X + 2, cellRect.Y, cellRect.Width - 4, cellRect.Height)
                                                                              ' Missing cell text is drawn as an empty string.
                                                                              Dim text As String = If(cells(colIndex), "")
                                                                              If isHeader Then
                                                                                  g.DrawString(text, headerFont, Brushes.Black, textRect, cf)
                                                                              ElseIf Not _printColumns(colIndex).IsText Then
                                                                                  ' Numeric columns are always right-aligned whatever
                                                                                  ' their content.
                                                                                  g.DrawString(text, cellFont, Brushes.Black, textRect, ce)
                                                                              ElseIf HasArabic(text) Then
                                                                                  ' Text columns are drawn right-to-left only when
                                                                                  ' they contain Arabic; codes and Latin names are
                                                                                  ' aligned left.
                                                                                  g.DrawString(text, cellFont, Brushes.Black, textRect, cr)
                                                                              Else
                                                                                  g.DrawString(text, cellFont, Brushes.Black, textRect, cl)
                                                                              End If
                                                                              ' The right edge moves left past the column just
                                                                              ' drawn.
                                                                              right -= totalWidth
                                                                          Next
                                                                          ' Each row moves the drawing position down by its
                                                                          ' own height, 28 for the header and 17 for data
                                                                          ' rows.
                                                                          y += rowHeight
                                                                      End Sub
                ' ===== رؤوس الأعمدة =====
                drawRow(_printColumns.Select(Function(c) c.Header).ToList(), True)
                ' Rows per page are taken from this page's settings, the same calculation
                ' CountPrintPages used.
                Dim perPage = RowsPerPage(e.PageSettings)
                Dim r = 0
                ' Prints from where the last page stopped and ends either when the rows run out or
                ' when the page is full.
                While _printIndex < _printRows.Count AndAlso r < perPage
                    drawRow(_printRows(_printIndex), False) : _printIndex += 1 : r += 1
                End While
                ' Totals are drawn only when every row is printed and this is the last counted
                ' page. When CountPrintPages added a page for them, the page before it ends
                ' without totals.
                If _printIndex >= _printRows.Count AndAlso _printPage >= _printPageCount Then
                    y += 6
                    ' Eight cells alternate captions and values, copied from the on-screen totals
                    ' boxes at drawing time.
                    Dim totalItem As String() = {"عدد الأصناف", txtCount.Text, "إجمالي البيع", txtTotalSales.Text, "التكلفة", txtTotalCost.Text, "الربحية", txtTotalProfit.Text}
                    ' The eight cells share the margin width equally.
                    Dim cellWidth As Single = CSng(b.Width / totalItem.Length)
                    For i_cell As Integer = 0 To totalItem.Length - 1
                        ' Cells are laid out from the right, so each caption sits to the right of
                        ' its value.
                        Dim r2 = New RectangleF(b.Right - (i_cell + 1) * cellWidth, y, cellWidth, 20)
                        ' Caption cells (even indexes) get the grey fill; value cells stay white.
                        If i_cell Mod 2 = 0 Then g.FillRectangle(headerBrush, r2)
                        g.DrawRectangle(headerPen, r2.X, r2.Y, r2.Width, r2.Height)
                        g.DrawString(totalItem(i_cell), headerFont, Brushes.Black, r2, cc)
                    Next
                End If
                ' ===== footer =====
                g.DrawString("صفحة " & _printPage.ToString() & " من " & _printPageCount.ToString(), infoFont, Brushes.Black, New RectangleF(b.Left, b.Bottom - PrintFooterHeight + 4, b.Width, 14), cc)
                ' Asks for another page until the counted total is reached, so paging depends on
                ' the page count and not only on the remaining rows.
                e.HasMorePages = _printPage < _printPageCount
            End Using
        End Using
    End Sub
    ' صف واحد لكل صنف
    Private Class ItemRow
        ''' <summary>
        ''' Product id. Used for details, card editing and the shortage list.
        ''' </summary>
        Public ProductId As Integer
        ''' <summary>
        ''' Fixed text shown in the grid and copied into the print snapshot.
        ''' </summary>
        Public Code As String, Name As String, Company As String
        ''' <summary>
        ''' Unit names and quantities. The unit helper turns these into factors between levels.
        ''' </summary>
        Public Units As ProductUnitHelper.ProductUnitInfo
        ''' <summary>
        ''' Card price of one level-1 unit. RefreshUnitColumns converts it to the chosen unit.
        ''' </summary>
        Public CardSellingPrice As Decimal
        ''' <summary>
        ''' Card cost of one level-1 unit. It is used only in average-cost mode.
        ''' </summary>
        Public CardCostPrice As Decimal
        ''' <summary>
        ''' Reorder point as stored on the card. It is shown without any unit conversion.
        ''' </summary>
        Public ReorderPoint As Decimal
        Public Category As String
        Public IsService As Boolean
        ''' <summary>
        ''' Gross sold quantity before returns. The chosen unit is applied only for display.
        ''' </summary>
        Public SoldBase As Decimal        ' كمية البيع بالوحدة الصغيرة
        Public ReturnedBase As Decimal    ' المرتجع بالوحدة الصغيرة
        Public SalesAmount As Decimal     ' إجمالي س.البيع (حسب الخيار)
        Public ReturnAmount As Decimal    ' مرتجع قيمتي
        Public LineCost As Decimal        ' إجمالي التكلفة
        Public ReturnCost As Decimal      ' مرتجع تكلفة
        ''' <summary>
        ''' Stock summed from the stock movements for the warehouse filter. Zero or below gives the
        ''' yellow background.
        ''' </summary>
        Public StockBase As Decimal       ' الرصيد بالوحدة الصغيرة
        ' محسوبات الوحدة المختارة (بتتحدث في RefreshUnitColumns)
        Public NetSales As Decimal        ' صافي إجمالي س.البيع
        ''' <summary>
        ''' Net sales minus this value decides the loss coloring and the profit percentage.
        ''' </summary>
        Public NetCost As Decimal         ' صافي إجمالي التكلفة
        ''' <summary>
        ''' Set from the open shortage list by the query, and set to true here after a successful
        ''' add, so colors can update without re-querying.
        ''' </summary>
        Public InShortage As Boolean
    End Class
End Class
