' Describes how source fields map to target fields in two grids, checks and builds the source SQL
' Server connection, reads the target connection string, and probes the source database to fill a
' SourceSchemaInfo that drives the status labels. Two radio buttons choose between two source
' layouts, and every template, table-name getter and schema branch is keyed on IsProgram2Selected.
' When Rx is selected, validation and schema probing go to the Rx methods instead.
' GetSourceSchemaInfo reads the server and database boxes through BuildSourceConnectionString
' without checking them, so blank values are only caught by ValidateSourceInputs.
' UpdateSchemaStatus then consumes the info object that GetSourceSchemaInfo returns.
Imports System.Data.SqlClient
Partial Public Class frmDataMigrationCenter
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rebuilds the master mapping grid. Each row holds a source column (or a slash-separated list
    ''' of alternatives), a target field, a type or note, and a Boolean. The Boolean is True only
    ''' for ProductCode, Productname, CustomerID, the customer and supplier names, SupplierID and
    ''' WarehouseName. Clearing the grid first means a second call after the program selection
    ''' changes replaces the rows instead of appending a duplicate set. If the grid is Nothing, the
    ''' method returns before touching anything.
    ''' </summary>
    Private Sub LoadMainFieldsTemplate()
        If dgvFieldMapMaster Is Nothing Then Exit Sub
        dgvFieldMapMaster.Rows.Clear()

        ' Only the product rows differ between the two layouts, and both branches add the same
        ' fourteen target fields in the same order. The customer, supplier and warehouse rows
        ' after End If are shared, apart from the opening-balance source text and the legacy-only
        ' customer rows.
        If IsProgram2Selected Then
            dgvFieldMapMaster.Rows.Add("product_code / item_code / code", "ProductCode", "Text", True)
            dgvFieldMapMaster.Rows.Add("product_fast_code / product_int_code", "ShortCode / alternate code", "Text", False)
            dgvFieldMapMaster.Rows.Add("product_name_en / item_name / name_en", "Productname", "Text", True)
            dgvFieldMapMaster.Rows.Add("product_name_ar / item_name_ar / name_ar", "product_name_ar / English Name", "Text", False)
            dgvFieldMapMaster.Rows.Add("notes / remarks / description", "Description / Notes", "Text", False)
            dgvFieldMapMaster.Rows.Add("product_has_expire / has_expire", "product_has_expire", "Bit/Int", False)
            dgvFieldMapMaster.Rows.Add("product_drug / is_medicine", "IsDrugProduct", "Bit/Int", False)
            ' A "-" source means this layout has no column for the target. This matches
            ' GetSourceSchemaInfo, which forces HasItemRequestLimit, HasItemTax and HasItemService
            ' to False for the second program.
            dgvFieldMapMaster.Rows.Add("-", "ReorderPoint", "Decimal", False)
            dgvFieldMapMaster.Rows.Add("sell_price", "SellingPrice", "Money", False)
            dgvFieldMapMaster.Rows.Add("buy_price", "SellingPrice2", "Money", False)
            dgvFieldMapMaster.Rows.Add("-", "VAT", "Money", False)
            dgvFieldMapMaster.Rows.Add("active / is_active", "IsActive", "Char/Bit", False)
            dgvFieldMapMaster.Rows.Add("-", "IsServiceProduct", "Bit/Int", False)
            dgvFieldMapMaster.Rows.Add("product_scientific_name / scientific_name", "Arabic/secondary searchable names", "Text", False)
        Else
            dgvFieldMapMaster.Rows.Add("itm_code", "ProductCode", "Text", True)
            dgvFieldMapMaster.Rows.Add("itm_code2 / itm_int_code / itm_usr_code", "ShortCode / alternate code", "Text", False)
            ' In the legacy layout, product names do not sit on the items row. They are looked up
            ' in the cat_n table by matching its code to itm_code, which is why the schema probe
            ' checks that table's code and name columns separately.
            dgvFieldMapMaster.Rows.Add("cat_n.name_en (code = itm_code)", "Productname", "Text", True)
            dgvFieldMapMaster.Rows.Add("cat_n.name_ar (code = itm_code)", "product_name_ar / English Name", "Text", False)
            dgvFieldMapMaster.Rows.Add("itm_notes", "Description / Notes", "Text", False)
            dgvFieldMapMaster.Rows.Add("itm_has_expire", "product_has_expire", "Bit/Int", False)
            dgvFieldMapMaster.Rows.Add("itm_ismedicine", "IsDrugProduct", "Bit/Int", False)
            dgvFieldMapMaster.Rows.Add("itm_request_limit", "ReorderPoint", "Decimal", False)
            dgvFieldMapMaster.Rows.Add("itm_def_sell_price", "SellingPrice", "Money", False)
            dgvFieldMapMaster.Rows.Add("itm_def_pharm_price", "SellingPrice2", "Money", False)
            dgvFieldMapMaster.Rows.Add("itm_def_tax أو itm_sell_tax", "VAT", "Money", False)
            dgvFieldMapMaster.Rows.Add("itm_active", "IsActive", "Char/Bit", False)
            dgvFieldMapMaster.Rows.Add("itm_srvc", "IsServiceProduct", "Bit/Int", False)
            dgvFieldMapMaster.Rows.Add("itm_scientific_n1 / itm_scientific_n2", "Arabic/secondary searchable names", "Text", False)
        End If

        ' The customer rows are added for both layouts. Their source names are the same text in
        ' either mode; only the opening-balance source just below changes with the selection.
        dgvFieldMapMaster.Rows.Add("cust_code", "CustomerID", "Text", True)
        dgvFieldMapMaster.Rows.Add("cust_name_ar", "Customer Name", "Text", True)
        dgvFieldMapMaster.Rows.Add("cust_mobile", "ContactNo", "Text", False)
        dgvFieldMapMaster.Rows.Add("cust_tel", "ContactNo2", "Text", False)
        dgvFieldMapMaster.Rows.Add("cust_payment", "PaymentMethodCode", "1 نقدي، 2 آجل، 3 فيزا، 4 توصيل", False)
        dgvFieldMapMaster.Rows.Add("cust_address", "Address", "Text", False)
        dgvFieldMapMaster.Rows.Add("cust_notes", "Remarks", "Text", False)
        ' The customer opening balance is described differently per layout: current money with
        ' start money as the fallback in the second program, or the start credit and debit pair in
        ' the legacy one.
        dgvFieldMapMaster.Rows.Add(If(IsProgram2Selected, "customer_current_money (fallback: customer_start_money)", "cust_start_credit / cust_start_debit"), "OpeningBalance", "Money", False)
        ' The current-balance view and the three origin-discount rows are only offered for the
        ' legacy source. The related-fields template adds matching detail rows under the same
        ' condition.
        If Not IsProgram2Selected Then
            dgvFieldMapMaster.Rows.Add("v_CustTransClass.t_cust_id + Customer.cust_code", "Customer.OpeningBalance / LedgerBook", "Money", False)
            dgvFieldMapMaster.Rows.Add("v_CustTransClass.t_current_credit", "Customer current balance as opening entry", "Money", False)
            ' Several source discount columns feed one target discount field. The detail template
            ' spells these out with "+" to show the values are combined.
            dgvFieldMapMaster.Rows.Add("c_local_items_disc / c_local_made_items_disc", "Customer.LocalOriginDiscount", "Money/Percent", False)
            dgvFieldMapMaster.Rows.Add("c_imported_items_disc / c_special_import_items_disc / c_investment_items_disc", "Customer.ImportedOriginDiscount", "Money/Percent", False)
            dgvFieldMapMaster.Rows.Add("c_other_items_disc", "Customer.OtherOriginDiscount", "Money/Percent", False)
        End If

        dgvFieldMapMaster.Rows.Add("ven_code", "SupplierID", "Text", True)
        dgvFieldMapMaster.Rows.Add("ven_name_ar", "Supplier Name", "Text", True)
        dgvFieldMapMaster.Rows.Add("ven_tel", "ContactNo", "Text", False)
        ' The supplier opening balance comes from the start money in the second program but from
        ' the current credit in the legacy one. The target field is OpeningBalance in both cases.
        dgvFieldMapMaster.Rows.Add(If(IsProgram2Selected, "vendor_start_money", "ven_current_credit"), "OpeningBalance", "Money", False)
        dgvFieldMapMaster.Rows.Add("sto_code", "Warehouse Code", "Text", False)
        dgvFieldMapMaster.Rows.Add("sto_name_ar", "WarehouseName", "Text", True)
    End Sub

    ''' <summary>
    ''' Rebuilds the detail grid. Here the third cell holds the source table name, or a descriptive
    ''' note, rather than a data type. Table names come from the GetActiveSource getters at the time
    ''' of the call, so they follow whichever program is selected then. Like the master template, it
    ''' clears the grid first and does nothing when the grid is Nothing.
    ''' </summary>
    Private Sub LoadRelatedFieldsTemplate()
        If dgvFieldMapDetails Is Nothing Then Exit Sub
        dgvFieldMapDetails.Rows.Clear()

        ' The units row is added first in both layouts. Its source column list and its table name
        ' both switch with the selection.
        dgvFieldMapDetails.Rows.Add(If(IsProgram2Selected, "unit_id / unit_code / unit_name_ar", "u_id / u_code / u_name_ar"), "UnitMaster.UnitID / ArabicName", GetActiveSourceUnitsTableName(), True)
        If IsProgram2Selected Then
            dgvFieldMapDetails.Rows.Add("product_name_ar / product_name_en / item_name / name", "Productname / product_name_ar", GetActiveSourceItemsTableName(), True)
            dgvFieldMapDetails.Rows.Add("product_unit1 / product_unit2 / product_unit3", "LargeUnitID / MediumUnitID / SmallUnitID", "ربط وحدات الصنف", False)
            dgvFieldMapDetails.Rows.Add("product_unit1_2 / product_unit1_3", "MediumUnitQty / SmallUnitQty", "معاملات التحويل بين الوحدات", False)
        Else
            ' The legacy layout adds an extra row for the join key between items and the names
            ' table before the name row itself. In the second program, names are read directly
            ' from the items table.
            dgvFieldMapDetails.Rows.Add("itm_code = cat_n.code", "Product name lookup key", SourceItemNamesTableName, True)
            dgvFieldMapDetails.Rows.Add("cat_n.name_ar / cat_n.name_en", "Productname / product_name_ar", SourceItemNamesTableName, True)
            dgvFieldMapDetails.Rows.Add("itm_unit1 / itm_unit2 / itm_unit3", "LargeUnitID / MediumUnitID / SmallUnitID", "ربط وحدات الصنف", False)
            dgvFieldMapDetails.Rows.Add("itm_unit1_unit2 / itm_unit1_unit3", "MediumUnitQty / SmallUnitQty", "معاملات التحويل بين الوحدات", False)
        End If
        dgvFieldMapDetails.Rows.Add("itm_purchase_unit / itm_sell_unit", "DefaultPurchaseUnit / DefaultSalesUnit", "الوحدة الافتراضية شراء/بيع", False)
        dgvFieldMapDetails.Rows.Add("sg_id / sg_code / sg_name_ar", "Product scientific group reference", SourceScientificGroupsTableName, False)
        ' The dosage-form reference uses pd_ columns from the second program's product description
        ' table, or itf_ columns from the legacy item formats table.
        ' GetActiveSourceProductDescriptionTableName makes the same switch.
        dgvFieldMapDetails.Rows.Add(If(IsProgram2Selected, "pd_id / pd_name_ar / pd_name_en", "itf_id / itf_code / itf_name_ar"), "Product dosage form reference", GetActiveSourceProductDescriptionTableName(), False)
        dgvFieldMapDetails.Rows.Add("uc_id / uc_code / uc_name_ar", "Usage manner reference", SourceUsageGroupsTableName, False)
        ' The origin row has no source column in the second program ("-") but still names the
        ' items table. The legacy row instead notes that origin is a field inside the item record.
        dgvFieldMapDetails.Rows.Add(If(IsProgram2Selected, "-", "itm_origin"), "ProductOrigin", If(IsProgram2Selected, GetActiveSourceItemsTableName(), "Item_Catalog (حقل مرجعي داخل الصنف)"), False)
        dgvFieldMapDetails.Rows.Add(If(IsProgram2Selected, "product_scientific_name / scientific_name", "itm_effictive / itm_effictive_perc"), "Active ingredient text / percent", GetActiveSourceItemsTableName(), False)
        If Not IsProgram2Selected Then
            ' These customer rows are legacy-only. The balance view is joined on the legacy
            ' customer serial, and the current credit becomes both the customer's opening balance
            ' and an opening ledger row, as the target text describes.
            dgvFieldMapDetails.Rows.Add("v_CustTransClass.t_cust_id = Customer.cust_id", "Customer lookup by legacy serial then local match by CustomerID code", SourceCustomerCurrentBalanceViewName, False)
            dgvFieldMapDetails.Rows.Add("v_CustTransClass.t_current_credit", "Customer.OpeningBalance + LedgerBook opening row", SourceCustomerCurrentBalanceViewName, False)
            dgvFieldMapDetails.Rows.Add("c_local_items_disc + c_local_made_items_disc", "Customer.LocalOriginDiscount", GetActiveSourceCustomersTableName(), False)
            dgvFieldMapDetails.Rows.Add("c_imported_items_disc + c_special_import_items_disc + c_investment_items_disc", "Customer.ImportedOriginDiscount", GetActiveSourceCustomersTableName(), False)
            dgvFieldMapDetails.Rows.Add("c_other_items_disc", "Customer.OtherOriginDiscount", GetActiveSourceCustomersTableName(), False)
        End If
        ' Opening stock is the last row and the only detail row after the units and names rows
        ' flagged True. Its column list covers quantity and expiry in both layouts; the legacy one
        ' also carries the two prices.
        dgvFieldMapDetails.Rows.Add(If(IsProgram2Selected, "product_id / store_id / product_amount / exp_date", "c_id / itm_id / sto_id / itm_qty / pharm_price / sell_price / itm_expiry_date"), "Opening stock by warehouse/expiry", GetActiveSourceStockBalanceTableName(), True)
    End Sub

    ''' <summary>
    ''' Returns True when the source inputs are usable. In Rx mode the whole check is delegated to
    ''' RxValidateSource and the server boxes are ignored. Otherwise the server is checked before
    ''' the database, and focus moves to the first blank box after the warning. User and password
    ''' are not required, because a blank user switches the connection to integrated security.
    ''' </summary>
    Private Function ValidateSourceInputs() As Boolean
        If IsRxSelected Then Return RxValidateSource()
        If String.IsNullOrWhiteSpace(txtSourceServer.Text) Then
            MessageBox.Show("الرجاء إدخال اسم السيرفر المصدر.", "تحويل البيانات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtSourceServer.Focus()
            Return False
        End If
        If String.IsNullOrWhiteSpace(txtSourceDatabase.Text) Then
            MessageBox.Show("الرجاء إدخال اسم قاعدة البيانات المصدر.", "تحويل البيانات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtSourceDatabase.Focus()
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Builds the source connection string from the form's boxes. Server, database and user name
    ''' are trimmed, but the password is passed exactly as typed, so leading or trailing spaces in
    ''' it are kept. For example, a server box of " srv01 " gives DataSource "srv01". MARS is off
    ''' and the connect timeout is 15 seconds.
    ''' </summary>
    Private Function BuildSourceConnectionString() As String
        Dim builder As New SqlConnectionStringBuilder With {
            .DataSource = txtSourceServer.Text.Trim(),
            .InitialCatalog = txtSourceDatabase.Text.Trim(),
            .MultipleActiveResultSets = False,
            .ConnectTimeout = 15
        }
        ' A blank or whitespace-only user name selects Windows integrated security, and the
        ' password box is then not read at all. Any other value selects SQL authentication with
        ' the trimmed user name.
        If String.IsNullOrWhiteSpace(txtSourceUser.Text) Then
            builder.IntegratedSecurity = True
        Else
            builder.IntegratedSecurity = False
            builder.UserID = txtSourceUser.Text.Trim()
            builder.Password = txtSourcePassword.Text
        End If
        Return builder.ConnectionString
    End Function

    ''' <summary>
    ''' Returns the current program's own connection string from AppRuntimeSettings. Throws
    ''' InvalidOperationException when the setting is blank, so callers must be ready to catch it
    ''' rather than get an empty string.
    ''' </summary>
    Private Function GetTargetConnectionString() As String
        Dim cs As String = AppRuntimeSettings.GetConnectionStringSetting()
        If String.IsNullOrWhiteSpace(cs) Then
            Throw New InvalidOperationException("تعذر قراءة ConnectionString الخاص بقاعدة البرنامج الحالية.")
        End If
        Return cs
    End Function

    ''' <summary>
    ''' True only when the second-program radio button exists and is checked. A Nothing control
    ''' reads as not selected, so every getter below falls back to the legacy table names.
    ''' </summary>
    Private ReadOnly Property IsProgram2Selected As Boolean
        Get
            Return rdoProgram2 IsNot Nothing AndAlso rdoProgram2.Checked
        End Get
    End Property

    Private ReadOnly Property IsProgram1Selected As Boolean
        Get
            Return rdoProgram1 IsNot Nothing AndAlso rdoProgram1.Checked
        End Get
    End Property

    ''' <summary>
    ''' The legacy SQL 2000 mode is defined as exactly the first-program selection; the two
    ''' properties always agree.
    ''' </summary>
    Private ReadOnly Property IsLegacySourceSql2000Selected As Boolean
        Get
            Return IsProgram1Selected
        End Get
    End Property

    ''' <summary>
    ''' Checks the first program before the second and Rx. If more than one flag were true, the
    ''' earlier check would win. When nothing is selected, it returns the "not specified" text.
    ''' </summary>
    Private Function GetSelectedSourceSqlModeDescription() As String
        If IsLegacySourceSql2000Selected Then Return "SQL 2000"
        If IsProgram2Selected Then Return "SQL 2008+"
        If IsRxSelected Then Return "شيتات RX (CSV)"
        Return "غير محدد"
    End Function

    ''' <summary>
    ''' Each getter picks the second program's table-name constant when it is selected and the
    ''' legacy constant otherwise. The schema probe, the status update and the detail template all
    ''' go through these getters, so they stay in step.
    ''' </summary>
    Private Function GetActiveSourceItemsTableName() As String
        Return If(IsProgram2Selected, SourceProgram2ItemsTableName, SourceItemsTableName)
    End Function

    Private Function GetActiveSourceUnitsTableName() As String
        Return If(IsProgram2Selected, SourceProgram2UnitsTableName, SourceUnitsTableName)
    End Function

    ''' <summary>
    ''' Both branches give "Customer", so the customer table name is the same in either layout. The
    ''' vendor getter below follows the same pattern with "Vendor".
    ''' </summary>
    Private Function GetActiveSourceCustomersTableName() As String
        Return If(IsProgram2Selected, "Customer", "Customer")
    End Function

    Private Function GetActiveSourceStoresTableName() As String
        Return If(IsProgram2Selected, SourceProgram2StoresTableName, SourceStoresTableName)
    End Function

    Private Function GetActiveSourceStockBalanceTableName() As String
        Return If(IsProgram2Selected, SourceProgram2StockBalanceTableName, SourceStockBalanceTableName)
    End Function

    Private Function GetActiveSourceVendorsTableName() As String
        Return If(IsProgram2Selected, "Vendor", "Vendor")
    End Function

    Private Function GetActiveSourceProductDescriptionTableName() As String
        Return If(IsProgram2Selected, SourceProgram2ProductDescriptionTableName, SourceItemFormatsTableName)
    End Function

    Private Function GetActiveSourceProducerCompaniesTableName() As String
        Return If(IsProgram2Selected, SourceProgram2ProducerCompaniesTableName, SourceProducerCompaniesTableName)
    End Function

    ''' <summary>
    ''' The company-info table for the second program maps to the legacy pharmacy-info table. The
    ''' result is stored as HasPharmacyInfoTable in both modes.
    ''' </summary>
    Private Function GetActiveSourceCompanyInfoTableName() As String
        Return If(IsProgram2Selected, SourceProgram2CompanyInfoTableName, SourcePharmacyInfoTableName)
    End Function

    ''' <summary>
    ''' Probes the source database over one connection, which the Using block closes before the
    ''' result is returned. It first records which tables exist, then resolves columns. For the
    ''' second program, columns are resolved by searching candidate names; for the legacy layout,
    ''' fixed column names are checked one by one. In Rx mode it returns RxSchemaInfo without
    ''' opening SQL at all. Connection or query failures propagate to the caller.
    ''' </summary>
    Private Function GetSourceSchemaInfo() As SourceSchemaInfo
        If IsRxSelected Then Return RxSchemaInfo()
        Dim info As New SourceSchemaInfo()
        Dim itemsTable = GetActiveSourceItemsTableName()
        Dim unitsTable = GetActiveSourceUnitsTableName()
        Dim customersTable = GetActiveSourceCustomersTableName()
        Dim storesTable = GetActiveSourceStoresTableName()
        Dim stockBalanceTable = GetActiveSourceStockBalanceTableName()
        Dim vendorsTable = GetActiveSourceVendorsTableName()
        Dim productDescriptionsTable = GetActiveSourceProductDescriptionTableName()
        Using cn As New SqlConnection(BuildSourceConnectionString())
            cn.Open()
            info.HasItemsTable = TableExists(cn, itemsTable)
            info.HasUnitsTable = TableExists(cn, unitsTable)
            info.HasCustomersTable = TableExists(cn, customersTable)
            info.HasStoresTable = TableExists(cn, storesTable)
            info.HasStockBalanceTable = TableExists(cn, stockBalanceTable)
            info.HasVendorsTable = TableExists(cn, vendorsTable)
            info.HasPharmacyInfoTable = TableExists(cn, GetActiveSourceCompanyInfoTableName())
            info.HasProducerCompaniesTable = TableExists(cn, GetActiveSourceProducerCompaniesTableName())
            ' These tables only exist in the legacy layout. Because AndAlso short-circuits, no
            ' TableExists query is sent for them when the second program is selected, and the flag
            ' is simply False.
            info.HasScientificGroupsTable = Not IsProgram2Selected AndAlso TableExists(cn, SourceScientificGroupsTableName)
            info.HasItemFormatsTable = TableExists(cn, productDescriptionsTable)
            info.HasUsageCausesTable = Not IsProgram2Selected AndAlso TableExists(cn, SourceUsageGroupsTableName)
            info.HasItemOriginsTable = Not IsProgram2Selected AndAlso TableExists(cn, SourceItemOriginsTableName)
            info.HasItemObjectsTable = Not IsProgram2Selected AndAlso TableExists(cn, SourceItemObjectsTableName)
            info.HasCatNamesTable = Not IsProgram2Selected AndAlso TableExists(cn, SourceItemNamesTableName)

            If IsProgram2Selected Then
                Dim itemsColumns = GetTableColumns(cn, itemsTable)
                ' When the optional lookup table is absent, an empty case-insensitive set stands
                ' in for its columns. Later candidate searches against it then find nothing, and
                ' no column query is sent for a missing table.
                Dim formatColumns = If(info.HasItemFormatsTable, GetTableColumns(cn, productDescriptionsTable), New HashSet(Of String)(StringComparer.OrdinalIgnoreCase))
                Dim producerColumns = If(info.HasProducerCompaniesTable, GetTableColumns(cn, GetActiveSourceProducerCompaniesTableName()), New HashSet(Of String)(StringComparer.OrdinalIgnoreCase))
                ' Each FindFirstExistingColumn call returns the first candidate present in the
                ' items columns, in the order listed. For example, a table with both item_code and
                ' code resolves ItemCode to item_code. The name lookups share the generic
                ' product_name, item_name and name fallbacks, so a table with only a "name" column
                ' gives the same column for both Arabic and English.
                info.Program2ItemIdColumn = FindFirstExistingColumn(itemsColumns, "product_id", "item_id", "itm_id", "id")
                info.Program2ItemCodeColumn = FindFirstExistingColumn(itemsColumns, "product_code", "item_code", "itm_code", "code", "sku")
                info.Program2NameArColumn = FindFirstExistingColumn(itemsColumns, "product_name_ar", "item_name_ar", "name_ar", "arabic_name", "product_name", "item_name", "name")
                info.Program2NameEnColumn = FindFirstExistingColumn(itemsColumns, "product_name_en", "item_name_en", "name_en", "english_name", "product_name", "item_name", "name")
                info.Program2NotesColumn = FindFirstExistingColumn(itemsColumns, "notes", "product_notes", "item_notes", "remarks", "description")
                info.Program2ExpireColumn = FindFirstExistingColumn(itemsColumns, "product_has_expire", "has_expire", "has_expiry", "is_expirable")
                info.Program2MedicineColumn = FindFirstExistingColumn(itemsColumns, "product_drug", "is_medicine", "is_drug")
                ' The sell and buy prices accept only these exact column names, with no
                ' alternatives. When the column is missing, an empty name is stored and the
                ' matching Has flag below becomes False.
                info.Program2SellPriceColumn = If(itemsColumns.Contains("sell_price"), "sell_price", "")
                info.Program2BuyPriceColumn = If(itemsColumns.Contains("buy_price"), "buy_price", "")
                info.Program2ActiveColumn = FindFirstExistingColumn(itemsColumns, "active", "is_active", "enabled")
                info.Program2Code2Column = FindFirstExistingColumn(itemsColumns, "product_fast_code", "fast_code", "short_code")
                info.Program2IntCodeColumn = If(itemsColumns.Contains("product_int_code"), "product_int_code", "")
                info.Program2UserCodeColumn = FindFirstExistingColumn(itemsColumns, "product_int_code1", "user_code", "product_user_code")
                info.Program2ScientificNameColumn = FindFirstExistingColumn(itemsColumns, "product_scientific_name", "scientific_name", "generic_name", "active_ingredient", "composition")
                info.Program2ProductDescriptionIdColumn = FindFirstExistingColumn(itemsColumns, "pd_id", "product_description_id", "description_id")
                info.Program2ProducerCompanyIdColumn = FindFirstExistingColumn(itemsColumns, "company_id", "producer_company_id", "com_id")
                info.Program2Unit1Column = FindFirstExistingColumn(itemsColumns, "product_unit1", "unit1_id", "unit1")
                info.Program2Unit2Column = FindFirstExistingColumn(itemsColumns, "product_unit2", "unit2_id", "unit2")
                info.Program2Unit3Column = FindFirstExistingColumn(itemsColumns, "product_unit3", "unit3_id", "unit3")
                info.Program2Unit12FactorColumn = FindFirstExistingColumn(itemsColumns, "product_unit1_2", "unit1_2", "unit12_factor")
                info.Program2Unit13FactorColumn = FindFirstExistingColumn(itemsColumns, "product_unit1_3", "unit1_3", "unit13_factor")
                info.Program2ProductDescriptionNameArColumn = FindFirstExistingColumn(formatColumns, "pd_name_ar", "product_description_name_ar", "name_ar", "name")
                info.Program2ProductDescriptionNameEnColumn = FindFirstExistingColumn(formatColumns, "pd_name_en", "product_description_name_en", "name_en")
                info.Program2ProducerCompanyNameArColumn = FindFirstExistingColumn(producerColumns, "co_name_ar", "company_name_ar", "name_ar", "name")
                info.Program2ProducerCompanyNameEnColumn = FindFirstExistingColumn(producerColumns, "co_name_en", "company_name_en", "name_en")

                ' Each Has flag is True when its resolved column name is non-empty. The Cat flags
                ' copy the item-code and direct-name flags, so in this mode the Cat and Direct
                ' name flags hold the same values.
                info.HasItemId = info.Program2ItemIdColumn <> ""
                info.HasItemCode = info.Program2ItemCodeColumn <> ""
                info.HasCatCode = info.HasItemCode
                info.HasCatNameAr = info.Program2NameArColumn <> ""
                info.HasCatNameEn = info.Program2NameEnColumn <> ""
                info.HasDirectProductNameAr = info.HasCatNameAr
                info.HasDirectProductNameEn = info.HasCatNameEn
                info.HasItemNotes = info.Program2NotesColumn <> ""
                info.HasItemExpire = info.Program2ExpireColumn <> ""
                info.HasItemMedicine = info.Program2MedicineColumn <> ""
                ' Features with no column in the second program are forced False here. This covers
                ' request limit, tax, service, origin, active ingredient, scientific group, usage
                ' cause and the item-object columns, and matches the "-" rows in the master
                ' template.
                info.HasItemRequestLimit = False
                info.HasItemSellPrice = info.Program2SellPriceColumn <> ""
                info.HasItemPharmPrice = info.Program2BuyPriceColumn <> ""
                info.HasItemTax = False
                info.HasItemSellTax = False
                info.HasItemActive = info.Program2ActiveColumn <> ""
                info.HasItemService = False
                info.HasItemOrigin = False
                info.HasItemEffective = False
                info.HasItemCode2 = info.Program2Code2Column <> ""
                info.HasItemIntCode = info.Program2IntCodeColumn <> ""
                info.HasItemUserCode = info.Program2UserCodeColumn <> ""
                info.HasItemScientificGroupId = False
                info.HasItemFormatId = info.Program2ProductDescriptionIdColumn <> ""
                info.HasItemUsageCauseId = False
                info.HasItemProducerCompanyId = info.Program2ProducerCompanyIdColumn <> ""
                info.HasUnit1 = info.Program2Unit1Column <> ""
                info.HasUnit2 = info.Program2Unit2Column <> ""
                info.HasUnit3 = info.Program2Unit3Column <> ""
                info.HasUnit12Factor = info.Program2Unit12FactorColumn <> ""
                info.HasUnit13Factor = info.Program2Unit13FactorColumn <> ""
                ' The unit columns are checked by exact name on the second program's units table,
                ' not found through a candidate search.
                info.HasUnitsId = ColumnExists(cn, unitsTable, "unit_id")
                info.HasUnitsCode = ColumnExists(cn, unitsTable, "unit_code")
                info.HasUnitsNameAr = ColumnExists(cn, unitsTable, "unit_name_ar")
                info.HasItemObjectId = False
                info.HasItemObjectItemId = False
                info.HasItemObjectBarcode = False
                info.HasItemObjectInsertDate = False
                info.HasItemObjectUpdateDate = False
            Else
                ' The legacy layout checks fixed column names directly. Product names come from
                ' the separate names table, so the Direct name flags are always False in this
                ' branch. Item-object columns are read from SourceItemObjectsTableName, which only
                ' the legacy layout uses.
                info.HasItemId = ColumnExists(cn, itemsTable, "itm_id")
                info.HasItemCode = ColumnExists(cn, itemsTable, "itm_code")
                info.HasCatCode = ColumnExists(cn, SourceItemNamesTableName, "code")
                info.HasCatNameAr = ColumnExists(cn, SourceItemNamesTableName, "name_ar")
                info.HasCatNameEn = ColumnExists(cn, SourceItemNamesTableName, "name_en")
                info.HasDirectProductNameAr = False
                info.HasDirectProductNameEn = False
                info.HasItemNotes = ColumnExists(cn, itemsTable, "itm_notes")
                info.HasItemExpire = ColumnExists(cn, itemsTable, "itm_has_expire")
                info.HasItemMedicine = ColumnExists(cn, itemsTable, "itm_ismedicine")
                info.HasItemRequestLimit = ColumnExists(cn, itemsTable, "itm_request_limit")
                info.HasItemSellPrice = ColumnExists(cn, itemsTable, "itm_def_sell_price")
                info.HasItemPharmPrice = ColumnExists(cn, itemsTable, "itm_def_pharm_price")
                info.HasItemTax = ColumnExists(cn, itemsTable, "itm_def_tax")
                info.HasItemSellTax = ColumnExists(cn, itemsTable, "itm_sell_tax")
                info.HasItemActive = ColumnExists(cn, itemsTable, "itm_active")
                info.HasItemService = ColumnExists(cn, itemsTable, "itm_srvc")
                info.HasItemOrigin = ColumnExists(cn, itemsTable, "itm_origin")
                info.HasItemEffective = ColumnExists(cn, itemsTable, "itm_effictive")
                info.HasItemCode2 = ColumnExists(cn, itemsTable, "itm_code2")
                info.HasItemIntCode = ColumnExists(cn, itemsTable, "itm_int_code")
                info.HasItemUserCode = ColumnExists(cn, itemsTable, "itm_usr_code")
                info.HasItemScientificGroupId = ColumnExists(cn, itemsTable, "itm_scientific_group_id")
                info.HasItemFormatId = ColumnExists(cn, itemsTable, "itm_itf_id")
                info.HasItemUsageCauseId = ColumnExists(cn, itemsTable, "itm_usage_manner_id")
                info.HasItemProducerCompanyId = ColumnExists(cn, itemsTable, "com_id")
                info.HasUnit1 = ColumnExists(cn, itemsTable, "itm_unit1")
                info.HasUnit2 = ColumnExists(cn, itemsTable, "itm_unit2")
                info.HasUnit3 = ColumnExists(cn, itemsTable, "itm_unit3")
                info.HasUnit12Factor = ColumnExists(cn, itemsTable, "itm_unit1_unit2")
                info.HasUnit13Factor = ColumnExists(cn, itemsTable, "itm_unit1_unit3")
                info.HasUnitsId = ColumnExists(cn, unitsTable, "u_id")
                info.HasUnitsCode = ColumnExists(cn, unitsTable, "u_code")
                info.HasUnitsNameAr = ColumnExists(cn, unitsTable, "u_name_ar")
                info.HasItemObjectId = ColumnExists(cn, SourceItemObjectsTableName, "io_id")
                info.HasItemObjectItemId = ColumnExists(cn, SourceItemObjectsTableName, "io_itm_id")
                info.HasItemObjectBarcode = ColumnExists(cn, SourceItemObjectsTableName, "io_itm_int")
                info.HasItemObjectInsertDate = ColumnExists(cn, SourceItemObjectsTableName, "sec_insert_date")
                info.HasItemObjectUpdateDate = ColumnExists(cn, SourceItemObjectsTableName, "sec_update_date")
            End If
        End Using
        Return info
    End Function

    ''' <summary>
    ''' Shows the probe result in the labels and marks the main source tables as ready. A Nothing
    ''' info leaves the labels unchanged. In Rx mode only the status text and the folder summary are
    ''' set; the per-table markers are not touched.
    ''' </summary>
    Private Sub UpdateSchemaStatus(info As SourceSchemaInfo)
        If info Is Nothing Then Exit Sub
        If IsRxSelected Then
            lblStatusValue.Text = If(info.CanImportProducts, "جاهز لتحويل الأصناف", "يحتاج مراجعة")
            lblSchemaSummary.Text = "مصدر RX: " & RxFolder()
        Else
            ' Items readiness comes from CanImportProducts rather than HasItemsTable. Stock
            ' balance needs both the table and the item id column, since its source rows carry the
            ' item id shown in the detail template.
            SetMainTableReadyBySourceTable(GetActiveSourceItemsTableName(), info.CanImportProducts)
            SetMainTableReadyBySourceTable(GetActiveSourceUnitsTableName(), info.HasUnitsTable)
            SetMainTableReadyBySourceTable(GetActiveSourceCustomersTableName(), info.HasCustomersTable)
            SetMainTableReadyBySourceTable(GetActiveSourceStoresTableName(), info.HasStoresTable)
            SetMainTableReadyBySourceTable(GetActiveSourceStockBalanceTableName(), info.HasStockBalanceTable AndAlso info.HasItemId)
            SetMainTableReadyBySourceTable(GetActiveSourceVendorsTableName(), info.HasVendorsTable)
            lblStatusValue.Text = If(info.CanImportProducts, "جاهز لتحويل الأصناف", "يحتاج مراجعة")
            ' The summary always lists the items and units tables with yes or no. The middle entry
            ' depends on the mode: the second program reports whether either direct name column
            ' was found, while the legacy layout reports whether the cat_n table exists. For
            ' example, in legacy mode with cat_n missing, it reads "...=yes / cat_n=no / ...=yes"
            ' in the Arabic yes/no wording.
            lblSchemaSummary.Text = "الجداول المكتشفة: " & GetActiveSourceItemsTableName() & "=" & ToArabicYesNo(info.HasItemsTable) &
                " / " & If(IsProgram2Selected, "ProductName=" & ToArabicYesNo(info.HasDirectProductNameAr OrElse info.HasDirectProductNameEn), "cat_n=" & ToArabicYesNo(info.HasCatNamesTable)) &
                " / " & GetActiveSourceUnitsTableName() & "=" & ToArabicYesNo(info.HasUnitsTable)
        End If
    End Sub

    Private Function TableReadyAsFalse() As Boolean
        Return False
    End Function

End Class
