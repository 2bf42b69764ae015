' Partial form class that declares the designer controls of a reorder grid and layers an Aumet
' integration on top of it, all built in one pass by InitAumetIntegration. That pass loads
' per-screen settings, then inserts nine read-only columns right after the required-quantity
' column. It adds a bar and a progress strip, re-docks the panels and switches columns to
' proportional fill sizing. It attaches a layout store and subscribes to shared static events and
' a 2-second timer. OnAumetFormClosed undoes those static subscriptions and disposes the timer, so
' the two methods must stay paired.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports Newtonsoft.Json.Linq

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmSalesBasedReorder
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    Private components As IContainer
    Friend WithEvents pnlHeader As Panel
    Friend WithEvents lblTitle As Label
    Friend WithEvents pnlFilters As Panel
    Friend WithEvents dtpAsOf As DateTimePicker
    Friend WithEvents lblAsOf As Label
    Friend WithEvents nudSalesDays As NumericUpDown
    Friend WithEvents lblSalesDays As Label
    Friend WithEvents nudCoverageDays As NumericUpDown
    Friend WithEvents lblCoverageDays As Label
    Friend WithEvents cmbWarehouse As ComboBox
    Friend WithEvents lblWarehouse As Label
    Friend WithEvents txtSupplier As TextBox
    Friend WithEvents lblSupplier As Label
    Friend WithEvents cmbCategoryFilter As ComboBox
    Friend WithEvents lblCategoryFilter As Label
    Friend WithEvents txtSearch As TextBox
    Friend WithEvents lblSearch As Label
    Friend WithEvents btnSearch As Button
    Friend WithEvents btnReset As Button
    Friend WithEvents chkOnlyShortage As CheckBox
    Friend WithEvents chkOnlyEnough As CheckBox
    Friend WithEvents chkRoundRequiredQty As CheckBox
    Friend WithEvents dgvReorder As DataGridView
    Friend WithEvents pnlFooter As Panel
    Friend WithEvents btnOnlineOrder As Button
    Friend WithEvents btnAddToShortage As Button
    Friend WithEvents btnUpdateReorder As Button
    Friend WithEvents btnPrint As Button
    Friend WithEvents btnClose As Button
    Friend WithEvents lblCount As Label
    Friend WithEvents colSelect As DataGridViewCheckBoxColumn
    Friend WithEvents colProductCode As DataGridViewTextBoxColumn
    Friend WithEvents colInternationalBarcode As DataGridViewTextBoxColumn
    Friend WithEvents colProductName As DataGridViewTextBoxColumn
    Friend WithEvents colSellingPrice As DataGridViewTextBoxColumn
    Friend WithEvents colPurchasePrice As DataGridViewTextBoxColumn
    Friend WithEvents colProfit As DataGridViewTextBoxColumn
    Friend WithEvents colSalesQty As DataGridViewTextBoxColumn
    Friend WithEvents colAvgSalesRate As DataGridViewTextBoxColumn
    Friend WithEvents colIssueQty As DataGridViewTextBoxColumn
    Friend WithEvents colRequiredQty As DataGridViewTextBoxColumn
    Friend WithEvents colCurrentQty As DataGridViewTextBoxColumn
    Friend WithEvents colReorderPoint As DataGridViewTextBoxColumn
    Friend WithEvents colCoverDays As DataGridViewTextBoxColumn
    Friend WithEvents colUnitName As DataGridViewTextBoxColumn
    Friend WithEvents colCompanyName As DataGridViewTextBoxColumn
    Friend WithEvents colSupplierName As DataGridViewTextBoxColumn
    Friend WithEvents colProductID As DataGridViewTextBoxColumn
    Friend WithEvents btnExsl As Button
    Friend WithEvents Button1 As Button
    Friend WithEvents grpOnlineOrderQtyRounding As GroupBox
    Friend WithEvents rdoOnlineOrderRoundDown As RadioButton
    Friend WithEvents rdoOnlineOrderRoundUp As RadioButton
    Friend WithEvents Button2 As Button
    Friend WithEvents Button3 As Button

    Private Const AllCategoriesText As String = "الكل"
    Private screenInitialized As Boolean = False

    Public Sub New()
        InitializeComponent()
    End Sub

