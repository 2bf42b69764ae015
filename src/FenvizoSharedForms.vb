''' <summary>
''' Product picker: searches the products by name, code or barcode and returns
''' the one the user selects.
''' </summary>
Public Class FenvizoProductPicker
    Inherits Form

    ''' <summary>The chosen product, or Nothing.</summary>
    Public Property Selected As CodnaPlatformReceiving.ProductRef

    ''' <summary>
    ''' Its text is passed unchanged to SearchProducts each time RunSearch runs.
    ''' </summary>
    Private ReadOnly searchBox As New TextBox() With {.Width = 300}
    Private ReadOnly grid As New DataGridView()

    ''' <summary>
    ''' Builds the dialog, fills the search box from initialText and hooks the events. The first
    ''' search runs on Shown, so the grid is already filled when the user first sees it.
    ''' </summary>
    Public Sub New(initialText As String)
        Me.Text = "اختيار الصنف"
        Me.Font = New Font("Tahoma", 9)
        Me.RightToLeft = RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Size = New Size(760, 460)

        Dim header As New FlowLayoutPanel() With {
            .Dock = DockStyle.Top, .Height = 38, .Padding = New Padding(6, 6, 6, 0)}
        header.Controls.Add(New Label() With {.Text = "بحث (اسم / كود / باركود):", .AutoSize = True, .Margin = New Padding(4, 6, 4, 0)})
        header.Controls.Add(searchBox)
        Dim searchBtn As New Button() With {.Text = "بحث", .Width = 70, .Height = 26}
        header.Controls.Add(searchBtn)

        grid.Dock = DockStyle.Fill
        grid.ReadOnly = True
        grid.AllowUserToAddRows = False
        grid.RowHeadersVisible = False
        grid.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        grid.MultiSelect = False
        grid.BackgroundColor = Color.White
        grid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        ' The column order must match the argument order of Rows.Add in RunSearch: name, code,
        ' barcode, price.
        grid.Columns.Add(New DataGridViewTextBoxColumn() With {.HeaderText = "الصنف", .FillWeight = 300})
        grid.Columns.Add(New DataGridViewTextBoxColumn() With {.HeaderText = "الكود", .FillWeight = 70})
        grid.Columns.Add(New DataGridViewTextBoxColumn() With {.HeaderText = "الباركود", .FillWeight = 110})
        grid.Columns.Add(New DataGridViewTextBoxColumn() With {.HeaderText = "سعر البيع", .FillWeight = 70})

        Dim footer As New FlowLayoutPanel() With {
            .Dock = DockStyle.Bottom, .Height = 42, .Padding = New Padding(6)}
        Dim pickBtn As New Button() With {.Text = "اختيار", .Width = 100, .Height = 28, .BackColor = Color.SeaGreen, .ForeColor = Color.White, .FlatStyle = FlatStyle.Flat}
        Dim cancelBtn As New Button() With {.Text = "إلغاء", .Width = 80, .Height = 28, .DialogResult = DialogResult.Cancel}
        footer.Controls.AddRange(New Control() {pickBtn, cancelBtn})

        ' The fill-docked grid is added before the top and bottom panels, so it takes only the
        ' space they leave.
        Controls.Add(grid)
        Controls.Add(header)
        Controls.Add(footer)
        ' Esc closes the dialog through cancelBtn, which returns Cancel and leaves Selected as
        ' Nothing.
        Me.CancelButton = cancelBtn

        ' Keeps at most the first two space-separated words and drops repeated spaces. For
        ' example, "  Milk   powder 400g" becomes "Milk powder". Nothing becomes an empty string.
        searchBox.Text = String.Join(" ", (If(initialText, "").Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)).Take(2))
        AddHandler Shown, Sub() RunSearch()
        AddHandler searchBtn.Click, Sub() RunSearch()
        AddHandler searchBox.KeyDown, Sub(s, e)
                                          If e.KeyCode = Keys.Enter Then
                                              ' Suppressing the key press stops the Enter from
                                              ' also reaching the text box after the search
                                              ' starts.
                                              e.SuppressKeyPress = True
                                              RunSearch()
                                          End If
                                      End Sub
        AddHandler pickBtn.Click, Sub() Accept()
        ' A double-click on the column header gives a RowIndex of -1, so it does not pick
        ' anything.
        AddHandler grid.CellDoubleClick, Sub(s, e)
                                             If e.RowIndex >= 0 Then Accept()
                                         End Sub
    End Sub

    ''' <summary>
    ''' Clears the grid first, so a search that throws leaves it empty or partly filled and shows
    ''' the error instead. Each price is formatted with two decimals in the invariant culture, so
    ''' 12.5 shows as "12.50". The ProductRef object is kept in the row's Tag so Accept can return
    ''' it.
    ''' </summary>
    Private Sub RunSearch()
        grid.Rows.Clear()
        Try
            For Each p In CodnaPlatformReceiving.SearchProducts(searchBox.Text)
                Dim idx = grid.Rows.Add(p.Name, p.Code, p.Barcode, p.SellingPrice.ToString("0.00", System.Globalization.CultureInfo.InvariantCulture))
                grid.Rows(idx).Tag = p
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Works on the current row rather than a click position, so the button and a double-click
    ''' behave the same. Setting DialogResult to OK closes the modal dialog. If the Tag holds no
    ''' ProductRef, the dialog stays open.
    ''' </summary>
    Private Sub Accept()
        If grid.CurrentRow Is Nothing Then Return
        Selected = TryCast(grid.CurrentRow.Tag, CodnaPlatformReceiving.ProductRef)
        If Selected IsNot Nothing Then Me.DialogResult = DialogResult.OK
    End Sub
End Class

''' <summary>
''' Name-linking screen: maps each platform supplier to one of ours.
''' </summary>
Public Class frmSupplierPlatformLinks
    Inherits Form

    Private ReadOnly grid As New DataGridView()

    Public Sub New()
        Me.Text = "ربط موردين المنصات بالموردين عندنا"
        Me.Font = New Font("Tahoma", 9)
        Me.RightToLeft = RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Size = New Size(820, 480)

        grid.Dock = DockStyle.Fill
        grid.AllowUserToAddRows = False
        grid.RowHeadersVisible = False
        grid.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        grid.BackgroundColor = Color.White
        grid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        ' SaveLinks and RemoveSelected read colPlatform, colKey and colSupplier by name, so
        ' renaming them breaks both methods.
        grid.Columns.Add(New DataGridViewTextBoxColumn() With {.Name = "colPlatform", .HeaderText = "المنصة", .FillWeight = 60, .ReadOnly = True})
        grid.Columns.Add(New DataGridViewTextBoxColumn() With {.Name = "colExternal", .HeaderText = "الموزع على المنصة", .FillWeight = 200, .ReadOnly = True})
        ' DataSource is set later in LoadLinks. The cell value is a supplier Id and the cell shows
        ' that supplier's Name.
        Dim supCol As New DataGridViewComboBoxColumn() With {
            .Name = "colSupplier", .HeaderText = "المورد عندنا", .FillWeight = 200,
            .DisplayMember = "Name", .ValueMember = "Id", .FlatStyle = FlatStyle.Flat}
        grid.Columns.Add(supCol)
        grid.Columns.Add(New DataGridViewTextBoxColumn() With {.Name = "colKey", .HeaderText = "المفتاح", .FillWeight = 70, .ReadOnly = True})

        Dim footer As New FlowLayoutPanel() With {
            .Dock = DockStyle.Bottom, .Height = 42, .Padding = New Padding(6)}
        Dim saveBtn As New Button() With {.Text = "حفظ", .Width = 90, .Height = 28, .BackColor = Color.SeaGreen, .ForeColor = Color.White, .FlatStyle = FlatStyle.Flat}
        Dim deleteBtn As New Button() With {.Text = "حذف الربط المحدد", .Width = 130, .Height = 28, .BackColor = Color.Firebrick, .ForeColor = Color.White, .FlatStyle = FlatStyle.Flat}
        Dim closeBtn As New Button() With {.Text = "إغلاق", .Width = 80, .Height = 28, .DialogResult = DialogResult.Cancel}
        footer.Controls.AddRange(New Control() {saveBtn, deleteBtn, closeBtn})

        Controls.Add(grid)
        Controls.Add(footer)
        Me.CancelButton = closeBtn

        ' A combo cell whose SupplierID is not among the loaded supplier Ids raises DataError.
        ' Turning off the exception keeps the grid usable instead of failing on that cell.
        AddHandler grid.DataError, Sub(s, e) e.ThrowException = False
        AddHandler Shown, Sub() LoadLinks()
        AddHandler saveBtn.Click, Sub() SaveLinks()
        AddHandler deleteBtn.Click, Sub() RemoveSelected()
    End Sub

    ''' <summary>
    ''' Binds the supplier list before adding rows, so each row's SupplierID can match a combo item.
    ''' Each row's ExternalName is also stored in its Tag, and SaveLinks reads the name from there
    ''' rather than from the cell. RemoveSelected calls this method again after a delete.
    ''' </summary>
    Private Sub LoadLinks()
        Try
            Dim sups As List(Of PlatformSupplier) = CodnaPlatformReceiving.LoadSuppliers()
            Dim supCol As DataGridViewComboBoxColumn = CType(grid.Columns("colSupplier"), DataGridViewComboBoxColumn)
            supCol.DataSource = sups
            grid.Rows.Clear()
            For Each dr As System.Data.DataRow In CodnaPlatformReceiving.LoadLinks().Rows
                ' CInt fails on a DBNull SupplierID. The catch then shows the message, and the
                ' rows added before that point stay in the grid.
                Dim idx = grid.Rows.Add(Convert.ToString(dr("Platform")), Convert.ToString(dr("ExternalName")), CInt(dr("SupplierID")), Convert.ToString(dr("ExternalKey")))
                grid.Rows(idx).Tag = Convert.ToString(dr("ExternalName"))
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' EndEdit commits a combo choice that is still being edited; without it, the last change would
    ''' not be saved. Every row is written, not only the edited ones. Val turns an empty cell into
    ''' 0, while "7" becomes 7. An exception stops the loop, but rows already saved stay saved. The
    ''' success message appears only after all rows have been written.
    ''' </summary>
    Private Sub SaveLinks()
        grid.EndEdit()
        Try
            For Each row As DataGridViewRow In grid.Rows
                Dim supplier As Integer = CInt(Val(Convert.ToString(row.Cells("colSupplier").Value)))
                CodnaPlatformReceiving.SaveLink(Convert.ToString(row.Cells("colPlatform").Value), Convert.ToString(row.Cells("colKey").Value), Convert.ToString(row.Tag), supplier)
            Next
            MessageBox.Show("اتحفظ.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Asks for confirmation, then deletes by platform and key. It then reloads from the store so
    ''' the grid shows what remains.
    ''' </summary>
    Private Sub RemoveSelected()
        If grid.CurrentRow Is Nothing Then Return
        If MessageBox.Show("حذف الربط ده؟", Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return
        Try
            CodnaPlatformReceiving.DeleteLink(Convert.ToString(grid.CurrentRow.Cells("colPlatform").Value), Convert.ToString(grid.CurrentRow.Cells("colKey").Value))
            LoadLinks()
        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
End Class
