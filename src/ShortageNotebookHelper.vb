' Keeps a "shortage notebook" of products that need restocking in SQL Server, recorded per product
' and per optional warehouse, with a table of products the user has hidden from it. Every public
' entry point first calls EnsureShortageNotebookSchema, which creates or extends the tables, and
' then works on its own connection. Add and Save both look up the newest open row for the same
' product and warehouse scope through FindOpenEntryId, update it when found, and otherwise insert
' through InsertShortageNotebookEntry, so a scope normally holds one open row. Rows are closed by
' hand, by a received purchase that covers the requested quantity, or by dismissing the product.
' The dismissal table feeds a SQL filter that other queries append.
Imports System.Data.SqlClient

Public Module ShortageNotebookHelper

    ''' <summary>
    ''' Holds the values read by GetShortageProductSnapshot for one product: code, name, stock
    ''' converted to the larger unit, and reorder point. AddProductToShortageNotebook uses it to
    ''' fill the row and derive the reason flags.
    ''' </summary>
    Private NotInheritable Class ShortageProductSnapshot
        Public Property ProductCode As String
        Public Property ProductName As String
        Public Property CurrentQty As Decimal
        Public Property ReorderPoint As Decimal
    End Class

    ''' <summary>
    ''' Returns True only when the two prerequisite schemas and this module's DDL batch all succeed.
    ''' The DDL is idempotent, so running it on every call is harmless. It creates the table and
    ''' index when they are missing, adds any column an older table lacks, adds LastPurchaseID only
    ''' through ALTER, and creates the dismissal table.
    ''' </summary>
    Public Function EnsureShortageNotebookSchema(connectionString As String) As Boolean
        Try
            ' StockMovement must exist because the snapshot, purchase and dismissal queries all
            ' read it; a False from either helper stops the work here.
            If Not StockMovementHelper.EnsureStockMovementSchema(connectionString) Then Return False
            If Not WarehouseHelper.EnsureWarehouseSchema(connectionString) Then Return False

            Using con As New SqlConnection(connectionString)
                con.Open()

                ' Each ALTER that adds a NOT NULL column supplies a DEFAULT, so SQL Server fills
                ' existing rows with 0 or GETDATE(). The _2 constraint names differ from the ones
                ' in CREATE TABLE. The index check runs outside the CREATE block, so a table that
                ' exists without the index still gets it.
                Dim ddl As String =
"IF OBJECT_ID(N'dbo.ShortageNotebook', N'U') IS NULL" & vbLf &
"BEGIN" & vbLf &
"    CREATE TABLE dbo.ShortageNotebook" & vbLf &
"    (" & vbLf &
"        EntryID INT IDENTITY(1,1) NOT NULL PRIMARY KEY," & vbLf &
"        ProductID INT NOT NULL," & vbLf &
"        ProductCode NVARCHAR(50) NULL," & vbLf &
"        ProductName NVARCHAR(200) NULL," & vbLf &
"        WarehouseID INT NULL," & vbLf &
"        WarehouseName NVARCHAR(100) NULL," & vbLf &
"        ReasonNoStock BIT NOT NULL CONSTRAINT DF_ShortageNotebook_ReasonNoStock DEFAULT(0)," & vbLf &
"        ReasonReorder BIT NOT NULL CONSTRAINT DF_ShortageNotebook_ReasonReorder DEFAULT(0)," & vbLf &
"        ReasonManual BIT NOT NULL CONSTRAINT DF_ShortageNotebook_ReasonManual DEFAULT(0)," & vbLf &
"        OrderedFromSupplier BIT NOT NULL CONSTRAINT DF_ShortageNotebook_Ordered DEFAULT(0)," & vbLf &
"        RequestedQty DECIMAL(18,4) NOT NULL CONSTRAINT DF_ShortageNotebook_RequestedQty DEFAULT(0)," & vbLf &
"        ReceivedQty DECIMAL(18,4) NOT NULL CONSTRAINT DF_ShortageNotebook_ReceivedQty DEFAULT(0)," & vbLf &
"        CurrentQtySnapshot DECIMAL(18,4) NOT NULL CONSTRAINT DF_ShortageNotebook_CurrentQty DEFAULT(0)," & vbLf &
"        ReorderPointSnapshot DECIMAL(18,4) NOT NULL CONSTRAINT DF_ShortageNotebook_Reorder DEFAULT(0)," & vbLf &
"        AvgDailyConsumptionSnapshot DECIMAL(18,4) NOT NULL CONSTRAINT DF_ShortageNotebook_Consumption DEFAULT(0)," & vbLf &
"        SupplierName NVARCHAR(150) NULL," & vbLf &
"        Notes NVARCHAR(1000) NULL," & vbLf &
"        SourceForm NVARCHAR(100) NULL," & vbLf &
"        SourceDocumentNo NVARCHAR(100) NULL," & vbLf &
"        CreatedAt DATETIME NOT NULL CONSTRAINT DF_ShortageNotebook_CreatedAt DEFAULT(GETDATE())," & vbLf &
"        CreatedBy NVARCHAR(100) NULL," & vbLf &
"        UpdatedAt DATETIME NULL," & vbLf &
"        UpdatedBy NVARCHAR(100) NULL," & vbLf &
"        ClosedAt DATETIME NULL," & vbLf &
"        ClosedBy NVARCHAR(100) NULL," & vbLf &
"        IsClosed BIT NOT NULL CONSTRAINT DF_ShortageNotebook_IsClosed DEFAULT(0)" & vbLf &
"    );" & vbLf &
"" & vbLf &
"    CREATE INDEX IX_ShortageNotebook_ProductWarehouseOpen" & vbLf &
"        ON dbo.ShortageNotebook(ProductID, WarehouseID, IsClosed, EntryID DESC);" & vbLf &
"END;" & vbLf &
"" & vbLf &
"IF COL_LENGTH('dbo.ShortageNotebook', 'ProductCode') IS NULL" & vbLf &
"    ALTER TABLE dbo.ShortageNotebook ADD ProductCode NVARCHAR(50) NULL;" & vbLf &
"IF COL_LENGTH('dbo.ShortageNotebook', 'ProductName') IS NULL" & vbLf &
"    ALTER TABLE dbo.ShortageNotebook ADD ProductName NVARCHAR(200) NULL;" & vbLf &
"IF COL_LENGTH('dbo.ShortageNotebook', 'WarehouseID') IS NULL" & vbLf &
"    ALTER TABLE dbo.ShortageNotebook ADD WarehouseID INT NULL;" & vbLf &
"IF COL_LENGTH('dbo.ShortageNotebook', 'WarehouseName') IS NULL" & vbLf &
"    ALTER TABLE dbo.ShortageNotebook ADD WarehouseName NVARCHAR(100) NULL;" & vbLf &
"IF COL_LENGTH('dbo.ShortageNotebook', 'ReasonNoStock') IS NULL" & vbLf &
"BEGIN" & vbLf &
"    ALTER TABLE dbo.ShortageNotebook ADD ReasonNoStock BIT NOT NULL CONSTRAINT DF_ShortageNotebook_ReasonNoStock_2 DEFAULT(0);" & vbLf &
"END;" & vbLf &
"IF COL_LENGTH('dbo.ShortageNotebook', 'ReasonReorder') IS NULL" & vbLf &
"BEGIN" & vbLf &
"    ALTER TABLE dbo.ShortageNotebook ADD ReasonReorder BIT NOT NULL CONSTRAINT DF_ShortageNotebook_ReasonReorder_2 DEFAULT(0);" & vbLf &
"END;" & vbLf &
"IF COL_LENGTH('dbo.ShortageNotebook', 'ReasonManual') IS NULL" & vbLf &
"BEGIN" & vbLf &
"    ALTER TABLE dbo.ShortageNotebook ADD ReasonManual BIT NOT NULL CONSTRAINT DF_ShortageNotebook_ReasonManual_2 DEFAULT(0);" & vbLf &
"END;" & vbLf &
"IF COL_LENGTH('dbo.ShortageNotebook', 'OrderedFromSupplier') IS NULL" & vbLf &
"BEGIN" & vbLf &
"    ALTER TABLE dbo.ShortageNotebook ADD OrderedFromSupplier BIT NOT NULL CONSTRAINT DF_ShortageNotebook_Ordered_2 DEFAULT(0);" & vbLf &
"END;" & vbLf &
"IF COL_LENGTH('dbo.ShortageNotebook', 'RequestedQty') IS NULL" & vbLf &
"BEGIN" & vbLf &
"    ALTER TABLE dbo.ShortageNotebook ADD RequestedQty DECIMAL(18,4) NOT NULL CONSTRAINT DF_ShortageNotebook_RequestedQty_2 DEFAULT(0);" & vbLf &
"END;" & vbLf &
"IF COL_LENGTH('dbo.ShortageNotebook', 'ReceivedQty') IS NULL" & vbLf &
"BEGIN" & vbLf &
"    ALTER TABLE dbo.ShortageNotebook ADD ReceivedQty DECIMAL(18,4) NOT NULL CONSTRAINT DF_ShortageNotebook_ReceivedQty_2 DEFAULT(0);" & vbLf &
"END;" & vbLf &
"IF COL_LENGTH('dbo.ShortageNotebook', 'CurrentQtySnapshot') IS NULL" & vbLf &
"BEGIN" & vbLf &
"    ALTER TABLE dbo.ShortageNotebook ADD CurrentQtySnapshot DECIMAL(18,4) NOT NULL CONSTRAINT DF_ShortageNotebook_CurrentQty_2 DEFAULT(0);" & vbLf &
"END;" & vbLf &
"IF COL_LENGTH('dbo.ShortageNotebook', 'ReorderPointSnapshot') IS NULL" & vbLf &
"BEGIN" & vbLf &
"    ALTER TABLE dbo.ShortageNotebook ADD ReorderPointSnapshot DECIMAL(18,4) NOT NULL CONSTRAINT DF_ShortageNotebook_Reorder_2 DEFAULT(0);" & vbLf &
"END;" & vbLf &
"IF COL_LENGTH('dbo.ShortageNotebook', 'AvgDailyConsumptionSnapshot') IS NULL" & vbLf &
"BEGIN" & vbLf &
"    ALTER TABLE dbo.ShortageNotebook ADD AvgDailyConsumptionSnapshot DECIMAL(18,4) NOT NULL CONSTRAINT DF_ShortageNotebook_Consumption_2 DEFAULT(0);" & vbLf &
"END;" & vbLf &
"IF COL_LENGTH('dbo.ShortageNotebook', 'SupplierName') IS NULL" & vbLf &
"    ALTER TABLE dbo.ShortageNotebook ADD SupplierName NVARCHAR(150) NULL;" & vbLf &
"IF COL_LENGTH('dbo.ShortageNotebook', 'Notes') IS NULL" & vbLf &
"    ALTER TABLE dbo.ShortageNotebook ADD Notes NVARCHAR(1000) NULL;" & vbLf &
"IF COL_LENGTH('dbo.ShortageNotebook', 'SourceForm') IS NULL" & vbLf &
"    ALTER TABLE dbo.ShortageNotebook ADD SourceForm NVARCHAR(100) NULL;" & vbLf &
"IF COL_LENGTH('dbo.ShortageNotebook', 'SourceDocumentNo') IS NULL" & vbLf &
"    ALTER TABLE dbo.ShortageNotebook ADD SourceDocumentNo NVARCHAR(100) NULL;" & vbLf &
"IF COL_LENGTH('dbo.ShortageNotebook', 'CreatedAt') IS NULL" & vbLf &
"BEGIN" & vbLf &
"    ALTER TABLE dbo.ShortageNotebook ADD CreatedAt DATETIME NOT NULL CONSTRAINT DF_ShortageNotebook_CreatedAt_2 DEFAULT(GETDATE());" & vbLf &
"END;" & vbLf &
"IF COL_LENGTH('dbo.ShortageNotebook', 'CreatedBy') IS NULL" & vbLf &
"    ALTER TABLE dbo.ShortageNotebook ADD CreatedBy NVARCHAR(100) NULL;" & vbLf &
"IF COL_LENGTH('dbo.ShortageNotebook', 'UpdatedAt') IS NULL" & vbLf &
"    ALTER TABLE dbo.ShortageNotebook ADD UpdatedAt DATETIME NULL;" & vbLf &
"IF COL_LENGTH('dbo.ShortageNotebook', 'UpdatedBy') IS NULL" & vbLf &
"    ALTER TABLE dbo.ShortageNotebook ADD UpdatedBy NVARCHAR(100) NULL;" & vbLf &
"IF COL_LENGTH('dbo.ShortageNotebook', 'ClosedAt') IS NULL" & vbLf &
"    ALTER TABLE dbo.ShortageNotebook ADD ClosedAt DATETIME NULL;" & vbLf &
"IF COL_LENGTH('dbo.ShortageNotebook', 'ClosedBy') IS NULL" & vbLf &
"    ALTER TABLE dbo.ShortageNotebook ADD ClosedBy NVARCHAR(100) NULL;" & vbLf &
"IF COL_LENGTH('dbo.ShortageNotebook', 'IsClosed') IS NULL" & vbLf &
"BEGIN" & vbLf &
"    ALTER TABLE dbo.ShortageNotebook ADD IsClosed BIT NOT NULL CONSTRAINT DF_ShortageNotebook_IsClosed_2 DEFAULT(0);" & vbLf &
"END;" & vbLf &
"-- آخر فاتورة شراء اتسجلت كمياتها في السطر، علشان نفس الفاتورة ما تتحسبش مرتين." & vbLf &
"IF COL_LENGTH('dbo.ShortageNotebook', 'LastPurchaseID') IS NULL" & vbLf &
"    ALTER TABLE dbo.ShortageNotebook ADD LastPurchaseID INT NULL;" & vbLf &
"" & vbLf &
"IF NOT EXISTS (" & vbLf &
"    SELECT 1" & vbLf &
"    FROM sys.indexes" & vbLf &
"    WHERE name = 'IX_ShortageNotebook_ProductWarehouseOpen'" & vbLf &
"      AND object_id = OBJECT_ID(N'dbo.ShortageNotebook')" & vbLf &
")" & vbLf &
"BEGIN" & vbLf &
"    CREATE INDEX IX_ShortageNotebook_ProductWarehouseOpen" & vbLf &
"        ON dbo.ShortageNotebook(ProductID, WarehouseID, IsClosed, EntryID DESC);" & vbLf &
"END;" & vbLf &
"" & vbLf &
"-- أصناف اتحذفت من الكشكول: تختفي لحد ما يدخلها رصيد جديد بعد الحذف." & vbLf &
"IF OBJECT_ID(N'dbo.ShortageNotebookDismissed', N'U') IS NULL" & vbLf &
"BEGIN" & vbLf &
"    CREATE TABLE dbo.ShortageNotebookDismissed" & vbLf &
"    (" & vbLf &
"        DismissID INT IDENTITY(1,1) NOT NULL PRIMARY KEY," & vbLf &
"        ProductID INT NOT NULL," & vbLf &
"        WarehouseID INT NULL," & vbLf &
"        LastMovementID BIGINT NOT NULL CONSTRAINT DF_ShortageNotebookDismissed_LastMovement DEFAULT(0)," & vbLf &
"        DismissedAt DATETIME NOT NULL CONSTRAINT DF_ShortageNotebookDismissed_At DEFAULT(GETDATE())," & vbLf &
"        DismissedBy NVARCHAR(100) NULL" & vbLf &
"    );" & vbLf &
"" & vbLf &
"    CREATE INDEX IX_ShortageNotebookDismissed_Product" & vbLf &
"        ON dbo.ShortageNotebookDismissed(ProductID, WarehouseID);" & vbLf &
"END;"

                ' The whole batch runs as one command on one open connection. A failure in any
                ' statement lands in the Catch below.
                Using cmd As New SqlCommand(ddl, con)
                    cmd.ExecuteNonQuery()
                End Using
            End Using

            Return True
        Catch ex As Exception
            ' Failures are reported to the user in a message box, and the False return makes every
            ' caller return 0 or False without touching data.
            MessageBox.Show("تعذر تجهيز جدول كشكول النواقص." & vbCrLf & ex.Message,
                            "كشكول النواقص",
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Prefers the user name shown on the open main menu form and falls back to the Windows account
    ''' name when the form is not open, its label is blank, or reading it throws.
    ''' </summary>
    Public Function GetShortageNotebookCurrentUserName() As String
        Dim userName As String = ""

        Try
            ' TryCast yields Nothing when no form with that name is open, so the fallback below
            ' applies.
            Dim mainMenu As frmMainMenu = TryCast(Application.OpenForms("frmMainMenu"), frmMainMenu)
            If mainMenu IsNot Nothing Then
                ' Concatenating with "" turns a Nothing label text into an empty string before
                ' Trim.
                userName = (mainMenu.lblUser.Text & "").Trim()
            End If
        Catch
            userName = ""
        End Try

        If String.IsNullOrWhiteSpace(userName) Then
            userName = Environment.UserName
        End If

        Return userName
    End Function

    ''' <summary>
    ''' Adds a product by hand and returns its open EntryID, or 0 when the product ID is not
    ''' positive, the schema fails, or the product is not found. Stock and reorder point are read
    ''' fresh from the database, not taken from the caller. An existing open row for the same scope
    ''' is refreshed instead of duplicated, and its requested, received and ordered values stay as
    ''' they are.
    ''' </summary>
    Public Function AddProductToShortageNotebook(
        connectionString As String,
        productId As Integer,
        warehouseId As Integer?,
        warehouseName As String,
        currentUserName As String,
        sourceForm As String,
        sourceDocumentNo As String,
        Optional notes As String = "") As Integer

        If productId <= 0 Then
            Return 0
        End If

        If Not EnsureShortageNotebookSchema(connectionString) Then
            Return 0
        End If

        ' The snapshot uses a separate connection, opened before the lookup connection below. The
        ' row read and the later find-or-insert are not wrapped in one transaction.
        Dim snapshot = GetShortageProductSnapshot(connectionString, productId, warehouseId)
        If snapshot Is Nothing Then
            Return 0
        End If

        Using con As New SqlConnection(connectionString)
            con.Open()

            ' A match needs the same ProductID, IsClosed = 0, and the same warehouse scope, where
            ' NULL matches only NULL.
            Dim existingId = FindOpenEntryId(con, productId, warehouseId)
            If existingId > 0 Then
                ' Empty SourceForm or SourceDocumentNo keeps the stored value. A non-empty note is
                ' appended on a new CRLF line, or replaces a blank note, and the result is cut to
                ' 1000 characters. For example, "a" plus a new note "b" stores "a", CRLF, "b".
                Dim updateSql As String =
