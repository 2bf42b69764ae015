Imports System.Globalization

''' <summary>
''' The purchase invoice screen. Lines are entered in the chosen unit of each product; line totals
''' are net of the line discount and tax, and the invoice-level discount, tax, charges and
''' round-off apply on top of their sum (SubTotal).
''' </summary>
Partial Public Class frmPurchaseEntry
    Public Const PurchaseTypeCash As String = "كاش"
    Public Const PurchaseTypeCredit As String = "اجل"

    Private _updating As Boolean

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub NewInvoice()
        _updating = True
        Try
            dtpDate.Value = Date.Now
            cmbPurchaseType.SelectedItem = PurchaseTypeCash
            For Each box As TextBox In {txtInvoiceNo, txtSup_ID, txtSupplierID, txtSupplierName, txtAddress, txtContactNo, txtRemarks}
                box.Text = ""
            Next
            txtPreviousDue.Text = "0.00"
            DataGridView1.Rows.Clear()
        Finally
            _updating = False
        End Try
    End Sub

    Public Sub RefreshWarehouseSelectionFromDefaults()
    End Sub

    Public Sub ApplySelectedSupplier(supplierDbId As String, supplierCode As String, supplierName As String, address As String, contactNo As String)
        txtSup_ID.Text = If(supplierDbId, "").Trim()
        txtSupplierID.Text = If(supplierCode, "").Trim()
        txtSupplierName.Text = If(supplierName, "").Trim()
        txtAddress.Text = If(address, "").Trim()
        txtContactNo.Text = If(contactNo, "").Trim()
    End Sub

    Public Function GetDefaultPurchaseExpiryTextForLookup(productId As Integer) As String
        If productId <= 0 Then Return ""
        Return Date.Today.ToString("MM/yyyy", CultureInfo.InvariantCulture)
    End Function

    Public Sub AddProductRow(productId As String, productCode As String, productName As String, barcode As String,
                             costPrice As Double, sellingPrice As Decimal, discountPer As Decimal, vatPer As Decimal,
                             qty As Decimal, unitLevel As Integer, expiryText As String, bonusQty As Decimal, selectedPrice As Decimal)
        Dim index = DataGridView1.Rows.Add()
        Dim row = DataGridView1.Rows(index)
        row.Cells(Column1.Index).Value = productId
        row.Cells(Column2.Index).Value = productCode
        row.Cells(Column3.Index).Value = productName
        row.Cells(Column7.Index).Value = barcode
        row.Cells(Column8.Index).Value = expiryText
        row.Cells(Column4.Index).Value = qty
        row.Cells(PurchaseBonusQty.Index).Value = bonusQty
        row.Cells(Column5.Index).Value = costPrice
        row.Cells(PurchaseUnitPrice.Index).Value = selectedPrice
        row.Cells(PurchaseUnitLevel.Index).Value = unitLevel
    End Sub

    Public Sub ApplyPlatformPurchasePrice(productId As Integer, unitPrice As Decimal)
        For i As Integer = DataGridView1.Rows.Count - 1 To 0 Step -1
            If CInt(Val(DataGridView1.Rows(i).Cells(Column1.Index).Value)) = productId Then
                DataGridView1.Rows(i).Cells(Column5.Index).Value = unitPrice
                Exit Sub
            End If
        Next
    End Sub
End Class
