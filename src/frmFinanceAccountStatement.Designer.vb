Partial Public Class frmFinanceAccountStatement
    Inherits System.Windows.Forms.Form

    Private ReadOnly tabs As New TabControl() With {.Dock = DockStyle.Top, .Height = 42, .RightToLeftLayout = True}
    Private ReadOnly accounts As New ComboBox() With {.Width = 300, .DropDownStyle = ComboBoxStyle.DropDownList}
    Private ReadOnly fromDate As New DateTimePicker() With {.Width = 135, .Format = DateTimePickerFormat.Custom, .CustomFormat = "yyyy/MM/dd"}
    Private ReadOnly toDate As New DateTimePicker() With {.Width = 135, .Format = DateTimePickerFormat.Custom, .CustomFormat = "yyyy/MM/dd"}
    Private ReadOnly search As New Button() With {.Text = "عرض الكشف", .Width = 115, .Height = 34, .BackColor = Color.DarkSlateGray, .ForeColor = Color.White, .FlatStyle = FlatStyle.Flat}
    Private ReadOnly export As New Button() With {.Text = "تصدير إكسيل", .Width = 115, .Height = 34, .BackColor = Color.ForestGreen, .ForeColor = Color.White, .FlatStyle = FlatStyle.Flat, .Enabled = False}
    Private ReadOnly grid As New DataGridView() With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .AllowUserToDeleteRows = False, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill, .BackgroundColor = Color.White, .BorderStyle = BorderStyle.None, .RowHeadersVisible = False, .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .MultiSelect = False}
    Private ReadOnly summary As New Label() With {.Dock = DockStyle.Top, .Height = 52, .TextAlign = ContentAlignment.MiddleCenter, .BackColor = Color.FromArgb(232, 243, 240), .ForeColor = Color.DarkSlateGray}
    Private ReadOnly status As New Label() With {.Dock = DockStyle.Bottom, .Height = 76, .Padding = New Padding(10), .BackColor = Color.WhiteSmoke}

    Private Sub InitializeComponent()
        Me.Text = "كشف حساب الخزينة والدرج وإنستا باي والمحفظة"
        Me.Name = "frmFinanceAccountStatement"
        Me.Font = New Font("Tahoma", 10)
        Me.Size = New Size(1200, 740)
        Me.MinimumSize = New Size(1000, 620)
        Me.StartPosition = FormStartPosition.CenterParent
        Me.RightToLeft = RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.ShowInTaskbar = False
        Me.BackColor = Color.White

        Dim title As New Label() With {.Text = Me.Text, .Dock = DockStyle.Top, .Height = 62, .Font = New Font("Tahoma", 15, FontStyle.Bold), .BackColor = Color.DarkSlateGray, .ForeColor = Color.White, .TextAlign = ContentAlignment.MiddleCenter}
        For Each tabName In {"الخزينة", "الدرج", "إنستا باي", "المحفظة"}
            tabs.TabPages.Add(tabName)
        Next

        Dim filterPanel As New FlowLayoutPanel() With {.Dock = DockStyle.Top, .Height = 100, .Padding = New Padding(10), .FlowDirection = FlowDirection.LeftToRight, .WrapContents = True}
        filterPanel.Controls.Add(New Label() With {.Text = "الحساب", .AutoSize = True, .Margin = New Padding(6, 9, 6, 0)})
        filterPanel.Controls.Add(accounts)
        filterPanel.Controls.Add(New Label() With {.Text = "من", .AutoSize = True, .Margin = New Padding(6, 9, 6, 0)})
        filterPanel.Controls.Add(fromDate)
        filterPanel.Controls.Add(New Label() With {.Text = "إلى", .AutoSize = True, .Margin = New Padding(6, 9, 6, 0)})
        filterPanel.Controls.Add(toDate)
        filterPanel.Controls.Add(search)
        filterPanel.Controls.Add(export)

        Me.Controls.Add(grid)
        Me.Controls.Add(summary)
        Me.Controls.Add(filterPanel)
        Me.Controls.Add(tabs)
        Me.Controls.Add(title)
        Me.Controls.Add(status)

        grid.EnableHeadersVisualStyles = False
        grid.ColumnHeadersDefaultCellStyle.BackColor = Color.DarkSlateGray
        grid.ColumnHeadersDefaultCellStyle.ForeColor = Color.White
        grid.ColumnHeadersHeight = 40
        grid.RowTemplate.Height = 32
        grid.AlternatingRowsDefaultCellStyle.BackColor = Color.FromArgb(242, 247, 247)

        fromDate.Value = New DateTime(Today.Year, Today.Month, 1)
        toDate.Value = Today
        Me.AcceptButton = search
        AddHandler tabs.SelectedIndexChanged, Sub() SelectAccounts()
        AddHandler accounts.SelectedIndexChanged, Sub() ClearReport()
        AddHandler fromDate.ValueChanged, Sub() ClearReport()
        AddHandler toDate.ValueChanged, Sub() ClearReport()
        AddHandler search.Click, AddressOf Search_Click
        AddHandler export.Click, AddressOf Export_Click
        AddHandler grid.CellFormatting, AddressOf FormatCell
    End Sub

End Class
