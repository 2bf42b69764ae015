Partial Class frmCurrencyCash
    Inherits System.Windows.Forms.Form

    Private ReadOnly grid As New DataGridView() With {
        .Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False,
        .AllowUserToDeleteRows = False, .RowHeadersVisible = False,
        .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .MultiSelect = False,
        .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill,
        .BackgroundColor = Color.White, .BorderStyle = BorderStyle.None
    }
    Private ReadOnly lblTotals As New Label() With {
        .Dock = DockStyle.Bottom, .Height = 44, .Padding = New Padding(8, 4, 8, 0),
        .Font = New Font("Tahoma", 10.0!, FontStyle.Bold)
    }
    Private ReadOnly chkInactive As New CheckBox() With {.Text = "إظهار الملغية", .AutoSize = True, .Margin = New Padding(10, 8, 4, 0)}
    Private ReadOnly btnNewSafe As New Button() With {.Text = "خزنة عملة جديدة", .AutoSize = True, .Height = 30}
    Private ReadOnly btnDrawers As New Button() With {.Text = "أدراج العملات لنقاط البيع", .AutoSize = True, .Height = 30}
    Private ReadOnly btnEdit As New Button() With {.Text = "تعديل / إلغاء", .AutoSize = True, .Height = 30}
    Private ReadOnly btnOpening As New Button() With {.Text = "رصيد افتتاحي", .AutoSize = True, .Height = 30}
    Private ReadOnly btnTransfer As New Button() With {.Text = "تحويل", .AutoSize = True, .Height = 30}
    Private ReadOnly btnExchange As New Button() With {.Text = "تصريف لجنيه", .AutoSize = True, .Height = 30, .BackColor = Color.Gold, .UseVisualStyleBackColor = False}
    Private ReadOnly btnCount As New Button() With {.Text = "جرد", .AutoSize = True, .Height = 30}
    Private ReadOnly btnPayout As New Button() With {.Text = "صرف", .AutoSize = True, .Height = 30}
    Private ReadOnly btnStatement As New Button() With {.Text = "كشف حساب", .AutoSize = True, .Height = 30}
    Private ReadOnly btnRefresh As New Button() With {.Text = "تحديث", .AutoSize = True, .Height = 30}

End Class
