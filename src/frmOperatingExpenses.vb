''' <summary>
''' Window for listing operating expense items, adding new ones and renaming existing ones. When the
''' window is shown, the grid is filled from OperatingExpenseHelper.GetOperatingExpenses. Selecting
''' a row copies its ID and name into the edit box. Save passes selectedId and the box text to
''' SaveOperatingExpense and then reloads. The selectedId field links these steps: zero means no row
''' is selected, which is the state that New and every reload leave behind.
''' </summary>
Public Class frmOperatingExpenses
    Inherits Form

    Private ReadOnly _connectionString As String
    Private ReadOnly grid As New DataGridView()
    Private ReadOnly nameBox As New TextBox() With {.MaxLength = 150, .Dock = DockStyle.Fill}
    ''' <summary>
    ''' ID of the row being edited, or 0 when no row is selected; it is the value Save passes to the
    ''' helper.
    ''' </summary>
    Private selectedId As Integer

    Public Sub New(connectionString As String)
        Me._connectionString = connectionString

        Me.Text = "تعريف المصروفات"
        Me.Size = New Size(700, 520)
        Me.MinimumSize = New Size(560, 400)
        Me.StartPosition = FormStartPosition.CenterParent
        Me.RightToLeft = RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.Font = New Font("Tahoma", 10)

        grid.Dock = DockStyle.Fill
        grid.ReadOnly = True
        grid.AllowUserToAddRows = False
        grid.AllowUserToDeleteRows = False
        grid.MultiSelect = False
        grid.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        ' Turning off auto-generation keeps only the two columns declared below, bound by
        ' DataPropertyName to ExpenseID and ExpenseName.
        grid.AutoGenerateColumns = False
        grid.Columns.Add(New DataGridViewTextBoxColumn() With {
            .DataPropertyName = "ExpenseID",
            .HeaderText = "الكود",
            .Width = 85
        })
        grid.Columns.Add(New DataGridViewTextBoxColumn() With {
            .DataPropertyName = "ExpenseName",
            .HeaderText = "اسم المصروف",
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        })

        ' Row 0 holds the label, the name box, New and Save in columns of 100 px, the remaining
        ' width, 90 px and 90 px; row 1 holds the hint across all four columns.
        Dim editPanel As New TableLayoutPanel() With {
            .Dock = DockStyle.Bottom,
            .Height = 90,
            .ColumnCount = 4,
            .Padding = New Padding(10)
        }
        editPanel.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 100))
        editPanel.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        editPanel.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 90))
        editPanel.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 90))

        Dim newButton As New Button() With {.Text = "جديد", .Dock = DockStyle.Fill}
        Dim saveButton As New Button() With {.Text = "حفظ", .Dock = DockStyle.Fill}
        editPanel.Controls.Add(New Label() With {.Text = "اسم المصروف", .AutoSize = True}, 0, 0)
        editPanel.Controls.Add(nameBox, 1, 0)
        editPanel.Controls.Add(newButton, 2, 0)
        editPanel.Controls.Add(saveButton, 3, 0)

        Dim hint As New Label() With {
            .Text = "اختر بندًا لتعديل اسمه، أو اضغط «جديد» للإضافة. الحركات السابقة تحتفظ بالاسم المسجل وقتها.",
            .AutoSize = True
        }
        editPanel.Controls.Add(hint, 0, 1)
        editPanel.SetColumnSpan(hint, 4)

        Me.Controls.Add(grid)
        Me.Controls.Add(editPanel)

        AddHandler Me.Shown, AddressOf OnShown
        AddHandler grid.SelectionChanged, AddressOf OnSelectionChanged
        AddHandler newButton.Click, AddressOf OnNewClick
        AddHandler saveButton.Click, AddressOf OnSaveClick
    End Sub

    Private Sub ReloadItems()
        Try
            grid.DataSource = OperatingExpenseHelper.GetOperatingExpenses(Me._connectionString)
            ' Rebinding can select a row and fire SelectionChanged, which fills the box. Clearing
            ' the selection and resetting the ID and text after binding leaves the form ready to
            ' add.
            grid.ClearSelection()
            selectedId = 0
            nameBox.Clear()
        Catch ex As Exception
            ' On failure the grid keeps its previous data, and selectedId and the box text stay
            ' unchanged.
            MessageBox.Show(Me, "تعذر تحميل بنود المصروفات." & vbCrLf & ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub OnShown(sender As Object, e As EventArgs)
        ReloadItems()
    End Sub

    Private Sub OnSelectionChanged(sender As Object, e As EventArgs)
        ' With no current row, the handler returns and keeps the existing ID and text.
        Dim current = TryCast(grid.CurrentRow?.DataBoundItem, DataRowView)
        If current Is Nothing Then Return
        selectedId = CInt(current("ExpenseID"))
        nameBox.Text = CStr(current("ExpenseName"))
    End Sub

    Private Sub OnNewClick(sender As Object, e As EventArgs)
        grid.ClearSelection()
        selectedId = 0
        nameBox.Clear()
        nameBox.Focus()
    End Sub

    Private Sub OnSaveClick(sender As Object, e As EventArgs)
        Try
            ' If the save throws, the reload is skipped and the ID and typed text stay, so the
            ' user can correct the entry and save again.
            OperatingExpenseHelper.SaveOperatingExpense(Me._connectionString, selectedId, nameBox.Text)
            ReloadItems()
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub
End Class