"UPDATE dbo.ShortageNotebook" & vbLf &
"SET ProductCode = @ProductCode," & vbLf &
"    ProductName = @ProductName," & vbLf &
"    WarehouseName = @WarehouseName," & vbLf &
"    ReasonNoStock = @ReasonNoStock," & vbLf &
"    ReasonReorder = @ReasonReorder," & vbLf &
"    ReasonManual = 1," & vbLf &
"    CurrentQtySnapshot = @CurrentQtySnapshot," & vbLf &
"    ReorderPointSnapshot = @ReorderPointSnapshot," & vbLf &
"    UpdatedAt = GETDATE()," & vbLf &
"    UpdatedBy = @UpdatedBy," & vbLf &
"    SourceForm = CASE WHEN @SourceForm = '' THEN SourceForm ELSE @SourceForm END," & vbLf &
"    SourceDocumentNo = CASE WHEN @SourceDocumentNo = '' THEN SourceDocumentNo ELSE @SourceDocumentNo END," & vbLf &
"    Notes = LEFT(CASE" & vbLf &
"                WHEN @Notes = '' THEN Notes" & vbLf &
"                WHEN ISNULL(Notes, '') = '' THEN @Notes" & vbLf &
"                ELSE Notes + CHAR(13) + CHAR(10) + @Notes" & vbLf &
"            END, 1000)" & vbLf &
"WHERE EntryID = @EntryID"

                Using cmd As New SqlCommand(updateSql, con)
                    cmd.Parameters.AddWithValue("@EntryID", existingId)
                    cmd.Parameters.AddWithValue("@ProductCode", snapshot.ProductCode)
                    cmd.Parameters.AddWithValue("@ProductName", snapshot.ProductName)
                    cmd.Parameters.AddWithValue("@WarehouseName", NullIfWhitespace(warehouseName))
                    ' The no-stock flag is set at zero or below. For example, a snapshot quantity
                    ' of -2 gives True.
                    cmd.Parameters.AddWithValue("@ReasonNoStock", snapshot.CurrentQty <= 0D)
                    ' The reorder flag needs a positive reorder point and stock at or under it.
                    ' Quantity 3 with reorder point 5 gives True, quantity 6 gives False, and
                    ' reorder point 0 always gives False.
                    cmd.Parameters.AddWithValue("@ReasonReorder", snapshot.ReorderPoint > 0D AndAlso snapshot.CurrentQty <= snapshot.ReorderPoint)
                    cmd.Parameters.AddWithValue("@CurrentQtySnapshot", snapshot.CurrentQty)
                    cmd.Parameters.AddWithValue("@ReorderPointSnapshot", snapshot.ReorderPoint)
                    cmd.Parameters.AddWithValue("@UpdatedBy", NullIfWhitespace(currentUserName))
                    ' These three values are passed as trimmed strings, never DBNull, because the
                    ' CASE expressions above compare them with ''. A Nothing argument becomes ""
                    ' and keeps the stored column.
                    cmd.Parameters.AddWithValue("@SourceForm", (sourceForm & "").Trim())
                    cmd.Parameters.AddWithValue("@SourceDocumentNo", (sourceDocumentNo & "").Trim())
                    cmd.Parameters.AddWithValue("@Notes", (notes & "").Trim())
                    cmd.ExecuteNonQuery()
                End Using

                Return existingId
            End If

            ' A new row from this path is always marked manual, with ordered False, requested,
            ' received and consumption at 0, and no supplier.
            Return InsertShortageNotebookEntry(con, productId, snapshot.ProductCode, snapshot.ProductName,
                                               warehouseId, warehouseName,
                                               snapshot.CurrentQty <= 0D,
                                               snapshot.ReorderPoint > 0D AndAlso snapshot.CurrentQty <= snapshot.ReorderPoint,
                                               True,
                                               snapshot.CurrentQty,
                                               snapshot.ReorderPoint,
                                               0D,
                                               False,
                                               0D,
                                               0D,
                                               "",
                                               notes,
                                               currentUserName,
                                               sourceForm,
                                               sourceDocumentNo)
        End Using
    End Function

    ''' <summary>
    ''' Writes the caller's full set of values and returns the EntryID, or 0 on a bad product ID or
    ''' schema failure. Unlike AddProductToShortageNotebook, it overwrites every column of an
    ''' existing open row. A blank supplier, note, source or name therefore clears the stored value
    ''' to NULL instead of keeping it.
    ''' </summary>
    Public Function SaveShortageNotebookEntry(
        connectionString As String,
        productId As Integer,
        productCode As String,
        productName As String,
        warehouseId As Integer?,
        warehouseName As String,
        reasonNoStock As Boolean,
        reasonReorder As Boolean,
        reasonManual As Boolean,
        currentQtySnapshot As Decimal,
        reorderPointSnapshot As Decimal,
        avgDailyConsumptionSnapshot As Decimal,
        orderedFromSupplier As Boolean,
        requestedQty As Decimal,
        receivedQty As Decimal,
        supplierName As String,
        notes As String,
        currentUserName As String,
        sourceForm As String,
        sourceDocumentNo As String) As Integer

        If productId <= 0 Then
            Return 0
        End If

        If Not EnsureShortageNotebookSchema(connectionString) Then
            Return 0
        End If

        ' Negative quantities are clamped to 0 before either the update or the insert. For
        ' example, -5 is stored as 0.
        requestedQty = Math.Max(0D, requestedQty)
        receivedQty = Math.Max(0D, receivedQty)

        Using con As New SqlConnection(connectionString)
            con.Open()

            ' The update targets only the newest open row in the exact warehouse scope. Closed
            ' rows are never edited here, so saving after a close inserts a new row.
            Dim existingId = FindOpenEntryId(con, productId, warehouseId)
            If existingId > 0 Then
                Dim updateSql As String =
