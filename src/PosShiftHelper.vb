' Manages point-of-sale shifts stored in dbo.PosShift. It prepares the schema, finds or opens the
' shift for a terminal or cash point, totals the cash and non-cash movements tagged with a shift,
' and closes the shift. GetPosShiftSummary is the core: it builds one combined SELECT from
' sub-queries produced by the Shift*Sql builders, fills a PosShiftSummary, then derives expected
' cash, shift total, remaining amount and difference. GetPosShiftBreakdownRows turns a summary
' into labelled display rows, and GetPosShiftBreakdownDetailTable maps those same labels back to
' per-document detail queries, so the label strings must stay identical in both places and in the
' drillable and highlight lists. The two close routines validate a request, recompute the summary,
' then in one transaction lock and close the open row, adjust finance account balances and
' optionally open the next shift.
Imports System.Data.SqlClient

Public Module PosShiftHelper

    Private Const PaymentModesCashSql As String = "N'نقدا', N'نقدي', N'نقدى'"
    Private Const PaymentModesHomeDeliverySql As String = "N'توصيل منزلى', N'توصيل منزلي'"
    Private Const PaymentModesCardSql As String = "N'فيزا', N'فيزا كارت', N'بطاقة إئتمان'"
    Private Const PaymentModesCreditSql As String = "N'أجل'"
    Private Const PaymentModesContractSql As String = "N'تعاقد'"
    Private Const PaymentModesInstaPaySql As String = "N'انستاباي', N'انستاباى'"
    Private Const PaymentModesWalletSql As String = "N'محفظة', N'محفظة '"
    Private Const PurchaseTypeCashSql As String = "N'كاش'"
    ''' <summary>
    ''' Text and caption of the message box shown when schema setup fails for a reason other than
    ''' reaching the server.
    ''' </summary>
    Private Const PosShiftSchemaErrorMessage As String = "تعذر تجهيز جداول وحقول الشيفت في قاعدة البيانات."
    Private Const PosShiftSchemaErrorCaption As String = "تهيئة قاعدة البيانات"
    Private Const PosShiftStatusOpenName As String = "مفتوحة"
    Private Const PosShiftStatusClosedName As String = "مغلقة"
    ''' <summary>
    ''' Messages placed in PosShiftCloseResult.Message by the close routines, one for each check
    ''' that can stop a close or report its outcome.
    ''' </summary>
    Private Const ConnectionStringUnavailableMessage As String = "سلسلة الاتصال بقاعدة البيانات غير متاحة."
    Private Const ShiftSelectionRequiredMessage As String = "الرجاء اختيار الشيفت المطلوب تسليمه أولاً."
    Private Const ActualCashNegativeMessage As String = "النقدية الفعلية لا يمكن أن تكون أقل من صفر."
    Private Const TransferAmountNegativeMessage As String = "مبلغ التحويل لا يمكن أن يكون أقل من صفر."
    Private Const TransferAmountExceedsActualCashMessage As String = "مبلغ التحويل لا يمكن أن يكون أكبر من النقدية الفعلية داخل الدرج."
    Private Const RecipientPasswordRequiredMessage As String = "الرجاء إدخال كلمة مرور المستخدم المستلم قبل حفظ تسليم الشيفت."
    Private Const RecipientPasswordInvalidMessage As String = "كلمة مرور المستخدم المستلم غير صحيحة."
    Private Const CurrentUserPasswordRequiredMessage As String = "الرجاء إدخال كلمة مرور المستخدم الحالي قبل حفظ تسليم الشيفت."
    Private Const CurrentUserPasswordInvalidMessage As String = "كلمة مرور المستخدم الحالي غير صحيحة."
    Private Const DestinationAccountRequiredMessage As String = "الرجاء اختيار الخزنة أو الحساب المستلم عند وجود مبلغ تحويل."
    Private Const OpenShiftNotFoundMessage As String = "تعذر العثور على الشيفت المفتوح، ربما تم إغلاقه بواسطة مستخدم آخر."
    Private Const CloseShiftSaveFailedMessage As String = "تعذر حفظ بيانات تسليم الشيفت."
    Private Const CloseShiftSuccessMessage As String = "تم تسليم الشيفت بنجاح."
    Private Const CloseShiftAndOpenNextSuccessMessage As String = "تم تسليم الشيفت وفتح شيفت جديد بنجاح."
    Private Const BreakdownKeySeparator As String = "separator"
    Private Const BreakdownKeyOpeningBalance As String = "opening_balance"
    Private Const BreakdownKeyCashSales As String = "cash_sales"
    Private Const BreakdownKeyHomeDeliveryCashSales As String = "home_delivery_cash_sales"
    Private Const BreakdownKeyPurchaseReturns As String = "purchase_returns"
    Private Const BreakdownKeyCustomerReceipts As String = "customer_receipts"
    Private Const BreakdownKeyDirectCashIn As String = "direct_cash_in"
    Private Const BreakdownKeyTotalRevenues As String = "total_revenues"
    Private Const BreakdownKeySalesReturns As String = "sales_returns"
    Private Const BreakdownKeyCashPurchases As String = "cash_purchases"
    Private Const BreakdownKeySupplierPayments As String = "supplier_payments"
    Private Const BreakdownKeyExpenseVouchers As String = "expense_vouchers"
    Private Const BreakdownKeyDiscountNotices As String = "discount_notices"
    Private Const BreakdownKeyDirectCashOut As String = "direct_cash_out"
    Private Const BreakdownKeyTotalExpenses As String = "total_expenses"
    Private Const BreakdownKeyExpectedCash As String = "expected_cash"
    Private Const BreakdownKeyInstaPaySales As String = "instapay_sales"
    Private Const BreakdownKeyCardSales As String = "card_sales"
    Private Const BreakdownKeyWalletSales As String = "wallet_sales"
    Private Const BreakdownKeyCreditSales As String = "credit_sales"
    Private Const BreakdownKeyContractSales As String = "contract_sales"
    Private Const BreakdownKeyTotalShift As String = "total_shift"

    ''' <summary>
    ''' Process-wide cache of columns confirmed to exist, keyed server|database|table|column and
    ''' filled by TableHasColumn. It only grows, and every read or write takes SyncLock on the set
    ''' itself.
    ''' </summary>
    Private ReadOnly _knownShiftColumns As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' Snapshot of one shift: header fields from dbo.PosShift, movement totals computed by
    ''' GetPosShiftSummary, and the derived drawer figures. The code that fills the amounts rounds
    ''' them to 2 decimals.
    ''' </summary>
    Public Class PosShiftSummary
        Public Property ShiftID As Integer
        Public Property TerminalName As String = ""
        Public Property StoreID As Integer?
        Public Property StoreName As String = ""
        Public Property OpenedByUserID As String = ""
        Public Property OpenedByUserName As String = ""
        Public Property ClosedByUserID As String = ""
        Public Property ClosedByUserName As String = ""
        Public Property RecipientUserID As String = ""
        Public Property RecipientUserName As String = ""
        Public Property CashPointID As Integer?
        Public Property CashPointName As String = ""
        Public Property OpenedAt As DateTime
        Public Property ClosedAt As DateTime?
        Public Property OpeningBalance As Decimal
        Public Property CashSales As Decimal
        Public Property HomeDeliveryCashSales As Decimal
        Public Property CardSales As Decimal
        Public Property InstaPaySales As Decimal
        Public Property WalletSales As Decimal
        Public Property CreditSales As Decimal
        Public Property ContractSales As Decimal
        Public Property SalesReturns As Decimal
        ''' <summary>
        ''' VisaCashReturns holds card-mode returns paid from the drawer, which are already included
        ''' in SalesReturns. VisaBankReturns holds returns charged to a finance account of the card
        ''' type.
        ''' </summary>
        Public Property VisaCashReturns As Decimal
        Public Property VisaBankReturns As Decimal
        Public Property InstaPayReturns As Decimal
        Public Property WalletReturns As Decimal
        Public Property CreditReturns As Decimal
        Public Property ContractReturns As Decimal
        ''' <summary>
        ''' Returns booked against a finance account of type 0 (OtherReturnPredicate category 7).
        ''' They are subtracted from the shift total only, not from drawer cash.
        ''' </summary>
        Public Property SafeReturns As Decimal
        Public Property CashPurchases As Decimal
        Public Property PurchaseReturns As Decimal
        Public Property CustomerReceipts As Decimal
        Public Property SupplierPayments As Decimal
        Public Property ExpenseVouchers As Decimal
        Public Property DiscountNotices As Decimal
        Public Property DirectCashIn As Decimal
        Public Property DirectCashOut As Decimal
        ''' <summary>
        ''' Local-currency change paid out on foreign-currency sales. It reduces ExpectedCash and is
        ''' listed among expenses in the breakdown.
        ''' </summary>
        Public Property ForeignSaleEgpChange As Decimal
        Public Property CurrencyLines As List(Of CurrencyShiftHelper.ShiftCurrencyLine) = New List(Of CurrencyShiftHelper.ShiftCurrencyLine)()
        Public Property DrawerFeedAmount As Decimal
        ''' <summary>
        ''' Derived drawer cash. ActualCash and TransferAmount are supplied by the caller, not read
        ''' from the shift row.
        ''' </summary>
        Public Property ExpectedCash As Decimal
        Public Property ActualCash As Decimal
        Public Property TransferAmount As Decimal
        Public Property DestinationAccountID As Integer?
        Public Property DestinationAccountName As String = ""
        ''' <summary>
        ''' For a closed shift this keeps the stored value unless that value is zero. For an open
        ''' shift it is recomputed on every summary.
        ''' </summary>
        Public Property TotalShiftAmount As Decimal
        Public Property RemainingAmount As Decimal
        Public Property DifferenceAmount As Decimal
        Public Property Notes As String = ""
    End Class

    ''' <summary>
    ''' Minimal description of an open shift returned by the lookup helpers. GetSingleOpenShiftInfo
    ''' sets CashPointID to Nothing when the stored id is not positive.
    ''' </summary>
    Public Class OpenPosShiftInfo
        Public Property ShiftID As Integer
        Public Property CashPointID As Integer?
        Public Property CashPointName As String = ""
        Public Property TerminalName As String = ""
    End Class

    ''' <summary>
    ''' Input to ClosePosShiftAdvanced and ClosePosShift. Amounts must be zero or more, and
    ''' TransferAmount may not exceed ActualCashAmount. String members are trimmed without null
    ''' checks, so they must not be set to Nothing.
    ''' </summary>
    Public Class PosShiftCloseRequest
        Public Property ShiftID As Integer
        Public Property ClosedByUserID As String = ""
        Public Property RecipientUserID As String = ""
        Public Property DrawerFeedAmount As Decimal
        Public Property ActualCashAmount As Decimal
        Public Property TransferAmount As Decimal
        Public Property DestinationAccountID As Integer?
        Public Property CurrentUserPassword As String = ""
        Public Property RecipientPassword As String = ""
        Public Property Notes As String = ""
        ''' <summary>
        ''' Set when the request is resubmitted after the user accepts a pending-invoice warning. It
        ''' has no effect on categories configured as Block.
        ''' </summary>
        Public Property IgnorePendingInvoiceWarnings As Boolean
        ''' <summary>
        ''' Only ClosePosShiftAdvanced reads this flag. When True, the next shift opens with the
        ''' remaining drawer cash as its opening balance.
        ''' </summary>
        Public Property OpenNextShift As Boolean = True
    End Class

    ''' <summary>
    ''' Outcome of a close attempt. Success becomes True only after the transaction has committed.
    ''' </summary>
    Public Class PosShiftCloseResult
        Public Property Success As Boolean
        Private _message As String = ""

        Public Property Message As String
            Get
                Return _message
            End Get
            Set(value As String)
                ' Every assigned message passes through NormalizeArabicText, so mis-decoded Arabic
                ' constants and exception text are repaired on the way out. Nothing becomes an
                ' empty string.
                _message = NormalizeArabicText(If(value, ""))
            End Set
        End Property
        Public Property ClosedShiftID As Integer
        ''' <summary>
        ''' Stays 0 unless the advanced close inserted a next shift.
        ''' </summary>
        Public Property NextShiftID As Integer
        ''' <summary>
        ''' True only when Warn-mode pending invoices need the user's confirmation; the caller
        ''' should resubmit with IgnorePendingInvoiceWarnings set.
        ''' </summary>
        Public Property RequiresPendingInvoiceConfirmation As Boolean
    End Class

    ''' <summary>
    ''' Counts produced by GetShiftClosePendingInvoiceCounts; all three are zero when that query
    ''' cannot run.
    ''' </summary>
    Private Class ShiftClosePendingInvoiceCounts
        Public Property SuspendedCount As Integer
        Public Property DraftCount As Integer
        Public Property DeletedCount As Integer
    End Class

    ''' <summary>
    ''' Skips setup when SchemaReadyCache already records this connection string as ready under the
    ''' PosShift key. The key is marked only after a successful run, so a failed attempt is retried
    ''' on the next call.
    ''' </summary>
    Public Function EnsurePosShiftSchema(connectionString As String) As Boolean
        If SchemaReadyCache.IsSchemaReady("PosShift", connectionString) Then Return True
        Dim ready = EnsurePosShiftSchemaCore(connectionString)
        If ready Then SchemaReadyCache.MarkSchemaReady("PosShift", connectionString)
        Return ready
    End Function

    ''' <summary>
    ''' Applies one idempotent T-SQL batch. It creates dbo.PosShift if absent, adds later columns,
    ''' creates the two status indexes, and adds shift, device, employee and timestamp columns to
    ''' the document tables that shift totals filter on. Each step is guarded by OBJECT_ID,
    ''' COL_LENGTH or sys.indexes, so rerunning on a prepared database changes nothing. A blank
    ''' connection string returns False without touching the database.
    ''' </summary>
    Private Function EnsurePosShiftSchemaCore(connectionString As String) As Boolean
        If String.IsNullOrWhiteSpace(connectionString) Then Return False

        ' The backfill UPDATEs are wrapped in EXEC so each one is compiled only when it runs,
        ' after the ALTERs earlier in the batch have added the columns it names; inline, the batch
        ' would fail to compile where those columns are still missing. Rows without CreatedAt take
        ' their document date, or a fixed fallback timestamp when that date is null. Finalized
        ' invoices (InvoiceStatus 1) get FinalizedAt and the finalizer fields copied from their
        ' own date and employee columns.
        Dim sql =
"IF OBJECT_ID(N'dbo.PosShift', N'U') IS NULL
BEGIN
    CREATE TABLE dbo.PosShift
    (
        ShiftID INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
        TerminalName NVARCHAR(100) NOT NULL,
        StoreID INT NULL,
        StoreName NVARCHAR(100) NULL,
        OpenedByUserID NVARCHAR(50) NULL,
        OpenedByUserName NVARCHAR(100) NULL,
        CashPointID INT NULL,
        CashPointName NVARCHAR(150) NULL,
        OpenedAt DATETIME NOT NULL CONSTRAINT DF_PosShift_OpenedAt DEFAULT(GETDATE()),
        OpeningBalance DECIMAL(18,4) NOT NULL CONSTRAINT DF_PosShift_OpeningBalance DEFAULT(0),
        ClosedByUserID NVARCHAR(50) NULL,
        ClosedByUserName NVARCHAR(100) NULL,
        RecipientUserID NVARCHAR(50) NULL,
        RecipientUserName NVARCHAR(100) NULL,
        ClosedAt DATETIME NULL,
        DrawerFeedAmount DECIMAL(18,4) NOT NULL CONSTRAINT DF_PosShift_DrawerFeedAmount DEFAULT(0),
        ExpectedCashAmount DECIMAL(18,4) NOT NULL CONSTRAINT DF_PosShift_ExpectedCashAmount DEFAULT(0),
        ActualCashAmount DECIMAL(18,4) NOT NULL CONSTRAINT DF_PosShift_ActualCashAmount DEFAULT(0),
        TransferAmount DECIMAL(18,4) NOT NULL CONSTRAINT DF_PosShift_TransferAmount DEFAULT(0),
        TotalShiftAmount DECIMAL(18,4) NOT NULL CONSTRAINT DF_PosShift_TotalShiftAmount DEFAULT(0),
        RemainingAmount DECIMAL(18,4) NOT NULL CONSTRAINT DF_PosShift_RemainingAmount DEFAULT(0),
        DifferenceAmount DECIMAL(18,4) NOT NULL CONSTRAINT DF_PosShift_DifferenceAmount DEFAULT(0),
        DestinationAccountID INT NULL,
        DestinationAccountName NVARCHAR(150) NULL,
        Notes NVARCHAR(500) NULL,
        Status INT NOT NULL CONSTRAINT DF_PosShift_Status DEFAULT(0)
    );
END;

IF OBJECT_ID(N'dbo.PosShift', N'U') IS NOT NULL
BEGIN
    IF COL_LENGTH('dbo.PosShift', 'CashPointID') IS NULL ALTER TABLE dbo.PosShift ADD CashPointID INT NULL;
    IF COL_LENGTH('dbo.PosShift', 'CashPointName') IS NULL ALTER TABLE dbo.PosShift ADD CashPointName NVARCHAR(150) NULL;
    IF COL_LENGTH('dbo.PosShift', 'DestinationAccountID') IS NULL ALTER TABLE dbo.PosShift ADD DestinationAccountID INT NULL;
    IF COL_LENGTH('dbo.PosShift', 'DestinationAccountName') IS NULL ALTER TABLE dbo.PosShift ADD DestinationAccountName NVARCHAR(150) NULL;
    IF COL_LENGTH('dbo.PosShift', 'RecipientUserID') IS NULL ALTER TABLE dbo.PosShift ADD RecipientUserID NVARCHAR(50) NULL;
    IF COL_LENGTH('dbo.PosShift', 'RecipientUserName') IS NULL ALTER TABLE dbo.PosShift ADD RecipientUserName NVARCHAR(100) NULL;
    IF COL_LENGTH('dbo.PosShift', 'TotalShiftAmount') IS NULL ALTER TABLE dbo.PosShift ADD TotalShiftAmount DECIMAL(18,4) NOT NULL CONSTRAINT DF_PosShift_TotalShiftAmount DEFAULT(0);
END;

IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name = N'IX_PosShift_Status_Terminal' AND object_id = OBJECT_ID(N'dbo.PosShift'))
BEGIN
    CREATE INDEX IX_PosShift_Status_Terminal ON dbo.PosShift(Status, TerminalName, ShiftID);
END;

IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name = N'IX_PosShift_Status_CashPoint' AND object_id = OBJECT_ID(N'dbo.PosShift'))
BEGIN
    CREATE INDEX IX_PosShift_Status_CashPoint ON dbo.PosShift(Status, CashPointID, ShiftID);
END;

