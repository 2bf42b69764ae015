-- Base schema for a new client database (INV_DB).
-- InitialDatabaseSetupHelper.ExecuteBootstrapSchema runs this file (it must sit beside the exe),
-- split on lines holding only GO, when a new database lacks Registration, Customer or Product.
-- It holds the legacy tables that no code creates, in their plainest working form. Columns
-- that the program adds itself (migrations and Ensure*Schema helpers) are left to them, except
-- what a job reads before any screen has run its helper: the unit columns of
-- ProductUnitHelper.EnsureProductUnitSchema (the main menu's expiry ticker) and the attendance
-- screen's EmployeeAttendance (the ERP cloud link's source check). Those helpers skip what exists.

CREATE TABLE dbo.Registration (
    ID INT IDENTITY(1,1) NOT NULL CONSTRAINT PK_Registration PRIMARY KEY,
    UserID NVARCHAR(100) NOT NULL CONSTRAINT UQ_Registration_UserID UNIQUE,
    UserType NVARCHAR(150) NOT NULL,
    Password NVARCHAR(100) NOT NULL,
    Name NVARCHAR(200) NOT NULL,
    ContactNo NVARCHAR(150) NOT NULL,
    EmailID NVARCHAR(200) NULL,
    JoiningDate DATETIME NULL,
    Active NVARCHAR(10) NULL
);
GO

CREATE TABLE dbo.Company (
    ID INT IDENTITY(1,1) NOT NULL CONSTRAINT PK_Company PRIMARY KEY,
    CompanyName NCHAR(200) NOT NULL,
    Address NVARCHAR(250) NOT NULL,
    ContactNo NCHAR(150) NOT NULL,
    EmailID NCHAR(150) NOT NULL,
    Logo IMAGE NOT NULL,
    TIN NCHAR(150) NULL,
    STNo NCHAR(150) NULL,
    CIN NCHAR(150) NULL
);
GO

CREATE TABLE dbo.Company_Contacts (
    Id INT IDENTITY(1,1) NOT NULL CONSTRAINT PK_Company_Contacts PRIMARY KEY,
    ContactPerson NVARCHAR(150) NOT NULL,
    ContactNo NVARCHAR(150) NOT NULL
);
GO

CREATE TABLE dbo.Activation (
    ID INT IDENTITY(1,1) NOT NULL CONSTRAINT PK_Activation PRIMARY KEY,
    HardwareID NCHAR(100) NOT NULL,
    SerialNo NCHAR(100) NOT NULL,
    ActivationID NCHAR(150) NOT NULL
);
GO

-- CategoryID (identity) and its unique constraint are added by migration 11.
CREATE TABLE dbo.Category (
    CategoryName NVARCHAR(150) NOT NULL CONSTRAINT PK_Category PRIMARY KEY
);
GO

-- CategoryID and Category are added by migration 11.
CREATE TABLE dbo.SubCategory (
    ID INT NOT NULL CONSTRAINT PK_SubCategory PRIMARY KEY,
    SubCategoryName NVARCHAR(150) NOT NULL
);
GO

-- UnitMaster is created by ProductUnitHelper at run time, but the first-run seed needs it before then.
CREATE TABLE dbo.UnitMaster (
    UnitID INT IDENTITY(1,1) NOT NULL CONSTRAINT PK_UnitMaster PRIMARY KEY,
    ArabicName NVARCHAR(50) NOT NULL,
    EnglishName NVARCHAR(50) NOT NULL
);
GO

