' Replicates branch documents (purchase returns, expenses, supplier payments, customer receipts,
' sales returns) from a branch database to a master database through an outbox. On the branch,
' QueueBranchDocRepSync builds a payload with LoadBranchDocRepPayload, stamps it with the branch
' warehouse and change time, serializes it to JSON and queues it for the master target. On the
' receiving side, ApplyBranchDocRepPayload deserializes that JSON and calls
' EnsureBranchDocRepSchema, which creates the RepBranchDoc tables once per connection string and
' remembers that in _schemaReady. It then upserts the header and replaces the lines in one
' transaction. A source document that can no longer be loaded travels as an IsDeleted payload,
' which soft-deletes the replica header.
Imports System.Data.SqlClient
Imports Newtonsoft.Json

Public Module BranchDocumentRepHelper

    ''' <summary>
    ''' Entity type tag given to the outbox for every queued document, so the consumer can route
    ''' these entries to ApplyBranchDocRepPayload.
    ''' </summary>
    Public Const BranchDocRepEntityType As String = "BranchDocRep"
    ''' <summary>
    ''' These DocType strings travel in the payload and form part of the unique replica key
    ''' (SourceWarehouseID, DocType, SourceDocumentID). Renaming one makes later syncs insert new
    ''' replica rows instead of updating the existing ones.
    ''' </summary>
    Public Const DocTypePurchaseReturn As String = "PurchaseReturn"
    Public Const DocTypeExpense As String = "Expense"
    Public Const DocTypeSupplierPayment As String = "SupplierPayment"
    Public Const DocTypeCustomerReceipt As String = "CustomerReceipt"
    Public Const DocTypeSalesReturn As String = "SalesReturn"

    ''' <summary>
    ''' Connection strings whose replica schema has already been ensured in this process, compared
    ''' case-insensitively. Every read and write of the set happens under SyncLock on the set
    ''' itself.
    ''' </summary>
    Private ReadOnly _schemaReady As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' Maps a document kind to the DocType string used in payloads. Unmapped kinds return "", which
    ''' QueueBranchDocRepSync rejects by returning 0.
    ''' </summary>
    Public Function GetDocTypeFor(kind As BranchOperationalSyncHelper.BranchDocumentKind) As String
        Select Case kind
            Case BranchOperationalSyncHelper.BranchDocumentKind.PurchaseReturn : Return DocTypePurchaseReturn
            Case BranchOperationalSyncHelper.BranchDocumentKind.Expense : Return DocTypeExpense
            Case BranchOperationalSyncHelper.BranchDocumentKind.SupplierPayment : Return DocTypeSupplierPayment
            Case BranchOperationalSyncHelper.BranchDocumentKind.CustomerReceipt : Return DocTypeCustomerReceipt
            Case BranchOperationalSyncHelper.BranchDocumentKind.SalesReturn : Return DocTypeSalesReturn
            Case Else : Return ""
        End Select
    End Function

