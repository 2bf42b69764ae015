Partial Public Class frmRequestItemsWizard

    Private ReadOnly page1 As New Panel() With {.Dock = DockStyle.Fill, .Padding = New Padding(12)}
    Private ReadOnly page2 As New Panel() With {.Dock = DockStyle.Fill, .Padding = New Padding(12), .Visible = False}
    Private ReadOnly lblStep As New Label() With {
        .Dock = DockStyle.Top, .Height = 54, .Padding = New Padding(12, 6, 12, 0),
        .Font = New Font("Tahoma", 10, FontStyle.Bold), .BackColor = Color.White
    }

    ' --- page 1: تحديد الأصناف ---
    Private ReadOnly rbReorder As New RadioButton() With {.Text = "وصلت حد الطلب", .AutoSize = True, .Checked = True}
    Private ReadOnly rbLessThan As New RadioButton() With {.Text = "أصناف رصيدها أقل من", .AutoSize = True}
    Private ReadOnly nudLessThan As New NumericUpDown() With {.Width = 70, .Minimum = 0, .Maximum = 100000, .Value = 1}
    Private ReadOnly rbShortage As New RadioButton() With {.Text = "كشكول النواقص", .AutoSize = True}
    Private ReadOnly rbSales As New RadioButton() With {.Text = "مبيعات الأصناف من", .AutoSize = True}
    Private ReadOnly dtpSalesFrom As New DateTimePicker() With {.Width = 150, .Format = DateTimePickerFormat.Custom, .CustomFormat = "yyyy/MM/dd HH:mm"}
    Private ReadOnly dtpSalesTo As New DateTimePicker() With {.Width = 150, .Format = DateTimePickerFormat.Custom, .CustomFormat = "yyyy/MM/dd HH:mm"}
    Private ReadOnly chkHandled As New CheckBox() With {.Text = "تم التعامل بها فقط", .AutoSize = True, .Checked = True}
    Private ReadOnly cmbCompany As New ComboBox() With {.Width = 220}
    Private ReadOnly cmbCategory As New ComboBox() With {.Width = 180}
    Private ReadOnly chkDrugs As New CheckBox() With {.Text = "أدوية", .AutoSize = True, .Checked = True}
    Private ReadOnly chkNonDrugs As New CheckBox() With {.Text = "غير أدوية", .AutoSize = True, .Checked = True}
    Private ReadOnly chkStopped As New CheckBox() With {.Text = "الأصناف الموقوفة", .AutoSize = True}

    ' --- page 2: تحديد الكمية ---
    Private ReadOnly rbFixed As New RadioButton() With {.Text = "كمية", .AutoSize = True, .Checked = True}
    Private ReadOnly nudFixed As New NumericUpDown() With {.Width = 80, .Minimum = 0, .Maximum = 100000, .Value = 1, .DecimalPlaces = 0}
    Private ReadOnly rbReorderPlus As New RadioButton() With {.Text = "حد الطلب +", .AutoSize = True}
    Private ReadOnly nudReorderPlus As New NumericUpDown() With {.Width = 80, .Minimum = 0, .Maximum = 100000, .Value = 0}
    Private ReadOnly rbCover As New RadioButton() With {.Text = "تكفي لمدة (يوم)", .AutoSize = True}
    Private ReadOnly nudCoverDays As New NumericUpDown() With {.Width = 80, .Minimum = 1, .Maximum = 3650, .Value = 30}
    Private ReadOnly nudRateDays As New NumericUpDown() With {.Width = 80, .Minimum = 1, .Maximum = 3650, .Value = 30}
    Private ReadOnly dtpRateTo As New DateTimePicker() With {.Width = 120, .Format = DateTimePickerFormat.Custom, .CustomFormat = "yyyy/MM/dd"}
    Private ReadOnly rbUp As New RadioButton() With {.Text = "الأكبر", .AutoSize = True}
    Private ReadOnly rbDown As New RadioButton() With {.Text = "الأصغر", .AutoSize = True}
    Private ReadOnly rbNearest As New RadioButton() With {.Text = "الأقرب", .AutoSize = True, .Checked = True}
    Private ReadOnly nudAdd As New NumericUpDown() With {.Width = 70, .Minimum = 0, .Maximum = 100000, .Value = 0}

    Private ReadOnly btnBack As New Button() With {.Text = "< السابق", .Width = 100, .Height = 32, .Enabled = False}
    Private ReadOnly btnNext As New Button() With {.Text = "التالي >", .Width = 100, .Height = 32}
    Private ReadOnly btnCancel As New Button() With {.Text = "إلغاء", .Width = 100, .Height = 32}

End Class
