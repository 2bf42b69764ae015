' Records which lines disappeared from a suspended sale invoice and lets the app read that log
' back. RecordSuspendedSaleDeletions runs inside the caller's transaction. It compares an XML
' snapshot of the invoice taken before the change with the invoice's current rows, then writes one
' header row and one row per reduced product. The module-level _schemaReady flag is shared by
' every method, so the tables are created at most once per process. The Load functions fill
' DataTables with column headers ready for display, and LoadSuspendedSaleDeletionUsers supplies
' the names that match the deletedBy filter.
Imports System.Data.SqlClient

Public Module SuspendedSaleDeletionLog

    Public Const DeletionKindWhole As String = "كلي"
    Public Const DeletionKindPartial As String = "جزئي"

    ''' <summary>
    ''' Every statement is guarded by an existence check, so the batch can run again on a database
    ''' that already has the tables. DeletedAt and DeviceName fall back to GETDATE() and HOST_NAME()
    ''' on the server because RecordSql never supplies them.
    ''' </summary>
    Private ReadOnly SchemaSql As String =
"
IF OBJECT_ID('dbo.SuspendedSaleDeletion','U') IS NULL
CREATE TABLE dbo.SuspendedSaleDeletion(
 DeletionID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_SuspendedSaleDeletion PRIMARY KEY,
 InvoiceID int NOT NULL,
 InvoiceNo nvarchar(50) NULL,
 DeletionKind nvarchar(10) NOT NULL,
 WarehouseName nvarchar(100) NULL,
 CustomerCode nvarchar(50) NULL,
 CustomerName nvarchar(200) NULL,
 PaymentMethodCode int NULL,
 ItemsCount int NOT NULL,
 DeletedValue decimal(18,2) NOT NULL,
 InvoiceTotalBefore decimal(18,2) NOT NULL,
 InvoiceTotalAfter decimal(18,2) NOT NULL,
 DiscountPer decimal(18,4) NOT NULL CONSTRAINT DF_SuspendedSaleDeletion_DiscountPer DEFAULT(0),
 DiscountAmount decimal(18,2) NOT NULL CONSTRAINT DF_SuspendedSaleDeletion_DiscountAmount DEFAULT(0),
 CreatedAt datetime NULL,
 CreatedBy nvarchar(100) NULL,
 CreatedOnPC nvarchar(128) NULL,
 DeletedBy nvarchar(100) NULL,
 DeletedAt datetime NOT NULL CONSTRAINT DF_SuspendedSaleDeletion_DeletedAt DEFAULT(GETDATE()),
 DeviceName nvarchar(128) NOT NULL CONSTRAINT DF_SuspendedSaleDeletion_Device DEFAULT(HOST_NAME()));
IF NOT EXISTS(SELECT 1 FROM sys.indexes WHERE object_id=OBJECT_ID('dbo.SuspendedSaleDeletion') AND name='IX_SuspendedSaleDeletion_DeletedAt')
 CREATE INDEX IX_SuspendedSaleDeletion_DeletedAt ON dbo.SuspendedSaleDeletion(DeletedAt);
IF OBJECT_ID('dbo.SuspendedSaleDeletionItem','U') IS NULL
CREATE TABLE dbo.SuspendedSaleDeletionItem(
 ItemID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_SuspendedSaleDeletionItem PRIMARY KEY,
 DeletionID int NOT NULL CONSTRAINT FK_SuspendedSaleDeletionItem_Deletion REFERENCES dbo.SuspendedSaleDeletion(DeletionID),
 ProductID int NOT NULL,
 ProductCode nvarchar(50) NULL,
 ProductName nvarchar(250) NULL,
 ExpiryDate date NULL,
 UnitName nvarchar(50) NULL,
 UnitQty decimal(18,4) NOT NULL,
 DeletedBaseQty decimal(18,4) NOT NULL,
 DeletedQty decimal(18,4) NOT NULL,
 QtyBefore decimal(18,4) NOT NULL,
 QtyAfter decimal(18,4) NOT NULL,
 SellingPrice decimal(18,4) NOT NULL,
 DeletedValue decimal(18,2) NOT NULL);
IF NOT EXISTS(SELECT 1 FROM sys.indexes WHERE object_id=OBJECT_ID('dbo.SuspendedSaleDeletionItem') AND name='IX_SuspendedSaleDeletionItem_Deletion')
 CREATE INDEX IX_SuspendedSaleDeletionItem_Deletion ON dbo.SuspendedSaleDeletionItem(DeletionID);"

    ''' <summary>
    ''' The batch quits silently unless the snapshot shows WorkflowState 3 with InvoiceStatus 0 and
    ''' the invoice still exists. When the current status is 2, the product aggregate ag is empty,
    ''' so every snapshot quantity counts as deleted and the kind is whole. Only products whose
    ''' total fell by more than 0.0001 are logged; added or increased products are ignored. Deleted
    ''' value is prorated: before qty 10, total 50, now 4 gives 50*6/10 = 30.
    ''' </summary>
    Private ReadOnly RecordSql As String =
