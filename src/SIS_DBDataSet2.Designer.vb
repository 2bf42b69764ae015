'''<summary>
'''Represents a strongly typed in-memory cache of data.
'''</summary>
<Global.System.Serializable(),  _
 Global.System.ComponentModel.DesignerCategoryAttribute("code"),  _
 Global.System.ComponentModel.ToolboxItem(true),  _
 Global.System.Xml.Serialization.XmlSchemaProviderAttribute("GetTypedDataSetSchema"),  _
 Global.System.Xml.Serialization.XmlRootAttribute("SIS_DBDataSet2"),  _
 Global.System.ComponentModel.Design.HelpKeywordAttribute("vs.data.DataSet")>  _
Partial Public Class SIS_DBDataSet2
    Inherits Global.System.Data.DataSet
    
    Private tableActivation As ActivationDataTable
    
    Private tableCategory As CategoryDataTable
    
    Private tableCompany As CompanyDataTable
    
    Private tableCompany_Contacts As Company_ContactsDataTable
    
    Private tableCustomer As CustomerDataTable
    
    Private tableEmailSetting As EmailSettingDataTable
    
    Private tableInvoice_Payment As Invoice_PaymentDataTable
    
    Private tableInvoice_Product As Invoice_ProductDataTable
    
    Private tableInvoice1_Payment As Invoice1_PaymentDataTable
    
    Private tableInvoice1_Product As Invoice1_ProductDataTable
    
    Private tableInvoiceInfo As InvoiceInfoDataTable
    
    Private tableInvoiceInfo1 As InvoiceInfo1DataTable
    
    Private tableLedgerBook As LedgerBookDataTable
    
    Private tableLogs As LogsDataTable
    
    Private tablePayment As PaymentDataTable
    
    Private tableProduct As ProductDataTable
    
    Private tableProduct_Join As Product_JoinDataTable
    
    Private tablePurchaseReturn As PurchaseReturnDataTable
    
    Private tablePurchaseReturn_Join As PurchaseReturn_JoinDataTable
    
    Private tableQuotation As QuotationDataTable
    
    Private tableQuotation_Join As Quotation_JoinDataTable
    
    Private tableRegistration As RegistrationDataTable
    
    Private tableSalesMan As SalesManDataTable
    
    Private tableSalesman_Commission As Salesman_CommissionDataTable
    
    Private tableSalesReturn As SalesReturnDataTable
    
    Private tableSalesReturn_Join As SalesReturn_JoinDataTable
    
    Private tableService As ServiceDataTable
    
    Private tableSMS As SMSDataTable
    
    Private tableSMSSetting As SMSSettingDataTable
    
    Private tableStock As StockDataTable
    
    Private tableStock_Product As Stock_ProductDataTable
    
    Private tableSubCategory As SubCategoryDataTable
    
    Private tableSupplier As SupplierDataTable
    
    Private tableSupplierLedgerBook As SupplierLedgerBookDataTable
    
    Private tableTemp_Stock As Temp_StockDataTable
    
    Private tableVoucher As VoucherDataTable
    
    Private tableVoucher_OtherDetails As Voucher_OtherDetailsDataTable
    
    Private relationFK_Invoice_Payment_InvoiceInfo As Global.System.Data.DataRelation
    
    Private relationFK_Invoice_Product_InvoiceInfo As Global.System.Data.DataRelation
    
    Private relationFK_Invoice_Product_Product As Global.System.Data.DataRelation
    
    Private relationFK_Invoice1_Payment_InvoiceInfo1 As Global.System.Data.DataRelation
    
    Private relationFK_Invoice1_Product_InvoiceInfo1 As Global.System.Data.DataRelation
    
    Private relationFK_Invoice1_Product_Product As Global.System.Data.DataRelation
    
    Private relationFK_InvoiceInfo_Customer As Global.System.Data.DataRelation
    
    Private relationFK_InvoiceInfo_SalesMan As Global.System.Data.DataRelation
    
    Private relationFK_InvoiceInfo1_Service As Global.System.Data.DataRelation
    
    Private relationFK_Logs_Registration As Global.System.Data.DataRelation
    
    Private relationFK_Payment_Supplier As Global.System.Data.DataRelation
    
    Private relationFK_Product_SubCategory As Global.System.Data.DataRelation
    
    Private relationFK_Product_Join_Product As Global.System.Data.DataRelation
    
    Private relationFK_PurchaseReturn_Stock As Global.System.Data.DataRelation
    
    Private relationFK_PurchaseReturn_Join_PurchaseReturn As Global.System.Data.DataRelation
    
    Private relationFK_Quotation_Customer As Global.System.Data.DataRelation
    
    Private relationFK_Quotation_Join_Product As Global.System.Data.DataRelation
    
    Private relationFK_Quotation_Join_Quotation As Global.System.Data.DataRelation
    
    Private relationFK_Salesman_Commission_InvoiceInfo As Global.System.Data.DataRelation
    
    Private relationFK_SalesReturn_Stock As Global.System.Data.DataRelation
    
    Private relationFK_SalesReturn_Join_SalesReturn As Global.System.Data.DataRelation
    
    Private relationFK_Service_Customer As Global.System.Data.DataRelation
    
    Private relationFK_Stock_Supplier As Global.System.Data.DataRelation
    
    Private relationFK_Stock_Product_Product As Global.System.Data.DataRelation
    
    Private relationFK_Stock_Product_Stock As Global.System.Data.DataRelation
    
    Private relationFK_SubCategory_Category As Global.System.Data.DataRelation
    
    Private relationFK_Temp_Stock_Product As Global.System.Data.DataRelation
    
    Private relationFK_Voucher_OtherDetails_Voucher As Global.System.Data.DataRelation
    
    Private _schemaSerializationMode As Global.System.Data.SchemaSerializationMode = Global.System.Data.SchemaSerializationMode.IncludeSchema
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Public Sub New()
        MyBase.New
        Me.BeginInit
        Me.InitClass
        Dim schemaChangedHandler As Global.System.ComponentModel.CollectionChangeEventHandler = AddressOf Me.SchemaChanged
        AddHandler MyBase.Tables.CollectionChanged, schemaChangedHandler
        AddHandler MyBase.Relations.CollectionChanged, schemaChangedHandler
        Me.EndInit
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context, false)
        If (Me.IsBinarySerialized(info, context) = true) Then
            Me.InitVars(false)
            Dim schemaChangedHandler1 As Global.System.ComponentModel.CollectionChangeEventHandler = AddressOf Me.SchemaChanged
            AddHandler Me.Tables.CollectionChanged, schemaChangedHandler1
            AddHandler Me.Relations.CollectionChanged, schemaChangedHandler1
            Return
        End If
        Dim strSchema As String = CType(info.GetValue("XmlSchema", GetType(String)),String)
        If (Me.DetermineSchemaSerializationMode(info, context) = Global.System.Data.SchemaSerializationMode.IncludeSchema) Then
            Dim ds As Global.System.Data.DataSet = New Global.System.Data.DataSet()
            ds.ReadXmlSchema(New Global.System.Xml.XmlTextReader(New Global.System.IO.StringReader(strSchema)))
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
            If (Not (ds.Tables("EmailSetting")) Is Nothing) Then
                MyBase.Tables.Add(New EmailSettingDataTable(ds.Tables("EmailSetting")))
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
            If (Not (ds.Tables("PurchaseReturn")) Is Nothing) Then
                MyBase.Tables.Add(New PurchaseReturnDataTable(ds.Tables("PurchaseReturn")))
            End If
            If (Not (ds.Tables("PurchaseReturn_Join")) Is Nothing) Then
                MyBase.Tables.Add(New PurchaseReturn_JoinDataTable(ds.Tables("PurchaseReturn_Join")))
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
            If (Not (ds.Tables("SalesReturn")) Is Nothing) Then
                MyBase.Tables.Add(New SalesReturnDataTable(ds.Tables("SalesReturn")))
            End If
            If (Not (ds.Tables("SalesReturn_Join")) Is Nothing) Then
                MyBase.Tables.Add(New SalesReturn_JoinDataTable(ds.Tables("SalesReturn_Join")))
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
            Me.ReadXmlSchema(New Global.System.Xml.XmlTextReader(New Global.System.IO.StringReader(strSchema)))
        End If
        Me.GetSerializationData(info, context)
        Dim schemaChangedHandler As Global.System.ComponentModel.CollectionChangeEventHandler = AddressOf Me.SchemaChanged
        AddHandler MyBase.Tables.CollectionChanged, schemaChangedHandler
        AddHandler Me.Relations.CollectionChanged, schemaChangedHandler
    End Sub
End Class
