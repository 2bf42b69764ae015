Option Strict Off
Option Explicit On

Partial Public Class SIS_DBDataSet
    Inherits Global.System.Data.DataSet
    
    Partial Public Class Invoice_ProductRow
        Inherits Global.System.Data.DataRow
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property IPo_ID() As Integer
            Get
                Return CType(Me(Me.tableInvoice_Product.IPo_IDColumn),Integer)
            End Get
            Set
                Me(Me.tableInvoice_Product.IPo_IDColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property InvoiceID() As Integer
            Get
                Return CType(Me(Me.tableInvoice_Product.InvoiceIDColumn),Integer)
            End Get
            Set
                Me(Me.tableInvoice_Product.InvoiceIDColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property ProductID() As Integer
            Get
                Return CType(Me(Me.tableInvoice_Product.ProductIDColumn),Integer)
            End Get
            Set
                Me(Me.tableInvoice_Product.ProductIDColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property CostPrice() As Decimal
            Get
                Return CType(Me(Me.tableInvoice_Product.CostPriceColumn),Decimal)
            End Get
            Set
                Me(Me.tableInvoice_Product.CostPriceColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property SellingPrice() As Decimal
            Get
                Return CType(Me(Me.tableInvoice_Product.SellingPriceColumn),Decimal)
            End Get
            Set
                Me(Me.tableInvoice_Product.SellingPriceColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property Margin() As Decimal
            Get
                Return CType(Me(Me.tableInvoice_Product.MarginColumn),Decimal)
            End Get
            Set
                Me(Me.tableInvoice_Product.MarginColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property Qty() As Integer
            Get
                Return CType(Me(Me.tableInvoice_Product.QtyColumn),Integer)
            End Get
            Set
                Me(Me.tableInvoice_Product.QtyColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property Amount() As Decimal
            Get
                Return CType(Me(Me.tableInvoice_Product.AmountColumn),Decimal)
            End Get
            Set
                Me(Me.tableInvoice_Product.AmountColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property DiscountPer() As Decimal
            Get
                Return CType(Me(Me.tableInvoice_Product.DiscountPerColumn),Decimal)
            End Get
            Set
                Me(Me.tableInvoice_Product.DiscountPerColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property Discount() As Decimal
            Get
                Return CType(Me(Me.tableInvoice_Product.DiscountColumn),Decimal)
            End Get
            Set
                Me(Me.tableInvoice_Product.DiscountColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property VATPer() As Decimal
            Get
                Return CType(Me(Me.tableInvoice_Product.VATPerColumn),Decimal)
            End Get
            Set
                Me(Me.tableInvoice_Product.VATPerColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property VAT() As Decimal
            Get
                Return CType(Me(Me.tableInvoice_Product.VATColumn),Decimal)
            End Get
            Set
                Me(Me.tableInvoice_Product.VATColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property TotalAmount() As Decimal
            Get
                Return CType(Me(Me.tableInvoice_Product.TotalAmountColumn),Decimal)
            End Get
            Set
                Me(Me.tableInvoice_Product.TotalAmountColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property Barcode() As String
            Get
                Try 
                    Return CType(Me(Me.tableInvoice_Product.BarcodeColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Barcode' in table 'Invoice_Product' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableInvoice_Product.BarcodeColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property InvoiceInfoRow() As InvoiceInfoRow
            Get
                Return CType(Me.GetParentRow(Me.Table.ParentRelations("FK_Invoice_Product_InvoiceInfo")),InvoiceInfoRow)
            End Get
            Set
                Me.SetParentRow(value, Me.Table.ParentRelations("FK_Invoice_Product_InvoiceInfo"))
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property ProductRow() As ProductRow
            Get
                Return CType(Me.GetParentRow(Me.Table.ParentRelations("FK_Invoice_Product_Product")),ProductRow)
            End Get
            Set
                Me.SetParentRow(value, Me.Table.ParentRelations("FK_Invoice_Product_Product"))
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Function IsBarcodeNull() As Boolean
            Return Me.IsNull(Me.tableInvoice_Product.BarcodeColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Sub SetBarcodeNull()
            Me(Me.tableInvoice_Product.BarcodeColumn) = Global.System.Convert.DBNull
        End Sub
    End Class
    
    '''<summary>
    '''Represents strongly named DataRow class.
    '''</summary>
    Partial Public Class Invoice1_PaymentRow
        Inherits Global.System.Data.DataRow
        
        Private tableInvoice1_Payment As Invoice1_PaymentDataTable
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableInvoice1_Payment = CType(Me.Table,Invoice1_PaymentDataTable)
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property IP_ID() As Integer
            Get
                Return CType(Me(Me.tableInvoice1_Payment.IP_IDColumn),Integer)
            End Get
            Set
                Me(Me.tableInvoice1_Payment.IP_IDColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property InvoiceID() As Integer
            Get
                Return CType(Me(Me.tableInvoice1_Payment.InvoiceIDColumn),Integer)
            End Get
            Set
                Me(Me.tableInvoice1_Payment.InvoiceIDColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property PaymentDate() As Date
            Get
                Return CType(Me(Me.tableInvoice1_Payment.PaymentDateColumn),Date)
            End Get
            Set
                Me(Me.tableInvoice1_Payment.PaymentDateColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property TotalPaid() As Decimal
            Get
                Return CType(Me(Me.tableInvoice1_Payment.TotalPaidColumn),Decimal)
            End Get
            Set
                Me(Me.tableInvoice1_Payment.TotalPaidColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property PaymentMode() As String
            Get
                Return CType(Me(Me.tableInvoice1_Payment.PaymentModeColumn),String)
            End Get
            Set
                Me(Me.tableInvoice1_Payment.PaymentModeColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property InvoiceInfo1Row() As InvoiceInfo1Row
            Get
                Return CType(Me.GetParentRow(Me.Table.ParentRelations("FK_Invoice1_Payment_InvoiceInfo1")),InvoiceInfo1Row)
            End Get
            Set
                Me.SetParentRow(value, Me.Table.ParentRelations("FK_Invoice1_Payment_InvoiceInfo1"))
            End Set
        End Property
    End Class
    
    '''<summary>
    '''Represents strongly named DataRow class.
    '''</summary>
    Partial Public Class Invoice1_ProductRow
        Inherits Global.System.Data.DataRow
        
        Private tableInvoice1_Product As Invoice1_ProductDataTable
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableInvoice1_Product = CType(Me.Table,Invoice1_ProductDataTable)
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property Ipo_ID() As Integer
            Get
                Return CType(Me(Me.tableInvoice1_Product.Ipo_IDColumn),Integer)
            End Get
            Set
                Me(Me.tableInvoice1_Product.Ipo_IDColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property InvoiceID() As Integer
            Get
                Return CType(Me(Me.tableInvoice1_Product.InvoiceIDColumn),Integer)
            End Get
            Set
                Me(Me.tableInvoice1_Product.InvoiceIDColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property ProductID() As Integer
            Get
                Return CType(Me(Me.tableInvoice1_Product.ProductIDColumn),Integer)
            End Get
            Set
                Me(Me.tableInvoice1_Product.ProductIDColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property CostPrice() As Decimal
            Get
                Return CType(Me(Me.tableInvoice1_Product.CostPriceColumn),Decimal)
            End Get
            Set
                Me(Me.tableInvoice1_Product.CostPriceColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property SellingPrice() As Decimal
            Get
                Return CType(Me(Me.tableInvoice1_Product.SellingPriceColumn),Decimal)
            End Get
            Set
                Me(Me.tableInvoice1_Product.SellingPriceColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property Margin() As Decimal
            Get
                Return CType(Me(Me.tableInvoice1_Product.MarginColumn),Decimal)
            End Get
            Set
                Me(Me.tableInvoice1_Product.MarginColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property Qty() As Integer
            Get
                Return CType(Me(Me.tableInvoice1_Product.QtyColumn),Integer)
            End Get
            Set
                Me(Me.tableInvoice1_Product.QtyColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property Amount() As Decimal
            Get
                Return CType(Me(Me.tableInvoice1_Product.AmountColumn),Decimal)
            End Get
            Set
                Me(Me.tableInvoice1_Product.AmountColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property DiscountPer() As Decimal
            Get
                Return CType(Me(Me.tableInvoice1_Product.DiscountPerColumn),Decimal)
            End Get
            Set
                Me(Me.tableInvoice1_Product.DiscountPerColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property Discount() As Decimal
            Get
                Return CType(Me(Me.tableInvoice1_Product.DiscountColumn),Decimal)
            End Get
            Set
                Me(Me.tableInvoice1_Product.DiscountColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property VATPer() As Decimal
            Get
                Return CType(Me(Me.tableInvoice1_Product.VATPerColumn),Decimal)
            End Get
            Set
                Me(Me.tableInvoice1_Product.VATPerColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property VAT() As Decimal
            Get
                Return CType(Me(Me.tableInvoice1_Product.VATColumn),Decimal)
            End Get
            Set
                Me(Me.tableInvoice1_Product.VATColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property TotalAmount() As Decimal
            Get
                Return CType(Me(Me.tableInvoice1_Product.TotalAmountColumn),Decimal)
            End Get
            Set
                Me(Me.tableInvoice1_Product.TotalAmountColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property InvoiceInfo1Row() As InvoiceInfo1Row
            Get
                Return CType(Me.GetParentRow(Me.Table.ParentRelations("FK_Invoice1_Product_InvoiceInfo1")),InvoiceInfo1Row)
            End Get
            Set
                Me.SetParentRow(value, Me.Table.ParentRelations("FK_Invoice1_Product_InvoiceInfo1"))
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property ProductRow() As ProductRow
            Get
                Return CType(Me.GetParentRow(Me.Table.ParentRelations("FK_Invoice1_Product_Product")),ProductRow)
            End Get
            Set
                Me.SetParentRow(value, Me.Table.ParentRelations("FK_Invoice1_Product_Product"))
            End Set
        End Property
    End Class
    
    '''<summary>
    '''Represents strongly named DataRow class.
    '''</summary>
    Partial Public Class InvoiceInfoRow
        Inherits Global.System.Data.DataRow
        
        Private tableInvoiceInfo As InvoiceInfoDataTable
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableInvoiceInfo = CType(Me.Table,InvoiceInfoDataTable)
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property Inv_ID() As Integer
            Get
                Return CType(Me(Me.tableInvoiceInfo.Inv_IDColumn),Integer)
            End Get
            Set
                Me(Me.tableInvoiceInfo.Inv_IDColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property InvoiceNo() As String
            Get
                Return CType(Me(Me.tableInvoiceInfo.InvoiceNoColumn),String)
            End Get
            Set
                Me(Me.tableInvoiceInfo.InvoiceNoColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property InvoiceDate() As Date
            Get
                Return CType(Me(Me.tableInvoiceInfo.InvoiceDateColumn),Date)
            End Get
            Set
                Me(Me.tableInvoiceInfo.InvoiceDateColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property CustomerID() As Integer
            Get
                Return CType(Me(Me.tableInvoiceInfo.CustomerIDColumn),Integer)
            End Get
            Set
                Me(Me.tableInvoiceInfo.CustomerIDColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property GrandTotal() As Decimal
            Get
                Return CType(Me(Me.tableInvoiceInfo.GrandTotalColumn),Decimal)
            End Get
            Set
                Me(Me.tableInvoiceInfo.GrandTotalColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property TotalPaid() As Decimal
            Get
                Return CType(Me(Me.tableInvoiceInfo.TotalPaidColumn),Decimal)
            End Get
            Set
                Me(Me.tableInvoiceInfo.TotalPaidColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property Balance() As Decimal
            Get
                Return CType(Me(Me.tableInvoiceInfo.BalanceColumn),Decimal)
            End Get
            Set
                Me(Me.tableInvoiceInfo.BalanceColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property Remarks() As String
            Get
                Try 
                    Return CType(Me(Me.tableInvoiceInfo.RemarksColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Remarks' in table 'InvoiceInfo' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableInvoiceInfo.RemarksColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property CustomerRow() As CustomerRow
            Get
                Return CType(Me.GetParentRow(Me.Table.ParentRelations("FK_InvoiceInfo_Customer")),CustomerRow)
            End Get
            Set
                Me.SetParentRow(value, Me.Table.ParentRelations("FK_InvoiceInfo_Customer"))
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Function IsRemarksNull() As Boolean
            Return Me.IsNull(Me.tableInvoiceInfo.RemarksColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Sub SetRemarksNull()
            Me(Me.tableInvoiceInfo.RemarksColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Function GetInvoice_PaymentRows() As Invoice_PaymentRow()
            If (Me.Table.ChildRelations("FK_Invoice_Payment_InvoiceInfo") Is Nothing) Then
                Return New Invoice_PaymentRow(-1) {}
            Else
                Return CType(MyBase.GetChildRows(Me.Table.ChildRelations("FK_Invoice_Payment_InvoiceInfo")),Invoice_PaymentRow())
            End If
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Function GetInvoice_ProductRows() As Invoice_ProductRow()
            If (Me.Table.ChildRelations("FK_Invoice_Product_InvoiceInfo") Is Nothing) Then
                Return New Invoice_ProductRow(-1) {}
            Else
                Return CType(MyBase.GetChildRows(Me.Table.ChildRelations("FK_Invoice_Product_InvoiceInfo")),Invoice_ProductRow())
            End If
        End Function
    End Class
    
    '''<summary>
    '''Represents strongly named DataRow class.
    '''</summary>
    Partial Public Class InvoiceInfo1Row
        Inherits Global.System.Data.DataRow
        
        Private tableInvoiceInfo1 As InvoiceInfo1DataTable
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableInvoiceInfo1 = CType(Me.Table,InvoiceInfo1DataTable)
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property Inv_ID() As Integer
            Get
                Return CType(Me(Me.tableInvoiceInfo1.Inv_IDColumn),Integer)
            End Get
            Set
                Me(Me.tableInvoiceInfo1.Inv_IDColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property InvoiceNo() As String
            Get
                Return CType(Me(Me.tableInvoiceInfo1.InvoiceNoColumn),String)
            End Get
            Set
                Me(Me.tableInvoiceInfo1.InvoiceNoColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property InvoiceDate() As Date
            Get
                Return CType(Me(Me.tableInvoiceInfo1.InvoiceDateColumn),Date)
            End Get
            Set
                Me(Me.tableInvoiceInfo1.InvoiceDateColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property ServiceID() As Integer
            Get
                Return CType(Me(Me.tableInvoiceInfo1.ServiceIDColumn),Integer)
            End Get
            Set
                Me(Me.tableInvoiceInfo1.ServiceIDColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property RepairCharges() As Decimal
            Get
                Return CType(Me(Me.tableInvoiceInfo1.RepairChargesColumn),Decimal)
            End Get
            Set
                Me(Me.tableInvoiceInfo1.RepairChargesColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property Upfront() As Decimal
            Get
                Return CType(Me(Me.tableInvoiceInfo1.UpfrontColumn),Decimal)
            End Get
            Set
                Me(Me.tableInvoiceInfo1.UpfrontColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property ProductCharges() As Decimal
            Get
                Return CType(Me(Me.tableInvoiceInfo1.ProductChargesColumn),Decimal)
            End Get
            Set
                Me(Me.tableInvoiceInfo1.ProductChargesColumn) = value
            End Set
        End Property
        
    End Class
    
End Class
