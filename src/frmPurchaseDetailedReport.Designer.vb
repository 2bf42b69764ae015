Partial Class frmPurchaseDetailedReport
    Inherits System.Windows.Forms.Form

    Private ReadOnly pnlHeader As Panel = New Panel
    Private ReadOnly lblTitle As Label = New Label

    Private ReadOnly pnlFilters As Panel = New Panel
    Private ReadOnly lblWarehouse As Label = New Label
    Private ReadOnly cmbWarehouse As ComboBox = New ComboBox
    Private ReadOnly lblPayment As Label = New Label
    Private ReadOnly cmbPayment As ComboBox = New ComboBox
    Private ReadOnly lblFrom As Label = New Label
    Private ReadOnly dtpFrom As DateTimePicker = New DateTimePicker
    Private ReadOnly lblTo As Label = New Label
    Private ReadOnly dtpTo As DateTimePicker = New DateTimePicker
    Private ReadOnly chkCreatedAt As CheckBox = New CheckBox
    Private ReadOnly lblSupplier As Label = New Label
    Private ReadOnly cmbSupplier As ComboBox = New ComboBox
    Private ReadOnly lblSerial As Label = New Label
    Private ReadOnly txtSerial As TextBox = New TextBox
    Private ReadOnly lblInvoiceNo As Label = New Label
    Private ReadOnly txtInvoiceNo As TextBox = New TextBox
    Private ReadOnly lblBatch As Label = New Label
    Private ReadOnly txtBatch As TextBox = New TextBox
    Private ReadOnly chkSaved As CheckBox = New CheckBox
    Private ReadOnly chkSuspended As CheckBox = New CheckBox
    Private ReadOnly chkIncomplete As CheckBox = New CheckBox
    Private ReadOnly chkProfitWithBonus As CheckBox = New CheckBox
    Private ReadOnly chkProfitWithInvoiceDiscount As CheckBox = New CheckBox
    Private ReadOnly lblPaidStatus As Label = New Label
    Private ReadOnly cmbPaidStatus As ComboBox = New ComboBox
    Private ReadOnly btnSearch As Button = New Button
    Private ReadOnly btnPreview As Button = New Button
    Private ReadOnly btnPrint As Button = New Button
    Private ReadOnly btnExport As Button = New Button
    Private ReadOnly btnClose As Button = New Button

    Private ReadOnly pnlInvoices As Panel = New Panel
    Private ReadOnly lblInvoices As Label = New Label
    Private ReadOnly dgvInvoices As DataGridView = New DataGridView

    Private ReadOnly pnlDetails As Panel = New Panel
    Private ReadOnly lblDetails As Label = New Label
    Private ReadOnly dgvDetails As DataGridView = New DataGridView

    Private ReadOnly pnlFooter As Panel = New Panel
    Private ReadOnly lblInvoicesCount As Label = New Label
    Private ReadOnly lblSummary As Label = New Label
End Class