CREATE TABLE dbo.Product (
    PID INT NOT NULL CONSTRAINT PK_Product PRIMARY KEY,
    ProductCode NVARCHAR(50) NULL,
    ProductName NVARCHAR(250) NOT NULL,
    SubCategoryID INT NULL,
    Description NVARCHAR(MAX) NULL,
    CostPrice DECIMAL(18,3) NOT NULL CONSTRAINT DF_Product_CostPrice DEFAULT (0),
    SellingPrice DECIMAL(18,3) NOT NULL CONSTRAINT DF_Product_SellingPrice DEFAULT (0),
    Discount DECIMAL(18,3) NOT NULL CONSTRAINT DF_Product_Discount DEFAULT (0),
    VAT DECIMAL(18,3) NOT NULL CONSTRAINT DF_Product_VAT DEFAULT (0),
    ReorderPoint INT NOT NULL CONSTRAINT DF_Product_ReorderPoint DEFAULT (0),
    OpeningStock INT NOT NULL CONSTRAINT DF_Product_OpeningStock DEFAULT (0),
    Barcode NVARCHAR(50) NULL,
    ExpiryDate DATETIME NULL,
    ManufacturingDate DATETIME NULL,
    SellingPrice2 DECIMAL(18,3) NULL,
    ScientificName NVARCHAR(250) NULL,
    ProductNameAr NVARCHAR(200) NULL,
    LargeUnitID INT NULL,
    MediumUnitID INT NULL,
    SmallUnitID INT NULL,
    LargeUnitName NVARCHAR(50) NOT NULL CONSTRAINT DF_Product_LargeUnitName DEFAULT N'علبة',
    MediumUnitName NVARCHAR(50) NOT NULL CONSTRAINT DF_Product_MediumUnitName DEFAULT N'علبة',
    SmallUnitName NVARCHAR(50) NOT NULL CONSTRAINT DF_Product_SmallUnitName DEFAULT N'علبة',
    LargeUnitQty DECIMAL(18,4) NOT NULL CONSTRAINT DF_Product_LargeUnitQty DEFAULT 1,
    MediumUnitQty DECIMAL(18,4) NOT NULL CONSTRAINT DF_Product_MediumUnitQty DEFAULT 1,
    SmallUnitQty DECIMAL(18,4) NOT NULL CONSTRAINT DF_Product_SmallUnitQty DEFAULT 1,
    DefaultSalesUnit NVARCHAR(10) NOT NULL CONSTRAINT DF_Product_DefaultSalesUnit DEFAULT N'Large',
    DefaultPurchaseUnit NVARCHAR(10) NOT NULL CONSTRAINT DF_Product_DefaultPurchaseUnit DEFAULT N'Large'
);
GO

CREATE TABLE dbo.Product_Join (
    Id INT IDENTITY(1,1) NOT NULL CONSTRAINT PK_Product_Join PRIMARY KEY,
    ProductID INT NOT NULL,
    Photo IMAGE NOT NULL
);
GO

CREATE TABLE dbo.Customer (
    ID INT NOT NULL CONSTRAINT PK_Customer PRIMARY KEY,
    CustomerID NCHAR(30) NULL,
    Name NCHAR(200) NULL,
    Gender NCHAR(10) NULL,
    Address NVARCHAR(250) NULL,
    City NCHAR(200) NULL,
    State NCHAR(150) NULL,
    ZipCode NCHAR(15) NULL,
    ContactNo NCHAR(150) NULL,
    EmailID NCHAR(200) NULL,
    Remarks NVARCHAR(MAX) NULL,
    Photo IMAGE NULL,
    CustomerType NCHAR(30) NULL,
    OpeningBalance DECIMAL(18,2) NULL,
    OpeningBalanceType NVARCHAR(20) NULL
);
GO

CREATE TABLE dbo.Supplier (
    ID INT NOT NULL CONSTRAINT PK_Supplier PRIMARY KEY,
    SupplierID NVARCHAR(30) NOT NULL,
    Name NVARCHAR(200) NULL,
    Address NVARCHAR(250) NULL,
    City NVARCHAR(200) NULL,
    State NVARCHAR(150) NULL,
    ZipCode NVARCHAR(15) NULL,
    ContactNo NVARCHAR(150) NULL,
    EmailID NVARCHAR(200) NULL,
    Remarks NVARCHAR(MAX) NULL,
    AccountName NVARCHAR(150) NULL,
    AccountNumber NVARCHAR(150) NULL,
    Bank NVARCHAR(150) NULL,
    Branch NVARCHAR(150) NULL,
    IFSCCode NVARCHAR(50) NULL,
    TIN NVARCHAR(100) NULL,
    STNo NVARCHAR(100) NULL,
    CST NVARCHAR(100) NULL,
    PAN NVARCHAR(100) NULL,
    OpeningBalance DECIMAL(18,2) NULL,
    OpeningBalanceType NVARCHAR(20) NULL
);
GO

