Partial Class frmEmployeeList
    Inherits System.Windows.Forms.Form

    Friend ReadOnly txtKeyword As New TextBox With {.Width = 200}
    Friend ReadOnly chkDeleted As New CheckBox With {.Text = "إظهار المحذوفين", .AutoSize = True}
    Friend ReadOnly chkProgramUsers As New CheckBox With {.Text = "مستخدمي البرنامج فقط", .AutoSize = True}
    Friend ReadOnly btnRefresh As New Button With {.Text = "تحديث", .AutoSize = True}
    Friend ReadOnly btnNew As New Button With {.Text = "موظف جديد", .AutoSize = True}
    Friend ReadOnly btnCopy As New Button With {.Text = "نسخ الموظف", .AutoSize = True}
    Friend ReadOnly grid As New DataGridView With {
        .Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False,
        .AllowUserToDeleteRows = False, .RowHeadersVisible = False, .MultiSelect = False,
        .SelectionMode = DataGridViewSelectionMode.FullRowSelect,
        .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill,
        .BackgroundColor = Color.White, .BorderStyle = BorderStyle.None
    }
End Class
