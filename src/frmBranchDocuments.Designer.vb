Partial Class frmBranchDocuments

    Private ReadOnly cmbBranch As New ComboBox() With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 170}
    Private ReadOnly cmbKind As New ComboBox() With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 140}
    Private ReadOnly dtFrom As New DateTimePicker() With {.Format = DateTimePickerFormat.[Short], .Width = 120}
    Private ReadOnly dtTo As New DateTimePicker() With {.Format = DateTimePickerFormat.[Short], .Width = 120}
    Private ReadOnly btnShow As New Button() With {.Text = "عرض", .Width = 80, .Height = 28}
    Private ReadOnly gridDocs As New DataGridView() With {.Dock = DockStyle.Fill, .[ReadOnly] = True, .AllowUserToAddRows = False, .AllowUserToDeleteRows = False,
        .RowHeadersVisible = False, .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .MultiSelect = False,
        .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill, .BackgroundColor = Color.White, .BorderStyle = BorderStyle.None}
    Private ReadOnly gridLines As New DataGridView() With {.Dock = DockStyle.Fill, .[ReadOnly] = True, .AllowUserToAddRows = False, .AllowUserToDeleteRows = False,
        .RowHeadersVisible = False, .SelectionMode = DataGridViewSelectionMode.FullRowSelect,
        .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill, .BackgroundColor = Color.White, .BorderStyle = BorderStyle.None}
    Private ReadOnly lblTotals As New Label() With {.AutoSize = False, .Dock = DockStyle.Bottom, .Height = 46, .TextAlign = ContentAlignment.MiddleRight,
        .Padding = New Padding(8, 0, 8, 0), .Font = New Font("Tahoma", 10.0F, FontStyle.Bold)}
    Private ReadOnly split As New SplitContainer() With {.Dock = DockStyle.Fill, .Orientation = Orientation.Horizontal}

End Class
