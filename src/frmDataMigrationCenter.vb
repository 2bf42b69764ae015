' Partial designer-generated half of a Windows Forms screen that moves data from two differently
' laid-out source databases into this program. It holds the screen's controls, the busy flag and
' Rx item list, and constants for source table and view names, target entity labels,
' opening-balance labels, batch sizes, timeouts and barcode and unit rules. Its Dispose override
' releases the designer component container before the base form's own cleanup.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmDataMigrationCenter
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets other members of the partial class bind to these controls' events with
    ''' Handles clauses.
    ''' </summary>
    Friend WithEvents btnStartMigration As System.Windows.Forms.Button
    Friend WithEvents btnPreviewMigration As System.Windows.Forms.Button
    Friend WithEvents progressMigration As System.Windows.Forms.ProgressBar
    Friend WithEvents txtExecutionLog As System.Windows.Forms.TextBox
    Friend WithEvents lblExecutionLog As System.Windows.Forms.Label

    ''' <summary>
    ''' Fixed key used to store and retrieve the Rx settings, so renaming it would leave earlier
    ''' saved values unreachable.
    ''' </summary>
    Private Const RxSettingsKey As String = "frmDataMigrationCenter.rx"
    Private _rxItems As List(Of RxItem)
    Private Const GeniusNamesInsertBatchSize As Integer = 200
    ''' <summary>
    ''' SQL text that builds a normalized product key from p.ProductCode. A null code becomes empty,
    ''' outer blanks are trimmed, and spaces, tab, line feed and carriage return are removed before
    ''' uppercasing. For example, " ab 12" followed by a tab becomes "AB12", cast to NVARCHAR(100).
    ''' </summary>
    Private Const GeniusBarcodesProductKeySql As String = "CAST(UPPER(REPLACE(REPLACE(REPLACE(REPLACE(LTRIM(RTRIM(ISNULL(p.ProductCode, N''))), N' ', N''), CHAR(9), N''), CHAR(10), N''), CHAR(13), N'')) AS NVARCHAR(100))"
    ''' <summary>
    ''' Busy flag for a migration in progress; it is plain form state, not a lock.
    ''' </summary>
    Private _migrationRunning As Boolean
    Private Const TargetEntityAccountingStart As String = "بدء المحاسبة المؤقتة بعد النقل"
    Private Const SourceItemsTableName As String = "Item_Catalog"
    Private Const SourceItemNamesTableName As String = "cat_n"
    Private Const MigrationStockNoCodeLabel As String = "(صنف بدون كود)"
    Private Const SourceUnitsTableName As String = "Units"
    Private Const SourceScientificGroupsTableName As String = "Scientific_Groups"
    Private Const SourceUsageGroupsTableName As String = "Usage_Causes"
    Private Const SourceItemFormatsTableName As String = "Item_Formats"
    Private Const SourceItemOriginsTableName As String = "Item_Origins"
    Private Const SourceCustomersTableName As String = "Customer"
    Private Const SourceStoresTableName As String = "Store"
    Private Const SourceStockBalanceTableName As String = "Item_Class_Store"
    Private Const SourceVendorsTableName As String = "Vendor"
    Private Const SourcePharmacyInfoTableName As String = "Ph_info"
    Private Const SourceProgram2CompanyInfoTableName As String = "co_inf"
    Private Const SourceProducerCompaniesTableName As String = "Company"
    Private Const SourceProgram2ProducerCompaniesTableName As String = "Companys"
    Private Const SourceItemObjectsTableName As String = "Item_Objects"
    Private Const SourceProgram2ItemsTableName As String = "Products"
    Private Const SourceProgram2UnitsTableName As String = "Product_units"
    Private Const SourceProgram2CustomersTableName As String = "Customer"
    Private Const SourceProgram2StoresTableName As String = "Stores"
    Private Const SourceProgram2StockBalanceTableName As String = "Branches_Product_Amount"
    Private Const SourceProgram2FallbackStockMovementTableName As String = "Product_Amount_change"
    Private Const SourceProgram2VendorsTableName As String = "Vendor"
    Private Const SourceProgram2ProductDescriptionTableName As String = "Product_description"
    Private Const SourceCustomerCurrentBalanceViewName As String = "v_CustTransClass"
    Private Const MigrationOpeningStockReferenceNo As String = "DATA-MIGRATION-OPENING"
    Private Const MigrationOpeningStockReason As String = "رصيد افتتاحي محول من شاشة التحويل"
    Private Const MigrationOpeningStockLedgerLabel As String = "رصيد افتتاحي مخزون"
    Private Const MigrationOpeningStockDebitName As String = "مخزون أول المدة"
    Private Const MigrationOpeningStockCreditName As String = "مقابل مخزون أول المدة"
    Private Const CustomerOpeningBalanceLedgerLabel As String = "الرصيد الافتتاحي"
    Private Const MigrationCustomerCurrentBalanceManualReference As String = "رصيد العملاء الحالي محول من شاشة التحويل"
    Private Const DefaultImportedCategoryName As String = "أصناف محولة"
    Private Const ImportedDrugCategoryName As String = "دواء"
    Private Const ImportedNonDrugCategoryName As String = "غير دواء"
    Private Const TargetEntityCompanyProfile As String = "بيانات الشركة"
    Private Const TargetEntityWarehouses As String = "المخازن"
    Private Const TargetEntityUnits As String = "الوحدات"
    Private Const TargetEntityMainCategories As String = "الفئات الرئيسية"
    Private Const TargetEntitySubCategories As String = "الفئات الفرعية"
    Private Const TargetEntityProducts As String = "الأصناف"
    Private Const TargetEntityOpeningBalances As String = "الأرصدة الافتتاحية"
    Private Const TargetEntityOpeningStockByExpiry As String = "أرصدة المخزون بتاريخ الصلاحية"
    Private Const TargetEntityCustomerPaymentsOnly As String = "طرق دفع العملاء (برنامج 1)"
    Private Const TargetEntityCustomers As String = "العملاء"
    Private Const TargetEntityCustomerCurrentBalances As String = "رصيد العملاء الحالي"
    Private Const TargetEntityCustomerOriginDiscounts As String = "خصومات العملاء حسب منشأ الصنف"
    Private Const TargetEntitySuppliers As String = "الموردين"
    Private Const TargetEntitySupplierCurrentBalances As String = "رصيد الموردين الحالي"
    Private Const TargetEntitySalesRepresentatives As String = "المندوبين"
    Private Const TargetEntityCashBanksAndPos As String = "الخزن والبنوك ونقاط البيع"
    ''' <summary>
    ''' Reset limits use different units: the command timeout is in seconds, while the lock timeout
    ''' is in milliseconds (15000 ms is 15 s).
    ''' </summary>
    Private Const MigrationResetDeleteBatchSize As Integer = 20000
    Private Const MigrationResetCommandTimeoutSeconds As Integer = 180
    Private Const MigrationResetLockTimeoutMilliseconds As Integer = 15000
    Private Const MinImportedBarcodeLength As Integer = 6
    Private Shared ReadOnly RxDefaultExpiry As Date = New Date(2029, 11, 1)
    Private Const RxEstimatedCostRatio As Decimal = 0.77D
    ''' <summary>
    ''' The set uses OrdinalIgnoreCase, so "AMP" matches "amp", but it makes no spelling allowances.
    ''' That is why variant spellings such as both forms of the ampoule and piece words each appear
    ''' as separate entries.
    ''' </summary>
    Private Shared ReadOnly RxCountableUnits As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "اقراص", "قرص", "كبسولة", "اقماع", "اقراص الاستحلاب", "أمبولة", "امبولة", "امبول لمحلول الاستنشاق",
        "amp", "فيال", "كيس", "كيس مختوم", "لصقات دوائيه", "لاصقة طبية", "لصقة", "لزقة", "قطعه", "قطعة",
        "شفره", "pad", "diapers", "wipes", "فلتر", "عازل طبي", "سرنجه معباءه", "قلم", "شريط", "تحميلة مهبلية", "مسحات"}

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes sure the base form is always disposed, even if disposing the
        ' component container throws.
        Try
            ' The container is disposed only on an explicit Dispose call (disposing True), and
            ' only if it was created.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
End Class
