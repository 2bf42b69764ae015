Partial Class frmBranchReconcile
    Inherits System.Windows.Forms.Form

    Private ReadOnly lblBranch As New Label() With {.AutoSize = False, .Dock = DockStyle.Top, .Height = 26, .Font = New Font("Tahoma", 10, FontStyle.Bold), .ForeColor = Color.Navy, .TextAlign = ContentAlignment.MiddleRight}
    Private ReadOnly lblQueue As New Label() With {.AutoSize = False, .Dock = DockStyle.Top, .Height = 24, .TextAlign = ContentAlignment.MiddleRight}
    Private ReadOnly lblLastError As New Label() With {.AutoSize = False, .Dock = DockStyle.Top, .Height = 24, .ForeColor = Color.DarkRed, .TextAlign = ContentAlignment.MiddleRight}
    Private ReadOnly dtFrom As New DateTimePicker() With {.Format = DateTimePickerFormat.Short, .Width = 120}
    Private ReadOnly dtTo As New DateTimePicker() With {.Format = DateTimePickerFormat.Short, .Width = 120}
    Private ReadOnly btnCompare As New Button() With {.Text = "مطابقة المبيعات", .Width = 130, .Height = 30}
    Private ReadOnly btnResendSales As New Button() With {.Text = "إعادة إرسال مبيعات الفترة", .Width = 190, .Height = 32}
    Private ReadOnly btnCheckBalance As New Button() With {.Text = "فحص الرصيد", .Width = 120, .Height = 32}
    Private ReadOnly btnResendBalance As New Button() With {.Text = "إعادة إرسال الرصيد كله", .Width = 170, .Height = 32}
    Private ReadOnly btnRetryFailed As New Button() With {.Text = "إعادة محاولة الفاشلة", .Width = 150, .Height = 32}
    Private ReadOnly btnRefresh As New Button() With {.Text = "تحديث", .Width = 90, .Height = 32}
    Private ReadOnly grid As New DataGridView() With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .AllowUserToDeleteRows = False, .RowHeadersVisible = False, .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill, .BackgroundColor = Color.White, .BorderStyle = BorderStyle.None}
    Private ReadOnly lblStatus As New Label() With {.AutoSize = False, .Dock = DockStyle.Bottom, .Height = 26, .TextAlign = ContentAlignment.MiddleCenter, .ForeColor = Color.DarkGreen}
    Private ReadOnly txtBackupShare As New TextBox() With {.Width = 360, .RightToLeft = RightToLeft.No}
    Private ReadOnly btnSaveShare As New Button() With {.Text = "حفظ وتجربة", .Width = 110, .Height = 30}
    Private ReadOnly lblBackup As New Label() With {.AutoSize = False, .Dock = DockStyle.Bottom, .Height = 24, .TextAlign = ContentAlignment.MiddleRight}

End Class
