' Builds a supplier report window that totals purchases and purchase returns per supplier over
' three user-chosen months. Pressing search rebuilds the grid columns from the pickers. It then
' runs one SQL statement that unions head-office stock purchases and returns with branch purchase
' and return documents, puts each row into month 0, 1 or 2, and sums it per supplier code. The
' reader folds those rows into SupplierTotals objects keyed by code, and ShowRows turns them into
' sorted grid rows plus a totals row. The place list and branch id set filled on Load decide which
' of the unioned queries run.
Imports System.Data.SqlClient

Public Class frmSupplierPurchaseTotalsReport
    Inherits Form

    Private ReadOnly cmbPlace As New ComboBox With {.Width = 200, .DropDownStyle = ComboBoxStyle.DropDownList}
    ''' <summary>
    ''' Each picker shows only month and year, and MonthStart later drops the day, so any day left
    ''' in the value still selects the whole month.
    ''' </summary>
    Private ReadOnly dtpMonth1 As New DateTimePicker With {.Width = 100, .Format = DateTimePickerFormat.Custom, .CustomFormat = "MM/yyyy", .ShowUpDown = True}
    Private ReadOnly dtpMonth2 As New DateTimePicker With {.Width = 100, .Format = DateTimePickerFormat.Custom, .CustomFormat = "MM/yyyy", .ShowUpDown = True}
    Private ReadOnly dtpMonth3 As New DateTimePicker With {.Width = 100, .Format = DateTimePickerFormat.Custom, .CustomFormat = "MM/yyyy", .ShowUpDown = True}
    Private ReadOnly chkNetOfReturns As New CheckBox With {.Text = "خصم مرتجعات الشراء", .AutoSize = True, .Checked = True}
    Private ReadOnly btnSearch As New Button With {.Text = "بحث", .Width = 110, .Height = 32, .BackColor = Color.Gold, .FlatStyle = FlatStyle.Flat}
    Private ReadOnly grid As DataGridView = PurchaseReportCommon.NewReportGrid()
    Private ReadOnly btnPrint As New Button With {.Text = "طباعة", .Width = 100, .Height = 32}
    Private ReadOnly btnExcel As New Button With {.Text = "تصدير Excel", .Width = 110, .Height = 32}
    Private ReadOnly btnClose As New Button With {.Text = "إغلاق", .Width = 100, .Height = 32}

    ''' <summary>
    ''' Branch ids returned when the place list loads; it keeps its initial empty set if that load
    ''' throws, and it is handed to the branch scope lookup on every search.
    ''' </summary>
    Private _branchIds As New HashSet(Of Integer)

    ''' <summary>
    ''' Per-supplier accumulator whose arrays have three slots (upper bound 2), indexed by the SQL
    ''' MonthNo, so slot 0 matches the first picker.
    ''' </summary>
    Private Class SupplierTotals
        Public Code As String = ""
        Public Name As String = ""
        Public Purchases As Decimal() = New Decimal(2) {}
        Public Returns As Decimal() = New Decimal(2) {}
    End Class

    Public Sub New()
        Text = "إجمالي مشتريات ومرتجعات موردين"
        Size = New Size(1250, 720)
        MinimumSize = New Size(900, 500)
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        Font = New Font("Tahoma", 9.5F)
        BackColor = Color.White

        Dim top As New FlowLayoutPanel With {
            .Dock = DockStyle.Top,
            .AutoSize = True,
            .AutoSizeMode = AutoSizeMode.GrowAndShrink,
            .Padding = New Padding(8, 6, 8, 4),
            .WrapContents = True,
            .BackColor = Color.FromArgb(245, 247, 250)
        }
        PurchaseReportCommon.AddReportField(top, "المخزن / المكان", cmbPlace)
        PurchaseReportCommon.AddReportField(top, "شهر 1", dtpMonth1)
        PurchaseReportCommon.AddReportField(top, "شهر 2", dtpMonth2)
        PurchaseReportCommon.AddReportField(top, "شهر 3", dtpMonth3)

        chkNetOfReturns.Margin = New Padding(14, 8, 6, 4)
        top.Controls.Add(chkNetOfReturns)
        btnSearch.Margin = New Padding(24, 2, 4, 2)
        top.Controls.Add(btnSearch)

        Dim bot As New FlowLayoutPanel With {
            .Dock = DockStyle.Bottom,
            .Height = 46,
            .Padding = New Padding(8, 6, 8, 0)
        }
        bot.Controls.AddRange(New Control() {btnPrint, btnExcel, btnClose})

        Controls.Add(grid)
        Controls.Add(bot)
        Controls.Add(top)
        ' Docked controls added later are laid out first, so the title sits above the filter
        ' panel, which sits above the bottom bar and grid.
        Controls.Add(PurchaseReportCommon.NewReportTitle("تقرير إجمالي مشتريات ومرتجعات موردين"))

        ' Defaults to the current month in the third picker and the two months before it in the
        ' first two, each set to its first day.
        Dim baseMonth = New DateTime(Today.Year, Today.Month, 1)
        dtpMonth1.Value = baseMonth.AddMonths(-2)
        dtpMonth2.Value = baseMonth.AddMonths(-1)
        dtpMonth3.Value = baseMonth

        BuildColumns()

        AcceptButton = btnSearch
        AddHandler btnSearch.Click, Sub() LoadReport()
        AddHandler btnClose.Click, Sub() Close()
        AddHandler btnExcel.Click, Sub() If grid.Rows.Count > 0 Then ModFunc.ExportExcel(grid)
        AddHandler btnPrint.Click, Sub() PurchaseReportCommon.PrintReportGrid(Me, grid, "إجمالي مشتريات ومرتجعات موردين", BuildSubTitle())
        AddHandler Load, Sub()
                            Try
                                _branchIds = PurchaseReportCommon.LoadReportPlaces(cmbPlace, ModCS.cs)
                            Catch ex As Exception
                                MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                            End Try
                            BuildColumns()
                        End Sub
    End Sub

    ''' <summary>
    ''' Normalises to the first day so the value serves both as an inclusive lower bound in SQL and
    ''' as a column header label.
    ''' </summary>
    Private Function MonthStart(picker As DateTimePicker) As DateTime
        Return New DateTime(picker.Value.Year, picker.Value.Month, 1)
    End Function

    ''' <summary>
    ''' Month headers are read from the pickers at call time, which is why LoadReport calls this
    ''' first; changing a picker without searching leaves the old headers in place.
    ''' </summary>
    Private Sub BuildColumns()
        grid.Columns.Clear()
        PurchaseReportCommon.AddReportColumn(grid, "colCode", "كود", 80, "")
        PurchaseReportCommon.AddReportColumn(grid, "colName", "المورد", 240, "")
        PurchaseReportCommon.AddReportColumn(grid, "colM1", MonthStart(dtpMonth1).ToString("yyyy/MM"), 110, "N2")
        PurchaseReportCommon.AddReportColumn(grid, "colM2", MonthStart(dtpMonth2).ToString("yyyy/MM"), 110, "N2")
        PurchaseReportCommon.AddReportColumn(grid, "colM3", MonthStart(dtpMonth3).ToString("yyyy/MM"), 110, "N2")
        PurchaseReportCommon.AddReportColumn(grid, "colPurchases", "إجمالي المشتريات", 120, "N2")
        PurchaseReportCommon.AddReportColumn(grid, "colReturns", "إجمالي المرتجع", 110, "N2")
        PurchaseReportCommon.AddReportColumn(grid, "colNet", "الصافي", 120, "N2")
        PurchaseReportCommon.AddReportColumn(grid, "colShare", "النسبة %", 80, "N2")
        grid.Columns("colName").AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        grid.Columns("colName").MinimumWidth = 160
    End Sub

    ''' <summary>
    ''' Used only for printing: lists the three months in picker order, the place text, and a note
    ''' when the net option is on.
    ''' </summary>
    Private Function BuildSubTitle() As String
        Dim parts As New List(Of String)()
        parts.Add("الشهور: " & String.Join(" ، ", {MonthStart(dtpMonth1), MonthStart(dtpMonth2), MonthStart(dtpMonth3)}.Select(Function(m) m.ToString("yyyy/MM"))))
        parts.Add("المكان: " & cmbPlace.Text)
        If chkNetOfReturns.Checked Then parts.Add("صافي بعد خصم المرتجعات")
        Return String.Join("   |   ", parts)
    End Function

    ''' <summary>فاتورة مشتريات / تقرير مشتريات خارجي + RepBranchDocHeader مرتجع مشتريات لكل شهر — تجميع من أجهزة الفرع + المركز.</summary>
    Private Sub LoadReport()
        BuildColumns()
        Dim months = {MonthStart(dtpMonth1), MonthStart(dtpMonth2), MonthStart(dtpMonth3)}
        Dim branchScope = BranchScopeHelper.GetBranchScopeFromWarehouseCombo(cmbPlace, _branchIds)
        Dim hqWhId = PurchaseReportCommon.GetReportHqWarehouseId(cmbPlace, branchScope)

        ' Keyed case-insensitively and filled with trimmed codes, so SQL groups whose codes differ
        ' only by case or trailing spaces are merged here by adding into the same slots.
        Dim suppliers As New Dictionary(Of String, SupplierTotals)(StringComparer.OrdinalIgnoreCase)
        Cursor = Cursors.WaitCursor
        Try
            Using cn As New SqlConnection(ModCS.cs)
                cn.Open()
                Using cmd As New SqlCommand()
                    cmd.Connection = cn
                    cmd.CommandTimeout = 120
                    For i = 0 To 2
                        ' Each month gets a half-open range from its first day up to the first day
                        ' of the next month, so a document late on the last day still counts and
                        ' one on the next month's first day does not.
                        cmd.Parameters.AddWithValue("@M" & i, months(i))
                        cmd.Parameters.AddWithValue("@M" & i & "e", months(i).AddMonths(1))
                    Next
                    ' Maps a date column to 0, 1 or 2; dates outside all three ranges give NULL
                    ' and are dropped by the outer WHERE. If two pickers hold the same month, the
                    ' first matching WHEN wins, so the amount lands only in the lower index and
                    ' the later month column shows zero.
                    Dim monthCase As Func(Of String, String) =
                        Function(dateExpr) "CASE WHEN " & dateExpr & " >= @M0 AND " & dateExpr & " < @M0e THEN 0 " &
                                           "WHEN " & dateExpr & " >= @M1 AND " & dateExpr & " < @M1e THEN 1 " &
                                           "WHEN " & dateExpr & " >= @M2 AND " & dateExpr & " < @M2e THEN 2 END"

                    Dim parts As New List(Of String)
                    If branchScope.IncludesHq Then
                        Dim stockWh = ""
                        Dim prWh = ""
                        ' With no specific head-office warehouse both head-office queries cover
                        ' every store; with one, @StoreID is added once and shared by both
                        ' queries.
                        If hqWhId.HasValue Then
                            stockWh = " AND ISNULL(s.StoreID,0) = @StoreID"
                            ' A return is filtered by its own StoreID, falling back to the StoreID
                            ' of the purchase it points to, then to 0.
                            prWh = " AND ISNULL(pr.StoreID, ISNULL(s.StoreID,0)) = @StoreID"
                            cmd.Parameters.AddWithValue("@StoreID", hqWhId.Value)
                        End If
                        ' Purchases are grand total minus previous due, and Returns is a zero
                        ' placeholder so every union branch has the same five columns. Only
                        ' non-deleted rows whose save state is 0 count; when the save state is
                        ' NULL, the suspended flag decides instead.
                        parts.Add("
SELECT RTRIM(ISNULL(sp.SupplierID, N'')) AS Code, RTRIM(ISNULL(sp.Name, N'')) AS Name, " &
                                  monthCase.Invoke("s.[Date]") & " AS MonthNo,
       CAST(ISNULL(s.GrandTotal,0) - ISNULL(s.PreviousDue,0) AS DECIMAL(18,2)) AS Purchases, CAST(0 AS DECIMAL(18,2)) AS Returns
FROM dbo.Stock s LEFT JOIN dbo.Supplier sp ON sp.ID = s.SupplierID
WHERE ISNULL(s.IsDeleted,0) = 0
  AND ISNULL(s.PurchaseSaveState, CASE WHEN ISNULL(s.IsSuspended,0) = 1 THEN 1 ELSE 0 END) = 0" & stockWh)
                        ' The supplier is reached through the linked purchase row, so a return
                        ' whose purchase or supplier is missing gets an empty code and name and
                        ' ends up in the no-supplier row.
                        parts.Add("
SELECT RTRIM(ISNULL(sp.SupplierID, N'')), RTRIM(ISNULL(sp.Name, N'')), " &
                                  monthCase.Invoke("pr.[Date]") & ",
       CAST(0 AS DECIMAL(18,2)), CAST(ISNULL(pr.GrandTotal,0) AS DECIMAL(18,2))
FROM dbo.PurchaseReturn pr
LEFT JOIN dbo.Stock s ON s.ST_ID = pr.PurchaseID
LEFT JOIN dbo.Supplier sp ON sp.ID = s.SupplierID
WHERE 1 = 1" & prWh)
                    End If
                    If branchScope.IncludesBranches Then
                        ' Returns a fragment appended to the branch purchase WHERE; it is given
                        ' both the column to filter and cmd.
                        Dim nsBr = BranchScopeHelper.BranchScopeCondition(branchScope, "h.SourceWarehouseID", cmd)
                        parts.Add("
SELECT ISNULL(h.SupplierCode, N'') AS Code, ISNULL(h.SupplierName, N'') AS Name, " &
                                  monthCase.Invoke("h.PurchaseDate") & " AS MonthNo,
       CAST(h.GrandTotal - h.PreviousDue AS DECIMAL(18,2)) AS Purchases, CAST(0 AS DECIMAL(18,2)) AS Returns
FROM dbo.RepPurchaseHeader h
WHERE h.IsDeleted = 0" & nsBr)
                        ' Branch returns come from document headers filtered by @ReturnDocType;
                        ' unlike the head-office part, code and name are not RTRIMmed in SQL, so
                        ' the reader's Trim and the case-insensitive dictionary line them up with
                        ' head-office codes.
                        parts.Add("
SELECT ISNULL(d.PartyCode, N''), ISNULL(d.PartyName, N''), " &
                                  monthCase.Invoke("d.DocDate") & ",
       CAST(0 AS DECIMAL(18,2)), CAST(d.Amount AS DECIMAL(18,2))
FROM dbo.RepBranchDocHeader d
WHERE d.DocType = @ReturnDocType AND d.IsDeleted = 0" & BranchScopeHelper.BranchScopeCondition(branchScope, "d.SourceWarehouseID", cmd))
                        cmd.Parameters.AddWithValue("@ReturnDocType", "PurchaseReturn")
                    End If
                    ' Reached when neither scope applies; the Finally still restores the cursor,
                    ' and the grid keeps only the empty columns built at the start.
                    If parts.Count = 0 Then Exit Sub

                    ' The outer query sums per code and month; MAX(Name) picks one name when the
                    ' same code carries different names across sources.
                    cmd.CommandText = "SELECT x.Code, MAX(x.Name) AS Name, x.MonthNo, " &
                                      "SUM(x.Purchases) AS Purchases, SUM(x.Returns) AS Returns FROM (" &
                                      String.Join(" UNION ALL ", parts) &
                                      ") x WHERE x.MonthNo IS NOT NULL GROUP BY x.Code, x.MonthNo"
                    Using rd = cmd.ExecuteReader()
                        While rd.Read()
                            Dim code = Convert.ToString(rd("Code")).Trim()
                            Dim s As SupplierTotals = Nothing
                            If Not suppliers.TryGetValue(code, s) Then
                                s = New SupplierTotals With {.Code = code, .Name = Convert.ToString(rd("Name")).Trim()}
                                suppliers(code) = s
                            End If
                            ' MonthNo cannot be NULL here because the outer WHERE removed those
                            ' rows, so it is always 0, 1 or 2 and fits the three-slot arrays.
                            Dim m As Integer = Convert.ToInt32(rd("MonthNo"))
                            s.Purchases(m) += Convert.ToDecimal(rd("Purchases"))
                            s.Returns(m) += Convert.ToDecimal(rd("Returns"))
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' Skips ShowRows, leaving the grid with its rebuilt columns and no rows.
            Return
        Finally
            Cursor = Cursors.Default
        End Try

        ShowRows(suppliers.Values.ToList())
    End Sub

    Private Sub ShowRows(items As List(Of SupplierTotals))
        ' The checkbox changes only the three month columns; total purchases, total returns, net
        ' and share are computed the same way either way.
        Dim net As Boolean = chkNetOfReturns.Checked
        Dim mv As Func(Of SupplierTotals, Integer, Decimal) =
            Function(item, m) If(net, item.Purchases(m) - item.Returns(m), item.Purchases(m))
        ' Row net is all purchases minus all returns across the three months, ignoring the
        ' checkbox, and it drives both sorting and share.
        Dim rowTotal As Func(Of SupplierTotals, Decimal) =
            Function(item) item.Purchases.Sum() - item.Returns.Sum()
        Dim grandNet As Decimal = items.Sum(Function(item) rowTotal(item))
        ' Layout stays suspended while rows are cleared and refilled, and resumes once the totals
        ' row is in.
        grid.SuspendLayout()
        grid.Rows.Clear()
        ' Suppliers are ordered by net descending, with ties broken by name. Share is net times
        ' 100 over the grand net, rounded to two places: net 250 out of a grand net of 1000 shows
        ' 25.00. A zero grand net gives 0, and a negative net gives a negative share.
        For Each item In items.OrderByDescending(Function(i) rowTotal(i)).ThenBy(Function(i) i.Name)
            grid.Rows.Add(item.Code,
                          If(item.Name = "", "(بدون مورد)", item.Name),
                          mv(item, 0), mv(item, 1), mv(item, 2),
                          item.Purchases.Sum(), item.Returns.Sum(),
                          rowTotal(item),
                          If(grandNet <> 0D, Math.Round(rowTotal(item) * 100D / grandNet, 2), 0D))
        Next
        ' Added only when there are suppliers; its month columns follow the checkbox like the rows
        ' above, and its share is 100 unless the grand net is zero.
        If items.Count > 0 Then
            Dim ti As Integer = grid.Rows.Add("", "الإجمالي (" & items.Count.ToString() & " مورد)",
                                               items.Sum(Function(i) mv(i, 0)),
                                               items.Sum(Function(i) mv(i, 1)),
                                               items.Sum(Function(i) mv(i, 2)),
                                               items.Sum(Function(i) i.Purchases.Sum()),
                                               items.Sum(Function(i) i.Returns.Sum()),
                                               grandNet,
                                               If(grandNet <> 0D, 100D, 0D))
            PurchaseReportCommon.MarkTotalsRow(grid.Rows(ti))
        End If
        grid.ResumeLayout()
    End Sub

End Class