IF OBJECT_ID(N'dbo.InvoiceInfo', N'U') IS NOT NULL
BEGIN
    IF COL_LENGTH('dbo.InvoiceInfo', 'ShiftID') IS NULL ALTER TABLE dbo.InvoiceInfo ADD ShiftID INT NULL;
    IF COL_LENGTH('dbo.InvoiceInfo', 'DeviceName') IS NULL ALTER TABLE dbo.InvoiceInfo ADD DeviceName NVARCHAR(100) NULL;
    IF COL_LENGTH('dbo.InvoiceInfo', 'EmployeeSerial') IS NULL ALTER TABLE dbo.InvoiceInfo ADD EmployeeSerial NVARCHAR(50) NULL;
    IF COL_LENGTH('dbo.InvoiceInfo', 'EmployeeID') IS NULL ALTER TABLE dbo.InvoiceInfo ADD EmployeeID INT NULL;
    IF COL_LENGTH('dbo.InvoiceInfo', 'CreatedAt') IS NULL ALTER TABLE dbo.InvoiceInfo ADD CreatedAt DATETIME NULL;
    IF COL_LENGTH('dbo.InvoiceInfo', 'FinalizedAt') IS NULL ALTER TABLE dbo.InvoiceInfo ADD FinalizedAt DATETIME NULL;
    IF COL_LENGTH('dbo.InvoiceInfo', 'FinalizedByEmployeeSerial') IS NULL ALTER TABLE dbo.InvoiceInfo ADD FinalizedByEmployeeSerial NVARCHAR(50) NULL;
    IF COL_LENGTH('dbo.InvoiceInfo', 'FinalizedByEmployeeID') IS NULL ALTER TABLE dbo.InvoiceInfo ADD FinalizedByEmployeeID INT NULL;
    IF COL_LENGTH('dbo.InvoiceInfo', 'PaymentMethodCode') IS NULL ALTER TABLE dbo.InvoiceInfo ADD PaymentMethodCode INT NULL;
    IF COL_LENGTH('dbo.InvoiceInfo', 'IsDeliverySuspended') IS NULL ALTER TABLE dbo.InvoiceInfo ADD IsDeliverySuspended BIT NOT NULL CONSTRAINT DF_InvoiceInfo_IsDeliverySuspended DEFAULT(0);
    IF COL_LENGTH('dbo.InvoiceInfo', 'InvoiceStatus') IS NULL ALTER TABLE dbo.InvoiceInfo ADD InvoiceStatus INT NOT NULL CONSTRAINT DF_InvoiceInfo_InvoiceStatus DEFAULT(1);
    EXEC(N'UPDATE dbo.InvoiceInfo SET CreatedAt = ISNULL(CAST(InvoiceDate AS DATETIME), CAST(''1989-01-01T00:00:00'' AS DATETIME)) WHERE CreatedAt IS NULL;');
    EXEC(N'UPDATE dbo.InvoiceInfo SET InvoiceStatus = 1 WHERE InvoiceStatus IS NULL;');
    EXEC(N'
        UPDATE dbo.InvoiceInfo
        SET FinalizedAt = CASE
                              WHEN FinalizedAt IS NOT NULL THEN FinalizedAt
                              WHEN ISNULL(InvoiceStatus,0)=1 THEN ISNULL(CAST(InvoiceDate AS DATETIME), CreatedAt)
                              ELSE NULL
                          END,
            FinalizedByEmployeeSerial = CASE
                                            WHEN LTRIM(RTRIM(ISNULL(FinalizedByEmployeeSerial,N''''))) <> N'''' THEN FinalizedByEmployeeSerial
                                            WHEN ISNULL(InvoiceStatus,0)=1 THEN EmployeeSerial
                                            ELSE NULL
                                        END,
            FinalizedByEmployeeID = CASE
                                        WHEN ISNULL(FinalizedByEmployeeID,0) > 0 THEN FinalizedByEmployeeID
                                        WHEN ISNULL(InvoiceStatus,0)=1 THEN EmployeeID
                                        ELSE NULL
                                    END
        WHERE ISNULL(InvoiceStatus,0)=1 AND
          ((FinalizedAt IS NULL AND COALESCE(CAST(InvoiceDate AS DATETIME),CreatedAt) IS NOT NULL)
           OR (LTRIM(RTRIM(ISNULL(FinalizedByEmployeeSerial,N''''))) = N'''' AND NULLIF(LTRIM(RTRIM(EmployeeSerial)),N'''') IS NOT NULL)
           OR (ISNULL(FinalizedByEmployeeID,0) = 0 AND ISNULL(EmployeeID,0)>0));');
END;

IF OBJECT_ID(N'dbo.Stock', N'U') IS NOT NULL
BEGIN
    IF COL_LENGTH('dbo.Stock', 'ShiftID') IS NULL ALTER TABLE dbo.Stock ADD ShiftID INT NULL;
    IF COL_LENGTH('dbo.Stock', 'CreatedAt') IS NULL ALTER TABLE dbo.Stock ADD CreatedAt DATETIME NULL;
    IF COL_LENGTH('dbo.Stock', 'IsDeleted') IS NULL ALTER TABLE dbo.Stock ADD IsDeleted BIT NOT NULL CONSTRAINT DF_Stock_IsDeleted DEFAULT(0);
    IF COL_LENGTH('dbo.Stock', 'IsSuspended') IS NULL ALTER TABLE dbo.Stock ADD IsSuspended BIT NOT NULL CONSTRAINT DF_Stock_IsSuspended DEFAULT(0);
    EXEC(N'UPDATE dbo.Stock SET CreatedAt = ISNULL(CAST([Date] AS DATETIME), CAST(''1989-01-01T00:00:00'' AS DATETIME)) WHERE CreatedAt IS NULL;');
END;

IF OBJECT_ID(N'dbo.SalesReturn', N'U') IS NOT NULL
BEGIN
    IF COL_LENGTH('dbo.SalesReturn', 'ShiftID') IS NULL ALTER TABLE dbo.SalesReturn ADD ShiftID INT NULL;
    IF COL_LENGTH('dbo.SalesReturn', 'DeviceName') IS NULL ALTER TABLE dbo.SalesReturn ADD DeviceName NVARCHAR(100) NULL;
    IF COL_LENGTH('dbo.SalesReturn', 'EmployeeSerial') IS NULL ALTER TABLE dbo.SalesReturn ADD EmployeeSerial NVARCHAR(50) NULL;
    IF COL_LENGTH('dbo.SalesReturn', 'EmployeeID') IS NULL ALTER TABLE dbo.SalesReturn ADD EmployeeID INT NULL;
    IF COL_LENGTH('dbo.SalesReturn', 'CreatedAt') IS NULL ALTER TABLE dbo.SalesReturn ADD CreatedAt DATETIME NULL;
    EXEC(N'UPDATE dbo.SalesReturn SET CreatedAt = ISNULL(CAST([Date] AS DATETIME), CAST(''1989-01-01T00:00:00'' AS DATETIME)) WHERE CreatedAt IS NULL;');
END;

IF OBJECT_ID(N'dbo.PurchaseReturn', N'U') IS NOT NULL
BEGIN
    IF COL_LENGTH('dbo.PurchaseReturn', 'ShiftID') IS NULL ALTER TABLE dbo.PurchaseReturn ADD ShiftID INT NULL;
    IF COL_LENGTH('dbo.PurchaseReturn', 'DeviceName') IS NULL ALTER TABLE dbo.PurchaseReturn ADD DeviceName NVARCHAR(100) NULL;
    IF COL_LENGTH('dbo.PurchaseReturn', 'EmployeeSerial') IS NULL ALTER TABLE dbo.PurchaseReturn ADD EmployeeSerial NVARCHAR(50) NULL;
    IF COL_LENGTH('dbo.PurchaseReturn', 'EmployeeID') IS NULL ALTER TABLE dbo.PurchaseReturn ADD EmployeeID INT NULL;
    IF COL_LENGTH('dbo.PurchaseReturn', 'CreatedAt') IS NULL ALTER TABLE dbo.PurchaseReturn ADD CreatedAt DATETIME NULL;
    EXEC(N'UPDATE dbo.PurchaseReturn SET CreatedAt = ISNULL(CAST([Date] AS DATETIME), CAST(''1989-01-01T00:00:00'' AS DATETIME)) WHERE CreatedAt IS NULL;');
END;

IF OBJECT_ID(N'dbo.Payment', N'U') IS NOT NULL
BEGIN
    IF COL_LENGTH('dbo.Payment', 'ShiftID') IS NULL ALTER TABLE dbo.Payment ADD ShiftID INT NULL;
    IF COL_LENGTH('dbo.Payment', 'DeviceName') IS NULL ALTER TABLE dbo.Payment ADD DeviceName NVARCHAR(100) NULL;
    IF COL_LENGTH('dbo.Payment', 'EmployeeSerial') IS NULL ALTER TABLE dbo.Payment ADD EmployeeSerial NVARCHAR(50) NULL;
    IF COL_LENGTH('dbo.Payment', 'EmployeeID') IS NULL ALTER TABLE dbo.Payment ADD EmployeeID INT NULL;
    IF COL_LENGTH('dbo.Payment', 'CreatedAt') IS NULL ALTER TABLE dbo.Payment ADD CreatedAt DATETIME NULL;
    EXEC(N'UPDATE dbo.Payment SET CreatedAt = ISNULL(CAST([Date] AS DATETIME), CAST(''1989-01-01T00:00:00'' AS DATETIME)) WHERE CreatedAt IS NULL;');
END;

IF OBJECT_ID(N'dbo.Payment_2', N'U') IS NOT NULL
BEGIN
    IF COL_LENGTH('dbo.Payment_2', 'ShiftID') IS NULL ALTER TABLE dbo.Payment_2 ADD ShiftID INT NULL;
    IF COL_LENGTH('dbo.Payment_2', 'DeviceName') IS NULL ALTER TABLE dbo.Payment_2 ADD DeviceName NVARCHAR(100) NULL;
    IF COL_LENGTH('dbo.Payment_2', 'EmployeeSerial') IS NULL ALTER TABLE dbo.Payment_2 ADD EmployeeSerial NVARCHAR(50) NULL;
    IF COL_LENGTH('dbo.Payment_2', 'EmployeeID') IS NULL ALTER TABLE dbo.Payment_2 ADD EmployeeID INT NULL;
    IF COL_LENGTH('dbo.Payment_2', 'CreatedAt') IS NULL ALTER TABLE dbo.Payment_2 ADD CreatedAt DATETIME NULL;
    EXEC(N'UPDATE dbo.Payment_2 SET CreatedAt = ISNULL(CAST([Date] AS DATETIME), CAST(''1989-01-01T00:00:00'' AS DATETIME)) WHERE CreatedAt IS NULL;');
END;

IF OBJECT_ID(N'dbo.Payment_3', N'U') IS NOT NULL
BEGIN
    IF COL_LENGTH('dbo.Payment_3', 'ShiftID') IS NULL ALTER TABLE dbo.Payment_3 ADD ShiftID INT NULL;
    IF COL_LENGTH('dbo.Payment_3', 'DeviceName') IS NULL ALTER TABLE dbo.Payment_3 ADD DeviceName NVARCHAR(100) NULL;
    IF COL_LENGTH('dbo.Payment_3', 'EmployeeSerial') IS NULL ALTER TABLE dbo.Payment_3 ADD EmployeeSerial NVARCHAR(50) NULL;
    IF COL_LENGTH('dbo.Payment_3', 'EmployeeID') IS NULL ALTER TABLE dbo.Payment_3 ADD EmployeeID INT NULL;
    IF COL_LENGTH('dbo.Payment_3', 'CreatedAt') IS NULL ALTER TABLE dbo.Payment_3 ADD CreatedAt DATETIME NULL;
    EXEC(N'UPDATE dbo.Payment_3 SET CreatedAt = ISNULL(CAST([Date] AS DATETIME), CAST(''1989-01-01T00:00:00'' AS DATETIME)) WHERE CreatedAt IS NULL;');
END;

IF OBJECT_ID(N'dbo.Voucher', N'U') IS NOT NULL
BEGIN
    IF COL_LENGTH('dbo.Voucher', 'ShiftID') IS NULL ALTER TABLE dbo.Voucher ADD ShiftID INT NULL;
    IF COL_LENGTH('dbo.Voucher', 'DeviceName') IS NULL ALTER TABLE dbo.Voucher ADD DeviceName NVARCHAR(100) NULL;
    IF COL_LENGTH('dbo.Voucher', 'EmployeeSerial') IS NULL ALTER TABLE dbo.Voucher ADD EmployeeSerial NVARCHAR(50) NULL;
    IF COL_LENGTH('dbo.Voucher', 'EmployeeID') IS NULL ALTER TABLE dbo.Voucher ADD EmployeeID INT NULL;
    IF COL_LENGTH('dbo.Voucher', 'CreatedAt') IS NULL ALTER TABLE dbo.Voucher ADD CreatedAt DATETIME NULL;
    EXEC(N'UPDATE dbo.Voucher SET CreatedAt = ISNULL(CAST([Date] AS DATETIME), CAST(''1989-01-01T00:00:00'' AS DATETIME)) WHERE CreatedAt IS NULL;');
END;"

        ' Any failure, including opening the connection, is shown to the user in a modal message
        ' box and turned into False. Lookup callers therefore return Nothing instead of throwing.
        Try
            Using cn As New SqlConnection(connectionString)
                cn.Open()
                Using cmd As New SqlCommand(sql, cn)
                    cmd.ExecuteNonQuery()
                End Using
            End Using
            Return True
        Catch ex As Exception
            ' IsSqlConnectionFailure chooses the wording: a connection-level error gets a message
            ' about reaching the database, anything else gets the generic schema message. The raw
            ' exception text is appended on a new line in both cases.
            Dim message = If(IsSqlConnectionFailure(ex), "تعذر الاتصال بقاعدة البيانات قبل تهيئة جداول الشيفت.", PosShiftSchemaErrorMessage)
            MessageBox.Show(message & Environment.NewLine & ex.Message, PosShiftSchemaErrorCaption, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Uses the machine name as the terminal key that is written to PosShift.TerminalName and
    ''' compared against DeviceName when counting pending invoices. An exception while reading the
    ''' name yields an empty string.
    ''' </summary>
    Public Function GetCurrentTerminalName() As String
        Dim terminalName As String = ""

        Try
            terminalName = Environment.MachineName
        Catch
            terminalName = ""
        End Try

        ' Trimmed and cut to 100 characters so it fits the NVARCHAR(100) TerminalName column.
        Return LimitText(terminalName.Trim(), 100)
    End Function

    ''' <summary>
    ''' Maps a pending-invoice mode to the short Arabic label shown in brackets in the pending
    ''' message. Warn and Block have their own labels, and every other value gets the third one.
    ''' </summary>
    Private Function GetShiftClosePendingInvoiceModeDisplayText(value As ShiftClosePendingInvoiceMode) As String
        Select Case value
            Case ShiftClosePendingInvoiceMode.Warn
                Return "تنبيه"
            Case ShiftClosePendingInvoiceMode.Block
                Return "منع"
            Case Else
                Return "سماح"
        End Select
    End Function

    ''' <summary>
    ''' Lists only the categories with a positive count, each followed by its mode label. Returns an
    ''' empty string when counts is Nothing or all three counts are zero. Example: suspended 2,
    ''' draft 0 and deleted 1 give a heading line followed by a suspended line and a deleted line.
    ''' With includeConfirmationQuestion the text ends with a blank line and a continue question,
    ''' which the Warn path uses to ask for confirmation.
    ''' </summary>
    Private Function BuildShiftClosePendingInvoiceMessage(counts As ShiftClosePendingInvoiceCounts,
                                                          suspendedMode As ShiftClosePendingInvoiceMode,
                                                          draftMode As ShiftClosePendingInvoiceMode,
                                                          deletedMode As ShiftClosePendingInvoiceMode,
                                                          Optional includeConfirmationQuestion As Boolean = False) As String
        If counts Is Nothing Then Return ""

        Dim parts As New List(Of String)()
        If counts.SuspendedCount > 0 Then parts.Add("فواتير معلقة: " & counts.SuspendedCount.ToString() & " [" & GetShiftClosePendingInvoiceModeDisplayText(suspendedMode) & "]")
        If counts.DraftCount > 0 Then parts.Add("فواتير غير مكتملة: " & counts.DraftCount.ToString() & " [" & GetShiftClosePendingInvoiceModeDisplayText(draftMode) & "]")
        If counts.DeletedCount > 0 Then parts.Add("فواتير محذوفة: " & counts.DeletedCount.ToString() & " [" & GetShiftClosePendingInvoiceModeDisplayText(deletedMode) & "]")
        If parts.Count = 0 Then Return ""

        Dim message As String = "يوجد فواتير مرتبطة بالشيفت الحالي تحتاج مراجعة:" & Environment.NewLine & String.Join(Environment.NewLine, parts)
        If includeConfirmationQuestion Then message &= Environment.NewLine & Environment.NewLine & "هل تريد الاستمرار في إغلاق الشيفت؟"
        Return NormalizeArabicText(message)
    End Function

    ''' <summary>
    ''' Counts suspended, draft and deleted invoices that belong to a shift. An invoice belongs when
    ''' its ShiftID equals the shift, or when it has no ShiftID but its DeviceName equals the
    ''' shift's terminal and it was created at or after the shift opened. A blank connection string,
    ''' a non-positive id, a missing shift row or any error returns all-zero counts, which the
    ''' validation treats as nothing to report.
    ''' </summary>
    Private Function GetShiftClosePendingInvoiceCounts(connectionString As String, shiftId As Integer) As ShiftClosePendingInvoiceCounts
        Dim result As New ShiftClosePendingInvoiceCounts()
        If String.IsNullOrWhiteSpace(connectionString) OrElse shiftId <= 0 Then Return result

        Try
            Using cn As New SqlConnection(connectionString)
                cn.Open()

                Dim shiftTerminalName As String = ""
                Dim shiftOpenedAt As DateTime = DateTime.MinValue
                ' Reads the terminal and opening time that decide which untagged invoices count. A
                ' null OpenedAt is replaced by the server's current time, so only invoices created
                ' from that moment would match by terminal.
                Using cmdShift As New SqlCommand("SELECT TOP 1 LTRIM(RTRIM(ISNULL(TerminalName,N''))), ISNULL(OpenedAt, GETDATE()) FROM dbo.PosShift WHERE ShiftID=@ShiftID", cn)
                    cmdShift.Parameters.AddWithValue("@ShiftID", shiftId)
                    Using rd = cmdShift.ExecuteReader()
                        ' Returning inside the Using blocks still disposes the reader, the command
                        ' and the connection.
                        If Not rd.Read() Then Return result
                        shiftTerminalName = If(rd.IsDBNull(0), "", Convert.ToString(rd.GetValue(0)).Trim())
                        shiftOpenedAt = If(rd.IsDBNull(1), DateTime.MinValue, Convert.ToDateTime(rd.GetValue(1)))
                    End Using
                End Using

                ' When the shift was stored with an empty terminal name, untagged invoices are
                ' matched against this machine's name instead.
                If shiftTerminalName = "" Then shiftTerminalName = GetCurrentTerminalName()

                ' Classification rules: InvoiceStatus 0 with IsDeliverySuspended 1 is suspended,
                ' any other InvoiceStatus 0 is a draft, and InvoiceStatus 2 is deleted; a null
                ' status counts as 0. SUM over no rows yields NULLs, which the reader below turns
                ' into zeros.
                Dim sql As String =
                    "SELECT
    SUM(CASE WHEN ISNULL(ii.InvoiceStatus,0)=0 AND ISNULL(ii.IsDeliverySuspended,0)=1 THEN 1 ELSE 0 END) AS SuspendedCount,
    SUM(CASE WHEN ISNULL(ii.InvoiceStatus,0)=0 AND ISNULL(ii.IsDeliverySuspended,0)=0 THEN 1 ELSE 0 END) AS DraftCount,
    SUM(CASE WHEN ISNULL(ii.InvoiceStatus,0)=2 THEN 1 ELSE 0 END) AS DeletedCount
FROM dbo.InvoiceInfo ii
WHERE
(
    ISNULL(ii.ShiftID,0)=@ShiftID
    OR
    (
        ISNULL(ii.ShiftID,0)=0
        AND LTRIM(RTRIM(ISNULL(ii.DeviceName,N'')))=@TerminalName
        AND ISNULL(ii.CreatedAt, CAST(ii.InvoiceDate AS DATETIME)) >= @OpenedAt
    )
)"
                Using cmdCount As New SqlCommand(sql, cn)
                    cmdCount.Parameters.AddWithValue("@ShiftID", shiftId)
                    cmdCount.Parameters.AddWithValue("@TerminalName", shiftTerminalName)
                    ' DateTime.MinValue cannot be sent as a SQL DATETIME, so the unset value is
                    ' replaced by a fixed early date that lets every untagged invoice from the
                    ' terminal pass the time filter.
                    cmdCount.Parameters.AddWithValue("@OpenedAt", If(shiftOpenedAt = DateTime.MinValue, New DateTime(1900, 1, 1), shiftOpenedAt))

                    Using rd = cmdCount.ExecuteReader()
                        If rd.Read() Then
                            result.SuspendedCount = If(rd.IsDBNull(0), 0, Convert.ToInt32(rd.GetValue(0)))
                            result.DraftCount = If(rd.IsDBNull(1), 0, Convert.ToInt32(rd.GetValue(1)))
                            result.DeletedCount = If(rd.IsDBNull(2), 0, Convert.ToInt32(rd.GetValue(2)))
                        End If
                    End Using
                End Using
            End Using
        Catch
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Applies the three configured modes to the pending counts, and Block takes precedence. If any
    ''' category with a positive count is set to Block, the close is refused with a message that
    ''' asks no question. Otherwise, a positive category set to Warn, without
    ''' IgnorePendingInvoiceWarnings, sets RequiresPendingInvoiceConfirmation and returns the
    ''' message with the question. Example: 2 suspended under Block plus 1 draft under Warn refuses
    ''' outright, and the message still lists both categories.
    ''' </summary>
    Private Function ValidateShiftClosePendingInvoices(connectionString As String,
                                                       request As PosShiftCloseRequest,
                                                       ByRef result As PosShiftCloseResult) As Boolean
        Dim suspendedMode As ShiftClosePendingInvoiceMode = AppRuntimeSettings.GetShiftCloseSuspendedInvoiceMode()
        Dim draftMode As ShiftClosePendingInvoiceMode = AppRuntimeSettings.GetShiftCloseDraftInvoiceMode()
        Dim deletedMode As ShiftClosePendingInvoiceMode = AppRuntimeSettings.GetShiftCloseDeletedInvoiceMode()
        Dim counts = GetShiftClosePendingInvoiceCounts(connectionString, request.ShiftID)
        If counts Is Nothing Then Return True

        Dim hasBlockIssues As Boolean =
            (counts.SuspendedCount > 0 AndAlso suspendedMode = ShiftClosePendingInvoiceMode.Block) OrElse
            (counts.DraftCount > 0 AndAlso draftMode = ShiftClosePendingInvoiceMode.Block) OrElse
            (counts.DeletedCount > 0 AndAlso deletedMode = ShiftClosePendingInvoiceMode.Block)

        If hasBlockIssues Then
            result.Message = BuildShiftClosePendingInvoiceMessage(counts, suspendedMode, draftMode, deletedMode)
            Return False
        End If

        Dim hasWarnIssues As Boolean =
            (counts.SuspendedCount > 0 AndAlso suspendedMode = ShiftClosePendingInvoiceMode.Warn) OrElse
            (counts.DraftCount > 0 AndAlso draftMode = ShiftClosePendingInvoiceMode.Warn) OrElse
            (counts.DeletedCount > 0 AndAlso deletedMode = ShiftClosePendingInvoiceMode.Warn)

        If hasWarnIssues AndAlso Not request.IgnorePendingInvoiceWarnings Then
            result.RequiresPendingInvoiceConfirmation = True
            result.Message = BuildShiftClosePendingInvoiceMessage(counts, suspendedMode, draftMode, deletedMode, True)
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Looks up the Registration name for a user id, matching on trimmed ids. The trimmed id itself
    ''' is returned when the id or connection string is blank, when no row or only an empty name is
    ''' found, or when the query fails. The result is capped at 100 characters to fit the user-name
    ''' columns.
    ''' </summary>
    Public Function GetUserDisplayName(connectionString As String, userId As String) As String
        Dim safeUserId As String = If(userId, "").Trim()
        Dim displayName As String = safeUserId

        If safeUserId = "" OrElse String.IsNullOrWhiteSpace(connectionString) Then
            Return LimitText(displayName, 100)
        End If

        Try
            Using cn As New SqlConnection(connectionString)
                cn.Open()
                Using cmd As New SqlCommand("SELECT TOP 1 LTRIM(RTRIM(Name)) FROM Registration WHERE LTRIM(RTRIM(UserID))=@UserID", cn)
                    cmd.Parameters.AddWithValue("@UserID", safeUserId)
                    Dim nameValue = cmd.ExecuteScalar()
                    If nameValue IsNot Nothing AndAlso nameValue IsNot DBNull.Value Then
                        Dim nameText As String = nameValue.ToString().Trim()
                        If nameText <> "" Then displayName = nameText
                    End If
                End Using
            End Using
        Catch
        End Try

        Return LimitText(displayName, 100)
    End Function

    ''' <summary>
    ''' Returns an Object so the value can go straight into a SqlParameter. It returns the user's
    ''' Registration.ID when a row matches, otherwise the id parsed as an integer, otherwise
    ''' DBNull.Value. Example: user id "17" with no matching row returns 17, and "admin" returns
    ''' DBNull.Value. Query errors are swallowed and fall through to the parse.
    ''' </summary>
    Public Function GetUserEmployeeId(connectionString As String, userId As String) As Object
        Dim safeUserId As String = If(userId, "").Trim()
        If safeUserId = "" OrElse String.IsNullOrWhiteSpace(connectionString) Then Return DBNull.Value

        Try
            Using cn As New SqlConnection(connectionString)
                cn.Open()
                Using cmd As New SqlCommand("IF COL_LENGTH('Registration', 'ID') IS NOT NULL BEGIN SELECT TOP 1 ID FROM Registration WHERE LTRIM(RTRIM(UserID))=@UserID END", cn)
                    cmd.Parameters.AddWithValue("@UserID", safeUserId)
                    Dim value = cmd.ExecuteScalar()
                    If value IsNot Nothing AndAlso value IsNot DBNull.Value Then
                        Return CInt(value)
                    End If
                End Using
            End Using
        Catch
        End Try

        Dim directId As Integer
        If Integer.TryParse(safeUserId, directId) Then Return directId
        Return DBNull.Value
    End Function

    ''' <summary>
    ''' Finds the newest open shift (Status 0) without creating one. With a positive cashPointId it
    ''' matches a shift on that cash point from any terminal; with 0 or less it matches only shifts
    ''' whose TerminalName is this machine. Returns Nothing for a blank connection string, a schema
    ''' that could not be prepared, no match, or any query error.
    ''' </summary>
    Public Function GetCurrentOpenShiftId(connectionString As String, Optional cashPointId As Integer = 0) As Integer?
        If String.IsNullOrWhiteSpace(connectionString) Then Return Nothing
        If Not EnsurePosShiftSchema(connectionString) Then Return Nothing

        Dim terminalName As String = GetCurrentTerminalName()

        Try
            Using cn As New SqlConnection(connectionString)
                cn.Open()

                ' The ORDER BY puts this machine's shift first and then the highest ShiftID. Two
                ' open shifts on one cash point therefore resolve to the local one.
                Using cmd As New SqlCommand("
SELECT TOP 1 ShiftID
FROM dbo.PosShift
WHERE Status=0
  AND (
        (@CashPointID > 0 AND ISNULL(CashPointID,0)=@CashPointID)
        OR (@CashPointID <= 0 AND TerminalName=@TerminalName)
      )
ORDER BY CASE WHEN TerminalName=@TerminalName THEN 0 ELSE 1 END, ShiftID DESC", cn)
                    cmd.Parameters.AddWithValue("@TerminalName", terminalName)
                    cmd.Parameters.AddWithValue("@CashPointID", cashPointId)
                    Dim result = cmd.ExecuteScalar()
                    If result Is Nothing OrElse result Is DBNull.Value Then Return Nothing
                    Return CInt(result)
                End Using
            End Using
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Like GetCurrentOpenShiftId in cash-point mode, but it returns the row's id, cash point and
    ''' terminal. A non-positive cashPointId returns Nothing. The ISNULL defaults keep GetString
    ''' from meeting DBNull, and errors become Nothing.
    ''' </summary>
    Public Function GetOpenShiftInfoForCashPoint(connectionString As String, cashPointId As Integer) As OpenPosShiftInfo
        If String.IsNullOrWhiteSpace(connectionString) OrElse cashPointId <= 0 Then Return Nothing
        If Not EnsurePosShiftSchema(connectionString) Then Return Nothing

        Dim terminalName As String = GetCurrentTerminalName()

        Try
            Using cn As New SqlConnection(connectionString)
                cn.Open()

                Using cmd As New SqlCommand("
SELECT TOP 1 ShiftID,
       ISNULL(CashPointID,0) AS CashPointID,
       ISNULL(CashPointName,'') AS CashPointName,
       ISNULL(TerminalName,'') AS TerminalName
FROM dbo.PosShift
WHERE Status=0
  AND ISNULL(CashPointID,0)=@CashPointID
ORDER BY CASE WHEN TerminalName=@TerminalName THEN 0 ELSE 1 END, ShiftID DESC", cn)
                    cmd.Parameters.AddWithValue("@CashPointID", cashPointId)
                    cmd.Parameters.AddWithValue("@TerminalName", terminalName)

                    Using rd = cmd.ExecuteReader()
                        If rd.Read() Then
                            Return New OpenPosShiftInfo() With {
                                .ShiftID = CInt(rd.GetValue(0)),
                                .CashPointID = Convert.ToInt32(rd.GetValue(1)),
                                .CashPointName = If(rd.IsDBNull(2), "", rd.GetString(2).Trim()),
                                .TerminalName = If(rd.IsDBNull(3), "", rd.GetString(3).Trim())
                            }
                        End If
                    End Using
                End Using
            End Using
        Catch
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Returns an open shift only when exactly one shift in the whole table is open, whatever its
    ''' terminal or cash point. TOP 2 is enough to tell one from many. A second row makes the answer
    ''' ambiguous and returns Nothing, as do no rows and any error.
    ''' </summary>
    Public Function GetSingleOpenShiftInfo(connectionString As String) As OpenPosShiftInfo
        If String.IsNullOrWhiteSpace(connectionString) Then Return Nothing
        If Not EnsurePosShiftSchema(connectionString) Then Return Nothing

        Try
            Using cn As New SqlConnection(connectionString)
                cn.Open()

                Using cmd As New SqlCommand("
SELECT TOP 2 ShiftID,
       ISNULL(CashPointID,0) AS CashPointID,
       ISNULL(CashPointName,'') AS CashPointName,
       ISNULL(TerminalName,'') AS TerminalName
FROM dbo.PosShift
WHERE Status=0
ORDER BY ShiftID DESC", cn)
                    Dim openShifts As New List(Of OpenPosShiftInfo)()
                    Using rd = cmd.ExecuteReader()
                        While rd.Read()
                            ' A stored CashPointID of 0 (the ISNULL default for null) becomes
                            ' Nothing here, so callers can test HasValue alone.
                            openShifts.Add(New OpenPosShiftInfo() With {
                                .ShiftID = CInt(rd.GetValue(0)),
                                .CashPointID = If(Convert.ToInt32(rd.GetValue(1)) <= 0, CType(Nothing, Integer?), Convert.ToInt32(rd.GetValue(1))),
                                .CashPointName = If(rd.IsDBNull(2), "", rd.GetString(2).Trim()),
                                .TerminalName = If(rd.IsDBNull(3), "", rd.GetString(3).Trim())
                            })
                        End While
                    End Using

                    ' Only return a value when there is exactly one genuinely open shift.
                    If openShifts.Count = 1 Then Return openShifts(0)
                End Using
            End Using
        Catch
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the open shift for this cash point or terminal, creating one when none exists.
    ''' Lookup and insert share a serializable transaction, and the SELECT takes UPDLOCK and
    ''' HOLDLOCK. A second caller running the same check waits until the first commits, then sees
    ''' its new row instead of inserting a duplicate. Exceptions are not caught: a failed connection
    ''' or insert reaches the caller.
    ''' </summary>
    Public Function GetOrCreateOpenShiftId(connectionString As String,
                                            currentUserId As String,
                                            storeId As Object,
                                            storeName As String,
                                            Optional cashPointId As Object = Nothing,
                                            Optional cashPointName As String = "") As Integer
        ' cashPointId arrives as an Object that may be DBNull or text. Anything that does not
        ' parse leaves safeCashPointId at 0, which switches the lookup to matching by terminal
        ' name.
        Dim safeCashPointId As Integer = 0
        If cashPointId IsNot Nothing AndAlso cashPointId IsNot DBNull.Value Then
            Integer.TryParse(cashPointId.ToString(), safeCashPointId)
        End If

        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using tx = cn.BeginTransaction(IsolationLevel.Serializable)
                Dim terminalName = GetCurrentTerminalName()
                Dim existingShiftId As Integer? = Nothing

                Using cmd As New SqlCommand("
SELECT TOP 1 ShiftID
FROM dbo.PosShift WITH (UPDLOCK, HOLDLOCK)
WHERE Status=0
  AND (
        (@CashPointID > 0 AND ISNULL(CashPointID,0)=@CashPointID)
        OR (@CashPointID <= 0 AND TerminalName=@TerminalName)
      )
ORDER BY ShiftID DESC", cn, tx)
                    cmd.Parameters.AddWithValue("@TerminalName", terminalName)
                    cmd.Parameters.AddWithValue("@CashPointID", safeCashPointId)
                    Dim existing = cmd.ExecuteScalar()
                    If existing IsNot Nothing AndAlso existing IsNot DBNull.Value Then
                        existingShiftId = CInt(existing)
                    End If
                End Using

                ' Committing on the read-only path ends the transaction and releases the range
                ' locks taken by the SELECT.
                If existingShiftId.HasValue Then
                    tx.Commit()
                    Return existingShiftId.Value
                End If

                ' A new shift starts with OpeningBalance 0 and Status 0. SCOPE_IDENTITY in the
                ' same batch returns this insert's ShiftID.
                Dim newShiftId As Integer
                Using cmdInsert As New SqlCommand("
INSERT INTO dbo.PosShift
(
    TerminalName,
    StoreID,
    StoreName,
    OpenedByUserID,
    OpenedByUserName,
    CashPointID,
    CashPointName,
    OpenedAt,
    OpeningBalance,
    Status
)
VALUES
(
    @TerminalName,
    @StoreID,
    @StoreName,
    @OpenedByUserID,
    @OpenedByUserName,
    @CashPointID,
    @CashPointName,
    GETDATE(),
    0,
    0
);
SELECT CAST(SCOPE_IDENTITY() AS INT);", cn, tx)
                    cmdInsert.Parameters.AddWithValue("@TerminalName", terminalName)
                    cmdInsert.Parameters.AddWithValue("@StoreID", If(storeId IsNot Nothing AndAlso storeId IsNot DBNull.Value, storeId, DBNull.Value))
                    cmdInsert.Parameters.AddWithValue("@StoreName", LimitText(If(storeName, "").Trim(), 100))
                    cmdInsert.Parameters.AddWithValue("@OpenedByUserID", LimitText(If(currentUserId, "").Trim(), 50))
                    ' GetUserDisplayName opens its own connection, so the name lookup runs outside
                    ' this transaction and its locks.
                    cmdInsert.Parameters.AddWithValue("@OpenedByUserName", GetUserDisplayName(connectionString, currentUserId))
                    cmdInsert.Parameters.AddWithValue("@CashPointID", If(cashPointId IsNot Nothing AndAlso cashPointId IsNot DBNull.Value, cashPointId, DBNull.Value))
                    cmdInsert.Parameters.AddWithValue("@CashPointName", LimitText(If(cashPointName, "").Trim(), 150))
                    newShiftId = CInt(cmdInsert.ExecuteScalar())
                End Using

                tx.Commit()
                Return newShiftId
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Builds the full shift summary. Header fields come from the PosShift row, while drawer feed,
    ''' actual cash and transfer are taken from the arguments and rounded to 2 places. All movement
    ''' totals are fetched in one round trip, then ExpectedCash, TotalShiftAmount, RemainingAmount
    ''' and DifferenceAmount are derived. A blank connection string or a non-positive id returns
    ''' only the rounded inputs. Other database errors propagate, except during currency line
    ''' loading.
    ''' </summary>
    Public Function GetPosShiftSummary(connectionString As String,
                                       shiftId As Integer,
                                       drawerFeedAmount As Decimal,
                                       actualCashAmount As Decimal,
                                       transferAmount As Decimal) As PosShiftSummary
        Dim summary As New PosShiftSummary() With {
            .ShiftID = shiftId,
            .DrawerFeedAmount = Math.Round(drawerFeedAmount, 2),
            .ActualCash = Math.Round(actualCashAmount, 2),
            .TransferAmount = Math.Round(transferAmount, 2)
        }

        If String.IsNullOrWhiteSpace(connectionString) OrElse shiftId <= 0 Then Return summary

        ' The finance helpers' schema setup runs before the combined query, which reads
        ' FinanceMovement and the FinanceAccountType and FinanceAccountID columns of the return
        ' tables.
        FinanceMovementHelper.EnsureReturnSettlementSchema(connectionString)
        FinanceMovementHelper.EnsureFinanceMovementSchema(connectionString)

        Dim totalShiftAmount As Decimal

        Using cn As New SqlConnection(connectionString)
            cn.Open()

            ' Text columns are wrapped in ISNULL so GetString never meets DBNull. CashPointID and
            ' DestinationAccountID come back as 0 when null, so the nullable properties receive 0
            ' instead of staying empty.
            Using cmdInfo As New SqlCommand("SELECT TOP 1 TerminalName, StoreID, ISNULL(StoreName,''), ISNULL(OpenedByUserID,''), ISNULL(OpenedByUserName,''), ISNULL(ClosedByUserID,''), ISNULL(ClosedByUserName,''), ISNULL(RecipientUserID,''), ISNULL(RecipientUserName,''), ISNULL(CashPointID,0), ISNULL(CashPointName,''), OpenedAt, ClosedAt, ISNULL(OpeningBalance,0), ISNULL(DestinationAccountID,0), ISNULL(DestinationAccountName,''), ISNULL(TotalShiftAmount,0), ISNULL(Notes,'') FROM dbo.PosShift WHERE ShiftID=@ShiftID", cn)
                cmdInfo.Parameters.AddWithValue("@ShiftID", shiftId)
                Using rd = cmdInfo.ExecuteReader()
                    If rd.Read() Then
                        summary.TerminalName = If(rd.IsDBNull(0), "", rd.GetString(0).Trim())
                        If Not rd.IsDBNull(1) Then summary.StoreID = rd.GetInt32(1)
                        summary.StoreName = If(rd.IsDBNull(2), "", rd.GetString(2).Trim())
                        summary.OpenedByUserID = If(rd.IsDBNull(3), "", rd.GetString(3).Trim())
                        summary.OpenedByUserName = If(rd.IsDBNull(4), "", rd.GetString(4).Trim())
                        summary.ClosedByUserID = If(rd.IsDBNull(5), "", rd.GetString(5).Trim())
                        summary.ClosedByUserName = If(rd.IsDBNull(6), "", rd.GetString(6).Trim())
                        summary.RecipientUserID = If(rd.IsDBNull(7), "", rd.GetString(7).Trim())
                        summary.RecipientUserName = If(rd.IsDBNull(8), "", rd.GetString(8).Trim())
                        ' A stored null cash point therefore gives CashPointID 0 with HasValue
                        ' True. hasCashPoint below checks Value > 0 as well as HasValue, which is
                        ' what excludes this case.
                        If Not rd.IsDBNull(9) Then summary.CashPointID = Convert.ToInt32(rd.GetValue(9))
                        summary.CashPointName = If(rd.IsDBNull(10), "", rd.GetString(10).Trim())
                        If Not rd.IsDBNull(11) Then summary.OpenedAt = rd.GetDateTime(11)
                        If Not rd.IsDBNull(12) Then summary.ClosedAt = rd.GetDateTime(12)
                        summary.OpeningBalance = Math.Round(Convert.ToDecimal(rd.GetValue(13)), 2)
                        If Not rd.IsDBNull(14) Then summary.DestinationAccountID = Convert.ToInt32(rd.GetValue(14))
                        summary.DestinationAccountName = If(rd.IsDBNull(15), "", rd.GetString(15).Trim())
                        summary.TotalShiftAmount = Math.Round(Convert.ToDecimal(rd.GetValue(16)), 2)
                        summary.Notes = If(rd.IsDBNull(17), "", rd.GetString(17).Trim())
                    End If
                End Using
            End Using

            ' Collects one scalar sub-query per figure and records each one's position for reading
            ' by index later. With a cash point there are 23 entries: methods 1-7 at 0-6, drawer
            ' sales returns 7, card returns from drawer 8 and from account 9, return categories
            ' 3-7 at 10-14, cash purchases 15, purchase returns 16, customer receipts 17, supplier
            ' payments 18, expense vouchers 19, discount notices 20, direct cash in 21 and out 22.
            ' Without a cash point the list stops at 20.
            Dim invoiceMethodSqlList As New List(Of String)()
            ' Sized 0..7 so payment method codes 1-7 index it directly; slot 0 is never assigned.
            Dim invoiceMethodIndexes(7) As Integer
            For invoiceMethodCode As Integer = 1 To 7
                invoiceMethodIndexes(invoiceMethodCode) = invoiceMethodSqlList.Count
                ' The method code is written into the SQL text itself because all sub-queries
                ' share one parameter collection, and each one needs a different
                ' @PaymentMethodCode.
                invoiceMethodSqlList.Add(ShiftInvoiceMethodTotalSql(cn, invoiceMethodCode).Replace("@PaymentMethodCode", invoiceMethodCode.ToString()))
            Next
            Dim salesReturnCashIndex As Integer = invoiceMethodSqlList.Count
            invoiceMethodSqlList.Add(ShiftSalesReturnCashSql())
            Dim visaReturnDrawerIndex As Integer = invoiceMethodSqlList.Count
            invoiceMethodSqlList.Add(ShiftVisaReturnSql(True))
            Dim visaReturnSafeIndex As Integer = invoiceMethodSqlList.Count
            invoiceMethodSqlList.Add(ShiftVisaReturnSql(False))
            ' Indexes 3 to 7 follow the OtherReturnPredicate categories. Category 2 is already
            ' covered by ShiftVisaReturnSql(False) above.
            Dim otherReturnIndexes(7) As Integer
            For otherReturnCategory As Integer = 3 To 7
                otherReturnIndexes(otherReturnCategory) = invoiceMethodSqlList.Count
                invoiceMethodSqlList.Add(ShiftOtherReturnSql(otherReturnCategory))
            Next
            Dim cashPurchasesIndex As Integer = invoiceMethodSqlList.Count
            ' Cash purchases count only Stock rows of the cash purchase type that are neither
            ' deleted nor suspended. When the drawer filter applies, it also drops purchases paid
            ' from a different finance account.
            invoiceMethodSqlList.Add(NormalizeArabicText("SELECT ISNULL(SUM(ISNULL(TotalPayment,0)),0)
                 FROM dbo.Stock
                 WHERE ISNULL(ShiftID,0)=@ShiftID
                   AND ISNULL(IsDeleted,0)=0
                   AND ISNULL(IsSuspended,0)=0
                   AND LTRIM(RTRIM(ISNULL(PurchaseType,''))) = N'كاش'" & CashPurchasePaidFromDrawerFilter(cn, summary.CashPointID.GetValueOrDefault(), "")))
            Dim purchaseReturnsIndex As Integer = invoiceMethodSqlList.Count
            invoiceMethodSqlList.Add(ShiftPurchaseReturnCashSql())
            Dim customerReceiptsIndex As Integer = invoiceMethodSqlList.Count
            ' Customer receipts and supplier payments count only rows whose payment mode is one of
            ' the cash spellings. Expense vouchers and discount notices below take every row
            ' tagged with the shift.
            invoiceMethodSqlList.Add(NormalizeArabicText("SELECT ISNULL(SUM(ISNULL(Amount,0)),0)
                 FROM dbo.Payment_2
                 WHERE ISNULL(ShiftID,0)=@ShiftID
                   AND LTRIM(RTRIM(ISNULL(PaymentMode,''))) IN (N'نقدا', N'نقدي', N'نقدى')"))
            Dim supplierPaymentsIndex As Integer = invoiceMethodSqlList.Count
            invoiceMethodSqlList.Add(NormalizeArabicText("SELECT ISNULL(SUM(ISNULL(Amount,0)),0)
                 FROM dbo.Payment
                 WHERE ISNULL(ShiftID,0)=@ShiftID
                   AND LTRIM(RTRIM(ISNULL(PaymentMode,''))) IN (N'نقدا', N'نقدي', N'نقدى')"))
            Dim expenseVouchersIndex As Integer = invoiceMethodSqlList.Count
            invoiceMethodSqlList.Add(NormalizeArabicText("SELECT ISNULL(SUM(ISNULL(GrandTotal,0)),0)
                 FROM dbo.Voucher
                 WHERE ISNULL(ShiftID,0)=@ShiftID"))
            Dim discountNoticesIndex As Integer = invoiceMethodSqlList.Count
            invoiceMethodSqlList.Add(NormalizeArabicText("SELECT ISNULL(SUM(ISNULL(Amount,0)),0)
                 FROM dbo.Payment_3
                 WHERE ISNULL(ShiftID,0)=@ShiftID"))
            ' Direct movements are keyed to a cash point, so their sub-queries are added only when
            ' CashPointID is positive. Otherwise their totals stay 0 and the indexes stay -1.
            Dim hasCashPoint As Boolean = summary.CashPointID.HasValue AndAlso summary.CashPointID.Value > 0
            Dim directCashInIndex As Integer = -1
            Dim directCashOutIndex As Integer = -1
            If hasCashPoint Then
                directCashInIndex = invoiceMethodSqlList.Count
                invoiceMethodSqlList.Add(ShiftDirectMovementSql(cn, True))
                directCashOutIndex = invoiceMethodSqlList.Count
                invoiceMethodSqlList.Add(ShiftDirectMovementSql(cn, False))
            End If

            ' Each sub-query becomes a column v0, v1 and so on of a single-row SELECT. The
            ' positions recorded above are the column ordinals read back below.
            Dim invoiceMethodTotals(invoiceMethodSqlList.Count - 1) As Decimal
            Dim invoiceMethodSelectList As New List(Of String)(invoiceMethodSqlList.Count)
            For i As Integer = 0 To invoiceMethodSqlList.Count - 1
                invoiceMethodSelectList.Add("(" & invoiceMethodSqlList(i) & ") AS v" & i.ToString())
            Next
            Using cmdInvoiceMethodTotals As New SqlCommand("SELECT " & String.Join("," & Environment.NewLine, invoiceMethodSelectList), cn)
                cmdInvoiceMethodTotals.Parameters.AddWithValue("@ShiftID", shiftId)
                ' Some of the sub-select SQL blocks use @PosPointType / @CashPointID,
                ' so the combined statement must receive them as well.
                cmdInvoiceMethodTotals.Parameters.AddWithValue("@PosPointType", 1)
                ' @PosPointType is compared with FinanceAccountType in the drawer predicates. A
                ' @CashPointID of 0 or less lets those predicates accept any account of that type.
                cmdInvoiceMethodTotals.Parameters.AddWithValue("@CashPointID", If(summary.CashPointID.HasValue, summary.CashPointID.Value, 0))
                Using rd = cmdInvoiceMethodTotals.ExecuteReader()
                    If rd.Read() Then
                        For i As Integer = 0 To invoiceMethodSqlList.Count - 1
                            ' A NULL column becomes 0; any other value is rounded to 2 decimals.
                            invoiceMethodTotals(i) = If(rd.IsDBNull(i), 0D, Math.Round(Convert.ToDecimal(rd.GetValue(i)), 2))
                        Next
                    End If
                End Using
            End Using


            summary.CashSales = invoiceMethodTotals(invoiceMethodIndexes(1))
            summary.HomeDeliveryCashSales = invoiceMethodTotals(invoiceMethodIndexes(2))
            summary.CardSales = invoiceMethodTotals(invoiceMethodIndexes(3))
            summary.CreditSales = invoiceMethodTotals(invoiceMethodIndexes(4))
            summary.ContractSales = invoiceMethodTotals(invoiceMethodIndexes(5))
            summary.InstaPaySales = invoiceMethodTotals(invoiceMethodIndexes(6))
            summary.WalletSales = invoiceMethodTotals(invoiceMethodIndexes(7))

            summary.SalesReturns = invoiceMethodTotals(salesReturnCashIndex)
            summary.VisaCashReturns = invoiceMethodTotals(visaReturnDrawerIndex)
            summary.VisaBankReturns = invoiceMethodTotals(visaReturnSafeIndex)
            summary.InstaPayReturns = invoiceMethodTotals(otherReturnIndexes(3))
            summary.WalletReturns = invoiceMethodTotals(otherReturnIndexes(4))
            summary.CreditReturns = invoiceMethodTotals(otherReturnIndexes(5))
            summary.ContractReturns = invoiceMethodTotals(otherReturnIndexes(6))
            summary.SafeReturns = invoiceMethodTotals(otherReturnIndexes(7))

            summary.CashPurchases = invoiceMethodTotals(cashPurchasesIndex)
            summary.PurchaseReturns = invoiceMethodTotals(purchaseReturnsIndex)
            summary.CustomerReceipts = invoiceMethodTotals(customerReceiptsIndex)
            summary.SupplierPayments = invoiceMethodTotals(supplierPaymentsIndex)
            summary.ExpenseVouchers = invoiceMethodTotals(expenseVouchersIndex)
            summary.DiscountNotices = invoiceMethodTotals(discountNoticesIndex)

            If hasCashPoint Then
                summary.DirectCashIn = invoiceMethodTotals(directCashInIndex)
                summary.DirectCashOut = invoiceMethodTotals(directCashOutIndex)
            End If
            ' Change paid in local currency on foreign-currency sales, subtracted from expected
            ' cash below. Currency lines are optional, so if loading them fails the empty list set
            ' by the constructor remains.
            summary.ForeignSaleEgpChange = CurrencySaleHelper.GetShiftForeignChangeEgp(cn, shiftId)
            Try
                summary.CurrencyLines = CurrencyShiftHelper.LoadShiftCurrencyLines(cn, shiftId)
            Catch
            End Try
        End Using

        ' Expected drawer cash = opening + cash sales + home-delivery cash + purchase returns +
        ' customer receipts + direct in - sales returns - cash purchases - supplier payments -
        ' expense vouchers - direct out - foreign-sale change. Example: 100 + 500 + 50 + 0 + 20 +
        ' 0 - 30 - 40 - 10 - 15 - 0 - 5 = 570. Discount notices appear among expenses in the
        ' breakdown but are not part of this sum.
        summary.ExpectedCash = Math.Round(summary.OpeningBalance + summary.CashSales + summary.HomeDeliveryCashSales + summary.PurchaseReturns + summary.CustomerReceipts - summary.SalesReturns - summary.CashPurchases - summary.SupplierPayments - summary.ExpenseVouchers + summary.DirectCashIn - summary.DirectCashOut - summary.ForeignSaleEgpChange, 2)
        ' For an open shift the computed total always replaces the stored value. For a closed
        ' shift the stored TotalShiftAmount is kept unless it is zero while the recomputed value
        ' is not; in that case the stored zero is filled in.
        totalShiftAmount = CalculateTotalShiftAmount(summary)
        If summary.ClosedAt.HasValue AndAlso summary.TotalShiftAmount = 0D AndAlso totalShiftAmount <> 0D Then
            summary.TotalShiftAmount = totalShiftAmount
        ElseIf Not summary.ClosedAt.HasValue Then
            summary.TotalShiftAmount = totalShiftAmount
        End If
        ' Remaining is the cash left in the drawer after the transfer, and difference is the
        ' counting shortage or surplus. With actual 560, transfer 300 and expected 570, remaining
        ' is 260 and difference is -10.
        summary.RemainingAmount = Math.Round(summary.ActualCash - summary.TransferAmount, 2)
        summary.DifferenceAmount = Math.Round(summary.ActualCash - summary.ExpectedCash, 2)
        Return summary
    End Function

    ''' <summary>
    ''' Turns a summary into rows of label and formatted amount, in a fixed order. First come drawer
    ''' inflows with their total, then outflows with their total, then expected drawer cash. Each
    ''' non-cash method follows with its returns and net, and finally the shift total and any
    ''' foreign-currency drawer lines. The labels are the keys used by the drill-down and highlight
    ''' functions below, so a label changed here must change there too.
    ''' </summary>
    Public Function GetPosShiftBreakdownRows(summary As PosShiftSummary) As DataTable
        Dim table As New DataTable()
        table.Columns.Add("Movement", GetType(String))
        table.Columns.Add("Amount", GetType(String))

        ' These totals are for display only. totalExpenses includes DiscountNotices and
        ' ForeignSaleEgpChange alongside the cash outflows, and the shift total is taken from the
        ' summary as stored.
        Dim totalRevenues As Decimal = Math.Round(summary.CashSales + summary.HomeDeliveryCashSales + summary.PurchaseReturns + summary.CustomerReceipts + summary.DirectCashIn, 2)
        Dim totalExpenses As Decimal = Math.Round(summary.SalesReturns + summary.CashPurchases + summary.SupplierPayments + summary.ExpenseVouchers + summary.DiscountNotices + summary.DirectCashOut + summary.ForeignSaleEgpChange, 2)
        Dim totalShiftAmount As Decimal = Math.Round(summary.TotalShiftAmount, 2)

        AddBreakdownValueRow(table, "رصيد أول المدة", summary.OpeningBalance)
        AddBreakdownValueRow(table, "فواتير بيع نقدي", summary.CashSales)
        AddBreakdownValueRow(table, "فواتير توصيل منزلي محصلة", summary.HomeDeliveryCashSales)
        AddBreakdownValueRow(table, "مرتجع شراء", summary.PurchaseReturns)
        AddBreakdownValueRow(table, "سند قبض نقدي", summary.CustomerReceipts)
        AddBreakdownValueRow(table, "حركات إيداع مباشرة نقدية", summary.DirectCashIn)
        AddBreakdownValueRow(table, "إجمالي الإيرادات", totalRevenues)
        AddBreakdownSeparatorRow(table)
        ' SalesReturns already includes card-mode returns paid from the drawer. This row shows the
        ' non-card part and the next row the card part, so the two add back to SalesReturns.
        ' Example: SalesReturns 80 with VisaCashReturns 30 shows 50 and 30.
        AddBreakdownValueRow(table, "مرتجع بيع", summary.SalesReturns - summary.VisaCashReturns)
        AddBreakdownValueRow(table, "مرتجع فاتورة فيزا مصروف نقدًا من الدرج", summary.VisaCashReturns)
        AddBreakdownValueRow(table, "فواتير شراء نقدي", summary.CashPurchases)
        AddBreakdownValueRow(table, "سند دفع نقدي", summary.SupplierPayments)
        AddBreakdownValueRow(table, "سند صرف", summary.ExpenseVouchers)
        AddBreakdownValueRow(table, "إشعار خصم", summary.DiscountNotices)
        AddBreakdownValueRow(table, "صرف مباشر من نقطة البيع", summary.DirectCashOut)
        ' The foreign-change row is added only when the amount is nonzero.
        If summary.ForeignSaleEgpChange <> 0D Then
            AddBreakdownValueRow(table, "باقي بالجنيه لفواتير العملة الأجنبية", summary.ForeignSaleEgpChange)
        End If
        AddBreakdownValueRow(table, "إجمالي المصروفات", totalExpenses)
        AddBreakdownSeparatorRow(table)
        AddBreakdownValueRow(table, "إجمالي نقدية الدرج", summary.ExpectedCash)
        AddBreakdownSeparatorRow(table)
        AddBreakdownValueRow(table, "انستاباي", summary.InstaPaySales)
        AddBreakdownValueRow(table, "مرتجع انستاباي", summary.InstaPayReturns)
        AddBreakdownValueRow(table, "صافي انستاباي", summary.InstaPaySales - summary.InstaPayReturns)
        AddBreakdownValueRow(table, "فيزا", summary.CardSales)
        AddBreakdownValueRow(table, "مرتجع مصروف من حساب الفيزا", summary.VisaBankReturns)
        AddBreakdownValueRow(table, "صافي الفيزا", summary.CardSales - summary.VisaBankReturns)
        AddBreakdownValueRow(table, "فواتير بيع محفظة", summary.WalletSales)
        AddBreakdownValueRow(table, "مرتجع محفظة", summary.WalletReturns)
        AddBreakdownValueRow(table, "صافي المحفظة", summary.WalletSales - summary.WalletReturns)
        AddBreakdownValueRow(table, "أجل", summary.CreditSales)
        AddBreakdownValueRow(table, "مرتجع آجل", summary.CreditReturns)
        AddBreakdownValueRow(table, "صافي الآجل", summary.CreditSales - summary.CreditReturns)
        AddBreakdownValueRow(table, "تعاقد", summary.ContractSales)
        AddBreakdownValueRow(table, "مرتجع تعاقد", summary.ContractReturns)
        AddBreakdownValueRow(table, "مرتجع مصروف من الخزنة", summary.SafeReturns)
        AddBreakdownValueRow(table, "إجمالي الشيفت", totalShiftAmount)

        If summary.CurrencyLines IsNot Nothing AndAlso summary.CurrencyLines.Count > 0 Then
            AddBreakdownSeparatorRow(table)
            For Each ln As CurrencyShiftHelper.ShiftCurrencyLine In summary.CurrencyLines
                ' The amount drops the first CurrencyCode.Length + 2 characters of the formatted
                ' line. FormatShiftCurrencyLine's text must therefore begin with the code and a
                ' two-character separator, or Substring throws.
                table.Rows.Add("درج " & ln.CurrencyCode, CurrencyShiftHelper.FormatShiftCurrencyLine(ln).Substring(ln.CurrencyCode.Length + 2))
            Next
        End If

        Return table
    End Function

    ''' <summary>
    ''' True for rows that map to a detail query in GetPosShiftBreakdownDetailTable. Totals, nets,
    ''' the opening balance and separators are not drillable. The input is normalized and trimmed
    ''' before an exact label match.
    ''' </summary>
    Public Function IsPosShiftBreakdownMovementDrillable(movement As String) As Boolean
        Select Case NormalizeArabicText(If(movement, "")).Trim()
            Case "فواتير بيع نقدي", "فواتير توصيل منزلي محصلة",
                 "مرتجع شراء", "سند قبض نقدي", "حركات إيداع مباشرة نقدية",
                 "مرتجع بيع", "مرتجع فاتورة فيزا مصروف نقدًا من الدرج",
                 "مرتجع مصروف من حساب الفيزا", "مرتجع انستاباي", "مرتجع محفظة",
                 "مرتجع آجل", "مرتجع تعاقد", "مرتجع مصروف من الخزنة", "فواتير شراء نقدي",
                 "سند دفع نقدي", "سند صرف", "إشعار خصم", "صرف مباشر من نقطة البيع",
                 "انستاباي", "فيزا", "فواتير بيع محفظة", "أجل", "تعاقد"
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Separator rows are recognised by a leading dash, which matches the dashed text written by
    ''' AddBreakdownSeparatorRow.
    ''' </summary>
    Public Function IsPosShiftBreakdownMovementSeparator(movement As String) As Boolean
        Return NormalizeArabicText(If(movement, "")).Trim().StartsWith("-")
    End Function

    ''' <summary>
    ''' True for the total and net labels; any other label, including separators, returns False.
    ''' </summary>
    Public Function IsPosShiftBreakdownMovementHighlightedTotal(movement As String) As Boolean
        Select Case NormalizeArabicText(If(movement, "")).Trim()
            Case "إجمالي الإيرادات", "إجمالي المصروفات", "إجمالي النقدية",
                 "إجمالي نقدية الدرج", "صافي الفيزا", "صافي انستاباي", "صافي المحفظة",
                 "صافي الآجل", "إجمالي الشيفت"
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' The detail window title is the row label itself after normalization and trimming.
    ''' </summary>
    Public Function GetPosShiftBreakdownDetailTitleFromMovement(movement As String) As String
        Return NormalizeArabicText(If(movement, "")).Trim()
    End Function

    ''' <summary>
    ''' Dispatches a breakdown label to the detail query for the summary's shift. Invoice labels
    ''' pass payment method codes 1-7. Sales-return labels pass category 0 (drawer, non-card), 1
    ''' (drawer, card), 2 (card account) or 3-7 as in OtherReturnPredicate. Queries that depend on a
    ''' cash point receive the summary's CashPointID. An unknown label, a missing summary, a
    ''' non-positive shift id or a blank connection string yields an empty table.
    ''' </summary>
    Public Function GetPosShiftBreakdownDetailTable(connectionString As String,
                                                    summary As PosShiftSummary,
                                                    movement As String) As DataTable
        Dim title As String = NormalizeArabicText(If(movement, "")).Trim()

        If summary Is Nothing OrElse summary.ShiftID <= 0 OrElse String.IsNullOrWhiteSpace(connectionString) Then
            Return New DataTable()
        End If

        ' Schema preparation runs first so the ShiftID and finance columns that the detail queries
        ' filter on exist.
        EnsurePosShiftSchema(connectionString)
        FinanceMovementHelper.EnsureReturnSettlementSchema(connectionString)
        FinanceMovementHelper.EnsureFinanceMovementSchema(connectionString)

        Select Case title
            Case "فواتير بيع نقدي"
                Return GetShiftInvoiceMethodDetails(connectionString, summary.ShiftID, 1)

            Case "فواتير توصيل منزلي محصلة"
                Return GetShiftInvoiceMethodDetails(connectionString, summary.ShiftID, 2)

            Case "فيزا"
                Return GetShiftInvoiceMethodDetails(connectionString, summary.ShiftID, 3)

            Case "أجل"
                Return GetShiftInvoiceMethodDetails(connectionString, summary.ShiftID, 4)

            Case "تعاقد"
                Return GetShiftInvoiceMethodDetails(connectionString, summary.ShiftID, 5)

            Case "انستاباي"
                Return GetShiftInvoiceMethodDetails(connectionString, summary.ShiftID, 6)

            Case "فواتير بيع محفظة"
                Return GetShiftInvoiceMethodDetails(connectionString, summary.ShiftID, 7)

            Case "مرتجع بيع"
                Return GetShiftSalesReturnDetails(connectionString, summary.ShiftID, summary.CashPointID, 0)

            Case "مرتجع فاتورة فيزا مصروف نقدًا من الدرج"
                Return GetShiftSalesReturnDetails(connectionString, summary.ShiftID, summary.CashPointID, 1)

            Case "مرتجع مصروف من حساب الفيزا"
                Return GetShiftSalesReturnDetails(connectionString, summary.ShiftID, summary.CashPointID, 2)

            Case "مرتجع انستاباي"
                Return GetShiftSalesReturnDetails(connectionString, summary.ShiftID, summary.CashPointID, 3)

            Case "مرتجع محفظة"
                Return GetShiftSalesReturnDetails(connectionString, summary.ShiftID, summary.CashPointID, 4)

            Case "مرتجع آجل"
                Return GetShiftSalesReturnDetails(connectionString, summary.ShiftID, summary.CashPointID, 5)

            Case "مرتجع تعاقد"
                Return GetShiftSalesReturnDetails(connectionString, summary.ShiftID, summary.CashPointID, 6)

            Case "مرتجع مصروف من الخزنة"
                Return GetShiftSalesReturnDetails(connectionString, summary.ShiftID, summary.CashPointID, 7)

            Case "مرتجع شراء"
                Return GetShiftPurchaseReturnDetails(connectionString, summary.ShiftID, summary.CashPointID)

            Case "سند قبض نقدي"
                Return GetShiftCustomerReceiptDetails(connectionString, summary.ShiftID)

            Case "فواتير شراء نقدي"
                Return GetShiftCashPurchaseDetails(connectionString, summary.ShiftID, summary.CashPointID.GetValueOrDefault())

            Case "سند دفع نقدي"
                Return GetShiftSupplierPaymentDetails(connectionString, summary.ShiftID)

            Case "سند صرف"
                Return GetShiftExpenseVoucherDetails(connectionString, summary.ShiftID)

            Case "إشعار خصم"
                Return GetShiftDiscountNoticeDetails(connectionString, summary.ShiftID)

            Case "حركات إيداع مباشرة نقدية"
                Return GetShiftDirectMovementDetails(connectionString, summary.ShiftID,
                                                     If(summary.CashPointID.HasValue, summary.CashPointID.Value, 0), True)

            Case "صرف مباشر من نقطة البيع"
                Return GetShiftDirectMovementDetails(connectionString, summary.ShiftID,
                                                     If(summary.CashPointID.HasValue, summary.CashPointID.Value, 0), False)
        End Select

        Return New DataTable()
    End Function

    ''' <summary>
    ''' Rebuilds a stored shift's summary from its saved drawer feed, actual cash and transfer
    ''' amounts, so remaining and difference are recomputed from those saved inputs. A missing row
    ''' leaves all three at 0. A blank connection string or a non-positive id returns a bare summary
    ''' carrying only ShiftID.
    ''' </summary>
    Public Function GetStoredPosShiftSummary(connectionString As String, shiftId As Integer) As PosShiftSummary
        Dim drawerFeedAmount As Decimal = 0D
        Dim actualCashAmount As Decimal = 0D
        Dim transferAmount As Decimal = 0D

        If String.IsNullOrWhiteSpace(connectionString) OrElse shiftId <= 0 Then Return New PosShiftSummary() With {.ShiftID = shiftId}

        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlCommand("SELECT TOP 1 ISNULL(DrawerFeedAmount,0), ISNULL(ActualCashAmount,0), ISNULL(TransferAmount,0) FROM dbo.PosShift WHERE ShiftID=@ShiftID", cn)
                cmd.Parameters.AddWithValue("@ShiftID", shiftId)
                Using rd = cmd.ExecuteReader()
                    If rd.Read() Then
                        drawerFeedAmount = Math.Round(Convert.ToDecimal(rd.GetValue(0)), 2)
                        actualCashAmount = Math.Round(Convert.ToDecimal(rd.GetValue(1)), 2)
                        transferAmount = Math.Round(Convert.ToDecimal(rd.GetValue(2)), 2)
                    End If
                End Using
            End Using
        End Using

        Return GetPosShiftSummary(connectionString, shiftId, drawerFeedAmount, actualCashAmount, transferAmount)
    End Function

    ''' <summary>
    ''' Shift total = expected drawer cash + each non-cash method net of its returns - returns
    ''' booked to account type 0. Example: expected 570, InstaPay 200 - 20, card 300 - 50, wallet
    ''' 100 - 0, credit 150 - 10, contract 80 - 0, type-0 returns 25 gives 570 + 180 + 250 + 100 +
    ''' 140 + 80 - 25 = 1295.
    ''' </summary>
    Private Function CalculateTotalShiftAmount(summary As PosShiftSummary) As Decimal
        If summary Is Nothing Then Return 0D

        Return Math.Round(summary.ExpectedCash + summary.InstaPaySales - summary.InstaPayReturns + summary.CardSales - summary.VisaBankReturns + summary.WalletSales - summary.WalletReturns + summary.CreditSales - summary.CreditReturns + summary.ContractSales - summary.ContractReturns - summary.SafeReturns, 2)
    End Function

    ''' <summary>
    ''' Lists Registration rows as trimmed UserID and name, ordered by name and then id; a null name
    ''' becomes an empty string. Errors are swallowed, and the table is returned as filled so far.
    ''' </summary>
    Public Function GetActiveUsersTable(connectionString As String) As DataTable
        Dim table As New DataTable()
        table.Columns.Add("UserID", GetType(String))
        table.Columns.Add("UserName", GetType(String))

        If String.IsNullOrWhiteSpace(connectionString) Then Return table

        Try
            Using cn As New SqlConnection(connectionString)
                cn.Open()
                Using cmd As New SqlCommand("SELECT LTRIM(RTRIM(UserID)) AS UserID, ISNULL(LTRIM(RTRIM(Name)), '') AS UserName FROM Registration ORDER BY ISNULL(LTRIM(RTRIM(Name)), ''), LTRIM(RTRIM(UserID))", cn)
                    Using da As New SqlDataAdapter(cmd)
                        da.Fill(table)
                    End Using
                End Using
            End Using
        Catch
        End Try

        Return table
    End Function

    ''' <summary>
    ''' Lists shifts opened within a day range, newest first. For open shifts, the stored
    ''' ExpectedCashAmount and TotalShiftAmount are replaced by live values from GetPosShiftSummary,
    ''' because only the close routines write those columns. Closed shifts keep their stored
    ''' figures.
    ''' </summary>
    Public Function GetPosShiftReportTable(connectionString As String, dateFrom As Date, dateTo As Date) As DataTable
        Dim table As New DataTable()
        If String.IsNullOrWhiteSpace(connectionString) Then Return table

        EnsurePosShiftSchema(connectionString)

        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' The recipient column comes from AccountingJournalHelper.DisplayEmployeeSql, with the
            ' stored RecipientUserName as its fallback expression.
            Using cmd As New SqlCommand("
SELECT ShiftID,
       ISNULL(CashPointName,'') AS CashPointName,
       ISNULL(OpenedByUserName,'') AS OpenedByUserName,
       " & AccountingJournalHelper.DisplayEmployeeSql(connectionString, "PosShift", "", "TrkRecipientEmployeeID", "ISNULL(RecipientUserName,'')") & " AS RecipientUserName,
       OpenedAt,
       ClosedAt,
       ISNULL(OpeningBalance,0) AS OpeningBalance,
       ISNULL(ExpectedCashAmount,0) AS ExpectedCashAmount,
       ISNULL(ActualCashAmount,0) AS ActualCashAmount,
       ISNULL(TransferAmount,0) AS TransferAmount,
       ISNULL(TotalShiftAmount,0) AS TotalShiftAmount,
       ISNULL(RemainingAmount,0) AS RemainingAmount,
       ISNULL(DifferenceAmount,0) AS DifferenceAmount,
       ISNULL(DestinationAccountName,'') AS DestinationAccountName,
       ISNULL(Status,0) AS StatusValue,
       CASE ISNULL(Status,0) WHEN 0 THEN N'مفتوحة' ELSE N'مغلقة' END AS StatusName
FROM dbo.PosShift
WHERE OpenedAt >= @DateFrom
  AND OpenedAt < DATEADD(DAY, 1, @DateTo)
ORDER BY ShiftID DESC", cn)
                ' The command text is normalized too because it embeds the Arabic status labels.
                cmd.CommandText = NormalizeArabicText(cmd.CommandText)
                ' Both bounds are truncated to midnight, and the upper bound is exclusive at the
                ' day after dateTo, so shifts opened late on the dateTo day are included. Example:
                ' dateFrom and dateTo on one day at 15:00 select shifts opened from 00:00 that day
                ' up to, but not including, 00:00 the next day.
                cmd.Parameters.AddWithValue("@DateFrom", dateFrom.Date)
                cmd.Parameters.AddWithValue("@DateTo", dateTo.Date)
                Using da As New SqlDataAdapter(cmd)
                    da.Fill(table)
                End Using
            End Using
        End Using

        ' String cells are normalized as well, because stored names may hold mis-decoded Arabic.
        For Each row As DataRow In table.Rows
            For Each col As DataColumn In table.Columns
                If col.DataType Is GetType(String) AndAlso Not row.IsNull(col) Then
                    row(col) = NormalizeArabicText(row(col).ToString())
                End If
            Next
        Next

        If table.Columns.Contains("ShiftID") AndAlso table.Columns.Contains("StatusValue") Then
            For Each row As DataRow In table.Rows
                Dim shiftId As Integer = 0
                Integer.TryParse(row("ShiftID").ToString(), shiftId)
                If shiftId <= 0 Then Continue For

                Dim statusValue As Integer = 0
                Integer.TryParse(row("StatusValue").ToString(), statusValue)
                ' Closed shifts (any nonzero status) keep their stored amounts.
                If statusValue <> 0 Then Continue For

                Dim storedTransferAmount As Decimal = 0D
                Decimal.TryParse(row("TransferAmount").ToString(), storedTransferAmount)

                ' Drawer feed and actual cash are passed as 0 because only ExpectedCash and
                ' TotalShiftAmount are read back. Each open shift costs a full summary query.
                Dim summary = GetPosShiftSummary(connectionString, shiftId, 0D, 0D, storedTransferAmount)
                row("ExpectedCashAmount") = Math.Round(summary.ExpectedCash, 4)
                row("TotalShiftAmount") = Math.Round(summary.TotalShiftAmount, 4)
            Next

            ' StatusValue is needed only for this pass and is dropped before returning. When
            ' either column is absent, the table is returned unchanged.
            table.Columns.Remove("StatusValue")
        End If

        Return table
    End Function

    ''' <summary>
    ''' Closes a shift with a recipient handover and can open the next shift in the same
    ''' transaction. The order is: input checks, the pending-invoice policy, a summary recomputed
    ''' from the request's amounts, the transfer limit, the recipient password and destination
    ''' checks. Then one transaction re-checks the shift is open, closes it, sets the cash point
    ''' balance, routes the transfer and optionally inserts the next shift. Exceptions inside are
    ''' rolled back and rethrown to the outer Catch, which returns their text.
    ''' </summary>
    Public Function ClosePosShiftAdvanced(connectionString As String, request As PosShiftCloseRequest) As PosShiftCloseResult
        ' ClosedShiftID is set up front so even a failure result identifies the requested shift.
        Dim result As New PosShiftCloseResult() With {.Success = False, .ClosedShiftID = If(request Is Nothing, 0, request.ShiftID)}

        If String.IsNullOrWhiteSpace(connectionString) Then
            result.Message = ConnectionStringUnavailableMessage
            Return result
        End If

        If request Is Nothing OrElse request.ShiftID <= 0 Then
            result.Message = ShiftSelectionRequiredMessage
            Return result
        End If

        If request.ActualCashAmount < 0D Then
            result.Message = ActualCashNegativeMessage
            Return result
        End If

        If request.TransferAmount < 0D Then
            result.Message = TransferAmountNegativeMessage
            Return result
        End If

        ' The pending-invoice check runs before any summary is computed. When it returns False,
        ' result already carries the block or confirmation message.
        If Not ValidateShiftClosePendingInvoices(connectionString, request, result) Then Return result

        ' The cash transit schema is prepared before the transaction because RouteCashReceipt is
        ' called inside it.
        CashTransitHelper.EnsureCashTransitSchema(connectionString)

        ' The summary is computed outside the transaction from the request's drawer feed, actual
        ' cash and transfer. The ExpectedCash, RemainingAmount and DifferenceAmount saved below
        ' reflect the totals as of this read.
        Dim summary As PosShiftSummary = GetPosShiftSummary(connectionString, request.ShiftID, request.DrawerFeedAmount, request.ActualCashAmount, request.TransferAmount)

        ' The transfer cannot exceed the counted cash. Actual 500 with transfer 600 is refused,
        ' while actual 500 with transfer 500 leaves RemainingAmount 0.
        If request.TransferAmount > request.ActualCashAmount Then
            result.Message = TransferAmountExceedsActualCashMessage
            Return result
        End If

        ' When no recipient is chosen, the closing user becomes the recipient. Their password is
        ' then the one checked below, and they open the next shift.
        Dim recipientUserId As String = If(request.RecipientUserID, "").Trim()
        If recipientUserId = "" Then recipientUserId = If(request.ClosedByUserID, "").Trim()

        Dim recipientUserName As String = GetUserDisplayName(connectionString, recipientUserId)
        ' GetUserDisplayName already falls back to the trimmed id, so this line changes anything
        ' only when that id is itself empty.
        If recipientUserName = "" Then recipientUserName = recipientUserId

        ' The handover requires the recipient's password, not the closer's. Blank or
        ' whitespace-only input is refused before any lookup.
        If request.RecipientPassword.Trim() = "" Then
            result.Message = RecipientPasswordRequiredMessage
            Return result
        End If

        If Not ValidateUserPassword(connectionString, recipientUserId, request.RecipientPassword) Then
            result.Message = RecipientPasswordInvalidMessage
            Return result
        End If

        ' A positive transfer needs a destination account id above 0. With a zero transfer the
        ' destination is optional; if one is given, it is still stored with its name.
        If request.TransferAmount > 0D AndAlso (Not request.DestinationAccountID.HasValue OrElse request.DestinationAccountID.Value <= 0) Then
            result.Message = DestinationAccountRequiredMessage
            Return result
        End If

        Dim destinationAccountName As String = ""
        If request.DestinationAccountID.HasValue AndAlso request.DestinationAccountID.Value > 0 Then
            ' The account name is resolved before the transaction so it can be written next to the
            ' id.
            destinationAccountName = FinanceAccountHelper.GetFinanceAccountName(connectionString, request.DestinationAccountID.Value)
        End If

        Try
            Using cn As New SqlConnection(connectionString)
                cn.Open()

                ' The transaction uses the default isolation level. The UPDLOCK, HOLDLOCK read
                ' below holds the shift row until commit, so a concurrent close of the same shift
                ' waits and then finds it already closed.
                Using tx = cn.BeginTransaction()
                    Try
                        Using cmdCheck As New SqlCommand("SELECT TOP 1 1 FROM dbo.PosShift WITH(UPDLOCK,HOLDLOCK) WHERE ShiftID=@ShiftID AND Status=0", cn, tx)
                            cmdCheck.Parameters.AddWithValue("@ShiftID", request.ShiftID)
                            Dim isOpen = cmdCheck.ExecuteScalar()
                            ' Returning here leaves the transaction uncommitted; disposing it
                            ' rolls back, and nothing has been written yet.
                            If isOpen Is Nothing OrElse isOpen Is DBNull.Value Then
                                result.Message = OpenShiftNotFoundMessage
                                Return result
                            End If
                        End Using

                        ' The Status=0 guard makes the update affect no row if the shift was
                        ' closed in the meantime. That case is reported as a save failure after an
                        ' explicit rollback.
                        Using cmdUpdate As New SqlCommand("
UPDATE dbo.PosShift
SET ClosedByUserID=@ClosedByUserID,
    ClosedByUserName=@ClosedByUserName,
    RecipientUserID=@RecipientUserID,
    RecipientUserName=@RecipientUserName,
    ClosedAt=GETDATE(),
    DrawerFeedAmount=@DrawerFeedAmount,
    ExpectedCashAmount=@ExpectedCashAmount,
    ActualCashAmount=@ActualCashAmount,
    TransferAmount=@TransferAmount,
    TotalShiftAmount=@TotalShiftAmount,
    RemainingAmount=@RemainingAmount,
    DifferenceAmount=@DifferenceAmount,
    DestinationAccountID=@DestinationAccountID,
    DestinationAccountName=@DestinationAccountName,
    Notes=@Notes,
    Status=1
WHERE ShiftID=@ShiftID
  AND Status=0", cn, tx)
                            cmdUpdate.Parameters.AddWithValue("@ClosedByUserID", LimitText(request.ClosedByUserID.Trim(), 50))
                            cmdUpdate.Parameters.AddWithValue("@ClosedByUserName", GetUserDisplayName(connectionString, request.ClosedByUserID))
                            ' DbValueOrText writes NULL for empty values and trims and caps the
                            ' rest to each column's size.
                            cmdUpdate.Parameters.AddWithValue("@RecipientUserID", DbValueOrText(recipientUserId, 50))
                            cmdUpdate.Parameters.AddWithValue("@RecipientUserName", DbValueOrText(recipientUserName, 100))
                            cmdUpdate.Parameters.AddWithValue("@DrawerFeedAmount", summary.DrawerFeedAmount)
                            cmdUpdate.Parameters.AddWithValue("@ExpectedCashAmount", summary.ExpectedCash)
                            cmdUpdate.Parameters.AddWithValue("@ActualCashAmount", summary.ActualCash)
                            cmdUpdate.Parameters.AddWithValue("@TransferAmount", summary.TransferAmount)
                            cmdUpdate.Parameters.AddWithValue("@TotalShiftAmount", summary.TotalShiftAmount)
                            cmdUpdate.Parameters.AddWithValue("@RemainingAmount", summary.RemainingAmount)
                            cmdUpdate.Parameters.AddWithValue("@DifferenceAmount", summary.DifferenceAmount)
                            cmdUpdate.Parameters.AddWithValue("@DestinationAccountID", If(Not request.DestinationAccountID.HasValue OrElse request.DestinationAccountID.Value <= 0, CType(DBNull.Value, Object), request.DestinationAccountID.Value))
                            cmdUpdate.Parameters.AddWithValue("@DestinationAccountName", DbValueOrText(destinationAccountName, 150))
                            cmdUpdate.Parameters.AddWithValue("@Notes", DbValueOrText(request.Notes.Trim(), 500))
                            cmdUpdate.Parameters.AddWithValue("@ShiftID", request.ShiftID)

                            If cmdUpdate.ExecuteNonQuery() <= 0 Then
                                result.Message = CloseShiftSaveFailedMessage
                                tx.Rollback()
                                Return result
                            End If
                        End Using

                        ' Sets, rather than adds to, the cash point account's CurrentBalance: the
                        ' remaining drawer cash plus opening balances of shifts still open on that
                        ' cash point. The closed row already has Status 1 and the next shift is
                        ' inserted later, so neither is in the subquery sum. Example: remaining
                        ' 260 with no other open shift on the cash point sets the balance to 260.
                        If summary.CashPointID.HasValue AndAlso summary.CashPointID.Value > 0 Then
                            Using cmdCashPoint As New SqlCommand("UPDATE dbo.FinanceAccount SET CurrentBalance=@CurrentBalance + ISNULL((SELECT SUM(ISNULL(OpeningBalance,0)) FROM dbo.PosShift WHERE Status=0 AND ISNULL(CashPointID,0)=@AccountID),0) WHERE AccountID=@AccountID", cn, tx)
                                cmdCashPoint.Parameters.AddWithValue("@CurrentBalance", summary.RemainingAmount)
                                cmdCashPoint.Parameters.AddWithValue("@AccountID", summary.CashPointID.Value)
                                cmdCashPoint.ExecuteNonQuery()
                            End Using
                        End If

                        ' Money moves only for a positive transfer to a real destination.
                        ' RouteCashReceipt records the movement inside this transaction and
                        ' returns the account id whose CurrentBalance is then increased by the
                        ' transfer.
                        If request.DestinationAccountID.HasValue AndAlso request.DestinationAccountID.Value > 0 AndAlso summary.TransferAmount > 0D Then
                            Dim destinationPostId = CashTransitHelper.RouteCashReceipt(cn, tx, "SHIFT", request.ShiftID,
                                                                                       summary.CashPointID.GetValueOrDefault(),
                                                                                       request.DestinationAccountID.Value,
                                                                                       summary.TransferAmount,
                                                                                       request.ClosedByUserID)
                            Using cmdDestination As New SqlCommand("UPDATE dbo.FinanceAccount SET CurrentBalance = ISNULL(CurrentBalance,0) + @TransferAmount WHERE AccountID=@AccountID", cn, tx)
                                cmdDestination.Parameters.AddWithValue("@TransferAmount", summary.TransferAmount)
                                cmdDestination.Parameters.AddWithValue("@AccountID", destinationPostId)
                                cmdDestination.ExecuteNonQuery()
                            End Using
                        End If

                        ' The next shift copies terminal, store and cash point from the closed row
                        ' and is opened by the recipient. It starts with the remaining drawer cash
                        ' as its opening balance: remaining 260 becomes OpeningBalance 260.
                        ' NextShiftID stays 0 when OpenNextShift is False.
                        If request.OpenNextShift Then
                            Using cmdInsertNext As New SqlCommand("
INSERT INTO dbo.PosShift
(
    TerminalName,
    StoreID,
    StoreName,
    OpenedByUserID,
    OpenedByUserName,
    CashPointID,
    CashPointName,
    OpenedAt,
    OpeningBalance,
    Status
)
SELECT TerminalName,
       StoreID,
       StoreName,
       @OpenedByUserID,
       @OpenedByUserName,
       CashPointID,
       CashPointName,
       GETDATE(),
       @OpeningBalance,
       0
FROM dbo.PosShift
WHERE ShiftID=@ClosedShiftID;
SELECT CAST(SCOPE_IDENTITY() AS INT);", cn, tx)
                                cmdInsertNext.Parameters.AddWithValue("@OpenedByUserID", DbValueOrText(recipientUserId, 50))
                                cmdInsertNext.Parameters.AddWithValue("@OpenedByUserName", DbValueOrText(recipientUserName, 100))
                                cmdInsertNext.Parameters.AddWithValue("@OpeningBalance", summary.RemainingAmount)
                                cmdInsertNext.Parameters.AddWithValue("@ClosedShiftID", request.ShiftID)
                                result.NextShiftID = CInt(cmdInsertNext.ExecuteScalar())
                            End Using
                        End If

                        tx.Commit()
                    Catch
                        ' The rollback is best effort and its own failure is ignored; the original
                        ' exception is then rethrown to the outer handler.
                        Try
                            tx.Rollback()
                        Catch
                        End Try
                        Throw
                    End Try
                End Using
            End Using

            result.Success = True
            ' Branch sync queuing runs only after a successful commit.
            BranchOperationalSyncHelper.TryQueueBranchDocument(connectionString, BranchOperationalSyncHelper.BranchDocumentKind.PosShift, request.ShiftID)
            ' The success text depends on whether a next shift was opened.
            result.Message = If(request.OpenNextShift, CloseShiftAndOpenNextSuccessMessage,
                "تم قفل الشيفت نهائيًا بدون فتح شيفت جديد على هذا الدرج.")
            Return result
        Catch ex As Exception
            result.Message = ex.Message
            Return result
        End Try
    End Function

    ''' <summary>
    ''' Closes a shift without a handover. It uses the same input checks, summary, transfer limit,
    ''' locked close, cash point balance and transfer routing as ClosePosShiftAdvanced. It differs
    ''' in four ways: it checks the closing user's own password, skips the pending-invoice policy,
    ''' leaves the recipient columns untouched and never opens a next shift.
    ''' </summary>
    Public Function ClosePosShift(connectionString As String, request As PosShiftCloseRequest) As PosShiftCloseResult
        Dim result As New PosShiftCloseResult() With {.Success = False, .ClosedShiftID = If(request Is Nothing, 0, request.ShiftID)}

        If String.IsNullOrWhiteSpace(connectionString) Then
            result.Message = ConnectionStringUnavailableMessage
            Return result
        End If

        If request Is Nothing OrElse request.ShiftID <= 0 Then
            result.Message = ShiftSelectionRequiredMessage
            Return result
        End If

        If request.ActualCashAmount < 0D Then
            result.Message = ActualCashNegativeMessage
            Return result
        End If

        If request.TransferAmount < 0D Then
            result.Message = TransferAmountNegativeMessage
            Return result
        End If

        CashTransitHelper.EnsureCashTransitSchema(connectionString)

        Dim summary As PosShiftSummary = GetPosShiftSummary(connectionString, request.ShiftID, request.DrawerFeedAmount, request.ActualCashAmount, request.TransferAmount)

        If request.TransferAmount > request.ActualCashAmount Then
            result.Message = TransferAmountExceedsActualCashMessage
            Return result
        End If

        Dim destinationAccountName As String = ""
        ' The closing user's own password is required here, whereas the advanced close checks the
        ' recipient's.
        If request.CurrentUserPassword.Trim() = "" Then
            result.Message = CurrentUserPasswordRequiredMessage
            Return result
        End If

        If Not ValidateUserPassword(connectionString, request.ClosedByUserID, request.CurrentUserPassword) Then
            result.Message = CurrentUserPasswordInvalidMessage
            Return result
        End If

        If request.TransferAmount > 0D AndAlso (Not request.DestinationAccountID.HasValue OrElse request.DestinationAccountID.Value <= 0) Then
            result.Message = DestinationAccountRequiredMessage
            Return result
        End If

        If request.DestinationAccountID.HasValue AndAlso request.DestinationAccountID.Value > 0 Then
            destinationAccountName = FinanceAccountHelper.GetFinanceAccountName(connectionString, request.DestinationAccountID.Value)
        End If

        Try
            Using cn As New SqlConnection(connectionString)
                cn.Open()

                Using tx = cn.BeginTransaction()
                    Try
                        Using cmdCheck As New SqlCommand("SELECT TOP 1 1 FROM dbo.PosShift WITH(UPDLOCK,HOLDLOCK) WHERE ShiftID=@ShiftID AND Status=0", cn, tx)
                            cmdCheck.Parameters.AddWithValue("@ShiftID", request.ShiftID)
                            Dim isOpen = cmdCheck.ExecuteScalar()
                            If isOpen Is Nothing OrElse isOpen Is DBNull.Value Then
                                result.Message = OpenShiftNotFoundMessage
                                Return result
                            End If
                        End Using

                        Using cmdUpdate As New SqlCommand("
UPDATE dbo.PosShift
SET ClosedByUserID=@ClosedByUserID,
    ClosedByUserName=@ClosedByUserName,
    ClosedAt=GETDATE(),
    DrawerFeedAmount=@DrawerFeedAmount,
    ExpectedCashAmount=@ExpectedCashAmount,
    ActualCashAmount=@ActualCashAmount,
    TransferAmount=@TransferAmount,
    TotalShiftAmount=@TotalShiftAmount,
    RemainingAmount=@RemainingAmount,
    DifferenceAmount=@DifferenceAmount,
    DestinationAccountID=@DestinationAccountID,
    DestinationAccountName=@DestinationAccountName,
    Notes=@Notes,
    Status=1
WHERE ShiftID=@ShiftID
  AND Status=0", cn, tx)
                            cmdUpdate.Parameters.AddWithValue("@ClosedByUserID", LimitText(request.ClosedByUserID.Trim(), 50))
                            cmdUpdate.Parameters.AddWithValue("@ClosedByUserName", GetUserDisplayName(connectionString, request.ClosedByUserID))
                            cmdUpdate.Parameters.AddWithValue("@DrawerFeedAmount", summary.DrawerFeedAmount)
                            cmdUpdate.Parameters.AddWithValue("@ExpectedCashAmount", summary.ExpectedCash)
                            cmdUpdate.Parameters.AddWithValue("@ActualCashAmount", summary.ActualCash)
                            cmdUpdate.Parameters.AddWithValue("@TransferAmount", summary.TransferAmount)
                            cmdUpdate.Parameters.AddWithValue("@TotalShiftAmount", summary.TotalShiftAmount)
                            cmdUpdate.Parameters.AddWithValue("@RemainingAmount", summary.RemainingAmount)
                            cmdUpdate.Parameters.AddWithValue("@DifferenceAmount", summary.DifferenceAmount)
                            cmdUpdate.Parameters.AddWithValue("@DestinationAccountID", If(Not request.DestinationAccountID.HasValue OrElse request.DestinationAccountID.Value <= 0, CType(DBNull.Value, Object), request.DestinationAccountID.Value))
                            cmdUpdate.Parameters.AddWithValue("@DestinationAccountName", DbValueOrText(destinationAccountName, 150))
                            cmdUpdate.Parameters.AddWithValue("@Notes", DbValueOrText(request.Notes.Trim(), 500))
                            cmdUpdate.Parameters.AddWithValue("@ShiftID", request.ShiftID)

                            If cmdUpdate.ExecuteNonQuery() <= 0 Then
                                result.Message = CloseShiftSaveFailedMessage
                                tx.Rollback()
                                Return result
                            End If
                        End Using

                        ' The balance rule is the same as in the advanced close: the cash point's
                        ' CurrentBalance becomes the remaining cash plus opening balances of
                        ' shifts still open on it, which no longer include this one.
                        If summary.CashPointID.HasValue AndAlso summary.CashPointID.Value > 0 Then
                            Using cmdCashPoint As New SqlCommand("UPDATE dbo.FinanceAccount SET CurrentBalance=@CurrentBalance + ISNULL((SELECT SUM(ISNULL(OpeningBalance,0)) FROM dbo.PosShift WHERE Status=0 AND ISNULL(CashPointID,0)=@AccountID),0) WHERE AccountID=@AccountID", cn, tx)
                                cmdCashPoint.Parameters.AddWithValue("@CurrentBalance", summary.RemainingAmount)
                                cmdCashPoint.Parameters.AddWithValue("@AccountID", summary.CashPointID.Value)
                                cmdCashPoint.ExecuteNonQuery()
                            End Using
                        End If

                        If request.DestinationAccountID.HasValue AndAlso request.DestinationAccountID.Value > 0 AndAlso summary.TransferAmount > 0D Then
                            Dim destinationPostId = CashTransitHelper.RouteCashReceipt(cn, tx, "SHIFT", request.ShiftID,
                                                                                       summary.CashPointID.GetValueOrDefault(),
                                                                                       request.DestinationAccountID.Value,
                                                                                       summary.TransferAmount,
                                                                                       request.ClosedByUserID)
                            Using cmdDestination As New SqlCommand("UPDATE dbo.FinanceAccount SET CurrentBalance = ISNULL(CurrentBalance,0) + @TransferAmount WHERE AccountID=@AccountID", cn, tx)
                                cmdDestination.Parameters.AddWithValue("@TransferAmount", summary.TransferAmount)
                                cmdDestination.Parameters.AddWithValue("@AccountID", destinationPostId)
                                cmdDestination.ExecuteNonQuery()
                            End Using
                        End If

                        tx.Commit()
                    Catch
                        Try
                            tx.Rollback()
                        Catch
                        End Try
                        Throw
                    End Try
                End Using
            End Using

            result.Success = True
            BranchOperationalSyncHelper.TryQueueBranchDocument(connectionString, BranchOperationalSyncHelper.BranchDocumentKind.PosShift, request.ShiftID)
            result.Message = CloseShiftSuccessMessage
            Return result
        Catch ex As Exception
            result.Message = ex.Message
            Return result
        End Try
    End Function

    ''' <summary>
    ''' Matches the trimmed user id and the trimmed password passed through ModFunc.Encrypt, so
    ''' stored passwords must be in that same encoded form. Any failure, including a null id or
    ''' password, returns False.
    ''' </summary>
    Private Function ValidateUserPassword(connectionString As String, userId As String, password As String) As Boolean
        Try
            Using cn As New SqlConnection(connectionString)
                cn.Open()
                Using cmd As New SqlCommand("SELECT COUNT(1) FROM Registration WHERE LTRIM(RTRIM(UserID))=@UserID AND [Password]=@Password", cn)
                    cmd.Parameters.AddWithValue("@UserID", userId.Trim())
                    cmd.Parameters.AddWithValue("@Password", ModFunc.Encrypt(password.Trim()))
                    Return Convert.ToInt32(cmd.ExecuteScalar()) > 0
                End Using
            End Using
        Catch
            Return False
        End Try
    End Function

    Private Function ReturnDrawerPredicate(Optional prefix As String = "") As String
        Return "((ISNULL(" & prefix & "FinanceAccountType,-1)=@PosPointType AND (@CashPointID<=0 OR ISNULL(" & prefix & "FinanceAccountID,0)=@CashPointID)) OR (ISNULL(" & prefix & "FinanceAccountType,-1)=-1 AND LTRIM(RTRIM(ISNULL(" & prefix & "PaymentMode,N''))) IN(N'',N'نقدا', N'نقدي', N'نقدى')))"
    End Function

    ''' <summary>
    ''' Total drawer-paid sales returns for the shift. It includes card-mode returns paid from the
    ''' drawer, which ShiftVisaReturnSql(True) also totals on their own.
    ''' </summary>
    Private Function ShiftSalesReturnCashSql() As String
        Return "SELECT ISNULL(SUM(GrandTotal),0) FROM dbo.SalesReturn WHERE ShiftID=@ShiftID AND " &
            ReturnDrawerPredicate()
    End Function

    Private Function ShiftVisaReturnSql(fromDrawer As Boolean) As String
        If fromDrawer Then
            Return "SELECT ISNULL(SUM(GrandTotal),0) FROM dbo.SalesReturn WHERE ShiftID=@ShiftID AND LTRIM(RTRIM(ISNULL(PaymentMode,N''))) IN(N'فيزا', N'فيزا كارت', N'بطاقة إئتمان') AND " &
                ReturnDrawerPredicate()
        End If
        Return "SELECT ISNULL(SUM(GrandTotal),0) FROM dbo.SalesReturn WHERE ShiftID=@ShiftID AND " &
            OtherReturnPredicate(2)
    End Function

    Private Function ShiftOtherReturnSql(category As Integer) As String
        Return "SELECT ISNULL(SUM(GrandTotal),0) FROM dbo.SalesReturn WHERE ShiftID=@ShiftID AND " &
            OtherReturnPredicate(category)
    End Function

    ''' <summary>
    ''' Runs ShiftSalesReturnCashSql on its own with the same parameters the combined summary query
    ''' supplies. ISNULL in the SQL keeps the scalar non-null, so a shift with no returns gives 0.
    ''' </summary>
    Private Function GetShiftSalesReturnCashTotal(cn As SqlConnection, shiftId As Integer, cashPointId As Integer?, Optional transaction As SqlTransaction = Nothing) As Decimal
        Using cmd As New SqlCommand(ShiftSalesReturnCashSql(), cn, transaction)
            cmd.Parameters.AddWithValue("@ShiftID", shiftId)
            cmd.Parameters.AddWithValue("@PosPointType", 1)
            cmd.Parameters.AddWithValue("@CashPointID", If(cashPointId.HasValue, cashPointId.Value, 0))
            Return Math.Round(Convert.ToDecimal(cmd.ExecuteScalar()), 2)
        End Using
    End Function

    Private Function GetShiftVisaReturnTotal(cn As SqlConnection, shiftId As Integer, cashPointId As Integer?, fromDrawer As Boolean) As Decimal
        Using cmd As New SqlCommand(ShiftVisaReturnSql(fromDrawer), cn)
            cmd.Parameters.AddWithValue("@ShiftID", shiftId)
            cmd.Parameters.AddWithValue("@PosPointType", 1)
            cmd.Parameters.AddWithValue("@CashPointID", If(cashPointId.HasValue, cashPointId.Value, 0))
            Return Math.Round(Convert.ToDecimal(cmd.ExecuteScalar()), 2)
        End Using
    End Function

    ''' <summary>
    ''' Non-drawer return categories matching the breakdown rows. 2: card account (type 2) without
    ''' InstaPay modes. 3: InstaPay modes on a card or wallet account. 4: wallet account (type 3)
    ''' without InstaPay modes. 5: credit mode with no finance account. 6: contract mode with no
    ''' finance account. 7: account type 0. A null type reads as -1, so untyped returns never match
    ''' 2, 3, 4 or 7. Other categories throw.
    ''' </summary>
    Private Function OtherReturnPredicate(category As Integer, Optional prefix As String = "") As String
        Dim paymentMode = "LTRIM(RTRIM(ISNULL(" & prefix & "PaymentMode,N'')))"
        Dim financeType = "ISNULL(" & prefix & "FinanceAccountType,-1)"
        Dim visaAccountType As String = "2"
        Dim walletAccountType As String = "3"
        Select Case category
            Case 2
                Return financeType & "=" & visaAccountType & " AND " & paymentMode & " NOT IN(N'انستاباي', N'انستاباى')"
            Case 3
                Return paymentMode & " IN(N'انستاباي', N'انستاباى') AND " & financeType & " IN(" & visaAccountType & "," & walletAccountType & ")"
            Case 4
                Return financeType & "=" & walletAccountType & " AND " & paymentMode & " NOT IN(N'انستاباي', N'انستاباى')"
            Case 5
                Return paymentMode & " IN(N'أجل', N'اجل') AND ISNULL(" & prefix & "FinanceAccountID,0)=0"
            Case 6
                Return paymentMode & " IN(N'تعاقد') AND ISNULL(" & prefix & "FinanceAccountID,0)=0"
            Case 7
                Return financeType & "=0"
        End Select
        Throw New ArgumentOutOfRangeException(NameOf(category))
    End Function

    Private Function GetShiftOtherReturnTotal(cn As SqlConnection, shiftId As Integer, category As Integer) As Decimal
        Using cmd As New SqlCommand(ShiftOtherReturnSql(category), cn)
            cmd.Parameters.AddWithValue("@ShiftID", shiftId)
            Return Math.Round(Convert.ToDecimal(cmd.ExecuteScalar()), 2)
        End Using
    End Function

    Private Function ShiftPurchaseReturnCashSql() As String
        Return NormalizeArabicText("
SELECT ISNULL(SUM(ISNULL(GrandTotal,0)),0)
FROM dbo.PurchaseReturn
WHERE ISNULL(ShiftID,0)=@ShiftID
  AND LTRIM(RTRIM(ISNULL(PaymentMode,N''))) IN (N'', N'نقدا', N'نقدي', N'نقدى')
  AND (
        ISNULL(FinanceAccountType, -1) = -1
        OR (
            ISNULL(FinanceAccountType, -1) = @PosPointType
            AND (
                @CashPointID <= 0
                OR ISNULL(FinanceAccountID,0) = @CashPointID
            )
        )
      )")
    End Function

    Private Function GetShiftPurchaseReturnCashTotal(cn As SqlConnection, shiftId As Integer, cashPointId As Integer?, Optional transaction As SqlTransaction = Nothing) As Decimal
        Using cmd As New SqlCommand(ShiftPurchaseReturnCashSql(), cn, transaction)
            cmd.Parameters.AddWithValue("@ShiftID", shiftId)
            cmd.Parameters.AddWithValue("@PosPointType", 1)
            cmd.Parameters.AddWithValue("@CashPointID", If(cashPointId.HasValue, cashPointId.Value, 0))
            Dim result = cmd.ExecuteScalar()
            If result Is Nothing OrElse result Is DBNull.Value Then Return 0D
            Return Math.Round(Convert.ToDecimal(result), 2)
        End Using
    End Function

    ''' <summary>
    ''' Computes the cash in a cash point's drawer for an open shift, inside the caller's
    ''' transaction. It locks the shift row with UPDLOCK, HOLDLOCK until that transaction ends, then
    ''' adds up the same drawer inflows and outflows as ExpectedCash in GetPosShiftSummary. Unlike
    ''' ExpectedCash, the formula has no ForeignSaleEgpChange term. Each figure runs as its own
    ''' query on cn.
    ''' </summary>
    Public Function ReadDrawerCashForReturn(cn As SqlConnection, transaction As SqlTransaction, shiftId As Integer, accountId As Integer) As Decimal
        Dim summary As New PosShiftSummary() With {.CashPointID = accountId}

        Using cmd As New SqlCommand("SELECT OpeningBalance FROM dbo.PosShift WITH(UPDLOCK,HOLDLOCK) WHERE ShiftID=@ID AND CashPointID=@Account AND Status=0", cn, transaction)
            cmd.Parameters.AddWithValue("@ID", shiftId)
            cmd.Parameters.AddWithValue("@Account", accountId)
            Dim result = cmd.ExecuteScalar()
            ' ExecuteScalar returns Nothing when no open shift row matches this id and account,
            ' and that case becomes an InvalidOperationException for the caller. A matching row
            ' with a null balance counts as 0.
            If result Is Nothing Then Throw New InvalidOperationException("الشيفت غير مفتوح لنقطة البيع المختارة.")
            summary.OpeningBalance = If(Convert.IsDBNull(result), 0D, Convert.ToDecimal(result))
        End Using

        ' Every helper below receives the transaction, because SqlClient rejects commands on a
        ' connection with a pending transaction unless the command is enlisted in it.
        summary.CashSales = GetShiftInvoiceMethodTotal(cn, shiftId, 1, transaction)
        summary.HomeDeliveryCashSales = GetShiftInvoiceMethodTotal(cn, shiftId, 2, transaction)
        summary.SalesReturns = GetShiftSalesReturnCashTotal(cn, shiftId, accountId, transaction)
        ' POS-point cash purchases only.
        summary.CashPurchases = GetScalarDecimal(cn,
            "SELECT ISNULL(SUM(ISNULL(TotalPayment,0)),0)
                 FROM dbo.Stock
                 WHERE ISNULL(ShiftID,0)=@ShiftID
                   AND ISNULL(IsDeleted,0)=0
                   AND ISNULL(IsSuspended,0)=0
                   AND LTRIM(RTRIM(ISNULL(PurchaseType,''))) = N'كاش'" & CashPurchasePaidFromDrawerFilter(cn, accountId, "", transaction), shiftId, transaction)
        summary.PurchaseReturns = GetShiftPurchaseReturnCashTotal(cn, shiftId, summary.CashPointID, transaction)
        summary.CustomerReceipts = GetScalarDecimal(cn,
            "SELECT ISNULL(SUM(ISNULL(Amount,0)),0)
                 FROM dbo.Payment_2
                 WHERE ISNULL(ShiftID,0)=@ShiftID
                   AND LTRIM(RTRIM(ISNULL(PaymentMode,''))) IN (N'نقدا', N'نقدي', N'نقدى')", shiftId, transaction)
        summary.SupplierPayments = GetScalarDecimal(cn,
            "SELECT ISNULL(SUM(ISNULL(Amount,0)),0)
                 FROM dbo.Payment
                 WHERE ISNULL(ShiftID,0)=@ShiftID
                   AND LTRIM(RTRIM(ISNULL(PaymentMode,''))) IN (N'نقدا', N'نقدي', N'نقدى')", shiftId, transaction)
        summary.ExpenseVouchers = GetScalarDecimal(cn,
            "SELECT ISNULL(SUM(ISNULL(GrandTotal,0)),0)
                 FROM dbo.Voucher
                 WHERE ISNULL(ShiftID,0)=@ShiftID", shiftId, transaction)
        summary.DirectCashIn = GetDirectShiftMovementSum(cn, shiftId, accountId, True, transaction)
        summary.DirectCashOut = GetDirectShiftMovementSum(cn, shiftId, accountId, False, transaction)

        Return Math.Round(summary.OpeningBalance + summary.CashSales + summary.HomeDeliveryCashSales + summary.PurchaseReturns +
                          summary.CustomerReceipts - summary.SalesReturns - summary.CashPurchases -
                          summary.SupplierPayments - summary.ExpenseVouchers + summary.DirectCashIn -
                          summary.DirectCashOut, 2)
    End Function

    Private Function GetScalarDecimal(cn As SqlConnection, sql As String, shiftId As Integer, Optional transaction As SqlTransaction = Nothing) As Decimal
        Using cmd As New SqlCommand(NormalizeArabicText(sql), cn, transaction)
            cmd.Parameters.AddWithValue("@ShiftID", shiftId)
            Dim result = cmd.ExecuteScalar()
            If result Is Nothing OrElse result Is DBNull.Value Then Return 0D
            Return Math.Round(Convert.ToDecimal(result), 2)
        End Using
    End Function

    ''' <summary>
    ''' Checks INFORMATION_SCHEMA.COLUMNS for a table and column pair, caching only positive answers
    ''' under a server|database|table|column key. A missing column is queried again on every call,
    ''' so one added later is picked up without a restart. The lookup matches TABLE_NAME without a
    ''' schema name.
    ''' </summary>
    Private Function TableHasColumn(cn As SqlConnection, tableName As String, columnName As String, Optional transaction As SqlTransaction = Nothing) As Boolean
        Dim key As String = cn.DataSource & "|" & cn.Database & "|" & tableName & "|" & columnName
        ' The cache is shared by all threads, so reads and writes take the same lock; the database
        ' query itself runs outside the lock.
        SyncLock _knownShiftColumns
            If _knownShiftColumns.Contains(key) Then Return True
        End SyncLock

        Using cmd As New SqlCommand("SELECT COUNT(1) FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME=@TableName AND COLUMN_NAME=@ColumnName", cn, transaction)
            cmd.Parameters.AddWithValue("@TableName", tableName)
            cmd.Parameters.AddWithValue("@ColumnName", columnName)
            Dim result As Boolean = Convert.ToInt32(cmd.ExecuteScalar()) > 0
            If result Then
                SyncLock _knownShiftColumns
                    _knownShiftColumns.Add(key)
                End SyncLock
            End If
            Return result
        End Using
    End Function

    Private Function GetShiftInvoiceMethodTotal(cn As SqlConnection, shiftId As Integer, paymentMethodCode As Integer, Optional transaction As SqlTransaction = Nothing) As Decimal
        Using cmd As New SqlCommand(ShiftInvoiceMethodTotalSql(cn, paymentMethodCode, transaction), cn, transaction)
            cmd.Parameters.AddWithValue("@ShiftID", shiftId)
            cmd.Parameters.AddWithValue("@PaymentMethodCode", paymentMethodCode)
            Dim result = cmd.ExecuteScalar()
            If result Is Nothing OrElse result Is DBNull.Value Then Return 0D
            Return Math.Round(Convert.ToDecimal(result), 2)
        End Using
    End Function

    ''' <summary>
    ''' Builds the SQL for one payment method's invoice total in the shift, skipping deleted
    ''' invoices (InvoiceStatus 2; a null status counts as not deleted). It adds three parts. First,
    ''' the method's own paid column. Second, for invoices where that column is 0 or less, the
    ''' Invoice_Payment rows classified as this method. Third, for invoices with neither, their
    ''' TotalPaid (or GrandTotal when TotalPaid is 0 or less) if the header code is this method.
    ''' </summary>
    Private Function ShiftInvoiceMethodTotalSql(cn As SqlConnection, paymentMethodCode As Integer, Optional transaction As SqlTransaction = Nothing) As String
        ' Each paid column is optional. When one is missing, the direct amount is the literal 0,
        ' so the first part sums to 0 and every invoice falls through to the payment-row and
        ' header parts.
        Dim hasCashPaid As Boolean = TableHasColumn(cn, "InvoiceInfo", "CashPaid", transaction)
        Dim hasHomeDeliveryPaid As Boolean = TableHasColumn(cn, "InvoiceInfo", "HomeDeliveryPaid", transaction)
        Dim hasVisaPaid As Boolean = TableHasColumn(cn, "InvoiceInfo", "VisaPaid", transaction)
        Dim hasCreditPaid As Boolean = TableHasColumn(cn, "InvoiceInfo", "CreditPaid", transaction)
        Dim hasContractPaid As Boolean = TableHasColumn(cn, "InvoiceInfo", "ContractPaid", transaction)
        Dim hasInstaPaid As Boolean = TableHasColumn(cn, "InvoiceInfo", "InstaPaid", transaction)
        Dim hasWalletPaid As Boolean = TableHasColumn(cn, "InvoiceInfo", "WalletPaid", transaction)

        ' Classifies a payment row. The row's own method code wins, then the invoice header's
        ' code, then the row's payment-mode text mapped to 1-7. The mixed label gives 8 and
        ' anything else gives 0, and neither 8 nor 0 matches a method total.
        Dim methodExpr As String =
            "CASE
    WHEN ISNULL(ip.PaymentMethodCode,0) > 0 THEN ISNULL(ip.PaymentMethodCode,0)
    WHEN ISNULL(ii.PaymentMethodCode,0) > 0 THEN ISNULL(ii.PaymentMethodCode,0)
    ELSE CASE
             WHEN LTRIM(RTRIM(ISNULL(ip.PaymentMode,N''))) IN (N'نقدا', N'نقدي', N'نقدى') THEN 1
             WHEN LTRIM(RTRIM(ISNULL(ip.PaymentMode,N''))) IN (N'توصيل منزلى', N'توصيل منزلي') THEN 2
             WHEN LTRIM(RTRIM(ISNULL(ip.PaymentMode,N''))) IN (N'فيزا', N'فيزا كارت', N'بطاقة إئتمان') THEN 3
             WHEN LTRIM(RTRIM(ISNULL(ip.PaymentMode,N''))) = N'أجل' THEN 4
             WHEN LTRIM(RTRIM(ISNULL(ip.PaymentMode,N''))) = N'تعاقد' THEN 5
             WHEN LTRIM(RTRIM(ISNULL(ip.PaymentMode,N''))) IN (N'انستاباي', N'انستاباى') THEN 6
             WHEN LTRIM(RTRIM(ISNULL(ip.PaymentMode,N''))) IN (N'محفظة', N'محفظة ') THEN 7
             WHEN LTRIM(RTRIM(ISNULL(ip.PaymentMode,N''))) = N'مختلط' THEN 8
             ELSE 0
         END
 END"
        methodExpr = NormalizeArabicText(methodExpr)

        Dim directAmountExpr As String = "0"
        Select Case paymentMethodCode
            Case 1
                If hasCashPaid Then directAmountExpr = "ISNULL(ii.CashPaid,0)"
            Case 2
                If hasHomeDeliveryPaid Then directAmountExpr = "ISNULL(ii.HomeDeliveryPaid,0)"
            Case 3
                If hasVisaPaid Then directAmountExpr = "ISNULL(ii.VisaPaid,0)"
            Case 4
                ' Credit and contract differ from the other methods. Without a positive CreditPaid
                ' (or ContractPaid), an invoice whose header code is 4 (or 5) still gets its
                ' GrandTotal as the direct amount, or its Balance when GrandTotal is 0 or less.
                ' Example: header code 4, CreditPaid 0, GrandTotal 0 and Balance 150 contribute
                ' 150 here, and because that is positive the invoice is excluded from the other
                ' two parts.
                If hasCreditPaid Then
                    directAmountExpr = "CASE WHEN ISNULL(ii.CreditPaid,0) > 0 THEN ISNULL(ii.CreditPaid,0) WHEN ISNULL(ii.PaymentMethodCode,0)=4 THEN CASE WHEN ISNULL(ii.GrandTotal,0) > 0 THEN ISNULL(ii.GrandTotal,0) ELSE ISNULL(ii.Balance,0) END ELSE 0 END"
                Else
                    directAmountExpr = "CASE WHEN ISNULL(ii.PaymentMethodCode,0)=4 THEN CASE WHEN ISNULL(ii.GrandTotal,0) > 0 THEN ISNULL(ii.GrandTotal,0) ELSE ISNULL(ii.Balance,0) END ELSE 0 END"
                End If
            Case 5
                If hasContractPaid Then
                    directAmountExpr = "CASE WHEN ISNULL(ii.ContractPaid,0) > 0 THEN ISNULL(ii.ContractPaid,0) WHEN ISNULL(ii.PaymentMethodCode,0)=5 THEN CASE WHEN ISNULL(ii.GrandTotal,0) > 0 THEN ISNULL(ii.GrandTotal,0) ELSE ISNULL(ii.Balance,0) END ELSE 0 END"
                Else
                    directAmountExpr = "CASE WHEN ISNULL(ii.PaymentMethodCode,0)=5 THEN CASE WHEN ISNULL(ii.GrandTotal,0) > 0 THEN ISNULL(ii.GrandTotal,0) ELSE ISNULL(ii.Balance,0) END ELSE 0 END"
                End If
            Case 6
                If hasInstaPaid Then directAmountExpr = "ISNULL(ii.InstaPaid,0)"
            Case 7
                If hasWalletPaid Then directAmountExpr = "ISNULL(ii.WalletPaid,0)"
        End Select

        ' Worked example for method 1 with CashPaid present. Invoice A has CashPaid 100 and adds
        ' 100 in the first part only. Invoice B has CashPaid 0 and payment rows coded 1 (60) and 3
        ' (40), and adds 60 in the second part. Invoice C has CashPaid 0, no payment rows, header
        ' code 1, TotalPaid 0 and GrandTotal 75, and adds 75 in the third part. Total: 235.
        Dim sql As String =
            "SELECT
    ISNULL((
        SELECT SUM(" & directAmountExpr & ")
        FROM dbo.InvoiceInfo ii
        WHERE ISNULL(ii.ShiftID,0)=@ShiftID
          AND ISNULL(ii.InvoiceStatus,1)<>2
    ),0)
    +
    ISNULL((
        SELECT SUM(ISNULL(ip.TotalPaid,0))
        FROM dbo.InvoiceInfo ii
        INNER JOIN dbo.Invoice_Payment ip ON ip.InvoiceID = ii.Inv_ID
        WHERE ISNULL(ii.ShiftID,0)=@ShiftID
          AND ISNULL(ii.InvoiceStatus,1)<>2
          AND (" & directAmountExpr & ") <= 0
          AND (" & methodExpr & ")=@PaymentMethodCode
    ),0)
    +
    ISNULL((
        SELECT SUM(
            CASE
                WHEN ISNULL(ii.TotalPaid,0) > 0 THEN ISNULL(ii.TotalPaid,0)
                ELSE ISNULL(ii.GrandTotal,0)
            END
        )
        FROM dbo.InvoiceInfo ii
        WHERE ISNULL(ii.ShiftID,0)=@ShiftID
          AND ISNULL(ii.InvoiceStatus,1)<>2
          AND (" & directAmountExpr & ") <= 0
          AND ISNULL(ii.PaymentMethodCode,0)=@PaymentMethodCode
          AND NOT EXISTS (
              SELECT 1
              FROM dbo.Invoice_Payment ip
                WHERE ip.InvoiceID = ii.Inv_ID
                  AND ABS(ISNULL(ip.TotalPaid,0)) > 0.0001
           )
     ),0)"

        Return NormalizeArabicText(sql)
    End Function

    ''' <summary>
    ''' Per-invoice detail for one payment method, using the same classification as
    ''' ShiftInvoiceMethodTotalSql row by row. The OUTER APPLY computes MethodAmount as the direct
    ''' paid column when positive, otherwise as matching payment rows plus the header fallback. Rows
    ''' are ordered by finalized time, then creation time, then invoice date, newest first. Both
    ''' user columns come from AccountingJournalHelper.DisplayEmployeeSql with serial-number
    ''' fallbacks.
    ''' </summary>
    Private Function GetShiftInvoiceMethodDetails(connectionString As String, shiftId As Integer, paymentMethodCode As Integer) As DataTable
        Dim table As New DataTable()
        If String.IsNullOrWhiteSpace(connectionString) OrElse shiftId <= 0 Then Return table

        Using cn As New SqlConnection(connectionString)
            cn.Open()

            ' These column checks and the directAmountExpr choice below repeat those in
            ' ShiftInvoiceMethodTotalSql. Both must stay in step, or the detail rows will no
            ' longer correspond to the breakdown amount.
            Dim hasCashPaid As Boolean = TableHasColumn(cn, "InvoiceInfo", "CashPaid")
            Dim hasHomeDeliveryPaid As Boolean = TableHasColumn(cn, "InvoiceInfo", "HomeDeliveryPaid")
            Dim hasVisaPaid As Boolean = TableHasColumn(cn, "InvoiceInfo", "VisaPaid")
            Dim hasCreditPaid As Boolean = TableHasColumn(cn, "InvoiceInfo", "CreditPaid")
            Dim hasContractPaid As Boolean = TableHasColumn(cn, "InvoiceInfo", "ContractPaid")
            Dim hasInstaPaid As Boolean = TableHasColumn(cn, "InvoiceInfo", "InstaPaid")
            Dim hasWalletPaid As Boolean = TableHasColumn(cn, "InvoiceInfo", "WalletPaid")

            Dim methodExpr As String =
                "CASE
    WHEN ISNULL(ip.PaymentMethodCode,0) > 0 THEN ISNULL(ip.PaymentMethodCode,0)
    WHEN ISNULL(ii.PaymentMethodCode,0) > 0 THEN ISNULL(ii.PaymentMethodCode,0)
    ELSE CASE
             WHEN LTRIM(RTRIM(ISNULL(ip.PaymentMode,N''))) IN (N'نقدا', N'نقدي', N'نقدى') THEN 1
             WHEN LTRIM(RTRIM(ISNULL(ip.PaymentMode,N''))) IN (N'توصيل منزلى', N'توصيل منزلي') THEN 2
             WHEN LTRIM(RTRIM(ISNULL(ip.PaymentMode,N''))) IN (N'فيزا', N'فيزا كارت', N'بطاقة إئتمان') THEN 3
             WHEN LTRIM(RTRIM(ISNULL(ip.PaymentMode,N''))) = N'أجل' THEN 4
             WHEN LTRIM(RTRIM(ISNULL(ip.PaymentMode,N''))) = N'تعاقد' THEN 5
             WHEN LTRIM(RTRIM(ISNULL(ip.PaymentMode,N''))) IN (N'انستاباي', N'انستاباى') THEN 6
             WHEN LTRIM(RTRIM(ISNULL(ip.PaymentMode,N''))) IN (N'محفظة', N'محفظة ') THEN 7
             WHEN LTRIM(RTRIM(ISNULL(ip.PaymentMode,N''))) = N'مختلط' THEN 8
             ELSE 0
         END
 END"
            methodExpr = NormalizeArabicText(methodExpr)

            Dim directAmountExpr As String = "0"
            Select Case paymentMethodCode
                Case 1
                    If hasCashPaid Then directAmountExpr = "ISNULL(ii.CashPaid,0)"
                Case 2
                    If hasHomeDeliveryPaid Then directAmountExpr = "ISNULL(ii.HomeDeliveryPaid,0)"
                Case 3
                    If hasVisaPaid Then directAmountExpr = "ISNULL(ii.VisaPaid,0)"
                Case 4
                    If hasCreditPaid Then
                        directAmountExpr = "CASE WHEN ISNULL(ii.CreditPaid,0) > 0 THEN ISNULL(ii.CreditPaid,0) WHEN ISNULL(ii.PaymentMethodCode,0)=4 THEN CASE WHEN ISNULL(ii.GrandTotal,0) > 0 THEN ISNULL(ii.GrandTotal,0) ELSE ISNULL(ii.Balance,0) END ELSE 0 END"
                    Else
                        directAmountExpr = "CASE WHEN ISNULL(ii.PaymentMethodCode,0)=4 THEN CASE WHEN ISNULL(ii.GrandTotal,0) > 0 THEN ISNULL(ii.GrandTotal,0) ELSE ISNULL(ii.Balance,0) END ELSE 0 END"
                    End If
                Case 5
                    If hasContractPaid Then
                        directAmountExpr = "CASE WHEN ISNULL(ii.ContractPaid,0) > 0 THEN ISNULL(ii.ContractPaid,0) WHEN ISNULL(ii.PaymentMethodCode,0)=5 THEN CASE WHEN ISNULL(ii.GrandTotal,0) > 0 THEN ISNULL(ii.GrandTotal,0) ELSE ISNULL(ii.Balance,0) END ELSE 0 END"
                    Else
                        directAmountExpr = "CASE WHEN ISNULL(ii.PaymentMethodCode,0)=5 THEN CASE WHEN ISNULL(ii.GrandTotal,0) > 0 THEN ISNULL(ii.GrandTotal,0) ELSE ISNULL(ii.Balance,0) END ELSE 0 END"
                    End If
                Case 6
                    If hasInstaPaid Then directAmountExpr = "ISNULL(ii.InstaPaid,0)"
                Case 7
                    If hasWalletPaid Then directAmountExpr = "ISNULL(ii.WalletPaid,0)"
            End Select

            ' The ABS > 0.0001 filter on MethodAmount drops invoices that carry no amount for this
            ' method. Customers without a match show the default cash-customer name.
            Dim sql As String =
                "SELECT ii.Inv_ID AS [م],
        LTRIM(RTRIM(ISNULL(ii.InvoiceNo,N''))) AS [رقم الفاتورة],
        CAST(ii.InvoiceDate AS DATETIME) AS [تاريخ الفاتورة],
        CAST(ISNULL(ii.CreatedAt, CAST(ii.InvoiceDate AS DATETIME)) AS DATETIME) AS [وقت الإنشاء],
        CAST(ISNULL(ii.FinalizedAt, ISNULL(ii.CreatedAt, CAST(ii.InvoiceDate AS DATETIME))) AS DATETIME) AS [وقت التقفيل],
        LTRIM(RTRIM(ISNULL(c.Name,N'عميل نقدي'))) AS [العميل],
        CAST(ISNULL(ii.GrandTotal,0) AS DECIMAL(18,2)) AS [الإجمالي],
        CAST(ISNULL(calc.MethodAmount,0) AS DECIMAL(18,2)) AS [القيمة],
        " & AccountingJournalHelper.DisplayEmployeeSql(connectionString, "InvoiceInfo", "ii", "ByEmployeeID", "LTRIM(RTRIM(ISNULL(ii.EmployeeSerial,N'')))") & " AS [المستخدم],
        " & AccountingJournalHelper.DisplayEmployeeSql(connectionString, "InvoiceInfo", "ii", "FinalizedByEmployeeID", "LTRIM(RTRIM(ISNULL(ii.FinalizedByEmployeeSerial, ISNULL(ii.EmployeeSerial,N''))))") & " AS [مستخدم التقفيل]
 FROM dbo.InvoiceInfo ii
 LEFT JOIN dbo.Customer c ON c.ID = ii.CustomerID
 OUTER APPLY
 (
     SELECT CAST(
         CASE
             WHEN (" & directAmountExpr & ") > 0 THEN (" & directAmountExpr & ")
             ELSE
                 ISNULL((
                     SELECT SUM(ISNULL(ip.TotalPaid,0))
                     FROM dbo.Invoice_Payment ip
                     WHERE ip.InvoiceID = ii.Inv_ID
                       AND (" & methodExpr & ") = @PaymentMethodCode
                 ),0)
                 +
                 CASE
                     WHEN ISNULL(ii.PaymentMethodCode,0)=@PaymentMethodCode
                      AND NOT EXISTS (
                          SELECT 1
                          FROM dbo.Invoice_Payment ip
                          WHERE ip.InvoiceID = ii.Inv_ID
                            AND ABS(ISNULL(ip.TotalPaid,0)) > 0.0001
                      )
                     THEN CASE
                              WHEN ISNULL(ii.TotalPaid,0) > 0 THEN ISNULL(ii.TotalPaid,0)
                              ELSE ISNULL(ii.GrandTotal,0)
                          END
                     ELSE 0
                 END
         END AS DECIMAL(18,4)
     ) AS MethodAmount
 ) calc
 WHERE ISNULL(ii.ShiftID,0)=@ShiftID
   AND ISNULL(ii.InvoiceStatus,1)<>2
   AND ABS(ISNULL(calc.MethodAmount,0)) > 0.0001
 ORDER BY ISNULL(ii.FinalizedAt, ISNULL(ii.CreatedAt, CAST(ii.InvoiceDate AS DATETIME))) DESC, ii.Inv_ID DESC"

            Using cmd As New SqlCommand(NormalizeArabicText(sql), cn)
                cmd.Parameters.AddWithValue("@ShiftID", shiftId)
                cmd.Parameters.AddWithValue("@PaymentMethodCode", paymentMethodCode)
                Using da As New SqlDataAdapter(cmd)
                    da.Fill(table)
                End Using
            End Using
        End Using

        Return table
    End Function

    Private Function GetShiftSalesReturnDetails(connectionString As String, shiftId As Integer, cashPointId As Integer?, Optional category As Integer = 0) As DataTable
        Dim sql As String = "SELECT sr.SR_ID AS [م],
        LTRIM(RTRIM(ISNULL(sr.SRNo,N''))) AS [رقم المرتجع],
        LTRIM(RTRIM(ISNULL(ii.InvoiceNo,N''))) AS [رقم الفاتورة],
        CAST(sr.[Date] AS DATETIME) AS [التاريخ],
        LTRIM(RTRIM(ISNULL(c.Name,N''))) AS [العميل],
        CAST(ISNULL(sr.GrandTotal,0) AS DECIMAL(18,2)) AS [القيمة],
        LTRIM(RTRIM(ISNULL(sr.PaymentMode,N''))) AS [طريقة دفع الفاتورة],
        LTRIM(RTRIM(ISNULL(sr.FinanceAccountName,N''))) AS [صُرف من],
        " & AccountingJournalHelper.DisplayEmployeeSql(connectionString, "SalesReturn", "sr", "ByEmployeeID", "LTRIM(RTRIM(ISNULL(sr.EmployeeSerial,N'')))") & " AS [المستخدم],
        LTRIM(RTRIM(ISNULL(sr.DeviceName,N''))) AS [الجهاز]
 FROM dbo.SalesReturn sr
 LEFT JOIN dbo.InvoiceInfo ii ON ii.Inv_ID = sr.SalesID
 LEFT JOIN dbo.Customer c ON c.ID = ii.CustomerID
 WHERE ISNULL(sr.ShiftID,0)=@ShiftID
   AND " & If(category >= 2,
       OtherReturnPredicate(category, "sr."),
       ReturnDrawerPredicate("sr.") & " AND LTRIM(RTRIM(ISNULL(sr.PaymentMode,N''))) " & If(category = 0, "NOT IN", "IN") & " (N'فيزا', N'فيزا كارت', N'بطاقة إئتمان')") & "
 ORDER BY sr.[Date] DESC, sr.SR_ID DESC"
        Return FillPosShiftDetailTable(connectionString, sql,
                                       Sub(cmd)
                                           cmd.Parameters.AddWithValue("@ShiftID", shiftId)
                                           cmd.Parameters.AddWithValue("@PosPointType", 1)
                                           cmd.Parameters.AddWithValue("@CashPointID", If(cashPointId.HasValue, cashPointId.Value, 0))
                                       End Sub)
    End Function

    ''' <summary>
    ''' Uses the same filter as ShiftPurchaseReturnCashSql under the pr. alias, so the listed rows
    ''' are the ones summed as purchase returns. The purchase invoice and supplier come from left
    ''' joins and may be blank.
    ''' </summary>
    Private Function GetShiftPurchaseReturnDetails(connectionString As String, shiftId As Integer, cashPointId As Integer?) As DataTable
        Dim sql As String = "SELECT pr.PR_ID AS [م],
        LTRIM(RTRIM(ISNULL(pr.PRNo,N''))) AS [رقم المرتجع],
        LTRIM(RTRIM(ISNULL(st.InvoiceNo,N''))) AS [رقم فاتورة الشراء],
        CAST(pr.[Date] AS DATETIME) AS [التاريخ],
        LTRIM(RTRIM(ISNULL(sup.Name,N''))) AS [المورد],
        CAST(ISNULL(pr.GrandTotal,0) AS DECIMAL(18,2)) AS [القيمة],
        " & AccountingJournalHelper.DisplayEmployeeSql(connectionString, "PurchaseReturn", "pr", "ByEmployeeID", "LTRIM(RTRIM(ISNULL(pr.EmployeeSerial,N'')))") & " AS [المستخدم]
 FROM dbo.PurchaseReturn pr
 LEFT JOIN dbo.Stock st ON st.ST_ID = pr.PurchaseID
 LEFT JOIN dbo.Supplier sup ON sup.ID = st.SupplierID
 WHERE ISNULL(pr.ShiftID,0)=@ShiftID
   AND LTRIM(RTRIM(ISNULL(pr.PaymentMode,N''))) IN (N'', N'نقدا', N'نقدي', N'نقدى')
   AND (
         ISNULL(pr.FinanceAccountType, -1) = -1
         OR (
             ISNULL(pr.FinanceAccountType, -1) = @PosPointType
             AND (
                 @CashPointID <= 0
                 OR ISNULL(pr.FinanceAccountID,0) = @CashPointID
             )
         )
       )
 ORDER BY pr.[Date] DESC, pr.PR_ID DESC"
        Return FillPosShiftDetailTable(connectionString, sql,
                                       Sub(cmd)
                                           cmd.Parameters.AddWithValue("@ShiftID", shiftId)
                                           cmd.Parameters.AddWithValue("@PosPointType", 1)
                                           cmd.Parameters.AddWithValue("@CashPointID", If(cashPointId.HasValue, cashPointId.Value, 0))
                                       End Sub)
    End Function

    ''' <summary>
    ''' Cash customer receipts from Payment_2, the rows summed as customer receipts. Customers are
    ''' joined on trimmed CustomerID text, not a numeric id.
    ''' </summary>
    Private Function GetShiftCustomerReceiptDetails(connectionString As String, shiftId As Integer) As DataTable
        Dim sql As String = "SELECT p2.TC_ID AS [م],
        LTRIM(RTRIM(ISNULL(p2.TransactionID,N''))) AS [رقم السند],
        CAST(p2.[Date] AS DATETIME) AS [التاريخ],
        LTRIM(RTRIM(ISNULL(c.Name,N''))) AS [العميل],
        LTRIM(RTRIM(ISNULL(p2.PaymentMode,N''))) AS [طريقة السداد],
        CAST(ISNULL(p2.Amount,0) AS DECIMAL(18,2)) AS [القيمة],
        LTRIM(RTRIM(ISNULL(p2.Remarks,N''))) AS [الملاحظات],
        " & AccountingJournalHelper.DisplayEmployeeSql(connectionString, "Payment_2", "p2", "ByEmployeeID", "LTRIM(RTRIM(ISNULL(p2.EmployeeSerial,N'')))") & " AS [المستخدم]
 FROM dbo.Payment_2 p2
 LEFT JOIN dbo.Customer c ON LTRIM(RTRIM(ISNULL(c.CustomerID,N''))) = LTRIM(RTRIM(ISNULL(p2.CustomerID,N'')))
 WHERE ISNULL(p2.ShiftID,0)=@ShiftID
   AND LTRIM(RTRIM(ISNULL(p2.PaymentMode,N''))) IN (N'نقدا', N'نقدي', N'نقدى')
 ORDER BY p2.[Date] DESC, p2.TC_ID DESC"
        Return FillPosShiftDetailTable(connectionString, sql,
                                       Sub(cmd)
                                           cmd.Parameters.AddWithValue("@ShiftID", shiftId)
                                       End Sub)
    End Function

    ''' <summary>
    ''' Opens a short connection just to build the drawer filter, because
    ''' CashPurchasePaidFromDrawerFilter needs TableHasColumn on a live connection. The summary
    ''' applies the same filter, so the listed rows correspond to the cash purchase total.
    ''' </summary>
    Private Function GetShiftCashPurchaseDetails(connectionString As String, shiftId As Integer, cashPointId As Integer) As DataTable
        Dim drawerFilter As String = ""
        If Not String.IsNullOrWhiteSpace(connectionString) Then
            Using cn As New SqlConnection(connectionString)
                cn.Open()
                drawerFilter = CashPurchasePaidFromDrawerFilter(cn, cashPointId, "st.")
            End Using
        End If
        Dim sql As String = "SELECT st.ST_ID AS [م],
        LTRIM(RTRIM(ISNULL(st.InvoiceNo,N''))) AS [رقم الفاتورة],
        CAST(st.[Date] AS DATETIME) AS [التاريخ],
        LTRIM(RTRIM(ISNULL(sup.Name,N''))) AS [المورد],
        CAST(ISNULL(st.TotalPayment,0) AS DECIMAL(18,2)) AS [القيمة],
        " & AccountingJournalHelper.DisplayEmployeeSql(connectionString, "Stock", "st", "ByEmployeeID", "LTRIM(RTRIM(ISNULL(st.EmployeeSerial,N'')))") & " AS [المستخدم]
 FROM dbo.Stock st
 LEFT JOIN dbo.Supplier sup ON sup.ID = st.SupplierID
 WHERE ISNULL(st.ShiftID,0)=@ShiftID
   AND ISNULL(st.IsDeleted,0)=0
   AND ISNULL(st.IsSuspended,0)=0
   AND LTRIM(RTRIM(ISNULL(st.PurchaseType,N''))) = N'كاش'" & drawerFilter & "
 ORDER BY st.[Date] DESC, st.ST_ID DESC"
        Return FillPosShiftDetailTable(connectionString, sql,
                                       Sub(cmd)
                                           cmd.Parameters.AddWithValue("@ShiftID", shiftId)
                                       End Sub)
    End Function

    ''' <summary>
    ''' Cash supplier payments from dbo.Payment, the same rows the summary subtracts as supplier
    ''' payments.
    ''' </summary>
    Private Function GetShiftSupplierPaymentDetails(connectionString As String, shiftId As Integer) As DataTable
        Dim sql As String = "SELECT p.T_ID AS [م],
        LTRIM(RTRIM(ISNULL(p.TransactionID,N''))) AS [رقم السند],
        CAST(p.[Date] AS DATETIME) AS [التاريخ],
        LTRIM(RTRIM(ISNULL(sup.Name,N''))) AS [المورد],
        LTRIM(RTRIM(ISNULL(p.PaymentMode,N''))) AS [طريقة السداد],
        CAST(ISNULL(p.Amount,0) AS DECIMAL(18,2)) AS [القيمة],
        LTRIM(RTRIM(ISNULL(p.Remarks,N''))) AS [الملاحظات],
        " & AccountingJournalHelper.DisplayEmployeeSql(connectionString, "Payment", "p", "ByEmployeeID", "LTRIM(RTRIM(ISNULL(p.EmployeeSerial,N'')))") & " AS [المستخدم]
 FROM dbo.Payment p
 LEFT JOIN dbo.Supplier sup ON sup.ID = p.SupplierID
 WHERE ISNULL(p.ShiftID,0)=@ShiftID
   AND LTRIM(RTRIM(ISNULL(p.PaymentMode,N''))) IN (N'نقدا', N'نقدي', N'نقدى')
 ORDER BY p.[Date] DESC, p.T_ID DESC"
        Return FillPosShiftDetailTable(connectionString, sql,
                                       Sub(cmd)
                                           cmd.Parameters.AddWithValue("@ShiftID", shiftId)
                                       End Sub)
    End Function

    ''' <summary>
    ''' Every voucher tagged with the shift, whatever its payment mode, matching the expense voucher
    ''' total.
    ''' </summary>
    Private Function GetShiftExpenseVoucherDetails(connectionString As String, shiftId As Integer) As DataTable
        Dim sql As String = "SELECT v.ID AS [م],
        LTRIM(RTRIM(ISNULL(v.VoucherNo,N''))) AS [رقم السند],
        CAST(v.[Date] AS DATETIME) AS [التاريخ],
        LTRIM(RTRIM(ISNULL(v.Name,N''))) AS [الاسم],
        LTRIM(RTRIM(ISNULL(v.Details,N''))) AS [البيان],
        CAST(ISNULL(v.GrandTotal,0) AS DECIMAL(18,2)) AS [القيمة],
        " & AccountingJournalHelper.DisplayEmployeeSql(connectionString, "Voucher", "v", "ByEmployeeID", "LTRIM(RTRIM(ISNULL(v.EmployeeSerial,N'')))") & " AS [المستخدم]
 FROM dbo.Voucher v
 WHERE ISNULL(v.ShiftID,0)=@ShiftID
 ORDER BY v.[Date] DESC, v.ID DESC"
        Return FillPosShiftDetailTable(connectionString, sql,
                                       Sub(cmd)
                                           cmd.Parameters.AddWithValue("@ShiftID", shiftId)
                                       End Sub)
    End Function

    ''' <summary>
    ''' Every discount notice in Payment_3 tagged with the shift. Customers are joined on trimmed
    ''' CustomerID text.
    ''' </summary>
    Private Function GetShiftDiscountNoticeDetails(connectionString As String, shiftId As Integer) As DataTable
        Dim sql As String = "SELECT p3.TCD_ID AS [م],
        LTRIM(RTRIM(ISNULL(p3.TransactionID,N''))) AS [رقم الإشعار],
        CAST(p3.[Date] AS DATETIME) AS [التاريخ],
        LTRIM(RTRIM(ISNULL(c.Name,N''))) AS [العميل],
        CAST(ISNULL(p3.Amount,0) AS DECIMAL(18,2)) AS [القيمة],
        LTRIM(RTRIM(ISNULL(p3.Remarks,N''))) AS [الملاحظات],
        " & AccountingJournalHelper.DisplayEmployeeSql(connectionString, "Payment_3", "p3", "ByEmployeeID", "LTRIM(RTRIM(ISNULL(p3.EmployeeSerial,N'')))") & " AS [المستخدم]
 FROM dbo.Payment_3 p3
 LEFT JOIN dbo.Customer c ON LTRIM(RTRIM(ISNULL(c.CustomerID,N''))) = LTRIM(RTRIM(ISNULL(p3.CustomerID,N'')))
 WHERE ISNULL(p3.ShiftID,0)=@ShiftID
 ORDER BY p3.[Date] DESC, p3.TCD_ID DESC"
        Return FillPosShiftDetailTable(connectionString, sql,
                                       Sub(cmd)
                                           cmd.Parameters.AddWithValue("@ShiftID", shiftId)
                                       End Sub)
    End Function

    ''' <summary>
    ''' Lists FinanceMovement rows into (isInbound) or out of the cash point for the shift; the
    ''' point-of-sale side is found by the POS_POINT type key and the entity id. Outbound rows get
    ''' the counted cash purchase exclusion, so movements already represented by a cash purchase in
    ''' the shift are not listed. A cash point id of 0 matches only movements whose entity id is 0
    ''' or null.
    ''' </summary>
    Private Function GetShiftDirectMovementDetails(connectionString As String, shiftId As Integer, cashPointId As Integer, isInbound As Boolean) As DataTable
        Dim countedPurchaseWhere As String = ""
        If Not isInbound AndAlso Not String.IsNullOrWhiteSpace(connectionString) Then
            Using cn As New SqlConnection(connectionString)
                cn.Open()
                countedPurchaseWhere = GetCountedCashPurchaseExclusion(cn)
            End Using
        End If

        Dim sql As String
        If isInbound Then
            sql = "SELECT fm.MovementID AS [م],
        CAST(fm.MovementDate AS DATETIME) AS [التاريخ],
        LTRIM(RTRIM(ISNULL(fm.FromEntityName,N''))) AS [من],
        LTRIM(RTRIM(ISNULL(fm.ToEntityName,N''))) AS [إلى],
        LTRIM(RTRIM(ISNULL(fm.Reason,N''))) AS [السبب],
        CAST(ISNULL(fm.Amount,0) AS DECIMAL(18,2)) AS [القيمة],
        LTRIM(RTRIM(ISNULL(fm.Notes,N''))) AS [الملاحظات],
        LTRIM(RTRIM(ISNULL(fm.CreatedByUserName,N''))) AS [المستخدم]
 FROM dbo.FinanceMovement fm
 WHERE ISNULL(fm.ShiftID,0)=@ShiftID
   AND UPPER(LTRIM(RTRIM(ISNULL(fm.ToTypeKey,N''))))='POS_POINT'
   AND ISNULL(fm.ToEntityID,0)=@CashPointID
 ORDER BY fm.MovementDate DESC, fm.MovementID DESC"
        Else
            sql = "SELECT fm.MovementID AS [م],
        CAST(fm.MovementDate AS DATETIME) AS [التاريخ],
        LTRIM(RTRIM(ISNULL(fm.FromEntityName,N''))) AS [من],
        LTRIM(RTRIM(ISNULL(fm.ToEntityName,N''))) AS [إلى],
        LTRIM(RTRIM(ISNULL(fm.Reason,N''))) AS [السبب],
        CAST(ISNULL(fm.Amount,0) AS DECIMAL(18,2)) AS [القيمة],
        LTRIM(RTRIM(ISNULL(fm.Notes,N''))) AS [الملاحظات],
        LTRIM(RTRIM(ISNULL(fm.CreatedByUserName,N''))) AS [المستخدم]
 FROM dbo.FinanceMovement fm
 WHERE ISNULL(fm.ShiftID,0)=@ShiftID
   AND UPPER(LTRIM(RTRIM(ISNULL(fm.FromTypeKey,N''))))='POS_POINT'
   AND ISNULL(fm.FromEntityID,0)=@CashPointID
 " & countedPurchaseWhere & "
 ORDER BY fm.MovementDate DESC, fm.MovementID DESC"
        End If
        Return FillPosShiftDetailTable(connectionString, sql,
                                       Sub(cmd)
                                           cmd.Parameters.AddWithValue("@ShiftID", shiftId)
                                           cmd.Parameters.AddWithValue("@CashPointID", cashPointId)
                                       End Sub)
    End Function

    ''' <summary>
    ''' Returns 0 without querying when there is no cash point, consistent with GetPosShiftSummary
    ''' skipping these sub-queries.
    ''' </summary>
    Private Function GetDirectShiftMovementSum(cn As SqlConnection, shiftId As Integer, cashPointId As Integer, isInbound As Boolean, Optional transaction As SqlTransaction = Nothing) As Decimal
        If cashPointId <= 0 Then Return 0D

        Using cmd As New SqlCommand(ShiftDirectMovementSql(cn, isInbound, transaction), cn, transaction)
            cmd.Parameters.AddWithValue("@ShiftID", shiftId)
            cmd.Parameters.AddWithValue("@CashPointID", cashPointId)
            Dim result = cmd.ExecuteScalar()
            If result Is Nothing OrElse result Is DBNull.Value Then Return 0D
            Return Math.Round(Convert.ToDecimal(result), 2)
        End Using
    End Function

    ''' <summary>
    ''' The outbound form aliases the table as fm because GetCountedCashPurchaseExclusion refers to
    ''' fm.MovementID; the inbound form needs no alias. UPPER on the trimmed type key makes the
    ''' POS_POINT match case-insensitive.
    ''' </summary>
    Private Function ShiftDirectMovementSql(cn As SqlConnection, isInbound As Boolean, Optional transaction As SqlTransaction = Nothing) As String
        If isInbound Then
            Return "SELECT ISNULL(SUM(ISNULL(Amount,0)),0)
 FROM dbo.FinanceMovement
 WHERE ISNULL(ShiftID,0)=@ShiftID
   AND UPPER(LTRIM(RTRIM(ISNULL(ToTypeKey,''))))='POS_POINT'
   AND ISNULL(ToEntityID,0)=@CashPointID"
        End If

        Return "SELECT ISNULL(SUM(ISNULL(Amount,0)),0)
 FROM dbo.FinanceMovement fm
 WHERE ISNULL(fm.ShiftID,0)=@ShiftID
   AND UPPER(LTRIM(RTRIM(ISNULL(fm.FromTypeKey,''))))='POS_POINT'
   AND ISNULL(fm.FromEntityID,0)=@CashPointID
 " & GetCountedCashPurchaseExclusion(cn, transaction)
    End Function

    ''' <summary>
    ''' Limits cash purchases to those paid from this drawer: a Stock row with no FinanceAccountID,
    ''' or with this cash point's id, passes. The filter is empty when there is no cash point or
    ''' Stock lacks the column, and then every cash purchase of the shift counts. tableAlias must
    ''' include its trailing dot or be empty.
    ''' </summary>
    Private Function CashPurchasePaidFromDrawerFilter(cn As SqlConnection, cashPointId As Integer, tableAlias As String, Optional transaction As SqlTransaction = Nothing) As String
        If cashPointId <= 0 OrElse Not TableHasColumn(cn, "Stock", "FinanceAccountID", transaction) Then Return ""
        ' The Integer id is formatted into the SQL text instead of being bound. This lets the
        ' fragment be appended to queries that declare no parameter for it.
        Return " AND (" & tableAlias & "FinanceAccountID IS NULL OR " & tableAlias & "FinanceAccountID = " & cashPointId & ")"
    End Function

    ''' <summary>
    ''' Excludes an outbound movement when a counted Stock purchase (live, cash type, same shift)
    ''' points to it through FinanceMovementID. Such purchases are already subtracted as cash
    ''' purchases, so without the exclusion the same money would leave expected cash twice. The
    ''' fragment is empty when Stock has no FinanceMovementID column.
    ''' </summary>
    Private Function GetCountedCashPurchaseExclusion(cn As SqlConnection, Optional transaction As SqlTransaction = Nothing) As String
        ' The caller's query must alias FinanceMovement as fm.
        If Not TableHasColumn(cn, "Stock", "FinanceMovementID", transaction) Then Return ""
        Return "AND NOT EXISTS (
 SELECT 1 FROM dbo.Stock st
 WHERE st.FinanceMovementID = fm.MovementID
   AND ISNULL(st.ShiftID,0)=@ShiftID
   AND ISNULL(st.IsDeleted,0)=0
   AND ISNULL(st.IsSuspended,0)=0
   AND LTRIM(RTRIM(ISNULL(st.PurchaseType,N''))) = N'كاش'
 )"
    End Function

    ''' <summary>
    ''' Shared runner for the detail queries. It normalizes the SQL, lets the caller bind
    ''' parameters, and fills a new table whose columns come from the query aliases. Database errors
    ''' propagate to the caller.
    ''' </summary>
    Private Function FillPosShiftDetailTable(connectionString As String, sql As String, configureCommand As Action(Of SqlCommand)) As DataTable
        Dim table As New DataTable()
        If String.IsNullOrWhiteSpace(connectionString) Then Return table

        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlCommand(NormalizeArabicText(sql), cn)
                If configureCommand IsNot Nothing Then configureCommand(cmd)
                Using da As New SqlDataAdapter(cmd)
                    da.Fill(table)
                End Using
            End Using
        End Using

        Return table
    End Function

    ''' <summary>
    ''' Rounds with Math.Round and formats with two decimals. Decimal rounding sends halves to the
    ''' even digit: 12.345 shows as 12.34 and 12.355 as 12.36.
    ''' </summary>
    Private Sub AddBreakdownValueRow(table As DataTable, movement As String, amount As Decimal)
        AddBreakdownTextRow(table, movement, Math.Round(amount, 2).ToString("0.00"))
    End Sub

    ''' <summary>
    ''' The separator text starts with a dash, which IsPosShiftBreakdownMovementSeparator relies on.
    ''' </summary>
    Private Sub AddBreakdownSeparatorRow(table As DataTable)
        AddBreakdownTextRow(table, "--------------------", "--------------------")
    End Sub

    Private Sub AddBreakdownTextRow(table As DataTable, movement As String, amount As String)
        Dim row As DataRow = table.NewRow()
        row("Movement") = NormalizeArabicText(movement)
        row("Amount") = NormalizeArabicText(amount)
        table.Rows.Add(row)
    End Sub

    ''' <summary>
    ''' Trims and caps the text to the column length; an empty result is stored as NULL rather than
    ''' an empty string.
    ''' </summary>
    Private Function DbValueOrText(value As String, maxLength As Integer) As Object
        Dim text As String = LimitText(If(value, "").Trim(), maxLength)
        If text = "" Then Return DBNull.Value
        Return text
    End Function

    ''' <summary>
    ''' Cuts the text at maxLength characters; Nothing becomes an empty string.
    ''' </summary>
    Private Function LimitText(value As String, maxLength As Integer) As String
        Dim text As String = If(value, "")
        If text.Length <= maxLength Then Return text
        Return text.Substring(0, maxLength)
    End Function

    ''' <summary>
    ''' Repairs Arabic text decoded with the wrong encoding. When LooksLikeArabicMojibake flags a
    ''' string, it is turned back into bytes with code page 1256 and decoded as UTF-8. If that
    ''' produces the Unicode replacement character U+FFFD, or the encoding is unavailable, the
    ''' original text is kept. Text that is not flagged is returned as it is.
    ''' </summary>
    Private Function NormalizeArabicText(value As String) As String
        Dim text As String = If(value, "")
        If text = "" Then Return ""
        If Not LooksLikeArabicMojibake(text) Then Return text

        Try
            Dim win1256 = System.Text.Encoding.GetEncoding(1256)
            Dim bytes = win1256.GetBytes(text)
            Dim decoded = System.Text.Encoding.UTF8.GetString(bytes)
            If decoded.Contains(ChrW(65533)) Then Return text
            Return decoded
        Catch
            Return text
        End Try
    End Function

    ''' <summary>
    ''' Heuristic check. It returns True when the text contains any of a fixed set of marker
    ''' characters. It also returns True when two particular characters occur at least 3 times and
    ''' make up more than a quarter of the length. Example: a 20-character string with 6 such
    ''' characters is flagged (6 &gt; 20 \ 4 = 5), while one with 5 is not.
    ''' </summary>
    Private Function LooksLikeArabicMojibake(value As String) As Boolean
        If String.IsNullOrEmpty(value) Then Return False
        If value.Contains(ChrW(1570)) OrElse value.Contains(ChrW(226)) OrElse
           value.Contains(ChrW(8364)) OrElse value.Contains(ChrW(162)) OrElse
           value.Contains(ChrW(1681)) Then
            Return True
        End If

        Dim arabicCarrierCount As Integer = 0
        For Each ch In value
            If ch = ChrW(1591) OrElse ch = ChrW(1592) Then
                arabicCarrierCount += 1
            End If
        Next

        Return arabicCarrierCount >= 3 AndAlso arabicCarrierCount > value.Length \ 4
    End Function

    ''' <summary>
    ''' True for SqlException numbers on a fixed list treated as connection-level failures, or for
    ''' messages containing one of three connection error phrases. In this module it only selects
    ''' the wording of the schema error message.
    ''' </summary>
    Private Function IsSqlConnectionFailure(ex As Exception) As Boolean
        Dim sqlEx = TryCast(ex, SqlException)
        If sqlEx IsNot Nothing Then
            Select Case sqlEx.Number
                Case -1, 2, 53, 40, 233, 18456, 26, 4060
                    Return True
            End Select
        End If

        Dim message As String = ex.Message
        If message Is Nothing Then message = ""

        Return message.IndexOf("Named Pipes Provider", StringComparison.OrdinalIgnoreCase) >= 0 OrElse
               message.IndexOf("server was not found", StringComparison.OrdinalIgnoreCase) >= 0 OrElse
               message.IndexOf("could not open a connection to sql server", StringComparison.OrdinalIgnoreCase) >= 0
    End Function

End Module