#Region "Outbox Queue"

    ''' <summary>
    ''' Returns the outbox call's result, or 0 when nothing was queued: an invalid id or type, no
    ''' sync-enabled branch profile, or no master target with a server address. The payload is built
    ''' before the connection opens, so a document that fails to load still produces a deletion
    ''' entry.
    ''' </summary>
    Public Function QueueBranchDocRepSync(connectionString As String, docType As String, documentId As Integer, changedAt As DateTime) As Integer
        If documentId <= 0 OrElse docType = "" Then Return 0

        Dim profile = BranchSyncHelper.GetSyncClientProfile(connectionString)
        ' Only a branch with sync enabled and a positive warehouse id produces entries, because
        ' that id becomes part of the replica key on the master.
        If profile Is Nothing OrElse Not profile.IsSyncEnabled OrElse profile.BranchWarehouseID <= 0 Then Return 0

        Dim payload As BranchDocRepPayload = LoadBranchDocRepPayload(connectionString, docType, documentId)
        ' A Nothing payload means the header row is gone, or docType is not one of the five known
        ' values. Either way a tombstone with IsDeleted = True is sent, so the master marks its
        ' copy deleted instead of keeping stale data.
        If payload Is Nothing Then
            payload = New BranchDocRepPayload With {.DocType = docType, .SourceDocumentID = documentId, .IsDeleted = True}
        End If
        ' Stamped after loading so real and tombstone payloads both carry the source identity.
        ' SourceChangedAt is the value the receiver compares to drop out-of-order updates.
        payload.SourceWarehouseID = profile.BranchWarehouseID
        payload.SourceWarehouseName = If(profile.BranchWarehouseName, "").Trim()
        payload.SourceChangedAt = changedAt

        Using con As New SqlConnection(connectionString)
            con.Open()
            Dim targetWh = BranchProductBalanceHelper.ResolveMasterReplicationTarget(con, Nothing)
            ' With no resolvable master or a blank server address there is nowhere to send the
            ' entry, so nothing is queued.
            If targetWh Is Nothing OrElse targetWh.ServerAddress.Trim() = "" Then Return 0

            ' The key joins warehouse, type and id, for example warehouse 7, Expense, document 120
            ' gives "7|Expense|120". Later changes to the same document therefore share one key.
            ' The operation is always "UPSERT", even for tombstones; the receiver decides on
            ' deletion from IsDeleted.
            Return BranchProductBalanceHelper.QueueSupersedingOutbox(
                    con, Nothing, BranchDocRepEntityType,
                    payload.SourceWarehouseID.ToString() & "|" & docType & "|" & documentId.ToString(),
                    "UPSERT", JsonConvert.SerializeObject(payload),
                    payload.SourceWarehouseID, payload.SourceWarehouseName,
                    targetWh.WarehouseID, targetWh.WarehouseName,
                    targetWh.ServerAddress)
        End Using
    End Function

#End Region

#Region "Build Payload"

    ''' <summary>
    ''' Chooses a header query and an optional lines query by docType, then reads the header row
    ''' followed by its lines on one connection. Returns Nothing for an unknown docType or when no
    ''' header row exists. Every query aliases its columns to the same names, so one reader mapping
    ''' serves all types.
    ''' </summary>
    Private Function LoadBranchDocRepPayload(connectionString As String, docType As String, documentId As Integer) As BranchDocRepPayload
        Dim headerSql As String
        Dim linesSql As String

        Select Case docType
            Case DocTypePurchaseReturn
                ' Join to Stock to get supplier.
                headerSql = "
SELECT TOP 1 RTRIM(ISNULL(pr.PRNo, N'')) AS DocNo, pr.[Date] AS DocDate,
       CAST(ISNULL(pr.GrandTotal, 0) AS DECIMAL(18,4)) AS Amount,
       RTRIM(ISNULL(pr.PaymentMode, N'')) AS PaymentMode, RTRIM(ISNULL(pr.FinanceAccountName, N'')) AS AccountName,
       ISNULL(pr.EmployeeID, 0) AS EmployeeID,
       RTRIM(ISNULL(sp.SupplierID, N'')) AS PartyCode, RTRIM(ISNULL(sp.Name, N'')) AS PartyName, N'' AS Notes
FROM dbo.PurchaseReturn pr
LEFT OUTER JOIN dbo.Stock s ON s.ST_ID = pr.PurchaseID
LEFT OUTER JOIN dbo.Supplier sp ON sp.ID = s.SupplierID
WHERE pr.PR_ID = @ID"
                ' Lines are numbered in ProductID order. Qty prefers the base-unit return quantity
                ' and falls back to ReturnQty, then to 0.
                linesSql = "
