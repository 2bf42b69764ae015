Partial Class frmItemPurchaseMovementReport

    Private ReadOnly dtpFrom As New DateTimePicker() With {
        .Width = 150, .Format = DateTimePickerFormat.Custom, .CustomFormat = "yyyy/MM/dd HH:mm"}
    Private ReadOnly dtpTo As New DateTimePicker() With {
        .Width = 150, .Format = DateTimePickerFormat.Custom, .CustomFormat = "yyyy/MM/dd HH:mm"}
    Private ReadOnly cmbPlace As New ComboBox() With {.Width = 200, .DropDownStyle = ComboBoxStyle.DropDownList}
    Private ReadOnly cmbSupplier As New ComboBox() With {.Width = 200, .DropDownStyle = ComboBoxStyle.DropDownList}
    Private ReadOnly txtItem As New TextBox() With {.Width = 180}
    Private ReadOnly cmbUnit As New ComboBox() With {.Width = 90, .DropDownStyle = ComboBoxStyle.DropDownList}
    Private ReadOnly rbSummary As New RadioButton() With {.Text = "مختصر", .AutoSize = True, .Checked = True}
    Private ReadOnly rbDetailed As New RadioButton() With {.Text = "تفصيلي", .AutoSize = True}
    Private ReadOnly rbCompanies As New RadioButton() With {.Text = "إجمالي الشركات", .AutoSize = True}
    Private ReadOnly btnSearch As New Button() With {
        .Text = "بحث", .Width = 110, .Height = 32, .BackColor = Color.Gold, .FlatStyle = FlatStyle.Flat}
    Private ReadOnly grid As DataGridView = PurchaseReportCommon.NewReportGrid()
    Private ReadOnly btnPrint As New Button() With {.Text = "طباعة", .Width = 100, .Height = 32}
    Private ReadOnly btnExcel As New Button() With {.Text = "تصدير Excel", .Width = 110, .Height = 32}
    Private ReadOnly btnClose As New Button() With {.Text = "إغلاق", .Width = 100, .Height = 32}

End Class
