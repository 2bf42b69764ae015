Partial Class frmAbcReport
    Inherits System.Windows.Forms.Form

    ' ── Controls: filters ────────────────────────────────────────────────
    Private ReadOnly cmbWarehouse As New ComboBox With {.Width = 190, .DropDownStyle = ComboBoxStyle.DropDownList}
    Private ReadOnly dtpFrom As New DateTimePicker With {.Width = 165, .Format = DateTimePickerFormat.Custom, .CustomFormat = "dd/MM/yyyy HH:mm"}
    Private ReadOnly dtpTo As New DateTimePicker With {.Width = 165, .Format = DateTimePickerFormat.Custom, .CustomFormat = "dd/MM/yyyy HH:mm"}
    Private ReadOnly cmbBasis As New ComboBox With {.Width = 220, .DropDownStyle = ComboBoxStyle.DropDownList}
    Private ReadOnly numA As New NumericUpDown With {.Width = 55, .Minimum = 1, .Maximum = 99, .Value = 80}
    Private ReadOnly numB As New NumericUpDown With {.Width = 55, .Minimum = 2, .Maximum = 100, .Value = 95}
    Private ReadOnly chkSplit As New CheckBox With {.Text = "كل مخزن لوحده", .AutoSize = True, .Checked = True}
    Private ReadOnly chkUnsold As New CheckBox With {.Text = "ضم أصناف المخزون اللي متباعتش (C)", .AutoSize = True}
    Private ReadOnly chkPending As New CheckBox With {.Text = "فواتير معلقة", .AutoSize = True}
    Private ReadOnly cmbClass As New ComboBox With {.Width = 100, .DropDownStyle = ComboBoxStyle.DropDownList}
    Private ReadOnly btnSearch As New Button With {.Text = "بحث", .Width = 110, .Height = 32, .BackColor = Color.Gold, .FlatStyle = FlatStyle.Flat}

    ' ── Grid + summary ───────────────────────────────────────────────────
    Private ReadOnly grid As New DataGridView With {
        .Dock = DockStyle.Fill,
        .ReadOnly = True,
        .AllowUserToAddRows = False,
        .AllowUserToDeleteRows = False,
        .AllowUserToResizeRows = False,
        .RowHeadersVisible = False,
        .SelectionMode = DataGridViewSelectionMode.FullRowSelect,
        .MultiSelect = False,
        .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None,
        .BackgroundColor = Color.White
    }
    Private ReadOnly lblA As New Label With {.AutoSize = True, .Margin = New Padding(12, 10, 12, 4), .Font = New Font("Tahoma", 9.5, FontStyle.Bold)}
    Private ReadOnly lblB As New Label With {.AutoSize = True, .Margin = New Padding(12, 10, 12, 4), .Font = New Font("Tahoma", 9.5, FontStyle.Bold)}
    Private ReadOnly lblC As New Label With {.AutoSize = True, .Margin = New Padding(12, 10, 12, 4), .Font = New Font("Tahoma", 9.5, FontStyle.Bold)}
    Private ReadOnly lblStock As New Label With {.AutoSize = True, .Margin = New Padding(12, 10, 12, 4), .Font = New Font("Tahoma", 9.5, FontStyle.Bold)}
    Private ReadOnly btnExcel As New Button With {.Text = "تصدير Excel", .Width = 110, .Height = 32}
    Private ReadOnly btnClose As New Button With {.Text = "إغلاق", .Width = 100, .Height = 32}

    ' ── Tabs: grid / charts ──────────────────────────────────────────────
    Private ReadOnly tabs As New TabControl With {
        .Dock = DockStyle.Fill, .Font = New Font("Tahoma", 10, FontStyle.Bold),
        .RightToLeftLayout = True, .Padding = New Point(18, 6)
    }
    Private ReadOnly chartsHost As New Panel With {.Dock = DockStyle.Fill, .AutoScroll = True, .BackColor = Color.FromArgb(244, 247, 251)}
    Private ReadOnly charts As New AbcChartsView
    Private ReadOnly cmbChartWarehouse As New ComboBox With {.Width = 240, .DropDownStyle = ComboBoxStyle.DropDownList}
    Private ReadOnly chartStrip As New FlowLayoutPanel With {
        .Dock = DockStyle.Top, .Height = 38, .Padding = New Padding(8, 4, 8, 0),
        .Visible = False, .BackColor = Color.FromArgb(244, 247, 251)
    }

    ' ── Drill-down banner ────────────────────────────────────────────────
    Private ReadOnly lblDrill As New Label With {
        .Dock = DockStyle.Top, .Height = 32, .Visible = False, .Cursor = Cursors.Hand,
        .TextAlign = ContentAlignment.MiddleCenter, .Font = New Font("Tahoma", 10, FontStyle.Bold),
        .BackColor = Color.FromArgb(254, 243, 199), .ForeColor = Color.FromArgb(146, 64, 14)
    }

End Class