CREATE TABLE dbo.Salesman (
    SM_ID INT NOT NULL CONSTRAINT PK_Salesman PRIMARY KEY,
    SalesMan_ID NVARCHAR(30) NULL,
    Name NVARCHAR(200) NULL,
    Address NVARCHAR(250) NULL,
    City NVARCHAR(200) NULL,
    State NVARCHAR(150) NULL,
    ZipCode NVARCHAR(15) NULL,
    ContactNo NVARCHAR(150) NULL,
    EmailID NVARCHAR(200) NULL,
    Remarks NVARCHAR(MAX) NULL,
    Photo IMAGE NULL,
    CommissionPer DECIMAL(18,2) NULL
);
GO

CREATE TABLE dbo.Salesman_Commission (
    ID INT IDENTITY(1,1) NOT NULL CONSTRAINT PK_Salesman_Commission PRIMARY KEY,
    InvoiceID INT NOT NULL,
    CommissionPer DECIMAL(18,2) NOT NULL,
    Commission DECIMAL(18,2) NOT NULL
);
GO

-- Sales invoices. Inv_ID is assigned by the program (MAX+1), not an identity.
CREATE TABLE dbo.InvoiceInfo (
    Inv_ID INT NOT NULL CONSTRAINT PK_InvoiceInfo PRIMARY KEY,
    InvoiceNo NCHAR(30) NOT NULL,
    InvoiceDate DATETIME NOT NULL,
    CustomerID INT NOT NULL,
    GrandTotal DECIMAL(18,2) NOT NULL,
    TotalPaid DECIMAL(18,2) NOT NULL,
    Balance DECIMAL(18,2) NOT NULL,
    Remarks NVARCHAR(MAX) NULL,
    SalesmanID INT NULL,
    InvoiceDiscountAmount DECIMAL(18,4) NULL,
    InvoiceDiscountPer DECIMAL(18,4) NULL,
    ExtraCharges DECIMAL(18,4) NULL,
    SalesReturnStatus INT NULL,
    FinanceAccountID INT NULL,
    FinanceAccountName NVARCHAR(150) NULL,
    -- App (delivery platform) orders; the accounting review posts only sales that are not.
    AppOrderEnabled BIT NOT NULL CONSTRAINT DF_InvoiceInfo_AppOrderEnabled DEFAULT (0)
);
GO

CREATE TABLE dbo.Invoice_Product (
    IPo_ID INT IDENTITY(1,1) NOT NULL CONSTRAINT PK_Invoice_Product PRIMARY KEY,
    InvoiceID INT NOT NULL,
    ProductID INT NOT NULL,
    CostPrice DECIMAL(18,3) NOT NULL,
    SellingPrice DECIMAL(18,3) NOT NULL,
    Margin DECIMAL(18,3) NOT NULL,
    Qty INT NOT NULL,
    Amount DECIMAL(18,3) NOT NULL,
    DiscountPer DECIMAL(18,3) NOT NULL,
    Discount DECIMAL(18,3) NOT NULL,
    VATPer DECIMAL(18,3) NOT NULL,
    VAT DECIMAL(18,3) NOT NULL,
    TotalAmount DECIMAL(18,3) NOT NULL,
    Barcode NCHAR(30) NULL,
    ExpiryDate DATETIME NULL,
    UnitName NVARCHAR(50) NULL,
    UnitQty DECIMAL(18,4) NULL,
    UnitLevel INT NULL,
    BaseQty DECIMAL(18,4) NULL,
    UnitPricingVersion INT NULL
);
GO

CREATE TABLE dbo.Invoice_Payment (
    IP_ID INT IDENTITY(1,1) NOT NULL CONSTRAINT PK_Invoice_Payment PRIMARY KEY,
    InvoiceID INT NOT NULL,
    PaymentDate DATETIME NOT NULL,
    TotalPaid DECIMAL(18,2) NOT NULL,
    PaymentMode NVARCHAR(150) NOT NULL,
    FinanceAccountID INT NULL,
    PaymentMethodCode INT NULL
);
GO

