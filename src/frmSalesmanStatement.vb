' Builds and runs a salesman statement screen that lists sales invoices and sales returns in a
' date range, groups them by salesman, and adds a total row per salesman and overall summary
' cards. On load, the filters are reset and the salesman list is read into a cached table. That
' table feeds the combo box, the code lookup and the commission settings used when filling the
' grid. Search, or Enter in the code box, runs LoadStatement, which checks the filters, runs one
' UNION query and passes the rows to FillGrid. The _suspend flag keeps the checkbox, combo box and
' code box from re-triggering each other's handlers while code changes them.
Imports System.Data.SqlClient

''' <summary>
''' كشف حساب المندوب.
''' يربط الفواتير والمرتجعات بالمندوب عبر SalesmanID ويحسب العمولة:
''' عمولة ثابتة لكل فاتورة أو نسبة الكارت × الصافي.
''' </summary>
Partial Public Class frmSalesmanStatement
    Inherits Form

    ''' <summary>
    ''' Cached salesman rows with SM_ID, Code, Name, CommissionPer and FixedCommission. Only
    ''' LoadSalesmen replaces it. It stays Nothing until the first load succeeds, and FillGrid needs
    ''' it to look up each salesman's commission card.
    ''' </summary>
    Private _salesmen As DataTable
    ''' <summary>
    ''' True while code is changing the selection controls itself. While it is set,
    ''' Salesman_Selected ignores the change and ApplySelectionState does not clear the fields.
    ''' Every setter resets it in a Finally block.
    ''' </summary>
    Private _suspend As Boolean

    Public Sub New()
        Text = "كشف حساب مندوب"
        Size = New Size(1400, 760)
        MinimumSize = New Size(1000, 550)
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        Font = New Font("Tahoma", 10, FontStyle.Bold)
        BackColor = Color.White
        KeyPreview = True

        Dim header As New Panel() With {.Dock = DockStyle.Top, .Height = 80, .BackColor = Color.DarkSlateGray}
        Dim hint As New Label() With {
            .Dock = DockStyle.Top,
            .Height = 26,
            .TextAlign = ContentAlignment.MiddleCenter,
            .ForeColor = Color.WhiteSmoke,
            .Font = New Font("Tahoma", 9.75F, FontStyle.Regular),
            .Text = "فواتير ومرتجعات المناديب في الفترة مع نسبة كل مندوب وعمولته حسب كارت المندوب"
        }
        Dim title As New Label() With {.Dock = DockStyle.Top, .Height = 50, .TextAlign = ContentAlignment.MiddleCenter,
                                       .ForeColor = Color.White, .Font = New Font("Tahoma", 18, FontStyle.Bold), .Text = "كشف حساب مندوب"}
        ' Docked controls added later are docked first, so the title, added after the hint, sits
        ' above it.
        header.Controls.Add(hint)
        header.Controls.Add(title)

        Dim filters As New FlowLayoutPanel() With {.Dock = DockStyle.Top, .Height = 84, .BackColor = Color.WhiteSmoke,
                                                   .Padding = New Padding(10, 10, 10, 6), .WrapContents = False}
        filters.Controls.Add(MakeFieldBox("اسم المندوب", cmbSalesman))
        filters.Controls.Add(MakeFieldBox("كود المندوب", txtCode))
        chkAll.Margin = New Padding(10, 32, 16, 4)
        filters.Controls.Add(chkAll)
        filters.Controls.Add(MakeFieldBox("من", dtpFrom))
        filters.Controls.Add(MakeFieldBox("إلى", dtpTo))
        For Each b As Button In {btnSearch, btnReset, btnExcel}
            b.Margin = New Padding(8, 2, 4, 2)
            filters.Controls.Add(b)
        Next

        Dim cards As New FlowLayoutPanel() With {.Dock = DockStyle.Top, .Height = 80, .BackColor = Color.White,
                                                 .Padding = New Padding(10, 10, 10, 6), .WrapContents = False}
        cards.Controls.Add(MakeCard("عدد الفواتير", lblCount, Color.FromArgb(234, 241, 251), Color.RoyalBlue))
        cards.Controls.Add(MakeCard("إجمالي المبيعات", lblSales, Color.FromArgb(240, 248, 255), Color.SteelBlue))
        cards.Controls.Add(MakeCard("إجمالي المرتجع", lblReturns, Color.FromArgb(250, 235, 235), Color.Firebrick))
        cards.Controls.Add(MakeCard("الصافي", lblNet, Color.FromArgb(234, 248, 235), Color.SeaGreen))
        cards.Controls.Add(MakeCard("إجمالي العمولة", lblCommission, Color.FromArgb(254, 249, 231), Color.DarkGoldenrod))
        cards.Controls.Add(lblStatus)

        Dim container As New Panel() With {.Dock = DockStyle.Fill, .Padding = New Padding(12), .BackColor = Color.White}
        container.Controls.Add(grid)

        ' Same docking rule: the header is added last, so it is outermost at the top, followed by
        ' the filters, then the cards, and the container fills the rest.
        Controls.Add(container)
        Controls.Add(cards)
        Controls.Add(filters)
        Controls.Add(header)

        BuildColumns()
        AcceptButton = btnSearch

        AddHandler btnSearch.Click, Sub() LoadStatement()
        AddHandler btnReset.Click, Sub() ResetFilters()
        AddHandler btnExcel.Click, Sub()
                                       ' Export is also blocked by ClearResults, which disables
                                       ' this button whenever the grid is emptied.
                                       If grid.Rows.Count > 0 Then ModFunc.ExportExcel(grid)
                                   End Sub
        AddHandler chkAll.CheckedChanged, Sub() ApplySelectionState()
        AddHandler cmbSalesman.SelectedIndexChanged, AddressOf Salesman_Selected
        ' Marking Enter as an input key lets Code_KeyDown receive it, instead of the form treating
        ' it as the dialog key that clicks AcceptButton (Search).
        AddHandler txtCode.PreviewKeyDown, Sub(s As Object, pe As PreviewKeyDownEventArgs)
                                               If pe.KeyCode = Keys.Enter Then pe.IsInputKey = True
                                           End Sub
        AddHandler txtCode.KeyDown, AddressOf Code_KeyDown
        AddHandler Load, AddressOf Form_Load
    End Sub

    ''' <summary>
    ''' Stacks a caption label above the editor in a one-column, two-row table, so each filter shows
    ''' its label on top.
    ''' </summary>
    Private Shared Function MakeFieldBox(caption As String, editor As Control) As Control
        Dim box As New TableLayoutPanel() With {.AutoSize = True, .ColumnCount = 1, .RowCount = 2, .Margin = New Padding(8, 0, 8, 0)}
        Dim l As New Label() With {.Text = caption, .AutoSize = True, .ForeColor = Color.DarkSlateGray, .Margin = New Padding(2, 2, 2, 4)}
        editor.Margin = New Padding(2, 0, 2, 2)
        box.Controls.Add(l, 0, 0)
        box.Controls.Add(editor, 0, 1)
        Return box
    End Function

    ''' <summary>
    ''' The value label fills the card and the caption docks at the top. Callers keep the value
    ''' label and update its Text later.
    ''' </summary>
    Private Shared Function MakeCard(caption As String, valueLabel As Label, back As Color, captionColor As Color) As Control
        Dim card As New Panel() With {.Size = New Size(190, 59), .BackColor = back, .BorderStyle = BorderStyle.FixedSingle, .Margin = New Padding(6, 0, 6, 0)}
        valueLabel.Dock = DockStyle.Fill
        valueLabel.TextAlign = ContentAlignment.MiddleCenter
        valueLabel.Font = New Font("Tahoma", 12, FontStyle.Bold)
        valueLabel.Text = "0.00"
        Dim l As New Label() With {.Dock = DockStyle.Top, .Height = 22, .TextAlign = ContentAlignment.MiddleCenter,
                                   .Text = caption, .ForeColor = captionColor, .Font = New Font("Tahoma", 9, FontStyle.Bold)}
        card.Controls.Add(valueLabel)
        card.Controls.Add(l)
        Return card
    End Function

    ''' <summary>
    ''' FillGrid and ClearResults address these columns by name, so renaming a column here breaks
    ''' them.
    ''' </summary>
    Private Sub BuildColumns()
        grid.EnableHeadersVisualStyles = False
        grid.ColumnHeadersDefaultCellStyle.BackColor = Color.DarkSlateGray
        grid.ColumnHeadersDefaultCellStyle.ForeColor = Color.White
        grid.ColumnHeadersDefaultCellStyle.Font = New Font("Tahoma", 9, FontStyle.Bold)
        grid.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        grid.ColumnHeadersHeight = 36
        grid.DefaultCellStyle.Font = New Font("Tahoma", 9)
        grid.RowTemplate.Height = 28

        AddColumn("colDate", "التاريخ", 140, "")
        AddColumn("colCode", "كود المندوب", 90, "")
        AddColumn("colName", "المندوب", 170, "")
        AddColumn("colType", "نوع الحركة", 110, "")
        AddColumn("colNo", "رقم الفاتورة", 100, "")
        AddColumn("colCustomer", "العميل", 180, "")
        AddColumn("colSales", "قيمة البيع", 110, "N2")
        AddColumn("colReturn", "قيمة المرتجع", 110, "N2")
        AddColumn("colNet", "الصافي", 110, "N2")
        ' The rate column gets no format because it holds text such as "2.5 %" or the
        ' fixed-per-invoice wording, not a number.
        AddColumn("colRate", "نسبة المندوب", 110, "")
        AddColumn("colCommission", "العمولة", 110, "N2")
        grid.Columns("colCustomer").AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        grid.Columns("colCustomer").MinimumWidth = 120
        grid.Columns("colRate").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
    End Sub

    ''' <summary>
    ''' A non-empty format marks a numeric column, which gets a Decimal value type and centred N2
    ''' display. Sorting is disabled on every column so each salesman's detail rows stay directly
    ''' above their total row.
    ''' </summary>
    Private Sub AddColumn(name As String, header As String, width As Integer, format As String)
        Dim c As New DataGridViewTextBoxColumn() With {.Name = name, .HeaderText = header, .Width = width,
                                                     .SortMode = DataGridViewColumnSortMode.NotSortable}
        If format <> "" Then
            c.DefaultCellStyle.Format = format
            c.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            c.ValueType = GetType(Decimal)
        End If
        grid.Columns.Add(c)
    End Sub

