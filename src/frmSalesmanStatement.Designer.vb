Partial Public Class frmSalesmanStatement

    Private ReadOnly cmbSalesman As New ComboBox() With {.Width = 300, .DropDownStyle = ComboBoxStyle.DropDown,
                                                         .AutoCompleteMode = AutoCompleteMode.SuggestAppend,
                                                         .AutoCompleteSource = AutoCompleteSource.ListItems}
    Private ReadOnly txtCode As New TextBox() With {.Width = 130}
    Private ReadOnly chkAll As New CheckBox() With {.Text = "كل المناديب", .AutoSize = True, .Checked = True}
    Private ReadOnly dtpFrom As New DateTimePicker() With {.Width = 150, .Format = DateTimePickerFormat.Custom, .CustomFormat = "yyyy/MM/dd"}
    Private ReadOnly dtpTo As New DateTimePicker() With {.Width = 150, .Format = DateTimePickerFormat.Custom, .CustomFormat = "yyyy/MM/dd"}
    Private ReadOnly btnSearch As New Button() With {.Text = "بحث", .Size = New Size(120, 60), .BackColor = Color.Goldenrod, .ForeColor = Color.Black, .FlatStyle = FlatStyle.Flat}
    Private ReadOnly btnReset As New Button() With {.Text = "إعادة تعيين", .Size = New Size(120, 60), .BackColor = Color.Firebrick, .ForeColor = Color.White, .FlatStyle = FlatStyle.Flat}
    Private ReadOnly btnExcel As New Button() With {.Text = "تصدير إلى إكسل", .Size = New Size(130, 60), .BackColor = Color.ForestGreen, .ForeColor = Color.White, .FlatStyle = FlatStyle.Flat, .Enabled = False}

    Private ReadOnly lblCount As New Label()
    Private ReadOnly lblSales As New Label()
    Private ReadOnly lblReturns As New Label()
    Private ReadOnly lblNet As New Label()
    Private ReadOnly lblCommission As New Label()
    Private ReadOnly lblStatus As New Label() With {.AutoSize = False, .Width = 420, .Height = 50, .ForeColor = Color.DimGray,
                                                    .TextAlign = ContentAlignment.MiddleRight, .Font = New Font("Tahoma", 9.5F, FontStyle.Bold),
                                                    .Margin = New Padding(12, 8, 6, 4)}
    Private ReadOnly grid As New DataGridView() With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .AllowUserToDeleteRows = False,
                                                      .AllowUserToResizeRows = False, .RowHeadersVisible = False, .SelectionMode = DataGridViewSelectionMode.FullRowSelect,
                                                      .MultiSelect = False, .BackgroundColor = Color.White, .BorderStyle = BorderStyle.None}

End Class
