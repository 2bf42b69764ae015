' Prepares a SQL Server database for the application and leaves it ready for login.
' EnsureInvDatabaseReady works through master first: it checks whether the database exists, and if
' not it either restores a default backup found beside the executable or creates an empty
' database. It then runs db_schema.sql when the core tables are missing, applies the upgrade,
' employee and finance schema helpers, gives an empty new database three fixed warehouses, and
' seeds required rows in one transaction. Any failure is reported through errorMessage, and a
' database created in that same call is dropped so the next attempt starts from nothing.
Imports System.Data.SqlClient
Imports System.IO

Public Module InitialDatabaseSetupHelper
    Public Const DefaultDatabaseName As String = "INV_DB"
    ''' <summary>
    ''' The admin login is seeded by SeedRequiredData, which stores the password passed through
    ''' ModFunc.Encrypt rather than this plain text.
    ''' </summary>
    Public Const DefaultAdminUserName As String = "admin"
    Public Const DefaultAdminPassword As String = "admin"
    ''' <summary>
    ''' These three names go to warehouse IDs 1, 2 and 3 in ResetToDefaultWarehouses.
    ''' SeedRequiredData's script writes the main name as a literal rather than reading this
    ''' constant.
    ''' </summary>
    Public Const DefaultMainWarehouseName As String = "المخزن الرئيسي"
    Public Const DefaultSubWarehouseName As String = "مخزن فرعي"
    Public Const DefaultExpiredWarehouseName As String = "مخزن منتهي الصلاحية"
    ''' <summary>The sub-category under the category «عام» that the product card gives a new product.</summary>
    Public Const DefaultSubCategoryName As String = "عام"

    ''' <summary>
    ''' Returns True once the database exists, has its core tables, has passed every upgrade and
    ''' schema step, holds the seed rows and reports schema version 36 or later. The ByRef outputs
    ''' give the target connection string, whether this call created the database, and the error
    ''' text when the result is False.
    ''' </summary>
    Public Function EnsureInvDatabaseReady(serverConnectionString As String,
                                           ByRef databaseConnectionString As String,
                                           ByRef databaseCreated As Boolean,
                                           ByRef errorMessage As String,
                                           Optional databaseName As String = DefaultDatabaseName) As Boolean
        ' Outputs are cleared first, so an early return never leaves values from an earlier call
        ' in the caller's variables.
        databaseConnectionString = ""
        databaseCreated = False
        errorMessage = ""
        ' A Nothing name becomes empty and surrounding spaces are trimmed, e.g. " INV_DB " becomes
        ' "INV_DB", while an all-space name is rejected just below.
        databaseName = If(databaseName, "").Trim()
        If databaseName = "" Then
            errorMessage = "اسم قاعدة البيانات غير صالح."
            Return False
        End If

        ' A restored backup keeps the warehouses it already holds, so this flag makes the call
        ' skip the warehouse reset for that copy.
        Dim bakRestored As Boolean = False

        Try
            ' Connects to master because the target database may not exist yet. The target
            ' connection string below is built from this builder, so it keeps the same server,
            ' credentials and MARS setting.
            Dim masterBuilder As New SqlConnectionStringBuilder(AppRuntimeSettings.NormalizeConnectionStringSetting(serverConnectionString)) With {
                .InitialCatalog = "master",
                .MultipleActiveResultSets = True
            }

            Using cnMaster As New SqlConnection(masterBuilder.ConnectionString)
                cnMaster.Open()
                ' databaseCreated is set before anything is created. If the restore or create
                ' fails, or any later step fails, the catch block still treats the database as new
                ' and drops it.
                databaseCreated = Not DatabaseExists(cnMaster, databaseName)

                ' The backup is looked up only in the program folder. When it is absent, an empty
                ' database is created instead and filled by the schema script.
                Dim bakPath As String = IO.Path.Combine(Application.StartupPath, "INV_DB_default.bak")

                If databaseCreated AndAlso IO.File.Exists(bakPath) Then
                    ' نسخة العميل تأتي من backup الافتراضي فيها المخزن الرئيسي فقط.
                    ' عدم استدعاء ResetToDefaultWarehouses هنا يحافظ على نسخة المخزن الرئيسي الواحد.
                    RestoreDefaultClientDatabase(cnMaster, databaseName, bakPath)
                    bakRestored = True
                ElseIf databaseCreated Then
                    ' Doubling "]" escapes the name inside the bracketed identifier, e.g. a]b
                    ' becomes [a]]b].
                    Dim safeDatabaseName As String = databaseName.Replace("]", "]]")
                    ' Arabic_CI_AS gives the empty database case-insensitive, accent-sensitive
                    ' Arabic comparison. A restored backup keeps whatever collation it was made
                    ' with.
                    Using cmdCreate As New SqlCommand("CREATE DATABASE [" + safeDatabaseName + "] COLLATE Arabic_CI_AS;", cnMaster)
                        ' A timeout of 0 means no limit. The create, restore and script steps can
                        ' run past the 30-second default.
                        cmdCreate.CommandTimeout = 0
                        cmdCreate.ExecuteNonQuery()
                    End Using
                End If
            End Using

            Dim databaseBuilder As New SqlConnectionStringBuilder(masterBuilder.ConnectionString) With {
                .InitialCatalog = databaseName
            }
            databaseConnectionString = databaseBuilder.ConnectionString

            ' Only the Registration, Customer and Product tables are checked. When all three
            ' exist, a restored backup or an existing database skips the bootstrap script and goes
            ' straight to upgrades.
            If Not CoreSchemaExists(databaseConnectionString) Then
                ExecuteBootstrapSchema(databaseConnectionString)
            End If

            ' The upgrade, employee and finance helpers report failure by returning False. Turning
            ' that into an exception sends it to the single catch block, which drops a new
            ' database. SeedRequiredData's script uses FinanceAccount, SecurityRole and Employee
            ' without checking that they exist, so these steps must come first.
            If Not DatabaseUpgradeHelper.EnsureClientDatabaseUpToDate(databaseConnectionString) Then
                Throw New InvalidOperationException("تعذر تطبيق تحديثات قاعدة البيانات حتى الإصدار 36.")
            End If

            If Not EmployeeHelper.EnsureEmployeeSchema(databaseConnectionString) Then
                Throw New InvalidOperationException("تعذر تجهيز جداول الموظفين والصلاحيات.")
            End If

            If Not FinanceAccountHelper.EnsureFinanceAccountSchema(databaseConnectionString) Then
                Throw New InvalidOperationException("تعذر تجهيز الخزنة ونقطة البيع.")
            End If

            ' Only an empty, newly created database gets the fixed warehouses. Because this runs
            ' before seeding, the seed's warehouse check already finds the main warehouse by name
            ' and inserts no second one.
            If databaseCreated AndAlso Not bakRestored Then
                ResetToDefaultWarehouses(databaseConnectionString)
            End If

            ' Seeding runs on every call, including against an existing database, so the admin
            ' role, user and employee are refreshed each time.
            SeedRequiredData(databaseConnectionString)

            ' This final check applies whichever path produced the database: restore, empty create
            ' or existing.
            Dim schemaVersion As Integer = DatabaseUpgradeHelper.GetDatabaseSchemaVersion(databaseConnectionString)
            If schemaVersion < 36 Then
                Throw New InvalidOperationException("إصدار قاعدة البيانات بعد التهيئة هو " & schemaVersion.ToString() & " والمطلوب 36 أو أحدث.")
            End If

            Return True
        Catch ex As Exception
            errorMessage = ex.Message
            ' Only a database created in this call is dropped; an existing database is left as it
            ' was. The drop takes the raw server string because databaseConnectionString may not
            ' have been built when the failure happened.
            If databaseCreated Then
                TryDropNewIncompleteDatabase(serverConnectionString, databaseName)
                databaseConnectionString = ""
            End If
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes every warehouse row and inserts three rows with fixed IDs: 1 for main, 2 for sub and
    ''' 3 for expired. Warehouse references in company, finance-account and integration-settings
    ''' tables are set to warehouse 1 or cleared. Only the columns named in the script are changed.
    ''' </summary>
    Public Sub ResetToDefaultWarehouses(connectionString As String)
        ' The schema helpers run first so that every Warehouses column named in the INSERT exists.
        WarehouseHelper.EnsureWarehouseSchema(connectionString)
        WarehouseLocationHelper.EnsureWarehouseLocationSchema(connectionString)

        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' XACT_ABORT rolls back the whole transaction on any error, so the table is never left
            ' empty. The explicit IDs need IDENTITY_INSERT, and reseeding to 3 makes the next new
            ' warehouse get ID 4. Optional tables and columns are updated through EXEC only when
            ' present, because a plain UPDATE naming a missing column would fail while the batch
            ' compiles.
            Using cmd As New SqlCommand("
SET XACT_ABORT ON;
BEGIN TRAN;
DELETE FROM dbo.Warehouses;
SET IDENTITY_INSERT dbo.Warehouses ON;
INSERT INTO dbo.Warehouses (WarehouseID, WarehouseName, IsActive, IsDefaultPurchase, IsDefaultSale, IsDefaultTransfer,
    WarehouseScope, WarehouseKind, ServerAddress, IsReplicationEnabled, IsLocked, LockPasswordHash, LocationWarehouseID, IsHeadOffice)
VALUES (1, @Main, 1, 1, 1, 1, N'Internal', N'Main', NULL, 0, 0, NULL, 1, 1),
       (2, @Sub, 1, 0, 0, 0, N'Internal', N'Sub', NULL, 0, 0, NULL, 1, 0),
       (3, @Expired, 1, 0, 0, 0, N'Internal', N'Expired', NULL, 0, 0, NULL, 1, 0);
SET IDENTITY_INSERT dbo.Warehouses OFF;
DBCC CHECKIDENT ('dbo.Warehouses', RESEED, 3) WITH NO_INFOMSGS;
IF COL_LENGTH('dbo.Company', 'TalbatWarehouseID') IS NOT NULL EXEC (N'UPDATE dbo.Company SET TalbatWarehouseID = 1;');
IF COL_LENGTH('dbo.FinanceAccount', 'OwnerWarehouseID') IS NOT NULL EXEC (N'UPDATE dbo.FinanceAccount SET OwnerWarehouseID = NULL;');
IF OBJECT_ID(N'dbo.GardOnlineSettings', N'U') IS NOT NULL AND COL_LENGTH('dbo.GardOnlineSettings', 'WarehouseID') IS NOT NULL EXEC (N'UPDATE dbo.GardOnlineSettings SET WarehouseID = 1;');
IF OBJECT_ID(N'dbo.ShefaaSettings', N'U') IS NOT NULL AND COL_LENGTH('dbo.ShefaaSettings', 'WarehouseID') IS NOT NULL EXEC (N'UPDATE dbo.ShefaaSettings SET WarehouseID = 1;');
COMMIT;", cn)

                cmd.CommandTimeout = 0
                cmd.Parameters.AddWithValue("@Main", DefaultMainWarehouseName)
                cmd.Parameters.AddWithValue("@Sub", DefaultSubWarehouseName)
                cmd.Parameters.AddWithValue("@Expired", DefaultExpiredWarehouseName)
                cmd.ExecuteNonQuery()
            End Using
        End Using

        ' The lookup cache is cleared after the commit so that warehouse IDs and names cached
        ' before the reset are not reused.
        WarehouseHelper.InvalidateWarehouseLookupCache()
    End Sub

    ''' <summary>
    ''' On a SqlException from the first attempt, the backup is copied into a folder under
    ''' CommonApplicationData, overwriting any earlier copy, and the restore is retried once. A
    ''' second failure, or any other exception type, goes up to EnsureInvDatabaseReady.
    ''' </summary>
    Private Sub RestoreDefaultClientDatabase(masterConnection As SqlConnection, databaseName As String, backupPath As String)
        Try
            RestoreDatabaseFrom(masterConnection, databaseName, backupPath)
        Catch sx As SqlException
            ' الفولدر المضغوط ممكن يتولد في C:\ProgramData ويكون للـ SQL Server صلاحية قراءة خاصة بمسار التثبيت.
            Dim safeBakFolder = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "TorreVel")
            IO.Directory.CreateDirectory(safeBakFolder)
            Dim safeBakPath = IO.Path.Combine(safeBakFolder, IO.Path.GetFileName(backupPath))
            IO.File.Copy(backupPath, safeBakPath, True)
            RestoreDatabaseFrom(masterConnection, databaseName, safeBakPath)
        End Try
    End Sub

    ''' <summary>
    ''' Restores the backup under databaseName and moves its data and log files into the server's
    ''' folders. The files are named from databaseName, e.g. INV_DB becomes INV_DB.mdf and
    ''' INV_DB_log.ldf.
    ''' </summary>
    Private Sub RestoreDatabaseFrom(masterConnection As SqlConnection, databaseName As String, backupPath As String)
        Dim dataLogical As String = ""
        Dim logLogical As String = ""
        ' FILELISTONLY lists the logical files inside the backup, with Type D for data and L for
        ' log. Only the first file of each type is taken for the MOVE clauses.
        Using cmdFileList As New SqlCommand("RESTORE FILELISTONLY FROM DISK = @Path", masterConnection)
            cmdFileList.CommandTimeout = 0
            cmdFileList.Parameters.AddWithValue("@Path", backupPath)
            Using reader = cmdFileList.ExecuteReader()
                While reader.Read()
                    Dim fileType As String = Convert.ToString(reader("Type")).Trim().ToUpperInvariant()
                    If fileType = "D" AndAlso dataLogical = "" Then dataLogical = Convert.ToString(reader("LogicalName"))
                    If fileType = "L" AndAlso logLogical = "" Then logLogical = Convert.ToString(reader("LogicalName"))
                End While
            End Using
        End Using

        ' Both logical names are required, because RESTORE needs one MOVE clause for each.
        If dataLogical = "" OrElse logLogical = "" Then
            Throw New InvalidOperationException("ملف الداتا الافتراضية غير صالح: " & backupPath)
        End If

        Dim dataFolder As String = ""
        Dim logFolder As String = ""
        ' SERVERPROPERTY gives NULL when the instance has no default data or log path configured;
        ' the reader maps NULL to an empty string.
        Using cmdPaths As New SqlCommand("SELECT CAST(SERVERPROPERTY('InstanceDefaultDataPath') AS NVARCHAR(4000)), CAST(SERVERPROPERTY('InstanceDefaultLogPath') AS NVARCHAR(4000))", masterConnection)
            Using reader = cmdPaths.ExecuteReader()
                If reader.Read() Then
                    dataFolder = If(reader.IsDBNull(0), "", reader.GetString(0))
                    logFolder = If(reader.IsDBNull(1), "", reader.GetString(1))
                End If
            End Using
        End Using

        ' لو نسخة SQL بدون DefaultDataPath/DefaultLogPath (مثل LocalDB مع ملف مدار)،
        ' نستخدم فولدر ملفات النظام الحالية لـ master عشان نلاقي SQL فعلاً، بدل ما نطلع خطأ 5123 / 487.
        If dataFolder = "" Then
            ' Takes the folder of master's data file, where type 0 means a rows file. For
            ' C:\Data\master.mdf, LEN is 18 and the reversed backslash is at position 11, so LEFT
            ' keeps 18-11+1 = 8 characters: C:\Data\.
            Using cmdMasterPaths As New SqlCommand("SELECT TOP 1 LEFT(physical_name, LEN(physical_name) - CHARINDEX('\', REVERSE(physical_name)) + 1) FROM sys.master_files WHERE database_id = DB_ID('master') AND type = 0", masterConnection)
                dataFolder = Convert.ToString(cmdMasterPaths.ExecuteScalar())
            End Using
        End If
        ' When no log path is known, the log file goes beside the data file.
        If logFolder = "" Then logFolder = dataFolder

        Dim safeDatabaseName As String = databaseName.Replace("]", "]]")
        ' RECOVERY brings the database online as soon as the restore ends. The identifier uses the
        ' escaped name, while the file paths use the unescaped databaseName.
        Using cmdRestore As New SqlCommand("RESTORE DATABASE [" + safeDatabaseName + "] FROM DISK = @Path WITH MOVE @DataLogical TO @DataFile, MOVE @LogLogical TO @LogFile, RECOVERY;", masterConnection)
            cmdRestore.CommandTimeout = 0
            cmdRestore.Parameters.AddWithValue("@Path", backupPath)
            cmdRestore.Parameters.AddWithValue("@DataLogical", dataLogical)
            cmdRestore.Parameters.AddWithValue("@LogLogical", logLogical)
            cmdRestore.Parameters.AddWithValue("@DataFile", IO.Path.Combine(dataFolder, databaseName & ".mdf"))
            cmdRestore.Parameters.AddWithValue("@LogFile", IO.Path.Combine(logFolder, databaseName & "_log.ldf"))
            cmdRestore.ExecuteNonQuery()
        End Using
    End Sub

    Private Function DatabaseExists(masterConnection As SqlConnection, databaseName As String) As Boolean
        Using cmd As New SqlCommand("SELECT TOP 1 1 FROM sys.databases WHERE [name]=@DatabaseName", masterConnection)
            cmd.Parameters.AddWithValue("@DatabaseName", databaseName)
            ' ExecuteScalar returns Nothing when no row matches, so any returned value means the
            ' name exists.
            Return cmd.ExecuteScalar() IsNot Nothing
        End Using
    End Function

    ''' <summary>
    ''' Opens the target database directly. All three tables present counts as a schema, while a
    ''' partial set counts as none, and in that case the whole script runs again.
    ''' </summary>
    Private Function CoreSchemaExists(connectionString As String) As Boolean
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlCommand("SELECT CASE WHEN OBJECT_ID(N'dbo.Registration', N'U') IS NOT NULL AND OBJECT_ID(N'dbo.Customer', N'U') IS NOT NULL AND OBJECT_ID(N'dbo.Product', N'U') IS NOT NULL THEN 1 ELSE 0 END", cn)
                Return Convert.ToInt32(cmd.ExecuteScalar()) = 1
            End Using
        End Using
    End Function

    ''' <summary>
    ''' GO is a client batch separator that SQL Server rejects, so the file is split on lines whose
    ''' only content is GO, in any case and with spaces ignored. Batches run without a transaction,
    ''' so a failure leaves earlier batches applied.
    ''' </summary>
    Private Sub ExecuteBootstrapSchema(connectionString As String)
        Dim schemaPath As String = IO.Path.Combine(Application.StartupPath, "db_schema.sql")
        If Not IO.File.Exists(schemaPath) Then
            Throw New IO.FileNotFoundException("ملف بنية قاعدة البيانات db_schema.sql غير موجود بجوار البرنامج.", schemaPath)
        End If

        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Dim batch As New Text.StringBuilder()
            For Each line In IO.File.ReadLines(schemaPath, Text.Encoding.UTF8)
                If line.Trim().Equals("GO", StringComparison.OrdinalIgnoreCase) Then
                    ExecuteBatch(cn, batch.ToString())
                    batch.Clear()
                Else
                    batch.AppendLine(line)
                End If
            Next
            ' This runs the text after the last GO. A file ending in GO leaves an empty batch,
            ' which ExecuteBatch skips.
            ExecuteBatch(cn, batch.ToString())
        End Using
    End Sub

    Private Sub ExecuteBatch(connection As SqlConnection, sql As String)
        ' Blank batches, such as the one between two consecutive GO lines, are skipped rather than
        ' sent to the server.
        If String.IsNullOrWhiteSpace(sql) Then Return
        Using cmd As New SqlCommand(sql, connection)
            cmd.CommandTimeout = 0
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Runs in one transaction. Company, warehouse, cash customer and supplier, unit, category and
    ''' the default sub-category are inserted only when missing by ID or name. The admin role, user
    ''' and employee are refreshed on every run.
    ''' </summary>
    Public Sub SeedRequiredData(connectionString As String)
        ' The cash-customer INSERT names many Customer columns. Because the script compiles as one
        ' batch, a single missing column would fail the whole seed.
        If Not DatabaseUpgradeHelper.EnsureCustomerSchema(connectionString) Then
            Throw New InvalidOperationException("تعذر تجهيز أعمدة العملاء قبل تهيئة البيانات الأساسية.")
        End If

        ' Screen keys are made distinct case-insensitively, sorted and comma-joined. For example,
        ' b, A, a becomes "A,b", because Distinct keeps the first of A and a.
        Dim allScreenKeys As String = String.Join(",", EmployeeHelper.GetApplicationScreenDefinitions().Select(Function(item) item.ScreenKey).Distinct(StringComparer.OrdinalIgnoreCase).OrderBy(Function(key) key))
        ' periodic_inventory_edit_barcode is left out of the permission list. Because the Employee
        ' update overwrites PermissionKeys, a grant of that key made elsewhere is removed on the
        ' next seed.
        Dim allPermissionKeys As String = String.Join(",", EmployeeHelper.GetEmployeePermissionDefinitions().Where(Function(item) Not item.KeyName.Equals("periodic_inventory_edit_barcode", StringComparison.OrdinalIgnoreCase)).Select(Function(item) item.KeyName).Distinct(StringComparer.OrdinalIgnoreCase).OrderBy(Function(key) key))

        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using tran = cn.BeginTransaction()
                Try
                    ' Each insert is guarded by a match on ID or trimmed name, so reruns add
                    ' nothing twice. Customer, Supplier and SubCategory supply ID as MAX(ID)+1:
                    ' with customers 1 to 7 the cash customer becomes 8, and an empty table gives
                    ' 1. The sub-category is inserted only when the category row exists. An
                    ' existing admin user keeps its password. Active warehouse IDs and AccountType
                    ' 1 IDs are joined with FOR XML PATH, and STUFF drops the leading comma. When
                    ' there are no rows, the lists become NULL.
                    Dim sql As String = "IF NOT EXISTS (SELECT 1 FROM dbo.Company)
BEGIN
    INSERT INTO dbo.Company (CompanyName, Address, ContactNo, EmailID, Logo)
    VALUES (N'الشركة الرئيسية', N'-', N'-', N'-', 0x);
END;

IF NOT EXISTS (SELECT 1 FROM dbo.Warehouses WHERE LTRIM(RTRIM(WarehouseName)) IN (N'المخزن الرئيسي', N'الصيدلية'))
BEGIN
    INSERT INTO dbo.Warehouses (WarehouseName, IsActive, IsDefaultPurchase, IsDefaultSale, IsDefaultTransfer, WarehouseScope, WarehouseKind)
    VALUES (N'المخزن الرئيسي', 1, 1, 1, 1, N'Internal', N'Main');
END;

IF NOT EXISTS (SELECT 1 FROM dbo.Customer WHERE LTRIM(RTRIM(ISNULL(CustomerID,N'')))=N'CASH' OR LTRIM(RTRIM(ISNULL(Name,N''))) IN (N'عميل كاش', N'نقدي'))
BEGIN
    DECLARE @NextCustomerID INT = ISNULL((SELECT MAX(ID) FROM dbo.Customer), 0) + 1;
    INSERT INTO dbo.Customer (ID, CustomerID, Name, Gender, Address, City, State, ZipCode, ContactNo, EmailID, Remarks, CustomerType, OpeningBalance, OpeningBalanceType, CustomerSubType, CustomerClassification, IsPlatformCustomer, LocalOriginDiscount, ImportedOriginDiscount, OtherOriginDiscount, PaymentMethodCode)
    VALUES (@NextCustomerID, N'CASH', N'عميل كاش', N'-', N'-', N'-', N'-', N'-', N'-', N'-', N'عميل افتراضي للمبيعات النقدية', N'Regular', 0, N'مدين', N'فردى', N'D', 0, 0, 0, 0, 1);
END;

IF OBJECT_ID(N'dbo.Supplier', N'U') IS NOT NULL AND NOT EXISTS (SELECT 1 FROM dbo.Supplier WHERE LTRIM(RTRIM(ISNULL(SupplierID,N'')))=N'CASH' OR LTRIM(RTRIM(ISNULL(Name,N'')))=N'مورد نقدي')
BEGIN
    DECLARE @NextSupplierID INT = ISNULL((SELECT MAX(ID) FROM dbo.Supplier), 0) + 1;
    INSERT INTO dbo.Supplier (ID, SupplierID, Name, OpeningBalance, OpeningBalanceType)
    VALUES (@NextSupplierID, N'CASH', N'مورد نقدي', 0, N'دائن');
END;

IF NOT EXISTS (SELECT 1 FROM dbo.UnitMaster WHERE LTRIM(RTRIM(ArabicName))=N'وحدة')
    INSERT INTO dbo.UnitMaster (ArabicName, EnglishName) VALUES (N'وحدة', N'Unit');

IF NOT EXISTS (SELECT 1 FROM dbo.Category WHERE LTRIM(RTRIM(CategoryName))=N'عام')
    INSERT INTO dbo.Category (CategoryName) VALUES (N'عام');

IF NOT EXISTS (SELECT 1 FROM dbo.SubCategory WHERE LTRIM(RTRIM(SubCategoryName))=@SubCategory)
    INSERT INTO dbo.SubCategory (ID, SubCategoryName, CategoryID, Category)
    SELECT ISNULL((SELECT MAX(ID) FROM dbo.SubCategory), 0) + 1, @SubCategory, CategoryID, CategoryName FROM dbo.Category WHERE LTRIM(RTRIM(CategoryName))=N'عام';

DECLARE @AdminRoleID INT;
SELECT TOP 1 @AdminRoleID=RoleID FROM dbo.SecurityRole WHERE LTRIM(RTRIM(RoleName))=N'Admin' ORDER BY RoleID;
IF @AdminRoleID IS NULL
BEGIN
    INSERT INTO dbo.SecurityRole (RoleName, Notes, IsActive, AllowedScreenKeys)
    VALUES (N'Admin', N'صلاحيات مدير النظام الكاملة', 1, @AllScreenKeys);
    SET @AdminRoleID=SCOPE_IDENTITY();
END
ELSE
BEGIN
    UPDATE dbo.SecurityRole SET IsActive=1, AllowedScreenKeys=@AllScreenKeys, UpdatedAt=GETDATE() WHERE RoleID=@AdminRoleID;
END;

DECLARE @RegistrationID INT;
SELECT TOP 1 @RegistrationID=ID FROM dbo.Registration WHERE LTRIM(RTRIM(UserID))=@AdminUser ORDER BY ID;
IF @RegistrationID IS NULL
BEGIN
    INSERT INTO dbo.Registration (UserID, UserType, Password, Name, ContactNo, EmailID, JoiningDate, Active)
    VALUES (@AdminUser, N'Admin', @AdminPassword, N'مدير النظام', N'-', NULL, GETDATE(), N'Yes');
    SET @RegistrationID=SCOPE_IDENTITY();
END
ELSE
BEGIN
    UPDATE dbo.Registration SET UserType=N'Admin', Active=N'Yes' WHERE ID=@RegistrationID;
END;

DECLARE @WarehouseIDs NVARCHAR(MAX)='';
SELECT @WarehouseIDs=STUFF((SELECT N','+CONVERT(NVARCHAR(20),WarehouseID) FROM dbo.Warehouses WHERE IsActive=1 ORDER BY WarehouseID FOR XML PATH(''),TYPE).value('.','NVARCHAR(MAX)'),1,1,'');
DECLARE @PosPointIDs NVARCHAR(MAX)='';
SELECT @PosPointIDs=STUFF((SELECT N','+CONVERT(NVARCHAR(20),AccountID) FROM dbo.FinanceAccount WHERE AccountType=1 AND IsActive=1 ORDER BY AccountID FOR XML PATH(''),TYPE).value('.','NVARCHAR(MAX)'),1,1,'');

IF NOT EXISTS (SELECT 1 FROM dbo.Employee WHERE RegistrationID=@RegistrationID OR LTRIM(RTRIM(ISNULL(ProgramUserID,N'')))=@AdminUser)
BEGIN
    INSERT INTO dbo.Employee (RegistrationID, EmployeeCode, FullName, JobTitle, IsProgramUser, ProgramUserID, ProgramUserType, IsActive, IsDeleted, MaxDiscountPercent, RoleID, RoleName, PermissionKeys, AllowedWarehouseIds, AllowedPosPointIds, UpdatedAt)
    VALUES (@RegistrationID, N'ADMIN', N'مدير النظام', N'مدير النظام', 1, @AdminUser, N'Admin', 1, 0, 100, @AdminRoleID, N'Admin', @AllPermissionKeys, @WarehouseIDs, @PosPointIDs, GETDATE());
END
ELSE
BEGIN
    UPDATE dbo.Employee SET RegistrationID=@RegistrationID, IsProgramUser=1, ProgramUserID=@AdminUser, ProgramUserType=N'Admin', IsActive=1, IsDeleted=0, RoleID=@AdminRoleID, RoleName=N'Admin', PermissionKeys=@AllPermissionKeys, AllowedWarehouseIds=@WarehouseIDs, AllowedPosPointIds=@PosPointIDs, UpdatedAt=GETDATE()
    WHERE RegistrationID=@RegistrationID OR LTRIM(RTRIM(ISNULL(ProgramUserID,N'')))=@AdminUser;
END;"

                    Using cmd As New SqlCommand(sql, cn, tran)
                        cmd.CommandTimeout = 0
                        cmd.Parameters.AddWithValue("@AdminUser", DefaultAdminUserName)
                        ' This encrypted value is written only when the admin registration row is
                        ' first inserted. The update branch leaves the password as it is.
                        cmd.Parameters.AddWithValue("@AdminPassword", ModFunc.Encrypt(DefaultAdminPassword))
                        cmd.Parameters.AddWithValue("@AllScreenKeys", allScreenKeys)
                        cmd.Parameters.AddWithValue("@AllPermissionKeys", allPermissionKeys)
                        cmd.Parameters.AddWithValue("@SubCategory", DefaultSubCategoryName)
                        cmd.ExecuteNonQuery()
                    End Using

                    ' A failure anywhere in the script rolls back every seed row together. The
                    ' error is then rethrown so that EnsureInvDatabaseReady reports it and drops a
                    ' database it created.
                    tran.Commit()
                Catch
                    tran.Rollback()
                    Throw
                End Try
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Cleanup is best effort. DB_ID skips the drop when no database was ever created, and ROLLBACK
    ''' IMMEDIATE forces other sessions off so the DROP can proceed. Every error is swallowed so the
    ''' caller's original message is kept.
    ''' </summary>
    Private Sub TryDropNewIncompleteDatabase(serverConnectionString As String, databaseName As String)
        Try
            Dim masterBuilder As New SqlConnectionStringBuilder(AppRuntimeSettings.NormalizeConnectionStringSetting(serverConnectionString)) With {
                .InitialCatalog = "master"
            }
            Using cn As New SqlConnection(masterBuilder.ConnectionString)
                cn.Open()
                Dim safeDatabaseName As String = databaseName.Replace("]", "]]")
                Dim sql As String = "IF DB_ID(@DatabaseName) IS NOT NULL BEGIN ALTER DATABASE [" + safeDatabaseName + "] SET SINGLE_USER WITH ROLLBACK IMMEDIATE; DROP DATABASE [" + safeDatabaseName + "]; END;"
                Using cmd As New SqlCommand(sql, cn)
                    cmd.Parameters.AddWithValue("@DatabaseName", databaseName)
                    cmd.CommandTimeout = 0
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch
        End Try
    End Sub
End Module
