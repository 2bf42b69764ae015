Partial Class frmCurrencies
    Inherits Form

    Private ReadOnly grid As New DataGridView() With {.Dock = DockStyle.Fill, .AllowUserToDeleteRows = False, .RowHeadersVisible = False, .SelectionMode = DataGridViewSelectionMode.CellSelect, .MultiSelect = False, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill, .BackgroundColor = Color.White, .BorderStyle = BorderStyle.None, .EditMode = DataGridViewEditMode.EditOnEnter}
    Private ReadOnly lblHint As New Label() With {.Dock = DockStyle.Top, .Height = 46, .Padding = New Padding(8, 4, 8, 0), .ForeColor = Color.DimGray, .Text = "سعر الصرف = كام جنيه للوحدة الواحدة (مثلاً 1 دولار = 50.25 جنيه). الجنيه هو العملة الأساسية للمخزون والتكلفة والحسابات." & vbCrLf & "نسبة الزيادة بتتضاف على سعر الصنف لما الفاتورة تتعمل بالعملة دي. التقريب على إجمالي الفاتورة بالعملة."}
    Private ReadOnly lblExample As New Label() With {.Dock = DockStyle.Bottom, .Height = 30, .Padding = New Padding(8, 6, 8, 0), .Font = New Font("Tahoma", 10, FontStyle.Bold), .ForeColor = Color.SteelBlue}
    Private ReadOnly cmbReturnMode As New ComboBox() With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 330}
    Private ReadOnly cmbReceiptMode As New ComboBox() With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 330}
    Private ReadOnly chkExclude As New CheckBox() With {.AutoSize = True, .Text = "استثناء الأصناف المعلّمة «بدون زيادة للأجنبي» من نسبة الزيادة (زي الأدوية المسعّرة جبرياً)"}
    Private ReadOnly chkShowPos As New CheckBox() With {.AutoSize = True, .Checked = True, .Text = "إظهار الصافي بالعملات (السطر الأصفر تحت «صافى») في شاشة البيع"}
    Private ReadOnly chkShowShift As New CheckBox() With {.AutoSize = True, .Checked = True, .Text = "إظهار «عملات الدرج» في شاشة تسليم الدرج"}
    Private ReadOnly chkRefundStopped As New CheckBox() With {.AutoSize = True, .Text = "المرتجع: الرد بعملة الفاتورة متاح حتى لو العملة اتوقفت (طول ما ليها درج)"}
    Private ReadOnly btnSave As New Button() With {.Text = "حفظ", .Width = 100, .Height = 32}
    Private ReadOnly btnLog As New Button() With {.Text = "سجل التغييرات", .Width = 120, .Height = 32}
    Private ReadOnly btnClose As New Button() With {.Text = "إغلاق", .Width = 100, .Height = 32}
End Class