"
DECLARE @x xml = @Before;
IF @x IS NULL RETURN;
IF ISNULL(@x.value('(/Invoice/Header/WorkflowState/text())[1]','int'),0)<>3
   OR ISNULL(@x.value('(/Invoice/Header/InvoiceStatus/text())[1]','int'),1)<>0 RETURN;
DECLARE @now int = (SELECT ISNULL(InvoiceStatus,1) FROM dbo.InvoiceInfo WHERE Inv_ID=@ID);
IF @now IS NULL RETURN;

DECLARE @b TABLE(ProductID int, ExpiryDate date, Qty decimal(18,4), UnitName nvarchar(50), UnitQty decimal(18,4),
                 SellingPrice decimal(18,4), TotalAmount decimal(18,4));
INSERT @b
SELECT L.value('(ProductID/text())[1]','int'),
       TRY_CONVERT(date,L.value('(ExpiryDate/text())[1]','nvarchar(40)')),
       CONVERT(decimal(18,4),ISNULL(L.value('(Qty/text())[1]','float'),0)),
       L.value('(UnitName/text())[1]','nvarchar(50)'),
       CONVERT(decimal(18,4),ISNULL(L.value('(UnitQty/text())[1]','float'),1)),
       CONVERT(decimal(18,4),ISNULL(L.value('(SellingPrice/text())[1]','float'),0)),
       CONVERT(decimal(18,4),ISNULL(L.value('(TotalAmount/text())[1]','float'),0))
FROM @x.nodes('/Invoice/Lines/Line') t(L);

DECLARE @d TABLE(ProductID int PRIMARY KEY, DeletedQty decimal(18,4), QtyBefore decimal(18,4), QtyAfter decimal(18,4),
                 TotalBefore decimal(18,4), ExpiryDate date, UnitName nvarchar(50), UnitQty decimal(18,4), SellingPrice decimal(18,4));
;WITH bg AS (
  SELECT ProductID, SUM(Qty) Qty, SUM(TotalAmount) Total, MAX(ExpiryDate) ExpiryDate,
         MAX(UnitName) UnitName, MAX(UnitQty) UnitQty, MAX(SellingPrice) SellingPrice
  FROM @b WHERE ProductID IS NOT NULL GROUP BY ProductID),
 ag AS (
  SELECT ProductID, CONVERT(decimal(18,4),SUM(ISNULL(Qty,0))) Qty FROM dbo.Invoice_Product
  WHERE InvoiceID=@ID AND @now<>2 GROUP BY ProductID)
INSERT @d
SELECT bg.ProductID, bg.Qty-ISNULL(ag.Qty,0), bg.Qty, ISNULL(ag.Qty,0), bg.Total, bg.ExpiryDate, bg.UnitName,
       CASE WHEN ISNULL(bg.UnitQty,0)>0 THEN bg.UnitQty ELSE 1 END, bg.SellingPrice
FROM bg LEFT JOIN ag ON ag.ProductID=bg.ProductID
WHERE bg.Qty-ISNULL(ag.Qty,0)>0.0001;
IF NOT EXISTS(SELECT 1 FROM @d) RETURN;

DECLARE @custId int = @x.value('(/Invoice/Header/CustomerID/text())[1]','int');
INSERT dbo.SuspendedSaleDeletion(InvoiceID,InvoiceNo,DeletionKind,WarehouseName,CustomerCode,CustomerName,PaymentMethodCode,
  ItemsCount,DeletedValue,InvoiceTotalBefore,InvoiceTotalAfter,DiscountPer,DiscountAmount,CreatedAt,CreatedBy,CreatedOnPC,DeletedBy)
