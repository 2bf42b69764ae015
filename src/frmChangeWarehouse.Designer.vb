Partial Class frmChangeWarehouse
    Inherits System.Windows.Forms.Form

    Private ReadOnly grid As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True,
        .AllowUserToAddRows = False, .AllowUserToDeleteRows = False, .RowHeadersVisible = False,
        .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .MultiSelect = False,
        .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill, .BackgroundColor = Color.White,
        .BorderStyle = BorderStyle.None}
    Private ReadOnly btnSelect As New Button With {.Text = "اختيار", .Width = 120, .Height = 34}
    Private ReadOnly btnHome As New Button With {.Text = "رجوع لقاعدة الجهاز", .Width = 160, .Height = 34}
    Private ReadOnly btnClose As New Button With {.Text = "إغلاق", .Width = 100, .Height = 34}
    Private ReadOnly lblInfo As New Label With {.Dock = DockStyle.Top, .Height = 48, .Padding = New Padding(10, 6, 10, 0), .ForeColor = Color.DimGray}

End Class
