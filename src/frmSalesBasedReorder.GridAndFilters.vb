' Sets up the docked reorder screen's filter panel and result grid. The load handler runs once: it
' checks the warehouse schema, configures the grid, fills the warehouse and category combos, and
' then calls Reset to apply default filter values and empty the grid. Reset and LoadCategoryFilter
' both depend on the "all categories" entry being in the category combo. GetSelectedWarehouseId
' turns the warehouse selection into a nullable id, where any value that is not positive means no
' particular warehouse.
Imports System.Data.SqlClient

Imports System.Net.Http
Imports Newtonsoft.Json
Imports ClosedXML
Imports ClosedXML.Excel

Partial Public Class frmSalesBasedReorder
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    Private Sub frmSalesBasedReorder_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The flag is set only at the end, so a Load that stopped early at the schema check runs
        ' the full setup again the next time.
        If screenInitialized Then
            Exit Sub
        End If

        Me.Text = "أصناف حد الطلب حسب البيع"
        TabText = Me.Text

        ' If this check fails, setup stops here, leaving the grid unconfigured and the combos
        ' empty.
        If Not WarehouseHelper.EnsureWarehouseSchema(cs) Then
            Exit Sub
        End If

        ProductUnitHelper.EnsureProductUnitSchema()
        ConfigureGrid()
        HideAsOfDateFilter()
        WarehouseHelper.LoadWarehousesIntoFilterCombo(cmbWarehouse, cs, "")
        LoadCategoryFilter()
        ' Reset has to run after both combos are filled, because it selects warehouse 0 and the
        ' all-categories entry from their lists.
        Reset()
        InitAumetIntegration()

        screenInitialized = True
    End Sub

    Private Sub HideAsOfDateFilter()
        If dtpAsOf IsNot Nothing Then
            dtpAsOf.Visible = False
            dtpAsOf.TabStop = False
        End If

        If lblAsOf IsNot Nothing Then
            lblAsOf.Visible = False
        End If
    End Sub

    Private Sub ConfigureGrid()
        dgvReorder.AutoGenerateColumns = False
        dgvReorder.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        dgvReorder.MultiSelect = False

        For Each column As DataGridViewColumn In dgvReorder.Columns
            column.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            ' Only text-box columns get automatic sorting, so other column types keep their
            ' designer sort mode.
            If TypeOf column Is DataGridViewTextBoxColumn Then
                column.SortMode = DataGridViewColumnSortMode.Automatic
            End If
        Next

        For Each column As DataGridViewColumn In {colSellingPrice, colPurchasePrice, colProfit, colSalesQty, colAvgSalesRate, colIssueQty, colRequiredQty, colCurrentQty, colReorderPoint, colCoverDays}
            column.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        Next

        colSalesQty.HeaderText = "معدل البيع"
        colAvgSalesRate.HeaderText = "البيع اليومي"
        colCurrentQty.HeaderText = "رصيد الصنف"
        colRequiredQty.HeaderText = "الكمية المطلوبة"
        colInternationalBarcode.HeaderText = "الباركود الدولي"
        colUnitName.HeaderText = "الوحدة الكبرى"
        ' The column is hidden but stays in the centered-column list above, so it keeps that style
        ' if it is shown again.
        colIssueQty.Visible = False
        lblSearch.Text = "بحث اسم/كود/باركود"
    End Sub

    Public Sub Reset()
        nudSalesDays.Value = 30
        nudCoverageDays.Value = 15
        txtSupplier.Text = ""
        txtSearch.Text = ""
        chkRoundRequiredQty.Checked = True
        chkOnlyShortage.Checked = True
        chkOnlyEnough.Checked = False

        ' A data-bound combo is selected by value 0, which GetSelectedWarehouseId treats as no
        ' warehouse. An unbound combo falls back to its first item.
        If cmbWarehouse.DataSource IsNot Nothing Then
            cmbWarehouse.SelectedValue = 0
        ElseIf cmbWarehouse.Items.Count > 0 Then
            cmbWarehouse.SelectedIndex = 0
        End If

        If cmbCategoryFilter.Items.Contains(AllCategoriesText) Then
            cmbCategoryFilter.SelectedItem = AllCategoriesText
        ElseIf cmbCategoryFilter.Items.Count > 0 Then
            cmbCategoryFilter.SelectedIndex = 0
        End If

        ClearGrid()
    End Sub

    Private Sub ClearGrid()
        dgvReorder.Rows.Clear()
        lblCount.Text = "عدد الأصناف: 0"
    End Sub

    Private Sub LoadCategoryFilter()
        Try
            Using con As New SqlConnection(cs)
                con.Open()
                ' Names are trimmed in SQL, so names that are blank or only spaces are dropped and
                ' sorting uses the trimmed text.
                Using cmd As New SqlCommand("SELECT LTRIM(RTRIM(CategoryName)) FROM Category WHERE LTRIM(RTRIM(CategoryName))<>'' ORDER BY LTRIM(RTRIM(CategoryName))", con)
                    Using dr As SqlDataReader = cmd.ExecuteReader()
                        ' The items are cleared only after the query has run, so a connection or
                        ' query error leaves the previous list as it was.
                        cmbCategoryFilter.Items.Clear()
                        cmbCategoryFilter.Items.Add(AllCategoriesText)
                        While dr.Read()
                            cmbCategoryFilter.Items.Add(dr(0).ToString())
                        End While
                    End Using
                End Using
            End Using

            If cmbCategoryFilter.Items.Contains(AllCategoriesText) Then
                cmbCategoryFilter.SelectedItem = AllCategoriesText
            ElseIf cmbCategoryFilter.Items.Count > 0 Then
                cmbCategoryFilter.SelectedIndex = 0
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Function GetSelectedWarehouseId() As Integer?
        If cmbWarehouse Is Nothing Then
            Return Nothing
        End If

        Dim value As Object = cmbWarehouse.SelectedValue
        If value Is Nothing OrElse value Is DBNull.Value Then
            Return Nothing
        End If

        ' Val reads the leading number of the text and CInt rounds it. For example, "4" gives 4.
        ' Non-numeric text gives 0, and any value of 0 or less returns Nothing.
        Dim warehouseId As Integer = CInt(Val(value.ToString()))
        If warehouseId <= 0 Then
            Return Nothing
        End If

        Return warehouseId
    End Function

End Class