"UPDATE dbo.ShortageNotebook" & vbLf &
"SET ProductCode = @ProductCode," & vbLf &
"    ProductName = @ProductName," & vbLf &
"    WarehouseName = @WarehouseName," & vbLf &
"    ReasonNoStock = @ReasonNoStock," & vbLf &
"    ReasonReorder = @ReasonReorder," & vbLf &
"    ReasonManual = @ReasonManual," & vbLf &
"    OrderedFromSupplier = @OrderedFromSupplier," & vbLf &
"    RequestedQty = @RequestedQty," & vbLf &
"    ReceivedQty = @ReceivedQty," & vbLf &
"    CurrentQtySnapshot = @CurrentQtySnapshot," & vbLf &
"    ReorderPointSnapshot = @ReorderPointSnapshot," & vbLf &
"    AvgDailyConsumptionSnapshot = @AvgDailyConsumptionSnapshot," & vbLf &
"    SupplierName = @SupplierName," & vbLf &
"    Notes = @Notes," & vbLf &
"    SourceForm = @SourceForm," & vbLf &
"    SourceDocumentNo = @SourceDocumentNo," & vbLf &
"    UpdatedAt = GETDATE()," & vbLf &
"    UpdatedBy = @UpdatedBy" & vbLf &
"WHERE EntryID = @EntryID"

                Using cmd As New SqlCommand(updateSql, con)
                    cmd.Parameters.AddWithValue("@EntryID", existingId)
                    ' NullIfWhitespace stores blank text as NULL and trims the rest, for example "
                    ' A1 " becomes "A1".
                    cmd.Parameters.AddWithValue("@ProductCode", NullIfWhitespace(productCode))
                    cmd.Parameters.AddWithValue("@ProductName", NullIfWhitespace(productName))
                    cmd.Parameters.AddWithValue("@WarehouseName", NullIfWhitespace(warehouseName))
                    cmd.Parameters.AddWithValue("@ReasonNoStock", reasonNoStock)
                    cmd.Parameters.AddWithValue("@ReasonReorder", reasonReorder)
                    cmd.Parameters.AddWithValue("@ReasonManual", reasonManual)
                    cmd.Parameters.AddWithValue("@OrderedFromSupplier", orderedFromSupplier)
                    cmd.Parameters.AddWithValue("@RequestedQty", requestedQty)
                    cmd.Parameters.AddWithValue("@ReceivedQty", receivedQty)
                    cmd.Parameters.AddWithValue("@CurrentQtySnapshot", currentQtySnapshot)
                    cmd.Parameters.AddWithValue("@ReorderPointSnapshot", reorderPointSnapshot)
                    cmd.Parameters.AddWithValue("@AvgDailyConsumptionSnapshot", avgDailyConsumptionSnapshot)
                    cmd.Parameters.AddWithValue("@SupplierName", NullIfWhitespace(supplierName))
                    cmd.Parameters.AddWithValue("@Notes", NullIfWhitespace(notes))
                    cmd.Parameters.AddWithValue("@SourceForm", NullIfWhitespace(sourceForm))
                    cmd.Parameters.AddWithValue("@SourceDocumentNo", NullIfWhitespace(sourceDocumentNo))
                    cmd.Parameters.AddWithValue("@UpdatedBy", NullIfWhitespace(currentUserName))
                    cmd.ExecuteNonQuery()
                End Using

                Return existingId
            End If

            ' Reached only when no open row exists in this scope. The clamped quantities and the
            ' caller's flags go straight into the insert.
            Return InsertShortageNotebookEntry(con, productId, productCode, productName,
                                               warehouseId, warehouseName,
                                               reasonNoStock,
                                               reasonReorder,
                                               reasonManual,
                                               currentQtySnapshot,
                                               reorderPointSnapshot,
                                               avgDailyConsumptionSnapshot,
                                               orderedFromSupplier,
                                               requestedQty,
                                               receivedQty,
                                               supplierName,
                                               notes,
                                               currentUserName,
                                               sourceForm,
                                               sourceDocumentNo)
        End Using
    End Function

    ''' <summary>
    ''' Shared insert for Add and Save. It uses the caller's open connection and returns the new
    ''' EntryID. The connection must already be open.
    ''' </summary>
    Private Function InsertShortageNotebookEntry(
        connection As SqlConnection,
        productId As Integer,
        productCode As String,
        productName As String,
        warehouseId As Integer?,
        warehouseName As String,
        reasonNoStock As Boolean,
        reasonReorder As Boolean,
        reasonManual As Boolean,
        currentQtySnapshot As Decimal,
        reorderPointSnapshot As Decimal,
        avgDailyConsumptionSnapshot As Decimal,
        orderedFromSupplier As Boolean,
        requestedQty As Decimal,
        receivedQty As Decimal,
        supplierName As String,
        notes As String,
        currentUserName As String,
        sourceForm As String,
        sourceDocumentNo As String) As Integer

        ' SCOPE_IDENTITY in the same batch returns the identity created by this INSERT, so
        ' ExecuteScalar yields the new EntryID. Columns not listed, such as CreatedAt and
        ' IsClosed, take their defaults of GETDATE() and 0.
        Dim insertSql As String =