-- Service billing (kept for the designer DataSets).
CREATE TABLE dbo.InvoiceInfo1 (
    Inv_ID INT NOT NULL CONSTRAINT PK_InvoiceInfo1 PRIMARY KEY,
    InvoiceNo NCHAR(30) NOT NULL,
    InvoiceDate DATETIME NOT NULL,
    ServiceID INT NOT NULL,
    RepairCharges DECIMAL(18,2) NOT NULL,
    Upfront DECIMAL(18,2) NOT NULL,
    ProductCharges DECIMAL(18,2) NOT NULL,
    ServiceTaxPer DECIMAL(18,2) NOT NULL,
    ServiceTax DECIMAL(18,2) NOT NULL,
    GrandTotal DECIMAL(18,2) NOT NULL,
    TotalPaid DECIMAL(18,2) NOT NULL,
    Balance DECIMAL(18,2) NOT NULL,
    Remarks NVARCHAR(MAX) NULL
);
GO

CREATE TABLE dbo.Invoice1_Product (
    Ipo_ID INT IDENTITY(1,1) NOT NULL CONSTRAINT PK_Invoice1_Product PRIMARY KEY,
    InvoiceID INT NOT NULL,
    ProductID INT NOT NULL,
    CostPrice DECIMAL(18,2) NOT NULL,
    SellingPrice DECIMAL(18,2) NOT NULL,
    Margin DECIMAL(18,2) NOT NULL,
    Qty INT NOT NULL,
    Amount DECIMAL(18,2) NOT NULL,
    DiscountPer DECIMAL(18,2) NOT NULL,
    Discount DECIMAL(18,2) NOT NULL,
    VATPer DECIMAL(18,2) NOT NULL,
    VAT DECIMAL(18,2) NOT NULL,
    TotalAmount DECIMAL(18,2) NOT NULL,
    Barcode NCHAR(30) NULL
);
GO

CREATE TABLE dbo.Invoice1_Payment (
    IP_ID INT IDENTITY(1,1) NOT NULL CONSTRAINT PK_Invoice1_Payment PRIMARY KEY,
    InvoiceID INT NOT NULL,
    PaymentDate DATETIME NOT NULL,
    TotalPaid DECIMAL(18,2) NOT NULL,
    PaymentMode NVARCHAR(150) NOT NULL
);
GO

CREATE TABLE dbo.Service (
    S_ID INT NOT NULL CONSTRAINT PK_Service PRIMARY KEY,
    ServiceCode NVARCHAR(30) NOT NULL,
    CustomerID INT NOT NULL,
    ServiceType NVARCHAR(150) NULL,
    ServiceCreationDate DATETIME NOT NULL,
    ItemDescription NVARCHAR(MAX) NOT NULL,
    ProblemDescription NVARCHAR(MAX) NULL,
    ChargesQuote DECIMAL(18,2) NOT NULL,
    AdvanceDeposit DECIMAL(18,2) NOT NULL,
    EstimatedRepairDate DATETIME NOT NULL,
    Remarks NVARCHAR(MAX) NULL,
    Status NVARCHAR(30) NOT NULL
);
GO

CREATE TABLE dbo.Quotation (
    Q_ID INT NOT NULL CONSTRAINT PK_Quotation PRIMARY KEY,
    QuotationNo NCHAR(30) NOT NULL,
    Date DATETIME NOT NULL,
    CustomerID INT NOT NULL,
    GrandTotal DECIMAL(18,2) NOT NULL,
    Remarks NVARCHAR(MAX) NULL
);
GO

CREATE TABLE dbo.Quotation_Join (
    QJ_ID INT IDENTITY(1,1) NOT NULL CONSTRAINT PK_Quotation_Join PRIMARY KEY,
    QuotationID INT NOT NULL,
    ProductID INT NOT NULL,
    Cost DECIMAL(18,2) NOT NULL,
    Qty INT NOT NULL,
    Amount DECIMAL(18,2) NOT NULL,
    DiscountPer DECIMAL(18,2) NOT NULL,
    Discount DECIMAL(18,2) NOT NULL,
    VATPer DECIMAL(18,2) NOT NULL,
    VAT DECIMAL(18,2) NOT NULL,
    TotalAmount DECIMAL(18,2) NOT NULL
);
GO

