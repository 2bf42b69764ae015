' A modal dialog edits a customer's address list in a grid of label, address, phone and a default
' check box, and publishes the cleaned list through Addresses when the user saves. Grid events
' keep at most one row checked as default and keep one checked whenever any row has address text:
' checking a row clears the others, while unchecking, editing an address or removing rows re-picks
' the first row that has an address. On save, fully blank rows are dropped, and a row with a label
' or phone but no address blocks the save. The remaining rows pass through
' CustomerAddressHelper.NormalizeAddresses before DialogResult becomes OK.
Option Strict On
Option Explicit On

Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' نافذة إدارة عناوين العميل. كل صف = عنوان مستقل بتسمية وتليفون
''' وعلامة "افتراضي". العنوان الافتراضي ده اللي بيظهر في بيانات العميل وبيتختار
''' أوتوماتيك في فاتورة البيع.
''' </summary>
Public Class frmCustomerAddresses

    ''' <summary>
    ''' Column names are the keys every handler uses to reach cells, so each must match the Name
    ''' given in BuildGrid.
    ''' </summary>
    Private Const ColLabel As String = "colLabel"
    Private Const ColAddress As String = "colAddress"
    Private Const ColPhone As String = "colPhone"
    Private Const ColDefault As String = "colDefault"

    ' العناوين النهائية بعد الحفظ — DialogResult.OK.
    Public Property Addresses As New List(Of CustomerAddressItem)

    ''' <summary>
    ''' The whole UI is built in code; the title gets the trimmed customer name appended only when
    ''' one is given.
    ''' </summary>
    Public Sub New(customerName As String, addressItems As List(Of CustomerAddressItem))
        Text = "عناوين العميل" & If(String.IsNullOrWhiteSpace(customerName), "", " - " & customerName.Trim())
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        StartPosition = FormStartPosition.CenterParent
        FormBorderStyle = FormBorderStyle.Sizable
        MinimizeBox = False
        MaximizeBox = False
        ShowInTaskbar = False
        Font = New Font("Tahoma", 10)
        ClientSize = New Size(820, 400)
        MinimumSize = New Size(600, 300)

        Dim header As New Label() With {
            .Dock = DockStyle.Top, .Height = 44, .Text = "عناوين التوصيل",
            .TextAlign = ContentAlignment.MiddleCenter,
            .BackColor = Color.DarkSlateGray, .ForeColor = Color.White,
            .Font = New Font("Tahoma", 13, FontStyle.Bold)
        }

        _hint.Dock = DockStyle.Top
        _hint.Height = 28
        _hint.TextAlign = ContentAlignment.MiddleRight
        _hint.ForeColor = Color.DimGray
        _hint.Text = "اكتب كل عنوان في سطر. العنوان الافتراضي هو اللي بيظهر في بيانات العميل وبيتختار أوتوماتيك في فاتورة البيع."

        BuildGrid()

        Dim buttonsPanel As New FlowLayoutPanel() With {
            .Dock = DockStyle.Bottom, .Height = 48,
            .FlowDirection = FlowDirection.RightToLeft, .Padding = New Padding(6)
        }
        StyleButton(_btnOk, "حفظ", Color.ForestGreen)
        StyleButton(_btnCancel, "إلغاء", Color.Gray)
        StyleButton(_btnDelete, "حذف العنوان", Color.Firebrick)
        buttonsPanel.Controls.AddRange(New Control() {_btnOk, _btnCancel, _btnDelete})

        ' Docked controls are laid out from the last added back to the first, so the header takes
        ' the top, the hint sits under it, the buttons take the bottom and the grid fills what
        ' remains.
        Controls.Add(_grid)
        Controls.Add(buttonsPanel)
        Controls.Add(_hint)
        Controls.Add(header)

        ' With no AcceptButton, Enter stays with the grid instead of saving, while Escape triggers
        ' the Cancel button.
        AcceptButton = Nothing
        CancelButton = _btnCancel

        ' تحميل العناوين الحالية.
        For Each item As CustomerAddressItem In If(addressItems, New List(Of CustomerAddressItem)())
            _grid.Rows.Add(item.Label, item.AddressText, item.Phone, item.IsDefault)
        Next
        ' Loaded data with no default row gets the first row that has an address checked.
        EnsureOneDefault()

        AddHandler _btnOk.Click, AddressOf OnOk
        AddHandler _btnCancel.Click, Sub() DialogResult = DialogResult.Cancel
        AddHandler _btnDelete.Click, AddressOf OnDelete
    End Sub

    Private Sub BuildGrid()
        _grid.Dock = DockStyle.Fill
        _grid.AllowUserToAddRows = True
        _grid.AllowUserToDeleteRows = True
        _grid.AllowUserToResizeRows = False
        _grid.RowHeadersWidth = 28
        _grid.BackgroundColor = Color.White
        _grid.SelectionMode = DataGridViewSelectionMode.CellSelect
        _grid.EditMode = DataGridViewEditMode.EditOnKeystrokeOrF2
        _grid.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        _grid.ColumnHeadersDefaultCellStyle.Font = New Font("Tahoma", 10, FontStyle.Bold)
        _grid.EnableHeadersVisualStyles = False
        _grid.ColumnHeadersDefaultCellStyle.BackColor = Color.FromArgb(222, 235, 235)

        _grid.Columns.Add(New DataGridViewTextBoxColumn() With {
            .Name = ColLabel, .HeaderText = "اسم العنوان (البيت، الشغل...)",
            .Width = 170, .MaxInputLength = 100
        })
        _grid.Columns.Add(New DataGridViewTextBoxColumn() With {
            .Name = ColAddress, .HeaderText = "العنوان",
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill, .MaxInputLength = 250
        })
        _grid.Columns.Add(New DataGridViewTextBoxColumn() With {
            .Name = ColPhone, .HeaderText = "تليفون العنوان",
            .Width = 130, .MaxInputLength = 50
        })
        _grid.Columns.Add(New DataGridViewCheckBoxColumn() With {
            .Name = ColDefault, .HeaderText = "افتراضي", .Width = 70
        })

        ' Without this handler, a check box change stays pending until the cell leaves edit mode;
        ' committing on the dirty state makes CellValueChanged fire on the click itself, so the
        ' one-default rule applies at once.
        AddHandler _grid.CurrentCellDirtyStateChanged,
            Sub() If _grid.IsCurrentCellDirty AndAlso _grid.CurrentCell IsNot Nothing AndAlso
                    _grid.CurrentCell.OwningColumn.Name = ColDefault Then _grid.CommitEdit(DataGridViewDataErrorContexts.Commit)
        AddHandler _grid.CellValueChanged, AddressOf OnCellValueChanged
        ' Removing the default row makes the first remaining row with an address the default.
        AddHandler _grid.RowsRemoved, Sub() EnsureOneDefault()
    End Sub

    ' اختيار العنوان الافتراضي بالراديو: تعليم عنوان كافتراضي بيلغي بقية الصفوف.
    Private Sub OnCellValueChanged(sender As Object, e As DataGridViewCellEventArgs)
        ' Header cells report negative indexes and are ignored.
        If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return
        If _grid.Columns(e.ColumnIndex).Name = ColDefault Then
            ' Clearing the other rows raises this handler again for each of them; that call takes
            ' the Else branch, finds the newly checked row and does nothing.
            If IsChecked(_grid.Rows(e.RowIndex)) Then
                For Each row As DataGridViewRow In _grid.Rows
                    If row.Index <> e.RowIndex AndAlso Not row.IsNewRow AndAlso IsChecked(row) Then
                        row.Cells(ColDefault).Value = False
                    End If
                Next
            Else
                ' Unchecking the only checked row re-checks the first row with an address; for
                ' example, with rows A and B and B checked, unchecking B moves the default to A,
                ' and unchecking A puts the check straight back on A.
                EnsureOneDefault()
            End If
        ElseIf _grid.Columns(e.ColumnIndex).Name = ColAddress Then
            ' Typing the first address into an otherwise empty list makes that row the default.
            EnsureOneDefault()
        End If
    End Sub

    ''' <summary>
    ''' Nothing and DBNull, as in a new row that was never edited, count as unchecked.
    ''' </summary>
    Private Shared Function IsChecked(row As DataGridViewRow) As Boolean
        Dim v = row.Cells(ColDefault).Value
        Return v IsNot Nothing AndAlso v IsNot DBNull.Value AndAlso CBool(v)
    End Function

    ' لا يمكن ترك العميل بدون عنوان افتراضي طالما فيه عنوان.
    Private Sub EnsureOneDefault()
        ' Only rows with non-blank address text are considered; a checked row without an address
        ' does not count as the default.
        Dim firstWithAddress As DataGridViewRow = Nothing
        For Each row As DataGridViewRow In _grid.Rows
            If row.IsNewRow OrElse CellText(row, ColAddress) = "" Then Continue For
            If IsChecked(row) Then Return
            If firstWithAddress Is Nothing Then firstWithAddress = row
        Next
        If firstWithAddress IsNot Nothing Then
            firstWithAddress.Cells(ColDefault).Value = True
        End If
    End Sub

    Private Shared Function CellText(row As DataGridViewRow, column As String) As String
        ' Convert.ToString turns Nothing into "", so empty cells compare equal to "" after Trim.
        Return Convert.ToString(row.Cells(column).Value).Trim()
    End Function

    Private Sub OnDelete(sender As Object, e As EventArgs)
        ' Removes the row of the current cell; the grid's placeholder new row cannot be removed,
        ' and RowsRemoved then restores a default.
        Dim row As DataGridViewRow = If(_grid.CurrentCell Is Nothing, Nothing,
                                        _grid.Rows(_grid.CurrentCell.RowIndex))
        If row Is Nothing OrElse row.IsNewRow Then Return
        _grid.Rows.Remove(row)
    End Sub

    Private Sub OnOk(sender As Object, e As EventArgs)
        ' EndEdit commits any text still being typed before the cells are read.
        _grid.EndEdit()
        Dim result As New List(Of CustomerAddressItem)()
        For Each row As DataGridViewRow In _grid.Rows
            If row.IsNewRow Then Continue For
            Dim addressText As String = CellText(row, ColAddress)
            ' A fully blank row is skipped silently; a label or phone without an address keeps the
            ' dialog open with focus on that row's address cell.
            If addressText = "" Then
                Dim hasOther As Boolean = CellText(row, ColLabel) <> "" OrElse CellText(row, ColPhone) <> ""
                If hasOther Then
                    MessageBox.Show("فيه سطر من غير عنوان. اكتب العنوان أو امسح السطر.",
                                    "عناوين العميل", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    _grid.CurrentCell = row.Cells(ColAddress)
                    Return
                End If
                Continue For
            End If
            result.Add(New CustomerAddressItem() With {
                .Label = CellText(row, ColLabel),
                .AddressText = addressText,
                .Phone = CellText(row, ColPhone),
                .IsDefault = IsChecked(row)
            })
        Next
        ' The collected list is passed to NormalizeAddresses before it replaces Addresses.
        CustomerAddressHelper.NormalizeAddresses(result)
        Addresses = result
        ' Setting DialogResult closes the modal dialog and returns OK to the caller.
        DialogResult = DialogResult.OK
    End Sub

    ''' <summary>
    ''' Gives each button the same size, flat style, white bold text and the given background color.
    ''' </summary>
    Private Shared Sub StyleButton(target As Button, caption As String, buttonColor As Color)
        target.Text = caption
        target.Size = New Size(130, 34)
        target.FlatStyle = FlatStyle.Flat
        target.BackColor = buttonColor
        target.ForeColor = Color.White
        target.Font = New Font("Tahoma", 10, FontStyle.Bold)
        target.Margin = New Padding(4, 0, 4, 0)
    End Sub
End Class
