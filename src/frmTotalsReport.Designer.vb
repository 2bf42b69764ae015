Partial Public Class frmTotalsReport
    Inherits Form

    Private ReadOnly pnlHeader As New Panel
    Private ReadOnly lblTitle As New Label
    Private ReadOnly pnlFilters As New Panel
    Private ReadOnly lblFrom As New Label
    Private ReadOnly dtpFrom As New DateTimePicker
    Private ReadOnly lblTo As New Label
    Private ReadOnly dtpTo As New DateTimePicker
    Private ReadOnly chkIncludeExpenses As New CheckBox
    Private ReadOnly chkShowContracts As New CheckBox
    Private ReadOnly chkAverageCost As New CheckBox
    Private ReadOnly btnSearch As New Button
    Private ReadOnly btnPreview As New Button
    Private ReadOnly btnPrint As New Button
    Private ReadOnly btnExport As New Button
    Private ReadOnly btnClose As New Button
    Private ReadOnly pnlSales As New Panel
    Private ReadOnly lblSales As New Label
    Private ReadOnly dgvSales As New DataGridView
    Private ReadOnly pnlPurchases As New Panel
    Private ReadOnly lblPurchases As New Label
    Private ReadOnly dgvPurchases As New DataGridView
    Private ReadOnly pnlFooter As New Panel
    Private ReadOnly lblOtherExpensesCaption As New Label
    Private ReadOnly lblOtherExpensesValue As New Label
    Private ReadOnly lblSalesReturnInvoiceCaption As New Label
    Private ReadOnly lblSalesReturnInvoiceValue As New Label
    Private ReadOnly lblSalesReturnGeneralCaption As New Label
    Private ReadOnly lblSalesReturnGeneralValue As New Label

End Class
