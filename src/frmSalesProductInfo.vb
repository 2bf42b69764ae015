' Shows a product's code, name, barcode and unit names, then totals its stock movements for one
' warehouse or for all of them over a chosen number of months. LoadProduct must be called first:
' it stores the product and warehouse, loads the unit info, sets loaded and runs
' ReloadConsumption. ReloadConsumption queries the movements and caches the base quantities in
' fields. RenderQuantities divides those cached values by the factor of the chosen unit, so
' changing the unit needs no new query.
Imports System.Data.SqlClient

''' <summary>
''' شاشة حوار تعرض معلومات عن الصنف المختار:
''' البيانات الأساسية ومتوسط الاستهلاك.
''' </summary>
Public Class frmSalesProductInfo

    Private selectedProductId As Integer
    Private selectedWarehouseId As Integer?
    Private units As ProductUnitHelper.ProductUnitInfo
    Private soldBase As Decimal
    Private returnedBase As Decimal
    Private stockBase As Decimal
    Private loaded As Boolean

    ''' <summary>يحمل بيانات الصنف والكميات للمخزن المختار.</summary>
    Public Sub LoadProduct(productId As Integer, warehouseId As Integer?, warehouseName As String)
        selectedProductId = productId
        selectedWarehouseId = warehouseId
        units = ProductUnitHelper.LoadProductUnitInfo(productId)

        Using cn As New SqlConnection(cs)
            cn.Open()
            ' البيانات الأساسية
            Using cmd As New SqlCommand("SELECT ProductCode, ProductName, Barcode FROM Product WHERE PID=@ID", cn)
                cmd.Parameters.AddWithValue("@ID", productId)
                Using dr = cmd.ExecuteReader()
                    If Not dr.Read() Then Throw New InvalidOperationException("الصنف غير موجود.")
                    lblProductName.Text = Convert.ToString(dr("ProductName"))
                    lblProductName.TextAlign = ContentAlignment.MiddleCenter
                    txtProductCode.Text = Convert.ToString(dr("ProductCode"))
                    txtBarcode.Text = Convert.ToString(dr("Barcode"))
                End Using
            End Using
        End Using
        ' A warehouse id of Nothing means every warehouse, matching the query's IS NULL test.
        txtWarehouse.Text = If(warehouseId.HasValue, warehouseName, "كل المخازن")
        txtUnits.Text = "كبرى: " & units.LargeUnitName & "   |   متوسطة: " & units.MediumUnitName & "   |   صغرى: " & units.SmallUnitName
        ' If this changes the index, the handler renders the cached totals early (zeros on a first
        ' load), which ReloadConsumption then overwrites.
        cmbUnit.SelectedIndex = 0
        ' Must be set before ReloadConsumption, which returns at once while loaded is False.
        loaded = True
        ReloadConsumption()
    End Sub

    ''' <summary>يحسب متوسط الاستهلاك خلال عدد الشهور المحدد.</summary>
    Private Sub ReloadConsumption()
        If Not loaded Then Return
        Dim months As Integer
        ' Invalid or out-of-range input keeps the previously shown figures and returns without
        ' querying.
        If Not Integer.TryParse(txtMonths.Text.Trim(), months) OrElse months < 1 OrElse months > 1200 Then
            MessageBox.Show("أدخل عدد شهور صحيحًا من 1 إلى 1200.", "مدة المبيعات", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            txtMonths.Focus()
            Return
        End If

        Dim toDate = DateTime.Now
        ' With months = 3, the window runs from three months before now up to now, both ends
        ' inclusive.
        Dim fromDate = toDate.AddMonths(-months)
        Using cn As New SqlConnection(cs)
            cn.Open()
            ' StockQty sums SignedQty over all dates, while SoldQty and ReturnQty count only type
            ' 1 and type 2 movements inside the window. The helper's SQL is appended as a further
            ' condition on WarehouseID.
            Using cmd As New SqlCommand("SELECT ISNULL(SUM(SignedQty),0) AS StockQty, ISNULL(SUM(CASE WHEN MovementType=@Sale AND MovementDate>=@From AND MovementDate<=@To THEN Qty ELSE 0 END),0) AS SoldQty, ISNULL(SUM(CASE WHEN MovementType=@Return AND MovementDate>=@From AND MovementDate<=@To THEN Qty ELSE 0 END),0) AS ReturnQty FROM StockMovement WHERE ProductID=@Product AND (@Warehouse IS NULL OR WarehouseID=@Warehouse)" & WarehouseLockHelper.GetLookupHiddenWarehouseFilterSql("WarehouseID"), cn)
                cmd.Parameters.AddWithValue("@Product", selectedProductId)
                ' The explicit Int type gives DBNull a SQL type, so "@Warehouse IS NULL" can match
                ' every warehouse.
                cmd.Parameters.Add("@Warehouse", SqlDbType.Int).Value = If(selectedWarehouseId.HasValue, selectedWarehouseId.Value, CObj(DBNull.Value))
                cmd.Parameters.AddWithValue("@Sale", 1)
                cmd.Parameters.AddWithValue("@Return", 2)
                cmd.Parameters.AddWithValue("@From", fromDate)
                cmd.Parameters.AddWithValue("@To", toDate)
                Using dr = cmd.ExecuteReader()
                    ' An aggregate without GROUP BY always yields one row, and ISNULL turns "no
                    ' movements" into zeros.
                    dr.Read()
                    stockBase = Convert.ToDecimal(dr("StockQty"))
                    soldBase = Convert.ToDecimal(dr("SoldQty"))
                    returnedBase = Convert.ToDecimal(dr("ReturnQty"))
                End Using
            End Using
        End Using
        lblPeriod.Text = "الفترة: " & fromDate.ToString("yyyy/MM/dd HH:mm") & "  —  " & toDate.ToString("yyyy/MM/dd HH:mm")
        RenderQuantities()
    End Sub

    ''' <summary>يعرض الكميات بالوحدة المختارة.</summary>
    Private Sub RenderQuantities()
        If units Is Nothing OrElse cmbUnit.SelectedIndex < 0 Then Return
        ' The zero-based combo position is passed as 1, 2 or 3 to pick the unit level.
        Dim factor = ProductUnitHelper.GetFactorToSmall(units, cmbUnit.SelectedIndex + 1)
        ' Guards the divisions below against zero or negative factors.
        If factor <= 0 Then Throw New InvalidOperationException("معامل تحويل الوحدة غير صالح.")

        ' For soldBase 25 and factor 12, the text shown is "2.0833"; an exact 24 shows "2".
        txtSold.Text = (soldBase / factor).ToString("0.####")
        txtReturned.Text = (returnedBase / factor).ToString("0.####")
        ' Net is sold minus returned in the same unit and can be negative.
        txtNet.Text = ((soldBase - returnedBase) / factor).ToString("0.####")
        txtStock.Text = (stockBase / factor).ToString("0.####")
    End Sub

    Private Sub cmbUnit_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbUnit.SelectedIndexChanged
        RenderQuantities()
    End Sub

    Private Sub btnRefresh_Click(sender As Object, e As EventArgs) Handles btnRefresh.Click
        Try
            ReloadConsumption()
        Catch ex As Exception
            ' Only failures during a refresh are caught here; exceptions thrown by LoadProduct
            ' reach its caller.
            txtSold.Clear()
            txtReturned.Clear()
            txtNet.Clear()
            txtStock.Clear()
            lblPeriod.Text = "تعذر تحميل بيانات الفترة"
            MessageBox.Show(ex.Message, "معلومات الصنف", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub lblCode_Click(sender As Object, e As EventArgs) Handles lblCode.Click

    End Sub

    Private Sub frmSalesProductInfo_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub
End Class