SELECT ROW_NUMBER() OVER (ORDER BY ISNULL(j.ProductID, 0)) AS [LineNo], ISNULL(j.ProductID, 0) AS ProductID,
       RTRIM(ISNULL(p.ProductCode, N'')) AS ProductCode, RTRIM(ISNULL(p.ProductName, N'')) AS ProductName, N'' AS Description,
       CAST(ISNULL(j.BaseReturnQty, ISNULL(j.ReturnQty, 0)) AS DECIMAL(18,4)) AS Qty,
       CAST(ISNULL(j.Price, 0) AS DECIMAL(18,4)) AS Price, CAST(ISNULL(j.TotalAmount, 0) AS DECIMAL(18,4)) AS LineTotal
FROM dbo.PurchaseReturn_Join j
LEFT OUTER JOIN dbo.Product p ON p.PID = j.ProductID
WHERE j.PurchaseReturnID = @ID"
            Case DocTypeExpense
                headerSql = "
SELECT TOP 1 RTRIM(ISNULL(v.VoucherNo, N'')) AS DocNo, v.[Date] AS DocDate,
       CAST(ISNULL(v.GrandTotal, 0) AS DECIMAL(18,4)) AS Amount, N'' AS PaymentMode, N'' AS AccountName,
       ISNULL(v.EmployeeID, 0) AS EmployeeID, N'' AS PartyCode, RTRIM(ISNULL(v.Name, N'')) AS PartyName,
       RTRIM(ISNULL(CAST(v.Details AS NVARCHAR(1000)), N'')) AS Notes
FROM dbo.Voucher v
WHERE v.Id = @ID"
                ' Each voucher detail becomes one line with Qty 1, and Price and LineTotal both
                ' equal to its Amount. ORDER BY (SELECT 0) numbers rows in whatever order the
                ' server returns them.
                linesSql = "
SELECT ROW_NUMBER() OVER (ORDER BY (SELECT 0)) AS [LineNo], 0 AS ProductID, N'' AS ProductCode, N'' AS ProductName,
       RTRIM(ISNULL(CAST(d.Particulars AS NVARCHAR(400)), N'')) AS Description, CAST(1 AS DECIMAL(18,4)) AS Qty,
       CAST(ISNULL(d.Amount, 0) AS DECIMAL(18,4)) AS Price, CAST(ISNULL(d.Amount, 0) AS DECIMAL(18,4)) AS LineTotal
FROM dbo.Voucher_OtherDetails d
WHERE d.VoucherID = @ID"
            ' The supplier join compares both ids as text, and a missing supplier leaves PartyCode
            ' and PartyName empty.
            Case DocTypeSupplierPayment
                headerSql = "
SELECT TOP 1 RTRIM(ISNULL(CAST(p.TransactionID AS NVARCHAR(100)), N'')) AS DocNo, p.[Date] AS DocDate,
       CAST(ISNULL(p.Amount, 0) AS DECIMAL(18,4)) AS Amount, RTRIM(ISNULL(p.PaymentMode, N'')) AS PaymentMode, N'' AS AccountName,
       ISNULL(p.EmployeeID, 0) AS EmployeeID,
       RTRIM(ISNULL(sp.SupplierID, N'')) AS PartyCode, RTRIM(ISNULL(sp.Name, N'')) AS PartyName,
       RTRIM(ISNULL(CAST(p.Remarks AS NVARCHAR(1000)), N'')) AS Notes
FROM dbo.Payment p
LEFT OUTER JOIN dbo.Supplier sp ON CAST(sp.ID AS NVARCHAR(50)) = RTRIM(CAST(p.SupplierID AS NVARCHAR(50)))
WHERE p.T_ID = @ID"
                ' An empty linesSql marks a header-only document, so the lines query is skipped
                ' after the header is read.
                linesSql = ""
            Case DocTypeCustomerReceipt
                headerSql = "
