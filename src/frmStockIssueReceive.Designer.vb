Partial Class frmStockIssueReceive
    Inherits System.Windows.Forms.Form

    Private ReadOnly cmbWarehouse As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 200}
    Private ReadOnly dtpFrom As New DateTimePicker With {.Width = 120, .Format = DateTimePickerFormat.Custom, .CustomFormat = "yyyy/MM/dd"}
    Private ReadOnly dtpTo As New DateTimePicker With {.Width = 120, .Format = DateTimePickerFormat.Custom, .CustomFormat = "yyyy/MM/dd"}
    Private ReadOnly btnSearch As New Button With {.Text = "بحث", .Width = 90, .Height = 30, .BackColor = Color.Gold, .FlatStyle = FlatStyle.Flat}
    Private ReadOnly gridVouchers As DataGridView = StockVoucherCommon.NewVoucherGrid(False)
    Private ReadOnly gridLines As DataGridView = StockVoucherCommon.NewVoucherGrid(True)
    Private ReadOnly lblCount As New Label With {.AutoSize = True, .Margin = New Padding(14, 8, 6, 0), .Font = New Font("Tahoma", 10, FontStyle.Bold)}
    Private ReadOnly lblCost As New Label With {.AutoSize = True, .Margin = New Padding(14, 8, 6, 0), .Font = New Font("Tahoma", 10, FontStyle.Bold), .ForeColor = Color.DarkRed}
    Private ReadOnly lblSell As New Label With {.AutoSize = True, .Margin = New Padding(14, 8, 6, 0), .Font = New Font("Tahoma", 10, FontStyle.Bold), .ForeColor = Color.Navy}
    Private ReadOnly cmbInto As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 190}
    Private ReadOnly txtNote As New TextBox With {.Width = 260}
    Private ReadOnly btnReceiveAll As New Button With {.Text = "استلام الكل", .Width = 110, .Height = 32, .BackColor = Color.FromArgb(200, 235, 200)}
    Private ReadOnly btnReceiveTyped As New Button With {.Text = "استلام الكميات المكتوبة", .Width = 175, .Height = 32}
    Private ReadOnly btnReject As New Button With {.Text = "رفض الإذن", .Width = 100, .Height = 32}
    Private ReadOnly lblStatus As New Label With {.Dock = DockStyle.Bottom, .Height = 26, .TextAlign = ContentAlignment.MiddleCenter}

End Class