#Region "Load"

    ''' <summary>
    ''' Filters are reset before the salesman list loads, so the combo box is still unbound here. If
    ''' loading fails, _salesmen stays Nothing and LoadStatement retries the load.
    ''' </summary>
    Private Sub Form_Load(sender As Object, e As EventArgs)
        ResetFilters()
        Try
            LoadSalesmen()
        Catch ex As Exception
            MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>يحمل المناديب من جدول Salesman.</summary>
    Private Sub LoadSalesmen()
        Dim loaded As New DataTable()
        ' العمولة الثابتة اختيارية حسب وجود العمود في السيرفر (تفعيل الـMigration
        ' في السيرفر يكفي لظهورها دون الحاجة لتحديث البرنامج).
        Dim hasFixed As Boolean
        Using cn As New SqlConnection(cs)
            cn.Open()
            ' COL_LENGTH returns NULL when the column is missing. In that case the select below
            ' returns a typed NULL instead, and FillGrid falls back to the percentage rate.
            Using cm As New SqlCommand("SELECT CASE WHEN COL_LENGTH('dbo.Salesman','FixedCommission') IS NULL THEN 0 ELSE 1 END", cn)
                hasFixed = (CInt(cm.ExecuteScalar()) = 1)
            End Using
            ' Code and Name come back trimmed and never NULL, and a NULL CommissionPer becomes 0.
            ' This lets FillGrid and Code_KeyDown convert these values without DBNull checks.
            Dim sql As String = "SELECT SM_ID, RTRIM(ISNULL(Salesman_ID,N'')) AS Code, RTRIM(ISNULL([Name],N'')) AS [Name], " &
                "CAST(ISNULL(CommissionPer,0) AS decimal(18,4)) AS CommissionPer, " &
                If(hasFixed, "FixedCommission", "CAST(NULL AS decimal(18,4)) AS FixedCommission") &
                " FROM dbo.Salesman ORDER BY [Name]"
            Using da As New SqlDataAdapter(sql, cn)
                da.Fill(loaded)
            End Using
        End Using
        ' The cache is replaced only after Fill succeeds, so a failed query leaves the previous
        ' list in place.
        _salesmen = loaded
        ' Binding the data source raises SelectedIndexChanged. Suspending stops Salesman_Selected
        ' from writing a code, and index -1 leaves no salesman chosen.
        _suspend = True
        Try
            cmbSalesman.DataSource = _salesmen
            cmbSalesman.DisplayMember = "Name"
            cmbSalesman.ValueMember = "SM_ID"
            cmbSalesman.SelectedIndex = -1
        Finally
            _suspend = False
        End Try
        ApplySelectionState()
    End Sub

