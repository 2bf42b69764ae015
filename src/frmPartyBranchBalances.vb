''' <summary>
''' Form that lists each customer's or supplier's balance at every location, one numeric grid column
''' per location, with a footer of column totals and a sign legend. Loading starts when the form is
''' first shown, on the button, on a type change, or on Enter in the search box, and every path runs
''' through LoadAsync. It reads the filter controls, runs the query on a worker thread, and then
''' rebuilds the grid columns from the returned table. The _loading flag is the only shared state,
''' and it stops loads from overlapping.
''' </summary>
Public Class frmPartyBranchBalances
    Inherits Form

    Private ReadOnly cmbType As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 110}
    Private ReadOnly txtSearch As New TextBox With {.Width = 200}
    Private ReadOnly chkNonZero As New CheckBox With {.Text = "اللي ليهم رصيد بس", .Checked = True, .AutoSize = True, .Margin = New Padding(8, 8, 4, 0)}
    Private ReadOnly btnShow As New Button With {.Text = "عرض", .Width = 80, .Height = 28}
    Private ReadOnly grid As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .AllowUserToDeleteRows = False, .RowHeadersVisible = False, .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .MultiSelect = False, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill, .BackgroundColor = Color.White, .BorderStyle = BorderStyle.None}
    Private ReadOnly lblTotals As New Label With {.AutoSize = False, .Dock = DockStyle.Bottom, .Height = 48, .TextAlign = ContentAlignment.MiddleRight, .Padding = New Padding(8, 0, 8, 0), .Font = New Font("Tahoma", 10, FontStyle.Bold)}

    ''' <summary>
    ''' Set while a load is running, so an event that fires during the await returns at once instead
    ''' of starting a second load that would clear and rebuild the same grid.
    ''' </summary>
    Private _loading As Boolean

    Public Sub New()
        Me.Text = "أرصدة العملاء والموردين في كل الأماكن"
        Me.RightToLeft = RightToLeft.Yes : Me.RightToLeftLayout = True
        Me.Font = New Font("Tahoma", 10)
        Me.ClientSize = New Size(1000, 600)
        Me.StartPosition = FormStartPosition.CenterParent

        cmbType.Items.AddRange(New Object() {"العملاء", "الموردين"}) : cmbType.SelectedIndex = 0

        Dim topPanel = New FlowLayoutPanel With {.Dock = DockStyle.Top, .Height = 42, .Padding = New Padding(6), .WrapContents = False}
        topPanel.Controls.AddRange(New Control() {cmbType, New Label With {.Text = "بحث (كود / اسم):", .AutoSize = True, .Margin = New Padding(10, 8, 2, 0)}, txtSearch, chkNonZero, btnShow})

        grid.ColumnHeadersDefaultCellStyle.Font = New Font("Tahoma", 10, FontStyle.Bold)

        Controls.Add(grid)
        Controls.Add(lblTotals)
        Controls.Add(topPanel)

        ' Bringing the grid to the front makes it dock last, so its Fill takes only the space left
        ' between the top panel and the bottom label.
        grid.BringToFront()

        AddHandler btnShow.Click, Async Sub()
                                      Await LoadAsync()
                                  End Sub
        AddHandler cmbType.SelectedIndexChanged, Async Sub()
                                                     Await LoadAsync()
                                                 End Sub
        AddHandler txtSearch.KeyDown, Async Sub(s, e)
                                          ' SuppressKeyPress keeps the Enter keystroke from
                                          ' reaching the TextBox itself, so only the reload
                                          ' happens.
                                          If e.KeyCode = Keys.Enter Then e.SuppressKeyPress = True : Await LoadAsync()
                                      End Sub
        AddHandler Me.Shown, Async Sub()
                                 Await LoadAsync()
                             End Sub
    End Sub

    Private Async Function LoadAsync() As Task
        If _loading Then Return
        _loading = True
        btnShow.Enabled = False
        lblTotals.Text = "جاري التحميل..."
        ' Every control value is read here on the UI thread, because the query runs inside
        ' Task.Run and must not touch controls.
        Dim connStr As String = ModCS.cs
        Dim isCustomer As Boolean = (cmbType.SelectedIndex = 0)
        Dim roleType As String = If(isCustomer, "C", "S")
        Dim searchText As String = txtSearch.Text
        Dim nonZero As Boolean = chkNonZero.Checked
        Try
            Dim dt As DataTable = Await Task.Run(Function() BranchPartyBalanceHelper.GetPartyBalancesAllPlaces(connStr, roleType, searchText, nonZero))
            ' Customer balances are negated for display: a stored -150 shows as 150. The footer
            ' legend explains what a positive value means for each type.
            Dim sign As Decimal = If(isCustomer, -1D, 1D)

            ' Every Decimal column counts as a balance column, and the lookup of colTotal below
            ' expects Total to be one of them.
            Dim branchCols As List(Of DataColumn) = dt.Columns.Cast(Of DataColumn)().Where(Function(c) c.DataType Is GetType(Decimal)).ToList()

            ' Columns are rebuilt on each load because the set of location columns comes from the
            ' returned table.
            grid.Columns.Clear() : grid.Rows.Clear()
            grid.Columns.Add("colCode", "الكود")
            grid.Columns.Add("colName", If(isCustomer, "العميل", "المورد"))
            For Each col In branchCols
                ' HQ and Total get fixed headers, and every other location column uses its
                ' DataColumn caption.
                Dim headerText As String = If(col.ColumnName = "HQ", "الإدارة", If(col.ColumnName = "Total", "الإجمالي", col.Caption))
                Dim gcol As New DataGridViewTextBoxColumn With {.Name = "col" & col.ColumnName, .HeaderText = headerText}
                gcol.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                If col.ColumnName = "Total" Then gcol.DefaultCellStyle.Font = New Font("Tahoma", 10, FontStyle.Bold)
                grid.Columns.Add(gcol)
            Next
            grid.Columns.Add("colUpdated", "آخر تحديث من الفروع")
            grid.Columns("colName").FillWeight = 220 : grid.Columns("colCode").FillWeight = 60

            Dim colTotals As New Dictionary(Of String, Decimal)()
            ' Each total is seeded to zero so that += works on the first row.
            For Each c In branchCols : colTotals(c.ColumnName) = 0D : Next

            For Each r As DataRow In dt.Rows
                Dim cells As List(Of Object) = New List(Of Object) From {r("Code"), r("Name")}
                For Each c In branchCols
                    ' Convert.ToDecimal throws on DBNull, so a null balance ends the load in the
                    ' Catch block.
                    Dim v As Decimal = sign * Convert.ToDecimal(r(c))
                    colTotals(c.ColumnName) += v
                    ' The signed value goes into the column total before formatting. Zero cells
                    ' show blank, and 1234.5 shows as "1,234.50" under N2 (separators follow the
                    ' current culture).
                    cells.Add(If(v = 0, "", v.ToString("N2")))
                Next
                ' The format uses hh with tt, so times are on a 12-hour clock with an AM/PM
                ' marker.
                cells.Add(If(IsDBNull(r("BranchesUpdatedAt")), "", Convert.ToDateTime(r("BranchesUpdatedAt")).ToString("yyyy/MM/dd hh:mm tt")))
                Dim idx As Integer = grid.Rows.Add(cells.ToArray())
                Dim tot As Decimal = sign * Convert.ToDecimal(r("Total"))
                ' The colour follows the signed total: a customer stored at -200 displays 200 in
                ' dark red, a negative display value is dark green, and zero is black.
                grid.Rows(idx).Cells("colTotal").Style.ForeColor = If(tot > 0, Color.DarkRed, If(tot < 0, Color.DarkGreen, Color.Black))
            Next

            Dim totals As New List(Of String)()
            For Each c In branchCols
                Dim colLabel As String = If(c.ColumnName = "HQ", "الإدارة", If(c.ColumnName = "Total", "الإجمالي", c.Caption))
                totals.Add(colLabel & ": " & colTotals(c.ColumnName).ToString("N2"))
            Next
            ' First line of the footer holds the row count and each column's total, and the second
            ' line holds the sign legend for the chosen type.
            lblTotals.Text = dt.Rows.Count.ToString() & If(isCustomer, " عميل", " مورد") & "   |   " &
                             String.Join("   |   ", totals) & vbCrLf &
                             If(isCustomer, "موجب = على العميل (مديونية)، سالب = ليه عندنا.", "موجب = علينا للمورد، سالب = ليّنا عنده.") &
                             " رصيد الفرع = آخر رصيد بعته (بيتحدث كل دقيقة لما الفرع يكون متصل)."
        Catch ex As Exception
            ' Any failure in the query or in building rows shows its message here, and the grid
            ' keeps whatever was built before the error.
            lblTotals.Text = "تعذر التحميل: " & ex.Message
        Finally
            ' Runs on success and on failure alike, so the button and the next load are never left
            ' blocked.
            btnShow.Enabled = True : _loading = False
        End Try
    End Function

    Public Sub Reset()
    End Sub
End Class
