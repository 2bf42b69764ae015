Imports System.Data.SqlClient
Imports System.Globalization
Imports ClosedXML.Excel
Imports Sales_and_Inventory_System.ModCS
Imports System.Windows.Forms

Public Class frmWarehouseTransfer
    ''' <summary>
    ''' Stored trimmed by SetUserContext, shown in the caption and passed to the save helpers; the
    ''' instant save path also writes it as CreatedBy, or NULL when it is empty.
    ''' </summary>
    Private _currentUserName As String = ""
    Private _currentUserType As String = ""
    ''' <summary>
    ''' True while code fills the combos or the grid. The combo SelectedIndexChanged handlers and
    ''' the scan capture return early while it is set, so selections made by code do not clear the
    ''' grid or buffer keystrokes.
    ''' </summary>
    Private _loadingScreen As Boolean = False
    ''' <summary>
    ''' Set through ApplyReviewMode. While it is true, the grid, combos and save controls are
    ''' locked, and the key, scan and cell edit handlers ignore input.
    ''' </summary>
    Private _isReviewMode As Boolean = False
    ''' <summary>
    ''' ID of a legacy transfer loaded for review. ResetForm and the issue voucher loader set it
    ''' back to 0.
    ''' </summary>
    Private _reviewTransferId As Integer = 0
    ''' <summary>
    ''' Characters typed while no editing control has focus. The KeyPress handler gathers them until
    ''' Enter in the KeyDown handler turns them into a lookup.
    ''' </summary>
    Private _scanBuffer As String = ""
    ''' <summary>
    ''' Time of the last buffered character. MinValue means no scan is in progress, so the first
    ''' character of a scan never triggers the 700 ms reset.
    ''' </summary>
    Private _lastScanInputAt As DateTime = DateTime.MinValue
    ''' <summary>
    ''' Branch destinations share cmbToWarehouse with real warehouses, so each node's ID is offset
    ''' by this base: NodeID 0 becomes 1000000 and NodeID 7 becomes 1000007. Real warehouse IDs must
    ''' stay below this base for the two kinds to stay apart.
    ''' </summary>
    Private Const BranchDestinationIdBase As Integer = 1000000
    ''' <summary>
    ''' Maps each offset ID added to cmbToWarehouse back to its branch node. SaveTransfer uses it to
    ''' tell a branch destination from a warehouse, and the issue voucher loader uses it to reselect
    ''' a node. Every AddBranchDestinations call rebuilds it.
    ''' </summary>
    Private ReadOnly _branchDestinations As New Dictionary(Of Integer, BranchNodeInfo)()

    ''' <summary>
    ''' Grid columns are configured right after the designer creates them, so they are ready before
    ''' Load or a review loader writes any row.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        ConfigureTransferGrid()
    End Sub

    ''' <summary>
    ''' Null names become empty strings. The caption is refreshed at once, so it is correct even if
    ''' the form is already visible.
    ''' </summary>
    Public Sub SetUserContext(userName As String, userType As String)
        _currentUserName = (If(userName, "")).Trim()
        _currentUserType = (If(userType, "")).Trim()
        UpdateUserCaption()
    End Sub

    ''' <summary>
    ''' Public wrapper around ResetForm that starts a blank voucher and keeps the current combo
    ''' selections.
    ''' </summary>
    Public Sub Reset()
        ResetForm()
    End Sub

    ''' <summary>
    ''' Public entry point for a product chosen by ID. It goes through the same batch listing and
    ''' selection as the other add paths, so the product must have positive stock in the selected
    ''' source warehouse or nothing is added.
    ''' </summary>
    Public Sub AddSelectedTransferProduct(productId As Integer, productCode As String, productName As String, barcode As String)
        AddTransferProductById(productId, productCode, productName, barcode)
    End Sub

    ''' <summary>
    ''' Assembles a caption from individual code points. It titles the message boxes raised on load,
    ''' by the product search and by the bulk load.
    ''' </summary>
    Private Function TransferTitleText() As String
        Return "ا" & ChrW(&H644) & ChrW(&H62A) & ChrW(&H62D) & ChrW(&H648) & ChrW(&H64A) & ChrW(&H644) & " " & ChrW(&H627) & ChrW(&H644) & ChrW(&H645) & ChrW(&H62E) & ChrW(&H632) & ChrW(&H646) & ChrW(&H64A)
    End Function

    ''' <summary>
    ''' Message text shown on load when either combo ends up with fewer than two entries.
    ''' </summary>
    Private Function TransferNeedsTwoWarehousesText() As String
        Return ChrW(&H644) & ChrW(&H627) & ChrW(&H632) & ChrW(&H645) & " " & ChrW(&H64A) & ChrW(&H643) & ChrW(&H648) & ChrW(&H646) & " " & ChrW(&H639) & ChrW(&H646) & ChrW(&H62F) & ChrW(&H643) & " " & ChrW(&H639) & ChrW(&H644) & ChrW(&H649) & " " & ChrW(&H627) & ChrW(&H644) & ChrW(&H623) & ChrW(&H642) & ChrW(&H644) & " " & ChrW(&H645) & ChrW(&H62E) & ChrW(&H632) & ChrW(&H646) & ChrW(&H64A) & ChrW(&H646) & " " & ChrW(&H639) & ChrW(&H644) & ChrW(&H634) & ChrW(&H627) & ChrW(&H646) & " " & ChrW(&H62A) & ChrW(&H633) & ChrW(&H62A) & ChrW(&H62E) & ChrW(&H62F) & ChrW(&H645) & " " & ChrW(&H627) & ChrW(&H644) & ChrW(&H62A) & ChrW(&H62D) & ChrW(&H648) & ChrW(&H64A) & ChrW(&H644) & " " & ChrW(&H627) & ChrW(&H644) & ChrW(&H645) & ChrW(&H62E) & ChrW(&H632) & ChrW(&H646) & ChrW(&H64A) & "."
    End Function

    ''' <summary>
    ''' Message text shown when the product search or the bulk load runs with no source warehouse
    ''' selected.
    ''' </summary>
    Private Function TransferSelectSourceWarehouseText() As String
        Return "ا" & ChrW(&H62E) & ChrW(&H62A) & ChrW(&H631) & " " & ChrW(&H627) & ChrW(&H644) & ChrW(&H645) & ChrW(&H62E) & ChrW(&H632) & ChrW(&H646) & " " & ChrW(&H627) & ChrW(&H644) & ChrW(&H645) & ChrW(&H635) & ChrW(&H62F) & ChrW(&H631) & " " & ChrW(&H623) & ChrW(&H648) & ChrW(&H644) & ChrW(&H627) & ChrW(&H64B) & "."
    End Function

    Private Sub frmWarehouseTransfer_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        _loadingScreen = True

        ' In review mode the source combo is disabled, so the lock guard is attached only for new
        ' vouchers.
        If Not _isReviewMode Then
            WarehouseLockHelper.AttachWarehouseLockGuard(Me, cmbFromWarehouse)
        End If

        Try
            ProductUnitHelper.EnsureProductUnitSchema()

            ' The warehouse, stock movement and transfer schema checks run in this order, and the
            ' first one that fails closes the form before any data loads. Exit Sub inside the Try
            ' still runs the Finally that clears _loadingScreen.
            If Not WarehouseHelper.EnsureWarehouseSchema(cs) Then
                Me.Close()
                Exit Sub
            End If

            If Not StockMovementHelper.EnsureStockMovementSchema(cs) Then
                Me.Close()
                Exit Sub
            End If

            If Not WarehouseTransferHelper.EnsureWarehouseTransferSchema(cs) Then
                Me.Close()
                Exit Sub
            End If

            ' Warehouses load only when a combo is empty. A review loader that has already filled
            ' and positioned the combos is therefore not overwritten here.
            If cmbFromWarehouse.Items.Count = 0 OrElse cmbToWarehouse.Items.Count = 0 Then
                LoadWarehouses()
            End If
            ' The target count includes appended branch destinations, but the source combo holds
            ' only warehouses, so a single warehouse still triggers this message.
            If cmbFromWarehouse.Items.Count < 2 OrElse cmbToWarehouse.Items.Count < 2 Then
                MessageBox.Show(TransferNeedsTwoWarehousesText(), TransferTitleText(), MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
            ' The reset is skipped in review mode, which keeps a voucher loaded before the form
            ' was shown.
            If Not _isReviewMode Then
                ResetForm()
            End If
        Finally
            _loadingScreen = False
        End Try
    End Sub

    ''' <summary>
    ''' Rows are added with Rows.Add and written cell by cell, so column generation is off. Only the
    ''' code, unit and quantity columns stay editable. CellBeginEdit further limits the code column
    ''' to manual placeholder rows, and EditOnEnter opens the quantity editor as soon as
    ''' FocusTransferQtyCell moves there.
    ''' </summary>
    Private Sub ConfigureTransferGrid()
        dgvDetails.AutoGenerateColumns = False
        dgvDetails.MultiSelect = False
        dgvDetails.ReadOnly = False
        dgvDetails.EditMode = DataGridViewEditMode.EditOnEnter
        dgvDetails.SelectionMode = DataGridViewSelectionMode.CellSelect
        dgvDetails.EnableHeadersVisualStyles = False
        dgvDetails.ColumnHeadersDefaultCellStyle.BackColor = Color.DarkSlateGray
        dgvDetails.ColumnHeadersDefaultCellStyle.ForeColor = Color.White
        dgvDetails.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        dgvDetails.ColumnHeadersDefaultCellStyle.Font = New Font("Tahoma", 9, FontStyle.Bold)
        dgvDetails.DefaultCellStyle.Font = New Font("Tahoma", 9, FontStyle.Regular)
        dgvDetails.AlternatingRowsDefaultCellStyle.BackColor = Color.AliceBlue
        dgvDetails.RowHeadersVisible = False
        colTransferProductID.ReadOnly = True
        colTransferCode.ReadOnly = False
        colTransferName.ReadOnly = True
        colTransferExpiry.ReadOnly = True
        colTransferAvailableQty.ReadOnly = True
        colTransferCostPrice.ReadOnly = True
        colTransferSellingPrice.ReadOnly = True
        colTransferBaseQty.ReadOnly = True
        colTransferAvailableBaseQty.ReadOnly = True
        colTransferExpiryValue.ReadOnly = True
        colTransferAvailableQty.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        colTransferQty.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        colTransferCostPrice.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        colTransferSellingPrice.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        colTransferBaseQty.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        ' Quantities show up to four decimals and prices up to two, which matches the rounding
        ' RefreshDetailRow applies when it writes them.
        colTransferAvailableQty.DefaultCellStyle.Format = "0.####"
        colTransferQty.DefaultCellStyle.Format = "0.####"
        colTransferCostPrice.DefaultCellStyle.Format = "0.##"
        colTransferSellingPrice.DefaultCellStyle.Format = "0.##"
        colTransferBaseQty.DefaultCellStyle.Format = "0.####"

        ' The unit column is a per-row combo. Each row's item list is filled from its own
        ' product's units when the row is populated.
        With colTransferUnit
            .FlatStyle = FlatStyle.Flat
            .DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton
        End With
    End Sub

    ''' <summary>
    ''' Appends branch destinations to the target combo under offset IDs. If the helper throws or
    ''' returns no nodes, the combo keeps only warehouses. Each added row assumes the table's first
    ''' two columns are the ID and the display name.
    ''' </summary>
    Private Sub AddBranchDestinations()
        _branchDestinations.Clear()
        Dim dt = TryCast(cmbToWarehouse.DataSource, DataTable)
        If dt Is Nothing Then Return
        Dim destinations As List(Of BranchNodeInfo)
        Try
            destinations = BranchCashTransferHelper.GetTransferDestinations(cs)
        Catch
            Return
        End Try
        If destinations.Count = 0 Then Return
        ' The bound table is copied before rows are added, so the table the warehouse helper bound
        ' stays unchanged.
        Dim dtCopy = dt.Copy()
        For Each node In destinations
            ' The same offset ID becomes the combo value and the key into _branchDestinations. For
            ' example, NodeID 3 is stored and shown under 1000003.
            Dim fakeId As Integer = BranchDestinationIdBase + node.NodeID
            _branchDestinations(fakeId) = node
            ' Node 0 gets a fixed label. Any other name gets a prefix, after any copy of that
            ' prefix already in the name is removed, so the prefix appears once.
            dtCopy.Rows.Add(fakeId, If(node.NodeID = 0, "الإدارة", "فرع: " & node.Name.Replace("فرع: ", "")))
        Next
        ' Rebinding resets the combo selection. LoadWarehouses chooses the target item after this
        ' call.
        cmbToWarehouse.DataSource = dtCopy
    End Sub

    ''' <summary>
    ''' Fills both combos with warehouses, appends branch destinations to the target, selects the
    ''' default transfer source and the first target, then moves the target off the source if they
    ''' match. The flag keeps the source handler from clearing the grid during these selections.
    ''' </summary>
    Private Sub LoadWarehouses()
        _loadingScreen = True
        Try
            WarehouseHelper.LoadWarehousesIntoCombo(cmbFromWarehouse, cs, "", Nothing, False)
            WarehouseHelper.LoadWarehousesIntoCombo(cmbToWarehouse, cs, "", Nothing, False)
            AddBranchDestinations()
            WarehouseHelper.SelectDefaultWarehouseInCombo(cmbFromWarehouse, cs, "Transfer")
            If cmbToWarehouse.Items.Count > 0 Then
                cmbToWarehouse.SelectedIndex = 0
            End If
            EnsureDistinctWarehouseSelection()
        Finally
            _loadingScreen = False
        End Try
    End Sub

    ''' <summary>
    ''' Returns the form to a blank new voucher. Review state is cleared, the number box gets a
    ''' fixed label instead of a number, the date becomes today and the grid and totals are emptied.
    ''' ApplyReviewMode(False) re-enables every control and restores the title. Combo selections are
    ''' kept and only made distinct.
    ''' </summary>
    Private Sub ResetForm()
        _isReviewMode = False
        _reviewTransferId = 0
        txtTransferNo.Text = "جديد"
        dtpTransferDate.Value = Date.Today
        txtRemarks.Clear()
        dgvDetails.Rows.Clear()
        UpdateUserCaption()
        EnsureDistinctWarehouseSelection()
        UpdateTotals()
        ApplyReviewMode(False)
    End Sub

    ''' <summary>
    ''' An empty user name falls back to a fixed label. The user type is appended after a dash only
    ''' when it is present.
    ''' </summary>
    Private Sub UpdateUserCaption()
        Dim userLabel = If(String.IsNullOrWhiteSpace(_currentUserName), "غير محدد", _currentUserName)
        Dim typeLabel = If(String.IsNullOrWhiteSpace(_currentUserType), "", " - " & _currentUserType)
        lblCurrentUser.Text = "المستخدم الحالي: " & userLabel & typeLabel
    End Sub

    ''' <summary>
    ''' When both combos hold the same ID, steps through the target items until one differs from the
    ''' source. With a single target item the duplicate stays, and ValidateBeforeSave rejects it
    ''' later. Each index change raises the target handler, which only recalculates totals.
    ''' </summary>
    Private Sub EnsureDistinctWarehouseSelection()
        If cmbFromWarehouse.Items.Count = 0 OrElse cmbToWarehouse.Items.Count = 0 Then Return

        Dim fromId = WarehouseHelper.GetSelectedWarehouseId(cmbFromWarehouse)
        Dim toId = WarehouseHelper.GetSelectedWarehouseId(cmbToWarehouse)
        If fromId.HasValue AndAlso toId.HasValue AndAlso fromId.Value = toId.Value AndAlso cmbToWarehouse.Items.Count > 1 Then
            For i = 0 To cmbToWarehouse.Items.Count - 1
                cmbToWarehouse.SelectedIndex = i
                Dim currentToId = WarehouseHelper.GetSelectedWarehouseId(cmbToWarehouse)
                If currentToId.HasValue AndAlso Not currentToId.Value = fromId.Value Then Exit For
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns the earliest-expiring batch of one product that has a positive balance in the
    ''' warehouse. It returns Nothing when no batch qualifies, and also after showing the error when
    ''' the query fails.
    ''' </summary>
    Private Function GetAvailableTransferBatch(warehouseId As Integer, productId As Integer, preferredBarcode As String) As TransferBatchInfo
        Try
            Using con As New SqlConnection(cs)
                con.Open()
                ' Balances are net sums of SignedQty per expiry. HAVING drops batches at zero or
                ' below, and the ORDER BY puts dated batches first in ascending expiry and undated
                ' stock last. Batches netting 5, 0 and 8 keep only 5 and 8. Of an earlier expiry,
                ' a later one and none, TOP 1 returns the earlier. Barcode always comes back
                ' empty.
                Dim sql =
"SELECT TOP 1 " &
" Product.PID, " &
" RTRIM(Product.ProductCode) AS ProductCode, " &
" RTRIM(Product.ProductName) AS ProductName, " &
" CAST('' AS NVARCHAR(100)) AS Barcode, " &
" ISNULL(Product.CostPrice, 0) AS CostPrice, " &
" ISNULL(Product.SellingPrice, 0) AS SellingPrice, " &
" StockMovement.ExpiryDate, " &
" CAST(ISNULL(SUM(StockMovement.SignedQty), 0) AS DECIMAL(18,4)) AS QtyBase " &
"FROM dbo.StockMovement " &
"INNER JOIN dbo.Product ON Product.PID = StockMovement.ProductID " &
"WHERE StockMovement.WarehouseID=@WarehouseID " &
"AND StockMovement.ProductID=@ProductID " &
"GROUP BY Product.PID, Product.ProductCode, Product.ProductName, Product.CostPrice, Product.SellingPrice, StockMovement.ExpiryDate " &
"HAVING ISNULL(SUM(StockMovement.SignedQty), 0) > 0 " &
"ORDER BY CASE WHEN StockMovement.ExpiryDate IS NULL THEN 1 ELSE 0 END, StockMovement.ExpiryDate"

                Using cmd As New SqlCommand(sql, con)
                    cmd.Parameters.AddWithValue("@WarehouseID", warehouseId)
                    cmd.Parameters.AddWithValue("@ProductID", productId)
                    Using dr = cmd.ExecuteReader()
                        If dr.Read() Then
                            Dim info As New TransferBatchInfo With {
                                .ProductId = CInt(Val(dr("PID"))),
                                .ProductCode = dr("ProductCode").ToString().Trim(),
                                .ProductName = dr("ProductName").ToString().Trim(),
                                .Barcode = dr("Barcode").ToString().Trim(),
                                .CostPrice = CDec(Val(dr("CostPrice"))),
                                .SellingPrice = CDec(Val(dr("SellingPrice"))),
                                .ExpiryValue = If(dr("ExpiryDate") Is DBNull.Value, Nothing, dr("ExpiryDate")),
                                .AvailableBaseQty = CDec(Val(dr("QtyBase")))
                            }

                            ' The product's default sales unit decides how availability is shown.
                            ' A level outside 1 to 3 falls back to 1, and AvailableQty is the base
                            ' balance converted into that unit.
                            Dim unitInfo = ProductUnitHelper.LoadProductUnitInfo(info.ProductId)
                            Dim defUnit = ProductUnitHelper.LevelStringToInt(unitInfo.DefaultSalesUnit)
                            If defUnit < 1 OrElse defUnit > 3 Then defUnit = 1

                            info.UnitName = GetUnitDisplayByLevel(unitInfo, defUnit)
                            ' A product whose unit table gives no display name still gets a
                            ' non-empty unit label.
                            If info.UnitName = "" Then info.UnitName = "وحدة"
                            info.AvailableQty = ProductUnitHelper.ConvertSmallQtyToUnitByLevel(unitInfo, info.AvailableBaseQty, defUnit)
                            info.ExpiryText = FormatExpiry(info.ExpiryValue)
                            Return info
                        End If
                    End Using
                End Using
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Shows only month and year, so two batches expiring on different days of one month look alike
    ''' in the grid, while GetExpiryKey still keeps them apart. Nothing and DBNull give an empty
    ''' string.
    ''' </summary>
    Private Function FormatExpiry(value As Object) As String
        If value Is Nothing OrElse value Is DBNull.Value Then Return ""
        Return CDate(value).ToString("MM/yyyy")
    End Function

    ''' <summary>
    ''' Shared mapper for the list queries. It expects the same column names they return and, like
    ''' the single-batch query, reports availability in the product's default sales unit. When no
    ''' display name exists, the unit falls back to the literal Unit.
    ''' </summary>
    Private Function BuildTransferBatchInfoFromReader(reader As SqlDataReader) As TransferBatchInfo
        Dim info As New TransferBatchInfo With {
            .ProductId = CInt(Val(reader("PID"))),
            .ProductCode = reader("ProductCode").ToString().Trim(),
            .ProductName = reader("ProductName").ToString().Trim(),
            .Barcode = reader("Barcode").ToString().Trim(),
            .CostPrice = CDec(Val(reader("CostPrice"))),
            .SellingPrice = CDec(Val(reader("SellingPrice"))),
            .ExpiryValue = If(reader("ExpiryDate") Is DBNull.Value, Nothing, reader("ExpiryDate")),
            .AvailableBaseQty = CDec(Val(reader("QtyBase")))
        }

        Dim unitInfo = ProductUnitHelper.LoadProductUnitInfo(info.ProductId)
        Dim defUnit = ProductUnitHelper.LevelStringToInt(unitInfo.DefaultSalesUnit)
        If defUnit < 1 OrElse defUnit > 3 Then defUnit = 1

        info.UnitName = GetUnitDisplayByLevel(unitInfo, defUnit)
        If info.UnitName = "" Then info.UnitName = "Unit"
        info.AvailableQty = ProductUnitHelper.ConvertSmallQtyToUnitByLevel(unitInfo, info.AvailableBaseQty, defUnit)
        info.ExpiryText = FormatExpiry(info.ExpiryValue)
        Return info
    End Function

    ''' <summary>
    ''' Same query as GetAvailableTransferBatch without TOP 1. It returns every positive batch of
    ''' the product in expiry order. On error it shows the message and returns the rows read so far,
    ''' possibly none.
    ''' </summary>
    Private Function GetAvailableTransferBatchList(warehouseId As Integer, productId As Integer, preferredBarcode As String) As List(Of TransferBatchInfo)
        Dim result As New List(Of TransferBatchInfo)()

        Try
            Using con As New SqlConnection(cs)
                con.Open()
                Dim sql =
"SELECT " &
" Product.PID, " &
" RTRIM(Product.ProductCode) AS ProductCode, " &
" RTRIM(Product.ProductName) AS ProductName, " &
" CAST('' AS NVARCHAR(100)) AS Barcode, " &
" ISNULL(Product.CostPrice, 0) AS CostPrice, " &
" ISNULL(Product.SellingPrice, 0) AS SellingPrice, " &
" StockMovement.ExpiryDate, " &
" CAST(ISNULL(SUM(StockMovement.SignedQty), 0) AS DECIMAL(18,4)) AS QtyBase " &
"FROM dbo.StockMovement " &
"INNER JOIN dbo.Product ON Product.PID = StockMovement.ProductID " &
"WHERE StockMovement.WarehouseID=@WarehouseID " &
"AND StockMovement.ProductID=@ProductID " &
"GROUP BY Product.PID, Product.ProductCode, Product.ProductName, Product.CostPrice, Product.SellingPrice, StockMovement.ExpiryDate " &
"HAVING ISNULL(SUM(StockMovement.SignedQty), 0) > 0 " &
"ORDER BY CASE WHEN StockMovement.ExpiryDate IS NULL THEN 1 ELSE 0 END, StockMovement.ExpiryDate"

                Using cmd As New SqlCommand(sql, con)
                    cmd.Parameters.AddWithValue("@WarehouseID", warehouseId)
                    cmd.Parameters.AddWithValue("@ProductID", productId)

                    Using dr = cmd.ExecuteReader()
                        While dr.Read()
                            result.Add(BuildTransferBatchInfoFromReader(dr))
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Every product batch with positive stock in the warehouse, sorted by name, then code, then
    ''' expiry, so a bulk load adds rows grouped by product with each product's earliest batch
    ''' first.
    ''' </summary>
    Private Function GetAllAvailableTransferBatches(warehouseId As Integer) As List(Of TransferBatchInfo)
        Dim result As New List(Of TransferBatchInfo)()

        Try
            Using con As New SqlConnection(cs)
                con.Open()
                Dim sql =
"SELECT Product.PID, RTRIM(Product.ProductCode) AS ProductCode, RTRIM(Product.ProductName) AS ProductName, " &
"CAST('' AS NVARCHAR(100)) AS Barcode, ISNULL(Product.CostPrice, 0) AS CostPrice, " &
"ISNULL(Product.SellingPrice, 0) AS SellingPrice, StockMovement.ExpiryDate, " &
"CAST(ISNULL(SUM(StockMovement.SignedQty), 0) AS DECIMAL(18,4)) AS QtyBase " &
"FROM dbo.StockMovement INNER JOIN dbo.Product ON Product.PID = StockMovement.ProductID " &
"WHERE StockMovement.WarehouseID=@WarehouseID " &
"GROUP BY Product.PID, Product.ProductCode, Product.ProductName, Product.CostPrice, Product.SellingPrice, StockMovement.ExpiryDate " &
"HAVING ISNULL(SUM(StockMovement.SignedQty), 0) > 0 " &
"ORDER BY Product.ProductName, Product.ProductCode, CASE WHEN StockMovement.ExpiryDate IS NULL THEN 1 ELSE 0 END, StockMovement.ExpiryDate"

                Using cmd As New SqlCommand(sql, con)
                    cmd.Parameters.AddWithValue("@WarehouseID", warehouseId)
                    Using dr = cmd.ExecuteReader()
                        While dr.Read()
                            result.Add(BuildTransferBatchInfoFromReader(dr))
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Looks up batches from typed or scanned text. Null or blank text returns an empty list
    ''' without opening a connection.
    ''' </summary>
    Private Function GetAvailableTransferBatchListByLookup(warehouseId As Integer, lookupText As String) As List(Of TransferBatchInfo)
        Dim result As New List(Of TransferBatchInfo)()
        Dim lookup As String = If(lookupText, "").Trim()
        If lookup = "" Then Return result

        Try
            Using con As New SqlConnection(cs)
                con.Open()
                ' The text matches a product when it equals the trimmed product code, the trimmed
                ' product barcode, or the barcode on any movement of that product in this
                ' warehouse. A match returns all of that product's positive batches, including
                ' those whose movements carry a different barcode. Several products can match one
                ' text, and their batches come back together in expiry order.
                Dim sql =
"SELECT " &
" Product.PID, " &
" RTRIM(Product.ProductCode) AS ProductCode, " &
" RTRIM(Product.ProductName) AS ProductName, " &
" CAST('' AS NVARCHAR(100)) AS Barcode, " &
" ISNULL(Product.CostPrice, 0) AS CostPrice, " &
" ISNULL(Product.SellingPrice, 0) AS SellingPrice, " &
" StockMovement.ExpiryDate, " &
" CAST(ISNULL(SUM(StockMovement.SignedQty), 0) AS DECIMAL(18,4)) AS QtyBase " &
"FROM dbo.StockMovement " &
"INNER JOIN dbo.Product ON Product.PID = StockMovement.ProductID " &
"WHERE StockMovement.WarehouseID=@WarehouseID " &
"AND (" &
"RTRIM(Product.ProductCode)=@Lookup " &
"OR RTRIM(ISNULL(Product.Barcode,''))=@Lookup " &
"OR Product.PID IN (" &
"SELECT lookupMovement.ProductID " &
"FROM dbo.StockMovement lookupMovement " &
"WHERE lookupMovement.WarehouseID=@WarehouseID AND RTRIM(ISNULL(lookupMovement.Barcode,''))=@Lookup" &
")" &
") " &
"GROUP BY Product.PID, Product.ProductCode, Product.ProductName, Product.CostPrice, Product.SellingPrice, StockMovement.ExpiryDate " &
"HAVING ISNULL(SUM(StockMovement.SignedQty), 0) > 0 " &
"ORDER BY CASE WHEN StockMovement.ExpiryDate IS NULL THEN 1 ELSE 0 END, StockMovement.ExpiryDate"

                Using cmd As New SqlCommand(sql, con)
                    cmd.Parameters.AddWithValue("@WarehouseID", warehouseId)
                    cmd.Parameters.AddWithValue("@Lookup", lookup)
                    Using dr = cmd.ExecuteReader()
                        While dr.Read()
                            result.Add(BuildTransferBatchInfoFromReader(dr))
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Picks one batch. An empty list gives Nothing, a single batch is returned without asking, and
    ''' two or more open a modal grid. A double-click selects and closes, and OK takes the current
    ''' row through the fallback after ShowDialog. Cancel, Escape or closing the window returns
    ''' Nothing.
    ''' </summary>
    Private Function SelectTransferBatchFromList(batches As List(Of TransferBatchInfo), dialogTitle As String) As TransferBatchInfo
        If batches Is Nothing OrElse batches.Count = 0 Then Return Nothing
        If batches.Count = 1 Then Return batches(0)

        Dim selectedBatch As TransferBatchInfo = Nothing

        Using pickDialog As New Form()
            pickDialog.Text = dialogTitle
            pickDialog.StartPosition = FormStartPosition.CenterParent
            pickDialog.FormBorderStyle = FormBorderStyle.FixedDialog
            pickDialog.MinimizeBox = False
            pickDialog.MaximizeBox = False
            pickDialog.ShowInTaskbar = False
            pickDialog.RightToLeft = RightToLeft.Yes
            pickDialog.RightToLeftLayout = True
            ' The dialog is built in code and laid out right to left with fixed bounds for the
            ' label, grid and both buttons.
            pickDialog.ClientSize = New Size(820, 360)

            Dim lblInfo As New Label()
            lblInfo.Text = "اختر التاريخ المناسب للصنف"
            lblInfo.TextAlign = ContentAlignment.MiddleRight
            lblInfo.SetBounds(12, 12, 796, 24)

            Dim grid As New DataGridView()
            grid.SetBounds(12, 44, 796, 260)
            grid.AllowUserToAddRows = False
            grid.AllowUserToDeleteRows = False
            grid.AllowUserToResizeRows = False
            grid.MultiSelect = False
            grid.ReadOnly = True
            grid.RowHeadersVisible = False
            grid.SelectionMode = DataGridViewSelectionMode.FullRowSelect
            grid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            grid.BackgroundColor = Color.White
            grid.EnableHeadersVisualStyles = False
            grid.ColumnHeadersDefaultCellStyle.BackColor = Color.DarkSlateGray
            grid.ColumnHeadersDefaultCellStyle.ForeColor = Color.White
            grid.Columns.Add("colDialogCode", "Code")
            grid.Columns.Add("colDialogName", "Product")
            grid.Columns.Add("colDialogBarcode", "Barcode")
            grid.Columns.Add("colDialogExpiry", "Expiry")
            grid.Columns.Add("colDialogQty", "Available Qty")
            grid.Columns.Add("colDialogUnit", "Unit")

            For Each batch In batches
                Dim rowIndex As Integer = grid.Rows.Add(
                    batch.ProductCode,
                    batch.ProductName,
                    batch.Barcode,
                    If(batch.ExpiryText = "", "No expiry", batch.ExpiryText),
                    batch.AvailableQty.ToString("0.####"),
                    batch.UnitName)
                ' Each row carries its batch in Tag, so the chosen row maps straight back to the
                ' object without index bookkeeping.
                grid.Rows(rowIndex).Tag = batch
            Next

            ' The first row is preselected, so OK without a click returns the first batch in list
            ' order, which the queries sort by earliest expiry.
            If grid.Rows.Count > 0 Then
                grid.Rows(0).Selected = True
                grid.CurrentCell = grid.Rows(0).Cells(0)
            End If

            Dim btnOk As New Button() With {.Text = "اختيار", .DialogResult = DialogResult.OK}
            btnOk.SetBounds(618, 316, 92, 30)
            Dim btnCancel As New Button() With {.Text = "إلغاء", .DialogResult = DialogResult.Cancel}
            btnCancel.SetBounds(716, 316, 92, 30)

            ' The double-click handler ignores header clicks (row index below zero). It records
            ' the batch before closing so the fallback below is not needed.
            AddHandler grid.CellDoubleClick, Sub(sender As Object, e As DataGridViewCellEventArgs)
                                                 If e.RowIndex < 0 OrElse grid.CurrentRow Is Nothing Then Return
                                                 selectedBatch = TryCast(grid.CurrentRow.Tag, TransferBatchInfo)
                                                 pickDialog.DialogResult = DialogResult.OK
                                                 pickDialog.Close()
                                             End Sub

            pickDialog.Controls.Add(lblInfo)
            pickDialog.Controls.Add(grid)
            pickDialog.Controls.Add(btnOk)
            pickDialog.Controls.Add(btnCancel)
            pickDialog.AcceptButton = btnOk
            pickDialog.CancelButton = btnCancel

            If pickDialog.ShowDialog(Me) = DialogResult.OK Then
                ' A double-click has already set selectedBatch. The OK button path reads the
                ' current row here instead.
                If selectedBatch Is Nothing AndAlso grid.CurrentRow IsNot Nothing Then
                    selectedBatch = TryCast(grid.CurrentRow.Tag, TransferBatchInfo)
                End If
            End If
        End Using

        Return selectedBatch
    End Function

    ''' <summary>
    ''' Adds a product chosen by ID. It requires a source warehouse, lists that product's positive
    ''' batches, lets the user pick one, fills a blank code or name from the caller's values and
    ''' then adds or merges the row. Each failure shows a warning and adds nothing.
    ''' </summary>
    Private Sub AddTransferProductById(productId As Integer, productCode As String, productName As String, barcode As String)
        Dim fromWarehouseId = WarehouseHelper.GetSelectedWarehouseId(cmbFromWarehouse)
        If Not fromWarehouseId.HasValue OrElse fromWarehouseId.Value <= 0 Then
            MessageBox.Show("اختر المخزن المصدر أولاً.", "التحويل المخزني", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            cmbFromWarehouse.Focus()
            Return
        End If

        Dim availableBatches = GetAvailableTransferBatchList(fromWarehouseId.Value, productId, barcode)
        If availableBatches.Count = 0 Then
            MessageBox.Show("الصنف غير متاح في المخزن المصدر.", "التحويل المخزني", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        Dim selectedBatch = SelectTransferBatchFromList(availableBatches, "اختيار تاريخ الصلاحية")
        If selectedBatch Is Nothing Then Return

        ' The query returns trimmed code and name from the product table. The caller's values are
        ' used only when those come back empty.
        If selectedBatch.ProductCode = "" Then selectedBatch.ProductCode = productCode.Trim()
        If selectedBatch.ProductName = "" Then selectedBatch.ProductName = productName.Trim()
        AddBatchToDetails(selectedBatch)
    End Sub

    ''' <summary>
    ''' Single-result version of the lookup query. It returns the first positive batch in expiry
    ''' order across all matching products, or Nothing for blank text, no match or a failed query.
    ''' </summary>
    Private Function GetAvailableTransferBatchByLookup(warehouseId As Integer, lookupText As String) As TransferBatchInfo
        Dim lookup As String = If(lookupText, "").Trim()
        If lookup = "" Then Return Nothing

        Try
            Using con As New SqlConnection(cs)
                con.Open()
                Dim sql =
"SELECT TOP 1 " &
" Product.PID, " &
" RTRIM(Product.ProductCode) AS ProductCode, " &
" RTRIM(Product.ProductName) AS ProductName, " &
" CAST('' AS NVARCHAR(100)) AS Barcode, " &
" ISNULL(Product.CostPrice, 0) AS CostPrice, " &
" ISNULL(Product.SellingPrice, 0) AS SellingPrice, " &
" StockMovement.ExpiryDate, " &
" CAST(ISNULL(SUM(StockMovement.SignedQty), 0) AS DECIMAL(18,4)) AS QtyBase " &
"FROM dbo.StockMovement " &
"INNER JOIN dbo.Product ON Product.PID = StockMovement.ProductID " &
"WHERE StockMovement.WarehouseID=@WarehouseID " &
"AND (" &
"RTRIM(Product.ProductCode)=@Lookup " &
"OR RTRIM(ISNULL(Product.Barcode,''))=@Lookup " &
"OR Product.PID IN (" &
"SELECT lookupMovement.ProductID " &
"FROM dbo.StockMovement lookupMovement " &
"WHERE lookupMovement.WarehouseID=@WarehouseID AND RTRIM(ISNULL(lookupMovement.Barcode,''))=@Lookup" &
")" &
") " &
"GROUP BY Product.PID, Product.ProductCode, Product.ProductName, Product.CostPrice, Product.SellingPrice, StockMovement.ExpiryDate " &
"HAVING ISNULL(SUM(StockMovement.SignedQty), 0) > 0 " &
"ORDER BY CASE WHEN StockMovement.ExpiryDate IS NULL THEN 1 ELSE 0 END, StockMovement.ExpiryDate"

                Using cmd As New SqlCommand(sql, con)
                    cmd.Parameters.AddWithValue("@WarehouseID", warehouseId)
                    cmd.Parameters.AddWithValue("@Lookup", lookup)
                    Using dr = cmd.ExecuteReader()
                        If dr.Read() Then
                            Dim info As New TransferBatchInfo With {
                                .ProductId = CInt(Val(dr("PID"))),
                                .ProductCode = dr("ProductCode").ToString().Trim(),
                                .ProductName = dr("ProductName").ToString().Trim(),
                                .Barcode = dr("Barcode").ToString().Trim(),
                                .CostPrice = CDec(Val(dr("CostPrice"))),
                                .SellingPrice = CDec(Val(dr("SellingPrice"))),
                                .ExpiryValue = If(dr("ExpiryDate") Is DBNull.Value, Nothing, dr("ExpiryDate")),
                                .AvailableBaseQty = CDec(Val(dr("QtyBase")))
                            }

                            Dim unitInfo = ProductUnitHelper.LoadProductUnitInfo(info.ProductId)
                            Dim defUnit = ProductUnitHelper.LevelStringToInt(unitInfo.DefaultSalesUnit)
                            If defUnit < 1 OrElse defUnit > 3 Then defUnit = 1

                            info.UnitName = GetUnitDisplayByLevel(unitInfo, defUnit)
                            If info.UnitName = "" Then info.UnitName = "وحدة"
                            info.AvailableQty = ProductUnitHelper.ConvertSmallQtyToUnitByLevel(unitInfo, info.AvailableBaseQty, defUnit)
                            info.ExpiryText = FormatExpiry(info.ExpiryValue)
                            Return info
                        End If
                    End Using
                End Using
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Adds a batch, or merges it into the row holding the same product, barcode and expiry day. A
    ''' merge either replaces the quantity with the whole available balance in the row's current
    ''' unit, or adds one unit under the balance cap of IncrementExistingRowQty. Bulk load passes
    ''' focusAddedRow as False so no editor opens for each row.
    ''' </summary>
    Private Sub AddBatchToDetails(batch As TransferBatchInfo, Optional useFullAvailableQty As Boolean = False, Optional focusAddedRow As Boolean = True)
        If batch Is Nothing Then Return
        Dim existingRow As DataGridViewRow = FindExistingDetailRow(batch.ProductId, batch.Barcode, GetExpiryKey(batch.ExpiryValue))
        If existingRow IsNot Nothing Then
            If useFullAvailableQty Then
                Dim rowUnitInfo As ProductUnitHelper.ProductUnitInfo = ProductUnitHelper.LoadProductUnitInfo(batch.ProductId)
                ' The full balance is converted into whatever unit the row already shows. For
                ' example, 24 base units in a row showing a unit with factor 12 set the quantity
                ' to 2.
                existingRow.Cells("colTransferQty").Value = Math.Round(ProductUnitHelper.ConvertSmallQtyToUnitByLevel(rowUnitInfo, batch.AvailableBaseQty, GetRowTransferUnitLevel(existingRow, rowUnitInfo)), 4)
                RefreshDetailRow(existingRow)
            Else
                IncrementExistingRowQty(existingRow)
            End If
            If focusAddedRow Then
                FocusTransferQtyCell(existingRow)
            End If
            UpdateTotals()
            Return
        End If
        ' A new row starts empty. PopulateDetailRow writes its identity, unit list and quantity,
        ' and RefreshDetailRow then derives the remaining cells.
        Dim newRowIndex As Integer = dgvDetails.Rows.Add()
        Dim detailRow As DataGridViewRow = dgvDetails.Rows(newRowIndex)
        PopulateDetailRow(detailRow, batch, useFullAvailableQty)
        ' Under Mono the new row's code cell may already be in edit mode; its editor would
        ' otherwise write its empty text back over the code when the edit ends.
        If dgvDetails.IsCurrentCellInEditMode Then dgvDetails.RefreshEdit()
        ' Fills the derived columns, meaning the available quantity in the unit, the base quantity
        ' and both prices, which PopulateDetailRow leaves blank.
        RefreshDetailRow(detailRow)
        If focusAddedRow Then
            FocusTransferQtyCell(detailRow)
        End If
        UpdateTotals()
    End Sub

    ''' <summary>
    ''' Writes a batch into a row. The unit is the batch's unit name resolved to a level, or level 3
    ''' when the full balance is requested. The default quantity is that full balance, or otherwise
    ''' one unit capped by the batch's available quantity: 12 available gives 1 and 0.5 available
    ''' gives 0.5. A zero or negative default falls back to the batch's available quantity.
    ''' </summary>
    Private Sub PopulateDetailRow(detailRow As DataGridViewRow, batch As TransferBatchInfo, Optional useFullAvailableQty As Boolean = False)
        If detailRow Is Nothing OrElse batch Is Nothing Then Return
        Dim unitInfo As ProductUnitHelper.ProductUnitInfo = ProductUnitHelper.LoadProductUnitInfo(batch.ProductId)
        Dim unitLevel As Integer = ResolveTransferUnitLevel(unitInfo, batch.UnitName)
        If useFullAvailableQty Then
            unitLevel = 3
        End If
        Dim unitName As String = GetUnitDisplayByLevel(unitInfo, unitLevel)
        Dim availableQty As Decimal = ProductUnitHelper.ConvertSmallQtyToUnitByLevel(unitInfo, batch.AvailableBaseQty, unitLevel)
        Dim defaultQty As Decimal = If(useFullAvailableQty, availableQty, Math.Min(batch.AvailableQty, 1D))
        If defaultQty <= 0 Then
            defaultQty = batch.AvailableQty
        End If

        detailRow.Cells("colTransferProductID").Value = batch.ProductId
        detailRow.Cells("colTransferCode").Value = batch.ProductCode
        detailRow.Cells("colTransferName").Value = batch.ProductName
        detailRow.Cells("colTransferExpiry").Value = batch.ExpiryText
        detailRow.Cells("colTransferAvailableBaseQty").Value = Math.Round(batch.AvailableBaseQty, 4)
        detailRow.Cells("colTransferExpiryValue").Value = batch.ExpiryValue

        ' Tag is set before the unit and quantity cells. Refreshes raised by those writes through
        ' CellValueChanged then find this batch instead of rebuilding one from the database.
        detailRow.Tag = batch

        ' Each row gets its own unit list because products differ in units. A unit name missing
        ' from the list falls back to the first item, so the value set here is always one of the
        ' cell's items.
        Dim unitCell = TryCast(detailRow.Cells("colTransferUnit"), DataGridViewComboBoxCell)
        If unitCell IsNot Nothing Then
            unitCell.Items.Clear()

            For Each unitItem In GetProductUnitNames(unitInfo)
                unitCell.Items.Add(unitItem)
            Next

            If unitCell.Items.Contains(unitName) Then
                unitCell.Value = unitName
            ElseIf unitCell.Items.Count > 0 Then
                unitCell.Value = unitCell.Items(0)
            End If
        End If

        ' The quantity is written last, after the unit it is expressed in.
        detailRow.Cells("colTransferQty").Value = Math.Round(defaultQty, 4)
    End Sub

    ''' <summary>
    ''' Reads the product's current prices, code and name. A non-positive ID returns an object with
    ''' only the ID set, and a failed read is caught and returns the same, so callers always get an
    ''' object with zero prices at worst.
    ''' </summary>
    Private Function GetProductPriceInfo(productId As Integer) As TransferBatchInfo
        Dim info As New TransferBatchInfo With {.ProductId = productId}
        If productId <= 0 Then Return info

        Try
            Using con As New SqlConnection(cs)
                con.Open()
                Using cmd As New SqlCommand("SELECT ISNULL(CostPrice,0), ISNULL(SellingPrice,0), RTRIM(ISNULL(ProductCode,'')), RTRIM(ISNULL(ProductName,'')) FROM dbo.Product WHERE PID=@ProductID", con)
                    cmd.Parameters.AddWithValue("@ProductID", productId)
                    Using dr = cmd.ExecuteReader()
                        If dr.Read() Then
                            info.CostPrice = CDec(Val(dr.GetValue(0)))
                            info.SellingPrice = CDec(Val(dr.GetValue(1)))
                            info.ProductCode = dr.GetValue(2).ToString().Trim()
                            info.ProductName = dr.GetValue(3).ToString().Trim()
                        End If
                    End Using
                End Using
            End Using
        Catch
        End Try

        Return info
    End Function

    ''' <summary>
    ''' Distinct, non-empty display names of the product's units, in table order. A product with
    ''' none still gets one fixed name, so the unit combo always has an item.
    ''' </summary>
    Private Function GetProductUnitNames(info As ProductUnitHelper.ProductUnitInfo) As List(Of String)
        Dim result As New List(Of String)()
        For Each row As DataRow In ProductUnitHelper.GetUnitsDataTable(info).Rows
            Dim displayName As String = row("DisplayName").ToString().Trim()
            If displayName <> "" AndAlso Not result.Contains(displayName) Then
                result.Add(displayName)
            End If
        Next
        If result.Count = 0 Then
            result.Add("وحدة")
        End If
        Return result
    End Function

    ''' <summary>
    ''' Display name for a unit level, found in four steps. First the row with that exact level;
    ''' then a row whose factor to the smallest unit equals the requested level's factor; then the
    ''' first unit row; and only for an empty table, the helper's own name for the level. Levels
    ''' outside 1 to 3 are treated as 1.
    ''' </summary>
    Private Function GetUnitDisplayByLevel(info As ProductUnitHelper.ProductUnitInfo, level As Integer) As String
        If level < 1 OrElse level > 3 Then level = 1
        Dim units = ProductUnitHelper.GetUnitsDataTable(info)
        For Each row As DataRow In units.Rows
            If CInt(row("UnitLevel")) = level Then
                Return row("DisplayName").ToString().Trim()
            End If
        Next
        Dim factor As Decimal = ProductUnitHelper.GetFactorToSmall(info, level)
        For Each row As DataRow In units.Rows
            Dim rowFactor As Decimal = ProductUnitHelper.GetFactorToSmall(info, CInt(row("UnitLevel")))
            If rowFactor = factor Then
                Return row("DisplayName").ToString().Trim()
            End If
        Next
        If units.Rows.Count > 0 Then
            Return units.Rows(0)("DisplayName").ToString().Trim()
        End If
        Return ProductUnitHelper.GetUnitNameByLevel(info, level).Trim()
    End Function

    ''' <summary>
    ''' Maps a displayed unit name back to its level. It tries a case-insensitive match on display
    ''' names, then the helper's name match when that returns 1 to 3, then the default sales unit,
    ''' and finally 1. Blank text goes straight to the default.
    ''' </summary>
    Private Function ResolveTransferUnitLevel(info As ProductUnitHelper.ProductUnitInfo, unitText As String) As Integer
        Dim target As String = If(unitText, "").Trim()
        If target <> "" Then
            For Each row As DataRow In ProductUnitHelper.GetUnitsDataTable(info).Rows
                If String.Equals(row("DisplayName").ToString().Trim(), target, StringComparison.OrdinalIgnoreCase) Then
                    Return CInt(row("UnitLevel"))
                End If
            Next

            Dim levelByName As Integer = ProductUnitHelper.GetLevelByUnitName(info, target)
            If levelByName >= 1 AndAlso levelByName <= 3 Then
                Return levelByName
            End If
        End If

        Dim defaultLevel As Integer = ProductUnitHelper.LevelStringToInt(info.DefaultSalesUnit)
        If defaultLevel >= 1 AndAlso defaultLevel <= 3 Then
            Return defaultLevel
        End If

        Return 1
    End Function

    ''' <summary>
    ''' Level of the unit shown in the row's combo. An empty cell resolves to the product's default
    ''' sales unit.
    ''' </summary>
    Private Function GetRowTransferUnitLevel(row As DataGridViewRow, info As ProductUnitHelper.ProductUnitInfo) As Integer
        Return ResolveTransferUnitLevel(info, (If(row.Cells("colTransferUnit").Value, "")).ToString())
    End Function

    Private Function GetRowBatchInfo(row As DataGridViewRow) As TransferBatchInfo
        If row Is Nothing Then Return Nothing
        Return TryCast(row.Tag, TransferBatchInfo)
    End Function

    ''' <summary>
    ''' Returns the row's batch. When the Tag is empty, it rebuilds one from current product prices
    ''' and the row's cells, then stores it in Tag so later refreshes reuse it. A rebuilt batch has
    ''' an empty barcode, which matches the batches the lookup queries return.
    ''' </summary>
    Private Function EnsureRowBatchInfo(row As DataGridViewRow) As TransferBatchInfo
        Dim info As TransferBatchInfo = GetRowBatchInfo(row)
        If info IsNot Nothing Then Return info
        Dim productId As Integer = CInt(Val(row.Cells("colTransferProductID").Value))
        info = GetProductPriceInfo(productId)
        If info.ProductCode = "" Then info.ProductCode = (If(row.Cells("colTransferCode").Value, "")).ToString().Trim()
        If info.ProductName = "" Then info.ProductName = (If(row.Cells("colTransferName").Value, "")).ToString().Trim()
        info.Barcode = ""
        info.ExpiryValue = row.Cells("colTransferExpiryValue").Value
        info.ExpiryText = (If(row.Cells("colTransferExpiry").Value, "")).ToString().Trim()
        info.UnitName = (If(row.Cells("colTransferUnit").Value, "")).ToString().Trim()
        info.AvailableQty = ParseDecimal(row.Cells("colTransferAvailableQty").Value)
        info.AvailableBaseQty = ParseDecimal(row.Cells("colTransferAvailableBaseQty").Value)
        row.Tag = info
        Return info
    End Function

    ''' <summary>
    ''' The barcode comes from the batch in Tag, not from a cell. A row without a batch reports an
    ''' empty barcode.
    ''' </summary>
    Private Function GetRowBarcode(row As DataGridViewRow) As String
        Dim info As TransferBatchInfo = GetRowBatchInfo(row)
        If info Is Nothing Then Return ""
        Return (If(info.Barcode, "")).Trim()
    End Function

    ''' <summary>
    ''' Finds the row for a batch key. Barcode and expiry key compare case-insensitively, and the
    ''' product ID is read from its cell, so a placeholder row with ID 0 never matches a product
    ''' with a positive ID.
    ''' </summary>
    Private Function FindExistingDetailRow(productId As Integer, barcode As String, expiryKey As String) As DataGridViewRow
        For Each rowView As DataGridViewRow In dgvDetails.Rows
            If rowView.IsNewRow Then Continue For
            Dim rowProductId As Integer = CInt(Val(rowView.Cells("colTransferProductID").Value))
            Dim rowBarcode As String = GetRowBarcode(rowView)
            Dim rowExpiryKey As String = GetExpiryKey(rowView.Cells("colTransferExpiryValue").Value)
            If rowProductId = productId AndAlso String.Equals(rowBarcode, barcode, StringComparison.OrdinalIgnoreCase) AndAlso String.Equals(rowExpiryKey, expiryKey, StringComparison.OrdinalIgnoreCase) Then
                Return rowView
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Reduces expiry to a day-level invariant string, so a DateTime from the reader and a value
    ''' read back from a cell compare equal whatever the culture or time of day. Nothing, DBNull and
    ''' blank text all give an empty key, so undated batches match each other.
    ''' </summary>
    Private Function GetExpiryKey(value As Object) As String
        If value Is Nothing OrElse value Is DBNull.Value OrElse value.ToString().Trim() = "" Then
            Return ""
        End If
        Return CDate(value).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Adds one of the row's current unit only if the result stays within the batch balance,
    ''' allowing a 0.0001 tolerance; otherwise the quantity stays as it was. With factor 12 and 30
    ''' base units available, a quantity of 2 would become 3 only if 36 fitted, so it stays 2. The
    ''' row is refreshed either way.
    ''' </summary>
    Private Sub IncrementExistingRowQty(row As DataGridViewRow)
        If row Is Nothing OrElse row.IsNewRow Then Return
        Dim productId As Integer = CInt(Val(row.Cells("colTransferProductID").Value))
        Dim info As ProductUnitHelper.ProductUnitInfo = ProductUnitHelper.LoadProductUnitInfo(productId)
        Dim unitLevel As Integer = GetRowTransferUnitLevel(row, info)
        Dim currentQty As Decimal = ParseDecimal(row.Cells("colTransferQty").Value)
        Dim availableBase As Decimal = ParseDecimal(row.Cells("colTransferAvailableBaseQty").Value)
        Dim newQty As Decimal = currentQty + 1D
        Dim newBaseQty As Decimal = ProductUnitHelper.ConvertUnitQtyToSmallByLevel(info, newQty, unitLevel)
        If newBaseQty <= availableBase + 0.0001D Then
            row.Cells("colTransferQty").Value = Math.Round(newQty, 4)
        End If
        RefreshDetailRow(row)
    End Sub

    ''' <summary>
    ''' Recomputes every derived cell from the row's unit and quantity. The available base balance
    ''' stored in the row is converted into the selected unit. The typed quantity is floored at zero
    ''' and converted to base units, and prices are converted from the product's default purchase or
    ''' sales unit into the selected one. Rows without a product ID are skipped, which leaves manual
    ''' placeholder rows untouched.
    ''' </summary>
    Private Sub RefreshDetailRow(row As DataGridViewRow)
        If row Is Nothing OrElse row.IsNewRow Then Return
        Dim productId As Integer = CInt(Val(row.Cells("colTransferProductID").Value))
        If productId <= 0 Then Return
        Dim info As ProductUnitHelper.ProductUnitInfo = ProductUnitHelper.LoadProductUnitInfo(productId)
        Dim batchInfo As TransferBatchInfo = EnsureRowBatchInfo(row)
        Dim selectedUnitText As String = (If(row.Cells("colTransferUnit").Value, "")).ToString().Trim()
        Dim unitLevel As Integer = ResolveTransferUnitLevel(info, selectedUnitText)
        ' A blank unit cell is filled with the resolved level's display name, so later reads of
        ' the cell agree with the level used here.
        If selectedUnitText = "" Then
            row.Cells("colTransferUnit").Value = GetUnitDisplayByLevel(info, unitLevel)
        End If
        Dim availableBase As Decimal = ParseDecimal(row.Cells("colTransferAvailableBaseQty").Value)
        Dim availableInUnit As Decimal = ProductUnitHelper.ConvertSmallQtyToUnitByLevel(info, availableBase, unitLevel)
        Dim qtyInUnit As Decimal = ParseDecimal(row.Cells("colTransferQty").Value)
        If qtyInUnit < 0 Then qtyInUnit = 0
        Dim qtyInBase As Decimal = ProductUnitHelper.ConvertUnitQtyToSmallByLevel(info, qtyInUnit, unitLevel)
        Dim costPriceInUnit As Decimal = 0D
        Dim sellingPriceInUnit As Decimal = 0D
        If batchInfo IsNot Nothing Then
            costPriceInUnit = ProductUnitHelper.ConvertPriceFromDefaultUnitByLevel(info, batchInfo.CostPrice, info.DefaultPurchaseUnit, unitLevel)
            sellingPriceInUnit = ProductUnitHelper.ConvertPriceFromDefaultUnitByLevel(info, batchInfo.SellingPrice, info.DefaultSalesUnit, unitLevel)
        End If
        row.Cells("colTransferAvailableQty").Value = Math.Round(availableInUnit, 4)
        row.Cells("colTransferQty").Value = Math.Round(qtyInUnit, 4)
        row.Cells("colTransferCostPrice").Value = Math.Round(costPriceInUnit, 2)
        row.Cells("colTransferSellingPrice").Value = Math.Round(sellingPriceInUnit, 2)
        row.Cells("colTransferBaseQty").Value = Math.Round(qtyInBase, 4)
        ' Exceeding the balance is only highlighted here, not corrected, and ValidateBeforeSave
        ' blocks it at save time. With 30 base units and factor 12, availability shows as 2.5, and
        ' a quantity of 3 (36 base units) turns the cell red.
        If qtyInBase > availableBase + 0.0001D Then
            row.Cells("colTransferQty").Style.BackColor = Color.MistyRose
        Else
            row.Cells("colTransferQty").Style.BackColor = Color.White
        End If
    End Sub

    ''' <summary>
    ''' Moves to the quantity cell and opens its editor with the text selected, so the next number
    ''' typed replaces the default quantity.
    ''' </summary>
    Private Sub FocusTransferQtyCell(row As DataGridViewRow)
        If row Is Nothing OrElse row.IsNewRow Then Return
        dgvDetails.ClearSelection()
        dgvDetails.CurrentCell = row.Cells("colTransferQty")
        row.Cells("colTransferQty").Selected = True
        dgvDetails.Focus()
        dgvDetails.BeginEdit(True)
    End Sub

    ''' <summary>
    ''' Same as the quantity focus, but for the code cell. It serves manual entry rows, the only
    ''' rows where CellBeginEdit allows the code to be edited.
    ''' </summary>
    Private Sub FocusTransferCodeCell(row As DataGridViewRow)
        If row Is Nothing OrElse row.IsNewRow Then Return
        dgvDetails.ClearSelection()
        dgvDetails.CurrentCell = row.Cells("colTransferCode")
        row.Cells("colTransferCode").Selected = True
        dgvDetails.Focus()
        dgvDetails.BeginEdit(True)
    End Sub

    ''' <summary>
    ''' A placeholder is a grid row with no product ID, no name and no batch in Tag. Typed code text
    ''' is ignored, so a row whose lookup failed stays a placeholder and can be retried.
    ''' </summary>
    Private Function IsManualPlaceholderRow(row As DataGridViewRow) As Boolean
        If row Is Nothing OrElse row.IsNewRow Then Return False
        Dim productId As Integer = CInt(Val(row.Cells("colTransferProductID").Value))
        Dim codeText As String = (If(row.Cells("colTransferCode").Value, "")).ToString().Trim()
        Dim nameText As String = (If(row.Cells("colTransferName").Value, "")).ToString().Trim()
        Return productId <= 0 AndAlso nameText = "" AndAlso row.Tag Is Nothing
    End Function

    Private Function FindManualPlaceholderRow() As DataGridViewRow
        For Each rowView As DataGridViewRow In dgvDetails.Rows
            If IsManualPlaceholderRow(rowView) Then
                Return rowView
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Reuses the first existing placeholder instead of adding another, so repeated Insert presses
    ''' do not pile up blank rows. A new placeholder starts with a quantity of 1 and the code cell
    ''' open for typing.
    ''' </summary>
    Private Function EnsureManualEntryRow() As DataGridViewRow
        Dim row As DataGridViewRow = FindManualPlaceholderRow()
        If row IsNot Nothing Then
            FocusTransferCodeCell(row)
            Return row
        End If

        Dim rowIndex As Integer = dgvDetails.Rows.Add()
        row = dgvDetails.Rows(rowIndex)
        row.Cells("colTransferQty").Value = 1D
        FocusTransferCodeCell(row)
        Return row
    End Function

    ''' <summary>
    ''' Removes the row only if it is still a placeholder, so a row already filled by a lookup is
    ''' kept.
    ''' </summary>
    Private Sub RemoveManualPlaceholderRow(row As DataGridViewRow)
        If row Is Nothing OrElse row.IsNewRow Then Return
        If IsManualPlaceholderRow(row) Then
            dgvDetails.Rows.Remove(row)
        End If
    End Sub

    ''' <summary>
    ''' Resolves a code or barcode into a row. It needs a source warehouse and non-blank text, and
    ''' asks the user to choose when several batches match. If another row already holds that batch,
    ''' that row gains one unit and the target placeholder is discarded. With a target row, that row
    ''' is filled; otherwise AddBatchToDetails appends or merges. Returns False when nothing was
    ''' added.
    ''' </summary>
    Private Function TryResolveLookupText(lookupText As String, Optional targetRow As DataGridViewRow = Nothing, Optional showNotFoundMessage As Boolean = True) As Boolean
        Dim fromWarehouseId = WarehouseHelper.GetSelectedWarehouseId(cmbFromWarehouse)
        If Not fromWarehouseId.HasValue OrElse fromWarehouseId.Value <= 0 Then
            MessageBox.Show("اختر المخزن المصدر أولاً.", "التحويل المخزني", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            cmbFromWarehouse.Focus()
            Return False
        End If

        Dim lookup As String = (If(lookupText, "")).Trim()
        If lookup = "" Then Return False

        Dim availableBatches = GetAvailableTransferBatchListByLookup(fromWarehouseId.Value, lookup)
        If availableBatches.Count = 0 Then
            If showNotFoundMessage Then
                MessageBox.Show("الصنف غير موجود أو ليس له رصيد في المخزن المصدر.", "التحويل المخزني", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
            Return False
        End If

        Dim selectedBatch = SelectTransferBatchFromList(availableBatches, "اختيار تاريخ الصلاحية")
        If selectedBatch Is Nothing Then Return False

        Dim duplicateRow As DataGridViewRow = FindExistingDetailRow(selectedBatch.ProductId, selectedBatch.Barcode, GetExpiryKey(selectedBatch.ExpiryValue))
        ' The ReferenceEquals check means a target row that already holds this batch is
        ' repopulated below, not removed.
        If duplicateRow IsNot Nothing AndAlso targetRow IsNot Nothing AndAlso Not ReferenceEquals(duplicateRow, targetRow) Then
            IncrementExistingRowQty(duplicateRow)
            RemoveManualPlaceholderRow(targetRow)
            FocusTransferQtyCell(duplicateRow)
            UpdateTotals()
            Return True
        End If

        If targetRow IsNot Nothing Then
            PopulateDetailRow(targetRow, selectedBatch)
            RefreshDetailRow(targetRow)
            FocusTransferQtyCell(targetRow)
            UpdateTotals()
            Return True
        End If

        AddBatchToDetails(selectedBatch)
        Return True
    End Function

    ''' <summary>
    ''' Recounts totals from the cells: one item per non-new row, base quantities summed as stored,
    ''' and value as quantity times the per-unit price in the row's unit. For example, a quantity of
    ''' 2 at a cost of 15 adds 30 to the cost total. Cells are read as RefreshDetailRow last wrote
    ''' them.
    ''' </summary>
    Private Sub UpdateTotals()
        Dim totalItems As Integer = 0
        Dim totalBase As Decimal = 0
        Dim totalCost As Decimal = 0
        Dim totalSelling As Decimal = 0
        For Each row As DataGridViewRow In dgvDetails.Rows
            If row.IsNewRow Then Continue For
            totalItems += 1
            totalBase += ParseDecimal(row.Cells("colTransferBaseQty").Value)
            totalCost += ParseDecimal(row.Cells("colTransferQty").Value) * ParseDecimal(row.Cells("colTransferCostPrice").Value)
            totalSelling += ParseDecimal(row.Cells("colTransferQty").Value) * ParseDecimal(row.Cells("colTransferSellingPrice").Value)
        Next
        lblItemsCount.Text = "عدد الأصناف: " & totalItems.ToString()
        lblTotalBaseQty.Text = "إجمالي الكمية الفعلية: " & totalBase.ToString("0.####")
        lblTotalCost.Text = "إجمالي التكلفة: " & totalCost.ToString("0.##")
        lblTotalSelling.Text = "إجمالي البيع: " & totalSelling.ToString("0.##")
    End Sub

    ''' <summary>
    ''' Enables or disables all editing controls as one switch and sets the title. The issue voucher
    ''' loader then replaces the title with its own status text.
    ''' </summary>
    Private Sub ApplyReviewMode(isReview As Boolean)
        _isReviewMode = isReview
        cmbFromWarehouse.Enabled = Not isReview
        cmbToWarehouse.Enabled = Not isReview
        dtpTransferDate.Enabled = Not isReview
        txtRemarks.ReadOnly = isReview
        Button1.Enabled = Not isReview
        btnLoadStockItems.Enabled = Not isReview
        chkTransferFullBalance.Enabled = Not isReview
        btnRemoveLine.Enabled = Not isReview
        btnSave.Enabled = Not isReview
        dgvDetails.ReadOnly = isReview
        colTransferUnit.ReadOnly = isReview
        colTransferQty.ReadOnly = isReview

        If isReview Then
            lblTitle.Text = "تحويل مخزني (قديم) - مراجعة"
        Else
            lblTitle.Text = "إذن صرف (تحويل مخازن)"
        End If
    End Sub

    ''' <summary>اتحميل إذن صرف قديم (موصول من شاشة استلام إذن الصرف) جوّه نفس شكل شاشة التحويل وللقراءة بس.</summary>
    Public Sub LoadIssueVoucherForReview(transferGuid As Guid)
        ' Warehouses are loaded here too when the combos are empty. This also builds the branch
        ' destination map that the ToNodeID lookup below relies on.
        Try
            _loadingScreen = True
            If cmbFromWarehouse.Items.Count = 0 OrElse cmbToWarehouse.Items.Count = 0 Then
                LoadWarehouses()
            End If

            Dim t As DataRow = Nothing
            Using con As New SqlConnection(cs)
                con.Open()
                ' Exactly one header row is required. Zero or several rows leave t empty and end
                ' with a warning, and the Finally still clears the flag.
                Using cmd As New SqlCommand("SELECT * FROM dbo.BranchStockTransfer WHERE TransferGuid=@G", con)
                    cmd.Parameters.AddWithValue("@G", transferGuid)
                    Dim tt As New DataTable()
                    Using da As New SqlDataAdapter(cmd)
                        da.Fill(tt)
                    End Using
                    If tt.Rows.Count = 1 Then t = tt.Rows(0)
                End Using
            End Using
            If t Is Nothing Then
                MessageBox.Show("لم يتم العثور على إذن الصرف.", "إذن صرف", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            ' A missing or null IsInternal column counts as a branch transfer.
            Dim isInternal As Boolean = (t.Table.Columns.Contains("IsInternal") AndAlso Not IsDBNull(t("IsInternal")) AndAlso Convert.ToBoolean(t("IsInternal")))

            ' This kind of voucher has no legacy transfer ID, so the review ID is cleared.
            _reviewTransferId = 0
            txtTransferNo.Text = t("TransferNo").ToString()
            dtpTransferDate.Value = CDate(t("SentAt"))
            txtRemarks.Text = If(IsDBNull(t("Notes")), "", t("Notes").ToString())

            If Not IsDBNull(t("FromWarehouseID")) Then
                WarehouseHelper.SelectWarehouseInCombo(cmbFromWarehouse, CInt(t("FromWarehouseID")), t("FromWarehouseName").ToString())
            End If
            ' Internal vouchers select the target warehouse directly. Branch vouchers select their
            ' node's offset ID, and if that node is not in the combo, the target selection is left
            ' as it was.
            If isInternal AndAlso Not IsDBNull(t("ToWarehouseID")) Then
                WarehouseHelper.SelectWarehouseInCombo(cmbToWarehouse, CInt(t("ToWarehouseID")), t("ToWarehouseName").ToString())
            ElseIf _branchDestinations.ContainsKey(BranchDestinationIdBase + CInt(t("ToNodeID"))) Then
                cmbToWarehouse.SelectedValue = BranchDestinationIdBase + CInt(t("ToNodeID"))
            End If

            dgvDetails.Rows.Clear()
            For Each lr As DataRow In BranchStockTransferHelper.LoadBranchStockTransferLines(cs, transferGuid).Rows
                Dim pid As Integer = CInt(lr("ProductID"))
                Dim baseQty As Decimal = CDec(lr("BaseQty"))
                Dim info = ProductUnitHelper.LoadProductUnitInfo(pid)
                ' StockVoucherCommon chooses each line's unit from its base quantity. The
                ' displayed quantity is the base quantity divided by that unit's factor, so 24
                ' base units with factor 12 show as 2.
                Dim unitChoice = StockVoucherCommon.DisplayUnitFor(info, baseQty)
                Dim qty As Decimal = Math.Round(baseQty / unitChoice.Factor, 4)
                Dim expiryVal = If(IsDBNull(lr("ExpiryDate")), Nothing, lr("ExpiryDate"))
                Dim unitDisplay As String = GetUnitDisplayByLevel(info, unitChoice.Level)

                Dim r As DataGridViewRow = dgvDetails.Rows(dgvDetails.Rows.Add())
                r.Cells("colTransferProductID").Value = pid
                r.Cells("colTransferCode").Value = lr("ProductCode").ToString()
                r.Cells("colTransferName").Value = lr("ProductName").ToString()
                r.Cells("colTransferExpiry").Value = FormatExpiry(expiryVal)
                ' Available is set to the sent quantity, so no row can show as over its balance
                ' during review.
                r.Cells("colTransferAvailableQty").Value = qty
                r.Cells("colTransferQty").Value = qty
                r.Cells("colTransferBaseQty").Value = Math.Round(baseQty, 4)
                r.Cells("colTransferAvailableBaseQty").Value = Math.Round(baseQty, 4)
                r.Cells("colTransferExpiryValue").Value = expiryVal

                Dim unitCell = TryCast(r.Cells("colTransferUnit"), DataGridViewComboBoxCell)
                If unitCell IsNot Nothing Then
                    unitCell.Items.Clear()
                    For Each un In GetProductUnitNames(info)
                        unitCell.Items.Add(un)
                    Next
                    If unitCell.Items.Contains(unitDisplay) Then
                        unitCell.Value = unitDisplay
                    ElseIf unitCell.Items.Count > 0 Then
                        unitCell.Value = unitCell.Items(0)
                    End If
                End If
                ' Prices come from the product table as it is now, not as it was when the voucher
                ' was sent.
                Dim batch = GetProductPriceInfo(pid)
                batch.ProductId = pid
                batch.ExpiryValue = expiryVal
                batch.ExpiryText = FormatExpiry(expiryVal)
                batch.UnitName = unitDisplay
                batch.AvailableQty = qty
                batch.AvailableBaseQty = baseQty
                r.Tag = batch
                ' The refresh fills the price cells and confirms the unit and base values set
                ' above.
                RefreshDetailRow(r)
            Next

            UpdateTotals()
            ApplyReviewMode(True)

            Dim stLabel As String = ""
            ' For a resolved voucher, the title gets the resolution time and, when present, the
            ' trimmed resolution note in parentheses.
            If Not IsDBNull(t("ResolvedAt")) Then
                stLabel = " — " & CDate(t("ResolvedAt")).ToString("yyyy/MM/dd HH:mm") & If(Not IsDBNull(t("ResolveNote")) AndAlso t("ResolveNote").ToString().Trim() <> "", " (" & t("ResolveNote").ToString().Trim() & ")", "")
            End If
            lblTitle.Text = "إذن صرف " & t("TransferNo").ToString() & " - " & frmWarehouseTransferRecord.IssueVoucherStatusText(t("Status").ToString()) & stLabel
        Catch ex As Exception
            MessageBox.Show(ex.Message, "إذن صرف", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            _loadingScreen = False
        End Try
    End Sub

    ''' <summary>
    ''' Loads a legacy transfer for review; non-positive IDs are ignored. Header and details are
    ''' read on one connection. A missing header shows a warning and exits, and the Finally still
    ''' clears the flag.
    ''' </summary>
    Public Sub LoadTransferForReview(transferId As Integer)
        If transferId <= 0 Then Return

        Try
            _loadingScreen = True

            If cmbFromWarehouse.Items.Count = 0 OrElse cmbToWarehouse.Items.Count = 0 Then
                LoadWarehouses()
            End If

            Using con As New SqlConnection(cs)
                con.Open()

                ' The header sets the number, date, remarks and both combos, using the saved names
                ' when an ID is not in the combo.
                Using cmdHead As New SqlCommand("SELECT TOP 1 TransferID, TransferNo, TransferDate, FromWarehouseID, FromWarehouseName, ToWarehouseID, ToWarehouseName, ISNULL(Remarks,'') AS Remarks FROM dbo.WarehouseTransfer WHERE TransferID=@TransferID", con)
                    cmdHead.Parameters.AddWithValue("@TransferID", transferId)
                    Using dr = cmdHead.ExecuteReader()
                        If Not dr.Read() Then
                            MessageBox.Show("لم يتم العثور على التحويل المطلوب.", "التحويل المخزني", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            Exit Sub
                        End If

                        _reviewTransferId = transferId
                        txtTransferNo.Text = dr("TransferNo").ToString().Trim()
                        dtpTransferDate.Value = CDate(dr("TransferDate"))
                        txtRemarks.Text = dr("Remarks").ToString()
                        WarehouseHelper.SelectWarehouseInCombo(cmbFromWarehouse, CInt(Val(dr("FromWarehouseID"))), dr("FromWarehouseName").ToString())
                        WarehouseHelper.SelectWarehouseInCombo(cmbToWarehouse, CInt(Val(dr("ToWarehouseID"))), dr("ToWarehouseName").ToString())
                    End Using
                End Using

                dgvDetails.Rows.Clear()

                ' Detail lines come back in insertion order, so the grid matches the order in
                ' which they were saved.
                Using cmdDet As New SqlCommand("SELECT ProductID, RTRIM(ISNULL(ProductCode,'')) AS ProductCode, RTRIM(ISNULL(ProductName,'')) AS ProductName, RTRIM(ISNULL(Barcode,'')) AS Barcode, ExpiryDate, RTRIM(ISNULL(UnitName,'')) AS UnitName, ISNULL(UnitLevel,0) AS UnitLevel, Qty, BaseQty FROM dbo.WarehouseTransferDetails WHERE TransferID=@TransferID ORDER BY DetailID", con)
                    cmdDet.Parameters.AddWithValue("@TransferID", transferId)
                    Using dr = cmdDet.ExecuteReader()
                        While dr.Read()
                            Dim productId As Integer = CInt(Val(dr("ProductID")))
                            Dim unitName As String = dr("UnitName").ToString().Trim()
                            Dim savedQty As Decimal = CDec(Val(dr("Qty")))
                            Dim savedBaseQty As Decimal = CDec(Val(dr("BaseQty")))
                            Dim expiryValue As Object = If(dr("ExpiryDate") Is DBNull.Value, Nothing, dr("ExpiryDate"))

                            Dim unitInfo As ProductUnitHelper.ProductUnitInfo = ProductUnitHelper.LoadProductUnitInfo(productId)
                            Dim availableQty As Decimal = savedQty
                            ' A saved level of 0 or out of range, which is what ISNULL yields for
                            ' a missing level, falls back to resolving the saved unit name.
                            Dim unitLevel As Integer = CInt(Val(dr("UnitLevel")))
                            If unitLevel < 1 OrElse unitLevel > 3 Then
                                unitLevel = ResolveTransferUnitLevel(unitInfo, unitName)
                            End If
                            unitName = GetUnitDisplayByLevel(unitInfo, unitLevel)
                            ' Availability is derived from the saved base quantity, so it equals
                            ' the transferred amount in the chosen unit.
                            availableQty = ProductUnitHelper.ConvertSmallQtyToUnitByLevel(unitInfo, savedBaseQty, unitLevel)

                            Dim rowIndex As Integer = dgvDetails.Rows.Add()
                            Dim detailRow As DataGridViewRow = dgvDetails.Rows(rowIndex)
                            detailRow.Cells("colTransferProductID").Value = productId
                            detailRow.Cells("colTransferCode").Value = dr("ProductCode").ToString().Trim()
                            detailRow.Cells("colTransferName").Value = dr("ProductName").ToString().Trim()
                            detailRow.Cells("colTransferExpiry").Value = FormatExpiry(expiryValue)
                            detailRow.Cells("colTransferAvailableQty").Value = Math.Round(availableQty, 4)
                            detailRow.Cells("colTransferQty").Value = Math.Round(savedQty, 4)
                            detailRow.Cells("colTransferBaseQty").Value = Math.Round(savedBaseQty, 4)
                            detailRow.Cells("colTransferAvailableBaseQty").Value = Math.Round(savedBaseQty, 4)
                            detailRow.Cells("colTransferExpiryValue").Value = expiryValue

                            Dim unitCell = TryCast(detailRow.Cells("colTransferUnit"), DataGridViewComboBoxCell)
                            If unitCell IsNot Nothing Then
                                unitCell.Items.Clear()
                                For Each unitNameValue In GetProductUnitNames(unitInfo)
                                    unitCell.Items.Add(unitNameValue)
                                Next
                                If unitName <> "" AndAlso unitCell.Items.Contains(unitName) Then
                                    unitCell.Value = unitName
                                ElseIf unitCell.Items.Count > 0 Then
                                    unitCell.Value = unitCell.Items(0)
                                End If
                            End If

                            Dim batch = GetProductPriceInfo(productId)
                            batch.ProductId = productId
                            If batch.ProductCode = "" Then batch.ProductCode = dr("ProductCode").ToString().Trim()
                            If batch.ProductName = "" Then batch.ProductName = dr("ProductName").ToString().Trim()
                            batch.Barcode = dr("Barcode").ToString().Trim()
                            batch.ExpiryValue = expiryValue
                            batch.ExpiryText = FormatExpiry(expiryValue)
                            batch.UnitName = unitName
                            batch.AvailableQty = availableQty
                            batch.AvailableBaseQty = savedBaseQty
                            detailRow.Tag = batch
                            RefreshDetailRow(detailRow)
                        End While
                    End Using
                End Using
            End Using

            UpdateTotals()
            ApplyReviewMode(True)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            _loadingScreen = False
        End Try
    End Sub

    ''' <summary>
    ''' Decimal, Double and Integer values are taken directly. Anything else is parsed with the
    ''' current culture first and then the invariant culture. Nothing, DBNull and text neither
    ''' culture can parse become 0.
    ''' </summary>
    Private Function ParseDecimal(value As Object) As Decimal
        If value Is Nothing OrElse value Is DBNull.Value Then Return 0D
        If TypeOf value Is Decimal Then Return CDec(value)
        If TypeOf value Is Double Then Return CDec(CDbl(value))
        If TypeOf value Is Integer Then Return CDec(CInt(value))
        Dim text As String = value.ToString().Trim()
        Dim parsed As Decimal
        If Decimal.TryParse(text, NumberStyles.Any, CultureInfo.CurrentCulture, parsed) Then Return parsed
        If Decimal.TryParse(text, NumberStyles.Any, CultureInfo.InvariantCulture, parsed) Then Return parsed
        Return 0D
    End Function

    ''' <summary>
    ''' Checks in this order: voucher number, source, target, source differing from target, at least
    ''' one row, then each row after a refresh. Every row must have a quantity and base quantity
    ''' above zero and a base quantity within its balance plus 0.0001. The first failure shows a
    ''' message, focuses the control or quantity cell concerned, and returns False.
    ''' </summary>
    Private Function ValidateBeforeSave() As Boolean
        If txtTransferNo.Text.Trim() = "" Then
            MessageBox.Show("رقم التحويل غير صحيح.", "التحويل المخزني", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        Dim fromId = WarehouseHelper.GetSelectedWarehouseId(cmbFromWarehouse)
        Dim toId = WarehouseHelper.GetSelectedWarehouseId(cmbToWarehouse)
        If Not fromId.HasValue OrElse fromId.Value <= 0 Then
            MessageBox.Show("اختر المخزن المصدر.", "التحويل المخزني", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            cmbFromWarehouse.Focus()
            Return False
        End If

        If Not toId.HasValue OrElse toId.Value <= 0 Then
            MessageBox.Show("اختر المخزن الهدف.", "التحويل المخزني", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            cmbToWarehouse.Focus()
            Return False
        End If

        If fromId.Value = toId.Value Then
            MessageBox.Show("لا يمكن التحويل إلى نفس المخزن.", "التحويل المخزني", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            cmbToWarehouse.Focus()
            Return False
        End If

        If dgvDetails.Rows.Count = 0 Then
            MessageBox.Show("أضف صنفًا واحدًا على الأقل إلى تفاصيل التحويل.", "التحويل المخزني", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        For Each row As DataGridViewRow In dgvDetails.Rows
            If row.IsNewRow Then Continue For
            ' Refreshing first makes the base quantity match the row's current unit and quantity,
            ' even if the last edit raised no refresh.
            RefreshDetailRow(row)
            Dim qtyValue As Decimal = ParseDecimal(row.Cells("colTransferQty").Value)
            Dim baseQty As Decimal = ParseDecimal(row.Cells("colTransferBaseQty").Value)
            Dim availableBase As Decimal = ParseDecimal(row.Cells("colTransferAvailableBaseQty").Value)
            If qtyValue <= 0 OrElse baseQty <= 0 Then
                MessageBox.Show("كل سطر يجب أن يحتوي على كمية أكبر من صفر.", "التحويل المخزني", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                dgvDetails.CurrentCell = row.Cells("colTransferQty")
                dgvDetails.BeginEdit(True)
                Return False
            End If
            If baseQty > availableBase + 0.0001D Then
                MessageBox.Show("الكمية المطلوبة أكبر من الرصيد للصنف: " & row.Cells("colTransferName").Value.ToString(), "التحويل المخزني", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                dgvDetails.CurrentCell = row.Cells("colTransferQty")
                dgvDetails.BeginEdit(True)
                Return False
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' Net balance of one product batch, read inside the caller's transaction. The extra NULL
    ''' branch lets an undated batch match undated movements, because ExpiryDate = NULL alone never
    ''' matches.
    ''' </summary>
    Private Function GetWarehouseBalanceQty(connection As SqlConnection, transaction As SqlTransaction, warehouseId As Integer, productId As Integer, expiryValue As Object) As Decimal
        Dim sql = "SELECT ISNULL(SUM(SignedQty), 0) FROM dbo.StockMovement " &
                  "WHERE WarehouseID=@WarehouseID AND ProductID=@ProductID AND ((ExpiryDate=@ExpiryDate) OR (ExpiryDate IS NULL AND @ExpiryDate IS NULL))"

        Using cmd As New SqlCommand(sql, connection, transaction)
            cmd.Parameters.AddWithValue("@WarehouseID", warehouseId)
            cmd.Parameters.AddWithValue("@ProductID", productId)
            cmd.Parameters.AddWithValue("@ExpiryDate", If(expiryValue Is Nothing, DBNull.Value, expiryValue))
            Return CDec(Val(cmd.ExecuteScalar()))
        End Using
    End Function

    ''' <summary>
    ''' Validates the rows, converts them to base-unit draft lines and asks for confirmation. It
    ''' then sends a branch transfer when the target ID is in _branchDestinations and an internal
    ''' transfer otherwise, with all database work done by BranchStockTransferHelper. Success resets
    ''' the form; failure shows the message and keeps the grid.
    ''' </summary>
    Private Function SaveTransfer() As Boolean
        If Not ValidateBeforeSave() Then
            Return False
        End If

        Dim fromWarehouseId = WarehouseHelper.GetSelectedWarehouseId(cmbFromWarehouse).Value
        Dim toWarehouseId = WarehouseHelper.GetSelectedWarehouseId(cmbToWarehouse).Value
        ' The target name is captured before ResetForm so the final message can still show it.
        Dim destName As String = cmbToWarehouse.Text

        Dim draftLines As New List(Of BranchStockTransferDraftLine)()
        For Each row As DataGridViewRow In dgvDetails.Rows
            If row.IsNewRow Then Continue For
            Dim productId As Integer = CInt(Val(row.Cells("colTransferProductID").Value))
            Dim unitInfo As ProductUnitHelper.ProductUnitInfo = ProductUnitHelper.LoadProductUnitInfo(productId)
            Dim unitLevel As Integer = GetRowTransferUnitLevel(row, unitInfo)
            ' The quantity is converted to base units and rounded to four decimals; 2.5 in a unit
            ' with factor 12 gives 30.
            Dim requestedQtyInBase As Decimal = Math.Round(ProductUnitHelper.ConvertUnitQtyToSmallByLevel(unitInfo, ParseDecimal(row.Cells("colTransferQty").Value), unitLevel), 4)
            Dim expiryObj As Object = row.Cells("colTransferExpiryValue").Value
            Dim expiryDate As Date? = Nothing
            ' Expiry cells may hold a Date from the reader or text. Text that does not parse
            ' leaves the line undated.
            If Not expiryObj Is Nothing AndAlso Not IsDBNull(expiryObj) Then
                If TypeOf expiryObj Is Date Then
                    expiryDate = CType(expiryObj, Date)
                Else
                    Dim td As Date
                    If Date.TryParse(expiryObj.ToString(), td) Then expiryDate = td
                End If
            End If

            draftLines.Add(New BranchStockTransferDraftLine() With {
                .ProductID = productId,
                .ProductCode = (If(row.Cells("colTransferCode").Value, "")).ToString().Trim(),
                .ProductName = (If(row.Cells("colTransferName").Value, "")).ToString().Trim(),
                .ExpiryDate = expiryDate,
                .BaseQty = requestedQtyInBase
            })
        Next

        If MessageBox.Show($"حفظ إذن صرف بـ {draftLines.Count.ToString()} صنف من «{cmbFromWarehouse.Text}» إلى «{destName}»؟{vbCrLf}الكميات هتخرج من المخزن دلوقتي وتفضل «في الطريق» لحد ما تتستلم من شاشة «استلام إذن صرف».",
                "إذن صرف", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
            Return False
        End If

        Try
            Dim transferNo As String

            Dim destNode As BranchNodeInfo = Nothing
            ' The key is the combo's selected ID, so only offset IDs added by
            ' AddBranchDestinations take the branch path.
            If _branchDestinations.TryGetValue(toWarehouseId, destNode) Then
                transferNo = BranchStockTransferHelper.SendStockTransfer(cs, fromWarehouseId, destNode, draftLines, txtRemarks.Text.Trim(), _currentUserName)
            Else
                transferNo = BranchStockTransferHelper.SendInternalStockTransfer(cs, fromWarehouseId, toWarehouseId, draftLines, txtRemarks.Text.Trim(), _currentUserName)
            End If

            MessageBox.Show($"اتحفظ إذن الصرف {transferNo}.{vbCrLf}مستني الاستلام في «{destName}» من شاشة «استلام إذن صرف».",
                "إذن صرف", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ResetForm()
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message, "إذن صرف", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Performs an instant transfer in one SQL transaction. It takes the next number and inserts a
    ''' header that returns the new ID. For each row it re-checks the balance, inserts a detail,
    ''' writes an outgoing movement at the source and an incoming one at the target, and rebuilds
    ''' the product's temp stock. Any exception rolls back every write and is shown to the user.
    ''' </summary>
    Private Function SaveTransferLegacyInstant() As Boolean
        If Not ValidateBeforeSave() Then
            Return False
        End If

        Dim fromWarehouseId = WarehouseHelper.GetSelectedWarehouseId(cmbFromWarehouse).Value
        Dim toWarehouseId = WarehouseHelper.GetSelectedWarehouseId(cmbToWarehouse).Value
        Dim fromWarehouseName As String = WarehouseHelper.GetSelectedWarehouseName(cmbFromWarehouse)
        Dim toWarehouseName As String = WarehouseHelper.GetSelectedWarehouseName(cmbToWarehouse)
        Dim transferId As Integer

        Try
            Using con As New SqlConnection(cs)
                con.Open()
                Using tr As SqlTransaction = con.BeginTransaction()
                    Try
                        txtTransferNo.Text = WarehouseTransferHelper.GetNextWarehouseTransferNumber(con, tr)

                        Using cmdHead As New SqlCommand(
                            "INSERT INTO dbo.WarehouseTransfer (TransferNo, TransferDate, FromWarehouseID, FromWarehouseName, ToWarehouseID, ToWarehouseName, Remarks, ItemsCount, CreatedBy) " &
                            "VALUES (@TransferNo, @TransferDate, @FromWarehouseID, @FromWarehouseName, @ToWarehouseID, @ToWarehouseName, @Remarks, @ItemsCount, @CreatedBy); " &
                            "SELECT CAST(SCOPE_IDENTITY() AS INT);", con, tr)
                            cmdHead.Parameters.AddWithValue("@TransferNo", txtTransferNo.Text.Trim())
                            cmdHead.Parameters.AddWithValue("@TransferDate", DateTime.Now)
                            cmdHead.Parameters.AddWithValue("@FromWarehouseID", fromWarehouseId)
                            cmdHead.Parameters.AddWithValue("@FromWarehouseName", fromWarehouseName)
                            cmdHead.Parameters.AddWithValue("@ToWarehouseID", toWarehouseId)
                            cmdHead.Parameters.AddWithValue("@ToWarehouseName", toWarehouseName)
                            cmdHead.Parameters.AddWithValue("@Remarks", If(txtRemarks.Text.Trim() <> "", txtRemarks.Text.Trim(), CType(DBNull.Value, Object)))
                            cmdHead.Parameters.AddWithValue("@ItemsCount", dgvDetails.Rows.Count)
                            cmdHead.Parameters.AddWithValue("@CreatedBy", If(_currentUserName <> "", _currentUserName, CType(DBNull.Value, Object)))
                            transferId = CInt(Val(cmdHead.ExecuteScalar()))
                        End Using

                        For Each row As DataGridViewRow In dgvDetails.Rows
                            If row.IsNewRow Then Continue For

                            Dim productId As Integer = CInt(Val(row.Cells("colTransferProductID").Value))
                            Dim productCode As String = (If(row.Cells("colTransferCode").Value, "")).ToString().Trim()
                            Dim productName As String = (If(row.Cells("colTransferName").Value, "")).ToString().Trim()
                            Dim barcode As String = GetRowBarcode(row)
                            Dim expiryValue As Object = row.Cells("colTransferExpiryValue").Value

                            Dim unitInfo As ProductUnitHelper.ProductUnitInfo = ProductUnitHelper.LoadProductUnitInfo(productId)
                            Dim unitLevel As Integer = GetRowTransferUnitLevel(row, unitInfo)
                            Dim unitName As String = ProductUnitHelper.GetUnitNameByLevel(unitInfo, unitLevel).Trim()
                            Dim unitFactor As Decimal = ProductUnitHelper.GetFactorToSmall(unitInfo, unitLevel)
                            Dim qty As Decimal = ParseDecimal(row.Cells("colTransferQty").Value)
                            Dim baseQty As Decimal = ProductUnitHelper.ConvertUnitQtyToSmallByLevel(unitInfo, qty, unitLevel)
                            row.Cells("colTransferBaseQty").Value = Math.Round(baseQty, 4)

                            ' Re-reading the balance inside the transaction catches stock that
                            ' changed after the grid was filled. Exceeding it throws, which rolls
                            ' back every row written so far.
                            Dim availableBaseQty As Decimal = GetWarehouseBalanceQty(con, tr, fromWarehouseId, productId, If(expiryValue Is Nothing, DBNull.Value, expiryValue))
                            If baseQty > availableBaseQty + 0.0001D Then
                                Throw New InvalidOperationException("الكمية المتاحة تغيرت أثناء الحفظ للصنف: " & productName)
                            End If

                            Using cmdDet As New SqlCommand(
                                "INSERT INTO dbo.WarehouseTransferDetails (TransferID, ProductID, ProductCode, ProductName, Barcode, ExpiryDate, UnitName, UnitLevel, UnitFactor, Qty, BaseQty) " &
                                "VALUES (@TransferID, @ProductID, @ProductCode, @ProductName, @Barcode, @ExpiryDate, @UnitName, @UnitLevel, @UnitFactor, @Qty, @BaseQty)", con, tr)
                                cmdDet.Parameters.AddWithValue("@TransferID", transferId)
                                cmdDet.Parameters.AddWithValue("@ProductID", productId)
                                cmdDet.Parameters.AddWithValue("@ProductCode", If(productCode <> "", productCode, CType(DBNull.Value, Object)))
                                cmdDet.Parameters.AddWithValue("@ProductName", If(productName <> "", productName, CType(DBNull.Value, Object)))
                                cmdDet.Parameters.AddWithValue("@Barcode", If(barcode <> "", barcode, CType(DBNull.Value, Object)))
                                cmdDet.Parameters.AddWithValue("@ExpiryDate", If(expiryValue Is Nothing, CType(DBNull.Value, Object), expiryValue))
                                cmdDet.Parameters.AddWithValue("@UnitName", If(unitName <> "", unitName, CType(DBNull.Value, Object)))
                                cmdDet.Parameters.AddWithValue("@UnitLevel", unitLevel)
                                cmdDet.Parameters.AddWithValue("@UnitFactor", unitFactor)
                                cmdDet.Parameters.AddWithValue("@Qty", qty)
                                cmdDet.Parameters.AddWithValue("@BaseQty", baseQty)
                                cmdDet.ExecuteNonQuery()
                            End Using

                            ' The outgoing and incoming movements use the same base quantity,
                            ' barcode and expiry, and both carry the voucher number and transfer
                            ' ID. Each passes the open connection and transaction.
                            StockMovementHelper.ApplyStockChange(cs, StockMovementHelper.UnifiedStockChangeType.TransferOut,
                                productId, baseQty, DateTime.Now, fromWarehouseName, barcode, If(expiryValue Is Nothing, DBNull.Value, expiryValue), "",
                                " تحويل من مخزن" & toWarehouseName, txtTransferNo.Text.Trim(), transferId, fromWarehouseId, "",
                                Nothing, con, tr, False, False, False, False)

                            StockMovementHelper.ApplyStockChange(cs, StockMovementHelper.UnifiedStockChangeType.TransferIn,
                                productId, baseQty, DateTime.Now, toWarehouseName, barcode, If(expiryValue Is Nothing, DBNull.Value, expiryValue), "",
                                " تحويل الى مخزن" & fromWarehouseName, txtTransferNo.Text.Trim(), transferId, toWarehouseId, "",
                                Nothing, con, tr, False, False, False, False)

                            StockMovementHelper.RebuildTempStockForProduct(cs, productId, con, tr)
                        Next

                        tr.Commit()
                    Catch
                        tr.Rollback()
                        Throw
                    End Try
                End Using
            End Using

            MessageBox.Show("تم حفظ التحويل المخزني بنجاح.", "التحويل المخزني", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ResetForm()
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Opens the product lookup filtered to the source warehouse and passes this form through the
    ''' lookup's Tag. Without a source warehouse, it warns and focuses the source combo.
    ''' </summary>
    Private Sub OpenProductSearch()
        Dim warehouseId = WarehouseHelper.GetSelectedWarehouseId(cmbFromWarehouse)
        Dim warehouseName = WarehouseHelper.GetSelectedWarehouseName(cmbFromWarehouse)

        If Not warehouseId.HasValue Then
            MessageBox.Show(TransferSelectSourceWarehouseText(), TransferTitleText(), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            cmbFromWarehouse.Focus()
            Return
        End If

        My.Forms.frmProductAuditLookup.SetWarehouseFilterContext(warehouseId, warehouseName)
        My.Forms.frmProductAuditLookup.Tag = Me
        My.Forms.frmProductAuditLookup.ResetLookup(False)
        My.Forms.frmProductAuditLookup.ShowDialog(Me)
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        OpenProductSearch()
    End Sub

    ''' <summary>
    ''' Bulk load. It needs a target that differs from the source and an unlocked source, then loads
    ''' every positive batch and asks for confirmation. Each batch is added either at its full
    ''' balance or at the one-unit default, depending on the checkbox. Layout is suspended during
    ''' the loop, and no row takes focus.
    ''' </summary>
    Private Sub btnLoadStockItems_Click(sender As Object, e As EventArgs) Handles btnLoadStockItems.Click
        If _isReviewMode Then Exit Sub

        Dim fromWarehouseId = WarehouseHelper.GetSelectedWarehouseId(cmbFromWarehouse)
        Dim toWarehouseId = WarehouseHelper.GetSelectedWarehouseId(cmbToWarehouse)
        If Not fromWarehouseId.HasValue OrElse fromWarehouseId.Value <= 0 Then
            MessageBox.Show(TransferSelectSourceWarehouseText(), TransferTitleText(), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            cmbFromWarehouse.Focus()
            Return
        End If

        If Not toWarehouseId.HasValue OrElse toWarehouseId.Value <= 0 OrElse toWarehouseId.Value = fromWarehouseId.Value Then
            MessageBox.Show("اختر مخزنًا مستهدفًا مختلفًا عن المخزن المصدر.", TransferTitleText(), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            cmbToWarehouse.Focus()
            Return
        End If

        If Not WarehouseLockHelper.EnsureWarehouseUnlocked(Me, fromWarehouseId, Nothing) Then
            Return
        End If

        Dim batches = GetAllAvailableTransferBatches(fromWarehouseId.Value)
        If batches.Count = 0 Then
            MessageBox.Show("لا توجد أصناف لها رصيد في المخزن المصدر.", TransferTitleText(), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        Dim qtyInfo As String = If(chkTransferFullBalance.Checked, "بكامل الرصيد المتاح", "بكمية افتراضية 1")
        If MessageBox.Show("سيتم تحميل " & batches.Count.ToString() & " صنف/دفعة " & qtyInfo & ". هل تريد المتابعة؟", TransferTitleText(), MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
            Return
        End If

        dgvDetails.SuspendLayout()
        Try
            For Each batch In batches
                AddBatchToDetails(batch, chkTransferFullBalance.Checked, False)
            Next
        Finally
            dgvDetails.ResumeLayout()
        End Try

        UpdateTotals()
        MessageBox.Show("تم تحميل كل الأصناف ذات الرصيد من المخزن المصدر.", TransferTitleText(), MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ''' <summary>
    ''' Opens the saved transfer record list as a modal dialog over this form.
    ''' </summary>
    Private Sub btnLoadPrevious_Click(sender As Object, e As EventArgs) Handles btnLoadPrevious.Click
        Dim frm As New frmWarehouseTransferRecord()
        frm.ShowDialog(Me)
    End Sub

    ''' <summary>
    ''' Removes the current row and recounts totals.
    ''' </summary>
    Private Sub btnRemoveLine_Click(sender As Object, e As EventArgs) Handles btnRemoveLine.Click
        If dgvDetails.CurrentRow Is Nothing Then Return
        dgvDetails.Rows.Remove(dgvDetails.CurrentRow)
        UpdateTotals()
    End Sub

    Private Sub btnNew_Click(sender As Object, e As EventArgs) Handles btnNew.Click
        ResetForm()
    End Sub

    ''' <summary>
    ''' Both combos must pass the lock check before saving. In review mode the checks are skipped
    ''' and SaveTransfer is still called.
    ''' </summary>
    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        If Not _isReviewMode Then
            If Not WarehouseLockHelper.EnsureWarehouseUnlocked(Me, cmbFromWarehouse, Nothing) Then
                Exit Sub
            End If
            If Not WarehouseLockHelper.EnsureWarehouseUnlocked(Me, cmbToWarehouse, Nothing) Then
                Exit Sub
            End If
        End If
        SaveTransfer()
    End Sub

    Private Sub btnCloseForm_Click(sender As Object, e As EventArgs) Handles btnCloseForm.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Commits edits as soon as a cell is dirty, so choosing a unit in the combo raises
    ''' CellValueChanged at once instead of when focus leaves the cell.
    ''' </summary>
    Private Sub dgvDetails_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs) Handles dgvDetails.CurrentCellDirtyStateChanged
        If dgvDetails.IsCurrentCellDirty Then
            dgvDetails.CommitEdit(DataGridViewDataErrorContexts.Commit)
        End If
    End Sub

    ''' <summary>
    ''' Recomputes a row when its unit or quantity changes. The flag blocks reentry while
    ''' RefreshDetailRow writes back to the same row's cells.
    ''' </summary>
    Private Sub dgvDetails_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles dgvDetails.CellValueChanged
        If e.RowIndex < 0 OrElse e.ColumnIndex < 0 OrElse _refreshingDetailRow Then Return
        Dim columnName As String = dgvDetails.Columns(e.ColumnIndex).Name
        If columnName = "colTransferUnit" OrElse columnName = "colTransferQty" Then
            ' Mono raises CellValueChanged again when RefreshDetailRow writes back an equal value.
            _refreshingDetailRow = True
            Try
                RefreshDetailRow(dgvDetails.Rows(e.RowIndex))
            Finally
                _refreshingDetailRow = False
            End Try
            UpdateTotals()
        End If
    End Sub

    ''' <summary>
    ''' Reentrancy flag for the handler above. It is declared after the handler but shared at class
    ''' level.
    ''' </summary>
    Private _refreshingDetailRow As Boolean

    ''' <summary>
    ''' Insert opens or reuses a manual row. Enter in the code column only ends the edit, which lets
    ''' CellEndEdit run the lookup, and the key is swallowed. Delete removes the current row and
    ''' recounts totals.
    ''' </summary>
    Private Sub dgvDetails_KeyDown(sender As Object, e As KeyEventArgs) Handles dgvDetails.KeyDown
        If e.KeyCode = Keys.Insert AndAlso Not _isReviewMode Then
            EnsureManualEntryRow()
            e.SuppressKeyPress = True
            e.Handled = True
            Return
        End If

        If e.KeyCode = Keys.Return AndAlso Not _isReviewMode Then
            If dgvDetails.CurrentRow IsNot Nothing AndAlso dgvDetails.CurrentCell IsNot Nothing Then
                Dim columnName As String = dgvDetails.Columns(dgvDetails.CurrentCell.ColumnIndex).Name
                If columnName = "colTransferCode" Then
                    dgvDetails.EndEdit()
                    e.SuppressKeyPress = True
                    e.Handled = True
                    Return
                End If
            End If
        End If

        If e.KeyCode = Keys.Delete AndAlso Not _isReviewMode AndAlso dgvDetails.CurrentRow IsNot Nothing Then
            dgvDetails.Rows.Remove(dgvDetails.CurrentRow)
            UpdateTotals()
            e.SuppressKeyPress = True
        End If
    End Sub

    ''' <summary>
    ''' Data errors, such as a combo value missing from its items, are silenced instead of raising
    ''' the grid's default error.
    ''' </summary>
    Private Sub dgvDetails_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles dgvDetails.DataError
        e.ThrowException = False
    End Sub

    ''' <summary>
    ''' Cancels every edit in review mode, and code edits on rows already tied to a product.
    ''' </summary>
    Private Sub dgvDetails_CellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs) Handles dgvDetails.CellBeginEdit
        If _isReviewMode Then
            e.Cancel = True
            Return
        End If

        If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return

        Dim columnName As String = dgvDetails.Columns(e.ColumnIndex).Name
        If columnName = "colTransferCode" AndAlso Not IsManualPlaceholderRow(dgvDetails.Rows(e.RowIndex)) Then
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Ending an edit of the code cell with non-blank text triggers a lookup that fills that same
    ''' row.
    ''' </summary>
    Private Sub dgvDetails_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles dgvDetails.CellEndEdit
        If _isReviewMode Then Return
        If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return

        Dim columnName As String = dgvDetails.Columns(e.ColumnIndex).Name
        If columnName <> "colTransferCode" Then Return

        Dim detailRow As DataGridViewRow = dgvDetails.Rows(e.RowIndex)
        Dim lookupText As String = (If(detailRow.Cells("colTransferCode").Value, "")).ToString().Trim()
        If lookupText = "" Then Return

        TryResolveLookupText(lookupText, detailRow, True)
    End Sub

    ''' <summary>
    ''' Changing the source empties the grid, because every row's balance belongs to the old
    ''' warehouse. It then moves the target off the new source.
    ''' </summary>
    Private Sub cmbFromWarehouse_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbFromWarehouse.SelectedIndexChanged
        If _loadingScreen Then Return
        If dgvDetails.Rows.Count > 0 Then
            dgvDetails.Rows.Clear()
            UpdateTotals()
        End If
        EnsureDistinctWarehouseSelection()
    End Sub

    ''' <summary>
    ''' Changing the target only recalculates totals.
    ''' </summary>
    Private Sub cmbToWarehouse_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbToWarehouse.SelectedIndexChanged
        If _loadingScreen Then Return
        UpdateTotals()
    End Sub

    ''' <summary>
    ''' Collects scanner characters into the buffer. Control characters are ignored, and nothing is
    ''' captured while an editing control has focus. A gap of more than 700 ms discards the buffer,
    ''' so keys arriving a few milliseconds apart build one code, while a one-second pause starts a
    ''' new one.
    ''' </summary>
    Private Sub frmWarehouseTransfer_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Me.KeyPress
        If _isReviewMode OrElse _loadingScreen Then Exit Sub
        If Char.IsControl(e.KeyChar) Then Exit Sub
        If Not CanCaptureGlobalScan() Then Exit Sub
        Dim now As DateTime = DateTime.Now
        If _lastScanInputAt <> DateTime.MinValue AndAlso (now - _lastScanInputAt).TotalMilliseconds > 700.0 Then
            _scanBuffer = ""
        End If
        _scanBuffer &= e.KeyChar
        _lastScanInputAt = now
    End Sub

    ''' <summary>
    ''' Handles form-level keys. Insert opens a manual row when capture is allowed. Enter with
    ''' buffered text resolves it into a new or merged row, and the buffer is cleared first so a
    ''' failed lookup leaves nothing stale. The key is suppressed only when a row was added.
    ''' </summary>
    Private Sub frmWarehouseTransfer_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If _isReviewMode OrElse _loadingScreen Then Exit Sub

        If e.KeyCode = Keys.Insert AndAlso CanCaptureGlobalScan() Then
            EnsureManualEntryRow()
            e.SuppressKeyPress = True
            e.Handled = True
            Return
        End If

        If e.KeyCode = Keys.Enter AndAlso (_scanBuffer.Trim() <> "") Then
            If Not CanCaptureGlobalScan() Then
                Exit Sub
            End If

            Dim scanText As String = _scanBuffer.Trim()
            _scanBuffer = ""
            _lastScanInputAt = DateTime.MinValue

            If TryResolveLookupText(scanText, Nothing, True) Then
                e.SuppressKeyPress = True
                e.Handled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Capture is allowed when no control is active. It is blocked when the remarks box, either
    ''' combo or the date picker has focus, or when the grid is editing a cell.
    ''' </summary>
    Private Function CanCaptureGlobalScan() As Boolean
        Dim active As Control = Me.ActiveControl
        If active Is Nothing Then
            Return True
        End If
        If active Is txtRemarks OrElse active Is cmbFromWarehouse OrElse active Is cmbToWarehouse OrElse active Is dtpTransferDate Then
            Return False
        End If
        If (active Is dgvDetails OrElse dgvDetails.Contains(active)) AndAlso dgvDetails.IsCurrentCellInEditMode Then
            Return False
        End If
        Return True
    End Function
#Region "TypeClass"
    ''' <summary>
    ''' One batch as shown in a grid row and kept in its Tag: product identity, expiry as the raw
    ''' database value and as month/year text, availability in base units and in the unit named by
    ''' UnitName, and prices read from the product table.
    ''' </summary>
    Private Class TransferBatchInfo
        Public Property ProductId As Integer
        Public Property ProductCode As String = ""
        Public Property ProductName As String = ""
        Public Property Barcode As String = ""
        ''' <summary>
        ''' Holds the database date, or Nothing for an undated batch. GetExpiryKey turns it into the
        ''' merge key.
        ''' </summary>
        Public Property ExpiryValue As Object = Nothing
        Public Property ExpiryText As String = ""
        Public Property UnitName As String = ""
        ''' <summary>
        ''' Availability expressed in the unit named by UnitName.
        ''' </summary>
        Public Property AvailableQty As Decimal
        ''' <summary>
        ''' Availability in the smallest unit. Conversions to other units start from this value.
        ''' </summary>
        Public Property AvailableBaseQty As Decimal
        ''' <summary>
        ''' RefreshDetailRow treats the cost as a price per default purchase unit and the selling
        ''' price as a price per default sales unit when converting them to the row's unit.
        ''' </summary>
        Public Property CostPrice As Decimal
        Public Property SellingPrice As Decimal
    End Class
#End Region
End Class
