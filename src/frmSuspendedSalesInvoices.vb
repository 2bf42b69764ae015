' Declares the designer half of a dockable form (it inherits DockContent) with two linked
' DataGridViews: one for invoices and one for their item lines. Filter inputs, total labels and
' action buttons sit beside the grids. Private flags, a nullable revision number and string
' constants are kept here for use by the rest of the partial class. Dispose releases the
' designer's component container and then hands off to the base class.
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports System.Threading

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmSuspendedSalesInvoices
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets Handles clauses in the class bind to these controls. Assigning a new
    ''' instance to one of these fields detaches handlers from the old control and attaches them to
    ''' the new one.
    ''' </summary>
    Friend WithEvents pnlRoot As Panel
    Friend WithEvents splitMain As SplitContainer
    Friend WithEvents grpItems As GroupBox
    Friend WithEvents dgwItems As DataGridView
    Friend WithEvents pnlFooter As Panel
    Friend WithEvents lblBalanceTotalCaption As Label
    Friend WithEvents lblBalanceTotalValue As Label
    Friend WithEvents lblInvoiceTotalCaption As Label
    Friend WithEvents lblInvoiceTotalValue As Label
    Friend WithEvents lblInvoiceCountCaption As Label
    Friend WithEvents lblInvoiceCountValue As Label
    Friend WithEvents btnContinue As Button
    Friend WithEvents btnDelete As Button
    Friend WithEvents btnClose As Button
    Friend WithEvents pnlFilters As Panel
    Friend WithEvents btnReset As Button
    Friend WithEvents btnSearch As Button
    Friend WithEvents chkAutoSearch As CheckBox
    Friend WithEvents cmbDeliveryEmployeeFilter As ComboBox
    Friend WithEvents lblDeliveryEmployeeFilter As Label
    Friend WithEvents cmbPaymentMethodFilter As ComboBox
    Friend WithEvents lblPaymentMethodFilter As Label
    Friend WithEvents cmbWarehouseFilter As ComboBox
    Friend WithEvents lblWarehouseFilter As Label
    Friend WithEvents txtCustomerNameFilter As TextBox
    Friend WithEvents lblCustomerNameFilter As Label
    Friend WithEvents txtInvoiceNoFilter As TextBox
    Friend WithEvents lblInvoiceNoFilter As Label
    Friend WithEvents dtpDateTo As DateTimePicker
    Friend WithEvents lblDateTo As Label
    Friend WithEvents dtpDateFrom As DateTimePicker
    Friend WithEvents lblDateFrom As Label
    Friend WithEvents pnlHeader As Panel
    ''' <summary>
    ''' These are item-grid columns, declared as fields so code can reach a column directly instead
    ''' of looking it up by name.
    ''' </summary>
    Friend WithEvents colItemCode As DataGridViewTextBoxColumn
    Friend WithEvents colItemName As DataGridViewTextBoxColumn
    Friend WithEvents colUnitName As DataGridViewTextBoxColumn
    Friend WithEvents colQty As DataGridViewTextBoxColumn
    Friend WithEvents colPrice As DataGridViewTextBoxColumn
    Friend WithEvents colDiscount As DataGridViewTextBoxColumn
    Friend WithEvents colItemTotal As DataGridViewTextBoxColumn
    Friend WithEvents colExpiry As DataGridViewTextBoxColumn
    Friend WithEvents dgwInvoices As DataGridView
    Friend WithEvents lblTitle As Label
    Friend WithEvents btnPrintRecipt As Button
    ''' <summary>
    ''' These are invoice-grid columns. The grand total, paid and balance columns sit side by side
    ''' so a row's figures can be read together.
    ''' </summary>
    Friend WithEvents colInvID As DataGridViewTextBoxColumn
    Friend WithEvents colInvoiceNo As DataGridViewTextBoxColumn
    Friend WithEvents colInvoiceDate As DataGridViewTextBoxColumn
    Friend WithEvents colCustomerDbId As DataGridViewTextBoxColumn
    Friend WithEvents colCustomerCode As DataGridViewTextBoxColumn
    Friend WithEvents colCustomerName As DataGridViewTextBoxColumn
    Friend WithEvents colCustomerAddress As DataGridViewTextBoxColumn
    Friend WithEvents colSalesmanName As DataGridViewTextBoxColumn
    Friend WithEvents colItemsCount As DataGridViewTextBoxColumn
    Friend WithEvents colPaymentMethod As DataGridViewTextBoxColumn
    Friend WithEvents colGrandTotal As DataGridViewTextBoxColumn
    Friend WithEvents colTotalPaid As DataGridViewTextBoxColumn
    Friend WithEvents colBalance As DataGridViewTextBoxColumn
    Friend WithEvents colStoreName As DataGridViewTextBoxColumn
    Friend WithEvents colRemarks As DataGridViewTextBoxColumn

    ''' <summary>
    ''' These fields have no initializer, so each Boolean starts False when the form is built.
    ''' </summary>
    Private _itemEditInProgress As Boolean
    Private _autoSearchSettingsLoaded As Boolean
    Private _loadingInvoices As Boolean
    ''' <summary>
    ''' Long? holds Nothing when no revision is recorded, which keeps "none" distinct from a real
    ''' revision of 0.
    ''' </summary>
    Private _selectedInvoiceRevision As Long?

    ''' <summary>
    ''' Statuses and the payment method are plain Integer constants rather than an enum, so they
    ''' compare directly against raw integer values.
    ''' </summary>
    Private Const InvoiceStatusDraft As Integer = 0
    Private Const InvoiceStatusCompleted As Integer = 1
    Private Const InvoiceStatusDeleted As Integer = 2
    Private Const PaymentMethodHomeDelivery As Integer = 2
    Private Const DeliverySuspendedColumnName As String = "IsDeliverySuspended"
    Private Const StockPostedColumnName As String = "StockPosted"
    ''' <summary>
    ''' Keeping these names as constants means every lookup uses one spelling. Editing a value
    ''' changes the key at every use, so any column created under the old name would no longer
    ''' match.
    ''' </summary>
    Private Const ItemLineIdColumnName As String = "colLineIdHidden"
    Private Const ItemProductIdColumnName As String = "colProductIdHidden"
    Private Const ItemBarcodeColumnName As String = "colBarcodeHidden"
    Private Const ItemUnitFactorColumnName As String = "colUnitFactorHidden"
    Private Const ItemBaseQtyColumnName As String = "colBaseQtyHidden"
    Private Const ItemStoredExpiryColumnName As String = "colStoredExpiryHidden"
    Private Const ItemBatchBalanceColumnName As String = "colBatchBalance"
    Private Const ItemTotalBalanceColumnName As String = "colTotalBalance"
    Private Const InvoiceSelectedColumnName As String = "colInvoiceSelected"

    ''' <summary>
    ''' These fields are not WithEvents, so Handles cannot target them; their events must be
    ''' attached with AddHandler.
    ''' </summary>
    Private btnFleet As Button
    Private btnSelectAll As Button
    Private _invoiceContextMenu As ContextMenuStrip
    Private _itemsContextMenu As ContextMenuStrip

    Private Const InvoiceDeliveryStatusColumnName As String = "colDeliveryStatus"
    Private cmbDeliveryStatusFilter As ComboBox
    Private grpDeliveryLog As GroupBox
    Private dgwDeliveryLog As DataGridView
    ''' <summary>
    ''' Two separate flags let the code record that a check has run apart from what the check found.
    ''' </summary>
    Private _fleetSchemaChecked As Boolean
    Private _fleetSchemaReady As Boolean

    'DockContent overrides Dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally ensures the base Dispose still runs even if disposing the component
        ' container throws.
        Try
            ' The container is released only when disposing is True. On the finalizer path it is
            ' left alone, because managed objects may already have been collected.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
