Partial Class frmItemSalesReport
    Inherits System.Windows.Forms.Form

    ' ===== الفلاتر =====
    Private ReadOnly cmbWarehouse As ComboBox
    Private ReadOnly dtpFrom As DateTimePicker
    Private ReadOnly dtpTo As DateTimePicker
    Private ReadOnly cmbUnit As ComboBox
    Private ReadOnly txtSearch As TextBox
    Private ReadOnly chkEmployee As CheckBox
    Private ReadOnly cmbEmployee As ComboBox
    Private ReadOnly txtCustomer As TextBox
    Private ReadOnly cmbProductType As ComboBox
    Private ReadOnly cmbCategory As ComboBox
    Private ReadOnly cmbCompany As ComboBox
    ' شركة منتجة
    Private ReadOnly cmbPlatform As ComboBox
    Private ReadOnly cmbSalesman As ComboBox   ' مندوب
    Private ReadOnly chkPending As CheckBox
    Private ReadOnly chkSoldWithoutStock As CheckBox
    Private ReadOnly chkAverageCost As CheckBox
    Private ReadOnly chkShortage As CheckBox
    Private ReadOnly chkDrugs As CheckBox
    Private ReadOnly chkNonDrugs As CheckBox
    Private ReadOnly chkServices As CheckBox
    Private ReadOnly chkAfterDiscount As CheckBox
    Private ReadOnly btnSearch As Button
    Private ReadOnly grid As DataGridView
    Private ReadOnly txtCount As TextBox
    Private ReadOnly txtTotalSales As TextBox
    Private ReadOnly txtTotalCost As TextBox
    Private ReadOnly txtTotalProfit As TextBox
    Private ReadOnly btnToShortage As Button
    Private ReadOnly btnPrint As Button
    Private ReadOnly btnExcel As Button
    Private ReadOnly btnClose As Button
    Private ReadOnly rowMenu As ContextMenuStrip
End Class
