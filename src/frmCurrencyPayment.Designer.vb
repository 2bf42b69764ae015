Partial Class frmCurrencyPayment
    Inherits System.Windows.Forms.Form

    ' كونترولات الواجهة (بدون ديزاينر).
    Private ReadOnly cmbInvoiceCurrency As New ComboBox() With {
        .DropDownStyle = ComboBoxStyle.DropDownList, .Width = 220,
        .Font = New Font("Tahoma", 11, FontStyle.Bold)}
    Private ReadOnly lblNet As New Label() With {
        .AutoSize = True, .Font = New Font("Tahoma", 10),
        .MaximumSize = New Size(410, 0)}
    Private ReadOnly lblForeignTotal As New Label() With {
        .AutoSize = True, .Font = New Font("Tahoma", 20, FontStyle.Bold),
        .ForeColor = Color.DarkGreen}
    Private ReadOnly tenderBoxes As New Dictionary(Of String, TextBox)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly cmbChange As New ComboBox() With {
        .DropDownStyle = ComboBoxStyle.DropDownList, .Width = 160}
    Private ReadOnly cmbReceiptLanguage As New ComboBox() With {
        .DropDownStyle = ComboBoxStyle.DropDownList, .Width = 160}
    Private ReadOnly lblResult As New Label() With {
        .AutoSize = True, .MaximumSize = New Size(520, 0),
        .Font = New Font("Tahoma", 13, FontStyle.Bold)}
    Private ReadOnly btnOk As New Button() With {
        .Text = "حفظ + طباعة", .Width = 140, .Height = 38,
        .BackColor = Color.LimeGreen, .Font = New Font("Tahoma", 10, FontStyle.Bold)}

End Class
