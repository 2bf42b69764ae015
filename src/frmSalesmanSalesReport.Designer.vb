Partial Class frmSalesmanSalesReport
    Inherits System.Windows.Forms.Form

    Private ReadOnly cmbWarehouse As ComboBox = New ComboBox() With {.Width = 190, .DropDownStyle = ComboBoxStyle.DropDownList}

    Private ReadOnly dtpFrom As DateTimePicker = New DateTimePicker() With {.Width = 165, .Format = DateTimePickerFormat.Custom, .CustomFormat = "dd/MM/yyyy HH:mm"}
    Private ReadOnly dtpTo As DateTimePicker = New DateTimePicker() With {.Width = 165, .Format = DateTimePickerFormat.Custom, .CustomFormat = "dd/MM/yyyy HH:mm"}
    Private ReadOnly chkPending As CheckBox = New CheckBox() With {.Text = "فواتير معلقة", .AutoSize = True}
    Private ReadOnly chkHideEmpty As CheckBox = New CheckBox() With {.Text = "إخفاء «بدون مندوب»", .AutoSize = True}
    Private ReadOnly btnSearch As Button = New Button() With {.Text = "بحث", .Width = 110, .Height = 32, .BackColor = Color.Gold, .FlatStyle = FlatStyle.Flat}

    Private ReadOnly grid As DataGridView = New DataGridView() With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .AllowUserToDeleteRows = False, .AllowUserToResizeRows = False, .RowHeadersVisible = False, .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .MultiSelect = False, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None, .BackgroundColor = Color.White}
    Private ReadOnly txtCount As TextBox = New TextBox() With {.Width = 80, .ReadOnly = True, .TextAlign = HorizontalAlignment.Center}
    Private ReadOnly txtTotalNet As TextBox = New TextBox() With {.Width = 130, .ReadOnly = True, .TextAlign = HorizontalAlignment.Center}
    Private ReadOnly txtTotalProfit As TextBox = New TextBox() With {.Width = 130, .ReadOnly = True, .TextAlign = HorizontalAlignment.Center}
    Private ReadOnly txtTotalCommission As TextBox = New TextBox() With {.Width = 110, .ReadOnly = True, .TextAlign = HorizontalAlignment.Center}
    Private ReadOnly btnExcel As Button = New Button() With {.Text = "تصدير Excel", .Width = 110, .Height = 32}
    Private ReadOnly btnClose As Button = New Button() With {.Text = "إغلاق", .Width = 100, .Height = 32}
End Class
