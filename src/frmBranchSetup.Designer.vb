Partial Class frmBranchSetup
    Inherits System.Windows.Forms.Form

    Private ReadOnly txtName As New System.Windows.Forms.TextBox With {.Width = 260}
    Private ReadOnly txtBranchServer As New System.Windows.Forms.TextBox With {.Width = 260, .RightToLeft = System.Windows.Forms.RightToLeft.No}
    Private ReadOnly txtHqServer As New System.Windows.Forms.TextBox With {.Width = 260, .RightToLeft = System.Windows.Forms.RightToLeft.No}
    Private ReadOnly txtFolder As New System.Windows.Forms.TextBox With {.Width = 260, .RightToLeft = System.Windows.Forms.RightToLeft.No}
    Private ReadOnly btnBrowse As New System.Windows.Forms.Button With {.Text = "...", .Width = 36, .Height = 26}
    Private ReadOnly btnCreate As New System.Windows.Forms.Button With {.Text = "إنشاء الفرع وتجهيز ملف الداتا", .Width = 260, .Height = 34}
    Private ReadOnly lblProgress As New System.Windows.Forms.Label With {.AutoSize = False, .Height = 44, .Width = 560, .ForeColor = System.Drawing.Color.DimGray}
    Private ReadOnly grid As New System.Windows.Forms.DataGridView With {.Dock = System.Windows.Forms.DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .AllowUserToDeleteRows = False, .RowHeadersVisible = False, .SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect, .MultiSelect = False, .AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill, .BackgroundColor = System.Drawing.Color.White, .BorderStyle = System.Windows.Forms.BorderStyle.None}
    Private ReadOnly btnEditServer As New System.Windows.Forms.Button With {.Text = "تعديل عنوان سيرفر الفرع المحدد", .Width = 230, .Height = 30}
    Private ReadOnly btnRenew As New System.Windows.Forms.Button With {.Text = "ملف داتا جديد للفرع المحدد", .Width = 230, .Height = 30}

End Class
