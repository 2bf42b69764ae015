' Records one audit row per sales-invoice line action and shows those rows in a filterable report.
' WriteSalesItemAudit first makes sure dbo.SalesItemAuditLog exists, remembering each connection
' string in _auditSchemaReady so later writes with the same string skip that check. It then
' inserts the line with a base quantity and a stock balance summed from dbo.StockMovement within
' the same statement. frmSalesItemAuditReport reads the table back by date range and optional
' product, employee and action filters, binds it to a grid and counts rows per action for its
' summary label. GetBalanceAtAction computes the same balance as the insert, but as a separate
' query.
Imports System.Data.SqlClient

Public Module SalesItemAuditHelper
    ''' <summary>
    ''' Connection strings whose audit table is already known to exist, compared ordinally, so two
    ''' strings that differ only in case or keyword order are cached separately. Every access is
    ''' wrapped in SyncLock because the module is shared across callers.
    ''' </summary>
    Private ReadOnly _auditSchemaReady As New HashSet(Of String)(StringComparer.Ordinal)

    ''' <summary>
    ''' Idempotent: the OBJECT_ID guard creates the table and its three indexes only when the table
    ''' is missing. An existing table is left untouched, so columns added here later would not reach
    ''' databases that already have it.
    ''' </summary>
    Public Sub EnsureSalesItemAuditSchema(ByVal connectionString As String)
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Dim sql As String =
"IF OBJECT_ID(N'dbo.SalesItemAuditLog', N'U') IS NULL
BEGIN
 CREATE TABLE dbo.SalesItemAuditLog
 (
  AuditID BIGINT IDENTITY(1,1) NOT NULL PRIMARY KEY,
  ActionName NVARCHAR(20) NOT NULL,
  InvoiceID INT NULL,
  InvoiceNo NVARCHAR(100) NULL,
  CustomerCode NVARCHAR(100) NULL,
  CustomerName NVARCHAR(250) NULL,
  WarehouseID INT NULL,
  WarehouseName NVARCHAR(150) NULL,
  ProductID INT NOT NULL,
  ProductCode NVARCHAR(100) NULL,
  ProductName NVARCHAR(250) NULL,
  Barcode NVARCHAR(100) NULL,
  UnitName NVARCHAR(100) NULL,
  UnitFactor DECIMAL(18,4) NOT NULL CONSTRAINT DF_SalesItemAuditLog_UnitFactor DEFAULT(1),
  Qty DECIMAL(18,4) NOT NULL CONSTRAINT DF_SalesItemAuditLog_Qty DEFAULT(0),
  BaseQty DECIMAL(18,4) NOT NULL CONSTRAINT DF_SalesItemAuditLog_BaseQty DEFAULT(0),
  Price DECIMAL(18,4) NOT NULL CONSTRAINT DF_SalesItemAuditLog_Price DEFAULT(0),
  DiscountPercent DECIMAL(18,4) NOT NULL CONSTRAINT DF_SalesItemAuditLog_DiscountPercent DEFAULT(0),
  DiscountAmount DECIMAL(18,4) NOT NULL CONSTRAINT DF_SalesItemAuditLog_DiscountAmount DEFAULT(0),
  LineTotal DECIMAL(18,4) NOT NULL CONSTRAINT DF_SalesItemAuditLog_LineTotal DEFAULT(0),
  BalanceAtAction DECIMAL(18,4) NOT NULL CONSTRAINT DF_SalesItemAuditLog_BalanceAtAction DEFAULT(0),
  ExpiryDate NVARCHAR(30) NULL,
  OldValues NVARCHAR(1000) NULL,
  NewValues NVARCHAR(1000) NULL,
  UserID NVARCHAR(100) NULL,
  EmployeeName NVARCHAR(200) NULL,
  MachineName NVARCHAR(150) NULL,
  ActionDate DATETIME NOT NULL CONSTRAINT DF_SalesItemAuditLog_ActionDate DEFAULT(GETDATE())
 );
 CREATE INDEX IX_SalesItemAuditLog_ProductDate ON dbo.SalesItemAuditLog(ProductID, ActionDate DESC);
 CREATE INDEX IX_SalesItemAuditLog_UserDate ON dbo.SalesItemAuditLog(UserID, ActionDate DESC);
 CREATE INDEX IX_SalesItemAuditLog_Invoice ON dbo.SalesItemAuditLog(InvoiceNo, ActionDate);
