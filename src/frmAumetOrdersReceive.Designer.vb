Partial Class frmAumetOrdersReceive
    Inherits Form

    Private ReadOnly gridOrders As New DataGridView()
    Private ReadOnly gridLines As New DataGridView()
    Private ReadOnly cboSupplier As New ComboBox() With {.DropDownStyle = ComboBoxStyle.DropDown,
        .Width = 280, .AutoCompleteMode = AutoCompleteMode.SuggestAppend, .AutoCompleteSource = AutoCompleteSource.ListItems}
    Private ReadOnly lblDistributor As New Label() With {.AutoSize = True, .Margin = New Padding(6, 8, 6, 0), .Font = New Font("Tahoma", 9, FontStyle.Bold)}
    Private ReadOnly lblStatus As New Label() With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleRight, .ForeColor = Color.DimGray}
    Private ReadOnly split As New SplitContainer() With {.Dock = DockStyle.Fill, .Orientation = Orientation.Horizontal}

End Class
