Partial Class frmAumetNewProducts
    Inherits Form

    Private ReadOnly cboPeriod As New ComboBox() With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 140}
    Private ReadOnly dateFrom As New DateTimePicker() With {.Format = DateTimePickerFormat.Short, .Width = 110, .Enabled = False}
    Private ReadOnly dateTo As New DateTimePicker() With {.Format = DateTimePickerFormat.Short, .Width = 110, .Enabled = False}
    Private ReadOnly txtSearch As New TextBox() With {.Width = 160}
    Private ReadOnly grid As New DataGridView()
    Private ReadOnly lblNote As New Label() With {.Dock = DockStyle.Top, .Height = 40, .TextAlign = ContentAlignment.MiddleRight, .ForeColor = Drawing.Color.DarkSlateGray, .Padding = New Padding(6, 0, 6, 0)}
    Private ReadOnly lblStatus As New Label() With {.Dock = DockStyle.Bottom, .Height = 26, .TextAlign = ContentAlignment.MiddleRight, .ForeColor = Drawing.Color.DimGray}
    Private btnOffers As Button
End Class
