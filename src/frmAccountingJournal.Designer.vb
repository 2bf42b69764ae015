Partial Class frmAccountingJournal
    Inherits System.Windows.Forms.Form

    Private ReadOnly tabs As New TabControl() With {.Dock = DockStyle.Fill}
    Private ReadOnly tree As New TreeView() With {.Dock = DockStyle.Fill, .HideSelection = False}
    Private ReadOnly codeBox As New TextBox() With {.Width = 220, .MaxLength = 30}
    Private ReadOnly nameBox As New TextBox() With {.Width = 220, .MaxLength = 150}
    Private ReadOnly parentBox As New ComboBox() With {.Width = 300, .DropDownStyle = ComboBoxStyle.DropDownList}
    Private ReadOnly groupCheck As New CheckBox() With {.Text = "حساب رئيسي (تجميعي)", .AutoSize = True}
    Private ReadOnly activeBox As New CheckBox() With {.Text = "نشط", .Checked = True, .AutoSize = True}
    Private ReadOnly entryDate As New DateTimePicker() With {.Format = DateTimePickerFormat.Short, .Width = 140}
    Private ReadOnly descriptionBox As New TextBox() With {.Width = 450, .MaxLength = 500}
    Private ReadOnly linesGrid As New DataGridView() With {.Dock = DockStyle.Fill, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill}
    Private ReadOnly totalLabel As New Label() With {.AutoSize = True, .Padding = New Padding(10)}
    Private ReadOnly fromDate As New DateTimePicker() With {.Format = DateTimePickerFormat.Short, .Width = 140, .Value = Date.Today}
    Private ReadOnly toDate As New DateTimePicker() With {.Format = DateTimePickerFormat.Short, .Width = 140}
    Private ReadOnly historyGrid As DataGridView = ReadOnlyGrid()
    Private ReadOnly detailsGrid As DataGridView = ReadOnlyGrid()
    Private ReadOnly openingCheck As New CheckBox() With {.Text = "اعتماد أرصدة افتتاحية مراجَعة", .AutoSize = True}
    Private ReadOnly cutoverDate As New DateTimePicker() With {.Format = DateTimePickerFormat.Short, .Width = 140}
    Private ReadOnly branchBox As New TextBox() With {.Width = 220, .MaxLength = 150}
    Private ReadOnly cutoverGrid As DataGridView = ReadOnlyGrid()
    Private ReadOnly cutoverStatus As New Label() With {.AutoSize = True, .Padding = New Padding(8)}
End Class
