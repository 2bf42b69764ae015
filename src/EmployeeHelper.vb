' Prepares, once per database, the SQL Server tables and indexes the employee code relies on, and
' supplies the fixed catalogue of employee permission keys. EnsureEmployeeSchema is the entry
' point: under a shared lock it returns early if the trimmed connection string was already
' prepared, or if its server|database key matches the stamp set by MarkEmployeeSchemaReady.
' Otherwise it calls PrepareEmployeeSchema. That routine first requires the warehouse and finance
' schemas to succeed, then runs existence-guarded CREATE/ALTER statements in order on one open
' connection, and finally passes that same connection to
' ImportLegacyRegistrationUsersIntoEmployees. The permission list is independent of the schema
' path and reuses the public key constants declared at the top of the module.
Imports System.Data.SqlClient

Partial Public Module EmployeeHelper
    Private Const DeliverySalesmanRemarkMarkerPrefix As String = "[EMPLOYEE_ID="
    ''' <summary>
    ''' These key strings are the KeyName values that GetEmployeePermissionDefinitions reports for
    ''' the matching permissions, so editing a value changes the key the list exposes for that
    ''' permission everywhere the constant is used.
    ''' </summary>
    Public Const SaleWithoutStockPermissionKey As String = "sale_without_stock"
    Public Const SaleWithoutStockReturnPermissionKey As String = "sale_without_stock_return"
    Public Const CurrencyOpeningPermissionKey As String = "currency_opening"
    Public Const CurrencyTransferPermissionKey As String = "currency_transfer"
    Public Const CurrencyExchangePermissionKey As String = "currency_exchange"
    Public Const CurrencyPayoutPermissionKey As String = "currency_payout"
    ''' <summary>
    ''' Guards _employeeSchemaReadyFor and _employeeSchemaStampedDb; both EnsureEmployeeSchema and
    ''' MarkEmployeeSchemaReady take this lock before reading or writing them.
    ''' </summary>
    Private ReadOnly _employeeSchemaSync As New Object()
    ''' <summary>
    ''' Holds the trimmed connection string of the last successful preparation, or empty when there
    ''' has been none; only one string is remembered at a time.
    ''' </summary>
    Private _employeeSchemaReadyFor As String = ""
    Private _legacyRegistrationImportCompletedFor As String = ""
    ' Database-level stamp (complementary to the connection-string cache
    ' above). The cache is keyed on the application's current
    ' ConnectionString; on a "new branch" the user provides a fresh
    ' connection string built from server/user/password, which doesn't
    ' match any previously cached entry — forcing PrepareEmployeeSchema
    ' to re-run on EVERY post-migration reload. Stamping by Data Source +
    ' Initial Catalog (so credential variants of the SAME server/db are
    ' treated as a single physical database) lets the second and
    ' subsequent post-migration reload passes exit early instead of
    ' paying for the full schema-prep cost on every selected-branch screen.
    Private _employeeSchemaStampedDb As String = ""
    ''' <summary>
    ''' Keys are compared ignoring case, so user names that differ only in letter case share one
    ''' entry.
    ''' </summary>
    Private ReadOnly _userSecurityCache As New Dictionary(Of String, UserSecurityInfo)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' Returns False for a blank string or a failed preparation, and True otherwise. For example,
    ''' the first call with "Server=S;Database=D;..." runs PrepareEmployeeSchema and records the
    ''' string, and a second identical call returns True without touching the database. A successful
    ''' preparation does not set _employeeSchemaStampedDb; only MarkEmployeeSchemaReady does, so the
    ''' database-level exit applies only after that method has been called.
    ''' </summary>
    Public Function EnsureEmployeeSchema(connectionString As String) As Boolean
        If String.IsNullOrWhiteSpace(connectionString) Then Return False
        ' Trimming lets strings that differ only in surrounding whitespace share the cache entry;
        ' the ordinal comparison below still treats any other difference, including case or key
        ' order, as a new string.
        Dim cleanConnectionString As String = connectionString.Trim()

        ' The lock is held through the whole preparation, so concurrent callers wait for the first
        ' one instead of running the statements twice.
        SyncLock _employeeSchemaSync
            If String.Equals(_employeeSchemaReadyFor, cleanConnectionString, StringComparison.Ordinal) Then
                Return True
            End If

            ' Database-level early-exit. Even with a different
            ' connection string (e.g. branch flip-flop A → B → A, or
            ' a credential refresh) we know the schema for the
            ' already-stamped database is unchanged: the prepare
            ' routine is idempotent but would pay for SqlCommand
            ' round-trips it never actually has to re-run. Comparing
            ' the cheap server|db key skips that pass.
            If _employeeSchemaStampedDb <> "" AndAlso
               String.Equals(_employeeSchemaStampedDb, ServerDatabaseKey(connectionString), StringComparison.OrdinalIgnoreCase) Then
                Return True
            End If

            ' On failure _employeeSchemaReadyFor keeps its old value, so the next call tries
            ' again; PrepareEmployeeSchema has already shown the error by then.
            If Not PrepareEmployeeSchema(connectionString) Then Return False

            ' The string is recorded only after every statement has succeeded, so a partial run is
            ' never treated as ready.
            _employeeSchemaReadyFor = cleanConnectionString
            Return True
        End SyncLock
    End Function

    ''' <summary>
    ''' Builds a key from the server and database only, ignoring credentials. For example, "Data
    ''' Source=srv1;Initial Catalog=Shop;User ID=a;Password=x" and the same string with another user
    ''' both give "srv1|Shop". EnsureEmployeeSchema compares that key ignoring case.
    ''' </summary>
    Private Function ServerDatabaseKey(connectionString As String) As String
        Try
            Dim b = New SqlConnectionStringBuilder(connectionString)
            Return b.DataSource.Trim() & "|" & b.InitialCatalog.Trim()
        Catch
            ' When the builder rejects the string, the trimmed raw string serves as the key, so
            ' only an identical string will match it later.
            Return connectionString.Trim()
        End Try
    End Function

    ''' <summary>
    ''' Public helper to fast-stamp employee schema readiness for a
    ''' connection string whose schema is already known to be ready.
    ''' The next call to <see cref="EnsureEmployeeSchema"/> with a string
    ''' sharing the same Data Source + Initial Catalog will exit early
    ''' without re-dispatching the schema-prep statements.
    ''' </summary>
    Public Sub MarkEmployeeSchemaReady(connectionString As String)
        ' Blank input leaves the existing stamp untouched.
        If String.IsNullOrWhiteSpace(connectionString) Then Return
        SyncLock _employeeSchemaSync
            ' Only one database stamp is kept; stamping database B replaces A, so a later call for
            ' A no longer exits at the database-level check.
            _employeeSchemaStampedDb = ServerDatabaseKey(connectionString)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Returns False for a blank string, for a failed warehouse or finance schema step, or for any
    ''' exception (after showing a message). Every statement is guarded by an existence check, so
    ''' running it against an already prepared database changes nothing.
    ''' </summary>
    Private Function PrepareEmployeeSchema(connectionString As String) As Boolean
        If String.IsNullOrWhiteSpace(connectionString) Then Return False

        Try
            ' The warehouse and finance schemas must be ready before the employee tables; if
            ' either helper returns False, no employee statement runs.
            If Not WarehouseHelper.EnsureWarehouseSchema(connectionString) Then Return False
            If Not FinanceAccountHelper.EnsureFinanceAccountSchema(connectionString) Then Return False

            ' The trimmed form is what the import call below receives, matching the form
            ' EnsureEmployeeSchema caches.
            Dim cleanConnectionString As String = connectionString.Trim()

            ' لما الجدول [Employee] يكون مفقود تماماً (قاعدة بيانات اتعملت بـ RestoreDatabase
            ' من ملف backup قديم) يبقى شاشات الموظفين كلها بتفشل لأن
            ' GetCombinedUserGridRows/GetEmployees بترجع جدول فاضي، وCreateEmployee/UpdateEmployee
            ' بترفض الـ Save. بنزرع CREATE TABLE IF NOT EXISTS هنا بحسب السكيما المعروفة في المنتج،
            ' ثم بنزرع الأعمدة الناقصة الموجودة في IF COL_LENGTH لاحقاً.
            Using connection As New SqlConnection(connectionString)
                ' One connection is shared by every statement and by the import call, and it is
                ' disposed when the Using block ends.
                connection.Open()

                ' Order matters here: dbo.Employee is created before any column or index statement
                ' touches it, and BiometricCode and LinkedCustomerID are added before their
                ' indexes. The COL_LENGTH checks add columns to tables that already existed
                ' without them; on a freshly created table the columns it defines are skipped. The
                ' filtered unique indexes allow any number of NULLs but reject repeated non-null
                ' values. Creating UX_Employee_EmployeeCode throws if existing rows already share
                ' a code, which ends the run through the catch below.
                Dim commands As String() = {
                "IF OBJECT_ID(N'dbo.Employee', N'U') IS NULL
BEGIN
    CREATE TABLE dbo.Employee
    (
        EmployeeID INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
        EmployeeCode NVARCHAR(30) NOT NULL,
        FullName NVARCHAR(150) NOT NULL,
        JobTitle NVARCHAR(100) NULL,
        Qualification NVARCHAR(100) NULL,
        NationalId NVARCHAR(30) NULL,
        MobileNo NVARCHAR(30) NULL,
        PhoneNo NVARCHAR(30) NULL,
        EmailAddress NVARCHAR(150) NULL,
        AddressLine NVARCHAR(250) NULL,
        BirthDate DATETIME NULL,
        Gender NVARCHAR(20) NULL,
        MaritalStatus NVARCHAR(30) NULL,
        HireDate DATETIME NULL,
        WorkType NVARCHAR(50) NULL,
        ShiftName NVARCHAR(100) NULL,
        Notes NVARCHAR(500) NULL,
        IsProgramUser BIT NOT NULL CONSTRAINT DF_Employee_IsProgramUser DEFAULT(0),
        RegistrationID INT NULL,
        ProgramUserID NVARCHAR(50) NULL,
        ProgramUserType NVARCHAR(50) NULL,
        IsDeliveryRepresentative BIT NOT NULL CONSTRAINT DF_Employee_IsDeliveryRepresentative DEFAULT(0),
        IsActive BIT NOT NULL CONSTRAINT DF_Employee_IsActive DEFAULT(1),
        IsDeleted BIT NOT NULL CONSTRAINT DF_Employee_IsDeleted DEFAULT(0),
        MaxDiscountPercent DECIMAL(18,4) NOT NULL CONSTRAINT DF_Employee_MaxDiscountPercent DEFAULT(0),
        RoleID INT NULL,
        RoleName NVARCHAR(100) NULL,
        PermissionKeys NVARCHAR(MAX) NULL,
        AllowedWarehouseIds NVARCHAR(MAX) NULL,
        AllowedPosPointIds NVARCHAR(MAX) NULL,
        AllowedSafeIds NVARCHAR(MAX) NULL,
        CreatedAt DATETIME NOT NULL CONSTRAINT DF_Employee_CreatedAt DEFAULT(GETDATE()),
        UpdatedAt DATETIME NULL
    );
END;",
                "IF COL_LENGTH('dbo.Employee', 'RegistrationID') IS NULL ALTER TABLE dbo.Employee ADD RegistrationID INT NULL;",
                "IF COL_LENGTH('dbo.Employee', 'BiometricCode') IS NULL ALTER TABLE dbo.Employee ADD BiometricCode NVARCHAR(24) NULL;",
                "IF NOT EXISTS(SELECT 1 FROM sys.indexes WHERE name=N'UX_Employee_BiometricCode' AND object_id=OBJECT_ID(N'dbo.Employee')) CREATE UNIQUE INDEX UX_Employee_BiometricCode ON dbo.Employee(BiometricCode) WHERE BiometricCode IS NOT NULL;",
                "IF COL_LENGTH('dbo.Employee', 'LinkedCustomerID') IS NULL ALTER TABLE dbo.Employee ADD LinkedCustomerID INT NULL;",
                "IF COL_LENGTH('dbo.Employee', 'AllowedSafeIds') IS NULL ALTER TABLE dbo.Employee ADD AllowedSafeIds NVARCHAR(MAX) NULL;",
                "IF COL_LENGTH('dbo.Employee', 'RoleID') IS NULL ALTER TABLE dbo.Employee ADD RoleID INT NULL;",
                "IF COL_LENGTH('dbo.Employee', 'RoleName') IS NULL ALTER TABLE dbo.Employee ADD RoleName NVARCHAR(100) NULL;",
                "IF COL_LENGTH('dbo.Employee', 'IsSeller') IS NULL ALTER TABLE dbo.Employee ADD IsSeller BIT NOT NULL CONSTRAINT DF_Employee_IsSeller DEFAULT(0);",
                "IF COL_LENGTH('dbo.Employee', 'SellerCommissionPer') IS NULL ALTER TABLE dbo.Employee ADD SellerCommissionPer DECIMAL(18,4) NOT NULL CONSTRAINT DF_Employee_SellerCommissionPer DEFAULT(0);",
                "IF COL_LENGTH('dbo.Employee', 'SellerFixedCommission') IS NULL ALTER TABLE dbo.Employee ADD SellerFixedCommission DECIMAL(18,4) NULL;",
                "IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name = N'UX_Employee_EmployeeCode' AND object_id = OBJECT_ID(N'dbo.Employee'))
BEGIN
    CREATE UNIQUE INDEX UX_Employee_EmployeeCode ON dbo.Employee(EmployeeCode);
END;",
                "IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name = N'UX_Employee_RegistrationID' AND object_id = OBJECT_ID(N'dbo.Employee'))
BEGIN
    CREATE UNIQUE INDEX UX_Employee_RegistrationID ON dbo.Employee(RegistrationID) WHERE RegistrationID IS NOT NULL;
END;",
                "IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name = N'UX_Employee_LinkedCustomerID' AND object_id = OBJECT_ID(N'dbo.Employee'))
BEGIN
    CREATE UNIQUE INDEX UX_Employee_LinkedCustomerID ON dbo.Employee(LinkedCustomerID) WHERE LinkedCustomerID IS NOT NULL;
END;",
                "IF OBJECT_ID(N'dbo.SecurityRole', N'U') IS NULL
BEGIN
    CREATE TABLE dbo.SecurityRole
    (
        RoleID INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
        RoleName NVARCHAR(100) NOT NULL,
        Notes NVARCHAR(500) NULL,
        IsActive BIT NOT NULL CONSTRAINT DF_SecurityRole_IsActive DEFAULT(1),
        AllowedScreenKeys NVARCHAR(MAX) NULL,
        CreatedAt DATETIME NOT NULL CONSTRAINT DF_SecurityRole_CreatedAt DEFAULT(GETDATE()),
        UpdatedAt DATETIME NULL
    );
END;",
                "IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name = N'UX_SecurityRole_RoleName' AND object_id = OBJECT_ID(N'dbo.SecurityRole'))
BEGIN
    CREATE UNIQUE INDEX UX_SecurityRole_RoleName ON dbo.SecurityRole(RoleName);
END;",
                "IF OBJECT_ID(N'dbo.EmployeeRelative', N'U') IS NULL
BEGIN
    CREATE TABLE dbo.EmployeeRelative
    (
        RelativeID INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
        EmployeeID INT NOT NULL,
        RelativeName NVARCHAR(150) NOT NULL,
        Relationship NVARCHAR(50) NULL,
        Gender NVARCHAR(20) NULL,
        BirthDate DATETIME NULL,
        IsWorking BIT NOT NULL CONSTRAINT DF_EmployeeRelative_IsWorking DEFAULT(0)
    );
END;",
                "IF OBJECT_ID(N'dbo.EmployeeSalaryHistory', N'U') IS NULL
BEGIN
    CREATE TABLE dbo.EmployeeSalaryHistory
    (
        SalaryID INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
        EmployeeID INT NOT NULL,
        ApplyDate DATETIME NULL,
        SalaryType NVARCHAR(30) NULL,
        BasicSalary DECIMAL(18,4) NOT NULL CONSTRAINT DF_EmployeeSalaryHistory_BasicSalary DEFAULT(0),
        VariableSalary DECIMAL(18,4) NOT NULL CONSTRAINT DF_EmployeeSalaryHistory_VariableSalary DEFAULT(0),
        TaxExemption DECIMAL(18,4) NOT NULL CONSTRAINT DF_EmployeeSalaryHistory_TaxExemption DEFAULT(0),
        EmployeeInsuranceBasic DECIMAL(18,4) NOT NULL CONSTRAINT DF_EmployeeSalaryHistory_EmployeeInsuranceBasic DEFAULT(0),
        CompanyInsuranceBasic DECIMAL(18,4) NOT NULL CONSTRAINT DF_EmployeeSalaryHistory_CompanyInsuranceBasic DEFAULT(0),
        EmployeeInsuranceVariable DECIMAL(18,4) NOT NULL CONSTRAINT DF_EmployeeSalaryHistory_EmployeeInsuranceVariable DEFAULT(0),
        CompanyInsuranceVariable DECIMAL(18,4) NOT NULL CONSTRAINT DF_EmployeeSalaryHistory_CompanyInsuranceVariable DEFAULT(0),
        OvertimeRate DECIMAL(18,4) NOT NULL CONSTRAINT DF_EmployeeSalaryHistory_OvertimeRate DEFAULT(0),
        TaxAmount DECIMAL(18,4) NOT NULL CONSTRAINT DF_EmployeeSalaryHistory_TaxAmount DEFAULT(0),
        InsuranceDeduction DECIMAL(18,4) NOT NULL CONSTRAINT DF_EmployeeSalaryHistory_InsuranceDeduction DEFAULT(0),
        Notes NVARCHAR(500) NULL
    );
END;"
                }

                ' Each statement runs as its own batch with no transaction, so each one commits
                ' separately. If a later statement fails, the earlier ones stay applied, and the
                ' guards let a rerun continue from that point.
                For Each commandText In commands
                    Using cmd As New SqlCommand(commandText, connection)
                        cmd.ExecuteNonQuery()
                    End Using
                Next

                ' Reached only after every statement above has succeeded, with the connection
                ' still open.
                ImportLegacyRegistrationUsersIntoEmployees(connection, cleanConnectionString)
            End Using

            Return True
        Catch ex As Exception
            ' The caller only receives False; the details go to the user in this box. Because
            ' EnsureEmployeeSchema calls this method while holding its lock, other callers wait
            ' until the box is closed.
            MessageBox.Show("تعذر تجهيز جداول الموظفين." & vbCrLf & ex.Message, "الموظفين", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds a new list on every call, so callers may change the result without affecting later
    ''' calls. Entries of each group are contiguous, giving 12 sales, 3 purchase, 7 inventory, 6
    ''' accounts, 1 report, 2 shift and 2 administration entries (33 in all), so walking the list in
    ''' order meets each group in one run.
    ''' </summary>
    Public Function GetEmployeePermissionDefinitions() As List(Of EmployeePermissionDefinition)
        Return New List(Of EmployeePermissionDefinition) From {
            New EmployeePermissionDefinition With {.GroupName = "مبيعات", .KeyName = "sale_change_invoice_date", .DisplayText = "إمكانية تغيير تاريخ الفاتورة أثناء البيع"},
            New EmployeePermissionDefinition With {.GroupName = "مبيعات", .KeyName = "sale_view_app_price", .DisplayText = "إظهار سعر البيع البديل في فاتورة البيع"},
            New EmployeePermissionDefinition With {.GroupName = "مبيعات", .KeyName = "sale_change_price", .DisplayText = "إمكانية تغيير الأسعار أثناء البيع"},
            New EmployeePermissionDefinition With {.GroupName = "مبيعات", .KeyName = "sale_add_item", .DisplayText = "إمكانية إضافة صنف أثناء البيع"},
            New EmployeePermissionDefinition With {.GroupName = "مبيعات", .KeyName = "sale_edit_discount", .DisplayText = "إمكانية تعديل خصم الصنف"},
            New EmployeePermissionDefinition With {.GroupName = "مبيعات", .KeyName = "sale_return", .DisplayText = "إمكانية عمل مرتجع بيع"},
            New EmployeePermissionDefinition With {.GroupName = "مبيعات", .KeyName = "sale_suspend", .DisplayText = "إمكانية تعليق فواتير البيع"},
            New EmployeePermissionDefinition With {.GroupName = "مبيعات", .KeyName = "sale_delete_invoice", .DisplayText = "إمكانية حذف فاتورة بيع"},
            New EmployeePermissionDefinition With {.GroupName = "مبيعات", .KeyName = "sale_finalize_invoice", .DisplayText = "إمكانية حفظ فاتورة بيع غير مكتملة"},
            New EmployeePermissionDefinition With {.GroupName = "مبيعات", .KeyName = "sale_edit_suspended", .DisplayText = "تعديل فاتورة بيع معلقة"},
            New EmployeePermissionDefinition With {.GroupName = "مبيعات", .KeyName = SaleWithoutStockPermissionKey, .DisplayText = "إمكانية البيع بدون رصيد"},
            New EmployeePermissionDefinition With {.GroupName = "مبيعات", .KeyName = SaleWithoutStockReturnPermissionKey, .DisplayText = "إرجاع صنف مباع بدون رصيد قبل التسوية"},
            New EmployeePermissionDefinition With {.GroupName = "مشتريات", .KeyName = "purchase_change_price", .DisplayText = "إمكانية تغيير الأسعار أثناء الشراء"},
            New EmployeePermissionDefinition With {.GroupName = "مشتريات", .KeyName = "purchase_more_discount", .DisplayText = "إمكانية خصم أكبر من المحدد في كارت الصنف"},
            New EmployeePermissionDefinition With {.GroupName = "مشتريات", .KeyName = "purchase_cash_only", .DisplayText = "إمكانية الشراء نقدي فقط"},
            New EmployeePermissionDefinition With {.GroupName = "مخازن", .KeyName = "inventory_view_cost", .DisplayText = "إظهار سعر التكلفة"},
            New EmployeePermissionDefinition With {.GroupName = "مخازن", .KeyName = "inventory_adjust", .DisplayText = "إمكانية جرد وتعديل الرصيد"},
            New EmployeePermissionDefinition With {.GroupName = "مخازن", .KeyName = "inventory_transfer", .DisplayText = "إمكانية التحويل بين المخازن"},
            New EmployeePermissionDefinition With {.GroupName = "مخازن", .KeyName = "inventory_edit_units", .DisplayText = "إمكانية تعديل معاملات تحويل الوحدات"},
            New EmployeePermissionDefinition With {.GroupName = "مخازن", .KeyName = "periodic_inventory_edit_barcode", .DisplayText = "تعديل الباركود الدولي للصنف من الجرد الدوري"},
            New EmployeePermissionDefinition With {.GroupName = "مخازن", .KeyName = "warehouse_lock_manage", .DisplayText = "قفل وفتح المخازن بباسورد"},
            New EmployeePermissionDefinition With {.GroupName = "مخازن", .KeyName = "warehouse_lock_reset_password", .DisplayText = "تغيير باسورد المخزن بدون معرفة القديم"},
            New EmployeePermissionDefinition With {.GroupName = "حسابات", .KeyName = "voucher_entry", .DisplayText = "إمكانية إدخال السندات"},
            New EmployeePermissionDefinition With {.GroupName = "حسابات", .KeyName = "finance_reports", .DisplayText = "إمكانية عرض التقارير المالية"},
            New EmployeePermissionDefinition With {.GroupName = "حسابات", .KeyName = CurrencyOpeningPermissionKey, .DisplayText = "خزن العملات: رصيد افتتاحي وإلغاء حركة"},
            New EmployeePermissionDefinition With {.GroupName = "حسابات", .KeyName = CurrencyTransferPermissionKey, .DisplayText = "خزن العملات: التحويل بين الخزن"},
            New EmployeePermissionDefinition With {.GroupName = "حسابات", .KeyName = CurrencyExchangePermissionKey, .DisplayText = "خزن العملات: تصريف لجنيه"},
            New EmployeePermissionDefinition With {.GroupName = "حسابات", .KeyName = CurrencyPayoutPermissionKey, .DisplayText = "خزن العملات: صرف لمورد أو مصروف أو موظف"},
            New EmployeePermissionDefinition With {.GroupName = "تقارير", .KeyName = "report_view_totals", .DisplayText = "إظهار الإجمالي في التقارير"},
            New EmployeePermissionDefinition With {.GroupName = "شفت", .KeyName = "shift_close_details", .DisplayText = "معاينة تفاصيل تسليم الدرج"},
            New EmployeePermissionDefinition With {.GroupName = "شفت", .KeyName = "shift_view_all", .DisplayText = "إظهار الحركات المالية لكل الموظفين"},
            New EmployeePermissionDefinition With {.GroupName = "إدارة", .KeyName = "system_settings", .DisplayText = "الدخول إلى إعدادات النظام"},
            New EmployeePermissionDefinition With {.GroupName = "إدارة", .KeyName = "user_management", .DisplayText = "إدارة المستخدمين"}
        }
    End Function

End Module
