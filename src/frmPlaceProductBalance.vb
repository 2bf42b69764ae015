' Looks up a product by code, name or barcode and shows its stock at every place. A search runs
' FindProductsForBalance on a worker thread and fills the upper grid. Selecting a row sets
' _productId, which starts the balance load. That load fetches the place list once, then the
' product's unit info, then queries every place in parallel, and writes warehouse, place-subtotal
' and grand-total rows to the lower grid. Two version counters drop results from a search or load
' that a newer one has overtaken.
Imports System.Threading.Tasks

Public Class frmPlaceProductBalance
    Inherits Form

    Private ReadOnly txtSearch As New TextBox With {.Width = 260}
    Private ReadOnly btnSearch As New Button With {.Text = "بحث", .Width = 80, .Height = 28}
    Private ReadOnly btnRefresh As New Button With {.Text = "تحديث الرصيد", .Width = 120, .Height = 28}
    Private ReadOnly gridProducts As New DataGridView With {
        .Dock = DockStyle.Fill, .ReadOnly = True,
        .AllowUserToAddRows = False, .AllowUserToDeleteRows = False,
        .RowHeadersVisible = False, .SelectionMode = DataGridViewSelectionMode.FullRowSelect,
        .MultiSelect = False, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill,
        .BackgroundColor = Color.White, .BorderStyle = BorderStyle.None
    }
    Private ReadOnly gridBalance As New DataGridView With {
        .Dock = DockStyle.Fill, .ReadOnly = True,
        .AllowUserToAddRows = False, .AllowUserToDeleteRows = False,
        .RowHeadersVisible = False, .SelectionMode = DataGridViewSelectionMode.FullRowSelect,
        .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill,
        .BackgroundColor = Color.White, .BorderStyle = BorderStyle.None
    }
    Private ReadOnly lblProduct As New Label With {.Dock = DockStyle.Top, .Height = 30, .Font = New Font("Tahoma", 11, FontStyle.Bold), .TextAlign = ContentAlignment.MiddleRight, .Padding = New Padding(8, 0, 8, 0)}
    Private ReadOnly lblStatus As New Label With {.AutoSize = False, .Dock = DockStyle.Bottom, .Height = 26, .TextAlign = ContentAlignment.MiddleCenter, .ForeColor = Color.DimGray}

    ''' <summary>
    ''' Filled lazily on the first balance load and reused afterwards, so Refresh does not re-read
    ''' the place list; if fetching it throws, it stays Nothing and is tried again on the next load.
    ''' </summary>
    Private _places As List(Of BranchViewsHelper.PlaceInfo)
    ''' <summary>
    ''' Zero until a product is selected; LoadBalanceAsync does nothing while it is zero or
    ''' negative.
    ''' </summary>
    Private _productId As Integer
    ''' <summary>
    ''' Bumped at the start of every balance load; a load whose captured version no longer matches
    ''' discards its results, so a slow older query cannot overwrite a newer one.
    ''' </summary>
    Private _loadVersion As Integer
    ''' <summary>
    ''' Same scheme as _loadVersion, applied to product searches.
    ''' </summary>
    Private _searchVersion As Integer
    ''' <summary>
    ''' Built once from the form font, shared by all total rows, and disposed when the form is
    ''' disposed.
    ''' </summary>
    Private ReadOnly _boldFont As Font

    Public Sub New()
        Text = "رصيد الصنف في الأماكن"
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        Font = New Font("Tahoma", 10)
        _boldFont = New Font(Font, FontStyle.Bold)
        ClientSize = New Size(900, 560)
        StartPosition = FormStartPosition.CenterParent

        Dim top As New FlowLayoutPanel With {.Dock = DockStyle.Top, .Height = 42, .Padding = New Padding(6), .WrapContents = False}
        top.Controls.Add(New Label With {.Text = "الصنف (كود / اسم / باركود):", .AutoSize = True, .Margin = New Padding(4, 8, 4, 0)})
        top.Controls.Add(txtSearch)
        top.Controls.Add(btnSearch)
        top.Controls.Add(btnRefresh)

        gridProducts.Columns.Add("colPid", "رقم")
        gridProducts.Columns.Add("colCode", "الكود")
        gridProducts.Columns.Add("colName", "الصنف")
        gridProducts.Columns("colPid").Visible = False
        gridProducts.Columns("colCode").FillWeight = 35

        gridBalance.Columns.Add("colPlace", "المكان")
        gridBalance.Columns.Add("colWarehouse", "المخزن")
        gridBalance.Columns.Add("colQty", "الرصيد (صغرى)")
        gridBalance.Columns.Add("colUnits", "بالوحدات")
        gridBalance.Columns.Add("colState", "الحالة")
        gridBalance.Columns("colQty").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        gridBalance.ColumnHeadersDefaultCellStyle.Font = New Font("Tahoma", 10, FontStyle.Bold)

        Dim split As New SplitContainer With {.Dock = DockStyle.Fill, .Orientation = Orientation.Horizontal}
        split.Panel1.Controls.Add(gridProducts)
        split.Panel2.Controls.Add(gridBalance)
        split.Panel2.Controls.Add(lblProduct)
        ' Fill-docked controls take the space left by the others only when they are in front of
        ' them, so the grid sits under the top-docked product label instead of behind it.
        gridBalance.BringToFront()

        Controls.Add(split)
        Controls.Add(lblStatus)
        Controls.Add(top)
        ' Brought to front for the same docking reason, so the split fills what the top panel and
        ' the status label leave.
        split.BringToFront()

        AddHandler btnSearch.Click, Async Sub() Await SearchAsync()
        AddHandler txtSearch.KeyDown, Async Sub(s, e)
            If e.KeyCode = Keys.Enter Then
                e.SuppressKeyPress = True
                Await SearchAsync()
            End If
        End Sub
        AddHandler gridProducts.SelectionChanged, Async Sub() Await LoadBalanceForSelectionAsync()
        AddHandler btnRefresh.Click, Async Sub() Await LoadBalanceAsync()
        AddHandler Me.Disposed, Sub() _boldFont.Dispose()
        AddHandler Me.Shown, Sub()
                                 Try
                                     ' Set on Shown because the real height is known only then:
                                     ' 35% of it with a floor of 120 (for example, 500 gives 175);
                                     ' an exception from an out-of-range distance is ignored.
                                     split.SplitterDistance = Math.Max(120, CInt(split.Height * 0.35))
                                 Catch
                                 End Try
                                 lblStatus.Text = "اكتب كود أو اسم أو باركود الصنف واضغط Enter."
                                 txtSearch.Focus()
                             End Sub
    End Sub

    Public Sub Reset()
    End Sub

    ''' <summary>
    ''' Returns an empty string if formatting fails, so one bad unit breakdown does not abort
    ''' filling the grid.
    ''' </summary>
    Private Shared Function UnitsText(info As ProductUnitHelper.ProductUnitInfo, qty As Decimal) As String
        Try
            Return ProductUnitHelper.FormatUnitBreakdown(info, qty)
        Catch
            Return ""
        End Try
    End Function

    Private Async Function SearchAsync() As Task
        Dim cs = ModCS.cs
        Dim key = txtSearch.Text.Trim()
        ' An empty key leaves the grid and the status text as they were.
        If key = "" Then Return
        btnSearch.Enabled = False
        _searchVersion += 1
        Dim version = _searchVersion
        Try
            Dim dt = Await Task.Run(Function() BranchViewsHelper.FindProductsForBalance(cs, key))
            ' Also checks IsDisposed, because the form may be closed while the query is running.
            If version <> _searchVersion OrElse Me.IsDisposed Then Return
            gridProducts.Rows.Clear()
            For Each row As DataRow In dt.Rows
                gridProducts.Rows.Add(row("PID"), row("ProductCode"), row("ProductName"))
            Next
            If dt.Rows.Count = 0 Then
                lblStatus.Text = "مفيش صنف بالكلمة دي."
            ElseIf dt.Rows.Count = 1 Then
                ' Selecting the single match raises SelectionChanged, which loads its balance
                ' without a click.
                gridProducts.Rows(0).Selected = True
            Else
                lblStatus.Text = "اختار الصنف من القايمة."
            End If
        Catch ex As Exception
            lblStatus.Text = "تعذر البحث: " & ex.Message
        Finally
            btnSearch.Enabled = True
        End Try
    End Function

    Private Async Function LoadBalanceForSelectionAsync() As Task
        If gridProducts.SelectedRows.Count = 0 Then Return
        Dim pid = Convert.ToInt32(gridProducts.SelectedRows(0).Cells("colPid").Value)
        ' Choosing the same product again does not reload; the Refresh button is the way to
        ' re-read it.
        If pid = _productId Then Return
        _productId = pid
        lblProduct.Text = Convert.ToString(gridProducts.SelectedRows(0).Cells("colCode").Value) & " — " & Convert.ToString(gridProducts.SelectedRows(0).Cells("colName").Value)
        Await LoadBalanceAsync()
    End Function

    Private Async Function LoadBalanceAsync() As Task
        If _productId <= 0 Then Return
        Dim cs = ModCS.cs
        ' Captured locally so the background lambdas keep using the id this load started with,
        ' even if the selection changes meanwhile.
        Dim productId = _productId
        _loadVersion += 1
        Dim version = _loadVersion
        btnRefresh.Enabled = False
        lblStatus.Text = "جاري قراية الرصيد من كل مكان..."
        Try
            If _places Is Nothing Then _places = Await Task.Run(Function() BranchViewsHelper.GetAllPlaces(cs))

            Dim unitInfo = Await Task.Run(Function() ProductUnitHelper.LoadProductUnitInfo(productId))

            ' One task per place, all running at once; WhenAll returns results in the same order
            ' as _places, and if any task throws, the whole load ends in the Catch below.
            Dim tasks = (From p In _places Select Task.Run(Function() BranchViewsHelper.GetPlaceProductBalance(cs, p, productId))).ToList()
            Dim results = Await Task.WhenAll(tasks)
            If version <> _loadVersion OrElse Me.IsDisposed Then Return

            gridBalance.Rows.Clear()
            Dim total As Decimal = 0D
            Dim offline = 0
            For Each r In results
                Dim state As String
                ' Online places show whether they are this database or a live link; the others
                ' count as offline, with the time of their copied balance when one is known.
                If r.Online Then
                    state = If(r.Place.IsSelf, "القاعدة دي", "مباشر")
                ElseIf r.FromCopy Then
                    ' Uses a 12-hour clock with an AM/PM marker.
                    state = "لا يعمل — آخر رصيد وصل" & If(r.CopyAt.HasValue, " " & r.CopyAt.Value.ToString("yyyy/MM/dd hh:mm tt"), "")
                    offline += 1
                Else
                    state = "لا يعمل"
                    offline += 1
                End If
                ' With several warehouses, each warehouse gets its own row with no state, followed
                ' by a bold subtotal row that carries r.Total and the place state.
                If r.Rows.Count > 1 Then
                    For Each br In r.Rows
                        ' "0.##" prints up to two decimals and drops trailing zeros, so 12.50
                        ' shows as 12.5 and 3 as 3.
                        gridBalance.Rows.Add(r.Place.Name, br.WarehouseName, br.Qty.ToString("0.##"), UnitsText(unitInfo, br.Qty), "")
                    Next
                    Dim ri = gridBalance.Rows.Add("إجمالي " & r.Place.Name, "", r.Total.ToString("0.##"), UnitsText(unitInfo, r.Total), state)
                    gridBalance.Rows(ri).DefaultCellStyle.Font = _boldFont
                    gridBalance.Rows(ri).DefaultCellStyle.BackColor = Color.WhiteSmoke
                ElseIf r.Rows.Count = 1 Then
                    ' With a single warehouse, the row shows r.Total rather than the row's own
                    ' Qty.
                    gridBalance.Rows.Add(r.Place.Name, r.Rows(0).WarehouseName, r.Total.ToString("0.##"), UnitsText(unitInfo, r.Total), state)
                Else
                    ' A place with no rows shows only its name and state, in dark red.
                    Dim ri = gridBalance.Rows.Add(r.Place.Name, "", "", "", state)
                    gridBalance.Rows(ri).DefaultCellStyle.ForeColor = Color.DarkRed
                End If
                ' Offline places still add their total here, which is why the status text says the
                ' total includes their last received balance.
                total += r.Total
            Next
            Dim gi = gridBalance.Rows.Add("الإجمالي في كل الأماكن", "", total.ToString("0.##"), UnitsText(unitInfo, total), "")
            gridBalance.Rows(gi).DefaultCellStyle.Font = _boldFont
            gridBalance.Rows(gi).DefaultCellStyle.BackColor = Color.Gainsboro

            ' Reports how many places were offline, counting both those with a copied balance and
            ' those without one.
            lblStatus.Text = If(offline = 0,
                "الرصيد مقروء دلوقتي من كل الأماكن.",
                offline.ToString() & " مكان مش متصل؛ الإجمالي فيه آخر رصيد وصل منه.")
        Catch ex As Exception
            lblStatus.Text = "تعذر قراية الرصيد: " & ex.Message
        Finally
            btnRefresh.Enabled = True
        End Try
    End Function
End Class
