' Builds and runs a tab on the query-runner form that lists products whose legacy Temp_Stock
' balance and StockMovement balance disagree, and lets the user apply a fix to one product or to
' all of them. The tab's controls are created lazily by EnsureLegacyReconciliationTabInitialized,
' which LoadLegacyReconciliationIssues calls before anything else. The loaded rows are cached in
' _legacyReconciliationTable and shown through its DefaultView, so search, sort and status text
' all come from ApplyLegacyReconciliationFilter. A fix goes through StockMovementHelper, and its
' result rows are written back into the cached rows and the log before the other stock views are
' reloaded. The second half holds helpers for the stock comparison grid: column layout, and Arabic
' text columns derived from code columns.
Imports System.Text
Imports System.Linq
Imports System.Windows.Forms
Imports System.Net.Mail
Imports AltoControls
Imports ClosedXML.Excel
Imports Newtonsoft.Json.Linq
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports System.Net.Http
Imports System.Security.Cryptography
Imports System.ServiceProcess
Imports System.Xml.XPath
Imports Renci.SshNet
Imports Renci.SshNet.Common
Imports fn = Sales_and_Inventory_System.CommonFunctions
Imports Codna.ErpTls

Partial Public Class frmSqlQueryRunner
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Builds the whole control tree once; the flag makes later calls return at once. The flag is
    ''' set only after tabMain receives the page, so an exception partway through leaves it False
    ''' and the next call builds everything again.
    ''' </summary>
    Private Sub EnsureLegacyReconciliationTabInitialized()
        If _legacyReconciliationTabInitialized Then Return

        tabLegacyReconciliation = New TabPage() With {
            .Name = "tabLegacyReconciliation",
            .Text = "تصحيح الداتا القديمة",
            .BackColor = Color.WhiteSmoke,
            .Padding = New Padding(3)
        }

        pnlLegacyReconciliationHeader = New Panel() With {
            .Dock = DockStyle.Top,
            .BackColor = Color.White,
            .Height = 92
        }

        lblLegacyReconciliationTitle = New Label() With {
            .Dock = DockStyle.Top,
            .Height = 50,
            .Font = New Font("Tahoma", 16, FontStyle.Bold),
            .ForeColor = Color.FromArgb(37, 84, 86),
            .Padding = New Padding(24, 12, 24, 0),
            .TextAlign = ContentAlignment.MiddleCenter,
            .Text = "تصحيح أرصدة الداتا القديمة"
        }

        lblLegacyReconciliationSubtitle = New Label() With {
            .Dock = DockStyle.Top,
            .Height = 30,
            .Font = New Font("Tahoma", 9, FontStyle.Regular),
            .ForeColor = Color.DimGray,
            .Padding = New Padding(24, 0, 24, 0),
            .TextAlign = ContentAlignment.MiddleCenter,
            .Text = "يعرض الأصناف التي يختلف فيها رصيد Temp_Stock عن StockMovement، ثم يضيف حركة افتتاحية عند الطلب فقط."
        }

        ' Docked siblings are laid out starting from the last one added. The title, added last,
        ' therefore takes the top edge and the subtitle sits directly below it.
        pnlLegacyReconciliationHeader.Controls.Add(lblLegacyReconciliationSubtitle)
        pnlLegacyReconciliationHeader.Controls.Add(lblLegacyReconciliationTitle)

        pnlLegacyReconciliationActionBar = New Panel() With {
            .Dock = DockStyle.Top,
            .Height = 92,
            .BackColor = Color.White,
            .Padding = New Padding(16, 12, 16, 12)
        }

        ' The buttons get a fixed width of 140 and no docking when created, so their dock edge is
        ' assigned here.
        btnFixAllLegacyReconciliation = CreateLegacyActionButton("تصحيح الكل", Color.FromArgb(34, 139, 34))
        btnFixSelectedLegacyReconciliation = CreateLegacyActionButton("تصحيح المحدد", Color.FromArgb(30, 120, 180))
        btnRefreshLegacyReconciliation = CreateLegacyActionButton("تحديث القائمة", Color.FromArgb(210, 144, 0))
        btnClearLegacyReconciliationSearch = CreateLegacyActionButton("مسح البحث", Color.FromArgb(120, 120, 120))
        btnFixAllLegacyReconciliation.Dock = DockStyle.Right
        btnFixSelectedLegacyReconciliation.Dock = DockStyle.Right
        btnRefreshLegacyReconciliation.Dock = DockStyle.Right
        btnClearLegacyReconciliationSearch.Dock = DockStyle.Left

        ' The action bar is 92 high with 12 of padding at top and bottom, leaving 68. The
        ' bottom-docked status label, added after this panel, is placed first and takes 28, so
        ' this Fill panel gets 40, which matches its Height.
        pnlLegacyReconciliationControls = New Panel() With {
            .Dock = DockStyle.Fill,
            .Height = 40
        }

        lblLegacyReconciliationSearch = New Label() With {
            .Dock = DockStyle.Left,
            .Width = 150,
            .Font = New Font("Tahoma", 9, FontStyle.Bold),
            .ForeColor = Color.FromArgb(45, 45, 45),
            .TextAlign = ContentAlignment.MiddleCenter,
            .Text = "بحث اسم / كود / باركود"
        }

        txtLegacyReconciliationSearch = New TextBox() With {
            .Dock = DockStyle.Left,
            .Width = 260,
            .Font = New Font("Tahoma", 9.5F, FontStyle.Regular)
        }

        lblLegacyReconciliationStatus = New Label() With {
            .Dock = DockStyle.Bottom,
            .Height = 28,
            .Font = New Font("Tahoma", 9.5F, FontStyle.Bold),
            .ForeColor = Color.FromArgb(45, 45, 45),
            .TextAlign = ContentAlignment.MiddleRight,
            .Text = "اضغط تحديث القائمة لتحميل الأصناف المتأثرة."
        }

        ' Docking runs from the last control added. Refresh is placed at the right edge first,
        ' then Fix Selected and Fix All to its left. On the left edge the Clear button is placed
        ' first, then the search box, then its label.
        pnlLegacyReconciliationControls.Controls.Add(lblLegacyReconciliationSearch)
        pnlLegacyReconciliationControls.Controls.Add(txtLegacyReconciliationSearch)
        pnlLegacyReconciliationControls.Controls.Add(btnClearLegacyReconciliationSearch)
        pnlLegacyReconciliationControls.Controls.Add(btnFixAllLegacyReconciliation)
        pnlLegacyReconciliationControls.Controls.Add(btnFixSelectedLegacyReconciliation)
        pnlLegacyReconciliationControls.Controls.Add(btnRefreshLegacyReconciliation)
        pnlLegacyReconciliationActionBar.Controls.Add(pnlLegacyReconciliationControls)
        pnlLegacyReconciliationActionBar.Controls.Add(lblLegacyReconciliationStatus)

        ' AutoGenerateColumns is False, so only the columns declared below appear, each bound by
        ' DataPropertyName. The loaded table must therefore supply ProductCode, Barcode,
        ' ProductName, TempQty, MovementQty, DifferenceQty, FirstMovementDateText, IssueStateText,
        ' SuggestedAction, ActionResult and ProductID. MultiSelect False keeps the selection to
        ' one row at most.
        dgwLegacyReconciliation = New DataGridView() With {
            .Name = "dgwLegacyReconciliation",
            .Dock = DockStyle.Fill,
            .AllowUserToAddRows = False,
            .AllowUserToDeleteRows = False,
            .AllowUserToResizeRows = False,
            .ReadOnly = True,
            .RowHeadersVisible = False,
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect,
            .MultiSelect = False,
            .AutoGenerateColumns = False,
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCells,
            .BackgroundColor = Color.White,
            .BorderStyle = BorderStyle.None
        }

        dgwLegacyReconciliation.Columns.Add(CreateLegacyTextColumn("colLegacyProductCode", "ProductCode", "كود الصنف", 95))
        dgwLegacyReconciliation.Columns.Add(CreateLegacyTextColumn("colLegacyBarcode", "Barcode", "الباركود", 130))
        dgwLegacyReconciliation.Columns.Add(CreateLegacyTextColumn("colLegacyProductName", "ProductName", "اسم الصنف", 240))
        ' "N2" affects only numeric cell values; a TempQty of 12.5 displays as 12.50.
        dgwLegacyReconciliation.Columns.Add(CreateLegacyTextColumn("colLegacyTempQty", "TempQty", "رصيد Temp_Stock", 110, "N2", DataGridViewContentAlignment.MiddleCenter))
        dgwLegacyReconciliation.Columns.Add(CreateLegacyTextColumn("colLegacyMovementQty", "MovementQty", "رصيد الحركات", 110, "N2", DataGridViewContentAlignment.MiddleCenter))
        dgwLegacyReconciliation.Columns.Add(CreateLegacyTextColumn("colLegacyDifferenceQty", "DifferenceQty", "الفرق", 90, "N2", DataGridViewContentAlignment.MiddleCenter))
        dgwLegacyReconciliation.Columns.Add(CreateLegacyTextColumn("colLegacyFirstMovementDateText", "FirstMovementDateText", "أول حركة", 125))
        dgwLegacyReconciliation.Columns.Add(CreateLegacyTextColumn("colLegacyIssueStateText", "IssueStateText", "الحالة", 120))
        dgwLegacyReconciliation.Columns.Add(CreateLegacyFillColumn("colLegacySuggestedAction", "SuggestedAction", "ما سيتم تنفيذه", 220))
        dgwLegacyReconciliation.Columns.Add(CreateLegacyFillColumn("colLegacyActionResult", "ActionResult", "ما تم", 260))
        ' This hidden column holds the key that GetSelectedLegacyReconciliationProductIds reads by
        ' the column name colLegacyProductID.
        dgwLegacyReconciliation.Columns.Add(New DataGridViewTextBoxColumn() With {
            .Name = "colLegacyProductID",
            .DataPropertyName = "ProductID",
            .Visible = False
        })

        ' Because the builder runs once, each handler is attached exactly once.
        AddHandler dgwLegacyReconciliation.DataBindingComplete, AddressOf dgwLegacyReconciliation_DataBindingComplete
        AddHandler btnRefreshLegacyReconciliation.Click, AddressOf btnRefreshLegacyReconciliation_Click
        AddHandler btnFixSelectedLegacyReconciliation.Click, AddressOf btnFixSelectedLegacyReconciliation_Click
        AddHandler btnFixAllLegacyReconciliation.Click, AddressOf btnFixAllLegacyReconciliation_Click
        AddHandler btnClearLegacyReconciliationSearch.Click, AddressOf btnClearLegacyReconciliationSearch_Click
        AddHandler txtLegacyReconciliationSearch.TextChanged, AddressOf txtLegacyReconciliationSearch_TextChanged

        pnlLegacyReconciliationGridHost = New Panel() With {
            .Dock = DockStyle.Fill,
            .Padding = New Padding(16, 0, 16, 10)
        }
        pnlLegacyReconciliationGridHost.Controls.Add(dgwLegacyReconciliation)

        txtLegacyReconciliationLog = New TextBox() With {
            .Dock = DockStyle.Fill,
            .Multiline = True,
            .ScrollBars = ScrollBars.Vertical,
            .ReadOnly = True,
            .Font = New Font("Tahoma", 9, FontStyle.Regular),
            .BackColor = Color.White
        }

        lblLegacyReconciliationLogTitle = New Label() With {
            .Dock = DockStyle.Top,
            .Height = 32,
            .Font = New Font("Tahoma", 10, FontStyle.Bold),
            .ForeColor = Color.FromArgb(37, 84, 86),
            .TextAlign = ContentAlignment.MiddleRight,
            .Text = "سجل ما تم"
        }

        pnlLegacyReconciliationLogHost = New Panel() With {
            .Dock = DockStyle.Bottom,
            .Height = 150,
            .Padding = New Padding(16, 0, 16, 16)
        }
        pnlLegacyReconciliationLogHost.Controls.Add(txtLegacyReconciliationLog)
        pnlLegacyReconciliationLogHost.Controls.Add(lblLegacyReconciliationLogTitle)

        ' The grid host is added first and so is docked last. The header takes the top, the action
        ' bar sits below it, the log host takes the bottom, and the grid fills what remains.
        tabLegacyReconciliation.Controls.Add(pnlLegacyReconciliationGridHost)
        tabLegacyReconciliation.Controls.Add(pnlLegacyReconciliationLogHost)
        tabLegacyReconciliation.Controls.Add(pnlLegacyReconciliationActionBar)
        tabLegacyReconciliation.Controls.Add(pnlLegacyReconciliationHeader)
        tabMain.Controls.Add(tabLegacyReconciliation)

        _legacyReconciliationTabInitialized = True
    End Sub

    ''' <summary>
    ''' Creates a flat, borderless button with white bold text on the given color; callers set its
    ''' Dock afterwards.
    ''' </summary>
    Private Function CreateLegacyActionButton(buttonText As String, backColor As Color) As Button
        Dim actionButton As New Button() With {
            .Width = 140,
            .Dock = DockStyle.None,
            .FlatStyle = FlatStyle.Flat,
            .Font = New Font("Tahoma", 9.5F, FontStyle.Bold),
            .ForeColor = Color.White,
            .BackColor = backColor,
            .Margin = New Padding(8, 0, 0, 0),
            .Text = buttonText
        }
        actionButton.FlatAppearance.BorderSize = 0
        Return actionButton
    End Function

    ''' <summary>
    ''' The format is applied only when one is given, so columns without a format keep the default
    ''' display. Alignment defaults to MiddleLeft.
    ''' </summary>
    Private Function CreateLegacyTextColumn(columnName As String, dataPropertyName As String, headerText As String, width As Integer, Optional format As String = "", Optional alignment As DataGridViewContentAlignment = DataGridViewContentAlignment.MiddleLeft) As DataGridViewTextBoxColumn
        Dim column As New DataGridViewTextBoxColumn() With {
            .Name = columnName,
            .DataPropertyName = dataPropertyName,
            .HeaderText = headerText,
            .Width = width
        }
        column.DefaultCellStyle.Alignment = alignment
        If format <> "" Then
            column.DefaultCellStyle.Format = format
        End If
        Return column
    End Function

    ''' <summary>
    ''' Fill columns share whatever width the fixed columns leave, never narrower than minimumWidth.
    ''' Wrapping, together with the grid's AllCells row sizing, lets rows grow taller to show long
    ''' action text.
    ''' </summary>
    Private Function CreateLegacyFillColumn(columnName As String, dataPropertyName As String, headerText As String, minimumWidth As Integer) As DataGridViewTextBoxColumn
        Dim column As New DataGridViewTextBoxColumn() With {
            .Name = columnName,
            .DataPropertyName = dataPropertyName,
            .HeaderText = headerText,
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill,
            .MinimumWidth = minimumWidth
        }
        column.DefaultCellStyle.WrapMode = DataGridViewTriState.True
        column.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        Return column
    End Function

    ''' <summary>
    ''' Each control is null-checked because this can run before the tab has been built. Dropping
    ''' the cached table also means fix requests are refused until the list is loaded again.
    ''' </summary>
    Private Sub ResetLegacyReconciliationView()
        _legacyReconciliationTable = Nothing
        If dgwLegacyReconciliation IsNot Nothing Then
            dgwLegacyReconciliation.DataSource = Nothing
        End If
        If lblLegacyReconciliationStatus IsNot Nothing Then
            lblLegacyReconciliationStatus.Text = "اضغط تحديث القائمة لتحميل الأصناف المتأثرة."
        End If
        If txtLegacyReconciliationLog IsNot Nothing Then
            txtLegacyReconciliationLog.Clear()
        End If
        If txtLegacyReconciliationSearch IsNot Nothing Then
            txtLegacyReconciliationSearch.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Ensures the ActionResult column exists, because the grid binds its result column to it and
    ''' ApplyLegacyReconciliationResults writes into it. A Nothing table is ignored.
    ''' </summary>
    Private Sub PrepareLegacyReconciliationTable(dt As DataTable)
        If dt Is Nothing Then Return

        If Not dt.Columns.Contains("ActionResult") Then
            dt.Columns.Add("ActionResult", GetType(String))
        End If
    End Sub

    ''' <summary>
    ''' Rebinds the grid to the cached table's view with the current search and sort, and rewrites
    ''' the status label. It runs after every load and after every fix.
    ''' </summary>
    Private Sub ApplyLegacyReconciliationFilter()
        If _legacyReconciliationTable Is Nothing Then
            If dgwLegacyReconciliation IsNot Nothing Then
                dgwLegacyReconciliation.DataSource = Nothing
            End If
            Return
        End If

        ' A missing search box is treated the same as an empty search.
        Dim rawSearchText As String = ""
        If txtLegacyReconciliationSearch IsNot Nothing Then
            rawSearchText = txtLegacyReconciliationSearch.Text.Trim()
        End If

        If rawSearchText = "" Then
            _legacyReconciliationTable.DefaultView.RowFilter = ""
        Else
            ' The escaping lets the text sit inside a RowFilter LIKE literal. A quote is doubled,
            ' and [, % and * are wrapped in brackets so they match literally instead of acting as
            ' wildcards. For example, typing 50% becomes 50[%], so the code filter is ProductCode
            ' LIKE '%50[%]%'.
            Dim escapedSearchText As String = rawSearchText.Replace("'", "''").Replace("[", "[[]").Replace("%", "[%]").Replace("*", "[*]")
            ' The match is a substring test on any of the three columns, so the table must contain
            ' all of them.
            _legacyReconciliationTable.DefaultView.RowFilter =
                "ProductCode LIKE '%" & escapedSearchText & "%' OR " &
                "ProductName LIKE '%" & escapedSearchText & "%' OR " &
                "Barcode LIKE '%" & escapedSearchText & "%'"
        End If

        ' The sort is reapplied on every call, so the rebound view keeps the same order.
        _legacyReconciliationTable.DefaultView.Sort = "ProductCode ASC, Barcode ASC, ProductName ASC"

        ' The grid is bound to the view rather than the table, so the RowFilter decides which rows
        ' show.
        dgwLegacyReconciliation.DataSource = _legacyReconciliationTable.DefaultView

        Dim visibleCount As Integer = _legacyReconciliationTable.DefaultView.Count

        ' The status has three cases: the table is empty, the table is unfiltered (total count
        ' only), or a search is active. For example, 40 loaded rows narrowed to 3 by the text "ab"
        ' shows total 40, shown 3, search ab.
        If _legacyReconciliationTable.Rows.Count = 0 Then
            lblLegacyReconciliationStatus.Text = "لا توجد حالياً أصناف تحتاج تصحيح الرصيد الافتتاحي من الداتا القديمة."
        ElseIf rawSearchText = "" Then
            lblLegacyReconciliationStatus.Text =
                "تم العثور على " & _legacyReconciliationTable.Rows.Count.ToString() &
                " صنف يحتاج مراجعة. اختر صنفًا واحدًا للتجربة أو نفّذ على الكل."
        Else
            lblLegacyReconciliationStatus.Text =
                "إجمالي الأصناف: " & _legacyReconciliationTable.Rows.Count.ToString() &
                " | المعروض الآن: " & visibleCount.ToString() &
                " | البحث: " & rawSearchText
        End If
    End Sub

    ''' <summary>
    ''' Builds the tab if needed, then replaces the cached table with a fresh list from
    ''' StockMovementHelper and rebinds the grid.
    ''' </summary>
    Private Sub LoadLegacyReconciliationIssues()
        EnsureLegacyReconciliationTabInitialized()

        Try
            Dim dt As DataTable = StockMovementHelper.GetLegacyTempStockOpeningBalanceReconciliationIssues(cs)
            PrepareLegacyReconciliationTable(dt)
            ' Only ProductCode is checked, but the sort string also names Barcode and ProductName,
            ' so those columns must be present whenever ProductCode is.
            If dt.Columns.Contains("ProductCode") Then
                dt.DefaultView.Sort = "ProductCode ASC, Barcode ASC, ProductName ASC"
                ' ToTable copies the rows in view order into a new table, so the order becomes
                ' fixed in the table itself. The ActionResult column added above is carried into
                ' the copy.
                dt = dt.DefaultView.ToTable()
            End If

            _legacyReconciliationTable = dt
            ApplyLegacyReconciliationFilter()
        Catch ex As Exception
            _legacyReconciliationTable = Nothing
            dgwLegacyReconciliation.DataSource = Nothing
            lblLegacyReconciliationStatus.Text = "تعذر تحميل قائمة التصحيح."
            MessageBox.Show(ex.Message, "تصحيح أرصدة الداتا القديمة", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Returns a one-element array holding the ProductID of the selected row, or of the current row
    ''' when nothing is selected. It returns Nothing when neither exists or the grid has not been
    ''' built.
    ''' </summary>
    Private Function GetSelectedLegacyReconciliationProductIds() As Integer()
        If dgwLegacyReconciliation Is Nothing Then Return Nothing

        If dgwLegacyReconciliation.SelectedRows.Count > 0 Then
            Return {Convert.ToInt32(dgwLegacyReconciliation.SelectedRows(0).Cells("colLegacyProductID").Value)}
        End If

        If dgwLegacyReconciliation.CurrentRow IsNot Nothing Then
            Return {Convert.ToInt32(dgwLegacyReconciliation.CurrentRow.Cells("colLegacyProductID").Value)}
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Refuses to run without a loaded, non-empty list. For the all case, selectedProductIds stays
    ''' Nothing and that Nothing is what the helper receives; the ids in the filtered view are not
    ''' passed.
    ''' </summary>
    Private Sub ApplyLegacyReconciliationFix(applyAll As Boolean)
        If _legacyReconciliationTable Is Nothing OrElse _legacyReconciliationTable.Rows.Count = 0 Then
            MessageBox.Show("لا توجد أصناف محملة للتصحيح حالياً.", "تصحيح أرصدة الداتا القديمة", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        Dim selectedProductIds As Integer() = Nothing
        Dim confirmationText As String

        If applyAll Then
            confirmationText = "تصحيح كل الأصناف الظاهرة"
        Else
            selectedProductIds = GetSelectedLegacyReconciliationProductIds()
            If selectedProductIds Is Nothing OrElse selectedProductIds.Length = 0 Then
                MessageBox.Show("اختر صنفًا واحدًا أولاً لتجربته.", "تصحيح أرصدة الداتا القديمة", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If

            confirmationText = "تصحيح الصنف المحدد"
        End If

        ' Button2 makes No the default, so pressing Enter on the dialog does not start the fix.
        Dim answer As DialogResult = MessageBox.Show(
            "سيتم إنشاء حركة افتتاحية فقط للأصناف التي يظهر بها فرق بين Temp_Stock و StockMovement." & vbCrLf &
            "لن يتم حذف أي حركة قديمة." & vbCrLf &
            "هل تريد الاستمرار؟",
            confirmationText,
            MessageBoxButtons.YesNo,
            MessageBoxIcon.Question,
            MessageBoxDefaultButton.Button2)

        If answer <> DialogResult.Yes Then Return

        ' There is no Try here, so an exception from the helper propagates to the click handler.
        ' In that case the grid, log and status are left unchanged.
        Dim resultTable As DataTable = StockMovementHelper.ApplyLegacyTempStockOpeningBalanceReconciliation(cs, selectedProductIds)
        ' A Nothing or empty result is reported to the user, and nothing is refreshed.
        If resultTable Is Nothing OrElse resultTable.Rows.Count = 0 Then
            lblLegacyReconciliationStatus.Text = "لم يتم العثور على أصناف جديدة لتطبيق التصحيح عليها."
            MessageBox.Show("لم يتم تنفيذ أي تعديل جديد.", "تصحيح أرصدة الداتا القديمة", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        ApplyLegacyReconciliationResults(resultTable)

        ' The count is the number of result rows the helper returned, not the number of rows in
        ' the grid.
        lblLegacyReconciliationStatus.Text = "تم تنفيذ العملية على " & resultTable.Rows.Count.ToString() & " صنف. راجع عمود (ما تم) أو سجل التنفيذ بالأسفل."
    End Sub

    ''' <summary>
    ''' Each result row must carry ProductID, ActionDetails, ProductCode and ProductName. The
    ''' If(..., "") guards cover Nothing, and DBNull.ToString() already returns an empty string, so
    ''' both end up as "".
    ''' </summary>
    Private Sub ApplyLegacyReconciliationResults(results As DataTable)
        If results Is Nothing Then Return

        Dim log As New StringBuilder()

        For Each resultRow As DataRow In results.Rows
            Dim productId As Integer = Convert.ToInt32(resultRow("ProductID"))
            Dim actionDetails As String = If(resultRow("ActionDetails"), "").ToString()
            Dim productCode As String = If(resultRow("ProductCode"), "").ToString().Trim()
            Dim productName As String = If(resultRow("ProductName"), "").ToString().Trim()

            If _legacyReconciliationTable IsNot Nothing Then
                ' Every cached row with that ProductID receives the action text and the processed
                ' state. The rows stay in the table, so they remain visible with their outcome in
                ' the grid.
                Dim sourceRows As DataRow() = _legacyReconciliationTable.Select("ProductID = " & productId.ToString())
                For Each sourceRow As DataRow In sourceRows
                    sourceRow("ActionResult") = actionDetails
                    sourceRow("IssueStateText") = "تمت المعالجة"
                Next
            End If

            ' Each log line is a 12-hour timestamp with AM/PM in brackets, the code, " - name"
            ' only when a name exists, then " : " and the details. For example, code A12 with no
            ' name gives "[timestamp] A12 : details".
            log.AppendLine("[" & DateTime.Now.ToString("yyyy/MM/dd hh:mm tt") & "] " & productCode & If(productName <> "", " - " & productName, "") & " : " & actionDetails)
        Next

        ' A line break is added only when the log already has text, so each run's block follows
        ' the previous one without a blank first line.
        If txtLegacyReconciliationLog IsNot Nothing AndAlso log.Length > 0 Then
            If txtLegacyReconciliationLog.TextLength > 0 Then
                txtLegacyReconciliationLog.AppendText(vbCrLf)
            End If
            txtLegacyReconciliationLog.AppendText(log.ToString())
        End If

        ' Refresh repaints the edited cells. Reapplying the filter then rebinds the grid and
        ' restores the search and sort.
        If dgwLegacyReconciliation IsNot Nothing Then
            dgwLegacyReconciliation.Refresh()
        End If

        ApplyLegacyReconciliationFilter()

        ' The form's other stock views are reloaded after a fix. The stock doctor view is reloaded
        ' only when _stockDoctorProductId is positive.
        LoadStockIssues()
        LoadStockComparison()

        If _stockDoctorProductId > 0 Then
            LoadStockDoctor()
        End If
    End Sub

    ''' <summary>
    ''' Sets display order, widths and wrapping by column name. It exits when the grid is missing or
    ''' has no columns yet. Each named column must exist, because the name indexer returns Nothing
    ''' for an unknown name and the next member access would then fail.
    ''' </summary>
    Private Sub ConfigureStockComparisonColumns()
        If dgwStockComparison Is Nothing OrElse dgwStockComparison.Columns.Count = 0 Then Exit Sub

        With dgwStockComparison
            .Columns("colComparisonProductCode").DisplayIndex = 0
            .Columns("colComparisonProductCode").Width = 95

            .Columns("colComparisonProductName").DisplayIndex = 1
            .Columns("colComparisonProductName").Width = 250
            .Columns("colComparisonProductName").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft

            .Columns("colComparisonBarcode").DisplayIndex = 2
            .Columns("colComparisonBarcode").Width = 130

            .Columns("colComparisonExpiryDateText").DisplayIndex = 3
            .Columns("colComparisonExpiryDateText").Width = 92

            .Columns("colComparisonTempQty").DisplayIndex = 4
            .Columns("colComparisonTempQty").Width = 85

            .Columns("colComparisonMovementQty").DisplayIndex = 5
            .Columns("colComparisonMovementQty").Width = 95

            .Columns("colComparisonDifferenceQty").DisplayIndex = 6
            .Columns("colComparisonDifferenceQty").Width = 85

            .Columns("colComparisonRootCause").DisplayIndex = 7
            .Columns("colComparisonRootCause").Width = 150
            .Columns("colComparisonRootCause").DefaultCellStyle.WrapMode = DataGridViewTriState.True

            .Columns("colComparisonDifferenceType").DisplayIndex = 8
            .Columns("colComparisonDifferenceType").Width = 120
            .Columns("colComparisonDifferenceType").DefaultCellStyle.WrapMode = DataGridViewTriState.True

            ' The safe-step column takes the leftover width, never less than 230, and wraps its
            ' text.
            .Columns("colComparisonSafeStep").DisplayIndex = 9
            .Columns("colComparisonSafeStep").AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            .Columns("colComparisonSafeStep").MinimumWidth = 230
            .Columns("colComparisonSafeStep").DefaultCellStyle.WrapMode = DataGridViewTriState.True
        End With
    End Sub

    ''' <summary>
    ''' Adds three display columns if they are missing and fills them from the code columns. The
    ''' table must not be Nothing and must contain DifferenceType, RootCauseCode, MovementQty and
    ''' DifferenceQty.
    ''' </summary>
    Private Sub PrepareStockComparisonTable(dt As DataTable)
        If Not dt.Columns.Contains("DifferenceTypeText") Then
            dt.Columns.Add("DifferenceTypeText", GetType(String))
        End If
        If Not dt.Columns.Contains("RootCauseText") Then
            dt.Columns.Add("RootCauseText", GetType(String))
        End If
        If Not dt.Columns.Contains("SafeStepText") Then
            dt.Columns.Add("SafeStepText", GetType(String))
        End If

        For Each dr As DataRow In dt.Rows
            Dim differenceType As String = If(dr("DifferenceType"), "").ToString()
            Dim rootCauseCode As String = If(dr("RootCauseCode"), "").ToString()
            ' Null quantities count as 0, which leads GetSafeStepArabicText past both of its
            ' negative checks.
            Dim movementQty As Decimal = If(dr.IsNull("MovementQty"), 0D, Convert.ToDecimal(dr("MovementQty")))
            Dim differenceQty As Decimal = If(dr.IsNull("DifferenceQty"), 0D, Convert.ToDecimal(dr("DifferenceQty")))

            dr("DifferenceTypeText") = GetDifferenceTypeArabicText(differenceType)
            dr("RootCauseText") = GetRootCauseArabicText(rootCauseCode)
            ' MovementQty is passed as currentQty and DifferenceQty as minRunningBalance. For
            ' example, MovementQty -3.5 yields the positive-adjustment text for 3.5; MovementQty
            ' 10 with DifferenceQty -2 yields the text about reviewing movement order.
            dr("SafeStepText") = GetSafeStepArabicText(differenceType, rootCauseCode, movementQty, differenceQty)
        Next
    End Sub

    ''' <summary>
    ''' Maps a difference code to its display text, using IssueTypeNegativeCurrent for
    ''' NegativeBalance. Empty or unknown codes get a generic "needs review" text.
    ''' </summary>
    Private Function GetDifferenceTypeArabicText(differenceType As String) As String
        Select Case differenceType
            Case "NegativeBalance"
                Return IssueTypeNegativeCurrent
            Case "NegativeStep"
                Return "هبط تحت الصفر أثناء التسلسل"
            Case "MissingExpiry"
                Return "بدون صلاحية"
            Case "MissingBarcode"
                Return "بدون باركود"
            Case "MissingReference"
                Return "بدون مرجع"
            Case Else
                Return "تنبيه يحتاج مراجعة"
        End Select
    End Function

    ''' <summary>
    ''' Maps a root-cause code to a short explanation; empty or unknown codes get a "no extra note"
    ''' text.
    ''' </summary>
    Private Function GetRootCauseArabicText(rootCauseCode As String) As String
        Select Case rootCauseCode
            Case "NegativeBalance"
                Return "الصافي الحالي أقل من صفر."
            Case "NegativeStep"
                Return "التسلسل التاريخي مرّ على رصيد سالب."
            Case "MissingReference"
                Return "هناك حركات بدون رقم مرجع."
            Case "MissingBarcode"
                Return "يوجد رصيد بحركة بدون باركود."
            Case "MissingExpiry"
                Return "يوجد رصيد بدون تاريخ صلاحية."
            Case Else
                Return "لا توجد ملاحظة إضافية."
        End Select
    End Function

    ''' <summary>
    ''' Checks in priority order: a negative currentQty first, then a negative minRunningBalance,
    ''' then rootCauseCode. The "0.####" format drops the sign and keeps up to four decimals with no
    ''' trailing zeros, so -2.50 shows as 2.5 and -1.23456 shows as 1.2346.
    ''' </summary>
    Private Function GetSafeStepArabicText(differenceType As String, rootCauseCode As String, currentQty As Decimal, minRunningBalance As Decimal) As String
        If currentQty < 0 Then
            Return "يمكن إضافة حركة تسوية موجبة بمقدار " & Math.Abs(currentQty).ToString("0.####") & " بعد مراجعة السبب."
        End If

        If minRunningBalance < 0 Then
            Return "راجع ترتيب الحركات التي أنزلت الرصيد تحت الصفر حتى لو عاد موجبًا بعد ذلك."
        End If

        Select Case rootCauseCode
            Case "MissingReference"
                Return "راجع الفاتورة أو المستند المرتبط، ثم أكمِل الترقيم المرجعي للحركات."
            Case "MissingBarcode"
                Return "راجع الباركود على الحركات أو الصنف حتى لا تتجزأ الأرصدة على صفوف غير مكتملة."
            Case "MissingExpiry"
                Return "راجع تاريخ الصلاحية على الحركات إذا كان الصنف يتطلب ذلك."
            Case Else
                Return "لا يلزم إصلاح تلقائي. راجع الحالة يدويًا إذا لزم."
        End Select
    End Function

End Class
