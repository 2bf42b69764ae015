' Brings a client SQL Server database up to the schema this application needs, and offers the
' individual schema routines for reuse elsewhere. EnsureClientDatabaseUpToDate tests the
' connection, turns off auto-close, makes sure dbo.SchemaVersionHistory exists and reads the
' highest recorded version. It then walks the ordered list from BuildMigrations and runs only the
' entries numbered above that version, saving each number right after its function succeeds so an
' interrupted run resumes at the first unsaved step. Each migration function receives only the
' connection string and signals failure by returning False, which stops the run. The structural
' SQL steps check for the table, column, constraint or index first, so repeating one against an
' already upgraded database leaves the structure as it is.
Imports System.Data.SqlClient
Imports System.Text

''' <summary>
''' The module declares no fields. What persists between calls is the database itself and the
''' SchemaReadyCache entries written by the two cached routines.
''' </summary>
Public Module DatabaseUpgradeHelper
    ''' <summary>
    ''' One numbered schema step. VersionNo is the value written to SchemaVersionHistory after
    ''' ApplyAction returns True, and MigrationName is stored beside it; instances cannot change
    ''' once built.
    ''' </summary>
    Private NotInheritable Class SchemaMigration
        Public ReadOnly Property VersionNo As Integer
        Public ReadOnly Property MigrationName As String
        ''' <summary>
        ''' Receives the connection string and returns True only when the step finished. False stops
        ''' the whole upgrade before this version is recorded.
        ''' </summary>
        Public ReadOnly Property ApplyAction As Func(Of String, Boolean)

        Public Sub New(ByVal versionNo As Integer, ByVal migrationName As String, ByVal applyAction As Func(Of String, Boolean))
            Me.VersionNo = versionNo
            Me.MigrationName = migrationName
            Me.ApplyAction = applyAction
        End Sub
    End Class

    ''' <summary>
    ''' Turns off AUTO_CLOSE for the database the connection string points to, but only when
    ''' sys.databases shows it on, so nothing changes when it is already off. The statement is built
    ''' dynamically because ALTER DATABASE needs a literal name, and QUOTENAME(DB_NAME()) supplies
    ''' it in brackets so names with spaces still parse. WITH NO_WAIT makes SQL Server fail at once
    ''' instead of waiting when other connections block the change.
    ''' </summary>
    Public Sub DisableAutoCloseIfOn(ByVal connectionString As String)
        ' Any exception from opening, checking or altering is caught and discarded, so the caller
        ' continues whether or not auto-close was changed.
        Try
            Using cn As New SqlConnection(connectionString)
                cn.Open()
                Using cmd As New SqlCommand(
                    "IF EXISTS (SELECT 1 FROM sys.databases WHERE database_id = DB_ID() AND is_auto_close_on = 1) BEGIN DECLARE @sql NVARCHAR(400) = N'ALTER DATABASE ' + QUOTENAME(DB_NAME()) + N' SET AUTO_CLOSE OFF WITH NO_WAIT'; EXEC (@sql); END", cn)
                    ' Fifteen seconds is half the 30 second SqlCommand default, which keeps a
                    ' blocked ALTER DATABASE from holding up startup for long.
                    cmd.CommandTimeout = 15
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Entry point for the upgrade. It returns True only when every pending migration and both
    ''' trailing schema checks succeed. A blank connection string returns False without any message.
    ''' A failed migration is not retried within this call; the remaining versions are left for the
    ''' next call.
    ''' </summary>
    Public Function EnsureClientDatabaseUpToDate(ByVal connectionString As String) As Boolean
        If String.IsNullOrWhiteSpace(connectionString) Then
            Return False
        End If

        Dim connectionError As String = ""
        ' Testing the connection first means a wrong server or login produces one clear connection
        ' message instead of an exception from the first schema command.
        If Not CanOpenDatabaseConnection(connectionString, connectionError) Then
            ' This message covers failures that happen before any schema work, so nothing has been
            ' changed yet.
            MessageBox.Show(
                "تعذر الاتصال بقاعدة البيانات الحالية قبل تشغيل ترقية الجداول." & vbCrLf & connectionError,
                "الاتصال بقاعدة البيانات",
                MessageBoxButtons.OK,
                MessageBoxIcon.Warning)
            Return False
        End If

        ' Runs before any schema work. Its own failures are ignored.
        DisableAutoCloseIfOn(connectionString)

        Try
            ' The history table must exist before its maximum can be read. On a brand-new database
            ' it is created empty, so the version reads 0 and every migration from 1 upward runs.
            EnsureSchemaHistoryTable(connectionString)

            ' The version is the highest number recorded, not a count of rows. With rows 1 to 10
            ' and 12 present it reads 12, so a missing 11 is never applied.
            Dim currentVersion As Integer = GetCurrentSchemaVersionInternal(connectionString)

            ' The loop relies on BuildMigrations returning ascending numbers, because
            ' currentVersion is raised after each success and any later entry with a smaller
            ' number would be skipped. Example: a recorded version of 55 skips entries 1 to 55,
            ' then runs 56 and 57.
            For Each migration In BuildMigrations()
                If currentVersion >= migration.VersionNo Then
                    Continue For
                End If

                ' A False result returns at once. Migrations that already succeeded in this run
                ' are saved and this one is not, so the next start tries it again.
                If Not migration.ApplyAction(connectionString) Then
                    Return False
                End If

                ' Saving after each success, rather than once at the end, means a crash between
                ' migrations loses at most the step that was in progress.
                SaveSchemaVersion(connectionString, migration.VersionNo, migration.MigrationName)
                currentVersion = migration.VersionNo
            Next

            ' Runs on every call once version 29 is reached, including calls with nothing pending.
            ' Its return value is not examined, so only an exception from it stops the upgrade.
            If currentVersion >= 29 Then
                SalesPricingPolicy.EnsureInvoiceSaleBasePriceSchema(connectionString)
            End If

            ' Also checked on every call. A False result fails the whole upgrade even when every
            ' migration is already recorded.
            If Not PurchaseOrderHistory.EnsurePurchaseOrderSchema(connectionString) Then
                Return False
            End If

            Return True
        Catch ex As Exception
            MessageBox.Show(
                "تعذر ترقية قاعدة بيانات العميل." & vbCrLf & ex.Message,
                "ترقية قاعدة البيانات",
                MessageBoxButtons.OK,
                MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Opens a throwaway connection and closes it again. errorMessage is reset first, then receives
    ''' either the fixed blank-string message or the exception text, so the caller can show it as it
    ''' is.
    ''' </summary>
    Private Function CanOpenDatabaseConnection(ByVal connectionString As String, ByRef errorMessage As String) As Boolean
        errorMessage = ""

        If String.IsNullOrWhiteSpace(connectionString) Then
            errorMessage = "سلسلة الاتصال بقاعدة البيانات غير موجودة."
            Return False
        End If

        Try
            Using cn As New SqlConnection(connectionString)
                cn.Open()
                ' Open either succeeds or throws, so reaching this line normally means True. The
                ' Using block still closes the connection on this early return.
                Return cn.State = ConnectionState.Open
            End Using
        Catch ex As Exception
            errorMessage = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reports the recorded schema version for use elsewhere. It creates the history table as a
    ''' side effect, so calling it on an old database adds the empty ledger. A blank string and any
    ''' failure both give 0, which looks the same as a database with nothing applied.
    ''' </summary>
    Public Function GetDatabaseSchemaVersion(ByVal connectionString As String) As Integer
        If String.IsNullOrWhiteSpace(connectionString) Then
            Return 0
        End If

        Try
            EnsureSchemaHistoryTable(connectionString)
            Return GetCurrentSchemaVersionInternal(connectionString)
        Catch
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Query text for the stock movement view: newest movement date first, with MovementID breaking
    ''' ties so rows on the same date keep a stable order. The query depends on migration 5 having
    ''' created dbo.vw_AllStockMovements.
    ''' </summary>
    Public Function GetAllMovementsQueryText() As String
        Return "SELECT * FROM dbo.vw_AllStockMovements ORDER BY MovementDate DESC, MovementID DESC"
    End Function

    ''' <summary>
    ''' Builds the full ordered list on each call. Numbers must stay unique and ascending, and new
    ''' steps belong at the end with the next number. Inserting or renumbering in the middle would
    ''' make databases already past that number skip the new step, because the upgrade compares
    ''' against the highest recorded version only.
    ''' </summary>
    Private Function BuildMigrations() As List(Of SchemaMigration)
        ' Several versions share one function: 6, 16, 21 and 22 use the product metadata routine,
        ' 13 and 17 the price change log, 15, 19 and 23 the customer routine, and 12 and 26 the
        ' advanced flags. This works because those routines are guarded scripts that add whatever
        ' their current text contains. Version 54 runs a function that returns True and does
        ' nothing, so its number is still recorded and the sequence moves past it.
        Return New List(Of SchemaMigration) From {
            New SchemaMigration(1, "Company settings columns", AddressOf ApplyCompanySettingsMigration),
            New SchemaMigration(2, "Warehouse schema", AddressOf ApplyWarehouseMigration),
            New SchemaMigration(3, "Stock movement schema", AddressOf ApplyStockMovementMigration),
            New SchemaMigration(4, "Stock adjustment schema", AddressOf ApplyStockAdjustmentMigration),
            New SchemaMigration(5, "All stock movements view", AddressOf ApplyAllMovementsViewMigration),
            New SchemaMigration(6, "Product metadata schema", AddressOf ApplyProductMetadataMigration),
            New SchemaMigration(7, "POS shift and handover schema", AddressOf ApplyPosShiftMigration),
            New SchemaMigration(8, "Finance accounts schema", AddressOf ApplyFinanceAccountsMigration),
            New SchemaMigration(9, "Finance movement schema", AddressOf ApplyFinanceMovementMigration),
            New SchemaMigration(10, "Shortage notebook schema", AddressOf ApplyShortageNotebookMigration),
            New SchemaMigration(11, "Category and subcategory relationship schema", AddressOf ApplyCategoryRelationshipMigration),
            New SchemaMigration(12, "Advanced product flags schema", AddressOf ApplyProductAdvancedFlagsMigration),
            New SchemaMigration(13, "Product price change log schema", AddressOf ApplyProductPriceChangeLogMigration),
            New SchemaMigration(14, "Product origin schema", AddressOf ApplyProductOriginMigration),
            New SchemaMigration(15, "Customer subtype schema", AddressOf ApplyCustomerSchemaMigration),
            New SchemaMigration(16, "Product last modified audit schema", AddressOf ApplyProductMetadataMigration),
            New SchemaMigration(17, "Product price change employee audit schema", AddressOf ApplyProductPriceChangeLogMigration),
            New SchemaMigration(18, "Invoice WhatsApp tracking schema", AddressOf ApplyInvoiceWhatsAppTrackingMigration),
            New SchemaMigration(19, "Customer WhatsApp tracking schema", AddressOf ApplyCustomerWhatsAppTrackingMigration),
            New SchemaMigration(20, "Invoice sales notes schema", AddressOf ApplyInvoiceSalesNotesMigration),
            New SchemaMigration(21, "Extended product metadata schema", AddressOf ApplyProductMetadataMigration),
            New SchemaMigration(22, "Product active ingredient schema", AddressOf ApplyProductMetadataMigration),
            New SchemaMigration(23, "Customer audit schema", AddressOf ApplyCustomerAuditMigration),
            New SchemaMigration(24, "Legacy Temp_Stock opening balance migration", AddressOf ApplyLegacyTempStockMigration),
            New SchemaMigration(25, "Delivery areas and invoice delivery charges schema", AddressOf ApplyDeliveryAreaSchemaMigration),
            New SchemaMigration(26, "Online companies product exclusion schema", AddressOf ApplyOnlineCompaniesProductExclusionMigration),
            New SchemaMigration(27, "Talbat stock sync schema", AddressOf ApplyTalbatStockSyncSchemaMigration),
            New SchemaMigration(28, "Sales invoice item audit log schema", AddressOf ApplySalesItemAuditLogMigration),
            New SchemaMigration(29, "Product discount ceilings, pharmacy reserves and unit sale extras", AddressOf SalesPricingPolicy.UpgradeSalesPricing29),
            New SchemaMigration(30, "Pending invoice lifecycle, stock reversals and PC audit", AddressOf InvoiceLifecycle.UpgradeInvoiceLifecycle30),
            New SchemaMigration(31, "Invoice revision audit and status tracking", AddressOf InvoiceTracking.UpgradeInvoiceTracking31),
            New SchemaMigration(32, "Atomic sales returns and reversal audit", AddressOf SalesReturnSafety.UpgradeSalesReturnSafety32),
            New SchemaMigration(33, "Lock employee customer links after activity", AddressOf EmployeeCustomerLinkGuard.UpgradeEmployeeCustomerLink33),
            New SchemaMigration(34, "Ignore WhatsApp-only updates in invoice edit conflicts", AddressOf InvoiceLifecycle.UpgradeInvoiceConflict34),
            New SchemaMigration(35, "Optional unique customer search code", AddressOf CustomerSearchCodeHelper.EnsureCustomerSearchCodeSchema),
            New SchemaMigration(36, "Legacy customer repair and purchase order history", AddressOf UpgradePurchaseOrders36),
            New SchemaMigration(37, "APP alternative selling price and audit", AddressOf AppAlternativePriceHelper.UpgradeAppAlternativePrice37),
            New SchemaMigration(38, "WhatsApp order inbox (separate from customers and requests)", AddressOf WhatsAppOrderInbox.EnsureWhatsAppOrderSchema),
            New SchemaMigration(39, "WhatsApp send log links (counters instead of InvoiceInfo/Customer columns)", AddressOf UpgradeWhatsAppSendLog39),
            New SchemaMigration(40, "Product stop dealing flag and hide-instead-of-delete", AddressOf ProductDealingHelper.UpgradeProductDealing40),
            New SchemaMigration(41, "Several international barcodes per item (ProductBarcode)", AddressOf ProductBarcodeHelper.UpgradeProductBarcodes41),
            New SchemaMigration(42, "WhatsApp order hold (one PC per order) and alert devices", AddressOf UpgradeWhatsAppOrderHold42),
            New SchemaMigration(43, "Cash customer (code 0 in sales) exists and is the default sales customer", AddressOf CashCustomerHelper.EnsureCashCustomer),
            New SchemaMigration(44, "Foreign currencies, exchange rates and currency settings", AddressOf UpgradeCurrencies44),
            New SchemaMigration(45, "Foreign currency safes and drawers (FinanceAccount type 4) and their movements", AddressOf UpgradeCurrencyCash45),
            New SchemaMigration(46, "Foreign currency sales: invoice/payment currency columns, item no-markup flag, edit guard", AddressOf UpgradeCurrencySale46),
            New SchemaMigration(47, "Receipt language of a foreign currency invoice", AddressOf UpgradeCurrencyReceipt47),
            New SchemaMigration(48, "Currency drawers counted at shift close (PosShiftCurrency)", AddressOf UpgradeShiftCurrency48),
            New SchemaMigration(49, "Sales returns refunded in foreign currency", AddressOf UpgradeCurrencyReturn49),
            New SchemaMigration(50, "Currency exchange and currency movement accounting (RefEgpAmount)", AddressOf UpgradeCurrencyAccounting50),
            New SchemaMigration(51, "Reversing a wrong currency opening / transfer / exchange (ReversalOfID)", AddressOf UpgradeCurrencyReversal51),
            New SchemaMigration(52, "Show/hide the currency line on POS and currency drawers at shift close", AddressOf UpgradeCurrencyDisplay52),
            New SchemaMigration(53, "Option: refund in the invoice currency even after it was stopped", AddressOf UpgradeCurrencyRefundSetting53),
            New SchemaMigration(54, "Retired: seller switch (removed before release; dev DBs may hold unused SellerEmployeeID/SellerEmployeeName)", Function(connectionString) True),
            New SchemaMigration(55, "Several delivery addresses per customer (CustomerAddress) and the invoice's chosen address", AddressOf UpgradeCustomerAddresses55),
            New SchemaMigration(56, "Salesman code = serial (SM_ID) for now; code stays editable and unique", AddressOf UpgradeSalesmanCode56),
            New SchemaMigration(57, "Sellers come from employees: seller flag + commission on the employee card; old sellers' invoices move to the employee who made them", AddressOf UpgradeSellersFromEmployees57)
        }
    End Function

    ''' <summary>
    ''' Moves the seller role onto employees. Employees gain a seller flag and commission columns,
    ''' and Salesman rows gain an EmployeeID link. Links stored in Remarks are parsed into that
    ''' column, and linked employees get IsSeller plus the salesman's commission. Invoices whose
    ''' salesman has no employee link are moved to a Salesman row tied to the employee recorded on
    ''' the invoice, and that row is created if needed. Linked rows take the employee's code and
    ''' name, and unlinked rows get an OLD- code prefix.
    ''' </summary>
    Private Function UpgradeSellersFromEmployees57(ByVal connectionString As String) As Boolean
        ' The second step reads tags of the form [EMPLOYEE_ID=n] from Remarks. CHARINDEX finds the
        ' tag, the 13 characters of "[EMPLOYEE_ID=" are skipped, and the length runs to the next
        ' closing bracket; appending ] to Remarks guarantees a match even when the bracket is
        ' missing. Example: "[EMPLOYEE_ID=42]" gives p = 1, start 14, bracket at 16, length 16 - 1
        ' - 13 = 2, so "42", and TRY_CAST yields 42. Non-numeric text yields NULL and joins
        ' nothing. The fourth step writes the same tag into new rows, so a re-run re-links them.
        Dim steps As String() = {
            "IF COL_LENGTH('dbo.Employee','IsSeller') IS NULL ALTER TABLE dbo.Employee ADD IsSeller BIT NOT NULL CONSTRAINT DF_Employee_IsSeller DEFAULT(0);" & vbCrLf &
            "IF COL_LENGTH('dbo.Employee','SellerCommissionPer') IS NULL ALTER TABLE dbo.Employee ADD SellerCommissionPer DECIMAL(18,4) NOT NULL CONSTRAINT DF_Employee_SellerCommissionPer DEFAULT(0);" & vbCrLf &
            "IF COL_LENGTH('dbo.Employee','SellerFixedCommission') IS NULL ALTER TABLE dbo.Employee ADD SellerFixedCommission DECIMAL(18,4) NULL;" & vbCrLf &
            "IF COL_LENGTH('dbo.Salesman','EmployeeID') IS NULL ALTER TABLE dbo.Salesman ADD EmployeeID INT NULL;" & vbCrLf &
            "IF COL_LENGTH('dbo.Salesman','FixedCommission') IS NULL ALTER TABLE dbo.Salesman ADD FixedCommission DECIMAL(18,4) NULL;" & vbCrLf &
            "IF COL_LENGTH('dbo.Salesman','IsDeliveryRepresentative') IS NULL ALTER TABLE dbo.Salesman ADD IsDeliveryRepresentative BIT NULL;",
            "UPDATE s SET EmployeeID = e.EmployeeID" & vbCrLf &
            "FROM dbo.Salesman s" & vbCrLf &
            "CROSS APPLY (SELECT CHARINDEX(N'[EMPLOYEE_ID=', ISNULL(s.Remarks, N'')) AS p) m" & vbCrLf &
            "JOIN dbo.Employee e ON m.p > 0 AND e.EmployeeID = TRY_CAST(SUBSTRING(s.Remarks, m.p + 13, CHARINDEX(N']', s.Remarks + N']', m.p) - m.p - 13) AS int)" & vbCrLf &
            "WHERE s.EmployeeID IS NULL;",
            "UPDATE e SET IsSeller = 1, SellerCommissionPer = ISNULL(s.CommissionPer, 0), SellerFixedCommission = s.FixedCommission" & vbCrLf &
            "FROM dbo.Employee e JOIN dbo.Salesman s ON s.EmployeeID = e.EmployeeID" & vbCrLf &
            "WHERE ISNULL(e.IsDeleted, 0) = 0;",
            "DECLARE @base int = (SELECT ISNULL(MAX(SM_ID), 0) FROM dbo.Salesman);" & vbCrLf &
            ";WITH need AS (" & vbCrLf &
            "    SELECT DISTINCT e.EmployeeID, e.EmployeeCode, e.FullName, ISNULL(e.IsDeliveryRepresentative, 0) AS IsDelivery" & vbCrLf &
            "    FROM dbo.InvoiceInfo h" & vbCrLf &
            "    JOIN dbo.Salesman old ON old.SM_ID = h.SalesmanID AND old.EmployeeID IS NULL" & vbCrLf &
            "    JOIN dbo.Employee e ON e.EmployeeID = {EMP}" & vbCrLf &
            "    WHERE NOT EXISTS (SELECT 1 FROM dbo.Salesman s WHERE s.EmployeeID = e.EmployeeID))" & vbCrLf &
            "INSERT INTO dbo.Salesman (SM_ID, Salesman_ID, [Name], CommissionPer, Address, City, ContactNo, EmailID, Remarks, State, ZipCode, IsDeliveryRepresentative, EmployeeID)" & vbCrLf &
            "SELECT @base + ROW_NUMBER() OVER (ORDER BY EmployeeID), LEFT(ISNULL(EmployeeCode, N''), 30), LEFT(ISNULL(FullName, N''), 100), 0, N'', N'', N'', N''," & vbCrLf &
            "       N'[EMPLOYEE_ID=' + CAST(EmployeeID AS nvarchar(20)) + N']', N'', N'', IsDelivery, EmployeeID" & vbCrLf &
            "FROM need;",
            "UPDATE h SET SalesmanID = s.SM_ID" & vbCrLf &
            "FROM dbo.InvoiceInfo h" & vbCrLf &
            "JOIN dbo.Salesman old ON old.SM_ID = h.SalesmanID AND old.EmployeeID IS NULL" & vbCrLf &
            "JOIN dbo.Salesman s ON s.EmployeeID = {EMP};",
            "UPDATE s SET Salesman_ID = LEFT(ISNULL(e.EmployeeCode, N''), 30), [Name] = LEFT(ISNULL(e.FullName, N''), 100)" & vbCrLf &
            "FROM dbo.Salesman s JOIN dbo.Employee e ON e.EmployeeID = s.EmployeeID;",
            "UPDATE dbo.Salesman SET Salesman_ID = LEFT(N'OLD-' + LTRIM(RTRIM(ISNULL(Salesman_ID, N''))), 30)" & vbCrLf &
            "WHERE EmployeeID IS NULL AND LTRIM(RTRIM(ISNULL(Salesman_ID, N''))) NOT LIKE N'OLD-%';"
        }

        Try
            ' One connection is reused for the table check, the column probes and every step.
            ' Because each step is its own batch, columns added by the first step are visible to
            ' the later ones.
            Using cn As New SqlConnection(connectionString)
                cn.Open()

                ' When either table is absent there is nothing to convert. Returning True lets the
                ' caller record version 57 anyway.
                Using chk As New SqlCommand("SELECT CASE WHEN OBJECT_ID(N'dbo.Salesman', N'U') IS NULL OR OBJECT_ID(N'dbo.Employee', N'U') IS NULL THEN 0 ELSE 1 END", cn)
                    If CInt(chk.ExecuteScalar()) = 0 Then
                        Return True
                    End If
                End Using

                Dim parts As New List(Of String)()
                ' Probes which employee columns dbo.InvoiceInfo actually has. The column name goes
                ' in as a parameter, which COL_LENGTH accepts as an expression.
                For Each col In New String() {"ByEmployeeID", "EmployeeID"}
                    Using hasCol As New SqlCommand("SELECT CASE WHEN COL_LENGTH('dbo.InvoiceInfo', @c) IS NULL THEN 0 ELSE 1 END", cn)
                        hasCol.Parameters.AddWithValue("@c", col)
                        If CInt(hasCol.ExecuteScalar()) = 1 Then parts.Add("h." & col)
                    End Using
                Next
                ' Builds the text substituted for {EMP}. With both columns it is
                ' COALESCE(h.ByEmployeeID, h.EmployeeID), so ByEmployeeID wins when it is not
                ' NULL. With one column it is just h.ByEmployeeID or h.EmployeeID, and with none
                ' it is an empty string.
                Dim empExpr As String = If(parts.Count = 0, "", If(parts.Count = 1, parts(0), "COALESCE(" & String.Join(", ", parts) & ")"))

                ' In the fourth step, new Salesman rows are numbered past the current maximum in
                ' EmployeeID order: with MAX(SM_ID) = 7 and employees 3 and 9 needing rows, they
                ' get SM_ID 8 and 9. NOT EXISTS skips employees that already have a linked row.
                ' The fifth step then points old-salesman invoices at the linked row. The last
                ' step prefixes OLD- only to codes not already starting with it, so "12" becomes
                ' "OLD-12" once and stays that way on a re-run.
                For Each step_ In steps
                    Dim sql As String = step_
                    If sql.Contains("{EMP}") Then
                        ' Without an employee column on invoices, the two invoice-moving steps
                        ' cannot be written, so they are skipped while the other steps still run.
                        If empExpr = "" Then Continue For
                        sql = sql.Replace("{EMP}", empExpr)
                    End If
                    Using cmd As New SqlCommand(sql, cn)
                        ' Ten minutes per step, since the invoice updates can touch every invoice
                        ' linked to an old salesman.
                        cmd.CommandTimeout = 600
                        cmd.ExecuteNonQuery()
                    End Using
                Next
            End Using
            Return True
        Catch ex As Exception
            MessageBox.Show("تعذر تحويل البائعين للموظفين." & vbCrLf & ex.Message,
                            "ترقية قاعدة البيانات", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sets each salesman code to the text of its SM_ID, leaving rows whose trimmed code already
    ''' equals that text. Example: SM_ID 5 with code "A5" becomes "5", while " 5 " trims to "5" and
    ''' is untouched. When migration 57 runs later in the same upgrade, it overwrites linked codes
    ''' with employee codes and prefixes the unlinked ones with OLD-.
    ''' </summary>
    Private Function UpgradeSalesmanCode56(ByVal connectionString As String) As Boolean
        Try
            Using cn As New SqlConnection(connectionString)
                cn.Open()
                ' A missing dbo.Salesman table turns the statement into a no-op, so the migration
                ' still succeeds.
                Using cmd As New SqlCommand(
                    vbCrLf &
                    "IF OBJECT_ID(N'dbo.Salesman', N'U') IS NOT NULL" & vbCrLf &
                    "    UPDATE dbo.Salesman SET Salesman_ID = CAST(SM_ID AS nvarchar(30))" & vbCrLf &
                    "    WHERE ISNULL(LTRIM(RTRIM(Salesman_ID)), N'') <> CAST(SM_ID AS nvarchar(30));", cn)
                    cmd.ExecuteNonQuery()
                End Using
            End Using

            Return True
        Catch ex As Exception
            MessageBox.Show("تعذر تجهيز أكواد المناديب." & vbCrLf & ex.Message,
                            "ترقية قاعدة البيانات", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' A False result from the helper produces this function's own message. Exceptions from the
    ''' helper are not caught here and reach the catch in EnsureClientDatabaseUpToDate.
    ''' </summary>
    Private Function UpgradeCustomerAddresses55(ByVal connectionString As String) As Boolean
        If CustomerAddressHelper.EnsureCustomerAddressSchema(connectionString) Then
            Return True
        End If

        MessageBox.Show("تعذر تجهيز جدول عناوين العملاء.",
                        "ترقية قاعدة البيانات", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Return False
    End Function

    ''' <summary>
    ''' The currency wrappers for versions 44 to 53 share one shape. The helper's True or False is
    ''' returned unchanged, and only an exception leads to this function's message box and False. A
    ''' helper that returns False without throwing therefore fails the upgrade with no message from
    ''' this function.
    ''' </summary>
    Private Function UpgradeCurrencyRefundSetting53(ByVal connectionString As String) As Boolean
        Try
            Return CurrencyHelper.EnsureCurrencyRefundSettingSchema(connectionString)
        Catch ex As Exception
            MessageBox.Show("تعذر تجهيز إعداد مرتجع العملات." & vbCrLf & ex.Message,
                            "ترقية قاعدة البيانات", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Version 52. Returns the display-settings helper's result, and turns an exception into a
    ''' message and False.
    ''' </summary>
    Private Function UpgradeCurrencyDisplay52(ByVal connectionString As String) As Boolean
        Try
            Return CurrencyHelper.EnsureCurrencyDisplaySettingsSchema(connectionString)
        Catch ex As Exception
            MessageBox.Show("تعذر تجهيز إعدادات عرض العملات." & vbCrLf & ex.Message,
                            "ترقية قاعدة البيانات", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Version 51. The reversal helper's result is passed through, and an exception becomes a
    ''' message and False.
    ''' </summary>
    Private Function UpgradeCurrencyReversal51(ByVal connectionString As String) As Boolean
        Try
            Return CurrencyCashHelper.EnsureCurrencyReversalSchema(connectionString)
        Catch ex As Exception
            MessageBox.Show("تعذر تجهيز إلغاء حركات العملات." & vbCrLf & ex.Message,
                            "ترقية قاعدة البيانات", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Version 50. Same pattern, delegating to CurrencyAccountingHelper.
    ''' </summary>
    Private Function UpgradeCurrencyAccounting50(ByVal connectionString As String) As Boolean
        Try
            Return CurrencyAccountingHelper.EnsureCurrencyAccountingSchema(connectionString)
        Catch ex As Exception
            MessageBox.Show("تعذر تجهيز تصريف العملات وقيودها." & vbCrLf & ex.Message,
                            "ترقية قاعدة البيانات", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Version 49. Same pattern, delegating to CurrencyReturnHelper.
    ''' </summary>
    Private Function UpgradeCurrencyReturn49(ByVal connectionString As String) As Boolean
        Try
            Return CurrencyReturnHelper.EnsureCurrencyReturnSchema(connectionString)
        Catch ex As Exception
            MessageBox.Show("تعذر تجهيز مرتجع العملات." & vbCrLf & ex.Message,
                            "ترقية قاعدة البيانات", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Version 48. Same pattern, delegating to CurrencyShiftHelper.
    ''' </summary>
    Private Function UpgradeShiftCurrency48(ByVal connectionString As String) As Boolean
        Try
            Return CurrencyShiftHelper.EnsureShiftCurrencySchema(connectionString)
        Catch ex As Exception
            MessageBox.Show("تعذر تجهيز تسليم أدراج العملات." & vbCrLf & ex.Message,
                            "ترقية قاعدة البيانات", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Version 47. Same pattern, delegating to the receipt part of CurrencySaleHelper.
    ''' </summary>
    Private Function UpgradeCurrencyReceipt47(ByVal connectionString As String) As Boolean
        Try
            Return CurrencySaleHelper.EnsureCurrencyReceiptSchema(connectionString)
        Catch ex As Exception
            MessageBox.Show("تعذر تجهيز لغة ريسيت العملات." & vbCrLf & ex.Message,
                            "ترقية قاعدة البيانات", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Version 46. Same pattern, delegating to the sale part of CurrencySaleHelper.
    ''' </summary>
    Private Function UpgradeCurrencySale46(ByVal connectionString As String) As Boolean
        Try
            Return CurrencySaleHelper.EnsureCurrencySaleSchema(connectionString)
        Catch ex As Exception
            MessageBox.Show("تعذر تجهيز البيع بالعملات الأجنبية." & vbCrLf & ex.Message,
                            "ترقية قاعدة البيانات", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Version 45. Same pattern, delegating to CurrencyCashHelper.
    ''' </summary>
    Private Function UpgradeCurrencyCash45(ByVal connectionString As String) As Boolean
        Try
            Return CurrencyCashHelper.EnsureCurrencyCashSchema(connectionString)
        Catch ex As Exception
            MessageBox.Show("تعذر تجهيز خزن العملات الأجنبية." & vbCrLf & ex.Message,
                            "ترقية قاعدة البيانات", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Version 44. Same pattern, delegating to CurrencyHelper's base currency schema.
    ''' </summary>
    Private Function UpgradeCurrencies44(ByVal connectionString As String) As Boolean
        Try
            Return CurrencyHelper.EnsureCurrencySchema(connectionString)
        Catch ex As Exception
            MessageBox.Show("تعذر تجهيز جداول العملات." & vbCrLf & ex.Message,
                            "ترقية قاعدة البيانات", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Only an exception makes this migration fail. EnsureClaimSchema is called for its effect, and
    ''' True follows whenever it returns.
    ''' </summary>
    Private Function UpgradeWhatsAppOrderHold42(ByVal connectionString As String) As Boolean
        Try
            WhatsAppOrderClaimHelper.EnsureClaimSchema(connectionString)
            Return True
        Catch ex As Exception
            MessageBox.Show("تعذر تجهيز حجز أوردرات الواتساب." & vbCrLf & ex.Message,
                            "ترقية قاعدة البيانات", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Opens a connection here and hands it to EnsureGuardSchema, which receives an already open
    ''' connection. The Using block closes it afterwards.
    ''' </summary>
    Private Function UpgradeWhatsAppSendLog39(ByVal connectionString As String) As Boolean
        Try
            Using cn As New SqlClient.SqlConnection(connectionString)
                cn.Open()
                WhatsAppGuard.EnsureGuardSchema(cn)
            End Using
            Return True
        Catch ex As Exception
            MessageBox.Show("تعذر تجهيز سجل إرسال الواتساب." & vbCrLf & ex.Message,
                            "ترقية قاعدة البيانات", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' AndAlso stops after a failed customer step, so the purchase order schema is attempted only
    ''' once the customer routine has succeeded. The purchase order check also runs at the end of
    ''' every upgrade call.
    ''' </summary>
    Private Function UpgradePurchaseOrders36(ByVal connectionString As String) As Boolean
        Return EnsureCustomerSchema(connectionString) AndAlso
            PurchaseOrderHistory.EnsurePurchaseOrderSchema(connectionString)
    End Function

    ''' <summary>
    ''' Only an exception counts as failure here, because the settings helper is called for its
    ''' effect.
    ''' </summary>
    Private Function ApplyCompanySettingsMigration(ByVal connectionString As String) As Boolean
        Try
            CompanySettingsHelper.EnsureCompanySettingsSchema(connectionString)
            Return True
        Catch ex As Exception
            MessageBox.Show("تعذر تحديث أعمدة إعدادات الشركة." & vbCrLf & ex.Message,
                            "ترقية قاعدة البيانات", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Versions 2, 3, 4, 7, 8, 10 and 24 pass straight through to their helpers without a Try, so a
    ''' False result shows no message from this module and an exception reaches the caller's catch.
    ''' </summary>
    Private Function ApplyWarehouseMigration(ByVal connectionString As String) As Boolean
        Return WarehouseHelper.EnsureWarehouseSchema(connectionString)
    End Function

    Private Function ApplyStockMovementMigration(ByVal connectionString As String) As Boolean
        Return StockMovementHelper.EnsureStockMovementSchema(connectionString)
    End Function

    Private Function ApplyStockAdjustmentMigration(ByVal connectionString As String) As Boolean
        Return StockMovementHelper.EnsureStockAdjustmentSchema(connectionString)
    End Function

    Private Function ApplyAllMovementsViewMigration(ByVal connectionString As String) As Boolean
        Return EnsureAllMovementsView(connectionString)
    End Function

    ''' <summary>
    ''' Shared by versions 6, 16, 21 and 22. Once SchemaReadyCache reports ProductMetadata ready for
    ''' this connection string, EnsureProductMetadataSchema returns True without database work, so
    ''' later versions in the same run may touch nothing.
    ''' </summary>
    Private Function ApplyProductMetadataMigration(ByVal connectionString As String) As Boolean
        Return EnsureProductMetadataSchema(connectionString)
    End Function

    Private Function ApplyPosShiftMigration(ByVal connectionString As String) As Boolean
        Return PosShiftHelper.EnsurePosShiftSchema(connectionString)
    End Function

    Private Function ApplyFinanceAccountsMigration(ByVal connectionString As String) As Boolean
        Return FinanceAccountHelper.EnsureFinanceAccountSchema(connectionString)
    End Function

    ''' <summary>
    ''' The return-settlement schema is attempted only after the movement schema succeeds.
    ''' </summary>
    Private Function ApplyFinanceMovementMigration(ByVal connectionString As String) As Boolean
        If Not FinanceMovementHelper.EnsureFinanceMovementSchema(connectionString) Then
            Return False
        End If

        Return FinanceMovementHelper.EnsureReturnSettlementSchema(connectionString)
    End Function

    Private Function ApplyShortageNotebookMigration(ByVal connectionString As String) As Boolean
        Return ShortageNotebookHelper.EnsureShortageNotebookSchema(connectionString)
    End Function

    Private Function ApplyCategoryRelationshipMigration(ByVal connectionString As String) As Boolean
        Return EnsureCategoryRelationshipSchema(connectionString)
    End Function

    Private Function ApplyProductAdvancedFlagsMigration(ByVal connectionString As String) As Boolean
        Return EnsureProductAdvancedFlagsSchema(connectionString)
    End Function

    ''' <summary>
    ''' Shared by versions 13 and 17. The helper hands back its error text through errorMessage,
    ''' which is shown here because the helper's result is only a flag.
    ''' </summary>
    Private Function ApplyProductPriceChangeLogMigration(ByVal connectionString As String) As Boolean
        Dim errorMessage As String = ""
        If ProductPriceChangeHelper.EnsureProductPriceChangeLogSchema(connectionString, errorMessage) Then
            Return True
        End If

        MessageBox.Show("تعذر تجهيز جدول تغيّر أسعار الأصناف." & vbCrLf & errorMessage,
                        "ترقية قاعدة البيانات", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Return False
    End Function

    Private Function ApplyProductOriginMigration(ByVal connectionString As String) As Boolean
        Return EnsureProductOriginSchema(connectionString)
    End Function

    ''' <summary>
    ''' Versions 15, 19 and 23 each run the whole customer routine. The columns each later version
    ''' brings are among that routine's steps.
    ''' </summary>
    Private Function ApplyCustomerSchemaMigration(ByVal connectionString As String) As Boolean
        Return EnsureCustomerSchema(connectionString)
    End Function

    Private Function ApplyCustomerWhatsAppTrackingMigration(ByVal connectionString As String) As Boolean
        Return EnsureCustomerSchema(connectionString)
    End Function

    Private Function ApplyCustomerAuditMigration(ByVal connectionString As String) As Boolean
        Return EnsureCustomerSchema(connectionString)
    End Function

    Private Function ApplyInvoiceWhatsAppTrackingMigration(ByVal connectionString As String) As Boolean
        Return EnsureInvoiceWhatsAppTrackingSchema(connectionString)
    End Function

    Private Function ApplyInvoiceSalesNotesMigration(ByVal connectionString As String) As Boolean
        Return EnsureInvoiceSalesNotesSchema(connectionString)
    End Function

    Private Function ApplyLegacyTempStockMigration(ByVal connectionString As String) As Boolean
        Return StockMovementHelper.EnsureLegacyTempStockOpeningBalancesMigrated(connectionString)
    End Function

    ''' <summary>
    ''' Only an exception counts as failure; the helper is called for its effect.
    ''' </summary>
    Private Function ApplyDeliveryAreaSchemaMigration(ByVal connectionString As String) As Boolean
        Try
            DeliveryAreaHelper.EnsureDeliveryAreaSchema(connectionString)
            Return True
        Catch ex As Exception
            MessageBox.Show("تعذر تجهيز جدول المناطق ومصاريف التوصيل." & vbCrLf & ex.Message,
                            "ترقية قاعدة البيانات", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Version 26 reruns the advanced-flags routine of version 12. HideFromOnlineCompanies is among
    ''' its steps, so databases already past 12 gain that column here.
    ''' </summary>
    Private Function ApplyOnlineCompaniesProductExclusionMigration(ByVal connectionString As String) As Boolean
        Return EnsureProductAdvancedFlagsSchema(connectionString)
    End Function

    ''' <summary>
    ''' Only an exception counts as failure; the helper is called for its effect.
    ''' </summary>
    Private Function ApplyTalbatStockSyncSchemaMigration(ByVal connectionString As String) As Boolean
        Try
            TalbatStockSyncHelper.EnsureTalbatStockSyncSchema(connectionString)
            Return True
        Catch ex As Exception
            MessageBox.Show("تعذر تجهيز أعمدة إعدادات طلبات واستثناءات الرفع." & vbCrLf & ex.Message,
                            "ترقية قاعدة البيانات", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Only an exception counts as failure; the helper is called for its effect.
    ''' </summary>
    Private Function ApplySalesItemAuditLogMigration(ByVal connectionString As String) As Boolean
        Try
            SalesItemAuditHelper.EnsureSalesItemAuditSchema(connectionString)
            Return True
        Catch ex As Exception
            MessageBox.Show("تعذر تجهيز جدول متابعة أصناف فواتير البيع." & vbCrLf & ex.Message,
                            "ترقية قاعدة البيانات", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    Private Function ApplyLegacyTempStockReconciliationMigration(ByVal connectionString As String) As Boolean
        Return StockMovementHelper.EnsureLegacyTempStockOpeningBalancesReconciled(connectionString)
    End Function

    ''' <summary>
    ''' Creates the version ledger on first use. VersionNo is the primary key, so each version has
    ''' at most one row, and AppliedAt takes the server's GETDATE() at insert time. There is no
    ''' exception handling here, so failures propagate to the caller's catch.
    ''' </summary>
    Private Sub EnsureSchemaHistoryTable(ByVal connectionString As String)
        Dim sql As String =
            "IF OBJECT_ID(N'dbo.SchemaVersionHistory', N'U') IS NULL" & vbCrLf &
            "BEGIN" & vbCrLf &
            "    CREATE TABLE dbo.SchemaVersionHistory" & vbCrLf &
            "    (" & vbCrLf &
            "        VersionNo INT NOT NULL PRIMARY KEY," & vbCrLf &
            "        MigrationName NVARCHAR(200) NOT NULL," & vbCrLf &
            "        AppliedAt DATETIME NOT NULL CONSTRAINT DF_SchemaVersionHistory_AppliedAt DEFAULT(GETDATE())" & vbCrLf &
            "    );" & vbCrLf &
            "END;"

        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlCommand(sql, cn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' ISNULL turns the MAX of an empty table into 0, so a fresh ledger means every migration is
    ''' pending.
    ''' </summary>
    Private Function GetCurrentSchemaVersionInternal(ByVal connectionString As String) As Integer
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlCommand("SELECT ISNULL(MAX(VersionNo), 0) FROM dbo.SchemaVersionHistory", cn)
                Return Convert.ToInt32(cmd.ExecuteScalar())
            End Using
        End Using
    End Function

    ''' <summary>
    ''' The IF NOT EXISTS guard makes a repeated save of the same number a no-op instead of a
    ''' primary key violation. AppliedAt is left to the column default.
    ''' </summary>
    Private Sub SaveSchemaVersion(ByVal connectionString As String, ByVal versionNo As Integer, ByVal migrationName As String)
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlCommand(
                vbCrLf &
                "IF NOT EXISTS (SELECT 1 FROM dbo.SchemaVersionHistory WHERE VersionNo=@VersionNo)" & vbCrLf &
                "BEGIN" & vbCrLf &
                "    INSERT INTO dbo.SchemaVersionHistory (VersionNo, MigrationName)" & vbCrLf &
                "    VALUES (@VersionNo, @MigrationName)" & vbCrLf &
                "END", cn)
                ' AddWithValue infers INT from the Integer and NVARCHAR from the String, matching
                ' the ledger columns.
                cmd.Parameters.AddWithValue("@VersionNo", versionNo)
                cmd.Parameters.AddWithValue("@MigrationName", migrationName)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Creates or replaces dbo.vw_AllStockMovements. The view joins movements to product and
    ''' warehouse names and turns movement type codes into labels. The SELECT is built in a
    ''' StringBuilder and then embedded as a string literal inside EXEC.
    ''' </summary>
    Private Function EnsureAllMovementsView(ByVal connectionString As String) As Boolean
        Dim selectSql As New StringBuilder()
        selectSql.AppendLine("SELECT")
        selectSql.AppendLine("    sm.MovementID,")
        selectSql.AppendLine("    sm.MovementDate,")
        selectSql.AppendLine("    sm.MovementType,")
        ' Codes 1 to 12 get fixed Arabic labels. Any other code falls to ELSE and shows its number
        ' as text, so 13 appears as "13".
        selectSql.AppendLine("    CASE sm.MovementType")
        selectSql.AppendLine("        WHEN 1 THEN N'بيع'")
        selectSql.AppendLine("        WHEN 2 THEN N'مرتجع بيع'")
        selectSql.AppendLine("        WHEN 3 THEN N'مشتريات'")
        selectSql.AppendLine("        WHEN 4 THEN N'مرتجع شراء'")
        selectSql.AppendLine("        WHEN 5 THEN N'تسوية'")
        selectSql.AppendLine("        WHEN 6 THEN N'رصيد افتتاحي'")
        selectSql.AppendLine("        WHEN 7 THEN N'تحويل من مخزن'")
        selectSql.AppendLine("        WHEN 8 THEN N'تحويل إلى مخزن'")
        selectSql.AppendLine("        WHEN 9 THEN N'تسوية بيع بدون رصيد'")
        selectSql.AppendLine("        WHEN 10 THEN N'تحويل لمكان تاني'")
        selectSql.AppendLine("        WHEN 11 THEN N'استلام من مكان تاني'")
        selectSql.AppendLine("        WHEN 12 THEN N'مرتجع تحويل لم يُستلم'")
        selectSql.AppendLine("        ELSE CONVERT(NVARCHAR(30), sm.MovementType)")
        selectSql.AppendLine("    END AS MovementTypeName,")
        selectSql.AppendLine("    sm.ProductID,")
        selectSql.AppendLine("    RTRIM(ISNULL(p.ProductCode, '')) AS ProductCode,")
        selectSql.AppendLine("    RTRIM(ISNULL(p.ProductName, '')) AS ProductName,")
        selectSql.AppendLine("    RTRIM(ISNULL(sm.Barcode, '')) AS Barcode,")
        selectSql.AppendLine("    CAST(sm.Qty AS DECIMAL(18,4)) AS Qty,")
        selectSql.AppendLine("    CAST(sm.SignedQty AS DECIMAL(18,4)) AS SignedQty,")
        selectSql.AppendLine("    sm.WarehouseID,")
        ' Prefers the current name from dbo.Warehouses, falls back to the name stored on the
        ' movement row, then to an empty string.
        selectSql.AppendLine("    RTRIM(ISNULL(w.WarehouseName, ISNULL(sm.WarehouseName, ''))) AS WarehouseName,")
        selectSql.AppendLine("    sm.ExpiryDate,")
        selectSql.AppendLine("    RTRIM(ISNULL(sm.BatchNo, '')) AS BatchNo,")
        selectSql.AppendLine("    RTRIM(ISNULL(sm.AdjustmentReason, '')) AS AdjustmentReason,")
        selectSql.AppendLine("    RTRIM(ISNULL(sm.ReferenceNo, '')) AS ReferenceNo,")
        selectSql.AppendLine("    sm.ReferenceID,")
        selectSql.AppendLine("    sm.CreatedAt")
        selectSql.AppendLine("FROM dbo.StockMovement sm")
        ' The LEFT OUTER joins keep movements whose product or warehouse row no longer exists;
        ' those rows show blank names instead of disappearing.
        selectSql.AppendLine("LEFT OUTER JOIN dbo.Product p ON p.PID = sm.ProductID")
        selectSql.AppendLine("LEFT OUTER JOIN dbo.Warehouses w ON w.WarehouseID = sm.WarehouseID")

        ' CREATE VIEW must be the only statement in its batch, so both it and the ALTER go through
        ' EXEC. A stub view is created only when none exists, and the ALTER then always replaces
        ' the definition, so one script serves new and existing databases. Single quotes inside
        ' the SELECT, such as those around the labels, are doubled by EscapeSqlLiteral so they
        ' survive inside the N'...' literal.
        Dim sql As String =
            "IF OBJECT_ID(N'dbo.vw_AllStockMovements', N'V') IS NULL" & vbCrLf &
            "BEGIN" & vbCrLf &
            "    EXEC(N'CREATE VIEW dbo.vw_AllStockMovements AS SELECT CAST(0 AS INT) AS MovementID');" & vbCrLf &
            "END;" & vbCrLf & vbCrLf &
            "EXEC(N'ALTER VIEW dbo.vw_AllStockMovements AS" & vbCrLf &
            EscapeSqlLiteral(selectSql.ToString()) & "')"

        Try
            Using cn As New SqlConnection(connectionString)
                cn.Open()
                Using cmd As New SqlCommand(sql, cn)
                    cmd.ExecuteNonQuery()
                End Using
            End Using
            Return True
        Catch ex As Exception
            MessageBox.Show("تعذر تجهيز كويري كل الحركات." & vbCrLf & ex.Message,
                            "حركات المخزون", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Doubles each single quote so the text can sit inside a T-SQL string literal: "a'b" becomes
    ''' "a''b". Its one shown caller passes StringBuilder output, which is never Nothing.
    ''' </summary>
    Private Function EscapeSqlLiteral(ByVal value As String) As String
        Return value.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Cached front for the product metadata script. If SchemaReadyCache already reports
    ''' ProductMetadata ready for this connection string, it returns True with no database work.
    ''' Only a successful run marks it ready, so a failure is retried on the next call. showErrors
    ''' decides whether the core shows a message box.
    ''' </summary>
    Public Function EnsureProductMetadataSchema(ByVal connectionString As String,
                                             Optional ByVal showErrors As Boolean = True) As Boolean

        If SchemaReadyCache.IsSchemaReady("ProductMetadata", connectionString) Then
            Return True
        End If

        Dim result As Boolean = EnsureProductMetadataSchemaCore(connectionString, showErrors)
        If result Then
            SchemaReadyCache.MarkSchemaReady("ProductMetadata", connectionString)
        End If

        Return result
    End Function

    ''' <summary>
    ''' Each step is its own command because SQL Server compiles a whole batch before running it. A
    ''' column added in one batch can only be referenced by a later one, and the backfill steps
    ''' depend on this. Steps already run stay applied if a later one fails, and their guards skip
    ''' them on a re-run.
    ''' </summary>
    Private Function EnsureProductMetadataSchemaCore(ByVal connectionString As String,
                                                  ByVal showErrors As Boolean) As Boolean
        Try
            Using cn As New SqlConnection(connectionString)
                cn.Open()

                ' Order matters here. Lookup tables exist before their seed inserts, CreatedAt is
                ' added before LastModifiedAt is back-filled from it, and EmployeeId exists before
                ' LastModifiedByEmployeeId copies it. Seeds are inserted only into empty tables,
                ' so each gets a single default entry on first run. Example: a product with a
                ' CreatedAt value and a NULL LastModifiedAt gets LastModifiedAt equal to
                ' CreatedAt.
                Dim steps = {
                    "IF OBJECT_ID(N'dbo.Product_groups', N'U') IS NULL BEGIN CREATE TABLE dbo.Product_groups (GroupID INT IDENTITY(1,1) NOT NULL PRIMARY KEY, GroupNameAr NVARCHAR(200) NULL); END;",
                    "IF OBJECT_ID(N'dbo.Product_description', N'U') IS NULL BEGIN CREATE TABLE dbo.Product_description (ProductDescriptionID INT IDENTITY(1,1) NOT NULL PRIMARY KEY, ProductDescriptionNameAr NVARCHAR(200) NULL); END;",
                    "IF OBJECT_ID(N'dbo.Product_usage_causes', N'U') IS NULL BEGIN CREATE TABLE dbo.Product_usage_causes (UsageCauseID INT IDENTITY(1,1) NOT NULL PRIMARY KEY, UsageCauseNameAr NVARCHAR(200) NULL); END;",
                    "IF OBJECT_ID(N'dbo.Companies_Vendor', N'U') IS NULL BEGIN CREATE TABLE dbo.Companies_Vendor (ID INT IDENTITY(1,1) NOT NULL PRIMARY KEY, Name NVARCHAR(200) NULL); END;",
                    "IF OBJECT_ID(N'dbo.Product_active_ingredients', N'U') IS NULL BEGIN CREATE TABLE dbo.Product_active_ingredients (ActiveIngredientID INT IDENTITY(1,1) NOT NULL PRIMARY KEY, ActiveIngredientNameAr NVARCHAR(200) NULL); END;",
                    "IF COL_LENGTH('dbo.Product', 'ProductGroupID') IS NULL BEGIN ALTER TABLE dbo.Product ADD ProductGroupID INT NULL; END;",
                    "IF COL_LENGTH('dbo.Product', 'ProductDescriptionID') IS NULL BEGIN ALTER TABLE dbo.Product ADD ProductDescriptionID INT NULL; END;",
                    "IF COL_LENGTH('dbo.Product', 'UsageCauseID') IS NULL BEGIN ALTER TABLE dbo.Product ADD UsageCauseID INT NULL; END;",
                    "IF COL_LENGTH('dbo.Product', 'ProducerCompanyID') IS NULL BEGIN ALTER TABLE dbo.Product ADD ProducerCompanyID INT NULL; END;",
                    "IF COL_LENGTH('dbo.Product', 'ActiveIngredientID') IS NULL BEGIN ALTER TABLE dbo.Product ADD ActiveIngredientID INT NULL; END;",
                    "IF COL_LENGTH('dbo.Product', 'product_name_ar') IS NULL BEGIN ALTER TABLE dbo.Product ADD product_name_ar NVARCHAR(200) NULL; END;",
                    "IF COL_LENGTH('dbo.Product', 'IsServiceProduct') IS NULL BEGIN ALTER TABLE dbo.Product ADD IsServiceProduct BIT NOT NULL CONSTRAINT DF_Product_IsServiceProduct DEFAULT(0); END;",
                    "IF COL_LENGTH('dbo.Product', 'IsActive') IS NULL BEGIN ALTER TABLE dbo.Product ADD IsActive BIT NOT NULL CONSTRAINT DF_Product_IsActive DEFAULT(1); END;",
                    "IF COL_LENGTH('dbo.Product', 'ShortCode') IS NULL BEGIN ALTER TABLE dbo.Product ADD ShortCode NVARCHAR(100) NULL; END;",
                    "IF COL_LENGTH('dbo.Product', 'EmployeeId') IS NULL BEGIN ALTER TABLE dbo.Product ADD EmployeeId INT NULL; END;",
                    "IF COL_LENGTH('dbo.Product', 'IsActive') IS NOT NULL BEGIN UPDATE dbo.Product SET IsActive = 1 WHERE IsActive IS NULL; END;",
                    "IF COL_LENGTH('dbo.Product', 'CreatedAt') IS NULL BEGIN ALTER TABLE dbo.Product ADD CreatedAt DATETIME NOT NULL CONSTRAINT DF_Product_CreatedAt DEFAULT(GETDATE()); END;",
                    "IF COL_LENGTH('dbo.Product', 'LastModifiedAt') IS NULL BEGIN ALTER TABLE dbo.Product ADD LastModifiedAt DATETIME NULL; END;",
                    "IF COL_LENGTH('dbo.Product', 'LastModifiedAt') IS NOT NULL BEGIN UPDATE dbo.Product SET LastModifiedAt = ISNULL(CreatedAt, GETDATE()) WHERE LastModifiedAt IS NULL; END;",
                    "IF COL_LENGTH('dbo.Product', 'LastModifiedByEmployeeId') IS NULL BEGIN ALTER TABLE dbo.Product ADD LastModifiedByEmployeeId INT NULL; END;",
                    "IF COL_LENGTH('dbo.Product', 'LastModifiedByEmployeeId') IS NOT NULL BEGIN UPDATE dbo.Product SET LastModifiedByEmployeeId = EmployeeId WHERE LastModifiedByEmployeeId IS NULL AND EmployeeId IS NOT NULL; END;",
                    "IF NOT EXISTS (SELECT 1 FROM dbo.Product_groups) BEGIN INSERT INTO dbo.Product_groups (GroupNameAr) VALUES (N'عام'); END;",
                    "IF NOT EXISTS (SELECT 1 FROM dbo.Product_description) BEGIN INSERT INTO dbo.Product_description (ProductDescriptionNameAr) VALUES (N'وصف عام'); END;",
                    "IF NOT EXISTS (SELECT 1 FROM dbo.Product_usage_causes) BEGIN INSERT INTO dbo.Product_usage_causes (UsageCauseNameAr) VALUES (N'عام'); END;"
                }

                For Each stepSql In steps
                    Using cmd As New SqlCommand(stepSql, cn)
                        cmd.ExecuteNonQuery()
                    End Using
                Next

                ' Seeds the active ingredient lookup in the same way, but only when it has no
                ' rows.
                Using cmd As New SqlCommand(
                    "IF NOT EXISTS (SELECT 1 FROM dbo.Product_active_ingredients)" &
                    " BEGIN INSERT INTO dbo.Product_active_ingredients (ActiveIngredientNameAr) VALUES (N'عام'); END;", cn)
                    cmd.ExecuteNonQuery()
                End Using
            End Using

            Return True
        Catch ex As Exception
            ' With showErrors False, the failure is reported only through the return value.
            If showErrors Then
                MessageBox.Show("تعذر تجهيز جداول مجموعات ووصف الأصناف." & vbCrLf & ex.Message,
                                "ترقية قاعدة البيانات", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Adds the product flag columns; the BIT flags are NOT NULL with a default of 0, so existing
    ''' rows read as unset. It then fills product_has_expire only where it is NULL: 1 when
    ''' ExpiryDate converted to text is non-blank, otherwise 0. A NULL ExpiryDate becomes '' through
    ''' ISNULL and then NULL through NULLIF, giving 0. Rows that already hold a value keep it.
    ''' </summary>
    Public Function EnsureProductAdvancedFlagsSchema(ByVal connectionString As String) As Boolean
        Try
            Using cn As New SqlConnection(connectionString)
                cn.Open()

                Dim steps = {
                    "IF COL_LENGTH('dbo.Product', 'product_has_expire') IS NULL BEGIN ALTER TABLE dbo.Product ADD product_has_expire INT NULL; END;",
                    "IF COL_LENGTH('dbo.Product', 'IsShortProduct') IS NULL BEGIN ALTER TABLE dbo.Product ADD IsShortProduct BIT NOT NULL CONSTRAINT DF_Product_IsShortProduct DEFAULT(0); END;",
                    "IF COL_LENGTH('dbo.Product', 'IsDrugProduct') IS NULL BEGIN ALTER TABLE dbo.Product ADD IsDrugProduct BIT NOT NULL CONSTRAINT DF_Product_IsDrugProduct DEFAULT(0); END;",
                    "IF COL_LENGTH('dbo.Product', 'IsColdProduct') IS NULL BEGIN ALTER TABLE dbo.Product ADD IsColdProduct BIT NOT NULL CONSTRAINT DF_Product_IsColdProduct DEFAULT(0); END;",
                    "IF COL_LENGTH('dbo.Product', 'IsQuickItem') IS NULL BEGIN ALTER TABLE dbo.Product ADD IsQuickItem BIT NOT NULL CONSTRAINT DF_Product_IsQuickItem DEFAULT(0); END;",
                    "IF COL_LENGTH('dbo.Product', 'HideFromOnlineCompanies') IS NULL BEGIN ALTER TABLE dbo.Product ADD HideFromOnlineCompanies BIT NOT NULL CONSTRAINT DF_Product_HideFromOnlineCompanies DEFAULT(0); END;",
                    "IF COL_LENGTH('dbo.Product', 'product_has_expire') IS NOT NULL BEGIN UPDATE dbo.Product SET product_has_expire = CASE WHEN NULLIF(LTRIM(RTRIM(ISNULL(CONVERT(NVARCHAR(50), ExpiryDate), ''))), '') IS NULL THEN 0 ELSE 1 END WHERE product_has_expire IS NULL; END;"
                }

                For Each stepSql In steps
                    Using cmd As New SqlCommand(stepSql, cn)
                        cmd.ExecuteNonQuery()
                    End Using
                Next
            End Using

            Return True
        Catch ex As Exception
            MessageBox.Show("تعذر تجهيز أعلام خصائص الأصناف." & vbCrLf & ex.Message,
                            "ترقية قاعدة البيانات", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Adds ProductOrigin and folds its variant spellings into three labels. The blank step runs
    ''' first and gives empty or NULL origins the same label as the first group of variants.
    ''' Matching trims surrounding spaces, so padded values still match. Values outside the listed
    ''' spellings are left as they are, and rows already holding a target label are rewritten with
    ''' the same value on each call.
    ''' </summary>
    Public Function EnsureProductOriginSchema(ByVal connectionString As String,
                                              Optional ByVal showErrors As Boolean = True) As Boolean
        Try
            Using cn As New SqlConnection(connectionString)
                cn.Open()

                Dim steps = {
                    "IF COL_LENGTH('dbo.Product', 'ProductOrigin') IS NULL BEGIN ALTER TABLE dbo.Product ADD ProductOrigin NVARCHAR(50) NULL; END;",
                    "UPDATE dbo.Product SET ProductOrigin = N'محلى' WHERE ISNULL(LTRIM(RTRIM(ProductOrigin)), N'') = N'';",
                    "UPDATE dbo.Product SET ProductOrigin = N'محلى' WHERE LTRIM(RTRIM(ISNULL(ProductOrigin, N''))) IN (N'محلي', N'مصنع محلى', N'مصنع محلي');",
                    "UPDATE dbo.Product SET ProductOrigin = N'مستورد' WHERE LTRIM(RTRIM(ISNULL(ProductOrigin, N''))) IN (N'مستورد', N'مستورد خاص', N'مصنع مستورد', N'إستثمارى', N'استثمارى');",
                    "UPDATE dbo.Product SET ProductOrigin = N'اخرى' WHERE LTRIM(RTRIM(ISNULL(ProductOrigin, N''))) IN (N'اخرى', N'أخرى');"
                }

                For Each stepSql In steps
                    Using cmd As New SqlCommand(stepSql, cn)
                        cmd.ExecuteNonQuery()
                    End Using
                Next
            End Using

            Return True
        Catch ex As Exception
            If showErrors Then
                MessageBox.Show("تعذر تجهيز عمود منشأ الصنف." & vbCrLf & ex.Message,
                                "ترقية قاعدة البيانات", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Adds two customer columns in one batch with no error handling, so an exception reaches the
    ''' caller. EnsureCustomerSchemaCore adds the same two columns with the same guards and
    ''' constraint name, so either routine may run first.
    ''' </summary>
    Public Sub EnsureCustomerContactAndPaymentSchema(ByVal connectionString As String)
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlCommand(
                "IF COL_LENGTH('dbo.Customer','ContactNo2') IS NULL ALTER TABLE dbo.Customer ADD ContactNo2 NVARCHAR(50) NULL;" & vbCrLf &
                "IF COL_LENGTH('dbo.Customer','PaymentMethodCode') IS NULL ALTER TABLE dbo.Customer ADD PaymentMethodCode INT NOT NULL CONSTRAINT DF_Customer_PaymentMethodCode DEFAULT(1);", cn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Cached front for the customer script, following the same pattern as
    ''' EnsureProductMetadataSchema. A failed run is not cached and is retried next time.
    ''' </summary>
    Public Function EnsureCustomerSchema(ByVal connectionString As String) As Boolean
        If SchemaReadyCache.IsSchemaReady("Customer", connectionString) Then
            Return True
        End If

        Dim result As Boolean = EnsureCustomerSchemaCore(connectionString)
        If result Then
            SchemaReadyCache.MarkSchemaReady("Customer", connectionString)
        End If

        Return result
    End Function

    ''' <summary>
    ''' The search code schema runs first. If it reports False, the customer columns are not touched
    ''' at all.
    ''' </summary>
    Private Function EnsureCustomerSchemaCore(ByVal connectionString As String) As Boolean
        If Not CustomerSearchCodeHelper.EnsureCustomerSearchCodeSchema(connectionString) Then
            Return False
        End If

        Try
            Using cn As New SqlConnection(connectionString)
                cn.Open()

                ' Each data fix follows its column add. Blank CustomerSubType and
                ' CustomerClassification get fixed values, and PaymentMethodCode outside 1 to 7 is
                ' reset to 1: 0 or 9 becomes 1, and NULL becomes 1 through ISNULL. Platform
                ' sources are compared with spaces removed and rewritten only where they differ
                ' from the target spelling. Sources on non-platform customers, and sources that
                ' are blank, become NULL.
                Dim baseSteps = {
                    "IF COL_LENGTH('dbo.Customer', 'ContactNo2') IS NULL ALTER TABLE dbo.Customer ADD ContactNo2 NVARCHAR(50) NULL;",
                    "IF COL_LENGTH('dbo.Customer', 'CustomerSubType') IS NULL ALTER TABLE dbo.Customer ADD CustomerSubType NVARCHAR(50) NULL;",
                    "UPDATE dbo.Customer SET CustomerSubType = N'فردى' WHERE ISNULL(LTRIM(RTRIM(CustomerSubType)), N'') = N'';",
                    "IF COL_LENGTH('dbo.Customer', 'CustomerClassification') IS NULL ALTER TABLE dbo.Customer ADD CustomerClassification NVARCHAR(10) NULL;",
                    "IF NOT EXISTS (SELECT 1 FROM sys.default_constraints WHERE [name] = 'DF_Customer_CustomerClassification' AND parent_object_id = OBJECT_ID(N'dbo.Customer')) ALTER TABLE dbo.Customer ADD CONSTRAINT DF_Customer_CustomerClassification DEFAULT(N'D') FOR CustomerClassification;",
                    "UPDATE dbo.Customer SET CustomerClassification = N'D' WHERE ISNULL(LTRIM(RTRIM(CustomerClassification)), N'') = N'';",
                    "IF COL_LENGTH('dbo.Customer', 'PaymentMethodCode') IS NULL ALTER TABLE dbo.Customer ADD PaymentMethodCode INT NOT NULL CONSTRAINT DF_Customer_PaymentMethodCode DEFAULT(1);",
                    "UPDATE dbo.Customer SET PaymentMethodCode = 1 WHERE ISNULL(PaymentMethodCode, 0) NOT BETWEEN 1 AND 7;",
                    "IF COL_LENGTH('dbo.Customer', 'IsPlatformCustomer') IS NULL ALTER TABLE dbo.Customer ADD IsPlatformCustomer BIT NOT NULL CONSTRAINT DF_Customer_IsPlatformCustomer DEFAULT(0);",
                    "IF COL_LENGTH('dbo.Customer', 'PlatformSource') IS NULL ALTER TABLE dbo.Customer ADD PlatformSource NVARCHAR(50) NULL;",
                    "UPDATE dbo.Customer SET PlatformSource = N'انستا' WHERE REPLACE(LTRIM(RTRIM(ISNULL(PlatformSource, N''))), N' ', N'') = N'انستا' AND PlatformSource <> N'انستا';",
                    "UPDATE dbo.Customer SET PlatformSource = N'طلبات' WHERE REPLACE(LTRIM(RTRIM(ISNULL(PlatformSource, N''))), N' ', N'') = N'طلبات' AND PlatformSource <> N'طلبات';",
                    "UPDATE dbo.Customer SET PlatformSource = N'فيزيتا' WHERE REPLACE(LTRIM(RTRIM(ISNULL(PlatformSource, N''))), N' ', N'') = N'فيزيتا' AND PlatformSource <> N'فيزيتا';",
                    "UPDATE dbo.Customer SET PlatformSource = N'شفاء' WHERE REPLACE(LTRIM(RTRIM(ISNULL(PlatformSource, N''))), N' ', N'') = N'شفاء' AND PlatformSource <> N'شفاء';",
                    "UPDATE dbo.Customer SET PlatformSource = N'واتس اب' WHERE REPLACE(LTRIM(RTRIM(ISNULL(PlatformSource, N''))), N' ', N'') IN (N'واتساب', N'واتسآب', N'واتسابويب', N'واتسابWeb', N'واتسابweb', N'واتسابويب') AND PlatformSource <> N'واتس اب';",
                    "UPDATE dbo.Customer SET PlatformSource = NULL WHERE ISNULL(IsPlatformCustomer, 0) = 0 AND PlatformSource IS NOT NULL;",
                    "UPDATE dbo.Customer SET PlatformSource = NULL WHERE ISNULL(LTRIM(RTRIM(PlatformSource)), N'') = N'' AND PlatformSource IS NOT NULL;",
                    "IF COL_LENGTH('dbo.Customer', 'SellAtCost') IS NULL ALTER TABLE dbo.Customer ADD SellAtCost BIT NOT NULL CONSTRAINT DF_Customer_SellAtCost DEFAULT(0);",
                    "IF COL_LENGTH('dbo.Customer', 'AdditionalDiscountPercent') IS NULL ALTER TABLE dbo.Customer ADD AdditionalDiscountPercent DECIMAL(18,2) NOT NULL CONSTRAINT DF_Customer_AdditionalDiscountPercent DEFAULT(0);",
                    "IF COL_LENGTH('dbo.Customer', 'LocalOriginDiscount') IS NULL ALTER TABLE dbo.Customer ADD LocalOriginDiscount DECIMAL(18,2) NOT NULL CONSTRAINT DF_Customer_LocalOriginDiscount DEFAULT(0);",
                    "IF COL_LENGTH('dbo.Customer', 'ImportedOriginDiscount') IS NULL ALTER TABLE dbo.Customer ADD ImportedOriginDiscount DECIMAL(18,2) NOT NULL CONSTRAINT DF_Customer_ImportedOriginDiscount DEFAULT(0);",
                    "IF COL_LENGTH('dbo.Customer', 'OtherOriginDiscount') IS NULL ALTER TABLE dbo.Customer ADD OtherOriginDiscount DECIMAL(18,2) NOT NULL CONSTRAINT DF_Customer_OtherOriginDiscount DEFAULT(0);",
                    "UPDATE dbo.Customer SET LocalOriginDiscount = 0 WHERE LocalOriginDiscount IS NULL;",
                    "UPDATE dbo.Customer SET ImportedOriginDiscount = 0 WHERE ImportedOriginDiscount IS NULL;",
                    "UPDATE dbo.Customer SET OtherOriginDiscount = 0 WHERE OtherOriginDiscount IS NULL;"
                }

                ' CustomerClassification is added as a plain NULL column, and its default
                ' constraint comes from a separate guarded step. This way databases that already
                ' had the column and new ones both end up with the default.
                Dim steps As New List(Of String)(baseSteps)
                steps.Add("IF COL_LENGTH('dbo.Customer', 'WhatsAppSendCount') IS NULL ALTER TABLE dbo.Customer ADD WhatsAppSendCount INT NOT NULL CONSTRAINT DF_Customer_WhatsAppSendCount DEFAULT(0);")
                steps.Add("IF COL_LENGTH('dbo.Customer', 'WhatsAppLastSentAt') IS NULL ALTER TABLE dbo.Customer ADD WhatsAppLastSentAt DATETIME NULL;")

                ' In the backfill UPDATE, every expression sees the values from before the
                ' statement. A row with both dates NULL therefore gets UpdatedAt from the inner
                ' GETDATE() rather than from the new CreatedAt, and both take the statement's
                ' GETDATE() value.
                Dim auditSteps = {
                    "IF COL_LENGTH('dbo.Customer', 'CreatedAt') IS NULL ALTER TABLE dbo.Customer ADD CreatedAt DATETIME NULL CONSTRAINT DF_Customer_CreatedAt DEFAULT(GETDATE());",
                    "IF COL_LENGTH('dbo.Customer', 'UpdatedAt') IS NULL ALTER TABLE dbo.Customer ADD UpdatedAt DATETIME NULL CONSTRAINT DF_Customer_UpdatedAt DEFAULT(GETDATE());",
                    "IF COL_LENGTH('dbo.Customer', 'UpdatedByEmployeeId') IS NULL ALTER TABLE dbo.Customer ADD UpdatedByEmployeeId INT NULL;",
                    "UPDATE dbo.Customer SET CreatedAt = ISNULL(CreatedAt, GETDATE()), UpdatedAt = ISNULL(UpdatedAt, ISNULL(CreatedAt, GETDATE())) WHERE CreatedAt IS NULL OR UpdatedAt IS NULL;"
                }
                steps.AddRange(auditSteps)

                ' The filtered unique index allows at most one platform customer per
                ' PlatformSource. It is created only when no two platform customers share a
                ' trimmed source. Otherwise this step does nothing, and the check repeats on each
                ' uncached call until the duplicates are gone.
                steps.Add(String.Join(vbCrLf, {
                    "IF NOT EXISTS (",
                    "    SELECT 1",
                    "    FROM sys.indexes",
                    "    WHERE [name] = 'UX_Customer_PlatformSource_UniquePlatformCustomer'",
                    "      AND object_id = OBJECT_ID(N'dbo.Customer')",
                    ")",
                    "BEGIN",
                    "    IF NOT EXISTS (",
                    "        SELECT 1",
                    "        FROM dbo.Customer",
                    "        WHERE ISNULL(IsPlatformCustomer, 0) = 1",
                    "          AND ISNULL(LTRIM(RTRIM(PlatformSource)), N'') <> N''",
                    "        GROUP BY LTRIM(RTRIM(PlatformSource))",
                    "        HAVING COUNT(1) > 1",
                    "    )",
                    "    BEGIN",
                    "        CREATE UNIQUE INDEX UX_Customer_PlatformSource_UniquePlatformCustomer",
                    "        ON dbo.Customer(PlatformSource)",
                    "        WHERE IsPlatformCustomer = 1 AND PlatformSource IS NOT NULL;",
                    "    END",
                    "END"
                }))

                ' All steps go to the server in one batch, each inside EXEC, so each is compiled
                ' only when reached and can use columns added by earlier steps. SET XACT_ABORT ON
                ' makes a runtime error end the batch, so later steps do not run and the error
                ' reaches the client as an exception. Single quotes are doubled because each step
                ' is placed inside N'...'.
                Dim scriptBuilder As New StringBuilder("SET XACT_ABORT ON;" & vbCrLf)

                For Each stepSql In steps
                    scriptBuilder.Append("EXEC(N'").Append(stepSql.Replace("'", "''")).Append("');").AppendLine()
                Next

                Using cmd As New SqlCommand(scriptBuilder.ToString(), cn)
                    ' Two minutes for the whole batch, which rewrites Customer rows several times.
                    cmd.CommandTimeout = 120
                    cmd.ExecuteNonQuery()
                End Using
            End Using

            Return True
        Catch ex As Exception
            MessageBox.Show("تعذر تجهيز جدول العميل." & vbCrLf & ex.Message,
                            "ترقية قاعدة البيانات", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Adds the invoice send counter and last-sent time. The counter defaults to 0, so existing
    ''' invoices start at zero and the time stays NULL.
    ''' </summary>
    Public Function EnsureInvoiceWhatsAppTrackingSchema(ByVal connectionString As String) As Boolean
        Try
            Using cn As New SqlConnection(connectionString)
                cn.Open()

                Dim steps = {
                    "IF COL_LENGTH('dbo.InvoiceInfo', 'WhatsAppSendCount') IS NULL BEGIN ALTER TABLE dbo.InvoiceInfo ADD WhatsAppSendCount INT NOT NULL CONSTRAINT DF_InvoiceInfo_WhatsAppSendCount DEFAULT(0); END;",
                    "IF COL_LENGTH('dbo.InvoiceInfo', 'WhatsAppLastSentAt') IS NULL BEGIN ALTER TABLE dbo.InvoiceInfo ADD WhatsAppLastSentAt DATETIME NULL; END;"
                }

                For Each stepSql In steps
                    Using cmd As New SqlCommand(stepSql, cn)
                        cmd.ExecuteNonQuery()
                    End Using
                Next
            End Using

            Return True
        Catch ex As Exception
            MessageBox.Show("تعذر تجهيز حقول تتبع إرسال واتساب في جدول الفواتير." & vbCrLf & ex.Message,
                            "ترقية قاعدة البيانات", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Adds a nullable notes column of up to 1000 characters, so existing invoices get NULL.
    ''' </summary>
    Public Function EnsureInvoiceSalesNotesSchema(ByVal connectionString As String) As Boolean
        Try
            Using cn As New SqlConnection(connectionString)
                cn.Open()

                Using cmd As New SqlCommand(
                    "IF COL_LENGTH('dbo.InvoiceInfo', 'InvoiceNotes') IS NULL BEGIN ALTER TABLE dbo.InvoiceInfo ADD InvoiceNotes NVARCHAR(1000) NULL; END;", cn)
                    cmd.ExecuteNonQuery()
                End Using
            End Using

            Return True
        Catch ex As Exception
            MessageBox.Show("تعذر تجهيز حقل ملاحظات فاتورة البيع." & vbCrLf & ex.Message,
                            "ترقية قاعدة البيانات", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Links subcategories to categories by number instead of text. Category gains an identity
    ''' CategoryID made unique so a foreign key can reference it, and names used on subcategories
    ''' but missing from Category are inserted. Subcategories are linked by trimmed name, their text
    ''' is aligned with the linked category's name, and products copy it. Example: a subcategory
    ''' with Category " Drinks " and no matching row adds "Drinks", takes its new id, and its
    ''' products get Category "Drinks".
    ''' </summary>
    Public Function EnsureCategoryRelationshipSchema(ByVal connectionString As String,
                                                 Optional ByVal showErrors As Boolean = True) As Boolean
        Try
            Using cn As New SqlConnection(connectionString)
                cn.Open()

                ' The RAISERROR step, at severity 16, reaches the client as an exception, so the
                ' catch returns False before the index and foreign key are created. This happens
                ' when a subcategory's Category is NULL or blank, because the insert and link
                ' steps skip those rows.
                Dim steps = {
                    "IF COL_LENGTH('dbo.Category', 'CategoryID') IS NULL ALTER TABLE dbo.Category ADD CategoryID INT IDENTITY(1,1) NOT NULL;",
                    "IF NOT EXISTS (SELECT 1 FROM sys.key_constraints WHERE [type] = 'UQ' AND [name] = 'UQ_Category_CategoryID') ALTER TABLE dbo.Category ADD CONSTRAINT UQ_Category_CategoryID UNIQUE (CategoryID);",
                    "IF COL_LENGTH('dbo.SubCategory', 'CategoryID') IS NULL ALTER TABLE dbo.SubCategory ADD CategoryID INT NULL;",
                    "IF COL_LENGTH('dbo.SubCategory', 'Category') IS NULL ALTER TABLE dbo.SubCategory ADD Category NVARCHAR(100) NULL;",
                    "IF COL_LENGTH('dbo.Product', 'Category') IS NULL ALTER TABLE dbo.Product ADD Category NVARCHAR(100) NULL;",
                    "INSERT INTO dbo.Category (CategoryName) " &
                    "SELECT DISTINCT LTRIM(RTRIM(sc.Category)) AS CategoryName " &
                    "FROM dbo.SubCategory sc " &
                    "WHERE LTRIM(RTRIM(sc.Category)) <> '' " &
                    "  AND NOT EXISTS " &
                    "  (SELECT 1 FROM dbo.Category c WHERE LTRIM(RTRIM(c.CategoryName)) = LTRIM(RTRIM(sc.Category)));",
                    "UPDATE sc SET sc.CategoryID = c.CategoryID " &
                    "FROM dbo.SubCategory sc " &
                    "INNER JOIN dbo.Category c ON LTRIM(RTRIM(c.CategoryName)) = LTRIM(RTRIM(sc.Category)) " &
                    "WHERE sc.CategoryID IS NULL;",
                    "UPDATE sc SET sc.Category = c.CategoryName " &
                    "FROM dbo.SubCategory sc " &
                    "INNER JOIN dbo.Category c ON sc.CategoryID = c.CategoryID " &
                    "WHERE LTRIM(RTRIM(sc.Category)) <> LTRIM(RTRIM(c.CategoryName));",
                    "UPDATE p SET p.Category = ISNULL(c.CategoryName, sc.Category) " &
                    "FROM dbo.Product p " &
                    "INNER JOIN dbo.SubCategory sc ON p.SubCategoryID = sc.ID " &
                    "LEFT JOIN dbo.Category c ON sc.CategoryID = c.CategoryID " &
                    "WHERE ISNULL(LTRIM(RTRIM(p.Category)), '') <> LTRIM(RTRIM(ISNULL(c.CategoryName, sc.Category)));",
                    "IF EXISTS (SELECT 1 FROM dbo.SubCategory WHERE CategoryID IS NULL) RAISERROR(N'تعذر ربط بعض الفئات الفرعية بالفئات الرئيسية.', 16, 1);",
                    "IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE [name] = 'IX_SubCategory_CategoryID' AND object_id = OBJECT_ID(N'dbo.SubCategory')) CREATE INDEX IX_SubCategory_CategoryID ON dbo.SubCategory(CategoryID);",
                    "IF NOT EXISTS (SELECT 1 FROM sys.foreign_keys WHERE [name] = 'FK_SubCategory_Category_CategoryID') ALTER TABLE dbo.SubCategory WITH CHECK ADD CONSTRAINT FK_SubCategory_Category_CategoryID FOREIGN KEY (CategoryID) REFERENCES dbo.Category(CategoryID);"
                }

                ' Separate commands let later steps see the CategoryID columns added by earlier
                ' ones. A failure leaves the steps before it applied.
                For Each stepSql In steps
                    Using cmd As New SqlCommand(stepSql, cn)
                        cmd.ExecuteNonQuery()
                    End Using
                Next
            End Using

            Return True
        Catch ex As Exception
            If showErrors Then
                MessageBox.Show("تعذر تجهيز الربط بين الفئات الرئيسية والفرعية." & vbCrLf & ex.Message,
                                "ترقية قاعدة البيانات", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If

            Return False
        End Try
    End Function

End Module