#End Region

#Region "Selection"

    ''' <summary>
    ''' Sets the range from the first of the current month to today. For example, if today is the
    ''' 17th, the range is the 1st through the 17th. It also checks "all salesmen" and clears the
    ''' combo box and code box.
    ''' </summary>
    Private Sub ResetFilters()
        _suspend = True
        Try
            dtpFrom.Value = New Date(Today.Year, Today.Month, 1)
            dtpTo.Value = Today
            chkAll.Checked = True
            ' On the first call from Form_Load, the combo box has no data source yet.
            If cmbSalesman.DataSource IsNot Nothing Then cmbSalesman.SelectedIndex = -1
            cmbSalesman.Text = ""
            txtCode.Clear()
        Finally
            _suspend = False
        End Try
        ' Runs after _suspend is cleared, so the combo box ends up disabled because "all" is
        ' checked.
        ApplySelectionState()
        ClearResults("اختر المندوب أو فعل كل المناديب ثم اضغط بحث.")
    End Sub

    ''' <summary>
    ''' The combo box is enabled only when "all" is unchecked; the code box stays usable either way.
    ''' Checking "all" clears any chosen salesman, unless the change comes from code that already
    ''' holds _suspend, such as ResetFilters or Code_KeyDown.
    ''' </summary>
    Private Sub ApplySelectionState()
        cmbSalesman.Enabled = Not chkAll.Checked
        If chkAll.Checked AndAlso Not _suspend Then
            _suspend = True
            Try
                If cmbSalesman.DataSource IsNot Nothing Then cmbSalesman.SelectedIndex = -1
                cmbSalesman.Text = ""
                txtCode.Clear()
            Finally
                _suspend = False
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the chosen salesman's Code into the code box. Clearing the selection empties the
    ''' box.
    ''' </summary>
    Private Sub Salesman_Selected(sender As Object, e As EventArgs)
        If _suspend Then Return
        Dim drv = TryCast(cmbSalesman.SelectedItem, DataRowView)
        _suspend = True
        Try
            txtCode.Text = If(drv Is Nothing, "", Convert.ToString(drv("Code")))
        Finally
            _suspend = False
        End Try
    End Sub

    ''' <summary>
    ''' On Enter, finds the first cached salesman whose trimmed code matches, ignoring case. It then
    ''' unchecks "all", selects that salesman by SM_ID and loads the statement at once. The
    ''' selection happens under _suspend, so Salesman_Selected does not overwrite the code the user
    ''' typed.
    ''' </summary>
    Private Sub Code_KeyDown(sender As Object, e As KeyEventArgs)
        If e.KeyCode <> Keys.Enter Then Return
        e.Handled = True
        e.SuppressKeyPress = True
        ' Without a loaded list there is nothing to match, so Enter does nothing.
        If _salesmen Is Nothing Then Return
        Dim code As String = txtCode.Text.Trim()
        Dim row As DataRow = _salesmen.AsEnumerable().FirstOrDefault(Function(r) String.Equals(Convert.ToString(r("Code")).Trim(), code, StringComparison.OrdinalIgnoreCase))
        If row Is Nothing Then
            MessageBox.Show("الكود غير موجود. اكتب كودًا صحيحًا.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        _suspend = True
        Try
            chkAll.Checked = False
            cmbSalesman.Enabled = True
            cmbSalesman.SelectedValue = row("SM_ID")
        Finally
            _suspend = False
        End Try
        LoadStatement()
    End Sub

    ''' <summary>
    ''' Nothing means either "all salesmen" or no selection. LoadStatement tells the two apart by
    ''' checking chkAll.
    ''' </summary>
    Private Function SelectedSalesmanId() As Integer?
        If chkAll.Checked Then Return Nothing
        Dim drv = TryCast(cmbSalesman.SelectedItem, DataRowView)
        If drv Is Nothing Then Return Nothing
        Return CInt(drv("SM_ID"))
    End Function

    ''' <summary>
    ''' Returns the grid, the cards and the Excel button to their empty state and shows the given
    ''' message.
    ''' </summary>
    Private Sub ClearResults(status As String)
        grid.Rows.Clear()
        lblCount.Text = "0"
        lblSales.Text = "0.00"
        lblReturns.Text = "0.00"
        lblNet.Text = "0.00"
        lblCommission.Text = "0.00"
        lblStatus.Text = status
        btnExcel.Enabled = False
    End Sub

#End Region

#Region "Query"

    Private Sub LoadStatement()
        If dtpFrom.Value.Date > dtpTo.Value.Date Then
            MessageBox.Show("تاريخ البداية يجب أن يكون أقل من أو يساوي تاريخ النهاية.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        Dim smId As Integer? = SelectedSalesmanId()
        ' A specific salesman must be chosen unless "all" is checked; otherwise the query is not
        ' run.
        If Not chkAll.Checked AndAlso smId Is Nothing Then
            MessageBox.Show("الرجاء اختيار المندوب أولاً أو تفعيل «كل المناديب».", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            cmbSalesman.Focus()
            Return
        End If
        ' FillGrid reads salesman cards from _salesmen, so the list is loaded again here if the
        ' load on form open failed.
        If _salesmen Is Nothing Then
            Try
                LoadSalesmen()
            Catch ex As Exception
                MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End Try
        End If

        ' The first branch returns sales invoices (Kind 1); the second returns sales returns (Kind
        ' 2). A return takes its salesman and customer from its original invoice via SalesID.
        ' Amounts are the sums of line TotalAmount. EXISTS drops documents that have no lines.
        ' Invoices count only when their status is 1 or NULL. Result column names come from the
        ' first branch. Each branch also appends the SQL text returned by WarehouseLockHelper for
        ' its own store column.
        Dim sql As String =
            "SELECT h.SalesmanID AS SmId, h.InvoiceDate AS MoveDate, 1 AS Kind, RTRIM(ISNULL(h.InvoiceNo,'')) AS DocNo," & vbLf &
            " RTRIM(ISNULL(c.Name,N'')) AS Customer," & vbLf &
            " CAST(ISNULL((SELECT SUM(ISNULL(d.TotalAmount,0)) FROM dbo.Invoice_Product d WHERE d.InvoiceID = h.Inv_ID),0) AS decimal(18,2)) AS Amount" & vbLf &
            "FROM dbo.InvoiceInfo h" & vbLf &
            "LEFT JOIN dbo.Customer c ON c.ID = h.CustomerID" & vbLf &
            "WHERE h.SalesmanID > 0 AND (@sm IS NULL OR h.SalesmanID = @sm)" & vbLf &
            "  AND h.InvoiceDate >= @d1 AND h.InvoiceDate < @d2" & vbLf &
            "  AND ISNULL(h.InvoiceStatus,1) = 1 " & WarehouseLockHelper.GetHiddenWarehouseFilterSql(Me, "h.StoreID", Nothing) & vbLf &
            "  AND EXISTS(SELECT 1 FROM dbo.Invoice_Product d WHERE d.InvoiceID = h.Inv_ID)" & vbLf &
            "UNION ALL" & vbLf &
            "SELECT h.SalesmanID, sr.[Date], 2, RTRIM(CAST(ISNULL(sr.SRNo,'') AS nvarchar(50))), RTRIM(ISNULL(c.Name,N''))," & vbLf &
            " CAST(ISNULL((SELECT SUM(ISNULL(r.TotalAmount,0)) FROM dbo.SalesReturn_Join r WHERE r.SalesReturnID = sr.SR_ID),0) AS decimal(18,2))" & vbLf &
            "FROM dbo.SalesReturn sr" & vbLf &
            "JOIN dbo.InvoiceInfo h ON h.Inv_ID = sr.SalesID" & vbLf &
            "LEFT JOIN dbo.Customer c ON c.ID = h.CustomerID" & vbLf &
            "WHERE h.SalesmanID > 0 AND (@sm IS NULL OR h.SalesmanID = @sm)" & vbLf &
            "  AND sr.[Date] >= @d1 AND sr.[Date] < @d2 " & WarehouseLockHelper.GetHiddenWarehouseFilterSql(Me, "sr.StoreID", Nothing) & vbLf &
            "  AND EXISTS(SELECT 1 FROM dbo.SalesReturn_Join r WHERE r.SalesReturnID = sr.SR_ID)"

        Dim dt As New DataTable()
        Cursor = Cursors.WaitCursor
        Try
            Using cn As New SqlConnection(cs), cm As New SqlCommand(sql, cn)
                cm.CommandTimeout = 180
                ' DBNull makes "@sm IS NULL" true in both branches, so every salesman with
                ' SalesmanID > 0 is returned.
                cm.Parameters.Add("@sm", SqlDbType.Int).Value = If(smId.HasValue, CObj(smId.Value), DBNull.Value)
                cm.Parameters.Add("@d1", SqlDbType.DateTime).Value = dtpFrom.Value.Date
                ' The end bound is exclusive and one day past the chosen end, so times on the last
                ' day are included. For example, selecting the 1st to the 10th matches rows from
                ' the 1st at 00:00 up to, but not including, the 11th at 00:00.
                cm.Parameters.Add("@d2", SqlDbType.DateTime).Value = dtpTo.Value.Date.AddDays(1)
                Using da As New SqlDataAdapter(cm)
                    da.Fill(dt)
                End Using
            End Using
        Catch ex As Exception
            ' The cursor is restored on the error path here and on the success path below.
            Cursor = Cursors.Default
            ClearResults("حدث خطأ أثناء تحميل الكشف.")
            MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End Try
        Cursor = Cursors.Default

        If dt.Rows.Count = 0 Then
            ClearResults("لا توجد حركات مطابقة للفلاتر الحالية.")
            Return
        End If
        FillGrid(dt)
    End Sub

#End Region

#Region "Fill"

    ''' <summary>
    ''' The per-salesman lookup is built from the cached list. ToDictionary requires each SM_ID to
    ''' appear only once in that table.
    ''' </summary>
    Private Sub FillGrid(table As DataTable)
        ' بطاقة المندوب (لو محذوف من الكارت يظهر كاسم افتراضي لكن نحتفظ بالـID)
        Dim cards As Dictionary(Of Integer, DataRow) = _salesmen.AsEnumerable().ToDictionary(Function(r) CInt(r("SM_ID")))

        Dim bySalesman = table.AsEnumerable().GroupBy(Function(r) CInt(r("SmId")))
        ' Groups are ordered by salesman name and rows within each group by date. A salesman ID
        ' missing from the cache gets no card. It sorts first, under an empty name, and is shown
        ' with the deleted-salesman label, no code and a zero rate.
        Dim groups = bySalesman.Select(Function(g) New With {
            .Id = g.Key,
            .Card = If(cards.ContainsKey(g.Key), cards(g.Key), Nothing),
            .Rows = g.OrderBy(Function(r) CDate(r("MoveDate"))).ToList()
        }).OrderBy(Function(x) If(x.Card Is Nothing, "", Convert.ToString(x.Card("Name")))).ToList()

        grid.SuspendLayout()
        grid.Rows.Clear()

        Dim totSales As Decimal = 0D, totReturn As Decimal = 0D, totCom As Decimal = 0D
        Dim totInvoices As Integer = 0
        For Each g In groups
            Dim code As String = If(g.Card Is Nothing, "", Convert.ToString(g.Card("Code")))
            Dim name As String = If(g.Card Is Nothing, "مندوب محذوف", Convert.ToString(g.Card("Name")))
            Dim ratePer As Decimal = If(g.Card Is Nothing, 0D, CDec(g.Card("CommissionPer")))
            Dim fixedCom As Decimal? = If(g.Card IsNot Nothing AndAlso Not IsDBNull(g.Card("FixedCommission")),
                                          CType(CDec(g.Card("FixedCommission")), Decimal?), Nothing)
            ' The "0.##" format drops trailing zeros. A fixed value of 10 shows as the fixed text
            ' with "10", and a rate of 2.50 shows as "2.5 %".
            Dim rateText As String = If(fixedCom.HasValue, "ثابت " & fixedCom.Value.ToString("0.##") & " / فاتورة", ratePer.ToString("0.##") & " %")

            Dim gSales As Decimal = 0D, gReturn As Decimal = 0D, gCom As Decimal = 0D, gInv As Integer = 0
            For Each r As DataRow In g.Rows
                Dim isSale As Boolean = (CInt(r("Kind")) = 1)
                Dim amount As Decimal = CDec(r("Amount"))
                ' Returns carry a negative net. Under a percentage rate of 2.5, a 1,000 sale earns
                ' 25.00 and a 200 return earns -5.00, so the group total is 20.00. Each row is
                ' rounded to 2 decimals before summing. Under a fixed amount, each invoice earns
                ' that amount and returns earn 0.
                Dim net As Decimal = If(isSale, amount, -amount)
                ' ثابت: قيمتها لكل فاتورة ولا شيء للمرتجع — نسبة: نسبة × الصافي
                Dim com As Decimal = If(fixedCom.HasValue,
                                        If(isSale, fixedCom.Value, 0D),
                                        Math.Round(net * ratePer / 100D, 2))

                ' Rows.Add() returns the new row's index, which is used to fetch the row for
                ' filling.
                Dim row As DataGridViewRow = grid.Rows(grid.Rows.Add())
                row.Cells("colDate").Value = CDate(r("MoveDate")).ToString("yyyy/MM/dd hh:mm tt")
                row.Cells("colCode").Value = code
                row.Cells("colName").Value = name
                row.Cells("colType").Value = If(isSale, "فاتورة مبيعات", "مرتجع بيع")
                row.Cells("colNo").Value = Convert.ToString(r("DocNo"))
                row.Cells("colCustomer").Value = Convert.ToString(r("Customer"))
                ' The sales and return columns hold positive amounts; only the net column carries
                ' the sign.
                row.Cells("colSales").Value = If(isSale, amount, 0D)
                row.Cells("colReturn").Value = If(isSale, 0D, amount)
                row.Cells("colNet").Value = net
                row.Cells("colRate").Value = rateText
                row.Cells("colCommission").Value = com
                row.DefaultCellStyle.BackColor = If(isSale, Color.FromArgb(240, 248, 255), Color.FromArgb(255, 244, 235))
                If Not isSale Then row.DefaultCellStyle.ForeColor = Color.Firebrick

                ' Only invoices raise the invoice count; returns add to the return total only.
                If isSale Then
                    gSales += amount
                    gInv += 1
                Else
                    gReturn += amount
                End If
                gCom += com
            Next

            ' After each salesman's detail rows comes one bold total row with no date or customer.
            ' Its net (sales minus returns) equals the sum of that group's row nets.
            Dim total As DataGridViewRow = grid.Rows(grid.Rows.Add())
            total.Cells("colCode").Value = code
            total.Cells("colName").Value = name
            total.Cells("colType").Value = "إجمالي المندوب"
            total.Cells("colNo").Value = gInv.ToString() & " فاتورة"
            total.Cells("colSales").Value = gSales
            total.Cells("colReturn").Value = gReturn
            total.Cells("colNet").Value = gSales - gReturn
            total.Cells("colRate").Value = rateText
            total.Cells("colCommission").Value = gCom
            total.DefaultCellStyle.BackColor = Color.FromArgb(254, 249, 231)
            total.DefaultCellStyle.Font = New Font("Tahoma", 9.5F, FontStyle.Bold)

            totSales += gSales
            totReturn += gReturn
            totCom += gCom
            totInvoices += gInv
        Next

        ' The layout was suspended while rows were added and is resumed once the fill is complete.
        grid.ResumeLayout()

        ' The count card shows invoices only, while the status line below counts every movement,
        ' invoices and returns together.
        lblCount.Text = totInvoices.ToString("N0")
        lblSales.Text = totSales.ToString("N2")
        lblReturns.Text = totReturn.ToString("N2")
        lblNet.Text = (totSales - totReturn).ToString("N2")
        lblCommission.Text = totCom.ToString("N2")
        lblStatus.Text = "تم تحميل " & table.Rows.Count.ToString("N0") & " حركة لعدد " & groups.Count.ToString("N0") & " مندوب."
        ' Export is enabled only after a successful fill that produced rows.
        btnExcel.Enabled = True
    End Sub

#End Region

End Class
