' Builds a right-to-left report form that lists stock transfers in a date range, combining direct
' warehouse-to-warehouse transfers with branch stock vouchers sent from this node. LoadReport
' queries one or both sources on a single connection and reads every product line into
' TransferLine objects through ReadLines. It then filters those lines by status in memory and
' keeps them in _lines, which every view reads. ShowRows shows one row per document, ShowItems
' expands the selected document into its products, and ShowPrintRows lists all lines per source
' warehouse with subtotals; the last two convert quantities to the unit chosen in cmbUnit. Prices
' missing from the rows are fetched per product and cached in two dictionaries shared by all views
' and totals.
Imports System.Data.SqlClient

''' <summary>
''' تقرير تحويلات المخازن في فترة زمنية — أذون الصرف من فرعي أو
''' التحويل المباشر بين مخزني نفس الكيان بالسعر.
''' </summary>
Public Class frmStockTransfersReport
    Inherits Form

    Private ReadOnly dtpFrom, dtpTo As DateTimePicker
    Private ReadOnly cmbFrom, cmbTo As ComboBox
    Private ReadOnly txtItem, txtSerial As TextBox
    Private ReadOnly cmbUnit As ComboBox
    Private ReadOnly chkDirect, chkVouchers As CheckBox
    Private ReadOnly btnSearch As Button
    Private ReadOnly cmbStatus As ComboBox
    ''' <summary>
    ''' These values are the item indexes of cmbStatus, filled in the constructor in the same order,
    ''' so MatchesStatus can compare SelectedIndex against them directly.
    ''' </summary>
    Private Const StatusAll As Integer = 0
    Private Const StatusReceived As Integer = 1
    Private Const StatusNotReceived As Integer = 2
    Private Const StatusRejected As Integer = 3

    Private ReadOnly tabs As TabControl
    Private ReadOnly tabMain, tabPrint As TabPage
    Private ReadOnly grid, gridItems, gridPrint As DataGridView
    Private ReadOnly lblCount, lblItemsCount, lblBuy, lblSell, lblItems As Label
    Private ReadOnly btnPrint, btnExcel, btnClose As Button

    ''' <summary>
    ''' Lines from the last successful search after the status filter; ShowRows, ShowItems,
    ''' ShowPrintRows and UpdateTotals all read from it, so it must be replaced before any of them
    ''' is called.
    ''' </summary>
    Private _lines As New List(Of TransferLine)
    ''' <summary>
    ''' Set when a grid gains focus; the Excel handler reads it to tell which of the two grids on
    ''' the main tab was used last.
    ''' </summary>
    Private _itemsGridActive As Boolean
    ''' <summary>
    ''' Per-product fallback cost for lines whose query returned no cost, keyed by ProductID;
    ''' nothing in this form clears it, so a product is looked up at most once per form lifetime.
    ''' </summary>
    Private ReadOnly _baseCost As New Dictionary(Of Integer, Decimal)
    ''' <summary>
    ''' Per-product base selling price keyed by ProductID, filled on first use by BaseSellOf and
    ''' never cleared here.
    ''' </summary>
    Private ReadOnly _baseSell As New Dictionary(Of Integer, Decimal)

    ''' <summary>
    ''' Combo item for a place filter: WarehouseID above zero means a warehouse, NodeID zero or
    ''' above means a branch node (zero is the administration), and the defaults of 0 and -1
    ''' together mean no filter.
    ''' </summary>
    Private Class Destination
        Public Property WarehouseID As Integer
        Public Property NodeID As Integer = -1
        Public Property Text As String = ""
        Public Overrides Function ToString() As String
            Return Text
        End Function
    End Class

    ''' <summary>
    ''' One product line of one transfer document; BaseQty is in the base unit, BaseCost is empty
    ''' for direct transfers, and Status holds the display text produced by the SQL, which
    ''' MatchesStatus and DocKey compare against.
    ''' </summary>
    Private Class TransferLine
        Public FromWarehouse As String = ""
        Public DocDate As Date
        Public DocNo As String = ""
        Public ToText As String = ""
        Public ProductId As Integer
        Public Code As String = ""
        Public Name As String = ""
        Public Expiry As Date?
        Public BaseQty As Decimal
        Public BaseCost As Decimal?
        Public User As String = ""
        Public Status As String = ""
    End Class

    ''' <summary>
    ''' Creates and lays out every control, sets the default filters, and wires the handlers; places
    ''' are loaded later in the Load event so a database error shows a message instead of failing
    ''' construction.
    ''' </summary>
    Public Sub New()
        dtpFrom = New DateTimePicker With {.Width = 150, .Format = DateTimePickerFormat.Custom, .CustomFormat = "yyyy/MM/dd HH:mm"}
        dtpTo = New DateTimePicker With {.Width = 150, .Format = DateTimePickerFormat.Custom, .CustomFormat = "yyyy/MM/dd HH:mm"}
        cmbFrom = New ComboBox With {.Width = 180, .DropDownStyle = ComboBoxStyle.DropDownList}
        cmbTo = New ComboBox With {.Width = 180, .DropDownStyle = ComboBoxStyle.DropDownList}
        txtItem = New TextBox With {.Width = 170}
        cmbUnit = New ComboBox With {.Width = 90, .DropDownStyle = ComboBoxStyle.DropDownList}
        txtSerial = New TextBox With {.Width = 110}
        chkDirect = New CheckBox With {.Text = "تحويل مباشر", .AutoSize = True, .Checked = True}
        chkVouchers = New CheckBox With {.Text = "أذون صرف", .AutoSize = True, .Checked = True}
        btnSearch = New Button With {.Text = "بحث", .Width = 110, .Height = 32, .BackColor = Color.Gold, .FlatStyle = FlatStyle.Flat}
        cmbStatus = New ComboBox With {.Width = 130, .DropDownStyle = ComboBoxStyle.DropDownList}
        tabs = New TabControl With {.Dock = DockStyle.Fill, .RightToLeftLayout = True}
        tabMain = New TabPage("التحويلات")
        tabPrint = New TabPage("الطباعة")
        grid = PurchaseReportCommon.NewReportGrid()
        gridItems = PurchaseReportCommon.NewReportGrid()
        gridPrint = PurchaseReportCommon.NewReportGrid()
        lblCount = New Label With {.AutoSize = True, .Margin = New Padding(24, 10, 6, 0), .Font = New Font("Tahoma", 10, FontStyle.Bold)}
        lblItemsCount = New Label With {.AutoSize = True, .Margin = New Padding(14, 10, 6, 0), .Font = New Font("Tahoma", 10, FontStyle.Bold)}
        lblBuy = New Label With {.AutoSize = True, .Margin = New Padding(14, 10, 6, 0), .Font = New Font("Tahoma", 10, FontStyle.Bold), .ForeColor = Color.DarkRed}
        lblSell = New Label With {.AutoSize = True, .Margin = New Padding(14, 10, 6, 0), .Font = New Font("Tahoma", 10, FontStyle.Bold), .ForeColor = Color.Navy}
        lblItems = New Label With {.Dock = DockStyle.Top, .Height = 26, .Font = New Font("Tahoma", 10, FontStyle.Bold),
            .TextAlign = ContentAlignment.MiddleRight, .Padding = New Padding(8, 0, 8, 0),
            .BackColor = Color.FromArgb(225, 235, 245)}
        btnPrint = New Button With {.Text = "طباعة", .Width = 100, .Height = 32}
        btnExcel = New Button With {.Text = "تصدير Excel", .Width = 110, .Height = 32}
        btnClose = New Button With {.Text = "إغلاق", .Width = 100, .Height = 32}

        Text = "تحويلات المخازن في الفترة"
        Size = New Size(1350, 740)
        MinimumSize = New Size(1000, 520)
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        Font = New Font("Tahoma", 9.5F)
        BackColor = Color.White

        Dim fields As New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink,
            .Padding = New Padding(8, 6, 8, 4), .WrapContents = True, .BackColor = Color.FromArgb(245, 247, 250)}
        PurchaseReportCommon.AddReportField(fields, "من", dtpFrom)
        PurchaseReportCommon.AddReportField(fields, "إلى", dtpTo)
        PurchaseReportCommon.AddReportField(fields, "من المخزن", cmbFrom)
        PurchaseReportCommon.AddReportField(fields, "إلى المخزن", cmbTo)
        ' Starts a new row of filters after the destination combo, so dates and places sit on the
        ' first row and the item filters on the second.
        fields.SetFlowBreak(cmbTo, True)
        PurchaseReportCommon.AddReportField(fields, "كود / إسم الصنف", txtItem)
        PurchaseReportCommon.AddReportField(fields, "الوحدة", cmbUnit)
        PurchaseReportCommon.AddReportField(fields, "مسلسل", txtSerial)
        PurchaseReportCommon.AddReportField(fields, "حالة الإذن", cmbStatus)
        For Each chk In {chkDirect, chkVouchers}
            chk.Margin = New Padding(12, 8, 4, 4)
            fields.Controls.Add(chk)
        Next
        btnSearch.Margin = New Padding(24, 2, 4, 2)
        fields.Controls.Add(btnSearch)

        Dim bottom As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 46, .Padding = New Padding(8, 6, 8, 0), .BackColor = Color.FromArgb(220, 235, 250)}
        bottom.Controls.AddRange({btnPrint, btnExcel, btnClose, lblCount, lblItemsCount, lblBuy, lblSell})

        ' صفوف المستندات بالأعلى، الأصناف بالأسفل
        Dim split As New SplitContainer With {.Dock = DockStyle.Fill, .Orientation = Orientation.Horizontal}
        split.Panel1.Controls.Add(grid)
        split.Panel2.Controls.Add(gridItems)
        split.Panel2.Controls.Add(lblItems)
        ' gridItems was added to Panel2 before lblItems; bringing it to the front of the z-order
        ' lets the top-docked label take its strip first.
        gridItems.BringToFront()
        ' Keeps the splitter at 45% of the height on every layout, e.g. a height of 600 gives a
        ' distance of 270; small heights are left alone and any exception from setting the
        ' distance is swallowed.
        AddHandler split.Layout, Sub()
                                     Try
                                         If split.Height > 240 Then
                                             split.SplitterDistance = CInt(split.Height * 0.45)
                                         End If
                                     Catch
                                     End Try
                                 End Sub
        tabMain.Controls.Add(split)
        tabPrint.Controls.Add(gridPrint)
        tabs.TabPages.Add(tabMain)
        tabs.TabPages.Add(tabPrint)

        Controls.Add(tabs)
        Controls.Add(bottom)
        Controls.Add(fields)
        Controls.Add(PurchaseReportCommon.NewReportTitle("تقرير تحويلات المخازن في الفترة"))
        ' The tab control was added first, so it would be docked last anyway; bringing it to the
        ' front keeps it filling only the space left by the title, the filter panel and the bottom
        ' bar.
        tabs.BringToFront()

        dtpFrom.Value = Date.Today
        ' The default range covers today from 00:00 to 23:59, e.g. a start of 2024/05/10 00:00
        ' gives an end of 2024/05/10 23:59.
        dtpTo.Value = Date.Today.AddDays(1).AddMinutes(-1)
        ' The unit order matters: ShowItems and ShowPrintRows use SelectedIndex + 1 as the unit
        ' level passed to ProductUnitHelper.
        cmbUnit.Items.AddRange(New Object() {"كبرى", "متوسطة", "صغرى"})
        cmbUnit.SelectedIndex = 0
        cmbStatus.Items.AddRange(New Object() {"الكل", "تم الاستلام", "لم يتم الاستلام", "مرفوض"})
        cmbStatus.SelectedIndex = StatusAll
        BuildColumns()
        ' Called with an empty list so the count and total labels show zeros before the first
        ' search.
        UpdateTotals(New List(Of TransferLine))

        AcceptButton = btnSearch
        AddHandler btnSearch.Click, Sub() LoadReport()
        AddHandler btnClose.Click, Sub() Close()
        ' The button takes the focus when clicked, so the grid entered last tells which one to export.
        AddHandler gridItems.Enter, Sub() _itemsGridActive = True
        AddHandler grid.Enter, Sub() _itemsGridActive = False
        AddHandler btnExcel.Click, Sub()
                                       ' The print tab exports its own grid; on the main tab the
                                       ' items grid wins only if it was entered last and has rows,
                                       ' otherwise the documents grid is exported.
                                       Dim activeGrid = If(tabs.SelectedTab Is tabPrint, gridPrint, If(_itemsGridActive AndAlso gridItems.Rows.Count > 0, gridItems, grid))
                                       If activeGrid.Rows.Count > 0 Then ModFunc.ExportExcel(activeGrid)
                                   End Sub
        AddHandler btnPrint.Click, Sub() PurchaseReportCommon.PrintReportGrid(Me, gridPrint, "تحويلات المخازن في الفترة", BuildSubTitle())
        ' Changing the unit only rescales displayed quantities and unit prices, so the documents
        ' grid and the labels, which use base quantities, are not rebuilt.
        AddHandler cmbUnit.SelectedIndexChanged, Sub()
                                                     ShowItems()
                                                     ShowPrintRows()
                                                 End Sub
        ' Mono raises SelectionChanged while the closed screen is disposed, after the items grid is gone.
        AddHandler grid.SelectionChanged, Sub() If Not Disposing Then ShowItems()
        AddHandler Load, Sub()
                             Try
                                 LoadPlaces()
                             Catch ex As Exception
                                 MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                             End Try
                         End Sub
    End Sub

    Public Sub Reset()
    End Sub

    ''' <summary>
    ''' Fills both place combos with "All" at index 0 followed by this node's warehouses; only cmbTo
    ''' also gets the administration and sibling branch nodes, so a source filter is always a
    ''' warehouse.
    ''' </summary>
    Private Sub LoadPlaces()
        ' Runs the schema check before reading the warehouses so the helper's tables are in place
        ' for the queries in LoadReport.
        BranchStockTransferHelper.EnsureBranchStockTransferSchema(ModCS.cs)
        Dim dt = BranchStockTransferHelper.GetMyStockWarehouses(ModCS.cs)
        cmbFrom.Items.Clear() : cmbTo.Items.Clear()
        cmbFrom.Items.Add(New Destination With {.Text = "الكل"})
        cmbTo.Items.Add(New Destination With {.Text = "الكل"})
        For Each row As DataRow In dt.Rows
            Dim id = Convert.ToInt32(row("WarehouseID"))
            Dim name As String = Convert.ToString(row("WarehouseName")).Trim()
            cmbFrom.Items.Add(New Destination With {.WarehouseID = id, .Text = name})
            cmbTo.Items.Add(New Destination With {.WarehouseID = id, .Text = name})
        Next
        For Each dst In BranchCashTransferHelper.GetTransferDestinations(ModCS.cs) 'الإدارة + الفروع الشقيقة
            ' NodeID 0 is labelled as the administration, matching the SQL CASE in the voucher
            ' query; for other nodes any existing branch prefix is stripped before adding it, so
            ' the prefix is never doubled.
            cmbTo.Items.Add(New Destination With {.NodeID = dst.NodeID, .Text = If(dst.NodeID = 0, "الإدارة", "فرع: " & dst.Name.Replace("فرع: ", ""))})
        Next
        cmbFrom.SelectedIndex = 0 : cmbTo.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' أعمدة الرئيسي (صف لكل مستند) وأعمدة الأصناف والطباعة — نفس تقرير المشتريات.
    ''' </summary>
    Private Sub BuildColumns()
        ' The three grids are built independently; ShowRows, ShowItems and ShowPrintRows add cells
        ' positionally, so the column order here must match the order of values they pass to
        ' Rows.Add.
        grid.Columns.Clear()
        PurchaseReportCommon.AddReportColumn(grid, "colDate", "التاريخ", 120, "")
        PurchaseReportCommon.AddReportColumn(grid, "colNo", "المسلسل", 100, "")
        PurchaseReportCommon.AddReportColumn(grid, "colKind", "النوع", 85, "")
        PurchaseReportCommon.AddReportColumn(grid, "colFrom", "من مخزن", 130, "")
        PurchaseReportCommon.AddReportColumn(grid, "colTo", "إلى مخزن", 150, "")
        PurchaseReportCommon.AddReportColumn(grid, "colItems", "عدد الأصناف", 85, "N0")
        PurchaseReportCommon.AddReportColumn(grid, "colBuyTotal", "إجمالي س.شراء", 110, "N2")
        PurchaseReportCommon.AddReportColumn(grid, "colSellTotal", "إجمالي س.البيع", 110, "N2")
        PurchaseReportCommon.AddReportColumn(grid, "colUser", "المستخدم", 110, "")
        PurchaseReportCommon.AddReportColumn(grid, "colStatus", "الحالة", 90, "")
        grid.Columns("colTo").AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill

        gridItems.Columns.Clear()
        PurchaseReportCommon.AddReportColumn(gridItems, "colCode", "ك.صنف", 80, "")
        PurchaseReportCommon.AddReportColumn(gridItems, "colName", "الصنف", 260, "")
        PurchaseReportCommon.AddReportColumn(gridItems, "colQty", "الكمية", 75, "0.###")
        PurchaseReportCommon.AddReportColumn(gridItems, "colUnit", "الوحدة", 65, "")
        PurchaseReportCommon.AddReportColumn(gridItems, "colExpiry", "ت.صلاحية", 80, "")
        PurchaseReportCommon.AddReportColumn(gridItems, "colBuy", "س.شراء", 85, "N2")
        PurchaseReportCommon.AddReportColumn(gridItems, "colSell", "س.البيع", 85, "N2")
        PurchaseReportCommon.AddReportColumn(gridItems, "colBuyTotal", "إجمالي س.شراء", 105, "N2")
        PurchaseReportCommon.AddReportColumn(gridItems, "colSellTotal", "إجمالي س.البيع", 105, "N2")
        gridItems.Columns("colName").AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        gridItems.Columns("colName").MinimumWidth = 180

        gridPrint.Columns.Clear()
        PurchaseReportCommon.AddReportColumn(gridPrint, "colDate", "التاريخ", 120, "")
        PurchaseReportCommon.AddReportColumn(gridPrint, "colNo", "المسلسل", 95, "")
        PurchaseReportCommon.AddReportColumn(gridPrint, "colTo", "إلى مخزن", 120, "")
        PurchaseReportCommon.AddReportColumn(gridPrint, "colCode", "ك.صنف", 75, "")
        PurchaseReportCommon.AddReportColumn(gridPrint, "colName", "الصنف", 230, "")
        PurchaseReportCommon.AddReportColumn(gridPrint, "colQty", "الكمية", 70, "0.###")
        PurchaseReportCommon.AddReportColumn(gridPrint, "colUnit", "الوحدة", 60, "")
        PurchaseReportCommon.AddReportColumn(gridPrint, "colExpiry", "ت.صلاحية", 75, "")
        PurchaseReportCommon.AddReportColumn(gridPrint, "colBuy", "س.شراء", 80, "N2")
        PurchaseReportCommon.AddReportColumn(gridPrint, "colSell", "س.البيع", 80, "N2")
        PurchaseReportCommon.AddReportColumn(gridPrint, "colBuyTotal", "إجمالي س.شراء", 100, "N2")
        PurchaseReportCommon.AddReportColumn(gridPrint, "colSellTotal", "إجمالي س.البيع", 100, "N2")
        PurchaseReportCommon.AddReportColumn(gridPrint, "colUser", "المستخدم", 100, "")
        PurchaseReportCommon.AddReportColumn(gridPrint, "colStatus", "الحالة", 80, "")
        gridPrint.Columns("colName").AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        gridPrint.Columns("colName").MinimumWidth = 160
    End Sub

    ''' <summary>
    ''' Applied in memory after both queries; "Received" also accepts direct transfers, whose status
    ''' is always the direct label, while a status code the SQL CASE left untranslated passes only
    ''' under "All".
    ''' </summary>
    Private Function MatchesStatus(line As TransferLine) As Boolean
        Select Case cmbStatus.SelectedIndex
            Case StatusReceived : Return line.Status = "اتستلم" OrElse line.Status = "اتستلم جزء" OrElse line.Status = "مباشر"
            Case StatusNotReceived : Return line.Status = "في الطريق"
            Case StatusRejected : Return line.Status = "اترفض"
            Case Else : Return True
        End Select
    End Function

    ''' <summary>
    ''' Counts documents by DocKey and products by distinct ProductID, and rounds each line total to
    ''' 2 decimals before summing, e.g. quantity 2 at cost 1.2345 adds 2.47; ShowPrintRows rounds
    ''' the same way, so its grand total equals these labels.
    ''' </summary>
    Private Sub UpdateTotals(lines As List(Of TransferLine))
        lblCount.Text = "عدد الأذون: " & lines.Select(Function(l) DocKey(l)).Distinct().Count().ToString("N0")
        lblItemsCount.Text = "عدد الأصناف: " & lines.Select(Function(l) l.ProductId).Distinct().Count().ToString("N0")
        lblBuy.Text = "الإجمالي (س.شراء): " & lines.Sum(Function(l) Decimal.Round(l.BaseQty * BaseCostOf(l), 2)).ToString("N2")
        lblSell.Text = "س.البيع: " & lines.Sum(Function(l) Decimal.Round(l.BaseQty * BaseSellOf(l.ProductId), 2)).ToString("N2")
    End Sub

    ''' <summary>
    ''' The prefix keeps a direct transfer and a voucher that share a TransferNo from merging into
    ''' one document, e.g. "D|15" and "V|15" stay separate.
    ''' </summary>
    Private Shared Function DocKey(line As TransferLine) As String
        Return If(line.Status = "مباشر", "D|", "V|") & line.DocNo
    End Function

    ''' <summary>
    ''' Builds the print subtitle from the current filter controls, so it reflects the screen at
    ''' print time even if the filters changed after the last search.
    ''' </summary>
    Private Function BuildSubTitle() As String
        Dim nodes As New List(Of String)
        If chkDirect.Checked Then nodes.Add("تحويل مباشر")
        If chkVouchers.Checked Then nodes.Add("أذون صرف")
        Return "من " & dtpFrom.Value.ToString("yyyy/MM/dd HH:mm") & "  إلى " & dtpTo.Value.ToString("yyyy/MM/dd HH:mm") &
               "   |   من مخزن: " & cmbFrom.Text & "   |   إلى: " & cmbTo.Text & "   |   الوحدة: " & cmbUnit.Text & "   |   حالة الإذن: " & cmbStatus.Text & "   |   " & String.Join(" ، ", nodes)
    End Function

    Private Sub LoadReport()
        ' With both sources unchecked no query would run, so the search stops with a warning.
        If Not chkDirect.Checked AndAlso Not chkVouchers.Checked Then
            MessageBox.Show("علّم «تحويل مباشر» أو «أذون صرف».", Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If
        Dim fromDest = TryCast(cmbFrom.SelectedItem, Destination)
        Dim toDest = TryCast(cmbTo.SelectedItem, Destination)
        Dim itemText = txtItem.Text.Trim(), serial = txtSerial.Text.Trim()
        Dim allLines As New List(Of TransferLine)

        Cursor = Cursors.WaitCursor
        Try
            Using c As New SqlConnection(ModCS.cs)
                c.Open()

                ' Direct transfers only go between warehouses, so they are skipped when the
                ' destination is a branch or administration node; "All" (NodeID -1) and a
                ' warehouse both let the query run.
                If chkDirect.Checked AndAlso (toDest Is Nothing OrElse toDest.NodeID < 0) Then
                    Using cmd As New SqlCommand()
                        cmd.Connection = c
                        ' BaseCost is returned as NULL on purpose so BaseCostOf falls back to the
                        ' product's cost; both queries alias identical column names so ReadLines
                        ' can read either.
                        Dim sql As String =
                            "
SELECT h.TransferDate AS DocDate, RTRIM(ISNULL(h.TransferNo, N'')) AS DocNo, RTRIM(ISNULL(h.FromWarehouseName, N'')) AS FromName,
       RTRIM(ISNULL(h.ToWarehouseName, N'')) AS ToName, d.ProductID, RTRIM(ISNULL(d.ProductCode, N'')) AS Code, RTRIM(ISNULL(d.ProductName, N'')) AS Name,
       d.ExpiryDate, CAST(ISNULL(d.BaseQty, 0) AS DECIMAL(18,4)) AS BaseQty, CAST(NULL AS DECIMAL(18,6)) AS BaseCost,
       RTRIM(ISNULL(h.CreatedBy, N'')) AS UserName, N'مباشر' AS Status
FROM dbo.WarehouseTransfer h INNER JOIN dbo.WarehouseTransferDetails d ON d.TransferID = h.TransferID
WHERE h.TransferDate >= @From AND h.TransferDate <= @To"
                        ' Each optional condition is appended only under the same test
                        ' AddParameters uses to add its parameter, so every placeholder in the
                        ' text has a value.
                        If fromDest IsNot Nothing AndAlso fromDest.WarehouseID > 0 Then sql &= " AND h.FromWarehouseID = @FromW"
                        If toDest IsNot Nothing AndAlso toDest.WarehouseID > 0 Then sql &= " AND h.ToWarehouseID = @ToW"
                        If itemText <> "" Then sql &= " AND (d.ProductCode LIKE @Item OR d.ProductName LIKE @Item)"
                        If serial <> "" Then sql &= " AND h.TransferNo LIKE @Serial"
                        cmd.CommandText = sql
                        AddParameters(cmd, fromDest, toDest, itemText, serial)
                        ReadLines(cmd, allLines)
                    End Using
                End If

                If chkVouchers.Checked Then
                    Using cmd As New SqlCommand()
                        cmd.Connection = c
                        ' The CASE turns the stored status codes into the display texts
                        ' MatchesStatus and ShowRows compare against, and builds the destination
                        ' as a warehouse name for internal transfers or a node label otherwise.
                        Dim sql As String =
                            "
SELECT t.SentAt AS DocDate, t.TransferNo AS DocNo, ISNULL(t.FromWarehouseName, N'') AS FromName,
       CASE WHEN ISNULL(t.IsInternal, 0) = 1 THEN ISNULL(t.ToWarehouseName, N'')
            WHEN t.ToNodeID = 0 THEN N'الإدارة' ELSE N'فرع: ' + ISNULL(t.ToName, N'') END AS ToName,
       l.ProductID, ISNULL(l.ProductCode, N'') AS Code, ISNULL(l.ProductName, N'') AS Name, l.ExpiryDate,
       l.BaseQty, l.BaseUnitCost AS BaseCost, ISNULL(t.SentBy, N'') AS UserName,
       CASE t.Status WHEN 'SENT' THEN N'في الطريق' WHEN 'RECEIVED' THEN N'اتستلم' WHEN 'PARTIAL' THEN N'اتستلم جزء' WHEN 'REJECTED' THEN N'اترفض' ELSE t.Status END AS Status
FROM dbo.BranchStockTransfer t INNER JOIN dbo.BranchStockTransferLine l ON l.TransferGuid = t.TransferGuid
WHERE t.FromNodeID = @Me AND t.SentAt >= @From AND t.SentAt <= @To"
                        ' Limits the vouchers to those sent from this node, so incoming transfers
                        ' from other branches never appear.
                        cmd.Parameters.AddWithValue("@Me", BranchCashTransferHelper.GetMyNodeId(ModCS.cs))
                        If fromDest IsNot Nothing AndAlso fromDest.WarehouseID > 0 Then sql &= " AND t.FromWarehouseID = @FromW"
                        ' A warehouse destination matches only internal vouchers and a node
                        ' destination only external ones, so the two filters never both apply.
                        If toDest IsNot Nothing AndAlso toDest.WarehouseID > 0 Then sql &= " AND ISNULL(t.IsInternal, 0) = 1 AND t.ToWarehouseID = @ToW"
                        If toDest IsNot Nothing AndAlso toDest.NodeID >= 0 Then sql &= " AND ISNULL(t.IsInternal, 0) = 0 AND t.ToNodeID = @ToNode"
                        If itemText <> "" Then sql &= " AND (l.ProductCode LIKE @Item OR l.ProductName LIKE @Item)"
                        If serial <> "" Then sql &= " AND t.TransferNo LIKE @Serial"
                        cmd.CommandText = sql
                        AddParameters(cmd, fromDest, toDest, itemText, serial)
                        ' @ToNode belongs only to the voucher query, so it is added here rather
                        ' than in AddParameters.
                        If toDest IsNot Nothing AndAlso toDest.NodeID >= 0 Then cmd.Parameters.AddWithValue("@ToNode", toDest.NodeID)
                        ReadLines(cmd, allLines)
                    End Using
                End If
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' Returning before the assignment below leaves the previous results and totals on
            ' screen after a failed search.
            Return
        Finally
            Cursor = Cursors.Default
        End Try

        ' The status filter runs once here, so all views and totals work on the same filtered set.
        _lines = allLines.Where(Function(l) MatchesStatus(l)).ToList()
        ShowRows()
        ShowPrintRows()
        UpdateTotals(_lines)
    End Sub

    Private Sub AddParameters(cmd As SqlCommand, fromDest As Destination, toDest As Destination, itemText As String, serial As String)
        cmd.Parameters.AddWithValue("@From", dtpFrom.Value)
        cmd.Parameters.AddWithValue("@To", dtpTo.Value)
        If fromDest IsNot Nothing AndAlso fromDest.WarehouseID > 0 Then cmd.Parameters.AddWithValue("@FromW", fromDest.WarehouseID)
        If toDest IsNot Nothing AndAlso toDest.WarehouseID > 0 Then cmd.Parameters.AddWithValue("@ToW", toDest.WarehouseID)
        If itemText <> "" Then cmd.Parameters.AddWithValue("@Item", ProductSearchHelper.BuildProductSearchPattern(itemText, True))
        ' The serial matches anywhere in the transfer number, e.g. "12" finds both "A120" and
        ' "312".
        If serial <> "" Then cmd.Parameters.AddWithValue("@Serial", "%" & serial & "%")
    End Sub

    ''' <summary>
    ''' Appends rather than replaces, so the direct and voucher results accumulate in one list; NULL
    ''' expiry and NULL cost become empty nullable values instead of failing the conversion.
    ''' </summary>
    Private Shared Sub ReadLines(cmd As SqlCommand, lines As List(Of TransferLine))
        Using rd = cmd.ExecuteReader()
            While rd.Read()
                lines.Add(New TransferLine With {
                    .DocDate = Convert.ToDateTime(rd("DocDate")),
                    .DocNo = Convert.ToString(rd("DocNo")).Trim(),
                    .FromWarehouse = Convert.ToString(rd("FromName")).Trim(),
                    .ToText = Convert.ToString(rd("ToName")).Trim(),
                    .ProductId = Convert.ToInt32(rd("ProductID")),
                    .Code = Convert.ToString(rd("Code")).Trim(),
                    .Name = Convert.ToString(rd("Name")).Trim(),
                    .Expiry = If(rd("ExpiryDate") Is DBNull.Value, CType(Nothing, Date?), Convert.ToDateTime(rd("ExpiryDate"))),
                    .BaseQty = Convert.ToDecimal(rd("BaseQty")),
                    .BaseCost = If(rd("BaseCost") Is DBNull.Value, CType(Nothing, Decimal?), Convert.ToDecimal(rd("BaseCost"))),
                    .User = Convert.ToString(rd("UserName")).Trim(),
                    .Status = Convert.ToString(rd("Status")).Trim()
                })
            End While
        End Using
    End Sub

    ''' <summary>
    ''' Prefers the cost stored on the voucher line; only lines without one, such as every direct
    ''' transfer line, fall back to the cached per-product cost.
    ''' </summary>
    Private Function BaseCostOf(line As TransferLine) As Decimal
        If line.BaseCost.HasValue Then Return line.BaseCost.Value
        If Not _baseCost.ContainsKey(line.ProductId) Then _baseCost(line.ProductId) = BranchStockTransferHelper.GetProductBaseCost(ModCS.cs, line.ProductId)
        Return _baseCost(line.ProductId)
    End Function

    ''' <summary>سعر البيع الأساسي للصنف، محفوظ مؤقتًا لكل صنف.</summary>
    Private Function BaseSellOf(productId As Integer) As Decimal
        ' The first call for a product queries the database; later calls across ShowRows,
        ' ShowItems, ShowPrintRows and UpdateTotals read the cache.
        If Not _baseSell.ContainsKey(productId) Then _baseSell(productId) = StockVoucherCommon.GetProductBaseSellingPrice(ModCS.cs, productId)
        Return _baseSell(productId)
    End Function

    ''' <summary>صفوف المستندات (تحويل مباشر أو إذن صرف) — صف لكل مستند.</summary>
    Private Sub ShowRows()
        grid.SuspendLayout()
        grid.Rows.Clear()
        ' Documents are ordered by the source warehouse and then the date of their first line,
        ' which is also where the date, number, places, user and status shown in the row come
        ' from.
        For Each doc In _lines.GroupBy(Function(l) DocKey(l)).OrderBy(Function(d) d.First().FromWarehouse).ThenBy(Function(d) d.First().DocDate)
            Dim first = doc.First()
            Dim buyTotal = doc.Sum(Function(l) Decimal.Round(l.BaseQty * BaseCostOf(l), 2))
            Dim sellTotal = doc.Sum(Function(l) Decimal.Round(l.BaseQty * BaseSellOf(l.ProductId), 2))
            Dim idx = grid.Rows.Add(first.DocDate.ToString("yyyy/MM/dd HH:mm"), first.DocNo, If(first.Status = "مباشر", "تحويل مباشر", "إذن صرف"),
                                    first.FromWarehouse, first.ToText, doc.Select(Function(l) l.ProductId).Distinct().Count(),
                                    buyTotal, sellTotal, first.User, first.Status)
            ' The Tag holds the DocKey, which ShowItems reads back to find the lines of the
            ' selected document.
            grid.Rows(idx).Tag = doc.Key
            If first.Status = "في الطريق" Then grid.Rows(idx).DefaultCellStyle.BackColor = Color.LightYellow
            If first.Status = "اترفض" Then grid.Rows(idx).DefaultCellStyle.ForeColor = Color.DarkRed
        Next
        grid.ResumeLayout()
        ' Setting the current cell selects the first document; ShowItems is still called
        ' explicitly so the items grid and label are reset when the list is empty.
        If grid.Rows.Count > 0 Then grid.CurrentCell = grid.Rows(0).Cells(0)
        ShowItems()
    End Sub

    ''' <summary>جدول أصناف المستند المختار مع وحدة وإجماليات البيع.</summary>
    Private Sub ShowItems()
        gridItems.SuspendLayout()
        gridItems.Rows.Clear()
        ' No row, or a row without a string Tag, leaves the items grid empty with a prompt to pick
        ' a transfer.
        Dim docKeyVal As String = If(grid.CurrentRow Is Nothing, Nothing, TryCast(grid.CurrentRow.Tag, String))
        If docKeyVal Is Nothing Then
            lblItems.Text = "الأصناف — اختار تحويل من فوق"
            gridItems.ResumeLayout()
            Return
        End If
        Dim unitLevel As Integer = cmbUnit.SelectedIndex + 1
        Dim docLines As List(Of TransferLine) = _lines.Where(Function(l) DocKey(l) = docKeyVal).ToList()
        For Each line In docLines
            Dim u = ProductUnitHelper.LoadProductUnitInfo(line.ProductId)
            ' The factor is clamped to at least 1 so the division below cannot be by zero. With
            ' BaseQty 24, a factor of 12 and a base cost of 0.5, the row shows quantity 2 and unit
            ' cost 6, while the line total stays 24 × 0.5 = 12 whatever unit is chosen.
            Dim factor As Decimal = Math.Max(1D, ProductUnitHelper.GetFactorToSmall(u, unitLevel))
            Dim baseCostValue As Decimal = BaseCostOf(line)
            Dim baseSellValue As Decimal = BaseSellOf(line.ProductId)
            gridItems.Rows.Add(line.Code, line.Name, Math.Round(line.BaseQty / factor, 3),
                               ProductUnitHelper.GetUnitNameByLevel(u, unitLevel),
                               If(line.Expiry.HasValue, line.Expiry.Value.ToString("MM/yyyy"), ""),
                               baseCostValue * factor, baseSellValue * factor,
                               Decimal.Round(line.BaseQty * baseCostValue, 2), Decimal.Round(line.BaseQty * baseSellValue, 2))
        Next
        ' All lines of one document share its number and places, so the first line supplies the
        ' caption.
        If docLines.Count > 0 Then
            lblItems.Text = "أصناف " & docLines(0).DocNo & " — من " & docLines(0).FromWarehouse & " إلى " & docLines(0).ToText &
                  "   (" & docLines.Select(Function(l) l.ProductId).Distinct().Count().ToString() & " صنف)"
        End If
        gridItems.ResumeLayout()
    End Sub

    ''' <summary>تبويب الطباعة: مخزن ← أصنافه مجمعة ثم إجمالي لكل مخزن وآخرها إجمالي عام.</summary>
    Private Sub ShowPrintRows()
        gridPrint.SuspendLayout()
        gridPrint.Rows.Clear()
        Dim unitLevel As Integer = cmbUnit.SelectedIndex + 1
        Dim grandBuy As Decimal = 0D, grandSell As Decimal = 0D
        ' One block per source warehouse sorted by name: a bold header row, the lines ordered by
        ' date, then a subtotal row; an empty warehouse name is shown as "-".
        For Each whGroup In _lines.GroupBy(Function(l) l.FromWarehouse).OrderBy(Function(g) g.Key).ToList()
            Dim header = gridPrint.Rows.Add("", "", "", "", "مخزن الصرف: " & If(whGroup.Key = "", "-", whGroup.Key))
            gridPrint.Rows(header).DefaultCellStyle.Font = New Font("Tahoma", 10, FontStyle.Bold)
            gridPrint.Rows(header).DefaultCellStyle.BackColor = Color.FromArgb(225, 235, 245)
            Dim whBuy As Decimal = 0D, whSell As Decimal = 0D
            For Each line In whGroup.OrderBy(Function(l) l.DocDate)
                Dim u = ProductUnitHelper.LoadProductUnitInfo(line.ProductId)
                Dim factor As Decimal = Math.Max(1D, ProductUnitHelper.GetFactorToSmall(u, unitLevel))
                Dim baseCostValue As Decimal = BaseCostOf(line)
                Dim baseSellValue As Decimal = BaseSellOf(line.ProductId)
                ' Each line total is rounded before it is added, the same as in UpdateTotals, so
                ' the subtotals and the grand total match the bottom labels.
                Dim buyTotal As Decimal = Decimal.Round(line.BaseQty * baseCostValue, 2)
                Dim sellTotal As Decimal = Decimal.Round(line.BaseQty * baseSellValue, 2)
                whBuy += buyTotal : whSell += sellTotal
                gridPrint.Rows.Add(line.DocDate.ToString("yyyy/MM/dd HH:mm"), line.DocNo, line.ToText, line.Code, line.Name,
                                   Math.Round(line.BaseQty / factor, 3), ProductUnitHelper.GetUnitNameByLevel(u, unitLevel),
                                   If(line.Expiry.HasValue, line.Expiry.Value.ToString("MM/yyyy"), ""),
                                   baseCostValue * factor, baseSellValue * factor, buyTotal, sellTotal, line.User, line.Status)
            Next
            ' Quantity and unit-price cells are left empty because amounts in different units
            ' cannot be added; only the buy and sell totals are filled.
            Dim whTotal = gridPrint.Rows.Add("", "", "", "", "إجمالي المخزن (" & whGroup.Count().ToString() & " سطر)",
                                             Nothing, "", "", Nothing, Nothing, whBuy, whSell)
            PurchaseReportCommon.MarkTotalsRow(gridPrint.Rows(whTotal))
            grandBuy += whBuy : grandSell += whSell
        Next
        ' The grand total row is added only when there are lines, so an empty search leaves the
        ' print grid with no rows.
        If _lines.Count > 0 Then
            Dim grand = gridPrint.Rows.Add("", "", "", "", "الإجمالي — عدد الأصناف " & _lines.Select(Function(l) l.ProductId).Distinct().Count().ToString(),
                                           Nothing, "", "", Nothing, Nothing, grandBuy, grandSell)
            PurchaseReportCommon.MarkTotalsRow(gridPrint.Rows(grand))
        End If
        gridPrint.ResumeLayout()
    End Sub
End Class