-- Purchase invoices. ST_ID is assigned by the program.
CREATE TABLE dbo.Stock (
    ST_ID INT NOT NULL CONSTRAINT PK_Stock PRIMARY KEY,
    InvoiceNo NCHAR(30) NOT NULL,
    Date DATETIME NOT NULL,
    PurchaseType NCHAR(20) NOT NULL,
    SupplierID INT NOT NULL,
    SubTotal DECIMAL(18,2) NOT NULL,
    DiscountPer DECIMAL(18,2) NOT NULL,
    Discount DECIMAL(18,2) NOT NULL,
    PreviousDue DECIMAL(18,2) NOT NULL,
    FreightCharges DECIMAL(18,2) NOT NULL,
    OtherCharges DECIMAL(18,2) NOT NULL,
    Total DECIMAL(18,2) NOT NULL,
    RoundOff DECIMAL(18,2) NOT NULL,
    GrandTotal DECIMAL(18,2) NOT NULL,
    TotalPayment DECIMAL(18,2) NOT NULL,
    PaymentDue DECIMAL(18,2) NOT NULL,
    Remarks NVARCHAR(MAX) NOT NULL,
    VATPer DECIMAL(18,2) NOT NULL,
    VATAmt DECIMAL(18,2) NOT NULL,
    FinanceMovementID INT NULL,
    EmployeeID INT NULL,
    EmployeeSerial NVARCHAR(50) NULL,
    PurchaseSaveState INT NULL
);
GO

CREATE TABLE dbo.Stock_Product (
    SP_ID INT IDENTITY(1,1) NOT NULL CONSTRAINT PK_Stock_Product PRIMARY KEY,
    StockID INT NOT NULL,
    ProductID INT NOT NULL,
    Qty INT NOT NULL,
    Price DECIMAL(18,2) NOT NULL,
    TotalAmount DECIMAL(18,2) NOT NULL,
    Barcode NCHAR(30) NULL,
    ExpiryDate DATETIME NULL,
    SellingPrice DECIMAL(18,2) NULL,
    UnitName NVARCHAR(50) NULL,
    UnitQty DECIMAL(18,4) NULL,
    BaseQty DECIMAL(18,4) NULL
);
GO

CREATE TABLE dbo.Temp_Stock (
    Id INT IDENTITY(1,1) NOT NULL CONSTRAINT PK_Temp_Stock PRIMARY KEY,
    ProductID INT NOT NULL,
    Qty INT NOT NULL,
    Barcode NVARCHAR(30) NULL
);
GO

CREATE TABLE dbo.PurchaseReturn (
    PR_ID INT NOT NULL CONSTRAINT PK_PurchaseReturn PRIMARY KEY,
    PRNo NCHAR(30) NULL,
    Date DATETIME NULL,
    PurchaseID INT NULL,
    SubTotal DECIMAL(18,2) NULL,
    DiscPer DECIMAL(18,2) NULL,
    Discount DECIMAL(18,2) NULL,
    VATPer DECIMAL(18,2) NULL,
    VATAmt DECIMAL(18,2) NULL,
    Total DECIMAL(18,2) NULL,
    RoundOff DECIMAL(18,2) NULL,
    GrandTotal DECIMAL(18,2) NULL
);
GO

-- ProductID is text in the legacy designers (joined to Product.PID by the code).
CREATE TABLE dbo.PurchaseReturn_Join (
    PRJ_ID INT IDENTITY(1,1) NOT NULL CONSTRAINT PK_PurchaseReturn_Join PRIMARY KEY,
    PurchaseReturnID INT NOT NULL,
    ProductID NCHAR(10) NULL,
    Qty INT NULL,
    Price DECIMAL(18,2) NULL,
    TotalAmount DECIMAL(18,2) NULL,
    Barcode NCHAR(50) NULL,
    ReturnQty INT NULL,
    BaseReturnQty DECIMAL(18,4) NULL,
    ExpiryDate DATETIME NULL,
    UnitName NVARCHAR(50) NULL
);
GO