SELECT TOP 1 RTRIM(ISNULL(CAST(p.TransactionID AS NVARCHAR(100)), N'')) AS DocNo, p.[Date] AS DocDate,
       CAST(ISNULL(p.Amount, 0) AS DECIMAL(18,4)) AS Amount, RTRIM(ISNULL(p.PaymentMode, N'')) AS PaymentMode, N'' AS AccountName,
       ISNULL(p.EmployeeID, 0) AS EmployeeID,
       RTRIM(ISNULL(CAST(c.CustomerID AS NVARCHAR(50)), RTRIM(CAST(p.CustomerID AS NVARCHAR(50))))) AS PartyCode,
       RTRIM(ISNULL(c.Name, N'')) AS PartyName,
       RTRIM(ISNULL(CAST(p.Remarks AS NVARCHAR(1000)), N'')) AS Notes
FROM dbo.Payment_2 p
LEFT OUTER JOIN dbo.Customer c
    ON RTRIM(CAST(c.CustomerID AS NVARCHAR(50))) = RTRIM(CAST(p.CustomerID AS NVARCHAR(50)))
WHERE p.TC_ID = @ID"
                linesSql = ""
            Case DocTypeSalesReturn
                ' PaymentMode is derived rather than copied. FinanceAccountType values 0 to 3 map
                ' to fixed labels. Any other value, including NULL (read as -1), checks the
                ' PaymentMode text against three credit labels, yielding the customer-account
                ' label when it matches and the type-1 label otherwise. Notes carry the invoice
                ' number of the original sale.
                headerSql = "
SELECT TOP 1 RTRIM(ISNULL(sr.SRNo, N'')) AS DocNo, sr.[Date] AS DocDate,
       CAST(ISNULL(sr.GrandTotal, 0) AS DECIMAL(18,4)) AS Amount,
       CASE ISNULL(sr.FinanceAccountType,-1) WHEN 1 THEN N'نقطة بيع' WHEN 0 THEN N'خزينة' WHEN 2 THEN N'بنك' WHEN 3 THEN N'محفظة'
            ELSE CASE WHEN LTRIM(RTRIM(ISNULL(sr.PaymentMode,N''))) IN (N'أجل', N'اجل', N'تعاقد') THEN N'حساب العميل' ELSE N'نقطة بيع' END END AS PaymentMode,
       RTRIM(ISNULL(sr.FinanceAccountName, N'')) AS AccountName,
       ISNULL(sr.EmployeeID, 0) AS EmployeeID,
       RTRIM(ISNULL(c.CustomerID, N'')) AS PartyCode, RTRIM(ISNULL(c.Name, N'')) AS PartyName,
       RTRIM(ISNULL(ii.InvoiceNo, N'')) AS Notes
FROM dbo.SalesReturn sr
LEFT OUTER JOIN dbo.InvoiceInfo ii ON ii.Inv_ID = sr.SalesID
LEFT OUTER JOIN dbo.Customer c ON c.ID = ii.CustomerID
WHERE sr.SR_ID = @ID"
                ' Lines are numbered in SRJ_ID order, and Description holds the line's unit name.
                linesSql = "
SELECT ROW_NUMBER() OVER (ORDER BY j.SRJ_ID) AS [LineNo], ISNULL(j.ProductID, 0) AS ProductID,
       RTRIM(ISNULL(p.ProductCode, N'')) AS ProductCode, RTRIM(ISNULL(p.ProductName, N'')) AS ProductName,
       RTRIM(ISNULL(j.UnitName, N'')) AS Description,
       CAST(ISNULL(j.ReturnQty, 0) AS DECIMAL(18,4)) AS Qty,
       CAST(ISNULL(j.Price, 0) AS DECIMAL(18,4)) AS Price, CAST(ISNULL(j.TotalAmount, 0) AS DECIMAL(18,4)) AS LineTotal
