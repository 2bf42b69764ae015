Partial Class frmBranchFinanceBalances
    Inherits System.Windows.Forms.Form

    Private ReadOnly grid As New DataGridView With {
        .Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False,
        .AllowUserToDeleteRows = False, .RowHeadersVisible = False,
        .SelectionMode = DataGridViewSelectionMode.FullRowSelect,
        .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill,
        .BackgroundColor = Color.White, .BorderStyle = BorderStyle.None
    }
    Private ReadOnly chkInactive As New CheckBox With {
        .Text = "إظهار الحسابات الموقوفة", .AutoSize = True, .Margin = New Padding(12, 8, 4, 0)
    }
    Private ReadOnly btnRefresh As New Button With {.Text = "تحديث", .Width = 90, .Height = 30}
    Private ReadOnly lblStatus As New Label With {
        .AutoSize = False, .Dock = DockStyle.Bottom, .Height = 26,
        .TextAlign = ContentAlignment.MiddleCenter, .ForeColor = Color.DimGray
    }
End Class
