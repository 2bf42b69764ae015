' Sets up the periodic inventory audit grid: its base colours and right-click menu, a highlight
' for products already counted in another recent audit, a display-only per-unit selling price
' column, and the new-document and review flows. RefreshRecentAuditHighlights clears both
' highlight caches and runs ApplyRecentAuditHighlight on each row. That method calls
' WasProductRecentlyAudited, which queries the database once per key and fills both caches, and
' then reads the tooltip back under the same key. On load the form sets captions and styles,
' resets unless a reset already ran before the window handle existed, and then switches to review
' mode when a review audit id is set. _isReadOnlyMode, _reviewAuditId and _reviewApplied are
' shared by the menu, reset and review code.
Imports System.Data.SqlClient
Imports System.ComponentModel

Partial Public Class frmPeriodicInventory
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    ''' <summary>
    ''' Both caches use the same key built by BuildRecentAuditHighlightCacheKey, so they are emptied
    ''' together; the next highlight pass then queries the database again.
    ''' </summary>
    Private Sub ClearRecentAuditHighlightCache()
        _recentAuditHighlightCache.Clear()
        _recentAuditHighlightTooltipCache.Clear()
    End Sub

    ''' <summary>
    ''' These are the colours a row returns to when ApplyRecentAuditHighlight resets its own style
    ''' to Color.Empty, so highlighted and plain rows stay consistent.
    ''' </summary>
    Private Sub ApplyAuditGridBaseStyles()
        If dgwAudit Is Nothing Then Exit Sub
        dgwAudit.BackgroundColor = Color.White
        dgwAudit.RowsDefaultCellStyle.BackColor = Color.White
        dgwAudit.RowsDefaultCellStyle.ForeColor = Color.Black
        dgwAudit.RowsDefaultCellStyle.SelectionBackColor = Color.SteelBlue
        dgwAudit.RowsDefaultCellStyle.SelectionForeColor = Color.White
        dgwAudit.AlternatingRowsDefaultCellStyle.BackColor = Color.WhiteSmoke
        dgwAudit.AlternatingRowsDefaultCellStyle.ForeColor = Color.Black
        dgwAudit.AlternatingRowsDefaultCellStyle.SelectionBackColor = Color.SteelBlue
        dgwAudit.AlternatingRowsDefaultCellStyle.SelectionForeColor = Color.White
    End Sub

    Private Sub InitializeAuditGridContextMenu()
        ' The guard makes the method run only once, so the click and Opening handlers are never
        ' attached twice.
        If _auditGridContextMenu IsNot Nothing Then Exit Sub

        _auditGridContextMenu = New ContextMenuStrip()
        _editAuditProductMenuItem = New ToolStripMenuItem("تعديل كارت الصنف")
        _copyAuditRowMenuItem = New ToolStripMenuItem("نسخ سطر جديد")
        _setAllNewQtyZeroMenuItem = New ToolStripMenuItem("كل الأصناف رصيدها الجديد 0")
        _deleteZeroNewQtyRowsMenuItem = New ToolStripMenuItem("حذف الأصناف التي رصيدها صفر")

        AddHandler _editAuditProductMenuItem.Click, AddressOf EditAuditProductMenuItem_Click
        AddHandler _copyAuditRowMenuItem.Click, AddressOf CopyAuditRowMenuItem_Click
        AddHandler _setAllNewQtyZeroMenuItem.Click, AddressOf SetAllNewQtyZeroMenuItem_Click
        AddHandler _deleteZeroNewQtyRowsMenuItem.Click, AddressOf DeleteZeroNewQtyRowsMenuItem_Click
        AddHandler _auditGridContextMenu.Opening, AddressOf AuditGridContextMenu_Opening

        _auditGridContextMenu.Items.Add(_editAuditProductMenuItem)
        _auditGridContextMenu.Items.Add(_copyAuditRowMenuItem)
        _auditGridContextMenu.Items.Add(New ToolStripSeparator())
        _auditGridContextMenu.Items.Add(_setAllNewQtyZeroMenuItem)
        _auditGridContextMenu.Items.Add(_deleteZeroNewQtyRowsMenuItem)

        ' Without a grid the menu is still built and kept in the fields; it just isn't attached.
        If dgwAudit IsNot Nothing Then
            dgwAudit.ContextMenuStrip = _auditGridContextMenu
        End If
    End Sub

    ''' <summary>
    ''' Recomputed on each opening so enablement follows the current row and mode; the event is
    ''' never cancelled, so all items always show and only their Enabled state changes.
    ''' </summary>
    Private Sub AuditGridContextMenu_Opening(sender As Object, e As CancelEventArgs)
        If _copyAuditRowMenuItem Is Nothing OrElse _editAuditProductMenuItem Is Nothing OrElse _setAllNewQtyZeroMenuItem Is Nothing OrElse _deleteZeroNewQtyRowsMenuItem Is Nothing Then Exit Sub

        ' Val turns a blank or non-numeric product id into 0, so a row with no resolved product
        ' counts as no selection.
        Dim hasSelectedProductRow As Boolean = dgwAudit IsNot Nothing AndAlso
                                               dgwAudit.CurrentRow IsNot Nothing AndAlso
                                               Not dgwAudit.CurrentRow.IsNewRow AndAlso
                                               CInt(Val(dgwAudit.CurrentRow.Cells("colProductID").Value)) > 0

        Dim canCopyRow As Boolean = Not _isReadOnlyMode AndAlso hasSelectedProductRow
        Dim canApplySetAllNewQty As Boolean = Not _isReadOnlyMode AndAlso HasAnyResolvedAuditRows()
        Dim canDeleteZeroNewQtyRows As Boolean = Not _isReadOnlyMode AndAlso HasAnyResolvedAuditRowsWithZeroNewQty()

        ' Editing the product card depends on review mode rather than read-only mode, so it stays
        ' available in a read-only document that wasn't opened for review.
        _editAuditProductMenuItem.Enabled = hasSelectedProductRow AndAlso _reviewAuditId <= 0
        _copyAuditRowMenuItem.Enabled = canCopyRow
        _setAllNewQtyZeroMenuItem.Enabled = canApplySetAllNewQty
        _deleteZeroNewQtyRowsMenuItem.Enabled = canDeleteZeroNewQtyRows
    End Sub

    Private Sub EditAuditProductMenuItem_Click(sender As Object, e As EventArgs)
        OpenCurrentAuditProductCard()
    End Sub

    Private Sub CopyAuditRowMenuItem_Click(sender As Object, e As EventArgs)
        DuplicateCurrentAuditRow()
    End Sub

    Private Sub SetAllNewQtyZeroMenuItem_Click(sender As Object, e As EventArgs)
        SetAllResolvedRowsNewQtyToZero()
    End Sub

    Private Sub DeleteZeroNewQtyRowsMenuItem_Click(sender As Object, e As EventArgs)
        DeleteResolvedRowsWithZeroNewQty()
    End Sub

    ''' <summary>
    ''' Clearing first forces one fresh query per product, warehouse, date and audit key, so audits
    ''' saved since the last pass are picked up; each uncached product opens its own connection.
    ''' </summary>
    Public Sub RefreshRecentAuditHighlights()
        ClearRecentAuditHighlightCache()

        For Each row As DataGridViewRow In dgwAudit.Rows
            If row Is Nothing OrElse row.IsNewRow Then Continue For
            ApplyRecentAuditHighlight(row)
        Next
    End Sub

    ''' <summary>
    ''' Example: product 15, no warehouse selected, audit 0 gives "15|0|" plus the yyyyMMdd date
    ''' plus "|0"; a missing warehouse is written as "0", the same text as warehouse id 0.
    ''' </summary>
    Private Function BuildRecentAuditHighlightCacheKey(productId As Integer,
                                                       warehouseId As Integer?,
                                                       referenceDate As Date,
                                                       currentAuditId As Integer) As String
        Dim warehouseText As String = If(warehouseId.HasValue, warehouseId.Value.ToString(), "0")
        Return productId.ToString() & "|" & warehouseText & "|" & referenceDate.ToString("yyyyMMdd", Globalization.CultureInfo.InvariantCulture) & "|" & currentAuditId.ToString()
    End Function

    ''' <summary>
    ''' Gives "" unless WasProductRecentlyAudited has already stored a tooltip under this exact key.
    ''' </summary>
    Private Function GetRecentAuditHighlightTooltip(cacheKey As String) As String
        If cacheKey <> "" AndAlso _recentAuditHighlightTooltipCache.ContainsKey(cacheKey) Then
            Return _recentAuditHighlightTooltipCache(cacheKey)
        End If
        Return ""
    End Function

    Private Function WasProductRecentlyAudited(productId As Integer) As Boolean
        ' Ids of zero or less return False without touching the cache or the database.
        If productId <= 0 Then Return False

        Dim thresholdDays As Integer = AppRuntimeSettings.GetPeriodicInventoryRecentAuditAlertDays()
        ' A threshold of zero or less turns the feature off, and nothing is cached for it.
        If thresholdDays <= 0 Then Return False

        Dim warehouseId As Integer? = GetSelectedWarehouseIdValue()
        ' The current audit id goes into both the key and the query, so an unsaved document (id 0)
        ' and a saved one are cached separately.
        Dim currentAuditId As Integer = CInt(Val(txtAuditId.Text))
        Dim referenceDate As Date = dtpAuditDate.Value.Date
        Dim cacheKey As String = BuildRecentAuditHighlightCacheKey(productId, warehouseId, referenceDate, currentAuditId)
        If _recentAuditHighlightCache.ContainsKey(cacheKey) Then
            Return _recentAuditHighlightCache(cacheKey)
        End If

        Dim wasAudited As Boolean = False
        Dim recentAuditTooltip As String = ""

        Try
            Using cn As New SqlConnection(cs)
                cn.Open()

                ' The window is thresholdDays calendar days ending on the audit date. With 7 days
                ' and audit day D, it runs from D-6 at midnight up to, but not including, D+1, so
                ' audits at any time on D still match.
                Dim fromDate As Date = referenceDate.AddDays(-(thresholdDays - 1))
                Dim toDateExclusive As Date = referenceDate.AddDays(1)

                ' A null warehouse matches every warehouse; a null status counts as 2 and is left
                ' out, so only statuses 0 and 1 count. The current audit is excluded only when its
                ' id is positive, and newest-first order makes the tooltip show the latest audit.
                Dim sqlText As String =
                    "SELECT TOP 1 h.AuditDate" & vbCrLf &
                    "FROM dbo.PeriodicInventoryDetails d" & vbCrLf &
                    "INNER JOIN dbo.PeriodicInventoryHeader h ON h.AuditID = d.AuditID" & vbCrLf &
                    "WHERE d.ProductID=@ProductID" & vbCrLf &
                    "  AND (@WarehouseID IS NULL OR h.WarehouseID=@WarehouseID)" & vbCrLf &
                    "  AND ISNULL(h.StatusID, 2) IN (0, 1)" & vbCrLf &
                    "  AND (@CurrentAuditID <= 0 OR h.AuditID <> @CurrentAuditID)" & vbCrLf &
                    "  AND h.AuditDate >= @FromDate" & vbCrLf &
                    "  AND h.AuditDate < @ToDateExclusive" & vbCrLf &
                    "ORDER BY h.AuditDate DESC, h.AuditID DESC"

                Using cmd As New SqlCommand(sqlText, cn)
                    cmd.Parameters.AddWithValue("@ProductID", productId)
                    cmd.Parameters.AddWithValue("@WarehouseID", If(warehouseId.HasValue, CType(warehouseId.Value, Object), DBNull.Value))
                    cmd.Parameters.AddWithValue("@CurrentAuditID", currentAuditId)
                    cmd.Parameters.AddWithValue("@FromDate", fromDate)
                    cmd.Parameters.AddWithValue("@ToDateExclusive", toDateExclusive)

                    ' ExecuteScalar gives the first column of the first row, or Nothing when no
                    ' row matches, which becomes "not audited".
                    Dim result As Object = cmd.ExecuteScalar()
                    wasAudited = (result IsNot Nothing AndAlso result IsNot DBNull.Value)
                    If wasAudited Then
                        Dim lastAuditDate As Date = Convert.ToDateTime(result)
                        ' The tooltip date uses the ar-EG culture explicitly, so it doesn't depend
                        ' on the thread's culture.
                        recentAuditTooltip = "تم جرد هذا الصنف آخر مرة بتاريخ " & lastAuditDate.ToString("dd/MM/yyyy hh:mm tt", System.Globalization.CultureInfo.GetCultureInfo("ar-EG"))
                    End If
                End Using
            End Using
        Catch
            ' Any connection or query error counts as not audited, and that result is cached below
            ' too, so no retry happens until the caches are cleared.
            wasAudited = False
            recentAuditTooltip = ""
        End Try

        ' False results are cached as well, so a row with no recent audit doesn't query again on
        ' the next pass.
        _recentAuditHighlightCache(cacheKey) = wasAudited
        _recentAuditHighlightTooltipCache(cacheKey) = recentAuditTooltip
        Return wasAudited
    End Function

    ''' <summary>
    ''' The key built here has to match the one WasProductRecentlyAudited builds from the same
    ''' controls, because the tooltip is read from the cache that call has just filled.
    ''' </summary>
    Private Sub ApplyRecentAuditHighlight(row As DataGridViewRow)
        If row Is Nothing OrElse row.IsNewRow Then Exit Sub

        Dim productId As Integer = CInt(Val(row.Cells("colProductID").Value))
        Dim warehouseId As Integer? = GetSelectedWarehouseIdValue()
        Dim currentAuditId As Integer = CInt(Val(txtAuditId.Text))
        Dim referenceDate As Date = dtpAuditDate.Value.Date
        Dim cacheKey As String = BuildRecentAuditHighlightCacheKey(productId, warehouseId, referenceDate, currentAuditId)
        ' A row with no product id goes to the Else branch, so a blanked or cleared row loses any
        ' earlier highlight.
        If productId > 0 AndAlso WasProductRecentlyAudited(productId) Then
            Dim recentAuditTooltip As String = GetRecentAuditHighlightTooltip(cacheKey)
            row.DefaultCellStyle.BackColor = RecentAuditRowBackColor
            row.DefaultCellStyle.SelectionBackColor = RecentAuditRowSelectionBackColor
            row.DefaultCellStyle.SelectionForeColor = Color.White
            row.DefaultCellStyle.ForeColor = Color.Black
            row.HeaderCell.ToolTipText = recentAuditTooltip
            For Each cell As DataGridViewCell In row.Cells
                cell.ToolTipText = recentAuditTooltip
            Next
        Else
            ' Color.Empty lets the grid's row and alternating-row styles from
            ' ApplyAuditGridBaseStyles show through again.
            row.DefaultCellStyle.BackColor = Color.Empty
            row.DefaultCellStyle.SelectionBackColor = Color.Empty
            row.DefaultCellStyle.SelectionForeColor = Color.Empty
            row.DefaultCellStyle.ForeColor = Color.Empty
            row.HeaderCell.ToolTipText = ""
            For Each cell As DataGridViewCell In row.Cells
                cell.ToolTipText = ""
            Next
        End If
    End Sub

    ' ====================== اللغة ======================
    Private Sub ApplyArabicCaptions()
        ' The window title and the title label share the same text.
        Me.Text = PeriodicInventoryAdjustmentReason

        lblTitle.Text = PeriodicInventoryAdjustmentReason
        RefreshRecentAuditAlertCaption()
        btnNew.Text = "مستند جديد"
        btnSaveFinal.Text = "حفظ نهائي"
        btnSaveSuspended.Text = "تعليق"
        btnRestore.Text = "استرجاع"
        btnAddProduct.Text = "إضافة صنف"
        btnDeleteRow.Text = "حذف صنف"
        btnExportExcel.Text = "تصدير إكسل"
        btnClose.Text = "إغلاق"

        lblAuditStatus.Text = "حالة الجرد"
        lblScan.Text = "الاسكانر/الباركود"
        lblAuditTime.Text = "الوقت"
        lblAuditDate.Text = "التاريخ"
        lblWarehouse.Text = "المخزن"
        lblAuditId.Text = "رقم الجرد"
        lblNotes.Text = "ملاحظات"

        ' Each header is guarded with Contains, so a missing column is skipped instead of
        ' throwing.
        If dgwAudit.Columns.Contains("colProductCode") Then dgwAudit.Columns("colProductCode").HeaderText = "كود الصنف"
        If dgwAudit.Columns.Contains("colBarcode") Then dgwAudit.Columns("colBarcode").HeaderText = "الباركود"
        If dgwAudit.Columns.Contains("colProductName") Then dgwAudit.Columns("colProductName").HeaderText = "اسم الصنف"
        If dgwAudit.Columns.Contains("colCategory") Then dgwAudit.Columns("colCategory").HeaderText = "نوع الصنف"
        If dgwAudit.Columns.Contains("colUnitName") Then dgwAudit.Columns("colUnitName").HeaderText = "الوحدة"
        If dgwAudit.Columns.Contains("colCurrentQty") Then dgwAudit.Columns("colCurrentQty").HeaderText = "الرصيد الحالي"
        If dgwAudit.Columns.Contains("colNewQty") Then dgwAudit.Columns("colNewQty").HeaderText = "الرصيد الجديد"
        If dgwAudit.Columns.Contains("colDifference") Then dgwAudit.Columns("colDifference").HeaderText = "الفرق"
        If dgwAudit.Columns.Contains("colCurrentExpiry") Then dgwAudit.Columns("colCurrentExpiry").HeaderText = "الصلاحية الحالية"
        If dgwAudit.Columns.Contains("colNewExpiry") Then dgwAudit.Columns("colNewExpiry").HeaderText = "الصلاحية الجديدة"
        If dgwAudit.Columns.Contains("colSellingPrice") Then
            dgwAudit.Columns("colSellingPrice").HeaderText = "سعر البيع الكبرى"
            dgwAudit.Columns("colSellingPrice").ToolTipText = "سعر بيع الوحدة الكبرى. لو عدّلته بيتكتب في كارت الصنف ويظهر في تقرير تغيير الأسعار (جرد دوري)."
        End If

        ' This runs after colSellingPrice has its caption, because the unit price column is only
        ' added when that column exists.
        EnsureUnitSellingPriceColumn()
    End Sub

    Private Sub EnsureUnitSellingPriceColumn()
        ' It exits when the base price column is missing or the unit column already exists, so
        ' there is at most one unit column and one CellFormatting handler.
        If Not dgwAudit.Columns.Contains("colSellingPrice") OrElse dgwAudit.Columns.Contains(UnitSellingPriceColumnName) Then Exit Sub

        Dim col As New DataGridViewTextBoxColumn() With {
            .Name = UnitSellingPriceColumnName,
            .HeaderText = "سعر البيع بالوحدة",
            .ToolTipText = "للمراجعة بس: سعر الكبرى حسب الوحدة المختارة + زيادة الوحدة من الكارت. مش بيتحفظ ومش بيغيّر الكارت.",
            .ReadOnly = True,
            .SortMode = DataGridViewColumnSortMode.NotSortable,
            .Width = dgwAudit.Columns("colSellingPrice").Width
        }
        col.DefaultCellStyle.BackColor = Color.WhiteSmoke
        col.DefaultCellStyle.ForeColor = Color.DimGray
        dgwAudit.Columns.Add(col)
        ' Places the column right after the selling price column; Math.Min keeps the index within
        ' the column count.
        col.DisplayIndex = Math.Min(dgwAudit.Columns("colSellingPrice").DisplayIndex + 1, dgwAudit.Columns.Count - 1)

        ' The handler is attached only when the column is created, which ties it to the guard
        ' above.
        AddHandler dgwAudit.CellFormatting, AddressOf dgwAudit_UnitPriceFormatting
    End Sub

    ''' <summary>
    ''' The unit price is worked out each time the cell is painted and never stored in the cell, so
    ''' it can't be saved with the row.
    ''' </summary>
    Private Sub dgwAudit_UnitPriceFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs)
        If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Exit Sub
        If dgwAudit.Columns(e.ColumnIndex).Name <> UnitSellingPriceColumnName Then Exit Sub

        Dim row = dgwAudit.Rows(e.RowIndex)
        If row.IsNewRow Then Exit Sub

        Dim price = GetAuditRowUnitSellingPrice(row)
        ' A missing price shows as an empty cell; FormattingApplied marks the value as final so
        ' the grid doesn't apply its own conversion to it.
        e.Value = If(price.HasValue, price.Value.ToString("0.00"), "")
        e.FormattingApplied = True
    End Sub

    Private Function GetAuditRowUnitSellingPrice(row As DataGridViewRow) As Decimal?
        Dim productId As Integer = CInt(Val(row.Cells("colProductID").Value))
        ' Rows without a product or with a blank large-unit price return Nothing and show a blank
        ' cell.
        If productId <= 0 OrElse GetCellText(row, "colSellingPrice") = "" Then Return Nothing

        Try
            Dim info As ProductUnitHelper.ProductUnitInfo = ProductUnitHelper.LoadProductUnitInfo(productId)
            Dim level As Integer = GetAuditRowUnitLevel(row, info)
            ' Levels outside 1 to 3 fall back to 1, the large unit, which also adds no extra.
            If level < 1 OrElse level > 3 Then level = 1

            ' الكبرى حسب وحدة السطر + زيادة الوحدة من الكارت (بس للمراجعة/العرض - مايتعدّلش ومايترحلش).
            Dim largePrice As Decimal = GetCellDecimal(row, "colSellingPrice")
            Dim unitPrice As Decimal = ProductUnitHelper.ConvertPriceFromDefaultUnitByLevel(info, largePrice, "Large", level)
            unitPrice = unitPrice + GetCachedSaleUnitExtra(productId, level)

            ' Rounded to two places, with midpoints away from zero: 12.345 becomes 12.35. Any
            ' failure while loading or converting returns Nothing.
            Return Math.Round(unitPrice, 2, MidpointRounding.AwayFromZero)
        Catch
            Return Nothing
        End Try
    End Function

    ' الزيادة (للوحدة المتوسطة/الصغرى) من كارت الصنف.
    Private Function GetCachedSaleUnitExtra(productId As Integer, level As Integer) As Decimal
        ' The large unit (level 1) never has an extra, so it skips both the cache and the lookup.
        If level = 1 Then Return 0D

        ' For example, product 15 at level 2 is cached under "15|2".
        Dim cacheKey As String = productId.ToString() & "|" & level.ToString()
        Dim extra As Decimal
        If _unitExtraCache.TryGetValue(cacheKey, extra) Then Return extra

        Try
            extra = SalesPricingPolicy.GetSaleUnitExtra(cs, productId, level)
        Catch
            ' A failed lookup is cached as 0, so it isn't retried on later paints of the same
            ' product and level.
            extra = 0D
        End Try

        _unitExtraCache(cacheKey) = extra
        Return extra
    End Function

    Private Sub frmPeriodicInventory_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Captions come before styling, and review mode is applied last so it overrides whatever
        ' the reset left.
        Using OpenPerfTrace.StepTimer("PeriodicInventory", "Load")
            ApplyArabicCaptions()
            ApplyAuditGridBaseStyles()
            ' If Reset already ran before the handle existed, it isn't repeated here; clearing the
            ' flag afterwards lets later resets run normally.
            If Not _resetBeforeShow Then
                Reset()
            End If
            _resetBeforeShow = False
            If _reviewAuditId > 0 Then ApplyReviewMode()
        End Using
    End Sub

    ' لو اتفتحت للمراجعة من سجل الجرد تتحول لوحدة عرض بس بدل تكرار الشاشة.
    Public ReadOnly Property IsReviewOnly() As Boolean
        Get
            ' True as soon as a positive id is stored by OpenForReview, even before review mode
            ' has been applied.
            Return _reviewAuditId > 0
        End Get
    End Property

    Public Sub OpenForReview(auditId As Integer)
        _reviewAuditId = auditId
        ' Before the handle exists, only the id is stored and the Load handler applies review
        ' mode; afterwards it is applied immediately.
        If IsHandleCreated Then ApplyReviewMode()
    End Sub

    Private Sub ApplyReviewMode()
        ' The auto-save timer is stopped before loading, so it can't fire on a review document.
        tmrAutoSave.Stop()
        LoadAudit(_reviewAuditId)
        SetReadOnlyMode(True)
        btnNew.Enabled = False
        btnRestore.Enabled = False
        chkOnlyExpiryWithBalance.Enabled = False
        ' The document is marked clean after loading and locking, so a review view is not treated
        ' as having unsaved edits.
        _isDirty = False
        Dim t = "مراجعة جرد " & _reviewAuditId.ToString()
        Me.Text = t
        TabText = t
        ' With this flag set, ResetCore does nothing, so a review document can't be turned back
        ' into a new one.
        _reviewApplied = True
    End Sub

    ' ====================== مستند جديد ======================
    Public Sub Reset()
        ' Records whether the reset ran before the handle existed, so the Load handler doesn't
        ' reset a second time.
        _resetBeforeShow = Not IsHandleCreated

        Using OpenPerfTrace.StepTimer("PeriodicInventory", "Reset")
            ResetCore()
        End Using
    End Sub

    Private Sub ResetCore()
        If _reviewApplied Then Exit Sub
        ' _isLoadingForm stops MarkAuditDirty from reacting to the changes made here; Finally
        ' clears it even when a schema check exits early.
        _isLoadingForm = True
        Try
            ' If any schema check fails, the rest is skipped: the old contents stay and the
            ' auto-save timer isn't started.
            If Not WarehouseHelper.EnsureWarehouseSchema(cs) Then Exit Sub
            If Not StockMovementHelper.EnsureStockMovementSchema(cs) Then Exit Sub
            If Not PeriodicInventoryHelper.EnsurePeriodicInventorySchema(cs) Then Exit Sub

            WarehouseHelper.LoadWarehousesIntoCombo(cmbWarehouse, cs, "", Nothing, False)
            WarehouseHelper.SelectDefaultWarehouseInCombo(cmbWarehouse, cs, "Purchase")

            ' The last warehouse is captured after the default warehouse is selected, so it starts
            ' as that default.
            _lastWarehouseId = WarehouseHelper.GetSelectedWarehouseId(cmbWarehouse)
            _lastWarehouseName = GetSelectedWarehouseNameValue()

            LoadCategoryValues()
            PrepareCategoryColumn()

            txtAuditId.Text = ""
            txtAuditStatus.Text = "جديد"
            txtNotes.Text = ""
            txtScan.Text = ""
            dtpAuditDate.Value = Today
            ' A new document has no id and today's date, so earlier highlight results are dropped.
            ClearRecentAuditHighlightCache()

            _loadedStatus = PeriodicAuditStatus.Incomplete
            _isDirty = False
            _scannerBuffer = ""
            _scannerLastInputAt = Date.MinValue
            _scannerSourceControl = Nothing
            _scannerDetected = False

            SetReadOnlyMode(False)

            ' A new document starts with one empty row and the base colours.
            dgwAudit.Rows.Clear()
            AddEmptyAuditRow()
            ApplyAuditGridBaseStyles()
            UpdateItemsCount()
            UpdateClock()

            ' The header baseline is taken only after every header field is set, so
            ' HasHeaderChanges reports nothing for a fresh document.
            CaptureHeaderState()
            tmrAutoSave.Start()
        Finally
            _isLoadingForm = False
        End Try
    End Sub

    Private Sub LoadCategoryValues()
        ' The list always starts with an empty entry so a category cell can be left blank; trimmed
        ' duplicates are skipped.
        _categoryValues.Clear()
        _categoryValues.Add("")

        ' Errors are swallowed, leaving the blank entry plus any names read before the failure.
        Try
            Using cn As New SqlConnection(cs)
                cn.Open()
                Dim sql As String =
                    "SELECT LTRIM(RTRIM(CategoryName)) AS CategoryName" & vbCrLf &
                    "FROM dbo.Category" & vbCrLf &
                    "WHERE LTRIM(RTRIM(ISNULL(CategoryName, ''))) <> ''" & vbCrLf &
                    "ORDER BY LTRIM(RTRIM(CategoryName))"

                Using cmd As New SqlCommand(sql, cn)
                    Using rd = cmd.ExecuteReader()
                        While rd.Read()
                            Dim value As String = rd("CategoryName").ToString().Trim()
                            If value <> "" AndAlso Not _categoryValues.Contains(value) Then
                                _categoryValues.Add(value)
                            End If
                        End While
                    End Using
                End Using
            End Using
        Catch
        End Try
    End Sub

    Private Sub PrepareCategoryColumn()
        ' TryCast gives Nothing when the column isn't a combo-box column, and then nothing is
        ' filled.
        Dim col = TryCast(dgwAudit.Columns("colCategory"), DataGridViewComboBoxColumn)
        If col Is Nothing Then Exit Sub

        col.Items.Clear()
        For Each it In _categoryValues
            col.Items.Add(it)
        Next
    End Sub

    Private Sub SetReadOnlyMode(isReadOnly As Boolean)
        _isReadOnlyMode = isReadOnly

        txtScan.ReadOnly = isReadOnly
        txtNotes.ReadOnly = isReadOnly
        cmbWarehouse.Enabled = Not isReadOnly
        dtpAuditDate.Enabled = Not isReadOnly

        ' Read-only is set on the whole grid and again column by column, and the column settings
        ' are also reapplied when leaving read-only mode.
        dgwAudit.ReadOnly = isReadOnly

        If dgwAudit.Columns.Contains("colProductCode") Then dgwAudit.Columns("colProductCode").ReadOnly = isReadOnly
        ' The barcode column is also locked whenever CanChangeProductBarcode refuses, even in edit
        ' mode.
        If dgwAudit.Columns.Contains("colBarcode") Then dgwAudit.Columns("colBarcode").ReadOnly = isReadOnly OrElse Not CanChangeProductBarcode(Nothing, Nothing)
        If dgwAudit.Columns.Contains("colCategory") Then dgwAudit.Columns("colCategory").ReadOnly = isReadOnly
        If dgwAudit.Columns.Contains("colUnitName") Then dgwAudit.Columns("colUnitName").ReadOnly = isReadOnly
        If dgwAudit.Columns.Contains("colNewQty") Then dgwAudit.Columns("colNewQty").ReadOnly = isReadOnly
        If dgwAudit.Columns.Contains("colNewExpiry") Then dgwAudit.Columns("colNewExpiry").ReadOnly = isReadOnly
        If dgwAudit.Columns.Contains("colSellingPrice") Then dgwAudit.Columns("colSellingPrice").ReadOnly = isReadOnly
        ' عمود "سعر البيع بالوحدة" للعرض بس - محمي على طول
        If dgwAudit.Columns.Contains(UnitSellingPriceColumnName) Then dgwAudit.Columns(UnitSellingPriceColumnName).ReadOnly = True

        btnSaveFinal.Enabled = Not isReadOnly
        btnSaveSuspended.Enabled = Not isReadOnly
        btnAddProduct.Enabled = Not isReadOnly
        btnDeleteRow.Enabled = Not isReadOnly

        ' Expiry locks are reapplied only in edit mode, because there the per-column unlock could
        ' otherwise open expiry cells for products without an expiry.
        If Not isReadOnly Then
            For Each row As DataGridViewRow In dgwAudit.Rows
                ApplyAuditRowExpiryLock(row)
            Next
        End If
    End Sub

    Private Sub ApplyAuditRowExpiryLock(row As DataGridViewRow)
        If row Is Nothing OrElse row.IsNewRow OrElse Not dgwAudit.Columns.Contains("colNewExpiry") Then Exit Sub

        Dim productId As Integer = CInt(Val(row.Cells("colProductID").Value))
        ' Rows with no resolved product are left exactly as they are.
        If productId <= 0 Then Exit Sub

        Dim newExpiryCell As DataGridViewCell = row.Cells("colNewExpiry")
        Dim currentExpiryCell As DataGridViewCell = If(dgwAudit.Columns.Contains("colCurrentExpiry"), row.Cells("colCurrentExpiry"), Nothing)

        ' Products that need expiry tracking get their new-expiry cell opened (except in read-only
        ' mode) and any lock colours and tooltip removed.
        If RowRequiresExpiryTracking(row) Then
            If Not _isReadOnlyMode Then
                newExpiryCell.ReadOnly = False
            End If

            newExpiryCell.Style.BackColor = Color.Empty
            newExpiryCell.Style.ForeColor = Color.Empty
            newExpiryCell.ToolTipText = ""

            If currentExpiryCell IsNot Nothing Then
                currentExpiryCell.Style.BackColor = Color.Empty
                currentExpiryCell.Style.ForeColor = Color.Empty
                currentExpiryCell.ToolTipText = ""
            End If
            Exit Sub
        End If

        ' For products without expiry tracking, any typed new expiry is wiped and both expiry
        ' cells are greyed and locked.
        newExpiryCell.Value = ""
        newExpiryCell.ReadOnly = True
        newExpiryCell.Style.BackColor = SystemColors.Control
        newExpiryCell.Style.ForeColor = SystemColors.GrayText
        newExpiryCell.ToolTipText = "الصنف ده مالوش صلاحية في كارت الصنف"

        If currentExpiryCell IsNot Nothing Then
            currentExpiryCell.ReadOnly = True
            currentExpiryCell.Style.BackColor = SystemColors.Control
            currentExpiryCell.Style.ForeColor = SystemColors.GrayText
            currentExpiryCell.ToolTipText = "الصنف ده مالوش صلاحية في كارت الصنف"
        End If
    End Sub

    Private Sub MarkAuditDirty()
        ' Programmatic changes during loading and edits in read-only mode never mark the document
        ' dirty.
        If _isLoadingForm OrElse _isReadOnlyMode Then Exit Sub
        _isDirty = True
        ' Only a document with an id, meaning one already saved, has its status text reset to the
        ' incomplete text when edited.
        If txtAuditId.Text.Trim() <> "" Then txtAuditStatus.Text = GetStatusText(PeriodicAuditStatus.Incomplete)
    End Sub

    Private Sub UpdateClock()
        ' The invariant culture keeps the clock format fixed whatever the user's locale is.
        txtAuditTime.Text = Date.Now.ToString("hh:mm:ss tt d/M/yyyy", Globalization.CultureInfo.InvariantCulture)
    End Sub

    Private Sub tmrClock_Tick(sender As Object, e As EventArgs) Handles tmrClock.Tick
        UpdateClock()
    End Sub

    Private Sub btnNew_Click(sender As Object, e As EventArgs) Handles btnNew.Click
        Reset()
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    Private Sub btnExportExcel_Click(sender As Object, e As EventArgs) Handles btnExportExcel.Click
        ExportExcel(dgwAudit)
    End Sub

    Private Function GetSelectedWarehouseIdValue() As Integer?
        Return WarehouseHelper.GetSelectedWarehouseId(cmbWarehouse)
    End Function

    Private Function GetSelectedWarehouseNameValue() As String
        Return WarehouseHelper.GetSelectedWarehouseName(cmbWarehouse)
    End Function

    Private Sub CaptureHeaderState()
        ' This baseline is what HasHeaderChanges and GetHeaderChangeLabels compare against; it is
        ' taken at the end of ResetCore.
        _initialWarehouseId = GetSelectedWarehouseIdValue()
        _initialAuditDateValue = dtpAuditDate.Value.Date
        _initialNotesValue = txtNotes.Text.Trim()
    End Sub

    Private Function HasHeaderChanges() As Boolean
        ' Nullable.Compare treats two Nothing values as equal and Nothing against a value as a
        ' change; notes are trimmed and compared ordinally, so a change in letter case counts as
        ' an edit.
        Return Nullable.Compare(GetSelectedWarehouseIdValue(), _initialWarehouseId) <> 0 OrElse
               dtpAuditDate.Value.Date <> _initialAuditDateValue OrElse
               Not String.Equals(txtNotes.Text.Trim(), _initialNotesValue, StringComparison.Ordinal)
    End Function

    Private Function GetHeaderChangeLabels() As List(Of String)
        Dim labels As New List(Of String)

        ' These three checks have to stay the same as HasHeaderChanges, so that the labels
        ' describe exactly the changes it detects.
        If Nullable.Compare(GetSelectedWarehouseIdValue(), _initialWarehouseId) <> 0 Then labels.Add("المخزن")
        If dtpAuditDate.Value.Date <> _initialAuditDateValue Then labels.Add("تاريخ الإذن")
        If Not String.Equals(txtNotes.Text.Trim(), _initialNotesValue, StringComparison.Ordinal) Then labels.Add("ملاحظات")

        Return labels
    End Function

End Class
