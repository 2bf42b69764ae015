''' <summary>
''' A modal dialog lists the barcodes saved for one product. Unless the branch is read-only for
''' master data, the user can add a code by typing it in the grid's trailing new row or remove one
''' with Delete. Every add or delete goes straight through ProductBarcodeHelper. After each one the
''' grid is rebuilt from the database and the caret goes back to the new row. The loading flag mutes
''' end-edit handling during a rebuild, and Changed turns True after any successful add or delete,
''' for the caller to read once the dialog closes.
''' </summary>
Public Class frmProductBarcodes
    Inherits Form

    ''' <summary>
    ''' Fixed at construction and passed to every ProductBarcodeHelper call, so the dialog only ever
    ''' works on one product.
    ''' </summary>
    Private ReadOnly connectionString As String
    Private ReadOnly productId As Integer

    Private ReadOnly grid As New DataGridView() With {
        .Dock = DockStyle.Fill,
        .AllowUserToAddRows = True,
        .AllowUserToDeleteRows = False,
        .RowHeadersWidth = 28,
        .SelectionMode = DataGridViewSelectionMode.CellSelect,
        .MultiSelect = False,
        .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill,
        .BackgroundColor = Color.Gainsboro,
        .BorderStyle = BorderStyle.None,
        .EditMode = DataGridViewEditMode.EditOnEnter
    }

    ''' <summary>
    ''' A non-Nothing ID marks a row already saved. Nothing marks the row being typed, which is the
    ''' only row the edit and end-edit handlers act on.
    ''' </summary>
    Private ReadOnly colId As New DataGridViewTextBoxColumn() With {.Name = "colId", .Visible = False}
    Private ReadOnly colCode As New DataGridViewTextBoxColumn() With {.Name = "colCode", .HeaderText = "الكود", .FillWeight = 150.0, .MaxInputLength = 60}
    Private ReadOnly colAdded As New DataGridViewTextBoxColumn() With {.Name = "colAdded", .HeaderText = "تاريخ الإضافة", .ReadOnly = True, .FillWeight = 95.0}
    Private ReadOnly colBy As New DataGridViewTextBoxColumn() With {.Name = "colBy", .HeaderText = "الموظف", .ReadOnly = True, .FillWeight = 85.0}

    Private ReadOnly lblStatus As New Label() With {
        .Dock = DockStyle.Bottom,
        .Height = 22,
        .ForeColor = Color.DarkRed,
        .TextAlign = ContentAlignment.MiddleCenter
    }

    ''' <summary>
    ''' True while LoadCodes refills the grid, so an end-edit raised during the refill is not
    ''' treated as a new code.
    ''' </summary>
    Private loading As Boolean
    Public Property Changed As Boolean

    Public Sub New(connection As String, itemId As Integer, itemTitle As String)
        connectionString = connection
        productId = itemId

        Text = "أكواد الصنف"
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        StartPosition = FormStartPosition.CenterParent
        FormBorderStyle = FormBorderStyle.FixedDialog
        MinimizeBox = False
        MaximizeBox = False
        ShowInTaskbar = False
        KeyPreview = True
        Font = New Font("Tahoma", 10)
        ClientSize = New Size(520, 380)

        Dim lblTitle As New Label() With {
            .Dock = DockStyle.Top,
            .Height = 46,
            .TextAlign = ContentAlignment.MiddleCenter,
            .ForeColor = Color.Navy,
            .Text = "أكواد صنف:" & vbCrLf & itemTitle,
            .Font = New Font("Tahoma", 10, FontStyle.Bold)
        }
        Dim lblHint As New Label() With {
            .Dock = DockStyle.Top,
            .Height = 22,
            .TextAlign = ContentAlignment.MiddleCenter,
            .ForeColor = Color.DimGray,
            .Text = "اكتب أو امسح الكود في آخر سطر واضغط Enter · Del لحذف كود"
        }

        Dim btnPanel As New Panel() With {.Dock = DockStyle.Bottom, .Height = 48}
        Dim btnClose As New Button() With {.Text = "إغلاق", .Width = 110, .Height = 32, .DialogResult = DialogResult.OK}
        btnPanel.Controls.Add(btnClose)
        ' Keeps the close button centred horizontally at every panel resize, 8 pixels from the
        ' top.
        AddHandler btnPanel.Resize, Sub() btnClose.Location = New Point((btnPanel.Width - btnClose.Width) \ 2, 8)
        ' Esc clicks the close button, so the dialog closes with DialogResult.OK just like a
        ' click.
        CancelButton = btnClose

        grid.Columns.AddRange(New DataGridViewColumn() {colId, colCode, colAdded, colBy})
        grid.ColumnHeadersDefaultCellStyle.Font = New Font("Tahoma", 10, FontStyle.Bold)
        colCode.DefaultCellStyle.Font = New Font("Tahoma", 11, FontStyle.Bold)

        ' Docking is laid out from the last-added control backwards. The title and hint stack at
        ' the top and the button panel and status sit at the bottom. BringToFront makes the grid
        ' dock last, so its Fill takes the space left over.
        Controls.Add(grid)
        Controls.Add(lblStatus)
        Controls.Add(btnPanel)
        Controls.Add(lblHint)
        Controls.Add(lblTitle)
        grid.BringToFront()

        ' A saved code cannot be edited in place; it can only be deleted and typed again. Only the
        ' new row and unsaved rows may enter edit mode on the code column.
        AddHandler grid.CellBeginEdit, Sub(s, e)
                                           If e.ColumnIndex = colCode.Index AndAlso
                                              Not grid.Rows(e.RowIndex).IsNewRow AndAlso
                                              grid.Rows(e.RowIndex).Cells(colId.Index).Value IsNot Nothing Then
                                               e.Cancel = True
                                           End If
                                       End Sub

        ' In read-only mode the end-edit and Delete handlers are never attached, so nothing in the
        ' dialog can write.
        If BranchReadOnlyHelper.IsBranchMasterDataReadOnly(connectionString) Then
            grid.ReadOnly = True
            grid.AllowUserToAddRows = False
            lblHint.Text = "للعرض فقط - إضافة وحذف الأكواد من الإدارة"
            Text &= "  (عرض فقط - التعديل من الإدارة)"
        Else
            AddHandler grid.CellEndEdit, AddressOf Grid_CellEndEdit
            AddHandler grid.KeyDown, AddressOf Grid_KeyDown
        End If

        ' Rows are loaded only once the form is on screen, so the caret can be placed in a visible
        ' grid.
        AddHandler Shown, Sub()
                              LoadCodes()
                              FocusNewLine()
                          End Sub
    End Sub

    Private Sub LoadCodes()
        loading = True
        ' Finally clears loading even when the helper throws, otherwise later edits would be
        ' ignored silently.
        Try
            grid.Rows.Clear()
            For Each row As DataRow In ProductBarcodeHelper.LoadProductBarcodes(connectionString, productId).Rows
                Dim idx = grid.Rows.Add(row("ID"),
                                        Convert.ToString(row("Barcode")).Trim(),
                                        CDate(row("CreatedAt")).ToString("yyyy/MM/dd hh:mm tt"),
                                        row("EmployeeName"))
                ' The IsMain code gets a tooltip but otherwise behaves like any other row.
                If CBool(row("IsMain")) Then
                    grid.Rows(idx).Cells(colCode.Index).ToolTipText = "باركود الكارت الأساسي"
                End If
            Next
        Finally
            loading = False
        End Try
    End Sub

    Private Sub FocusNewLine()
        ' Posted through BeginInvoke so it runs after the current grid event has finished. With
        ' adding allowed, the last row is the empty new row.
        BeginInvoke(New MethodInvoker(Sub()
                                          If grid.ReadOnly OrElse grid.Rows.Count = 0 Then
                                              Return
                                          End If
                                          Dim newRow = grid.Rows(grid.Rows.Count - 1)
                                          grid.CurrentCell = newRow.Cells(colCode.Index)
                                          grid.BeginEdit(True)
                                      End Sub))
    End Sub

    Private Sub Grid_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs)
        ' Only a code typed into a row with no ID is saved. Blank input after normalising is
        ' dropped without a message.
        If loading OrElse e.ColumnIndex <> colCode.Index Then
            Return
        End If

        Dim row = grid.Rows(e.RowIndex)
        If row.Cells(colId.Index).Value IsNot Nothing Then
            Return
        End If

        Dim code = ProductBarcodeHelper.NormalizeProductBarcode(Convert.ToString(row.Cells(colCode.Index).Value))
        If code = "" Then
            Return
        End If

        Dim err As String
        Try
            ' The helper returns error text, or an empty string on success. An exception is turned
            ' into the same kind of text, so both take one path.
            err = ProductBarcodeHelper.AddProductBarcode(connectionString, productId, code)
        Catch ex As Exception
            err = ex.Message
        End Try

        ' The reload is posted instead of run here, which keeps Rows.Clear out of the grid's own
        ' end-edit processing.
        BeginInvoke(New MethodInvoker(Sub()
                                          If err <> "" Then
                                              ' Line breaks are flattened for the one-line status
                                              ' label. For example, code 123 with error "a" CrLf
                                              ' "b" shows "123: a b".
                                              lblStatus.Text = code & ": " & err.Replace(vbCrLf, " ")
                                              System.Media.SystemSounds.Exclamation.Play()
                                          Else
                                              lblStatus.Text = ""
                                              Changed = True
                                          End If
                                          LoadCodes()
                                          FocusNewLine()
                                      End Sub))
    End Sub

    Private Sub Grid_KeyDown(sender As Object, e As KeyEventArgs)
        ' Only Delete on a saved row is handled. Setting e.Handled stops the grid's own processing
        ' of the key, and No is the default answer.
        If e.KeyCode <> Keys.Delete OrElse grid.CurrentRow Is Nothing OrElse grid.CurrentRow.IsNewRow Then
            Return
        End If

        Dim id = grid.CurrentRow.Cells(colId.Index).Value
        If id Is Nothing Then
            Return
        End If

        e.Handled = True
        Dim code = Convert.ToString(grid.CurrentRow.Cells(colCode.Index).Value)
        If MessageBox.Show(Me, "حذف الكود «" & code & "» من الصنف؟", Text,
                           MessageBoxButtons.YesNo, MessageBoxIcon.Question,
                           MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then
            Return
        End If

        Try
            ProductBarcodeHelper.DeleteProductBarcode(connectionString, productId, CInt(id))
            Changed = True
            lblStatus.Text = ""
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        ' The grid reloads even when the delete fails, so it always shows what the database holds.
        LoadCodes()
        FocusNewLine()
    End Sub

End Class