CREATE TABLE dbo.SalesReturn (
    SR_ID INT NOT NULL CONSTRAINT PK_SalesReturn PRIMARY KEY,
    SRNo NVARCHAR(30) NULL,
    Date DATETIME NULL,
    SalesID INT NULL,
    GrandTotal DECIMAL(18,2) NULL
);
GO

CREATE TABLE dbo.SalesReturn_Join (
    SRJ_ID INT IDENTITY(1,1) NOT NULL CONSTRAINT PK_SalesReturn_Join PRIMARY KEY,
    SalesReturnID INT NOT NULL,
    ProductID NCHAR(10) NULL,
    Qty INT NULL,
    Price DECIMAL(18,2) NULL,
    TotalAmount DECIMAL(18,2) NULL,
    Barcode NCHAR(50) NULL,
    ReturnQty INT NULL,
    VATPer DECIMAL(18,2) NULL,
    VAT DECIMAL(18,2) NULL,
    DiscountPer DECIMAL(18,2) NULL,
    Discount DECIMAL(18,2) NULL,
    CostPrice DECIMAL(18,2) NULL,
    Margin DECIMAL(18,2) NULL,
    BaseReturnQty DECIMAL(18,4) NULL,
    ExpiryDate DATETIME NULL,
    UnitQty DECIMAL(18,4) NULL,
    UnitName NVARCHAR(50) NULL,
    UnitPricingVersion INT NULL
);
GO

-- Supplier payments; T_ID is assigned by the program.
CREATE TABLE dbo.Payment (
    T_ID INT NOT NULL CONSTRAINT PK_Payment PRIMARY KEY,
    TransactionID NCHAR(30) NULL,
    Date DATETIME NOT NULL,
    PaymentMode NCHAR(150) NULL,
    SupplierID INT NOT NULL,
    Amount DECIMAL(18,2) NOT NULL,
    Remarks NVARCHAR(MAX) NULL
);
GO

-- Customer receipts.
CREATE TABLE dbo.Payment_2 (
    TC_ID INT NOT NULL CONSTRAINT PK_Payment_2 PRIMARY KEY,
    TransactionID NVARCHAR(30) NULL,
    Date DATETIME NOT NULL,
    PaymentMode NVARCHAR(150) NULL,
    CustomerID INT NULL,
    Amount DECIMAL(18,2) NOT NULL,
    Remarks NVARCHAR(MAX) NULL
);
GO

CREATE TABLE dbo.Payment_3 (
    TCD_ID INT NOT NULL CONSTRAINT PK_Payment_3 PRIMARY KEY,
    TransactionID NVARCHAR(30) NULL,
    Date DATETIME NOT NULL,
    CustomerID INT NULL,
    Amount DECIMAL(18,2) NOT NULL,
    Remarks NVARCHAR(MAX) NULL
);
GO

CREATE TABLE dbo.LedgerBook (
    Id INT IDENTITY(1,1) NOT NULL CONSTRAINT PK_LedgerBook PRIMARY KEY,
    Date DATETIME NOT NULL,
    Name NCHAR(200) NOT NULL,
    LedgerNo NCHAR(50) NOT NULL,
    Label NCHAR(200) NOT NULL,
    Debit DECIMAL(18,2) NOT NULL,
    Credit DECIMAL(18,2) NOT NULL,
    PartyID NCHAR(20) NULL,
    Manual_Inv NVARCHAR(50) NULL
);
GO

CREATE TABLE dbo.SupplierLedgerBook (
    Id INT IDENTITY(1,1) NOT NULL CONSTRAINT PK_SupplierLedgerBook PRIMARY KEY,
    Date DATETIME NOT NULL,
    Name NVARCHAR(200) NOT NULL,
    LedgerNo NVARCHAR(50) NOT NULL,
    Label NVARCHAR(200) NOT NULL,
    Debit DECIMAL(18,2) NOT NULL,
    Credit DECIMAL(18,2) NOT NULL,
    PartyID NVARCHAR(20) NULL
);
GO

CREATE TABLE dbo.Voucher (
    Id INT NOT NULL CONSTRAINT PK_Voucher PRIMARY KEY,
    VoucherNo NVARCHAR(30) NOT NULL,
    Name NVARCHAR(150) NULL,
    Date DATETIME NOT NULL,
    Details NVARCHAR(250) NULL,
    GrandTotal DECIMAL(18,2) NOT NULL
);
GO