SELECT @ID,
  LTRIM(RTRIM(@x.value('(/Invoice/Header/InvoiceNo/text())[1]','nvarchar(50)'))),
  CASE WHEN @now=2 THEN @KindWhole ELSE @KindPartial END,
  @x.value('(/Invoice/Header/StoreName/text())[1]','nvarchar(100)'),
  LTRIM(RTRIM(c.CustomerID)), LTRIM(RTRIM(c.[Name])),
  @x.value('(/Invoice/Header/PaymentMethodCode/text())[1]','int'),
  (SELECT COUNT(*) FROM @d),
  (SELECT ROUND(ISNULL(SUM(CASE WHEN QtyBefore>0 THEN TotalBefore*DeletedQty/QtyBefore ELSE 0 END),0),2) FROM @d),
  ROUND(CONVERT(decimal(18,4),ISNULL(@x.value('(/Invoice/Header/GrandTotal/text())[1]','float'),0)),2),
  CASE WHEN @now=2 THEN 0 ELSE ROUND(CONVERT(decimal(18,4),ISNULL((SELECT GrandTotal FROM dbo.InvoiceInfo WHERE Inv_ID=@ID),0)),2) END,
  CONVERT(decimal(18,4),ISNULL(@x.value('(/Invoice/Header/InvoiceDiscountPer/text())[1]','float'),0)),
  ROUND(CONVERT(decimal(18,4),ISNULL(@x.value('(/Invoice/Header/InvoiceDiscountAmount/text())[1]','float'),0)),2),
  TRY_CONVERT(datetime,@x.value('(/Invoice/Header/CreatedAt/text())[1]','nvarchar(40)'),126),
  COALESCE((SELECT TOP 1 a.UserID FROM dbo.InvoiceLifecycleAudit a WHERE a.InvoiceID=@ID AND a.Succeeded=1 ORDER BY a.AuditID),
           @x.value('(/Invoice/Header/EmployeeSerial/text())[1]','nvarchar(100)')),
  @x.value('(/Invoice/Header/CreatedOnPC/text())[1]','nvarchar(128)'),
  @Actor
FROM (SELECT 1 AS One) z LEFT JOIN dbo.Customer c ON c.ID=@custId;
DECLARE @deletionId int = CONVERT(int,SCOPE_IDENTITY());

INSERT dbo.SuspendedSaleDeletionItem(DeletionID,ProductID,ProductCode,ProductName,ExpiryDate,UnitName,UnitQty,
  DeletedBaseQty,DeletedQty,QtyBefore,QtyAfter,SellingPrice,DeletedValue)
SELECT @deletionId, d.ProductID, LTRIM(RTRIM(p.ProductCode)), LTRIM(RTRIM(p.ProductName)), d.ExpiryDate, d.UnitName, d.UnitQty,
  d.DeletedQty, ROUND(d.DeletedQty/d.UnitQty,4), ROUND(d.QtyBefore/d.UnitQty,4), ROUND(d.QtyAfter/d.UnitQty,4), d.SellingPrice,
  ROUND(CASE WHEN d.QtyBefore>0 THEN d.TotalBefore*d.DeletedQty/d.QtyBefore ELSE 0 END,2)
