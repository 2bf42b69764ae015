' Shows the stock movements of products over a date range, filtered by product code, name, barcode
' and warehouse, together with the opening balance, the change over the period, the all-time
' current balance and the movement count. SearchData reads the opening balance, then the movements
' in ascending date order while accumulating a running balance, and keeps the rows in memory.
' RenderMovementGrid then converts the base quantities to the chosen display unit and lists them
' newest first. Paired helpers write the filter clauses and their parameters, and they must test
' the same inputs. A warehouse change re-runs the search, while a display-unit change only
' redraws, and a right-click menu opens the periodic inventory audit behind rows whose reference
' carries its prefix.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Text

Public Class frmItemMovement

    ''' <summary>
    ''' Set while the warehouse combo is being filled, so its SelectedIndexChanged handler does not
    ''' start a search for each item added.
    ''' </summary>
    Dim warehouseFilterLoading As Boolean = False
    ''' <summary>
    ''' Same guard for the display-unit combo, checked by its SelectedIndexChanged handler.
    ''' </summary>
    Dim displayUnitLoading As Boolean = False
    ''' <summary>
    ''' Totals in base units are filled by SearchData and read by RenderMovementGrid. Opening is the
    ''' sum before the From date, period change is the sum inside the range, and current is the sum
    ''' over all dates.
    ''' </summary>
    Dim openingBalanceBase As Decimal = 0D
    Dim periodChangeBase As Decimal = 0D
    Dim currentBalanceBase As Decimal = 0D
    ''' <summary>
    ''' In-memory rows from the last search, in ascending date order, kept so a display-unit change
    ''' can redraw without querying again.
    ''' </summary>
    Dim movementItems As New List(Of ItemMovementRowInfo)
    ''' <summary>
    ''' Holds a product ID only when the last search returned exactly one product. The summary boxes
    ''' convert to display units only then, since different products can have different unit sizes.
    ''' </summary>
    Dim summaryProductId As Integer? = Nothing
    Private _movementContextMenu As ContextMenuStrip
    Private _openMovementMenuItem As ToolStripMenuItem

    ''' <summary>
    ''' One movement row as read from the database. Every quantity is in the base unit and is
    ''' converted only when displayed. ExpiryDate is an Object so it can hold DBNull for a missing
    ''' date.
    ''' </summary>
    Private Class ItemMovementRowInfo
        Public Property MovementId As Integer
        Public Property ProductId As Integer
        Public Property ProductCode As String
        Public Property ProductName As String
        Public Property Barcode As String
        Public Property MovementDate As DateTime
        Public Property MovementType As Integer
        Public Property QtyBase As Decimal
        Public Property SignedQtyBase As Decimal
        ''' <summary>
        ''' Balance after this movement, starting from the opening balance and adding each SignedQty
        ''' in ascending date and ID order.
        ''' </summary>
        Public Property RunningBalanceBase As Decimal
        Public Property WarehouseName As String
        Public Property ExpiryDate As Object
        Public Property BatchNo As String
        Public Property AdjustmentReason As String
        Public Property ReferenceNo As String
        Public Property EmployeeName As String
        Public Property PartyName As String
        ''' <summary>
        ''' Sold and still-unsettled base quantities, summed from sale-without-stock rows linked to
        ''' this movement. Both are zero when there are none.
        ''' </summary>
        Public Property WithoutStockSoldBase As Decimal
        Public Property WithoutStockRemainingBase As Decimal
    End Class

    ''' <summary>
    ''' A sale (type 1) with a without-stock quantity gets one of two special labels: the first
    ''' while some quantity is still unsettled, the second once the remaining quantity reaches zero.
    ''' Every other row uses the generic type label.
    ''' </summary>
    Private Function GetMovementDisplayName(ByVal item As ItemMovementRowInfo) As String
        If item.MovementType = 1 AndAlso item.WithoutStockSoldBase > 0D Then
            If item.WithoutStockRemainingBase > 0D Then
                Return "بيع بدون رصيد"
            End If

            Return "بيع بدون رصيد - مسوّى"
        End If

        Return GetMovementTypeName(item.MovementType)
    End Function

    ''' <summary>
    ''' Returns the stored reason unchanged when there is no without-stock quantity. Otherwise it
    ''' builds a note with quantities in the current display unit and puts any existing reason in
    ''' front, separated by " | ".
    ''' </summary>
    Private Function GetMovementReasonDisplay(ByVal item As ItemMovementRowInfo) As String
        If item.WithoutStockSoldBase <= 0D Then
            Return item.AdjustmentReason
        End If

        Dim reason As String = "الكمية بدون رصيد: " & FormatDisplayedQty(item.ProductId, item.WithoutStockSoldBase)
        ' The remaining part is added only for a partial settlement. Sold 10 with remaining 4
        ' shows both figures, while remaining 10 or 0 shows only the sold figure; the row's label
        ' and colour already tell those two cases apart.
        If item.WithoutStockRemainingBase > 0D AndAlso item.WithoutStockRemainingBase < item.WithoutStockSoldBase Then
            reason &= " | المتبقي بلا تسوية: " & FormatDisplayedQty(item.ProductId, item.WithoutStockRemainingBase)
        End If

        If String.IsNullOrWhiteSpace(item.AdjustmentReason) Then
            Return reason
        End If

        Return item.AdjustmentReason & " | " & reason
    End Function

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        ' Add the serial column at the start once the grid exists.
        DataGridView1.Columns.Add(New DataGridViewTextBoxColumn() With {
            .Name = "colSerial",
            .HeaderText = "مسلسل",
            .ReadOnly = True,
            .Width = 60
        })
        ' Columns.Add puts the serial column last in the collection, so its cell value is the last
        ' argument in RenderMovementGrid's CreateCells call. DisplayIndex only moves it to the
        ' front on screen.
        DataGridView1.Columns("colSerial").DisplayIndex = 0
        InitializeMovementContextMenu()
    End Sub

    ''' <summary>
    ''' Builds the grid's right-click menu in code, with one item that opens a periodic inventory
    ''' audit. The item's state is recomputed each time the menu opens.
    ''' </summary>
    Private Sub InitializeMovementContextMenu()
        _movementContextMenu = New ContextMenuStrip() With {.RightToLeft = RightToLeft.Yes}
        _openMovementMenuItem = New ToolStripMenuItem("فتح الحركة")
        AddHandler _openMovementMenuItem.Click, AddressOf OpenMovementMenuItem_Click
        AddHandler _movementContextMenu.Opening, AddressOf MovementContextMenu_Opening
        _movementContextMenu.Items.Add(_openMovementMenuItem)
        DataGridView1.ContextMenuStrip = _movementContextMenu
        ' Without this handler a right-click would leave the previous row current, and the menu
        ' would act on the wrong movement.
        AddHandler DataGridView1.CellMouseDown, AddressOf DataGridView1_RightClickSelect
    End Sub

    Private Sub DataGridView1_RightClickSelect(sender As Object, e As DataGridViewCellMouseEventArgs)
        If e.Button <> MouseButtons.Right OrElse e.RowIndex < 0 Then
            Return
        End If

        Try
            ' A click on the row header gives column -1, so the first cell is used instead.
            Dim targetColumnIndex As Integer = If(e.ColumnIndex >= 0, e.ColumnIndex, 0)
            DataGridView1.CurrentCell = DataGridView1.Rows(e.RowIndex).Cells(targetColumnIndex)
            DataGridView1.Rows(e.RowIndex).Selected = True
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Reads the audit ID from the current row's reference text, which must be the prefix "PIAUD-"
    ''' followed by a positive integer. "PIAUD-42" gives 42, while "PIAUD-", "PIAUD-x" or "PIAUD-0"
    ''' give 0, and zero means the row is not an audit movement.
    ''' </summary>
    Private Function GetCurrentPeriodicAuditId() As Integer
        Dim row As DataGridViewRow = DataGridView1.CurrentRow
        If row Is Nothing OrElse row.IsNewRow OrElse Not DataGridView1.Columns.Contains("colReferenceNo") Then
            Return 0
        End If

        Dim referenceNo As String = Convert.ToString(row.Cells("colReferenceNo").Value).Trim()
        If Not referenceNo.StartsWith("PIAUD-", StringComparison.OrdinalIgnoreCase) Then
            Return 0
        End If

        Dim auditId As Integer
        ' Substring(6) skips exactly the six characters of the prefix checked above.
        If Integer.TryParse(referenceNo.Substring(6), auditId) AndAlso auditId > 0 Then
            Return auditId
        End If

        Return 0
    End Function

    ''' <summary>
    ''' Runs just before the menu shows, after the right-click has moved the current row. The item
    ''' is enabled only for audit rows; otherwise it carries an explanatory tooltip.
    ''' </summary>
    Private Sub MovementContextMenu_Opening(sender As Object, e As CancelEventArgs)
        Dim auditId As Integer = GetCurrentPeriodicAuditId()
        _openMovementMenuItem.Enabled = auditId > 0
        _openMovementMenuItem.ToolTipText = If(auditId > 0, "", "متاح لحركات الجرد الدوري فقط")
    End Sub

    Private Sub OpenMovementMenuItem_Click(sender As Object, e As EventArgs)
        ' Checked again because the current row can change between opening the menu and clicking.
        Dim auditId As Integer = GetCurrentPeriodicAuditId()
        If auditId <= 0 Then
            Return
        End If

        ' The main menu form supplies the signed-in user and the docking panel. When it is not
        ' open, the viewer opens with no user context.
        Dim parentMenu As frmMainMenu = Application.OpenForms.OfType(Of frmMainMenu)().FirstOrDefault()
        Dim frmViewer As New frmPeriodicInventory()
        If parentMenu IsNot Nothing Then
            frmViewer.SetUserContext(parentMenu.lblUser.Text, parentMenu.lblUserType.Text)
        End If
        frmViewer.OpenForReview(auditId)

        If parentMenu IsNot Nothing AndAlso parentMenu.DockPanel1 IsNot Nothing Then
            ' Docked as a document tab in the main menu's dock panel. The modal branch below
            ' disposes the form itself after it closes.
            DockingHelper.ShowDockContent(frmViewer, parentMenu.DockPanel1, WeifenLuo.WinFormsUI.Docking.DockState.Document)
        Else
            frmViewer.ShowDialog(Me)
            frmViewer.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Maps type codes 1 to 12 to fixed labels. An unknown code is shown as its number, so the row
    ''' still appears.
    ''' </summary>
    Private Function GetMovementTypeName(ByVal movementType As Integer) As String
        Select Case movementType
            Case 1
                Return "بيع"
            Case 2
                Return "مرتجع بيع"
            Case 3
                Return "مشتريات"
            Case 4
                Return "مرتجع شراء"
            Case 5
                Return "تسوية"
            Case 6
                Return "رصيد افتتاحي"
            Case 7
                Return "تحويل من مخزن"
            Case 8
                Return "تحويل إلى مخزن"
            Case 9
                Return "تسوية بيع بدون رصيد"
            Case 10
                Return "تحويل لمكان تاني"
            Case 11
                Return "استلام من مكان تاني"
            Case 12
                Return "مرتجع تحويل لم يُستلم"
            Case Else
                Return movementType.ToString()
        End Select
    End Function

    ''' <summary>
    ''' Adds one LIKE clause per non-blank product box. It must test exactly the same conditions as
    ''' AddProductFilterParameters, or a query would have a placeholder without a parameter, or a
    ''' parameter without a placeholder.
    ''' </summary>
    Private Sub AppendProductFilters(ByVal sql As StringBuilder)
        If txtProductCode.Text.Trim() <> "" Then
            sql.Append(" AND RTRIM(Product.ProductCode) LIKE @ProductCode")
        End If
        If txtProductName.Text.Trim() <> "" Then
            sql.Append(" AND Product.ProductName LIKE @ProductName")
        End If
        If txtBarcode.Text.Trim() <> "" Then
            ' The barcode filter matches the barcode stored on the movement, with NULL treated as
            ' empty.
            sql.Append(" AND ISNULL(StockMovement.Barcode, '') LIKE @Barcode")
        End If
    End Sub

    Private Sub AppendWarehouseFilter(ByVal sql As StringBuilder, ByVal fieldExpression As String)
        Dim warehouseId As Integer? = WarehouseHelper.GetSelectedWarehouseId(cmbWarehouse)
        If warehouseId.HasValue Then
            sql.Append(" AND " & fieldExpression & " = @WarehouseID")
        Else
            sql.Append(WarehouseLockHelper.GetHiddenWarehouseFilterSql(Me, fieldExpression, Nothing))
        End If
    End Sub

    ''' <summary>
    ''' Wraps each trimmed box value in % so the LIKE clauses match anywhere in the text: code "12"
    ''' becomes "%12%".
    ''' </summary>
    Private Sub AddProductFilterParameters(ByVal command As SqlCommand)
        If txtProductCode.Text.Trim() <> "" Then
            command.Parameters.AddWithValue("@ProductCode", "%" & txtProductCode.Text.Trim() & "%")
        End If
        If txtProductName.Text.Trim() <> "" Then
            command.Parameters.AddWithValue("@ProductName", "%" & txtProductName.Text.Trim() & "%")
        End If
        If txtBarcode.Text.Trim() <> "" Then
            command.Parameters.AddWithValue("@Barcode", "%" & txtBarcode.Text.Trim() & "%")
        End If
    End Sub

    Private Sub AddWarehouseFilterParameter(ByVal command As SqlCommand)
        Dim warehouseId As Integer? = WarehouseHelper.GetSelectedWarehouseId(cmbWarehouse)
        If warehouseId.HasValue Then
            command.Parameters.AddWithValue("@WarehouseID", warehouseId.Value)
        End If
    End Sub

    ''' <summary>
    ''' The Finally clears the loading flag even when the schema check returns early or loading
    ''' throws, so later selections still trigger searches.
    ''' </summary>
    Private Sub LoadWarehouseFilter()
        warehouseFilterLoading = True
        Try
            If Not WarehouseHelper.EnsureWarehouseSchema(cs) Then
                Return
            End If

            WarehouseHelper.LoadWarehousesIntoFilterCombo(cmbWarehouse, cs, "")
        Finally
            warehouseFilterLoading = False
        End Try
    End Sub

    ''' <summary>
    ''' Item order matters: GetSelectedDisplayUnitLevel turns index 0, 1, 2 into levels 1, 2, 3.
    ''' </summary>
    Private Sub LoadDisplayUnitOptions()
        displayUnitLoading = True
        Try
            cmbDisplayUnit.Items.Clear()
            cmbDisplayUnit.Items.Add("الوحدة الكبرى")
            cmbDisplayUnit.Items.Add("الوحدة المتوسطة")
            cmbDisplayUnit.Items.Add("الوحدة الصغرى")
            cmbDisplayUnit.SelectedIndex = 0
        Finally
            displayUnitLoading = False
        End Try
    End Sub

    ''' <summary>
    ''' Falls back to matching the combo text when nothing is selected, and to level 1 for any other
    ''' text.
    ''' </summary>
    Private Function GetSelectedDisplayUnitLevel() As Integer
        If cmbDisplayUnit.SelectedIndex >= 0 Then
            Return cmbDisplayUnit.SelectedIndex + 1
        End If

        Select Case If(cmbDisplayUnit.Text, "").Trim()
            Case "الوحدة المتوسطة"
                Return 2
            Case "الوحدة الصغرى"
                Return 3
            Case Else
                Return 1
        End Select
    End Function

    ''' <summary>
    ''' Product IDs of zero or less are returned unconverted. Otherwise the unit info is requested
    ''' for the product on every call, whereas RenderMovementGrid keeps a per-redraw cache.
    ''' </summary>
    Private Function ConvertBaseQtyForDisplay(ByVal productId As Integer, ByVal baseQty As Decimal) As Decimal
        If productId <= 0 Then
            Return baseQty
        End If

        Dim unitInfo As ProductUnitHelper.ProductUnitInfo = ProductUnitHelper.LoadProductUnitInfo(productId)
        Return ProductUnitHelper.ConvertSmallQtyToUnitByLevel(unitInfo, baseQty, GetSelectedDisplayUnitLevel())
    End Function

    Private Function FormatDisplayedQty(ByVal productId As Integer, ByVal baseQty As Decimal) As String
        Return ConvertBaseQtyForDisplay(productId, baseQty).ToString("0.00")
    End Function

    ''' <summary>
    ''' The time uses the 12-hour "hh" pattern, so a day-part word is appended based on the 24-hour
    ''' hour. For example, 09:30 gets the morning word, and 14:05 is shown as 02:05 with the evening
    ''' word.
    ''' </summary>
    Private Function FormatMovementDateDisplay(ByVal value As DateTime) As String
        Dim dayPart As String
        If value.Hour < 12 Then
            dayPart = "صباحا"
        Else
            dayPart = "مساء"
        End If
        Return value.ToString("dd/MM/yyyy hh:mm:ss") & " " & dayPart
    End Function

    ''' <summary>
    ''' Redraws the grid and summary boxes from movementItems and the stored totals without touching
    ''' the database, converting each base quantity with the current display level.
    ''' </summary>
    Private Sub RenderMovementGrid()
        DataGridView1.Rows.Clear()

        Dim displayUnitLevel As Integer = GetSelectedDisplayUnitLevel()
        ' Unit info is loaded at most once per product during one redraw. Rows with a product ID
        ' of zero or less get no unit info and show base quantities.
        Dim productUnitCache As New Dictionary(Of Integer, ProductUnitHelper.ProductUnitInfo)
        ' Index -1 marks a missing column, which turns off the matching colouring below.
        Dim runningBalanceColumnIndex As Integer = If(DataGridView1.Columns.Contains("colRunningBalance"), DataGridView1.Columns("colRunningBalance").Index, -1)
        Dim movementTypeColumnIndex As Integer = If(DataGridView1.Columns.Contains("colMovementType"), DataGridView1.Columns("colMovementType").Index, -1)
        Dim rows As New List(Of DataGridViewRow)(movementItems.Count)

        ' The grid shows newest first, while each row keeps the running balance computed in
        ' ascending order, so the top row's balance is the latest one. Example: opening 10, then
        ' +5 and -3 give 15 and 12, and the row with 12 appears first.
        For Each item In movementItems.OrderByDescending(Function(x) x.MovementDate).ThenByDescending(Function(x) x.MovementId)
            Dim product As ProductUnitHelper.ProductUnitInfo = Nothing
            If item.ProductId > 0 AndAlso Not productUnitCache.TryGetValue(item.ProductId, product) Then
                product = ProductUnitHelper.LoadProductUnitInfo(item.ProductId)
                productUnitCache(item.ProductId) = product
            End If

            ' The lambda is created inside the loop so it uses this row's product. When product is
            ' Nothing, the quantity is shown without conversion.
            Dim converted As Func(Of Decimal, String) =
                Function(baseQty As Decimal) As String
                    If product Is Nothing Then
                        Return baseQty.ToString("0.00")
                    End If

                    Return ProductUnitHelper.ConvertSmallQtyToUnitByLevel(product, baseQty, displayUnitLevel).ToString("0.00")
                End Function

            Dim row As New DataGridViewRow()
            ' Values must follow the grid's column order, with the serial column last as added in
            ' the constructor. The serial number is the row's position in the newest-first list.
            row.CreateCells(
                DataGridView1,
                item.ProductCode,
                item.ProductName,
                item.Barcode,
                FormatMovementDateDisplay(item.MovementDate),
                GetMovementDisplayName(item),
                item.EmployeeName,
                item.PartyName,
                converted(item.QtyBase),
                converted(item.SignedQtyBase),
                converted(item.RunningBalanceBase),
                item.WarehouseName,
                If(item.ExpiryDate IsNot DBNull.Value AndAlso item.ExpiryDate IsNot Nothing,
                   CDate(item.ExpiryDate).ToString("dd/MM/yyyy"),
                   ""),
                item.BatchNo,
                GetMovementReasonDisplay(item),
                item.ReferenceNo,
                (rows.Count + 1).ToString()
            )
            If item.RunningBalanceBase < 0D AndAlso runningBalanceColumnIndex >= 0 Then
                row.Cells(runningBalanceColumnIndex).Style.ForeColor = Color.Red
            End If
            ' A without-stock sale is shown in red while some quantity is unsettled, and in dark
            ' green once it is all settled.
            If item.WithoutStockSoldBase > 0D AndAlso movementTypeColumnIndex >= 0 Then
                row.Cells(movementTypeColumnIndex).Style.ForeColor = If(item.WithoutStockRemainingBase > 0D, Color.Red, Color.DarkGreen)
            End If
            rows.Add(row)
        Next

        If rows.Count > 0 Then
            ' Rows are built first and added in a single call rather than one by one.
            DataGridView1.Rows.AddRange(rows.ToArray())
        End If

        txtOpeningBalance.Text = FormatSummaryDisplayedQty(openingBalanceBase)
        txtPeriodChange.Text = FormatSummaryDisplayedQty(periodChangeBase)
        txtCurrentBalance.Text = FormatSummaryDisplayedQty(currentBalanceBase)
        txtMovementCount.Text = movementItems.Count.ToString()

        ' Moves selection and scroll back to the newest row after each redraw.
        If DataGridView1.Rows.Count > 0 Then
            Dim firstCell As DataGridViewCell = DataGridView1.Rows(0).Cells(0)
            DataGridView1.CurrentCell = firstCell
            DataGridView1.Rows(0).Selected = True
            DataGridView1.FirstDisplayedScrollingRowIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' Converts a summary total only when a single product is loaded; otherwise the base quantity
    ''' is shown. The value is cut to two decimals rather than rounded, and "0.##" drops trailing
    ''' zeros: 3.4567 shows as 3.45 and 3.00 as 3.
    ''' </summary>
    Private Function FormatSummaryDisplayedQty(ByVal baseQty As Decimal) As String
        Dim displayQty As Decimal = baseQty
        If summaryProductId.HasValue Then
            displayQty = ConvertBaseQtyForDisplay(summaryProductId.Value, baseQty)
        End If

        displayQty = TruncateToDecimals(displayQty, 2)
        Return displayQty.ToString("0.##")
    End Function

    ''' <summary>
    ''' Math.Truncate moves toward zero. With 2 decimals the factor is 100, so 3.4567 becomes 3.45
    ''' and -3.4567 becomes -3.45. A negative decimal count returns the value unchanged.
    ''' </summary>
    Private Function TruncateToDecimals(ByVal value As Decimal, ByVal decimals As Integer) As Decimal
        If decimals < 0 Then
            Return value
        End If

        Dim factor As Decimal = CDec(10D ^ decimals)
        Return Math.Truncate(value * factor) / factor
    End Function

    ''' <summary>
    ''' Both ends are set to today, so the first search after a reset covers only today's movements.
    ''' </summary>
    Private Sub SetDefaultDateRange()
        dtpFrom.Value = Date.Today
        dtpTo.Value = Date.Today
    End Sub

    ''' <summary>
    ''' Returns the earliest and latest movement dates over the whole table, ignoring every filter.
    ''' It returns False when the schema check fails or the table has no rows, since MIN and MAX
    ''' then give NULL; the ByRef arguments are left unchanged in that case.
    ''' </summary>
    Private Function TryGetMovementDateRange(ByRef firstMovementDate As Date, ByRef lastMovementDate As Date) As Boolean
        If Not StockMovementHelper.EnsureStockMovementSchema(cs) Then
            Return False
        End If

        Using connection As New SqlConnection(cs)
            connection.Open()
            Using command As New SqlCommand("SELECT MIN(MovementDate), MAX(MovementDate) FROM dbo.StockMovement", connection)
                Using reader As SqlDataReader = command.ExecuteReader()
                    If reader.Read() AndAlso Not reader.IsDBNull(0) AndAlso Not reader.IsDBNull(1) Then
                        firstMovementDate = CDate(reader.GetValue(0))
                        lastMovementDate = CDate(reader.GetValue(1))
                        Return True
                    End If
                End Using
            End Using
        End Using

        Return False
    End Function

    ''' <summary>
    ''' Sums SignedQty before the start of the From day, with the same product and warehouse filters
    ''' as the search. The result is the balance the running balance starts from, and ISNULL makes
    ''' an empty result 0.
    ''' </summary>
    Private Function GetBalanceBeforePeriod() As Decimal
        Dim total As Decimal = 0D

        Using connection As New SqlConnection(cs)
            connection.Open()

            Dim sql As New StringBuilder()
            sql.Append("SELECT ISNULL(SUM(StockMovement.SignedQty), 0) ")
            sql.Append("FROM dbo.StockMovement ")
            sql.Append("INNER JOIN dbo.Product ON Product.PID = StockMovement.ProductID ")
            sql.Append("WHERE StockMovement.MovementDate < @DateFrom")
            AppendProductFilters(sql)
            AppendWarehouseFilter(sql, "StockMovement.WarehouseID")

            Using command As New SqlCommand(sql.ToString(), connection)
                command.Parameters.AddWithValue("@DateFrom", dtpFrom.Value.Date)
                AddProductFilterParameters(command)
                AddWarehouseFilterParameter(command)
                total = Val(command.ExecuteScalar())
            End Using
        End Using

        Return total
    End Function

    ''' <summary>
    ''' Same sum with no date condition, so it also counts movements after the To date and can
    ''' differ from opening balance plus period change. "WHERE 1=1" lets the filter helpers always
    ''' start with AND.
    ''' </summary>
    Private Function GetCurrentBalance() As Decimal
        Dim total As Decimal = 0D

        Using connection As New SqlConnection(cs)
            connection.Open()

            Dim sql As New StringBuilder()
            sql.Append("SELECT ISNULL(SUM(StockMovement.SignedQty), 0) ")
            sql.Append("FROM dbo.StockMovement ")
            sql.Append("INNER JOIN dbo.Product ON Product.PID = StockMovement.ProductID ")
            sql.Append("WHERE 1=1")
            AppendProductFilters(sql)
            AppendWarehouseFilter(sql, "StockMovement.WarehouseID")

            Using command As New SqlCommand(sql.ToString(), connection)
                AddProductFilterParameters(command)
                AddWarehouseFilterParameter(command)
                total = Val(command.ExecuteScalar())
            End Using
        End Using

        Return total
    End Function

    ''' <summary>
    ''' Builds a SQL expression for the employee name of movements that are not sales, sales
    ''' returns, purchases or purchase returns. It needs an open connection because it first checks
    ''' which optional tables exist, and only tables that exist are referenced.
    ''' </summary>
    Private Function GetMovementEmployeeSql(ByVal connection As SqlConnection) As String
        ' The movement's own user ID, trimmed, with a blank value turned into NULL so COALESCE
        ' moves on.
        Dim referenceUserSql As String = "NULLIF(LTRIM(RTRIM(StockMovement.UserID)), N'')"
        Dim hasPeriodicHeader As Boolean
        Dim hasEmployeeTable As Boolean
        Dim hasRegistrationTable As Boolean
        ' OBJECT_ID returns NULL for a table that does not exist.
        Using schemaCommand As New SqlCommand("SELECT OBJECT_ID(N'dbo.PeriodicInventoryHeader'), OBJECT_ID(N'dbo.Employee'), OBJECT_ID(N'dbo.Registration')", connection)
            Using schemaReader As SqlDataReader = schemaCommand.ExecuteReader()
                schemaReader.Read()
                hasPeriodicHeader = Not schemaReader.IsDBNull(0)
                hasEmployeeTable = Not schemaReader.IsDBNull(1)
                hasRegistrationTable = Not schemaReader.IsDBNull(2)
            End Using
        End Using
        ' For type 5 movements with no user ID, the user is taken from the audit header whose
        ' AuditID matches the reference "PIAUD-" plus that ID. This is the same format
        ' GetCurrentPeriodicAuditId reads.
        If hasPeriodicHeader Then
            referenceUserSql = "COALESCE(" & referenceUserSql & ", (SELECT NULLIF(LTRIM(RTRIM(a.UserID)), N'') " &
                               "FROM dbo.PeriodicInventoryHeader a WHERE StockMovement.MovementType=5 AND " &
                               "StockMovement.ReferenceNo=N'PIAUD-' + CONVERT(NVARCHAR(20), a.AuditID)))"
        End If

        ' The final COALESCE tries sources in list order: linked employee, employee by EmployeeID,
        ' employee whose program user matches, registration name, the raw user ID, and finally a
        ' fixed not-registered label. Because of that last literal, the result is never NULL.
        Dim sourceSqls As New List(Of String)
        If hasEmployeeTable Then
            Dim linkedEmployeeSql As String = AccountingJournalHelper.DisplayEmployeeSql(
                connection, Nothing, "StockMovement", "StockMovement", "ByEmployeeID", "NULL")
            ' The helper returns the given fallback "NULL" when it has no link to offer, and a
            ' bare NULL would add nothing to the list.
            If linkedEmployeeSql <> "NULL" Then
                sourceSqls.Add(linkedEmployeeSql)
            End If
            ' TOP 1 with ORDER BY keeps each subquery to a single value, which a scalar subquery
            ' inside COALESCE requires.
            sourceSqls.Add("(SELECT TOP 1 NULLIF(LTRIM(RTRIM(e.FullName)), N'') " &
                           "FROM dbo.Employee e WHERE e.EmployeeID=StockMovement.EmployeeID ORDER BY e.EmployeeID)")
            sourceSqls.Add("(SELECT TOP 1 NULLIF(LTRIM(RTRIM(e.FullName)), N'') " &
                           "FROM dbo.Employee e WHERE e.ProgramUserID=" & referenceUserSql & " " &
                           "ORDER BY e.EmployeeID)")
        End If
        If hasRegistrationTable Then
            sourceSqls.Add("(SELECT TOP 1 NULLIF(LTRIM(RTRIM(r.Name)), N'') " &
                           "FROM dbo.Registration r WHERE r.UserID=" & referenceUserSql & " ORDER BY r.ID)")
        End If
        sourceSqls.Add(referenceUserSql)
        sourceSqls.Add("N'غير مسجل'")
        Return "COALESCE(" & String.Join(", ", sourceSqls) & ")"
    End Function

    ''' <summary>
    ''' Runs the search in order: opening balance first, then the movements inside the range, then
    ''' the all-time balance, then the redraw. Any error is shown in a message box.
    ''' </summary>
    Private Sub SearchData()
        Try
            If Not StockMovementHelper.EnsureStockMovementSchema(cs) Then
                Return
            End If

            ' Stops the search when the warehouse helper does not allow it for the current
            ' selection.
            If Not WarehouseLockHelper.EnsureWarehouseUnlocked(Me, cmbWarehouse, Nothing) Then
                Return
            End If

            ' Totals and the single-product marker are reset before reading, so nothing from a
            ' previous search carries into this one.
            movementItems.Clear()
            openingBalanceBase = GetBalanceBeforePeriod()
            Dim runningBalance As Decimal = openingBalanceBase
            periodChangeBase = 0D
            summaryProductId = Nothing
            Dim loadedProductIds As New HashSet(Of Integer)()

            Using connection As New SqlConnection(cs)
                connection.Open()

                Dim sql As New StringBuilder()
                sql.Append("SELECT ")
                sql.Append("StockMovement.MovementID, ")
                sql.Append("Product.PID AS ProductID, ")
                sql.Append("RTRIM(Product.ProductCode) AS ProductCode, ")
                sql.Append("RTRIM(Product.ProductName) AS ProductName, ")
                sql.Append("RTRIM(ISNULL(StockMovement.Barcode, '')) AS Barcode, ")
                sql.Append("StockMovement.MovementDate, ")
                sql.Append("StockMovement.MovementType, ")
                sql.Append("StockMovement.Qty, ")
                sql.Append("StockMovement.SignedQty, ")
                sql.Append("RTRIM(ISNULL(Warehouses.WarehouseName, ISNULL(StockMovement.WarehouseName, ''))) AS WarehouseName, ")
                sql.Append("StockMovement.ExpiryDate, ")
                sql.Append("RTRIM(ISNULL(StockMovement.BatchNo, '')) AS BatchNo, ")
                sql.Append("RTRIM(ISNULL(StockMovement.AdjustmentReason, '')) AS AdjustmentReason, ")
                sql.Append("RTRIM(ISNULL(StockMovement.ReferenceNo, '')) AS ReferenceNo, ")
                sql.Append("RTRIM(ISNULL(CASE ")
                ' For the four document types, the employee comes from the document header joined
                ' below. Every other type uses the expression built by GetMovementEmployeeSql.
                sql.Append("WHEN StockMovement.MovementType = " & CInt(MovementType.Sale).ToString() & " THEN " &
                           AccountingJournalHelper.DisplayEmployeeSql(
                               connection, Nothing, "InvoiceInfo", "SaleInvoice", "ByEmployeeID",
                               "ISNULL(SaleInvoice.EmployeeSerial, '')") & " ")
                sql.Append("WHEN StockMovement.MovementType = " & CInt(MovementType.[Return]).ToString() & " THEN " &
                           AccountingJournalHelper.DisplayEmployeeSql(
                               connection, Nothing, "SalesReturn", "SaleReturnHeader", "ByEmployeeID",
                               "ISNULL(SaleReturnHeader.EmployeeSerial, '')") & " ")
                sql.Append("WHEN StockMovement.MovementType = " & CInt(MovementType.Purchase).ToString() & " THEN " &
                           AccountingJournalHelper.DisplayEmployeeSql(
                               connection, Nothing, "Stock", "PurchaseHeader", "ByEmployeeID",
                               "ISNULL(PurchaseHeader.EmployeeSerial, '')") & " ")
                sql.Append("WHEN StockMovement.MovementType = " & CInt(MovementType.PurchaseReturn).ToString() & " THEN " &
                           AccountingJournalHelper.DisplayEmployeeSql(
                               connection, Nothing, "PurchaseReturn", "PurchaseReturnHeader", "ByEmployeeID",
                               "ISNULL(PurchaseReturnHeader.EmployeeSerial, '')") & " ")
                sql.Append("ELSE " & GetMovementEmployeeSql(connection) & " ")
                sql.Append("END, '')) AS EmployeeName, ")
                sql.Append("RTRIM(ISNULL(CASE ")
                ' Sales returns and purchase returns reach their customer or supplier through the
                ' original invoice, not through the return header.
                sql.Append("WHEN StockMovement.MovementType = " & CInt(MovementType.Sale).ToString() & " THEN ISNULL(SaleCustomer.Name, '') ")
                sql.Append("WHEN StockMovement.MovementType = " & CInt(MovementType.[Return]).ToString() & " THEN ISNULL(SaleReturnCustomer.Name, '') ")
                sql.Append("WHEN StockMovement.MovementType = " & CInt(MovementType.Purchase).ToString() & " THEN ISNULL(PurchaseSupplier.Name, '') ")
                sql.Append("WHEN StockMovement.MovementType = " & CInt(MovementType.PurchaseReturn).ToString() & " THEN ISNULL(PurchaseReturnSupplier.Name, '') ")
                sql.Append("ELSE '' ")
                sql.Append("END, '')) AS PartyName, ")
                sql.Append("ISNULL(WithoutStock.SoldQty, 0) AS WithoutStockSoldQty, ")
                sql.Append("ISNULL(WithoutStock.RemainingQty, 0) AS WithoutStockRemainingQty ")
                sql.Append("FROM dbo.StockMovement ")
                ' Sums the sale-without-stock rows tied to this movement, leaving out those with
                ' status 3. With no such rows both sums are NULL, and the select list turns them
                ' into 0.
                sql.Append("OUTER APPLY (SELECT SUM(w.SoldBaseQty) AS SoldQty, SUM(w.RemainingBaseQty) AS RemainingQty ")
                sql.Append("FROM dbo.SaleWithoutStock w WHERE w.StockMovementID = StockMovement.MovementID AND w.Status <> " & "3" & ") AS WithoutStock ")
                sql.Append("INNER JOIN dbo.Product ON Product.PID = StockMovement.ProductID ")
                sql.Append("LEFT OUTER JOIN dbo.Warehouses ON Warehouses.WarehouseID = StockMovement.WarehouseID ")
                sql.Append("LEFT OUTER JOIN dbo.Employee AS MovementEmployee ON MovementEmployee.EmployeeID = StockMovement.EmployeeID ")
                ' Each document join also tests the movement type, so a ReferenceID is matched
                ' only against the header table of its own type.
                sql.Append("LEFT OUTER JOIN dbo.InvoiceInfo AS SaleInvoice ON StockMovement.MovementType = " & CInt(MovementType.Sale).ToString() & " AND SaleInvoice.Inv_ID = StockMovement.ReferenceID ")
                sql.Append("LEFT OUTER JOIN dbo.Customer AS SaleCustomer ON SaleCustomer.ID = SaleInvoice.CustomerID ")
                sql.Append("LEFT OUTER JOIN dbo.SalesReturn AS SaleReturnHeader ON StockMovement.MovementType = " & CInt(MovementType.[Return]).ToString() & " AND " &
                           "SaleReturnHeader.SR_ID = StockMovement.ReferenceID ")
                sql.Append("LEFT OUTER JOIN dbo.InvoiceInfo AS SaleReturnInvoice ON SaleReturnInvoice.Inv_ID = SaleReturnHeader.SalesID ")
                sql.Append("LEFT OUTER JOIN dbo.Customer AS SaleReturnCustomer ON SaleReturnCustomer.ID = SaleReturnInvoice.CustomerID ")
                sql.Append("LEFT OUTER JOIN dbo.Stock AS PurchaseHeader ON StockMovement.MovementType = " & CInt(MovementType.Purchase).ToString() & " AND " &
                           "PurchaseHeader.ST_ID = StockMovement.ReferenceID ")
                sql.Append("LEFT OUTER JOIN dbo.Supplier AS PurchaseSupplier ON PurchaseSupplier.ID = PurchaseHeader.SupplierID ")
                sql.Append("LEFT OUTER JOIN dbo.PurchaseReturn AS PurchaseReturnHeader ON StockMovement.MovementType = " & CInt(MovementType.PurchaseReturn).ToString() & " AND " &
                           "PurchaseReturnHeader.PR_ID = StockMovement.ReferenceID ")
                sql.Append("LEFT OUTER JOIN dbo.Stock AS PurchaseReturnInvoice ON PurchaseReturnInvoice.ST_ID = PurchaseReturnHeader.PurchaseID ")
                sql.Append("LEFT OUTER JOIN dbo.Supplier AS PurchaseReturnSupplier ON PurchaseReturnSupplier.ID = PurchaseReturnInvoice.SupplierID ")
                ' The upper bound is the start of the day after To, so movements at any time on
                ' the To day are included.
                sql.Append("WHERE StockMovement.MovementDate >= @DateFrom ")
                sql.Append("AND StockMovement.MovementDate < DATEADD(DAY, 1, @DateTo)")
                AppendProductFilters(sql)
                AppendWarehouseFilter(sql, "StockMovement.WarehouseID")
                ' Ascending date then ID is required, because the running balance below is
                ' accumulated in this order.
                sql.Append(" ORDER BY StockMovement.MovementDate, StockMovement.MovementID")

                Using command As New SqlCommand(sql.ToString(), connection)
                    command.Parameters.AddWithValue("@DateFrom", dtpFrom.Value.Date)
                    command.Parameters.AddWithValue("@DateTo", dtpTo.Value.Date)
                    AddProductFilterParameters(command)
                    AddWarehouseFilterParameter(command)

                    Using reader As SqlDataReader = command.ExecuteReader()
                        While reader.Read()
                            Dim productId As Integer = CInt(Val(reader("ProductID")))
                            Dim signedQty As Decimal = CDec(Val(reader("SignedQty")))
                            ' Each SignedQty moves both the running balance, which starts from the
                            ' opening balance, and the period change, which starts at zero.
                            runningBalance += signedQty
                            periodChangeBase += signedQty
                            loadedProductIds.Add(productId)

                            movementItems.Add(New ItemMovementRowInfo() With {
                                .MovementId = CInt(Val(reader("MovementID"))),
                                .ProductId = productId,
                                .ProductCode = reader("ProductCode").ToString(),
                                .ProductName = reader("ProductName").ToString(),
                                .Barcode = reader("Barcode").ToString(),
                                .MovementDate = CDate(reader("MovementDate")),
                                .MovementType = CInt(Val(reader("MovementType"))),
                                .QtyBase = CDec(Val(reader("Qty"))),
                                .SignedQtyBase = signedQty,
                                .RunningBalanceBase = runningBalance,
                                .WarehouseName = reader("WarehouseName").ToString(),
                                .ExpiryDate = If(reader("ExpiryDate") Is DBNull.Value, DBNull.Value, reader("ExpiryDate")),
                                .BatchNo = reader("BatchNo").ToString(),
                                .AdjustmentReason = reader("AdjustmentReason").ToString(),
                                .ReferenceNo = reader("ReferenceNo").ToString(),
                                .EmployeeName = reader("EmployeeName").ToString(),
                                .PartyName = reader("PartyName").ToString(),
                                .WithoutStockSoldBase = CDec(Val(reader("WithoutStockSoldQty"))),
                                .WithoutStockRemainingBase = CDec(Val(reader("WithoutStockRemainingQty")))
                            })
                        End While
                    End Using
                End Using
            End Using

            currentBalanceBase = GetCurrentBalance()
            ' Unit info for every product read is loaded before the redraw, which converts each
            ' row by its product.
            ProductUnitHelper.PreloadProductUnitInfo(loadedProductIds)
            ' The summary boxes are converted only when all rows belong to one product.
            If loadedProductIds.Count = 1 Then
                summaryProductId = loadedProductIds.First()
            End If
            RenderMovementGrid()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the form to its initial state: no rows, zero totals, a reloaded warehouse list, the
    ''' first display unit, empty boxes and today as the date range. The Load handler also calls it.
    ''' </summary>
    Sub Reset()
        movementItems.Clear()
        openingBalanceBase = 0D
        periodChangeBase = 0D
        currentBalanceBase = 0D
        summaryProductId = Nothing
        LoadWarehouseFilter()
        ' The unit options are added only the first time. Later calls just select the first unit,
        ' which can raise SelectedIndexChanged and redraw the now-empty list.
        If cmbDisplayUnit.Items.Count = 0 Then
            LoadDisplayUnitOptions()
        Else
            cmbDisplayUnit.SelectedIndex = 0
        End If
        txtProductCode.Text = ""
        txtProductName.Text = ""
        txtBarcode.Text = ""
        SetDefaultDateRange()
        txtOpeningBalance.Text = "0"
        txtPeriodChange.Text = "0"
        txtCurrentBalance.Text = "0"
        txtMovementCount.Text = "0"
        DataGridView1.Rows.Clear()
        txtProductCode.Focus()
    End Sub


    ''' <summary>
    ''' Widths are set only for columns present in the grid; Reset then fills the filters and clears
    ''' the results.
    ''' </summary>
    Private Sub frmItemMovement_Load(sender As Object, e As EventArgs) Handles Me.Load
        'Set the column widths
        If DataGridView1.Columns.Contains("colProductCode") Then DataGridView1.Columns("colProductCode").Width = 110
        If DataGridView1.Columns.Contains("colProductName") Then DataGridView1.Columns("colProductName").Width = 170
        If DataGridView1.Columns.Contains("colMovementDate") Then
            DataGridView1.Columns("colMovementDate").Width = 185
            DataGridView1.Columns("colMovementDate").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        End If
        If DataGridView1.Columns.Contains("colMovementType") Then DataGridView1.Columns("colMovementType").Width = 110
        If DataGridView1.Columns.Contains("colEmployeeName") Then DataGridView1.Columns("colEmployeeName").Width = 140
        If DataGridView1.Columns.Contains("colPartyName") Then DataGridView1.Columns("colPartyName").Width = 160
        If DataGridView1.Columns.Contains("colQty") Then DataGridView1.Columns("colQty").Width = 95
        If DataGridView1.Columns.Contains("colSignedQty") Then DataGridView1.Columns("colSignedQty").Width = 110
        If DataGridView1.Columns.Contains("colRunningBalance") Then DataGridView1.Columns("colRunningBalance").Width = 120
        If DataGridView1.Columns.Contains("colWarehouse") Then DataGridView1.Columns("colWarehouse").Width = 130
        If DataGridView1.Columns.Contains("colExpiryDate") Then DataGridView1.Columns("colExpiryDate").Width = 95
        If DataGridView1.Columns.Contains("colReason") Then DataGridView1.Columns("colReason").Width = 150
        If DataGridView1.Columns.Contains("colReferenceNo") Then DataGridView1.Columns("colReferenceNo").Width = 120
        Reset()
    End Sub

    Private Sub btnSearch_Click(sender As Object, e As EventArgs) Handles btnSearch.Click
        SearchData()
    End Sub

    Private Sub btnReset_Click(sender As Object, e As EventArgs) Handles btnReset.Click
        Reset()
    End Sub

    Private Sub btnExportExcel_Click(sender As Object, e As EventArgs) Handles btnExportExcel.Click
        ExportExcel(DataGridView1)
    End Sub

    Private Sub txtProductCode_KeyDown(sender As Object, e As KeyEventArgs) Handles txtProductCode.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Suppressing the key stops Enter from reaching the text box after it starts the
            ' search.
            e.SuppressKeyPress = True
            SearchData()
        End If
    End Sub

    Private Sub txtProductName_KeyDown(sender As Object, e As KeyEventArgs) Handles txtProductName.KeyDown
        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            SearchData()
        End If
    End Sub

    Private Sub txtBarcode_KeyDown(sender As Object, e As KeyEventArgs) Handles txtBarcode.KeyDown
        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            SearchData()
        End If
    End Sub

    ''' <summary>
    ''' A warehouse change alters the SQL filters, so it re-runs the full search. It is skipped
    ''' while the list is being filled and before the form has a window handle.
    ''' </summary>
    Private Sub cmbWarehouse_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbWarehouse.SelectedIndexChanged
        If warehouseFilterLoading Then
            Return
        End If
        If Not IsHandleCreated Then
            Return
        End If

        SearchData()
    End Sub

    ''' <summary>
    ''' A unit change leaves base quantities the same, so it only redraws the stored rows without
    ''' querying.
    ''' </summary>
    Private Sub cmbDisplayUnit_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbDisplayUnit.SelectedIndexChanged
        If displayUnitLoading Then
            Return
        End If
        If Not IsHandleCreated Then
            Return
        End If

        RenderMovementGrid()
    End Sub

End Class