CREATE TABLE dbo.Voucher_OtherDetails (
    VD_ID INT IDENTITY(1,1) NOT NULL CONSTRAINT PK_Voucher_OtherDetails PRIMARY KEY,
    VoucherID INT NOT NULL,
    Particulars NVARCHAR(200) NOT NULL,
    Amount DECIMAL(18,2) NOT NULL,
    Note NVARCHAR(MAX) NULL
);
GO

CREATE TABLE dbo.Logs (
    ID INT IDENTITY(1,1) NOT NULL CONSTRAINT PK_Logs PRIMARY KEY,
    UserID NVARCHAR(100) NOT NULL,
    Operation NVARCHAR(MAX) NOT NULL,
    Date DATETIME NOT NULL
);
GO

CREATE TABLE dbo.SMSSetting (
    Id INT IDENTITY(1,1) NOT NULL CONSTRAINT PK_SMSSetting PRIMARY KEY,
    APIUrl NVARCHAR(MAX) NOT NULL,
    IsDefault NVARCHAR(10) NOT NULL,
    IsEnabled NVARCHAR(10) NOT NULL
);
GO

CREATE TABLE dbo.SMS (
    Id INT IDENTITY(1,1) NOT NULL CONSTRAINT PK_SMS PRIMARY KEY,
    Message NVARCHAR(MAX) NOT NULL,
    Date DATETIME NOT NULL
);
GO

CREATE TABLE dbo.EmailSetting (
    Id INT IDENTITY(1,1) NOT NULL CONSTRAINT PK_EmailSetting PRIMARY KEY,
    ServerName NVARCHAR(150) NOT NULL,
    SMTPAddress NVARCHAR(250) NOT NULL,
    Username NVARCHAR(200) NOT NULL,
    Password NVARCHAR(100) NOT NULL,
    Port INT NOT NULL,
    TLS_SSL_Required NVARCHAR(10) NOT NULL,
    IsDefault NVARCHAR(10) NOT NULL,
    IsActive NVARCHAR(10) NOT NULL
);
GO

-- Phone-side SMS queue; MobileLinkDeviceIntegration adds TargetDeviceId without checking that the table exists.
CREATE TABLE dbo.LocalSmsOutbox (
    ID INT IDENTITY(1,1) NOT NULL CONSTRAINT PK_LocalSmsOutbox PRIMARY KEY,
    RequestedAt DATETIME NOT NULL CONSTRAINT DF_LocalSmsOutbox_RequestedAt DEFAULT (GETDATE()),
    SentAt DATETIME NULL,
    PhoneNumber NVARCHAR(50) NULL,
    CustomerName NVARCHAR(200) NULL,
    CustomerCode NVARCHAR(50) NULL,
    InvoiceNo NVARCHAR(50) NULL,
    MessageText NVARCHAR(MAX) NULL,
    RequestedBy NVARCHAR(100) NULL,
    Status NVARCHAR(30) NULL,
    SimSlot INT NULL,
    ErrorText NVARCHAR(MAX) NULL,
    AttemptCount INT NOT NULL CONSTRAINT DF_LocalSmsOutbox_AttemptCount DEFAULT (0),
    LastAttemptAt DATETIME NULL
);
GO

CREATE TABLE dbo.Employee (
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
GO

CREATE TABLE dbo.EmployeeAttendance (
    AttendanceID INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    EmployeeID INT NOT NULL,
    EmployeeCode NVARCHAR(30) NOT NULL,
    FullName NVARCHAR(150) NOT NULL,
    JobTitle NVARCHAR(100) NULL,
    WorkDate DATE NOT NULL,
    CheckInTime DATETIME NOT NULL,
    CheckOutTime DATETIME NULL,
    CheckInByUserID NVARCHAR(50) NULL,
    CheckOutByUserID NVARCHAR(50) NULL,
    DeviceName NVARCHAR(100) NULL,
    CreatedAt DATETIME NOT NULL CONSTRAINT DF_EmployeeAttendance_CreatedAt DEFAULT(GETDATE()),
    UpdatedAt DATETIME NULL
);
GO