"INSERT INTO dbo.ShortageNotebook" & vbLf &
"(" & vbLf &
"    ProductID, ProductCode, ProductName, WarehouseID, WarehouseName," & vbLf &
"    ReasonNoStock, ReasonReorder, ReasonManual," & vbLf &
"    OrderedFromSupplier, RequestedQty, ReceivedQty," & vbLf &
"    CurrentQtySnapshot, ReorderPointSnapshot, AvgDailyConsumptionSnapshot," & vbLf &
"    SupplierName, Notes, SourceForm, SourceDocumentNo, CreatedBy" & vbLf &
")" & vbLf &
"VALUES" & vbLf &
"(" & vbLf &
"    @ProductID, @ProductCode, @ProductName, @WarehouseID, @WarehouseName," & vbLf &
"    @ReasonNoStock, @ReasonReorder, @ReasonManual," & vbLf &
"    @OrderedFromSupplier, @RequestedQty, @ReceivedQty," & vbLf &
"    @CurrentQtySnapshot, @ReorderPointSnapshot, @AvgDailyConsumptionSnapshot," & vbLf &
"    @SupplierName, @Notes, @SourceForm, @SourceDocumentNo, @CreatedBy" & vbLf &
");" & vbLf &
"SELECT SCOPE_IDENTITY();"

        Using cmd As New SqlCommand(insertSql, connection)
            cmd.Parameters.AddWithValue("@ProductID", productId)
            cmd.Parameters.AddWithValue("@ProductCode", NullIfWhitespace(productCode))
            cmd.Parameters.AddWithValue("@ProductName", NullIfWhitespace(productName))
            ' A Nothing warehouse is stored as NULL, which FindOpenEntryId later treats as its own
            ' scope separate from every real warehouse.
            cmd.Parameters.AddWithValue("@WarehouseID", If(warehouseId.HasValue, CObj(warehouseId.Value), DBNull.Value))
            cmd.Parameters.AddWithValue("@WarehouseName", NullIfWhitespace(warehouseName))
            cmd.Parameters.AddWithValue("@ReasonNoStock", reasonNoStock)
            cmd.Parameters.AddWithValue("@ReasonReorder", reasonReorder)
            cmd.Parameters.AddWithValue("@ReasonManual", reasonManual)
            cmd.Parameters.AddWithValue("@OrderedFromSupplier", orderedFromSupplier)
            ' Clamped again so that callers other than Save can never store a negative quantity.
            cmd.Parameters.AddWithValue("@RequestedQty", Math.Max(0D, requestedQty))
            cmd.Parameters.AddWithValue("@ReceivedQty", Math.Max(0D, receivedQty))
            cmd.Parameters.AddWithValue("@CurrentQtySnapshot", currentQtySnapshot)
            cmd.Parameters.AddWithValue("@ReorderPointSnapshot", reorderPointSnapshot)
            cmd.Parameters.AddWithValue("@AvgDailyConsumptionSnapshot", avgDailyConsumptionSnapshot)
            cmd.Parameters.AddWithValue("@SupplierName", NullIfWhitespace(supplierName))
            cmd.Parameters.AddWithValue("@Notes", NullIfWhitespace(notes))
            cmd.Parameters.AddWithValue("@SourceForm", NullIfWhitespace(sourceForm))
            cmd.Parameters.AddWithValue("@SourceDocumentNo", NullIfWhitespace(sourceDocumentNo))
            cmd.Parameters.AddWithValue("@CreatedBy", NullIfWhitespace(currentUserName))

            ' SCOPE_IDENTITY comes back as a decimal, so it is converted to Integer for the
            ' caller.
            Return Convert.ToInt32(Val(cmd.ExecuteScalar()))
        End Using
    End Function

    ''' <summary>
    ''' Marks one entry closed and stamps the closing user into both ClosedBy and UpdatedBy. It
    ''' returns True when a row with that ID exists, and the row's current state is not checked. An
    ''' ID of 0 or less returns False without touching the database.
    ''' </summary>
    Public Function CloseShortageNotebookEntry(connectionString As String, entryId As Integer, currentUserName As String) As Boolean
        If entryId <= 0 OrElse Not EnsureShortageNotebookSchema(connectionString) Then Return False
        Using con As New SqlConnection(connectionString)
            con.Open()
            Using cmd As New SqlCommand("UPDATE dbo.ShortageNotebook" & vbLf &
"SET IsClosed = 1," & vbLf &
"    ClosedAt = GETDATE()," & vbLf &
"    ClosedBy = @ClosedBy," & vbLf &
"    UpdatedAt = GETDATE()," & vbLf &
"    UpdatedBy = @ClosedBy" & vbLf &
"WHERE EntryID = @EntryID", con)
                cmd.Parameters.AddWithValue("@EntryID", entryId)
                cmd.Parameters.AddWithValue("@ClosedBy", NullIfWhitespace(currentUserName))
                ' ExecuteNonQuery counts matched rows, so an unknown EntryID yields False.
                Return cmd.ExecuteNonQuery() > 0
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Adds the quantities booked by one purchase to every open notebook row for the purchased
    ''' products and returns how many rows that purchase closed. It returns 0 for a non-positive
    ''' purchase ID or when the schema fails.
    ''' </summary>
    Public Function ReceivePurchaseIntoShortageNotebook(connectionString As String, purchaseId As Integer, currentUserName As String, invoiceNo As String) As Integer
        If purchaseId <= 0 OrElse Not EnsureShortageNotebookSchema(connectionString) Then Return 0
        ' CROSS APPLY sums the purchase's movements for the row's product and divides by
        ' SmallUnitQty, treating 0 as 1. For example, 24 small units with SmallUnitQty 12 gives
        ' Qty 2. A NULL row warehouse accepts movements from any warehouse. A row closes when
        ' RequestedQty is 0 or below, or when received plus Qty reaches requested: requested 10,
        ' received 4 and Qty 6 gives 10, so it closes. Rows whose LastPurchaseID already equals
        ' this purchase are skipped, so repeating the call does not double the quantity. OUTPUT
        ' collects every updated row, and the final SELECT counts only those now closed.
        Dim sql As String =
