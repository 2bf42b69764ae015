<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmPromotions
    Inherits System.Windows.Forms.Form

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.SuspendLayout()
        root = New TableLayoutPanel()
        editor = New FlowLayoutPanel()
        filters = New FlowLayoutPanel()
        offerTitle = New TextBox()
        scope = New ComboBox()
        category = New ComboBox()
        kind = New ComboBox()
        value = New NumericUpDown()
        buy = New NumericUpDown()
        gift = New NumericUpDown()
        starts = New DateTimePicker()
        ends = New DateTimePicker()
        save = New Button()
        query = New TextBox()
        search = New Button()
        toggle = New Button()
        products = New DataGridView()
        offers = New DataGridView()
        message = New Label()
        root.Dock = DockStyle.Fill
        root.ColumnCount = 1
        root.RowCount = 5
        root.RowStyles.Add(New RowStyle(SizeType.Absolute, 155.0F))
        root.RowStyles.Add(New RowStyle(SizeType.Absolute, 50.0F))
        root.RowStyles.Add(New RowStyle(SizeType.Percent, 65.0F))
        root.RowStyles.Add(New RowStyle(SizeType.Percent, 35.0F))
        root.RowStyles.Add(New RowStyle(SizeType.Absolute, 64.0F))
        editor.Dock = DockStyle.Fill
        editor.FlowDirection = FlowDirection.RightToLeft
        filters.Dock = DockStyle.Fill
        filters.FlowDirection = FlowDirection.RightToLeft
        products.Dock = DockStyle.Fill
        products.AllowUserToAddRows = False
        products.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.DisplayedCells
        products.BackgroundColor = Color.White
        products.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        offers.Dock = DockStyle.Fill
        offers.AllowUserToAddRows = False
        offers.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.DisplayedCells
        offers.BackgroundColor = Color.White
        offers.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        offers.ReadOnly = True
        products.RowTemplate.Height = 36
        offerTitle.Width = 240
        offerTitle.MaxLength = 200
        category.Width = 180
        scope.DropDownStyle = ComboBoxStyle.DropDownList
        scope.Width = 180
        scope.Items.AddRange(New Object() {"أصناف محددة", "فئة كاملة"})
        kind.DropDownStyle = ComboBoxStyle.DropDownList
        kind.Width = 180
        kind.Items.AddRange(New Object() {"خصم نسبة %", "خصم قيمة للعلبة", "اشتري علب وخذ هدية"})
        category.DropDownStyle = ComboBoxStyle.DropDownList
        value.DecimalPlaces = 2
        value.Maximum = 100D
        value.Value = 10D
        buy.Minimum = 1D
        buy.Maximum = 1000D
        gift.Minimum = 1D
        gift.Maximum = 1000D
        starts.Format = DateTimePickerFormat.Short
        ends.Format = DateTimePickerFormat.Short
        ends.Value = DateTime.Today.AddMonths(1)
        caption0 = New Label()
        caption0.Text = "عنوان العرض"
        caption0.AutoSize = True
        editor.Controls.Add(caption0)
        editor.Controls.Add(offerTitle)
        caption1 = New Label()
        caption1.Text = "النطاق"
        caption1.AutoSize = True
        editor.Controls.Add(caption1)
        editor.Controls.Add(scope)
        caption2 = New Label()
        caption2.Text = "الفئة الرئيسية"
        caption2.AutoSize = True
        editor.Controls.Add(caption2)
        editor.Controls.Add(category)
        caption3 = New Label()
        caption3.Text = "نوع العرض"
        caption3.AutoSize = True
        editor.Controls.Add(caption3)
        editor.Controls.Add(kind)
        caption4 = New Label()
        caption4.Text = "الخصم"
        caption4.AutoSize = True
        editor.Controls.Add(caption4)
        editor.Controls.Add(value)
        caption5 = New Label()
        caption5.Text = "عدد العلب المدفوعة"
        caption5.AutoSize = True
        editor.Controls.Add(caption5)
        editor.Controls.Add(buy)
        caption6 = New Label()
        caption6.Text = "علب هدية من نفس الصنف"
        caption6.AutoSize = True
        editor.Controls.Add(caption6)
        editor.Controls.Add(gift)
        caption7 = New Label()
        caption7.Text = "من"
        caption7.AutoSize = True
        editor.Controls.Add(caption7)
        editor.Controls.Add(starts)
        caption8 = New Label()
        caption8.Text = "إلى"
        caption8.AutoSize = True
        editor.Controls.Add(caption8)
        editor.Controls.Add(ends)
        save.Text = "حفظ عرض جديد"
        save.Size = New Size(180, 38)
        search.Text = "بحث / الأكثر ربحًا"
        search.Size = New Size(180, 38)
        toggle.Text = "تفعيل / إيقاف العرض"
        toggle.Size = New Size(180, 38)
        editor.Controls.Add(save)
        query.Width = 240
        filters.Controls.Add(query)
        filters.Controls.Add(search)
        filters.Controls.Add(toggle)
        message.Dock = DockStyle.Fill
        message.TextAlign = ContentAlignment.MiddleCenter
        root.Controls.Add(editor, 0, 0)
        root.Controls.Add(filters, 0, 1)
        root.Controls.Add(products, 0, 2)
        root.Controls.Add(offers, 0, 3)
        root.Controls.Add(message, 0, 4)
        Me.Controls.Add(root)
        Text = "إدارة العروض والربحية"
        Me.Size = New Size(1280, 850)
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        RightToLeftLayout = True
        Me.Font = New Font("Tahoma", 10.0F)
        StartPosition = FormStartPosition.CenterParent
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents root As TableLayoutPanel
    Friend WithEvents editor As FlowLayoutPanel
    Friend WithEvents filters As FlowLayoutPanel
    Friend WithEvents offerTitle As TextBox
    Friend WithEvents scope As ComboBox
    Friend WithEvents category As ComboBox
    Friend WithEvents kind As ComboBox
    Friend WithEvents value As NumericUpDown
    Friend WithEvents buy As NumericUpDown
    Friend WithEvents gift As NumericUpDown
    Friend WithEvents starts As DateTimePicker
    Friend WithEvents ends As DateTimePicker
    Friend WithEvents save As Button
    Friend WithEvents query As TextBox
    Friend WithEvents search As Button
    Friend WithEvents toggle As Button
    Friend WithEvents products As DataGridView
    Friend WithEvents offers As DataGridView
    Friend WithEvents message As Label
    Friend WithEvents caption0 As Label
    Friend WithEvents caption1 As Label
    Friend WithEvents caption2 As Label
    Friend WithEvents caption3 As Label
    Friend WithEvents caption4 As Label
    Friend WithEvents caption5 As Label
    Friend WithEvents caption6 As Label
    Friend WithEvents caption7 As Label
    Friend WithEvents caption8 As Label
End Class