FROM dbo.SalesReturn_Join j
LEFT OUTER JOIN dbo.Product p ON p.PID = j.ProductID
WHERE j.SalesReturnID = @ID"
            Case Else
                Return Nothing
        End Select

        Dim payload As BranchDocRepPayload = Nothing
        Using con As New SqlConnection(connectionString)
            con.Open()
            Using cmd As New SqlCommand(headerSql, con)
                ' Both queries filter on the same @ID, the source document's primary key.
                cmd.Parameters.AddWithValue("@ID", documentId)
                Using rd As SqlDataReader = cmd.ExecuteReader()
                    ' Only the first row is read. If none exists, payload stays Nothing and the
                    ' caller treats the document as deleted.
                    If rd.Read() Then
                        payload = New BranchDocRepPayload With {
                            .DocType = docType,
                            .SourceDocumentID = documentId,
                            .DocNo = Convert.ToString(rd("DocNo")).Trim(),
                            .DocDate = If(rd("DocDate") Is DBNull.Value, CType(Nothing, DateTime?), Convert.ToDateTime(rd("DocDate"))),
                            .Amount = Convert.ToDecimal(rd("Amount")),
                            .PaymentMode = Convert.ToString(rd("PaymentMode")).Trim(),
                            .AccountName = Convert.ToString(rd("AccountName")).Trim(),
                            .EmployeeID = Convert.ToInt32(rd("EmployeeID")),
                            .PartyCode = Convert.ToString(rd("PartyCode")).Trim(),
                            .PartyName = Convert.ToString(rd("PartyName")).Trim(),
                            .Notes = Convert.ToString(rd("Notes")).Trim()
                        }
                    End If
                End Using
            End Using

            ' A missing header ends the load before the lines query runs, so lines are never
            ' loaded without a header.
            If payload Is Nothing OrElse linesSql = "" Then Return payload

            Using cmd As New SqlCommand(linesSql, con)
                cmd.Parameters.AddWithValue("@ID", documentId)
                Using rd As SqlDataReader = cmd.ExecuteReader()
                    While rd.Read()
                        ' Lines are appended in the order the lines query returns them, which
                        ' follows its ROW_NUMBER ordering.
                        payload.Lines.Add(New BranchDocRepLinePayload With {
                            .LineNo = Convert.ToInt32(rd("LineNo")),
                            .ProductID = Convert.ToInt32(rd("ProductID")),
                            .ProductCode = Convert.ToString(rd("ProductCode")).Trim(),
                            .ProductName = Convert.ToString(rd("ProductName")).Trim(),
                            .Description = Convert.ToString(rd("Description")).Trim(),
                            .Qty = Convert.ToDecimal(rd("Qty")),
                            .Price = Convert.ToDecimal(rd("Price")),
                            .LineTotal = Convert.ToDecimal(rd("LineTotal"))
                        })
                    End While
                End Using
            End Using
        End Using
        Return payload
    End Function

#End Region

#Region "Apply Payload"

    ''' <summary>
    ''' Creates the replica header and line tables and their indexes when they are missing, then
    ''' caches the connection string so later calls skip the database round trip. The check and the
    ''' add are separate locked steps, so concurrent first calls may each run the script; every
    ''' statement in it checks for existence first. Returns True or throws.
    ''' </summary>
    Public Function EnsureBranchDocRepSchema(connectionString As String) As Boolean
        SyncLock _schemaReady
            If _schemaReady.Contains(connectionString) Then Return True
        End SyncLock
        Using con As New SqlConnection(connectionString)
            con.Open()
            ' The unique index on (SourceWarehouseID, DocType, SourceDocumentID) matches the
            ' lookup in ApplyBranchDocRepPayload, and that lookup depends on it to find each
            ' source document's single replica row.
            Using cmd As New SqlCommand("
IF OBJECT_ID(N'dbo.RepBranchDocHeader', N'U') IS NULL
    CREATE TABLE dbo.RepBranchDocHeader
    (
        RepDocID INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
        DocType NVARCHAR(30) NOT NULL,
        SourceWarehouseID INT NOT NULL,
        SourceWarehouseName NVARCHAR(100) NULL,
        SourceDocumentID INT NOT NULL,
        DocNo NVARCHAR(100) NULL,
        DocDate DATETIME NULL,
        PartyCode NVARCHAR(50) NULL,
        PartyName NVARCHAR(200) NULL,
        Amount DECIMAL(18,4) NOT NULL CONSTRAINT DF_RepBranchDocHeader_Amount DEFAULT(0),
        PaymentMode NVARCHAR(50) NULL,
        AccountName NVARCHAR(150) NULL,
        EmployeeID INT NULL,
        Notes NVARCHAR(1000) NULL,
        IsDeleted BIT NOT NULL CONSTRAINT DF_RepBranchDocHeader_IsDeleted DEFAULT(0),
        SourceChangedAt DATETIME NULL,
        CreatedAt DATETIME NOT NULL CONSTRAINT DF_RepBranchDocHeader_CreatedAt DEFAULT(GETDATE()),
        UpdatedAt DATETIME NOT NULL CONSTRAINT DF_RepBranchDocHeader_UpdatedAt DEFAULT(GETDATE())
    );

IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name = N'UX_RepBranchDocHeader_Source' AND object_id = OBJECT_ID(N'dbo.RepBranchDocHeader'))
    CREATE UNIQUE INDEX UX_RepBranchDocHeader_Source ON dbo.RepBranchDocHeader(SourceWarehouseID, DocType, SourceDocumentID);

IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name = N'IX_RepBranchDocHeader_Date' AND object_id = OBJECT_ID(N'dbo.RepBranchDocHeader'))
    CREATE INDEX IX_RepBranchDocHeader_Date ON dbo.RepBranchDocHeader(DocType, DocDate, SourceWarehouseID) INCLUDE (Amount, IsDeleted);

IF OBJECT_ID(N'dbo.RepBranchDocLine', N'U') IS NULL
    CREATE TABLE dbo.RepBranchDocLine
    (
        RepDocLineID INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
        RepDocID INT NOT NULL,
        [LineNo] INT NOT NULL,
        ProductID INT NULL,
        ProductCode NVARCHAR(100) NULL,
        ProductName NVARCHAR(200) NULL,
        Description NVARCHAR(400) NULL,
        Qty DECIMAL(18,4) NOT NULL CONSTRAINT DF_RepBranchDocLine_Qty DEFAULT(0),
        Price DECIMAL(18,4) NOT NULL CONSTRAINT DF_RepBranchDocLine_Price DEFAULT(0),
        LineTotal DECIMAL(18,4) NOT NULL CONSTRAINT DF_RepBranchDocLine_LineTotal DEFAULT(0)
    );

IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name = N'IX_RepBranchDocLine_Doc' AND object_id = OBJECT_ID(N'dbo.RepBranchDocLine'))
    CREATE INDEX IX_RepBranchDocLine_Doc ON dbo.RepBranchDocLine(RepDocID, [LineNo]);", con)
                ' If the script throws, the connection string is not cached, so the next call
                ' tries again.
                cmd.ExecuteNonQuery()
            End Using
        End Using
        SyncLock _schemaReady
            _schemaReady.Add(connectionString)
        End SyncLock
        Return True
    End Function

    ''' <summary>
    ''' Returns False for JSON that cannot be parsed or lacks a document id, warehouse id or
    ''' DocType. Returns True when the change is committed or skipped as stale. After a database
    ''' error it rolls back and rethrows. Header and lines change together in one transaction.
    ''' </summary>
    Public Function ApplyBranchDocRepPayload(connectionString As String, payloadJson As String) As Boolean
        Dim payload As BranchDocRepPayload = Nothing
        Try
            payload = JsonConvert.DeserializeObject(Of BranchDocRepPayload)(payloadJson)
        Catch
            payload = Nothing
        End Try
        If payload Is Nothing OrElse payload.SourceDocumentID <= 0 OrElse payload.SourceWarehouseID <= 0 OrElse payload.DocType = "" Then Return False

        ' The return value is not checked because the method either returns True or throws.
        EnsureBranchDocRepSchema(connectionString)

        Using con As New SqlConnection(connectionString)
            con.Open()
            Using tx As SqlTransaction = con.BeginTransaction()
                Try
                    Dim repId As Integer = 0
                    Dim existingChangedAt As DateTime? = Nothing
                    ' UPDLOCK with HOLDLOCK keeps the key range locked until commit, so a
                    ' concurrent apply for the same document waits here instead of both finding no
                    ' row and inserting.
                    Using cmdSel As New SqlCommand("SELECT TOP 1 RepDocID, SourceChangedAt FROM dbo.RepBranchDocHeader WITH (UPDLOCK, HOLDLOCK) WHERE SourceWarehouseID=@W AND DocType=@T AND SourceDocumentID=@D", con, tx)
                        cmdSel.Parameters.AddWithValue("@W", payload.SourceWarehouseID)
                        cmdSel.Parameters.AddWithValue("@T", payload.DocType)
                        cmdSel.Parameters.AddWithValue("@D", payload.SourceDocumentID)
                        Using rd = cmdSel.ExecuteReader()
                            If rd.Read() Then
                                repId = Convert.ToInt32(rd(0))
                                If Not rd(1) Is DBNull.Value Then existingChangedAt = Convert.ToDateTime(rd(1))
                            End If
                        End Using
                    End Using

                    ' Drops changes older than the stored one. For example, stored 10:05 and
                    ' incoming 10:00 is skipped, yet still returns True so the entry counts as
                    ' delivered. Equal times, or a missing time on either side, are applied.
                    If repId > 0 AndAlso existingChangedAt.HasValue AndAlso payload.SourceChangedAt.HasValue AndAlso existingChangedAt.Value > payload.SourceChangedAt.Value Then
                        tx.Commit()
                        Return True
                    End If

                    ' A deletion only flags the header and leaves its lines in place. A deletion
                    ' for a document never received inserts nothing.
                    If payload.IsDeleted Then
                        If repId > 0 Then
                            Using cmd As New SqlCommand("UPDATE dbo.RepBranchDocHeader SET IsDeleted=1, SourceChangedAt=@C, UpdatedAt=GETDATE() WHERE RepDocID=@ID", con, tx)
                                cmd.Parameters.AddWithValue("@C", If(payload.SourceChangedAt.HasValue, CObj(payload.SourceChangedAt.Value), DBNull.Value))
                                cmd.Parameters.AddWithValue("@ID", repId)
                                cmd.ExecuteNonQuery()
                            End Using
                        End If
                        tx.Commit()
                        Return True
                    End If

                    Dim sql As String
                    ' The update resets IsDeleted to 0, so a document that reappears after a
                    ' tombstone is restored. SELECT @ID lets ExecuteScalar return the id for
                    ' updates as it does for inserts.
                    If repId > 0 Then
                        sql = "
UPDATE dbo.RepBranchDocHeader SET SourceWarehouseName=@WN, DocNo=@No, DocDate=@Date, PartyCode=@PC, PartyName=@PN, Amount=@Amount,
    PaymentMode=@PM, AccountName=@AN, EmployeeID=@E, Notes=@Notes, IsDeleted=0, SourceChangedAt=@C, UpdatedAt=GETDATE()
WHERE RepDocID=@ID; SELECT @ID;"
                    Else
                        sql = "
INSERT INTO dbo.RepBranchDocHeader (DocType, SourceWarehouseID, SourceWarehouseName, SourceDocumentID, DocNo, DocDate, PartyCode, PartyName, Amount, PaymentMode, AccountName, EmployeeID, Notes, IsDeleted, SourceChangedAt)
VALUES (@T, @W, @WN, @D, @No, @Date, @PC, @PN, @Amount, @PM, @AN, @E, @Notes, 0, @C);
SELECT CAST(SCOPE_IDENTITY() AS INT);"
                    End If
                    ' One parameter set serves both statements, and each statement refers only to
                    ' the parameters it needs.
                    Using cmd As New SqlCommand(sql, con, tx)
                        cmd.Parameters.AddWithValue("@ID", repId)
                        cmd.Parameters.AddWithValue("@T", payload.DocType)
                        cmd.Parameters.AddWithValue("@W", payload.SourceWarehouseID)
                        ' Text trims each value and cuts it to the matching column width, so
                        ' over-long source strings never fail the write.
                        cmd.Parameters.AddWithValue("@WN", Text(payload.SourceWarehouseName, 100))
                        cmd.Parameters.AddWithValue("@D", payload.SourceDocumentID)
                        cmd.Parameters.AddWithValue("@No", Text(payload.DocNo, 100))
                        cmd.Parameters.AddWithValue("@Date", If(payload.DocDate.HasValue, CObj(payload.DocDate.Value), DBNull.Value))
                        cmd.Parameters.AddWithValue("@PC", Text(payload.PartyCode, 50))
                        cmd.Parameters.AddWithValue("@PN", Text(payload.PartyName, 200))
                        cmd.Parameters.AddWithValue("@Amount", payload.Amount)
                        cmd.Parameters.AddWithValue("@PM", Text(payload.PaymentMode, 50))
                        cmd.Parameters.AddWithValue("@AN", Text(payload.AccountName, 150))
                        cmd.Parameters.AddWithValue("@E", payload.EmployeeID)
                        cmd.Parameters.AddWithValue("@Notes", Text(payload.Notes, 1000))
                        cmd.Parameters.AddWithValue("@C", If(payload.SourceChangedAt.HasValue, CObj(payload.SourceChangedAt.Value), DBNull.Value))
                        repId = Convert.ToInt32(cmd.ExecuteScalar())
                    End Using

                    ' Lines are replaced as a whole. If a document had 3 lines and now has 2,
                    ' deleting first removes the third instead of leaving it behind.
                    Using cmdDelLines As New SqlCommand("DELETE FROM dbo.RepBranchDocLine WHERE RepDocID=@ID", con, tx)
                        cmdDelLines.Parameters.AddWithValue("@ID", repId)
                        cmdDelLines.ExecuteNonQuery()
                    End Using
                    For Each ln In payload.Lines
                        Using cmd As New SqlCommand("
INSERT INTO dbo.RepBranchDocLine (RepDocID, [LineNo], ProductID, ProductCode, ProductName, Description, Qty, Price, LineTotal)
VALUES (@ID, @L, @P, @PC, @PN, @Desc, @Q, @Price, @Total)", con, tx)
                            cmd.Parameters.AddWithValue("@ID", repId)
                            cmd.Parameters.AddWithValue("@L", ln.LineNo)
                            ' ProductID 0, as on expense lines, is stored as NULL.
                            cmd.Parameters.AddWithValue("@P", If(ln.ProductID > 0, CObj(ln.ProductID), DBNull.Value))
                            cmd.Parameters.AddWithValue("@PC", Text(ln.ProductCode, 100))
                            cmd.Parameters.AddWithValue("@PN", Text(ln.ProductName, 200))
                            cmd.Parameters.AddWithValue("@Desc", Text(ln.Description, 400))
                            cmd.Parameters.AddWithValue("@Q", ln.Qty)
                            cmd.Parameters.AddWithValue("@Price", ln.Price)
                            cmd.Parameters.AddWithValue("@Total", ln.LineTotal)
                            cmd.ExecuteNonQuery()
                        End Using
                    Next

                    tx.Commit()
                    Return True
                Catch
                    tx.Rollback()
                    Throw
                End Try
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Blank or Nothing input becomes DBNull so the nullable columns hold NULL rather than "".
    ''' Longer text is trimmed, then cut, so "  ABCD " with maxLength 3 gives "ABC".
    ''' </summary>
    Private Function Text(value As String, maxLength As Integer) As Object
        Dim t As String = If(value, "").Trim()
        If t = "" Then Return DBNull.Value
        If t.Length > maxLength Then t = t.Substring(0, maxLength)
        Return t
    End Function

#End Region

End Module