"DECLARE @Closed TABLE (EntryID INT);" & vbLf & vbLf &
"UPDATE sn" & vbLf &
"SET ReceivedQty = sn.ReceivedQty + x.Qty," & vbLf &
"    LastPurchaseID = @PurchaseID," & vbLf &
"    IsClosed = CASE WHEN sn.RequestedQty <= 0 OR sn.ReceivedQty + x.Qty >= sn.RequestedQty THEN 1 ELSE 0 END," & vbLf &
"    ClosedAt = CASE WHEN sn.RequestedQty <= 0 OR sn.ReceivedQty + x.Qty >= sn.RequestedQty THEN GETDATE() ELSE sn.ClosedAt END," & vbLf &
"    ClosedBy = CASE WHEN sn.RequestedQty <= 0 OR sn.ReceivedQty + x.Qty >= sn.RequestedQty THEN @User ELSE sn.ClosedBy END," & vbLf &
"    Notes = LEFT(CASE" & vbLf &
"                WHEN ISNULL(sn.Notes, '') = '' THEN @Note" & vbLf &
"                ELSE sn.Notes + CHAR(13) + CHAR(10) + @Note" & vbLf &
"            END, 1000)," & vbLf &
"    UpdatedAt = GETDATE()," & vbLf &
"    UpdatedBy = @User" & vbLf &
"OUTPUT inserted.EntryID INTO @Closed (EntryID)" & vbLf &
"FROM dbo.ShortageNotebook sn" & vbLf &
"CROSS APPLY" & vbLf &
"(" & vbLf &
"    SELECT CAST(SUM(m.SignedQty) AS DECIMAL(18,4)) / ISNULL(NULLIF(MAX(p.SmallUnitQty), 0), 1) AS Qty" & vbLf &
"    FROM dbo.StockMovement m" & vbLf &
"    INNER JOIN dbo.Product p ON p.PID = m.ProductID" & vbLf &
"    WHERE m.ReferenceID = @PurchaseID" & vbLf &
"      AND m.MovementType = @PurchaseType" & vbLf &
"      AND m.ProductID = sn.ProductID" & vbLf &
"      AND (sn.WarehouseID IS NULL OR m.WarehouseID = sn.WarehouseID)" & vbLf &
") x" & vbLf &
"WHERE sn.IsClosed = 0" & vbLf &
"  AND ISNULL(sn.LastPurchaseID, 0) <> @PurchaseID" & vbLf &
"  AND x.Qty > 0;" & vbLf & vbLf &
"SELECT COUNT(*)" & vbLf &
"FROM dbo.ShortageNotebook sn" & vbLf &
"INNER JOIN @Closed c ON c.EntryID = sn.EntryID" & vbLf &
"WHERE sn.IsClosed = 1;"
        Using con As New SqlConnection(connectionString)
            con.Open()
            Using cmd As New SqlCommand(sql, con)
                cmd.Parameters.AddWithValue("@PurchaseID", purchaseId)
                ' Only movements whose MovementType equals this fixed value and whose ReferenceID
                ' equals the purchase ID are counted.
                cmd.Parameters.AddWithValue("@PurchaseType", 3)
                cmd.Parameters.AddWithValue("@User", NullIfWhitespace(currentUserName))
                ' The note names the invoice number, or the purchase ID when no invoice number is
                ' given, and is appended to each updated row's notes.
                Dim invoiceText As String = If(String.IsNullOrWhiteSpace(invoiceNo), purchaseId.ToString(), invoiceNo.Trim())
                cmd.Parameters.AddWithValue("@Note", "وصل بفاتورة شراء " & invoiceText)
                ' The returned count includes only rows closed by this call; rows that only had
                ' received quantity added are not counted.
                Return CInt(Val(cmd.ExecuteScalar()))
            End Using
        End Using
    End Function

    ' شرط إخفاء الأصناف اللي اتحذفت من الكشكول (ما بتدخلش رصيد جديد بعد الحذف).
    ' لو ما دخلش رصيد جديد بيفضل مخفي لحد ما يجي شراء/إذن دخول/إرجاع مبيعات جديد.
    Public Function GetShortageDismissedFilterSql() As String
        ' Returns a fragment that begins with AND, meant to be appended to a WHERE clause. The
        ' outer query must alias the product table as p and supply @WarehouseID. A product stays
        ' hidden while a matching dismissal exists. With @WarehouseID NULL, only all-warehouse
        ' dismissals match. With a warehouse given, dismissals for that warehouse or for all
        ' warehouses match. The dismissal stops hiding once a movement with a positive quantity
        ' and an ID above LastMovementID appears in its scope. It also stops hiding once any open
        ' notebook row for the product was created after the dismissal, in any warehouse.
        Return vbLf & "  AND NOT EXISTS (" & vbLf &
               "      SELECT 1" & vbLf &
               "      FROM dbo.ShortageNotebookDismissed d" & vbLf &
               "      WHERE d.ProductID = p.PID" & vbLf &
               "        AND ((@WarehouseID IS NULL AND d.WarehouseID IS NULL)" & vbLf &
               "             OR (@WarehouseID IS NOT NULL AND (d.WarehouseID IS NULL OR d.WarehouseID = @WarehouseID)))" & vbLf &
               "        AND NOT EXISTS (" & vbLf &
               "            SELECT 1 FROM dbo.StockMovement r" & vbLf &
               "            WHERE r.ProductID = d.ProductID" & vbLf &
               "              AND r.MovementID > d.LastMovementID" & vbLf &
               "              AND ISNULL(r.SignedQty, 0) > 0" & vbLf &
               "              AND (d.WarehouseID IS NULL OR r.WarehouseID = d.WarehouseID))" & vbLf &
               "        AND NOT EXISTS (" & vbLf &
               "            SELECT 1 FROM dbo.ShortageNotebook sn2" & vbLf &
               "            WHERE sn2.ProductID = d.ProductID" & vbLf &
               "              AND sn2.IsClosed = 0" & vbLf &
               "              AND sn2.CreatedAt > d.DismissedAt)" & vbLf &
               "  )"
    End Function

    ' إخفاء الصنف من الكشكول (زر حذف السطر في شاشة الكشكول). الصنف ما بيرجعش
    ' للشاشة لحد ما يحصل شراء/إضافة مخزون أو لما المستخدم يعمل "إعادة فتح" للصنف.
    Public Function DismissProductFromShortageNotebook(connectionString As String, productId As Integer, warehouseId As Integer?, currentUserName As String) As Boolean
        ' Closes the product's open rows and records a fresh dismissal in one transaction. It
        ' returns True on commit, and any database error is rethrown after rollback.
        If productId <= 0 OrElse Not EnsureShortageNotebookSchema(connectionString) Then Return False
        Using con As New SqlConnection(connectionString)
            con.Open()
            Using tx = con.BeginTransaction()
                Try
                    ' Closing covers rows in the given warehouse and all-warehouse rows, or every
                    ' open row when no warehouse is given. Any earlier dismissal for the exact
                    ' same scope is deleted first, so each scope holds at most one. LastMovementID
                    ' is the highest MovementID in the whole StockMovement table. For example, if
                    ' that is 500, only a positive movement numbered 501 or later in the scope
                    ' brings the product back.
                    Using cmd As New SqlCommand("UPDATE dbo.ShortageNotebook" & vbLf &
"SET IsClosed = 1, ClosedAt = GETDATE(), ClosedBy = @User, UpdatedAt = GETDATE(), UpdatedBy = @User" & vbLf &
"WHERE ProductID = @ProductID" & vbLf &
"  AND IsClosed = 0" & vbLf &
"  AND (@WarehouseID IS NULL OR WarehouseID = @WarehouseID OR WarehouseID IS NULL);" & vbLf & vbLf &
"DELETE FROM dbo.ShortageNotebookDismissed" & vbLf &
"WHERE ProductID = @ProductID" & vbLf &
"  AND ((WarehouseID IS NULL AND @WarehouseID IS NULL) OR WarehouseID = @WarehouseID);" & vbLf & vbLf &
"INSERT INTO dbo.ShortageNotebookDismissed (ProductID, WarehouseID, LastMovementID, DismissedBy)" & vbLf &
"SELECT @ProductID, @WarehouseID, ISNULL(MAX(MovementID), 0), @User" & vbLf &
"FROM dbo.StockMovement;", con, tx)
                        cmd.Parameters.Add("@ProductID", SqlDbType.Int).Value = productId
                        ' The explicit Int type lets DBNull stand for "no warehouse" in the IS
                        ' NULL tests of all three statements.
                        cmd.Parameters.Add("@WarehouseID", SqlDbType.Int).Value = If(warehouseId.HasValue, CObj(warehouseId.Value), DBNull.Value)
                        cmd.Parameters.Add("@User", SqlDbType.NVarChar, 100).Value = NullIfWhitespace(currentUserName)
                        cmd.ExecuteNonQuery()
                    End Using
                    tx.Commit()
                    Return True
                Catch
                    ' A failed rollback is swallowed so that the original exception is the one
                    ' rethrown.
                    Try
                        tx.Rollback()
                    Catch
                    End Try
                    Throw
                End Try
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Returns the newest open EntryID for the product in exactly this warehouse scope, or 0 when
    ''' none exists. It runs on the caller's already open connection.
    ''' </summary>
    Private Function FindOpenEntryId(connection As SqlConnection, productId As Integer, warehouseId As Integer?) As Integer
        ' The NULL test is written out because WarehouseID = NULL never matches in SQL. A NULL
        ' scope matches only rows with a NULL warehouse.
        Dim sql As String =