END"
            Using cmd As New SqlCommand(sql, cn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Returns the summed SignedQty for the product, either in one warehouse or, when warehouseId
    ''' is Nothing, across all warehouses. For example, movements of +10 and -3 give 7.
    ''' </summary>
    Public Function GetBalanceAtAction(ByVal connectionString As String, ByVal productId As Integer,
                                       ByVal warehouseId As Integer?) As Decimal
        ' Non-positive product ids never reach the database.
        If productId <= 0 Then Return 0
        Try
            Using cn As New SqlConnection(connectionString)
                cn.Open()
                Dim sql As String =
"SELECT ISNULL(SUM(SignedQty),0) FROM dbo.StockMovement WHERE ProductID=@ProductID AND (@WarehouseID IS NULL OR WarehouseID=@WarehouseID)"
                Using cmd As New SqlCommand(sql, cn)
                    cmd.Parameters.AddWithValue("@ProductID", productId)
                    ' A null warehouse is sent as DBNull, which makes the "@WarehouseID IS NULL"
                    ' branch true so no warehouse filter applies.
                    cmd.Parameters.Add("@WarehouseID", SqlDbType.Int).Value =
                        If(warehouseId.HasValue, CType(warehouseId.Value, Object), DBNull.Value)
                    Return Convert.ToDecimal(cmd.ExecuteScalar())
                End Using
            End Using
        Catch
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Inserts one audit row; nothing is written when productId is not positive, because ProductID
    ''' is NOT NULL in the table. Every exception inside is caught and discarded, so an audit
    ''' failure does not propagate to the code saving the invoice.
    ''' </summary>
    Public Sub WriteSalesItemAudit(ByVal connectionString As String, ByVal actionName As String,
                                   ByVal invoiceId As Integer, ByVal invoiceNo As String,
                                   ByVal customerCode As String, ByVal customerName As String,
                                   ByVal warehouseId As Integer?, ByVal warehouseName As String,
                                   ByVal productId As Integer, ByVal productCode As String,
                                   ByVal productName As String, ByVal barcode As String,
                                   ByVal unitName As String, ByVal unitFactor As Decimal,
                                   ByVal qty As Decimal, ByVal price As Decimal,
                                   ByVal discountPercent As Decimal, ByVal discountAmount As Decimal,
                                   ByVal lineTotal As Decimal, ByVal expiryDate As String,
                                   ByVal oldValues As String, ByVal newValues As String,
                                   ByVal userId As String, ByVal employeeName As String)
        If productId <= 0 Then Return

        Try
            Dim shouldEnsureSchema As Boolean
            SyncLock _auditSchemaReady
                ' Only the lookup is done under the lock; the schema call below runs outside it.
                shouldEnsureSchema = Not _auditSchemaReady.Contains(connectionString)
            End SyncLock
            If shouldEnsureSchema Then
                EnsureSalesItemAuditSchema(connectionString)
                SyncLock _auditSchemaReady
                    ' Added only after EnsureSalesItemAuditSchema returns, so if it throws, the
                    ' string stays uncached and the next write tries again.
                    _auditSchemaReady.Add(connectionString)
                End SyncLock
            End If

            ' A zero or negative unit factor is treated as 1. For example, unitFactor 0 with qty 5
            ' gives BaseQty 5, while unitFactor 12 with qty 3 gives BaseQty 36.
            Dim factor As Decimal = If(unitFactor > 0D, unitFactor, 1D)
            Using cn As New SqlConnection(connectionString)
                cn.Open()
                ' BalanceAtAction is filled by a subquery inside the INSERT itself, using the same
                ' sum and warehouse rule as GetBalanceAtAction, so the stored balance is read at
                ' insert time without a second round trip.
                Dim sql As String =
"INSERT INTO dbo.SalesItemAuditLog
(ActionName,InvoiceID,InvoiceNo,CustomerCode,CustomerName,WarehouseID,WarehouseName,ProductID,ProductCode,ProductName,Barcode,UnitName,UnitFactor,Qty,BaseQty,Price,DiscountPercent,DiscountAmount,LineTotal,BalanceAtAction,ExpiryDate,OldValues,NewValues,UserID,EmployeeName,MachineName,ActionDate)
VALUES
(@ActionName,@InvoiceID,@InvoiceNo,@CustomerCode,@CustomerName,@WarehouseID,@WarehouseName,@ProductID,@ProductCode,@ProductName,@Barcode,@UnitName,@UnitFactor,@Qty,@BaseQty,@Price,@DiscountPercent,@DiscountAmount,@LineTotal,
 ISNULL((SELECT SUM(SignedQty) FROM dbo.StockMovement WHERE ProductID=@ProductID AND (@WarehouseID IS NULL OR WarehouseID=@WarehouseID)),0),
 @ExpiryDate,@OldValues,@NewValues,@UserID,@EmployeeName,@MachineName,GETDATE())"
                Using cmd As New SqlCommand(sql, cn)
                    ' Null text arguments become empty strings and are trimmed, so these columns
                    ' get '' rather than NULL.
                    cmd.Parameters.AddWithValue("@ActionName", If(actionName, "").Trim())
                    ' An invoice id of 0 or less is stored as NULL, for example when the line does
                    ' not yet belong to a saved invoice.
                    cmd.Parameters.Add("@InvoiceID", SqlDbType.Int).Value =
                        If(invoiceId > 0, CType(invoiceId, Object), DBNull.Value)
                    cmd.Parameters.AddWithValue("@InvoiceNo", If(invoiceNo, "").Trim())
                    cmd.Parameters.AddWithValue("@CustomerCode", If(customerCode, "").Trim())
                    cmd.Parameters.AddWithValue("@CustomerName", If(customerName, "").Trim())
                    ' The same parameter also drives the balance subquery, where NULL means all
                    ' warehouses.
                    cmd.Parameters.Add("@WarehouseID", SqlDbType.Int).Value =
                        If(warehouseId.HasValue, CType(warehouseId.Value, Object), DBNull.Value)
                    cmd.Parameters.AddWithValue("@WarehouseName", If(warehouseName, "").Trim())
                    cmd.Parameters.AddWithValue("@ProductID", productId)
                    cmd.Parameters.AddWithValue("@ProductCode", If(productCode, "").Trim())
                    cmd.Parameters.AddWithValue("@ProductName", If(productName, "").Trim())
                    cmd.Parameters.AddWithValue("@Barcode", If(barcode, "").Trim())
                    cmd.Parameters.AddWithValue("@UnitName", If(unitName, "").Trim())
                    cmd.Parameters.AddWithValue("@UnitFactor", factor)
                    cmd.Parameters.AddWithValue("@Qty", qty)
                    cmd.Parameters.AddWithValue("@BaseQty", qty * factor)
                    cmd.Parameters.AddWithValue("@Price", price)
                    cmd.Parameters.AddWithValue("@DiscountPercent", discountPercent)
                    cmd.Parameters.AddWithValue("@DiscountAmount", discountAmount)
                    ' Money and discount values are stored exactly as passed; LineTotal is not
                    ' recomputed from qty, price and discount.
                    cmd.Parameters.AddWithValue("@LineTotal", lineTotal)
                    cmd.Parameters.AddWithValue("@ExpiryDate", If(expiryDate, "").Trim())
                    cmd.Parameters.AddWithValue("@OldValues", If(oldValues, "").Trim())
                    cmd.Parameters.AddWithValue("@NewValues", If(newValues, "").Trim())
                    cmd.Parameters.AddWithValue("@UserID", If(userId, "").Trim())
                    cmd.Parameters.AddWithValue("@EmployeeName", If(employeeName, "").Trim())
                    ' This is the name of the machine running this code, whereas ActionDate comes
                    ' from the server clock via GETDATE().
                    cmd.Parameters.AddWithValue("@MachineName", Environment.MachineName)
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch
        End Try
    End Sub
End Module

''' <summary>
''' Right-to-left report form over dbo.SalesItemAuditLog. It loads once when shown and again on each
''' click of the show button; the export button hands the grid to ModFunc.ExportExcel.
''' </summary>
Public Class frmSalesItemAuditReport
    Inherits Form

    ''' <summary>
    ''' dtFrom and dtTo form an inclusive day range; the query turns dtTo into the start of the
    ''' following day.
    ''' </summary>
    Private ReadOnly dtFrom As New DateTimePicker
    Private ReadOnly dtTo As New DateTimePicker
    Private ReadOnly txtProduct As New TextBox
    Private ReadOnly txtEmployee As New TextBox
    Private ReadOnly cmbAction As New ComboBox
    Private ReadOnly btnShow As New Button
    Private ReadOnly btnExport As New Button
    Private ReadOnly grid As New DataGridView
    Private ReadOnly lblSummary As New Label

    Public Sub New()
        Text = "تقرير متابعة أصناف فواتير البيع"
        WindowState = FormWindowState.Maximized
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        Font = New Font("Tajawal", 10)

        Dim top As New FlowLayoutPanel With {
            .Dock = DockStyle.Top,
            .Height = 74,
            .Padding = New Padding(8),
            .FlowDirection = FlowDirection.RightToLeft,
            .WrapContents = False
        }
        dtFrom.Format = DateTimePickerFormat.Short
        dtFrom.Value = Date.Today
        dtTo.Format = DateTimePickerFormat.Short
        dtTo.Value = Date.Today
        txtProduct.Width = 190
        txtEmployee.Width = 150
        cmbAction.Width = 120
        cmbAction.DropDownStyle = ComboBoxStyle.DropDownList
        ' Index 0 is the "all" entry. The other three texts are sent as the ActionName filter and
        ' used in the summary counts, so they must match the values that writers store.
        cmbAction.Items.AddRange(New Object() {"الكل", "إضافة", "تعديل", "حذف"})
        cmbAction.SelectedIndex = 0
        btnShow.Text = "عرض التقرير"
        btnShow.Width = 120
        btnShow.BackColor = Color.DodgerBlue
        btnShow.ForeColor = Color.White
        btnExport.Text = "تصدير Excel"
        btnExport.Width = 110
        btnExport.BackColor = Color.ForestGreen
        btnExport.ForeColor = Color.White
        top.Controls.AddRange(New Control() {
            New Label() With {.Text = "من", .AutoSize = True}, dtFrom,
            New Label() With {.Text = "إلى", .AutoSize = True}, dtTo,
            txtProduct, txtEmployee, cmbAction, btnShow, btnExport
        })

        grid.Dock = DockStyle.Fill
        grid.ReadOnly = True
        grid.AllowUserToAddRows = False
        grid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.DisplayedCells
        grid.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        grid.BackgroundColor = Color.White
        lblSummary.Dock = DockStyle.Bottom
        lblSummary.Height = 42
        lblSummary.TextAlign = ContentAlignment.MiddleCenter
        lblSummary.Font = New Font(Font, FontStyle.Bold)
        lblSummary.BackColor = Color.DarkSlateGray
        lblSummary.ForeColor = Color.White

        ' Docking runs from the last-added control first, so top and lblSummary claim their edges
        ' before grid fills the space left between them.
        Controls.Add(grid)
        Controls.Add(lblSummary)
        Controls.Add(top)
        AddHandler btnShow.Click, AddressOf ShowReport
        AddHandler btnExport.Click, Sub() ModFunc.ExportExcel(grid)
        ' Running on Load shows today's rows as soon as the form opens.
        AddHandler Load, AddressOf ShowReport
    End Sub

    Private Sub ShowReport(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' Called before the SELECT so that opening the report against a database without the
            ' audit table creates an empty table instead of failing.
            SalesItemAuditHelper.EnsureSalesItemAuditSchema(ModCS.cs)
            Dim table As New DataTable
            Using cn As New SqlClient.SqlConnection(ModCS.cs)
                cn.Open()
                ' The employee-name column is an SQL expression text returned by
                ' AccountingJournalHelper.DisplayEmployeeSql and spliced into the query. Each
                ' filter is disabled by an empty parameter, so a blank box matches all rows.
                ' AuditID breaks ties between rows that share the same ActionDate.
                Dim sql As String =
"SELECT ActionDate AS [التاريخ والوقت], ActionName AS [الحركة], UserID AS [الموظف], " & AccountingJournalHelper.DisplayEmployeeSql(cn, CType(Nothing, SqlTransaction),
"SalesItemAuditLog", "", "ByEmployeeID", "EmployeeName") & " AS [اسم الموظف],
InvoiceNo AS [الفاتورة أو المسودة], CustomerName AS [العميل], WarehouseName AS [المخزن], ProductCode AS [كود الصنف], ProductName AS [اسم الصنف],
Qty AS [الكمية], UnitName AS [الوحدة], UnitFactor AS [معامل التحويل], BaseQty AS [الكمية الأساسية], Price AS [السعر],
DiscountPercent AS [نسبة الخصم], DiscountAmount AS [قيمة الخصم], LineTotal AS [إجمالي السطر], BalanceAtAction AS [الرصيد وقت الحركة], ExpiryDate AS [الصلاحية], OldValues AS [قبل التعديل], NewValues AS [بعد التعديل]
FROM dbo.SalesItemAuditLog
WHERE ActionDate>=@From AND ActionDate<@To
AND (@Product='' OR ProductCode LIKE @ProductLike OR ProductName LIKE @ProductLike OR Barcode LIKE @ProductLike)
AND (@Employee='' OR UserID LIKE @EmployeeLike OR EmployeeName LIKE @EmployeeLike)
AND (@Action='' OR ActionName=@Action)
ORDER BY ActionDate DESC, AuditID DESC"
                Using cmd As New SqlClient.SqlCommand(sql, cn)
                    Dim productText = txtProduct.Text.Trim()
                    Dim employeeText = txtEmployee.Text.Trim()
                    cmd.Parameters.AddWithValue("@From", dtFrom.Value.Date)
                    ' Half-open range: picking the same day for both gives @From at midnight and
                    ' @To at the next midnight, which covers the whole day, including times after
                    ' 00:00.
                    cmd.Parameters.AddWithValue("@To", dtTo.Value.Date.AddDays(1))
                    cmd.Parameters.AddWithValue("@Product", productText)
                    cmd.Parameters.AddWithValue("@ProductLike",
                        ProductSearchHelper.BuildProductSearchPattern(productText, True))
                    cmd.Parameters.AddWithValue("@Employee", employeeText)
                    ' The employee text is wrapped in % on both sides, so it matches anywhere
                    ' within UserID or EmployeeName.
                    cmd.Parameters.AddWithValue("@EmployeeLike", "%" & employeeText & "%")
                    cmd.Parameters.AddWithValue("@Action",
                        If(cmbAction.SelectedIndex <= 0, "", cmbAction.Text))
                    Using da As New SqlClient.SqlDataAdapter(cmd)
                        da.Fill(table)
                    End Using
                End Using
            End Using
            grid.DataSource = table
            ' The counts filter the loaded DataTable by its aliased action column, so they reflect
            ' only the current date and filter selection.
            Dim addCount As Integer = table.Select("[الحركة]='إضافة'").Length
            Dim editCount As Integer = table.Select("[الحركة]='تعديل'").Length
            Dim deleteCount As Integer = table.Select("[الحركة]='حذف'").Length
            lblSummary.Text = String.Format(
                "إجمالي الحركات: {0}     مرات الإضافة: {1}     مرات التعديل: {2}     مرات الحذف: {3}",
                table.Rows.Count, addCount, editCount, deleteCount)
        Catch ex As Exception
            ' Any failure, including a failed schema creation, is shown in a message box, and the
            ' grid keeps its previous contents.
            MessageBox.Show(ex.Message, "خطأ", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
End Class
