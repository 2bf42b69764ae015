Partial Class frmWhatsAppOrders
    Inherits Form

    Private ReadOnly cmbStatus As New ComboBox()
    Private ReadOnly cmbDays As New ComboBox()
    Private ReadOnly txtSearch As New TextBox()
    Private ReadOnly btnRefresh As New Button()
    Private ReadOnly dgvOrders As New DataGridView()
    Private ReadOnly dgvLines As New DataGridView()
    Private ReadOnly lblCustomer As New Label()
    Private ReadOnly lblSummary As New Label()
    Private ReadOnly btnOpenInvoice As New Button()
    Private ReadOnly btnConvert As New Button()
    Private ReadOnly btnCancelOrder As New Button()
    Private ReadOnly btnPickProduct As New Button()
    Private ReadOnly split As New SplitContainer()
    Private WithEvents tmrRefresh As New Timer() With {.Interval = 60000}

End Class