#Region "Screen setup"
    Private Const TrackingDays As Integer = 45

#Region "Codna aumet"
    ''' <summary>
    ''' Guards InitAumetIntegration so the columns, bar and event subscriptions are created once per
    ''' form instance.
    ''' </summary>
    Private aumetInitialized As Boolean = False
    Private aumetBar As FlowLayoutPanel
    Private chkColorOrdered As CheckBox
    Private chkMinQty As CheckBox
    Private nudMinQty As NumericUpDown
    Private screenSettings As LocalScreenSettings
    Private aumetTimerTicks As Integer

    Private ReadOnly editedRequiredQty As New Dictionary(Of Integer, Decimal)
    Private lblAumetStatus As Label
    Private lblAumetSummary As Label
    Private btnAumetSend As Button
    Private btnAumetConfirm As Button
    Private btnAumetHistory As Button
    Private btnAumetOpenWeb As Button
    Private aumetProgressPanel As Panel
    Private aumetProgressBar As ProgressBar
    Private lblAumetProgress As Label
    Private btnAumetStop As Button
    Private btnAumetProgressClose As Button
    Private aumetReadiness As String = ""
    Private aumetStatusTimer As System.Windows.Forms.Timer
    Private aumetLastResults As JObject
    Private aumetLayout As GridLayoutStore
    ''' <summary>
    ''' Keys are compared with OrdinalIgnoreCase, so keys that differ only in letter case share one
    ''' entry.
    ''' </summary>
    Private ReadOnly aumetCartStatus As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Private aumetTracking As New Dictionary(Of Integer, FenvizoTrackedLine)
    Private colAumetMatch As DataGridViewTextBoxColumn
    Private colAumetSupplier As DataGridViewTextBoxColumn
    Private colAumetDiscount As DataGridViewTextBoxColumn
    Private colAumetPrice As DataGridViewTextBoxColumn
    Private colAumetTotal As DataGridViewTextBoxColumn
    Private colAumetMinOrder As DataGridViewTextBoxColumn
    Private colAumetVsCost As DataGridViewTextBoxColumn
    Private colAumetCart As DataGridViewTextBoxColumn
    Private colAumetLastOrder As DataGridViewTextBoxColumn

    ''' <summary>
    ''' Order matters here: ApplyResponsiveLayout docks aumetBar and aumetProgressPanel, and
    ''' ApplyCompactColumns touches colAumetSupplier and colAumetLastOrder. Each of those objects is
    ''' Nothing until its Add method has run.
    ''' </summary>
    Private Sub InitAumetIntegration()
        If aumetInitialized Then
            Exit Sub
        End If
        ' The flag is set before any work, so a second call returns even if a later step threw
        ' partway.
        aumetInitialized = True
        screenSettings = LocalScreenSettings.Load("frmSalesBasedReorder")

        AddAumetColumns()
        AddAumetBar()
        AddAumetProgressStrip()
        ApplyResponsiveLayout()
        ApplyCompactColumns()

        ' Attached after the added columns exist and are sized, so the store sees the full column
        ' set.
        aumetLayout = GridLayoutStore.Attach(dgvReorder, "frmSalesBasedReorder.dgvReorder",
                                             {"colProductID", "colSelect"})

        EnableRequiredQtyEditing()

        ' These are static events that hold a reference to this form until removed.
        ' OnAumetFormClosed must remove exactly this set.
        AddHandler FenvizoAumetBridge.ResultsReceived, AddressOf OnAumetResults
        AddHandler FenvizoAumetBridge.CartStatusReceived, AddressOf OnAumetCartStatus
        AddHandler FenvizoAumetOrders.OrderRecorded, AddressOf OnAumetOrderRecorded
        AddHandler AumetNativeRunner.ProgressChanged, AddressOf OnAumetProgress
        AddHandler AumetWebSession.Changed, AddressOf OnAumetSessionChanged
        ' These two are instance events, so they go away with the form and are not removed in
        ' OnAumetFormClosed.
        AddHandler dgvReorder.CellDoubleClick, AddressOf OnAumetCellDoubleClick
        AddHandler Me.FormClosed, AddressOf OnAumetFormClosed

        ' Seeds the form with results that arrived before it was opened.
        aumetLastResults = FenvizoAumetBridge.LastResults
        ' Replays the last progress of a run already under way, so the strip reflects it without
        ' waiting for the next ProgressChanged.
        If AumetNativeRunner.IsRunning Then
            OnAumetProgress(AumetNativeRunner.LastProgress)
        End If
        ' Ticks every 2000 ms on the UI thread.
        aumetStatusTimer = New System.Windows.Forms.Timer() With {.Interval = 2000}
        AddHandler aumetStatusTimer.Tick, AddressOf OnAumetTimerTick
        aumetStatusTimer.Start()

        UpdateAumetStatus()
        ApplyAumetTracking()
    End Sub

    ''' <summary>
    ''' Removes the static subscriptions added in InitAumetIntegration; without this, the closed
    ''' form would keep receiving events.
    ''' </summary>
    Private Sub OnAumetFormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs)
        RemoveHandler FenvizoAumetBridge.ResultsReceived, AddressOf OnAumetResults
        RemoveHandler FenvizoAumetBridge.CartStatusReceived, AddressOf OnAumetCartStatus
        RemoveHandler FenvizoAumetOrders.OrderRecorded, AddressOf OnAumetOrderRecorded
        RemoveHandler AumetNativeRunner.ProgressChanged, AddressOf OnAumetProgress
        RemoveHandler AumetWebSession.Changed, AddressOf OnAumetSessionChanged
        ' The timer is created after this handler is attached, so it can still be Nothing if
        ' initialization failed between the two steps.
        If aumetStatusTimer IsNot Nothing Then
            aumetStatusTimer.Stop()
            aumetStatusTimer.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' WinForms docks controls from the back of the z-order to the front. Each BringToFront call
    ''' moves a control ahead of the earlier ones, so the final front-to-back order is grid, footer,
    ''' progress strip, bar, filters, header. Docking then places the header at the very top, stacks
    ''' filters and bar beneath it, puts the footer at the bottom and gives the grid whatever space
    ''' is left.
    ''' </summary>
    Private Sub ApplyResponsiveLayout()
        Me.SuspendLayout()
        Me.Padding = New Padding(6, 4, 6, 4)

        pnlHeader.Dock = DockStyle.Top
        pnlFilters.Dock = DockStyle.Top
        aumetBar.Dock = DockStyle.Top
        pnlFooter.Dock = DockStyle.Bottom
        dgvReorder.Dock = DockStyle.Fill

        pnlHeader.BringToFront()
        pnlFilters.BringToFront()
        aumetBar.BringToFront()
        aumetProgressPanel.BringToFront()
        pnlFooter.BringToFront()
        dgvReorder.BringToFront()

        Me.ResumeLayout(True)
    End Sub

    Private Sub ApplyCompactColumns()
        ' Long headers wrap onto a second line inside the fixed 34-pixel header height.
        dgvReorder.ColumnHeadersDefaultCellStyle.WrapMode = DataGridViewTriState.True
        dgvReorder.ColumnHeadersHeight = 34
        dgvReorder.AllowUserToOrderColumns = True
        dgvReorder.AllowUserToResizeColumns = True
        dgvReorder.ScrollBars = ScrollBars.Both

        ' Falls back to the grid's own font when no row font is set. The row height is the font
        ' height rounded up plus 8, so a 15.3-pixel font gives 16 + 8 = 24.
        Dim cellFont As Font = If(dgvReorder.RowsDefaultCellStyle.Font, dgvReorder.Font)
        Dim rowHeight As Integer = CInt(Math.Ceiling(cellFont.GetHeight())) + 8
        dgvReorder.RowTemplate.Height = rowHeight
        ' RowTemplate only affects rows added later, so existing rows are resized here as well.
        For Each gridRow As DataGridViewRow In dgvReorder.Rows
            gridRow.Height = rowHeight
        Next

        ' Every column except colSelect switches to Fill, and its current width, with a floor of
        ' 50, becomes its FillWeight. The designed proportions survive: a 150-wide column gets
        ' three times the share of a 50-wide one, and a 30-wide column is treated as 50.
        For Each col As DataGridViewColumn In dgvReorder.Columns
            If col Is colSelect Then
                col.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                col.Width = 30
                col.MinimumWidth = 26
            Else
                Dim w As Integer = Math.Max(col.Width, 50)
                col.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                col.MinimumWidth = 46
                col.FillWeight = w
            End If
        Next
        ' Overrides the width-derived weight so the product name takes the largest share of the
        ' fill space.
        colProductName.MinimumWidth = 220
        colProductName.FillWeight = 330
        colProductName.DefaultCellStyle.WrapMode = DataGridViewTriState.False
        colAumetSupplier.MinimumWidth = 90
        colAumetLastOrder.MinimumWidth = 110
    End Sub

    ''' <summary>
    ''' Builds a read-only, auto-sorting column centred on both header and cells. The header
    ''' BackColor only shows when the grid's EnableHeadersVisualStyles is False.
    ''' </summary>
    Private Function NewAumetColumn(name As String, header As String, width As Integer) As DataGridViewTextBoxColumn
        Dim col As New DataGridViewTextBoxColumn() With {
            .Name = name,
            .HeaderText = header,
            .ReadOnly = True,
            .Width = width,
            .SortMode = DataGridViewColumnSortMode.Automatic
        }
        col.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
        col.HeaderCell.Style.BackColor = Color.FromArgb(31, 95, 173)
        col.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        Return col
    End Function

    ''' <summary>
    ''' The order of this array decides both the add order and the display order set in
    ''' AddAumetColumns.
    ''' </summary>
    Private Function AumetColumns() As DataGridViewTextBoxColumn()
        Return {colAumetMatch, colAumetSupplier, colAumetDiscount, colAumetPrice,
                colAumetTotal, colAumetMinOrder, colAumetVsCost, colAumetCart, colAumetLastOrder}
    End Function

    Private Sub AddAumetColumns()
        colAumetMatch = NewAumetColumn("colAumetMatch", "أوميت", 90)
        colAumetSupplier = NewAumetColumn("colAumetSupplier", "أفضل مورد", 150)
        colAumetDiscount = NewAumetColumn("colAumetDiscount", "خصم المورد %", 65)
        colAumetPrice = NewAumetColumn("colAumetPrice", "سعر المورد", 70)
        colAumetTotal = NewAumetColumn("colAumetTotal", "الإجمالي", 75)
        colAumetMinOrder = NewAumetColumn("colAumetMinOrder", "الحد الأدنى للمورد", 75)
        colAumetVsCost = NewAumetColumn("colAumetVsCost", "فرق عن الشراء", 70)
        colAumetCart = NewAumetColumn("colAumetCart", "الكارت", 85)
        colAumetLastOrder = NewAumetColumn("colAumetLastOrder", "آخر طلب أوميت", 150)
        colAumetSupplier.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        colAumetLastOrder.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

        ' The supplier and last-order columns were right-aligned above, overriding the centred
        ' default set in NewAumetColumn.
        Dim cols = AumetColumns()
        dgvReorder.Columns.AddRange(cols)
        ' The new columns are placed immediately after the required-quantity column. If it sits at
        ' DisplayIndex 10, they take 11 through 19, and the later designer columns shift right.
        Dim reqPos As Integer = colRequiredQty.DisplayIndex
        For i As Integer = 0 To cols.Length - 1
            cols(i).DisplayIndex = reqPos + 1 + i
        Next
    End Sub

#End Region
#End Region
End Class