FROM @d d LEFT JOIN dbo.Product p ON p.PID=d.ProductID;"

    ''' <summary>
    ''' This flag is process-wide and is never reset by this module once
    ''' EnsureSuspendedSaleDeletionSchema succeeds, so later schema changes made outside the process
    ''' are not rechecked.
    ''' </summary>
    Private _schemaReady As Boolean

    ''' <summary>
    ''' The connection must already be open. When a transaction is given, the DDL becomes part of it
    ''' and is rolled back with it.
    ''' </summary>
    Public Sub EnsureSuspendedSaleDeletionSchema(cn As SqlConnection, Optional tr As SqlTransaction = Nothing)
        If _schemaReady Then Exit Sub
        Using cmd As New SqlCommand(SchemaSql, cn, tr) : cmd.ExecuteNonQuery() : End Using
        _schemaReady = True
    End Sub

    ''' <summary>
    ''' This overload opens and closes its own connection, so it cannot join a caller's transaction.
    ''' </summary>
    Public Sub EnsureSuspendedSaleDeletionSchema(connectionString As String)
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            EnsureSuspendedSaleDeletionSchema(cn, Nothing)
        End Using
    End Sub

    ''' <summary>
    ''' The caller must pass the open transaction that is changing the invoice. The current
    ''' Invoice_Product and InvoiceInfo rows are read inside that transaction, so the log reflects
    ''' the uncommitted change and disappears with it on rollback.
    ''' </summary>
    Public Sub RecordSuspendedSaleDeletions(cn As SqlConnection, tr As SqlTransaction, invoiceId As Integer,
                                            beforeSnapshot As String, actor As String)
        ' A missing transaction, a non-positive id or an empty snapshot skips logging without
        ' raising an error.
        If tr Is Nothing OrElse invoiceId <= 0 OrElse String.IsNullOrWhiteSpace(beforeSnapshot) Then Exit Sub
        ' This ordinal text check on the raw XML avoids a round trip for snapshots that are not
        ' suspended. The SQL repeats the check on the parsed value.
        If beforeSnapshot.IndexOf("<WorkflowState>3</WorkflowState>", StringComparison.Ordinal) < 0 Then Exit Sub
        If Not _schemaReady Then
            Dim schemaFound As Boolean
            ' The existence check runs on the caller's connection and transaction, so it sees
            ' tables created earlier in the same transaction.
            Using c As New SqlCommand("SELECT CASE WHEN OBJECT_ID('dbo.SuspendedSaleDeletionItem','U') IS NULL THEN 0 ELSE 1 END", cn, tr)
                schemaFound = CInt(c.ExecuteScalar()) = 1
            End Using
            If Not schemaFound Then EnsureSuspendedSaleDeletionSchema(cn, tr) : _schemaReady = False
        End If
        Using c As New SqlCommand(RecordSql, cn, tr)
            c.Parameters.AddWithValue("@ID", invoiceId)
            ' The snapshot is typed as xml, so the server parses it before the batch reads it with
            ' XQuery.
            c.Parameters.Add("@Before", SqlDbType.Xml).Value = beforeSnapshot
            c.Parameters.AddWithValue("@Actor", If(actor, ""))
            c.Parameters.AddWithValue("@KindWhole", DeletionKindWhole)
            c.Parameters.AddWithValue("@KindPartial", DeletionKindPartial)
            c.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' The result columns are the display labels used by the grid. DeletionID is kept under its own
    ''' name so that selected rows can be passed to LoadSuspendedSaleDeletionItems.
    ''' </summary>
    Public Function LoadSuspendedSaleDeletions(connectionString As String, fromDate As Date, toDate As Date,
                                               deletedBy As String, kind As String) As DataTable
        EnsureSuspendedSaleDeletionSchema(connectionString)
        ' The FROM-less outer query is unnecessary here; each filter is skipped when its parameter
        ' is an empty string, and rows are sorted newest first with DeletionID breaking ties
        ' between equal timestamps.
        Const sql As String = "
SELECT d.DeletionID, d.InvoiceID AS [رقم], ISNULL(d.InvoiceNo,N'') AS [رقم الفاتورة], ISNULL(d.WarehouseName,N'') AS [المخزن],
       ISNULL(d.CustomerName,N'') AS [العميل],
       CASE ISNULL(d.PaymentMethodCode,1) WHEN 1 THEN N'نقدي' WHEN 2 THEN N'توصيل منزلي' WHEN 3 THEN N'فيزا' WHEN 4 THEN N'آجل'
            WHEN 5 THEN N'تعاقد' WHEN 6 THEN N'انستاباي' WHEN 7 THEN N'محفظة' WHEN 8 THEN N'مختلط' ELSE N'أخرى' END AS [النوع],
       d.ItemsCount AS [ع الأصناف], d.DeletedValue AS [القيمة المحذوفة], d.InvoiceTotalBefore AS [قيمة الفاتورة قبل],
       d.InvoiceTotalAfter AS [قيمة الفاتورة بعد], d.DiscountPer AS [نسبة الخصم], d.DiscountAmount AS [قيمة الخصم],
       d.CreatedAt AS [ت.الإنشاء], ISNULL(d.CreatedBy,N'') AS [أنشأ الفاتورة], ISNULL(d.DeletedBy,N'') AS [حذف],
       d.DeletedAt AS [ت.الحذف], d.DeviceName AS [إسم الجهاز], d.DeletionKind AS [طبيعة الحذف]
FROM dbo.SuspendedSaleDeletion d
WHERE d.DeletedAt>=@From AND d.DeletedAt<@To
  AND (@User=N'' OR ISNULL(LTRIM(RTRIM(d.DeletedBy)),N'')=@User)
  AND (@Kind=N'' OR d.DeletionKind=@Kind)
ORDER BY d.DeletedAt DESC, d.DeletionID DESC;"
        Dim dt As New DataTable()
        Using cn As New SqlConnection(connectionString), da As New SqlDataAdapter(sql, cn)
            da.SelectCommand.Parameters.AddWithValue("@From", fromDate.Date)
            ' The upper bound is the midnight after toDate, compared with <. This makes the range
            ' inclusive of the whole last day: fromDate and toDate on the same day cover that day
            ' from 00:00 up to the next midnight.
            da.SelectCommand.Parameters.AddWithValue("@To", toDate.Date.AddDays(1))
            ' Nothing becomes an empty string, which the SQL treats as no filter. The value is
            ' compared with the trimmed DeletedBy, the same form that
            ' LoadSuspendedSaleDeletionUsers returns.
            da.SelectCommand.Parameters.AddWithValue("@User", If(deletedBy, ""))
            da.SelectCommand.Parameters.AddWithValue("@Kind", If(kind, ""))
            da.Fill(dt)
        End Using
        Return dt
    End Function

    Public Function LoadSuspendedSaleDeletionItems(connectionString As String, deletionIds As IEnumerable(Of Integer)) As DataTable
        ' Non-positive and duplicate ids are dropped before the ids are joined into the IN list.
        Dim ids = deletionIds.Where(Function(i) i > 0).Distinct().ToList()
        Dim dt As New DataTable()
        ' The placeholder keeps the IN list from being empty, which would be a SQL syntax error.
        ' Because DeletionID is an identity seeded at 1, -1 returns an empty table that still has
        ' all its columns.
        If ids.Count = 0 Then ids.Add(-1)
        Dim sql = "
SELECT i.DeletionID, d.InvoiceID AS [رقم], ISNULL(i.ProductCode,N'') AS [الكود], ISNULL(i.ProductName,N'') AS [الصنف],
       i.ExpiryDate AS [ت.الصلاحية], ISNULL(i.UnitName,N'') AS [الوحدة], i.QtyBefore AS [الكمية قبل], i.DeletedQty AS [الكمية المحذوفة],
       i.QtyAfter AS [الكمية بعد], i.SellingPrice AS [س.البيع], i.DeletedValue AS [القيمة المحذوفة]
FROM dbo.SuspendedSaleDeletionItem i JOIN dbo.SuspendedSaleDeletion d ON d.DeletionID=i.DeletionID
WHERE i.DeletionID IN (" & String.Join(",", ids) & ")
ORDER BY d.DeletedAt DESC, i.DeletionID DESC, i.ItemID;"
        ' SqlDataAdapter.Fill opens and closes the connection itself, so no explicit Open is
        ' needed.
        Using cn As New SqlConnection(connectionString), da As New SqlDataAdapter(sql, cn)
            da.Fill(dt)
        End Using
        Return dt
    End Function

    ''' <summary>
    ''' Returns distinct, trimmed, non-blank DeletedBy values in sorted order, to feed the deletedBy
    ''' filter of LoadSuspendedSaleDeletions.
    ''' </summary>
    Public Function LoadSuspendedSaleDeletionUsers(connectionString As String) As List(Of String)
        EnsureSuspendedSaleDeletionSchema(connectionString)
        Dim list As New List(Of String)()
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' The WHERE clause removes NULL and blank names, so GetString never reads a NULL
            ' value.
            Using cmd As New SqlCommand("SELECT DISTINCT LTRIM(RTRIM(DeletedBy)) FROM dbo.SuspendedSaleDeletion WHERE ISNULL(LTRIM(RTRIM(DeletedBy)),N'')<>N'' ORDER BY 1", cn)
                Using r = cmd.ExecuteReader()
                    While r.Read()
                        list.Add(r.GetString(0))
                    End While
                End Using
            End Using
        End Using
        Return list
    End Function

End Module
