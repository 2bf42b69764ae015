' Spreads supplier payments over purchase invoices and records how much of each payment went to
' each invoice. The allocation table is created once per connection string and cached. Shared SQL
' fragments compute each invoice's net, paid and remaining amounts. One open-invoice query feeds
' both the listing for the screen and the check made when saving. SupplierInvoiceAllocation
' carries each requested line into SaveSupplierPaymentAllocations, which runs on the caller's
' connection and transaction and needs the movement ID.
Option Strict On

Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Windows.Forms

''' <summary>
''' One requested allocation: the invoice's Stock ST_ID and the amount to apply to it.
''' </summary>
Public Class SupplierInvoiceAllocation
    Public Property StockId As Integer
    Public Property Amount As Decimal
End Class

Public Module SupplierPaymentAllocationHelper

    ''' <summary>
    ''' These are the same literals returned by the CASE in PurchasePaymentStatusSql, so code can
    ''' compare PaymentStatus column values against these constants.
    ''' </summary>
    Public Const PaymentStatusPaid As String = "مسدد"
    Public Const PaymentStatusPartial As String = "مسدد جزئياً"
    Public Const PaymentStatusUnpaid As String = "غير مسدد"

    Public Function EnsureSupplierPaymentAllocationSchema(connectionString As String) As Boolean
        ' Skips the DDL when this table is already marked ready for this connection string. It is
        ' marked only after the batch succeeds.
        If SchemaReadyCache.IsSchemaReady("SupplierPaymentAllocation", connectionString) Then Return True
        Try
            Using cn As New SqlConnection(connectionString)
                cn.Open()
                Using cmd As New SqlCommand("
IF OBJECT_ID(N'dbo.SupplierPaymentAllocation', N'U') IS NULL
BEGIN
    CREATE TABLE dbo.SupplierPaymentAllocation
    (
        AllocationID INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
        MovementID INT NOT NULL,
        StockID INT NOT NULL,
        SupplierID INT NOT NULL,
        Amount DECIMAL(18,4) NOT NULL,
        CreatedAt DATETIME NOT NULL CONSTRAINT DF_SupplierPaymentAllocation_CreatedAt DEFAULT(GETDATE())
    );
    CREATE INDEX IX_SupplierPaymentAllocation_Stock ON dbo.SupplierPaymentAllocation(StockID);
    CREATE INDEX IX_SupplierPaymentAllocation_Movement ON dbo.SupplierPaymentAllocation(MovementID);
END;", cn)
                    cmd.ExecuteNonQuery()
                End Using
            End Using
            SchemaReadyCache.MarkSchemaReady("SupplierPaymentAllocation", connectionString)
            Return True
        Catch ex As Exception
            ' A failure is shown to the user and returned as False, not thrown.
            ' GetSupplierOpenInvoices then returns an empty table.
            MessageBox.Show("تعذر تجهيز جدول توزيع المدفوعات على الفواتير: " & ex.Message,
                            "توزيع على الفواتير", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End Try
    End Function

    ' Applied net = invoice total minus the previous debt included in GrandTotal,
    ' paid = marked TotalPayment + credit-sale returns + invoice allocations.
    Public Function PurchasePaymentApplySql(stockAlias As String, applyAlias As String) As String
        Dim s = stockAlias
        ' The inner derived table computes NetTotal and Paid once, and the outer select rounds all
        ' three values to 2 decimals. Returns count only when their trimmed PaymentMode is one of
        ' the two listed spellings. Example: GrandTotal 1000, PreviousDue 200, TotalPayment 300,
        ' credit returns 100 and allocations 150 give NetTotal 800, Paid 550 and Remaining 250.
        ' The aliases are inserted as written, so they must be plain SQL identifiers.
        Return " OUTER APPLY (SELECT CAST(x.NetTotal AS DECIMAL(18,2)) AS NetTotal, CAST(x.Paid AS DECIMAL(18,2)) AS Paid, CAST(x.NetTotal - x.Paid AS DECIMAL(18,2)) AS Remaining FROM (SELECT " &
               "ISNULL(" & s & ".GrandTotal,0) - ISNULL(" & s & ".PreviousDue,0) AS NetTotal, " &
               "ISNULL(" & s & ".TotalPayment,0) + " &
               "ISNULL((SELECT SUM(ISNULL(prx.GrandTotal,0)) FROM dbo.PurchaseReturn prx WHERE prx.PurchaseID = " & s & ".ST_ID AND LTRIM(RTRIM(ISNULL(prx.PaymentMode,N''))) IN (N'اجل', N'أجل')),0) + " &
               "ISNULL((SELECT SUM(ax.Amount) FROM dbo.SupplierPaymentAllocation ax WHERE ax.StockID = " & s & ".ST_ID),0) AS Paid) x) " & applyAlias & " "
    End Function

    Public Function PurchasePaymentStatusSql(applyAlias As String) As String
        ' A Remaining of 0.005 or less counts as paid, which includes negative overpayments.
        ' Otherwise Paid above 0.005 gives partial, else unpaid. With NetTotal 800 and Paid 550,
        ' the result is partial.
        Return "CASE WHEN " & applyAlias & ".Remaining <= 0.005 THEN N'مسدد' WHEN " & applyAlias & ".Paid > 0.005 THEN N'مسدد جزئياً' ELSE N'غير مسدد' END"
    End Function

    Private Function OpenInvoicesSql() As String
        ' Lists the supplier's non-deleted invoices that still have more than 0.005 due, oldest
        ' first. A NULL PurchaseSaveState counts as 1 when IsSuspended is 1 and as 0 otherwise,
        ' and only state 0 is kept.
        Return "
SELECT st.ST_ID,
       st.[Date] AS InvoiceDate,
       LTRIM(RTRIM(ISNULL(st.InvoiceNo, N''))) AS InvoiceNo,
       ISNULL(st.ItemsCount, 0) AS ItemsCount,
       pay.NetTotal, pay.Paid, pay.Remaining,
       " & PurchasePaymentStatusSql("pay") & " AS PaymentStatus
FROM dbo.Stock st
" & PurchasePaymentApplySql("st", "pay") & "
WHERE st.SupplierID = @SupplierID
  AND ISNULL(st.IsDeleted,0) = 0
  AND (CASE WHEN st.PurchaseSaveState IS NULL THEN CASE WHEN ISNULL(st.IsSuspended,0)=1 THEN 1 ELSE 0 END ELSE st.PurchaseSaveState END) = 0
  AND pay.Remaining > 0.005
ORDER BY st.[Date], st.ST_ID"
    End Function

    Public Function GetSupplierOpenInvoices(connectionString As String, supplierId As Integer) As DataTable
        Dim dt As New DataTable()
        ' A non-positive ID or a failed schema setup returns an empty table with no columns.
        If supplierId <= 0 Then Return dt
        If Not EnsureSupplierPaymentAllocationSchema(connectionString) Then Return dt
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlCommand(OpenInvoicesSql(), cn)
                cmd.Parameters.AddWithValue("@SupplierID", supplierId)
                Using da As New SqlDataAdapter(cmd)
                    da.Fill(dt)
                End Using
            End Using
        End Using
        Return dt
    End Function

    ''' <summary>
    ''' Re-validates the allocations inside the save transaction (amounts vs. remaining due),
    ''' locks the supplier row, and stores the allocation rows.
    ''' </summary>
    Friend Sub SaveSupplierPaymentAllocations(cn As SqlConnection, tr As SqlTransaction,
                                              movementId As Integer, supplierId As Integer,
                                              paymentAmount As Decimal,
                                              allocations As IList(Of SupplierInvoiceAllocation))
        ' Drops Nothing entries and amounts of zero or less. If nothing remains, no locks are
        ' taken and nothing is written.
        Dim list = (From a In allocations Where a IsNot Nothing AndAlso a.Amount > 0D).ToList()
        If list.Count = 0 Then Return
        ' The total may exceed the payment by up to 0.005. For example, a payment of 500 accepts
        ' allocations that sum to 500.005.
        If list.Sum(Function(a) a.Amount) > paymentAmount + 0.005D Then
            Throw New System.ApplicationException("مجموع السداد على الفواتير أكبر من مبلغ الصرف.")
        End If

        Dim openAmounts As New Dictionary(Of Integer, Decimal)()
        ' UPDLOCK with HOLDLOCK keeps the supplier row locked until the transaction ends. Other
        ' saves that take this lock for the same supplier must wait, so the remaining amounts read
        ' next stay current for this save.
        Using lock1 As New SqlCommand("SELECT 1 FROM dbo.Supplier WITH (UPDLOCK, HOLDLOCK) WHERE ID=@SupplierID", cn, tr)
            lock1.Parameters.AddWithValue("@SupplierID", supplierId)
            lock1.ExecuteNonQuery()
        End Using
        Using cmd As New SqlCommand(OpenInvoicesSql(), cn, tr)
            cmd.Parameters.AddWithValue("@SupplierID", supplierId)
            Using rd = cmd.ExecuteReader()
                Do While rd.Read()
                    ' Read inside the transaction, so the remaining amounts include allocation
                    ' rows this transaction has already written.
                    openAmounts(Convert.ToInt32(rd("ST_ID"))) = Convert.ToDecimal(rd("Remaining"))
                Loop
            End Using
        End Using

        For Each a In list
            Dim remaining As Decimal
            ' The invoice is no longer open, deleted, or not this supplier's, so the user is told
            ' to reopen the screen.
            If Not openAmounts.TryGetValue(a.StockId, remaining) Then
                Throw New System.ApplicationException("الفاتورة مسلسل " & a.StockId & " لم تعد عليها مبالغ مستحقة. أعد فتح الشاشة.")
            End If
            If a.Amount > remaining + 0.005D Then
                Throw New System.ApplicationException("سداد الفاتورة مسلسل " & a.StockId & " (" & a.Amount.ToString("0.00") & ") أكبر من الباقي عليها (" & remaining.ToString("0.00") & ").")
            End If
            Using ins As New SqlCommand("INSERT INTO dbo.SupplierPaymentAllocation (MovementID, StockID, SupplierID, Amount) VALUES (@M, @S, @Sup, @A)", cn, tr)
                ins.Parameters.AddWithValue("@M", movementId)
                ins.Parameters.AddWithValue("@S", a.StockId)
                ins.Parameters.AddWithValue("@Sup", supplierId)
                ' The stored amount is rounded to 2 decimals with Math.Round's default to-even
                ' rule, so 2.345 is stored as 2.34.
                ins.Parameters.AddWithValue("@A", Math.Round(a.Amount, 2))
                ins.ExecuteNonQuery()
            End Using
        Next
    End Sub

End Module
