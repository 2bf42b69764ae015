Partial Public Class SIS_DBDataSet1
    Inherits Global.System.Data.DataSet
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Protected Overrides Function ShouldSerializeRelations() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Protected Overrides Sub ReadXmlSerializable(ByVal reader As Global.System.Xml.XmlReader)
        If (Me.DetermineSchemaSerializationMode(reader) = Global.System.Data.SchemaSerializationMode.IncludeSchema) Then
            Me.Reset
            Dim ds As Global.System.Data.DataSet = New Global.System.Data.DataSet()
            ds.ReadXml(reader)
            If (Not (ds.Tables("Activation")) Is Nothing) Then
                MyBase.Tables.Add(New ActivationDataTable(ds.Tables("Activation")))
            End If
            If (Not (ds.Tables("Category")) Is Nothing) Then
                MyBase.Tables.Add(New CategoryDataTable(ds.Tables("Category")))
            End If
            If (Not (ds.Tables("Company")) Is Nothing) Then
                MyBase.Tables.Add(New CompanyDataTable(ds.Tables("Company")))
            End If
            If (Not (ds.Tables("Company_Contacts")) Is Nothing) Then
                MyBase.Tables.Add(New Company_ContactsDataTable(ds.Tables("Company_Contacts")))
            End If
            If (Not (ds.Tables("Customer")) Is Nothing) Then
                MyBase.Tables.Add(New CustomerDataTable(ds.Tables("Customer")))
            End If
            If (Not (ds.Tables("Invoice_Payment")) Is Nothing) Then
                MyBase.Tables.Add(New Invoice_PaymentDataTable(ds.Tables("Invoice_Payment")))
            End If
            If (Not (ds.Tables("Invoice_Product")) Is Nothing) Then
                MyBase.Tables.Add(New Invoice_ProductDataTable(ds.Tables("Invoice_Product")))
            End If
            If (Not (ds.Tables("Invoice1_Payment")) Is Nothing) Then
                MyBase.Tables.Add(New Invoice1_PaymentDataTable(ds.Tables("Invoice1_Payment")))
            End If
            If (Not (ds.Tables("Invoice1_Product")) Is Nothing) Then
                MyBase.Tables.Add(New Invoice1_ProductDataTable(ds.Tables("Invoice1_Product")))
            End If
            If (Not (ds.Tables("InvoiceInfo")) Is Nothing) Then
                MyBase.Tables.Add(New InvoiceInfoDataTable(ds.Tables("InvoiceInfo")))
            End If
            If (Not (ds.Tables("InvoiceInfo1")) Is Nothing) Then
                MyBase.Tables.Add(New InvoiceInfo1DataTable(ds.Tables("InvoiceInfo1")))
            End If
            If (Not (ds.Tables("LedgerBook")) Is Nothing) Then
                MyBase.Tables.Add(New LedgerBookDataTable(ds.Tables("LedgerBook")))
            End If
            If (Not (ds.Tables("Logs")) Is Nothing) Then
                MyBase.Tables.Add(New LogsDataTable(ds.Tables("Logs")))
            End If
            If (Not (ds.Tables("Payment")) Is Nothing) Then
                MyBase.Tables.Add(New PaymentDataTable(ds.Tables("Payment")))
            End If
            If (Not (ds.Tables("Product")) Is Nothing) Then
                MyBase.Tables.Add(New ProductDataTable(ds.Tables("Product")))
            End If
            If (Not (ds.Tables("Product_Join")) Is Nothing) Then
                MyBase.Tables.Add(New Product_JoinDataTable(ds.Tables("Product_Join")))
            End If
            If (Not (ds.Tables("Quotation")) Is Nothing) Then
                MyBase.Tables.Add(New QuotationDataTable(ds.Tables("Quotation")))
            End If
            If (Not (ds.Tables("Quotation_Join")) Is Nothing) Then
                MyBase.Tables.Add(New Quotation_JoinDataTable(ds.Tables("Quotation_Join")))
            End If
            If (Not (ds.Tables("Registration")) Is Nothing) Then
                MyBase.Tables.Add(New RegistrationDataTable(ds.Tables("Registration")))
            End If
            If (Not (ds.Tables("SalesMan")) Is Nothing) Then
                MyBase.Tables.Add(New SalesManDataTable(ds.Tables("SalesMan")))
            End If
            If (Not (ds.Tables("Salesman_Commission")) Is Nothing) Then
                MyBase.Tables.Add(New Salesman_CommissionDataTable(ds.Tables("Salesman_Commission")))
            End If
            If (Not (ds.Tables("Service")) Is Nothing) Then
                MyBase.Tables.Add(New ServiceDataTable(ds.Tables("Service")))
            End If
            If (Not (ds.Tables("SMS")) Is Nothing) Then
                MyBase.Tables.Add(New SMSDataTable(ds.Tables("SMS")))
            End If
            If (Not (ds.Tables("SMSSetting")) Is Nothing) Then
                MyBase.Tables.Add(New SMSSettingDataTable(ds.Tables("SMSSetting")))
            End If
            If (Not (ds.Tables("Stock")) Is Nothing) Then
                MyBase.Tables.Add(New StockDataTable(ds.Tables("Stock")))
            End If
            If (Not (ds.Tables("Stock_Product")) Is Nothing) Then
                MyBase.Tables.Add(New Stock_ProductDataTable(ds.Tables("Stock_Product")))
            End If
            If (Not (ds.Tables("SubCategory")) Is Nothing) Then
                MyBase.Tables.Add(New SubCategoryDataTable(ds.Tables("SubCategory")))
            End If
            If (Not (ds.Tables("Supplier")) Is Nothing) Then
                MyBase.Tables.Add(New SupplierDataTable(ds.Tables("Supplier")))
            End If
            If (Not (ds.Tables("SupplierLedgerBook")) Is Nothing) Then
                MyBase.Tables.Add(New SupplierLedgerBookDataTable(ds.Tables("SupplierLedgerBook")))
            End If
            If (Not (ds.Tables("Temp_Stock")) Is Nothing) Then
                MyBase.Tables.Add(New Temp_StockDataTable(ds.Tables("Temp_Stock")))
            End If
            If (Not (ds.Tables("Voucher")) Is Nothing) Then
                MyBase.Tables.Add(New VoucherDataTable(ds.Tables("Voucher")))
            End If
            If (Not (ds.Tables("Voucher_OtherDetails")) Is Nothing) Then
                MyBase.Tables.Add(New Voucher_OtherDetailsDataTable(ds.Tables("Voucher_OtherDetails")))
            End If
            Me.DataSetName = ds.DataSetName
            Me.Prefix = ds.Prefix
            Me.Namespace = ds.Namespace
            Me.Locale = ds.Locale
            Me.CaseSensitive = ds.CaseSensitive
            Me.EnforceConstraints = ds.EnforceConstraints
            Me.Merge(ds, false, Global.System.Data.MissingSchemaAction.Add)
            Me.InitVars
        Else
            Me.ReadXml(reader)
            Me.InitVars
        End If
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Protected Overrides Function GetSchemaSerializable() As Global.System.Xml.Schema.XmlSchema
        Dim stream As Global.System.IO.MemoryStream = New Global.System.IO.MemoryStream()
        Me.WriteXmlSchema(New Global.System.Xml.XmlTextWriter(stream, Nothing))
        stream.Position = 0
        Return Global.System.Xml.Schema.XmlSchema.Read(New Global.System.Xml.XmlTextReader(stream), Nothing)
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Friend Overloads Sub InitVars()
        Me.InitVars(true)
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Friend Overloads Sub InitVars(ByVal initTable As Boolean)
        Me.tableActivation = CType(MyBase.Tables("Activation"),ActivationDataTable)
        If (initTable = true) Then
            If (Not (Me.tableActivation) Is Nothing) Then
                Me.tableActivation.InitVars
            End If
        End If
        Me.tableCategory = CType(MyBase.Tables("Category"),CategoryDataTable)
        If (initTable = true) Then
            If (Not (Me.tableCategory) Is Nothing) Then
                Me.tableCategory.InitVars
            End If
        End If
        Me.tableCompany = CType(MyBase.Tables("Company"),CompanyDataTable)
        If (initTable = true) Then
            If (Not (Me.tableCompany) Is Nothing) Then
                Me.tableCompany.InitVars
            End If
        End If
        Me.tableCompany_Contacts = CType(MyBase.Tables("Company_Contacts"),Company_ContactsDataTable)
        If (initTable = true) Then
            If (Not (Me.tableCompany_Contacts) Is Nothing) Then
                Me.tableCompany_Contacts.InitVars
            End If
        End If
        Me.tableCustomer = CType(MyBase.Tables("Customer"),CustomerDataTable)
        If (initTable = true) Then
            If (Not (Me.tableCustomer) Is Nothing) Then
                Me.tableCustomer.InitVars
            End If
        End If
        Me.tableInvoice_Payment = CType(MyBase.Tables("Invoice_Payment"),Invoice_PaymentDataTable)
        If (initTable = true) Then
            If (Not (Me.tableInvoice_Payment) Is Nothing) Then
                Me.tableInvoice_Payment.InitVars
            End If
        End If
        Me.tableInvoice_Product = CType(MyBase.Tables("Invoice_Product"),Invoice_ProductDataTable)
        If (initTable = true) Then
            If (Not (Me.tableInvoice_Product) Is Nothing) Then
                Me.tableInvoice_Product.InitVars
            End If
        End If
        Me.tableInvoice1_Payment = CType(MyBase.Tables("Invoice1_Payment"),Invoice1_PaymentDataTable)
        If (initTable = true) Then
            If (Not (Me.tableInvoice1_Payment) Is Nothing) Then
                Me.tableInvoice1_Payment.InitVars
            End If
        End If
        Me.tableInvoice1_Product = CType(MyBase.Tables("Invoice1_Product"),Invoice1_ProductDataTable)
        If (initTable = true) Then
            If (Not (Me.tableInvoice1_Product) Is Nothing) Then
                Me.tableInvoice1_Product.InitVars
            End If
        End If
        Me.tableInvoiceInfo = CType(MyBase.Tables("InvoiceInfo"),InvoiceInfoDataTable)
        If (initTable = true) Then
            If (Not (Me.tableInvoiceInfo) Is Nothing) Then
                Me.tableInvoiceInfo.InitVars
            End If
        End If
        Me.tableInvoiceInfo1 = CType(MyBase.Tables("InvoiceInfo1"),InvoiceInfo1DataTable)
        If (initTable = true) Then
            If (Not (Me.tableInvoiceInfo1) Is Nothing) Then
                Me.tableInvoiceInfo1.InitVars
            End If
        End If
        Me.tableLedgerBook = CType(MyBase.Tables("LedgerBook"),LedgerBookDataTable)
        If (initTable = true) Then
            If (Not (Me.tableLedgerBook) Is Nothing) Then
                Me.tableLedgerBook.InitVars
            End If
        End If
        Me.tableLogs = CType(MyBase.Tables("Logs"),LogsDataTable)
        If (initTable = true) Then
            If (Not (Me.tableLogs) Is Nothing) Then
                Me.tableLogs.InitVars
            End If
        End If
        Me.tablePayment = CType(MyBase.Tables("Payment"),PaymentDataTable)
        If (initTable = true) Then
            If (Not (Me.tablePayment) Is Nothing) Then
                Me.tablePayment.InitVars
            End If
        End If
        Me.tableProduct = CType(MyBase.Tables("Product"),ProductDataTable)
        If (initTable = true) Then
            If (Not (Me.tableProduct) Is Nothing) Then
                Me.tableProduct.InitVars
            End If
        End If
        Me.tableProduct_Join = CType(MyBase.Tables("Product_Join"),Product_JoinDataTable)
        If (initTable = true) Then
            If (Not (Me.tableProduct_Join) Is Nothing) Then
                Me.tableProduct_Join.InitVars
            End If
        End If
        Me.tableQuotation = CType(MyBase.Tables("Quotation"),QuotationDataTable)
        If (initTable = true) Then
            If (Not (Me.tableQuotation) Is Nothing) Then
                Me.tableQuotation.InitVars
            End If
        End If
        Me.tableQuotation_Join = CType(MyBase.Tables("Quotation_Join"),Quotation_JoinDataTable)
        If (initTable = true) Then
            If (Not (Me.tableQuotation_Join) Is Nothing) Then
                Me.tableQuotation_Join.InitVars
            End If
        End If
        Me.tableRegistration = CType(MyBase.Tables("Registration"),RegistrationDataTable)
        If (initTable = true) Then
            If (Not (Me.tableRegistration) Is Nothing) Then
                Me.tableRegistration.InitVars
            End If
        End If
        Me.tableSalesMan = CType(MyBase.Tables("SalesMan"),SalesManDataTable)
        If (initTable = true) Then
            If (Not (Me.tableSalesMan) Is Nothing) Then
                Me.tableSalesMan.InitVars
            End If
        End If
        Me.tableSalesman_Commission = CType(MyBase.Tables("Salesman_Commission"),Salesman_CommissionDataTable)
        If (initTable = true) Then
            If (Not (Me.tableSalesman_Commission) Is Nothing) Then
                Me.tableSalesman_Commission.InitVars
            End If
        End If
        Me.tableService = CType(MyBase.Tables("Service"),ServiceDataTable)
        If (initTable = true) Then
            If (Not (Me.tableService) Is Nothing) Then
                Me.tableService.InitVars
            End If
        End If
        Me.tableSMS = CType(MyBase.Tables("SMS"),SMSDataTable)
        If (initTable = true) Then
            If (Not (Me.tableSMS) Is Nothing) Then
                Me.tableSMS.InitVars
            End If
        End If
        Me.tableSMSSetting = CType(MyBase.Tables("SMSSetting"),SMSSettingDataTable)
        If (initTable = true) Then
            If (Not (Me.tableSMSSetting) Is Nothing) Then
                Me.tableSMSSetting.InitVars
            End If
        End If
        Me.tableStock = CType(MyBase.Tables("Stock"),StockDataTable)
        If (initTable = true) Then
            If (Not (Me.tableStock) Is Nothing) Then
                Me.tableStock.InitVars
            End If
        End If
        Me.tableStock_Product = CType(MyBase.Tables("Stock_Product"),Stock_ProductDataTable)
        If (initTable = true) Then
            If (Not (Me.tableStock_Product) Is Nothing) Then
                Me.tableStock_Product.InitVars
            End If
        End If
        Me.tableSubCategory = CType(MyBase.Tables("SubCategory"),SubCategoryDataTable)
        If (initTable = true) Then
            If (Not (Me.tableSubCategory) Is Nothing) Then
                Me.tableSubCategory.InitVars
            End If
        End If
        Me.tableSupplier = CType(MyBase.Tables("Supplier"),SupplierDataTable)
        If (initTable = true) Then
            If (Not (Me.tableSupplier) Is Nothing) Then
                Me.tableSupplier.InitVars
            End If
        End If
        Me.tableSupplierLedgerBook = CType(MyBase.Tables("SupplierLedgerBook"),SupplierLedgerBookDataTable)
        If (initTable = true) Then
            If (Not (Me.tableSupplierLedgerBook) Is Nothing) Then
                Me.tableSupplierLedgerBook.InitVars
            End If
        End If
        Me.tableTemp_Stock = CType(MyBase.Tables("Temp_Stock"),Temp_StockDataTable)
        If (initTable = true) Then
            If (Not (Me.tableTemp_Stock) Is Nothing) Then
                Me.tableTemp_Stock.InitVars
            End If
        End If
        Me.tableVoucher = CType(MyBase.Tables("Voucher"),VoucherDataTable)
        If (initTable = true) Then
            If (Not (Me.tableVoucher) Is Nothing) Then
                Me.tableVoucher.InitVars
            End If
        End If
        Me.tableVoucher_OtherDetails = CType(MyBase.Tables("Voucher_OtherDetails"),Voucher_OtherDetailsDataTable)
        If (initTable = true) Then
            If (Not (Me.tableVoucher_OtherDetails) Is Nothing) Then
                Me.tableVoucher_OtherDetails.InitVars
            End If
        End If
        Me.relationFK_Invoice_Payment_InvoiceInfo = Me.Relations("FK_Invoice_Payment_InvoiceInfo")
        Me.relationFK_Invoice_Product_InvoiceInfo = Me.Relations("FK_Invoice_Product_InvoiceInfo")
        Me.relationFK_Invoice_Product_Product = Me.Relations("FK_Invoice_Product_Product")
        Me.relationFK_Invoice1_Payment_InvoiceInfo1 = Me.Relations("FK_Invoice1_Payment_InvoiceInfo1")
        Me.relationFK_Invoice1_Product_InvoiceInfo1 = Me.Relations("FK_Invoice1_Product_InvoiceInfo1")
        Me.relationFK_Invoice1_Product_Product = Me.Relations("FK_Invoice1_Product_Product")
        Me.relationFK_InvoiceInfo_Customer = Me.Relations("FK_InvoiceInfo_Customer")
        Me.relationFK_InvoiceInfo_SalesMan = Me.Relations("FK_InvoiceInfo_SalesMan")
        Me.relationFK_InvoiceInfo1_Service = Me.Relations("FK_InvoiceInfo1_Service")
        Me.relationFK_Logs_Registration = Me.Relations("FK_Logs_Registration")
        Me.relationFK_Payment_Supplier = Me.Relations("FK_Payment_Supplier")
        Me.relationFK_Product_SubCategory = Me.Relations("FK_Product_SubCategory")
        Me.relationFK_Product_Join_Product = Me.Relations("FK_Product_Join_Product")
        Me.relationFK_Quotation_Customer = Me.Relations("FK_Quotation_Customer")
        Me.relationFK_Quotation_Join_Product = Me.Relations("FK_Quotation_Join_Product")
        Me.relationFK_Quotation_Join_Quotation = Me.Relations("FK_Quotation_Join_Quotation")
        Me.relationFK_Salesman_Commission_InvoiceInfo = Me.Relations("FK_Salesman_Commission_InvoiceInfo")
        Me.relationFK_Service_Customer = Me.Relations("FK_Service_Customer")
        Me.relationFK_Stock_Supplier = Me.Relations("FK_Stock_Supplier")
        Me.relationFK_Stock_Product_Product = Me.Relations("FK_Stock_Product_Product")
        Me.relationFK_Stock_Product_Stock = Me.Relations("FK_Stock_Product_Stock")
        Me.relationFK_SubCategory_Category = Me.Relations("FK_SubCategory_Category")
        Me.relationFK_Temp_Stock_Product = Me.Relations("FK_Temp_Stock_Product")
        Me.relationFK_Voucher_OtherDetails_Voucher = Me.Relations("FK_Voucher_OtherDetails_Voucher")
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Private Sub InitClass()
        Me.DataSetName = "SIS_DBDataSet1"
        Me.Prefix = ""
        Me.Namespace = "http://tempuri.org/SIS_DBDataSet1.xsd"
        Me.EnforceConstraints = true
        Me.SchemaSerializationMode = Global.System.Data.SchemaSerializationMode.IncludeSchema
        Me.tableActivation = New ActivationDataTable()
        MyBase.Tables.Add(Me.tableActivation)
        Me.tableCategory = New CategoryDataTable()
        MyBase.Tables.Add(Me.tableCategory)
        Me.tableCompany = New CompanyDataTable()
        MyBase.Tables.Add(Me.tableCompany)
        Me.tableCompany_Contacts = New Company_ContactsDataTable()
        MyBase.Tables.Add(Me.tableCompany_Contacts)
        Me.tableCustomer = New CustomerDataTable()
        MyBase.Tables.Add(Me.tableCustomer)
        Me.tableInvoice_Payment = New Invoice_PaymentDataTable()
        MyBase.Tables.Add(Me.tableInvoice_Payment)
        Me.tableInvoice_Product = New Invoice_ProductDataTable()
        MyBase.Tables.Add(Me.tableInvoice_Product)
        Me.tableInvoice1_Payment = New Invoice1_PaymentDataTable()
        MyBase.Tables.Add(Me.tableInvoice1_Payment)
        Me.tableInvoice1_Product = New Invoice1_ProductDataTable()
        MyBase.Tables.Add(Me.tableInvoice1_Product)
        Me.tableInvoiceInfo = New InvoiceInfoDataTable()
        MyBase.Tables.Add(Me.tableInvoiceInfo)
        Me.tableInvoiceInfo1 = New InvoiceInfo1DataTable()
        MyBase.Tables.Add(Me.tableInvoiceInfo1)
        Me.tableLedgerBook = New LedgerBookDataTable()
        MyBase.Tables.Add(Me.tableLedgerBook)
        Me.tableLogs = New LogsDataTable()
        MyBase.Tables.Add(Me.tableLogs)
        Me.tablePayment = New PaymentDataTable()
        MyBase.Tables.Add(Me.tablePayment)
        Me.tableProduct = New ProductDataTable()
        MyBase.Tables.Add(Me.tableProduct)
        Me.tableProduct_Join = New Product_JoinDataTable()
        MyBase.Tables.Add(Me.tableProduct_Join)
        Me.tableQuotation = New QuotationDataTable()
        MyBase.Tables.Add(Me.tableQuotation)
        Me.tableQuotation_Join = New Quotation_JoinDataTable()
        MyBase.Tables.Add(Me.tableQuotation_Join)
        Me.tableRegistration = New RegistrationDataTable()
        MyBase.Tables.Add(Me.tableRegistration)
        Me.tableSalesMan = New SalesManDataTable()
        MyBase.Tables.Add(Me.tableSalesMan)
        Me.tableSalesman_Commission = New Salesman_CommissionDataTable()
        MyBase.Tables.Add(Me.tableSalesman_Commission)
        Me.tableService = New ServiceDataTable()
        MyBase.Tables.Add(Me.tableService)
        Me.tableSMS = New SMSDataTable()
        MyBase.Tables.Add(Me.tableSMS)
        Me.tableSMSSetting = New SMSSettingDataTable()
        MyBase.Tables.Add(Me.tableSMSSetting)
        Me.tableStock = New StockDataTable()
        MyBase.Tables.Add(Me.tableStock)
        Me.tableStock_Product = New Stock_ProductDataTable()
        MyBase.Tables.Add(Me.tableStock_Product)
        Me.tableSubCategory = New SubCategoryDataTable()
        MyBase.Tables.Add(Me.tableSubCategory)
        Me.tableSupplier = New SupplierDataTable()
        MyBase.Tables.Add(Me.tableSupplier)
        Me.tableSupplierLedgerBook = New SupplierLedgerBookDataTable()
        MyBase.Tables.Add(Me.tableSupplierLedgerBook)
        Me.tableTemp_Stock = New Temp_StockDataTable()
        MyBase.Tables.Add(Me.tableTemp_Stock)
        Me.tableVoucher = New VoucherDataTable()
        MyBase.Tables.Add(Me.tableVoucher)
        Me.tableVoucher_OtherDetails = New Voucher_OtherDetailsDataTable()
        MyBase.Tables.Add(Me.tableVoucher_OtherDetails)
        Me.relationFK_Invoice_Payment_InvoiceInfo = New Global.System.Data.DataRelation("FK_Invoice_Payment_InvoiceInfo", New Global.System.Data.DataColumn() {Me.tableInvoiceInfo.Inv_IDColumn}, New Global.System.Data.DataColumn() {Me.tableInvoice_Payment.InvoiceIDColumn}, false)
        Me.Relations.Add(Me.relationFK_Invoice_Payment_InvoiceInfo)
        Me.relationFK_Invoice_Product_InvoiceInfo = New Global.System.Data.DataRelation("FK_Invoice_Product_InvoiceInfo", New Global.System.Data.DataColumn() {Me.tableInvoiceInfo.Inv_IDColumn}, New Global.System.Data.DataColumn() {Me.tableInvoice_Product.InvoiceIDColumn}, false)
        Me.Relations.Add(Me.relationFK_Invoice_Product_InvoiceInfo)
        Me.relationFK_Invoice_Product_Product = New Global.System.Data.DataRelation("FK_Invoice_Product_Product", New Global.System.Data.DataColumn() {Me.tableProduct.PIDColumn}, New Global.System.Data.DataColumn() {Me.tableInvoice_Product.ProductIDColumn}, false)
        Me.Relations.Add(Me.relationFK_Invoice_Product_Product)
        Me.relationFK_Invoice1_Payment_InvoiceInfo1 = New Global.System.Data.DataRelation("FK_Invoice1_Payment_InvoiceInfo1", New Global.System.Data.DataColumn() {Me.tableInvoiceInfo1.Inv_IDColumn}, New Global.System.Data.DataColumn() {Me.tableInvoice1_Payment.InvoiceIDColumn}, false)
        Me.Relations.Add(Me.relationFK_Invoice1_Payment_InvoiceInfo1)
        Me.relationFK_Invoice1_Product_InvoiceInfo1 = New Global.System.Data.DataRelation("FK_Invoice1_Product_InvoiceInfo1", New Global.System.Data.DataColumn() {Me.tableInvoiceInfo1.Inv_IDColumn}, New Global.System.Data.DataColumn() {Me.tableInvoice1_Product.InvoiceIDColumn}, false)
        Me.Relations.Add(Me.relationFK_Invoice1_Product_InvoiceInfo1)
        Me.relationFK_Invoice1_Product_Product = New Global.System.Data.DataRelation("FK_Invoice1_Product_Product", New Global.System.Data.DataColumn() {Me.tableProduct.PIDColumn}, New Global.System.Data.DataColumn() {Me.tableInvoice1_Product.ProductIDColumn}, false)
        Me.Relations.Add(Me.relationFK_Invoice1_Product_Product)
        Me.relationFK_InvoiceInfo_Customer = New Global.System.Data.DataRelation("FK_InvoiceInfo_Customer", New Global.System.Data.DataColumn() {Me.tableCustomer.IDColumn}, New Global.System.Data.DataColumn() {Me.tableInvoiceInfo.CustomerIDColumn}, false)
        Me.Relations.Add(Me.relationFK_InvoiceInfo_Customer)
        Me.relationFK_InvoiceInfo_SalesMan = New Global.System.Data.DataRelation("FK_InvoiceInfo_SalesMan", New Global.System.Data.DataColumn() {Me.tableSalesMan.SM_IDColumn}, New Global.System.Data.DataColumn() {Me.tableInvoiceInfo.SalesmanIDColumn}, false)
        Me.Relations.Add(Me.relationFK_InvoiceInfo_SalesMan)
        Me.relationFK_InvoiceInfo1_Service = New Global.System.Data.DataRelation("FK_InvoiceInfo1_Service", New Global.System.Data.DataColumn() {Me.tableService.S_IDColumn}, New Global.System.Data.DataColumn() {Me.tableInvoiceInfo1.ServiceIDColumn}, false)
        Me.Relations.Add(Me.relationFK_InvoiceInfo1_Service)
        Me.relationFK_Logs_Registration = New Global.System.Data.DataRelation("FK_Logs_Registration", New Global.System.Data.DataColumn() {Me.tableRegistration.UserIDColumn}, New Global.System.Data.DataColumn() {Me.tableLogs.UserIDColumn}, false)
        Me.Relations.Add(Me.relationFK_Logs_Registration)
        Me.relationFK_Payment_Supplier = New Global.System.Data.DataRelation("FK_Payment_Supplier", New Global.System.Data.DataColumn() {Me.tableSupplier.IDColumn}, New Global.System.Data.DataColumn() {Me.tablePayment.SupplierIDColumn}, false)
        Me.Relations.Add(Me.relationFK_Payment_Supplier)
        Me.relationFK_Product_SubCategory = New Global.System.Data.DataRelation("FK_Product_SubCategory", New Global.System.Data.DataColumn() {Me.tableSubCategory.IDColumn}, New Global.System.Data.DataColumn() {Me.tableProduct.SubCategoryIDColumn}, false)
        Me.Relations.Add(Me.relationFK_Product_SubCategory)
        Me.relationFK_Product_Join_Product = New Global.System.Data.DataRelation("FK_Product_Join_Product", New Global.System.Data.DataColumn() {Me.tableProduct.PIDColumn}, New Global.System.Data.DataColumn() {Me.tableProduct_Join.ProductIDColumn}, false)
        Me.Relations.Add(Me.relationFK_Product_Join_Product)
        Me.relationFK_Quotation_Customer = New Global.System.Data.DataRelation("FK_Quotation_Customer", New Global.System.Data.DataColumn() {Me.tableCustomer.IDColumn}, New Global.System.Data.DataColumn() {Me.tableQuotation.CustomerIDColumn}, false)
        Me.Relations.Add(Me.relationFK_Quotation_Customer)
        Me.relationFK_Quotation_Join_Product = New Global.System.Data.DataRelation("FK_Quotation_Join_Product", New Global.System.Data.DataColumn() {Me.tableProduct.PIDColumn}, New Global.System.Data.DataColumn() {Me.tableQuotation_Join.ProductIDColumn}, false)
        Me.Relations.Add(Me.relationFK_Quotation_Join_Product)
        Me.relationFK_Quotation_Join_Quotation = New Global.System.Data.DataRelation("FK_Quotation_Join_Quotation", New Global.System.Data.DataColumn() {Me.tableQuotation.Q_IDColumn}, New Global.System.Data.DataColumn() {Me.tableQuotation_Join.QuotationIDColumn}, false)
        Me.Relations.Add(Me.relationFK_Quotation_Join_Quotation)
        Me.relationFK_Salesman_Commission_InvoiceInfo = New Global.System.Data.DataRelation("FK_Salesman_Commission_InvoiceInfo", New Global.System.Data.DataColumn() {Me.tableInvoiceInfo.Inv_IDColumn}, New Global.System.Data.DataColumn() {Me.tableSalesman_Commission.InvoiceIDColumn}, false)
        Me.Relations.Add(Me.relationFK_Salesman_Commission_InvoiceInfo)
        Me.relationFK_Service_Customer = New Global.System.Data.DataRelation("FK_Service_Customer", New Global.System.Data.DataColumn() {Me.tableCustomer.IDColumn}, New Global.System.Data.DataColumn() {Me.tableService.CustomerIDColumn}, false)
        Me.Relations.Add(Me.relationFK_Service_Customer)
        Me.relationFK_Stock_Supplier = New Global.System.Data.DataRelation("FK_Stock_Supplier", New Global.System.Data.DataColumn() {Me.tableSupplier.IDColumn}, New Global.System.Data.DataColumn() {Me.tableStock.SupplierIDColumn}, false)
        Me.Relations.Add(Me.relationFK_Stock_Supplier)
        Me.relationFK_Stock_Product_Product = New Global.System.Data.DataRelation("FK_Stock_Product_Product", New Global.System.Data.DataColumn() {Me.tableProduct.PIDColumn}, New Global.System.Data.DataColumn() {Me.tableStock_Product.ProductIDColumn}, false)
        Me.Relations.Add(Me.relationFK_Stock_Product_Product)
        Me.relationFK_Stock_Product_Stock = New Global.System.Data.DataRelation("FK_Stock_Product_Stock", New Global.System.Data.DataColumn() {Me.tableStock.ST_IDColumn}, New Global.System.Data.DataColumn() {Me.tableStock_Product.StockIDColumn}, false)
        Me.Relations.Add(Me.relationFK_Stock_Product_Stock)
        Me.relationFK_SubCategory_Category = New Global.System.Data.DataRelation("FK_SubCategory_Category", New Global.System.Data.DataColumn() {Me.tableCategory.CategoryNameColumn}, New Global.System.Data.DataColumn() {Me.tableSubCategory.CategoryColumn}, false)
        Me.Relations.Add(Me.relationFK_SubCategory_Category)
        Me.relationFK_Temp_Stock_Product = New Global.System.Data.DataRelation("FK_Temp_Stock_Product", New Global.System.Data.DataColumn() {Me.tableProduct.PIDColumn}, New Global.System.Data.DataColumn() {Me.tableTemp_Stock.ProductIDColumn}, false)
        Me.Relations.Add(Me.relationFK_Temp_Stock_Product)
        Me.relationFK_Voucher_OtherDetails_Voucher = New Global.System.Data.DataRelation("FK_Voucher_OtherDetails_Voucher", New Global.System.Data.DataColumn() {Me.tableVoucher.IdColumn}, New Global.System.Data.DataColumn() {Me.tableVoucher_OtherDetails.VoucherIDColumn}, false)
        Me.Relations.Add(Me.relationFK_Voucher_OtherDetails_Voucher)
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Private Function ShouldSerializeActivation() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Private Function ShouldSerializeCategory() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Private Function ShouldSerializeCompany() As Boolean
        Return false
    End Function
    
End Class