"SELECT TOP 1 EntryID" & vbLf &
"FROM dbo.ShortageNotebook" & vbLf &
"WHERE ProductID = @ProductID" & vbLf &
"  AND IsClosed = 0" & vbLf &
"  AND ((WarehouseID IS NULL AND @WarehouseID IS NULL) OR WarehouseID = @WarehouseID)" & vbLf &
"ORDER BY EntryID DESC"

        Using cmd As New SqlCommand(sql, connection)
            cmd.Parameters.AddWithValue("@ProductID", productId)
            cmd.Parameters.AddWithValue("@WarehouseID", If(warehouseId.HasValue, CObj(warehouseId.Value), DBNull.Value))
            Dim result As Object = cmd.ExecuteScalar()
            ' ExecuteScalar returns Nothing when no row matches, which maps to 0, the value
            ' callers treat as "insert new".
            If result Is Nothing OrElse result Is DBNull.Value Then Return 0
            Return Convert.ToInt32(result)
        End Using
    End Function

    ''' <summary>
    ''' Reads the product's code, name and reorder point, plus current stock summed from
    ''' StockMovement and divided by SmallUnitQty. It returns Nothing only when the product ID does
    ''' not exist.
    ''' </summary>
    Private Function GetShortageProductSnapshot(connectionString As String, productId As Integer, warehouseId As Integer?) As ShortageProductSnapshot
        Using con As New SqlConnection(connectionString)
            con.Open()

            ' The warehouse test sits in the LEFT JOIN condition, not in WHERE, so a product with
            ' no movements in that warehouse still returns one row with stock 0. Without a
            ' warehouse, movements from all warehouses are summed. For example, SignedQty totals
            ' 36 with SmallUnitQty 12 gives CurrentQty 3, and a SmallUnitQty of 0 or NULL divides
            ' by 1.
            Dim sql As String =
"SELECT TOP 1" & vbLf &
"    RTRIM(ISNULL(p.ProductCode, '')) AS ProductCode," & vbLf &
"    RTRIM(ISNULL(p.ProductName, '')) AS ProductName," & vbLf &
"    CAST(ISNULL(p.ReorderPoint, 0) AS DECIMAL(18,4)) AS ReorderPoint," & vbLf &
"    CAST(ISNULL(SUM(sm.SignedQty), 0) AS DECIMAL(18,4)) / ISNULL(NULLIF(p.SmallUnitQty, 0), 1) AS CurrentQty" & vbLf &
"FROM dbo.Product p" & vbLf &
"LEFT JOIN dbo.StockMovement sm" & vbLf &
"    ON sm.ProductID = p.PID" & If(warehouseId.HasValue, " AND sm.WarehouseID = @WarehouseID", "") & vbLf &
"WHERE p.PID = @ProductID" & vbLf &
"GROUP BY p.ProductCode, p.ProductName, p.ReorderPoint, p.SmallUnitQty"

            Using cmd As New SqlCommand(sql, con)
                cmd.Parameters.AddWithValue("@ProductID", productId)
                ' The parameter is added only when the SQL text above contains @WarehouseID, so
                ' the two must stay in step.
                If warehouseId.HasValue Then cmd.Parameters.AddWithValue("@WarehouseID", warehouseId.Value)

                Using reader As SqlDataReader = cmd.ExecuteReader()
                    ' No row means the PID is not in Product, and AddProductToShortageNotebook
                    ' then returns 0.
                    If Not reader.Read() Then Return Nothing

                    Return New ShortageProductSnapshot With {
                        .ProductCode = reader("ProductCode").ToString().Trim(),
                        .ProductName = reader("ProductName").ToString().Trim(),
                        .ReorderPoint = CDec(Val(reader("ReorderPoint"))),
                        .CurrentQty = CDec(Val(reader("CurrentQty")))
                    }
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Converts blank or Nothing text to DBNull so that the column stores NULL, and otherwise
    ''' returns the trimmed text.
    ''' </summary>
    Private Function NullIfWhitespace(value As String) As Object
        If String.IsNullOrWhiteSpace(value) Then
            Return DBNull.Value
        End If

        Return value.Trim()
    End Function

End Module
