<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCustomerRecord1
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle11 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle12 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle13 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle14 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle15 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel7 = New System.Windows.Forms.Panel()
        Me.chkCustomerTypeInsurance = New System.Windows.Forms.CheckBox()
        Me.chkCustomerTypeCompany = New System.Windows.Forms.CheckBox()
        Me.chkCustomerTypePharmacy = New System.Windows.Forms.CheckBox()
        Me.chkCustomerTypeIndividual = New System.Windows.Forms.CheckBox()
        Me.Panel8 = New System.Windows.Forms.Panel()
        Me.cmbCustomerClassificationFilter = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.btbSearch = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.txtCustomerName = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.dgw = New System.Windows.Forms.DataGridView()
        Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column13 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column12 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column8 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column6 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column7 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column9 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.WhatsAppSendCountDisplay = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.WhatsAppLastSentAtDisplay = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.CustomerCreatedAtDisplay = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.CustomerUpdatedAtDisplay = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column10 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column11 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cmsCustomerActions = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuSendCustomerWhatsApp = New System.Windows.Forms.ToolStripMenuItem()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.LblCount = New System.Windows.Forms.Label()
        Me.btnEditCustomer = New System.Windows.Forms.Button()
        Me.btnAddCustomer = New System.Windows.Forms.Button()
        Me.lblSet = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.txtContactNo = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Panel1.SuspendLayout()
        Me.Panel7.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.Panel3.SuspendLayout()
        CType(Me.dgw, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsCustomerActions.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.Panel7)
        Me.Panel1.Controls.Add(Me.Panel8)
        Me.Panel1.Controls.Add(Me.Panel5)
        Me.Panel1.Controls.Add(Me.Panel3)
        Me.Panel1.Controls.Add(Me.dgw)
        Me.Panel1.Controls.Add(Me.Panel2)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(1191, 609)
        Me.Panel1.TabIndex = 2
        '
        'Panel7
        '
        Me.Panel7.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel7.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel7.Controls.Add(Me.chkCustomerTypeInsurance)
        Me.Panel7.Controls.Add(Me.chkCustomerTypeCompany)
        Me.Panel7.Controls.Add(Me.chkCustomerTypePharmacy)
        Me.Panel7.Controls.Add(Me.chkCustomerTypeIndividual)
        Me.Panel7.Location = New System.Drawing.Point(537, 75)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(178, 67)
        Me.Panel7.TabIndex = 51
        '
        'chkCustomerTypeInsurance
        '
        Me.chkCustomerTypeInsurance.AutoSize = True
        Me.chkCustomerTypeInsurance.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold)
        Me.chkCustomerTypeInsurance.ForeColor = System.Drawing.Color.DarkSlateBlue
        Me.chkCustomerTypeInsurance.Location = New System.Drawing.Point(20, 34)
        Me.chkCustomerTypeInsurance.Name = "chkCustomerTypeInsurance"
        Me.chkCustomerTypeInsurance.Size = New System.Drawing.Size(64, 24)
        Me.chkCustomerTypeInsurance.TabIndex = 4
        Me.chkCustomerTypeInsurance.Text = "تامين"
        Me.chkCustomerTypeInsurance.UseVisualStyleBackColor = True
        '
        'chkCustomerTypeCompany
        '
        Me.chkCustomerTypeCompany.AutoSize = True
        Me.chkCustomerTypeCompany.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold)
        Me.chkCustomerTypeCompany.ForeColor = System.Drawing.Color.Maroon
        Me.chkCustomerTypeCompany.Location = New System.Drawing.Point(100, 34)
        Me.chkCustomerTypeCompany.Name = "chkCustomerTypeCompany"
        Me.chkCustomerTypeCompany.Size = New System.Drawing.Size(65, 24)
        Me.chkCustomerTypeCompany.TabIndex = 3
        Me.chkCustomerTypeCompany.Text = "شركة"
        Me.chkCustomerTypeCompany.UseVisualStyleBackColor = True
        '
        'chkCustomerTypePharmacy
        '
        Me.chkCustomerTypePharmacy.AutoSize = True
        Me.chkCustomerTypePharmacy.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold)
        Me.chkCustomerTypePharmacy.ForeColor = System.Drawing.Color.ForestGreen
        Me.chkCustomerTypePharmacy.Location = New System.Drawing.Point(9, 6)
        Me.chkCustomerTypePharmacy.Name = "chkCustomerTypePharmacy"
        Me.chkCustomerTypePharmacy.Size = New System.Drawing.Size(75, 24)
        Me.chkCustomerTypePharmacy.TabIndex = 2
        Me.chkCustomerTypePharmacy.Text = "صيدلية"
        Me.chkCustomerTypePharmacy.UseVisualStyleBackColor = True
        '
        'chkCustomerTypeIndividual
        '
        Me.chkCustomerTypeIndividual.AutoSize = True
        Me.chkCustomerTypeIndividual.Checked = True
        Me.chkCustomerTypeIndividual.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkCustomerTypeIndividual.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold)
        Me.chkCustomerTypeIndividual.ForeColor = System.Drawing.Color.DarkCyan
        Me.chkCustomerTypeIndividual.Location = New System.Drawing.Point(100, 6)
        Me.chkCustomerTypeIndividual.Name = "chkCustomerTypeIndividual"
        Me.chkCustomerTypeIndividual.Size = New System.Drawing.Size(65, 24)
        Me.chkCustomerTypeIndividual.TabIndex = 1
        Me.chkCustomerTypeIndividual.Text = "فردى"
        Me.chkCustomerTypeIndividual.UseVisualStyleBackColor = True
        '
        'Panel8
        '
        Me.Panel8.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel8.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel8.Controls.Add(Me.cmbCustomerClassificationFilter)
        Me.Panel8.Controls.Add(Me.Label5)
        Me.Panel8.Location = New System.Drawing.Point(430, 75)
        Me.Panel8.Name = "Panel8"
        Me.Panel8.Size = New System.Drawing.Size(101, 67)
        Me.Panel8.TabIndex = 52
        '
        'cmbCustomerClassificationFilter
        '
        Me.cmbCustomerClassificationFilter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCustomerClassificationFilter.Font = New System.Drawing.Font("Times New Roman", 10.0!, System.Drawing.FontStyle.Bold)
        Me.cmbCustomerClassificationFilter.FormattingEnabled = True
        Me.cmbCustomerClassificationFilter.Items.AddRange(New Object() {"الكل", "A", "B", "C", "D"})
        Me.cmbCustomerClassificationFilter.Location = New System.Drawing.Point(7, 33)
        Me.cmbCustomerClassificationFilter.Name = "cmbCustomerClassificationFilter"
        Me.cmbCustomerClassificationFilter.Size = New System.Drawing.Size(84, 27)
        Me.cmbCustomerClassificationFilter.TabIndex = 13
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.Color.DarkSlateGray
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label5.ForeColor = System.Drawing.Color.White
        Me.Label5.Location = New System.Drawing.Point(7, 6)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(84, 24)
        Me.Label5.TabIndex = 12
        Me.Label5.Text = "التصنيف"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Panel5
        '
        Me.Panel5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel5.Controls.Add(Me.btbSearch)
        Me.Panel5.Controls.Add(Me.Button2)
        Me.Panel5.Controls.Add(Me.Button1)
        Me.Panel5.Location = New System.Drawing.Point(9, 75)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(415, 70)
        Me.Panel5.TabIndex = 42
        '
        'btbSearch
        '
        Me.btbSearch.BackColor = System.Drawing.Color.DodgerBlue
        Me.btbSearch.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btbSearch.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold)
        Me.btbSearch.ForeColor = System.Drawing.Color.White
        Me.btbSearch.Location = New System.Drawing.Point(290, 14)
        Me.btbSearch.Name = "btbSearch"
        Me.btbSearch.Size = New System.Drawing.Size(98, 40)
        Me.btbSearch.TabIndex = 7
        Me.btbSearch.Text = "بحث"
        Me.btbSearch.UseVisualStyleBackColor = False
        '
        'Button2
        '
        Me.Button2.BackColor = System.Drawing.Color.ForestGreen
        Me.Button2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button2.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold)
        Me.Button2.ForeColor = System.Drawing.Color.White
        Me.Button2.Image = My.Resources.Resources.Excel_icon
        Me.Button2.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button2.Location = New System.Drawing.Point(128, 14)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(144, 40)
        Me.Button2.TabIndex = 6
        Me.Button2.Text = "تصدير للأكسل"
        Me.Button2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Button2.UseVisualStyleBackColor = False
        '
        'Button1
        '
        Me.Button1.BackColor = System.Drawing.Color.Firebrick
        Me.Button1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button1.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold)
        Me.Button1.ForeColor = System.Drawing.Color.White
        Me.Button1.Location = New System.Drawing.Point(14, 14)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(98, 40)
        Me.Button1.TabIndex = 5
        Me.Button1.Text = "إعادة تعيين"
        Me.Button1.UseVisualStyleBackColor = False
        '
        'Panel3
        '
        Me.Panel3.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel3.Controls.Add(Me.txtCustomerName)
        Me.Panel3.Controls.Add(Me.Label3)
        Me.Panel3.Location = New System.Drawing.Point(721, 72)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(465, 70)
        Me.Panel3.TabIndex = 48
        '
        'txtCustomerName
        '
        Me.txtCustomerName.BackColor = System.Drawing.Color.White
        Me.txtCustomerName.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Bold)
        Me.txtCustomerName.Location = New System.Drawing.Point(10, 33)
        Me.txtCustomerName.Name = "txtCustomerName"
        Me.txtCustomerName.Size = New System.Drawing.Size(448, 30)
        Me.txtCustomerName.TabIndex = 13
        Me.txtCustomerName.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.DarkSlateGray
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold)
        Me.Label3.ForeColor = System.Drawing.Color.White
        Me.Label3.Location = New System.Drawing.Point(10, 6)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(448, 27)
        Me.Label3.TabIndex = 12
        Me.Label3.Text = "بحث بالكود أو الاسم أو العنوان أو الموبايل :"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'dgw
        '
        Me.dgw.AllowUserToAddRows = False
        Me.dgw.AllowUserToDeleteRows = False
        DataGridViewCellStyle11.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle11.BackColor = System.Drawing.Color.LightBlue
        Me.dgw.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle11
        Me.dgw.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgw.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgw.BackgroundColor = System.Drawing.Color.White
        Me.dgw.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        DataGridViewCellStyle12.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle12.BackColor = System.Drawing.Color.CadetBlue
        DataGridViewCellStyle12.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle12.ForeColor = System.Drawing.Color.White
        DataGridViewCellStyle12.SelectionBackColor = System.Drawing.Color.LightSteelBlue
        DataGridViewCellStyle12.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle12.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgw.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle12
        Me.dgw.ColumnHeadersHeight = 40
        Me.dgw.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column1, Me.Column2, Me.Column3, Me.Column13, Me.Column12, Me.Column8, Me.Column4, Me.Column6, Me.Column7, Me.Column9, Me.WhatsAppSendCountDisplay, Me.WhatsAppLastSentAtDisplay, Me.CustomerCreatedAtDisplay, Me.CustomerUpdatedAtDisplay, Me.Column10, Me.Column11})
        Me.dgw.ContextMenuStrip = Me.cmsCustomerActions
        Me.dgw.Cursor = System.Windows.Forms.Cursors.Hand
        Me.dgw.EnableHeadersVisualStyles = False
        Me.dgw.GridColor = System.Drawing.Color.Gray
        Me.dgw.Location = New System.Drawing.Point(9, 151)
        Me.dgw.MultiSelect = False
        Me.dgw.Name = "dgw"
        Me.dgw.ReadOnly = True
        Me.dgw.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.dgw.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        DataGridViewCellStyle13.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle13.BackColor = System.Drawing.Color.CadetBlue
        DataGridViewCellStyle13.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle13.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle13.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle13.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle13.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgw.RowHeadersDefaultCellStyle = DataGridViewCellStyle13
        Me.dgw.RowHeadersWidth = 25
        Me.dgw.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        DataGridViewCellStyle14.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle14.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle14.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(178, Byte))
        DataGridViewCellStyle14.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle14.SelectionForeColor = System.Drawing.Color.White
        Me.dgw.RowsDefaultCellStyle = DataGridViewCellStyle14
        Me.dgw.RowTemplate.Height = 25
        Me.dgw.RowTemplate.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgw.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgw.Size = New System.Drawing.Size(1181, 457)
        Me.dgw.TabIndex = 43
        '
        'Column1
        '
        Me.Column1.HeaderText = "م"
        Me.Column1.MinimumWidth = 6
        Me.Column1.Name = "Column1"
        Me.Column1.ReadOnly = True
        Me.Column1.Visible = False
        Me.Column1.Width = 42
        '
        'Column2
        '
        Me.Column2.HeaderText = "رقم العميل"
        Me.Column2.MinimumWidth = 6
        Me.Column2.Name = "Column2"
        Me.Column2.ReadOnly = True
        Me.Column2.Width = 76
        '
        'Column3
        '
        Me.Column3.HeaderText = "اسم العميل"
        Me.Column3.MinimumWidth = 6
        Me.Column3.Name = "Column3"
        Me.Column3.ReadOnly = True
        Me.Column3.Width = 76
        '
        'Column13
        '
        DataGridViewCellStyle15.Font = New System.Drawing.Font("Tahoma", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Column13.DefaultCellStyle = DataGridViewCellStyle15
        Me.Column13.HeaderText = "الرصيد الحالي"
        Me.Column13.MinimumWidth = 6
        Me.Column13.Name = "Column13"
        Me.Column13.ReadOnly = True
        Me.Column13.Width = 93
        '
        'Column12
        '
        Me.Column12.HeaderText = "نوع العميل"
        Me.Column12.MinimumWidth = 6
        Me.Column12.Name = "Column12"
        Me.Column12.ReadOnly = True
        Me.Column12.Width = 77
        '
        'Column8
        '
        Me.Column8.HeaderText = "العنوان"
        Me.Column8.MinimumWidth = 6
        Me.Column8.Name = "Column8"
        Me.Column8.ReadOnly = True
        Me.Column8.Width = 66
        '
        'Column4
        '
        Me.Column4.HeaderText = "المدينة"
        Me.Column4.MinimumWidth = 6
        Me.Column4.Name = "Column4"
        Me.Column4.ReadOnly = True
        Me.Column4.Visible = False
        Me.Column4.Width = 64
        '
        'Column6
        '
        Me.Column6.HeaderText = "المنطقة"
        Me.Column6.MinimumWidth = 6
        Me.Column6.Name = "Column6"
        Me.Column6.ReadOnly = True
        Me.Column6.Visible = False
        Me.Column6.Width = 68
        '
        'Column7
        '
        Me.Column7.HeaderText = "الرمز البريدي"
        Me.Column7.MinimumWidth = 6
        Me.Column7.Name = "Column7"
        Me.Column7.ReadOnly = True
        Me.Column7.Visible = False
        Me.Column7.Width = 92
        '
        'Column9
        '
        Me.Column9.HeaderText = "رقم الهاتف"
        Me.Column9.MinimumWidth = 6
        Me.Column9.Name = "Column9"
        Me.Column9.ReadOnly = True
        Me.Column9.Width = 78
        '
        'WhatsAppSendCountDisplay
        '
        Me.WhatsAppSendCountDisplay.HeaderText = "مرات إرسال واتساب"
        Me.WhatsAppSendCountDisplay.MinimumWidth = 6
        Me.WhatsAppSendCountDisplay.Name = "WhatsAppSendCountDisplay"
        Me.WhatsAppSendCountDisplay.ReadOnly = True
        Me.WhatsAppSendCountDisplay.Width = 119
        '
        'WhatsAppLastSentAtDisplay
        '
        Me.WhatsAppLastSentAtDisplay.HeaderText = "آخر إرسال واتساب"
        Me.WhatsAppLastSentAtDisplay.MinimumWidth = 6
        Me.WhatsAppLastSentAtDisplay.Name = "WhatsAppLastSentAtDisplay"
        Me.WhatsAppLastSentAtDisplay.ReadOnly = True
        Me.WhatsAppLastSentAtDisplay.Width = 113
        '
        'CustomerCreatedAtDisplay
        '
        Me.CustomerCreatedAtDisplay.HeaderText = "تاريخ الإنشاء"
        Me.CustomerCreatedAtDisplay.MinimumWidth = 6
        Me.CustomerCreatedAtDisplay.Name = "CustomerCreatedAtDisplay"
        Me.CustomerCreatedAtDisplay.ReadOnly = True
        Me.CustomerCreatedAtDisplay.Width = 88
        '
        'CustomerUpdatedAtDisplay
        '
        Me.CustomerUpdatedAtDisplay.HeaderText = "تاريخ التعديل"
        Me.CustomerUpdatedAtDisplay.MinimumWidth = 6
        Me.CustomerUpdatedAtDisplay.Name = "CustomerUpdatedAtDisplay"
        Me.CustomerUpdatedAtDisplay.ReadOnly = True
        Me.CustomerUpdatedAtDisplay.Width = 86
        '
        'Column10
        '
        Me.Column10.HeaderText = "الإيميل"
        Me.Column10.MinimumWidth = 6
        Me.Column10.Name = "Column10"
        Me.Column10.ReadOnly = True
        Me.Column10.Visible = False
        Me.Column10.Width = 66
        '
        'Column11
        '
        Me.Column11.HeaderText = "ملاحظات"
        Me.Column11.MinimumWidth = 6
        Me.Column11.Name = "Column11"
        Me.Column11.ReadOnly = True
        Me.Column11.Width = 78
        '
        'cmsCustomerActions
        '
        Me.cmsCustomerActions.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.cmsCustomerActions.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuSendCustomerWhatsApp})
        Me.cmsCustomerActions.Name = "cmsCustomerActions"
        Me.cmsCustomerActions.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.cmsCustomerActions.Size = New System.Drawing.Size(167, 28)
        '
        'mnuSendCustomerWhatsApp
        '
        Me.mnuSendCustomerWhatsApp.Name = "mnuSendCustomerWhatsApp"
        Me.mnuSendCustomerWhatsApp.Size = New System.Drawing.Size(166, 24)
        Me.mnuSendCustomerWhatsApp.Text = "إرسال واتساب"
        '
        'Panel2
        '
        Me.Panel2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel2.BackColor = System.Drawing.Color.DarkSlateGray
        Me.Panel2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Panel2.Controls.Add(Me.LblCount)
        Me.Panel2.Controls.Add(Me.btnEditCustomer)
        Me.Panel2.Controls.Add(Me.btnAddCustomer)
        Me.Panel2.Controls.Add(Me.lblSet)
        Me.Panel2.Controls.Add(Me.Label1)
        Me.Panel2.Location = New System.Drawing.Point(-1, 7)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(1191, 62)
        Me.Panel2.TabIndex = 0
        '
        'LblCount
        '
        Me.LblCount.BackColor = System.Drawing.Color.Transparent
        Me.LblCount.Dock = System.Windows.Forms.DockStyle.Right
        Me.LblCount.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblCount.ForeColor = System.Drawing.Color.White
        Me.LblCount.Location = New System.Drawing.Point(1077, 0)
        Me.LblCount.Name = "LblCount"
        Me.LblCount.Size = New System.Drawing.Size(114, 62)
        Me.LblCount.TabIndex = 46
        Me.LblCount.Text = "0"
        Me.LblCount.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnEditCustomer
        '
        Me.btnEditCustomer.BackColor = System.Drawing.Color.DeepSkyBlue
        Me.btnEditCustomer.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnEditCustomer.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold)
        Me.btnEditCustomer.ForeColor = System.Drawing.Color.White
        Me.btnEditCustomer.Location = New System.Drawing.Point(150, 8)
        Me.btnEditCustomer.Name = "btnEditCustomer"
        Me.btnEditCustomer.Size = New System.Drawing.Size(119, 40)
        Me.btnEditCustomer.TabIndex = 47
        Me.btnEditCustomer.Text = "تعديل"
        Me.btnEditCustomer.UseVisualStyleBackColor = False
        '
        'btnAddCustomer
        '
        Me.btnAddCustomer.BackColor = System.Drawing.Color.Gold
        Me.btnAddCustomer.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnAddCustomer.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold)
        Me.btnAddCustomer.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.btnAddCustomer.Location = New System.Drawing.Point(25, 8)
        Me.btnAddCustomer.Name = "btnAddCustomer"
        Me.btnAddCustomer.Size = New System.Drawing.Size(119, 40)
        Me.btnAddCustomer.TabIndex = 45
        Me.btnAddCustomer.Text = "إضافة عميل"
        Me.btnAddCustomer.UseVisualStyleBackColor = False
        '
        'lblSet
        '
        Me.lblSet.AutoSize = True
        Me.lblSet.Location = New System.Drawing.Point(782, 27)
        Me.lblSet.Name = "lblSet"
        Me.lblSet.Size = New System.Drawing.Size(29, 17)
        Me.lblSet.TabIndex = 44
        Me.lblSet.Text = "Set"
        Me.lblSet.Visible = False
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 18.0!, System.Drawing.FontStyle.Bold)
        Me.Label1.ForeColor = System.Drawing.Color.White
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(1191, 62)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "قائمة العملاء"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Panel6
        '
        Me.Panel6.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel6.Controls.Add(Me.txtContactNo)
        Me.Panel6.Controls.Add(Me.Label4)
        Me.Panel6.Location = New System.Drawing.Point(693, 75)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(220, 70)
        Me.Panel6.TabIndex = 50
        Me.Panel6.Visible = False
        '
        'txtContactNo
        '
        Me.txtContactNo.BackColor = System.Drawing.Color.White
        Me.txtContactNo.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Bold)
        Me.txtContactNo.Location = New System.Drawing.Point(12, 33)
        Me.txtContactNo.Name = "txtContactNo"
        Me.txtContactNo.Size = New System.Drawing.Size(195, 30)
        Me.txtContactNo.TabIndex = 13
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.DarkSlateGray
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold)
        Me.Label4.ForeColor = System.Drawing.Color.White
        Me.Label4.Location = New System.Drawing.Point(12, 6)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(195, 27)
        Me.Label4.TabIndex = 12
        Me.Label4.Text = "بحث بواسطة رقم الهاتف :"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'frmCustomerRecord1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 17.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.DarkSlateGray
        Me.ClientSize = New System.Drawing.Size(1191, 609)
        Me.Controls.Add(Me.Panel1)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.Name = "frmCustomerRecord1"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "قائمة العملاء"
        Me.Panel1.ResumeLayout(False)
        Me.Panel7.ResumeLayout(False)
        Me.Panel7.PerformLayout()
        Me.Panel5.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        CType(Me.dgw, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsCustomerActions.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.Panel6.ResumeLayout(False)
        Me.Panel6.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnAddCustomer As System.Windows.Forms.Button
    Friend WithEvents btnEditCustomer As System.Windows.Forms.Button
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents dgw As System.Windows.Forms.DataGridView
    Friend WithEvents cmsCustomerActions As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuSendCustomerWhatsApp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lblSet As System.Windows.Forms.Label
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents txtCustomerName As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents txtContactNo As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Panel7 As System.Windows.Forms.Panel
    Friend WithEvents chkCustomerTypeInsurance As System.Windows.Forms.CheckBox
    Friend WithEvents chkCustomerTypeCompany As System.Windows.Forms.CheckBox
    Friend WithEvents chkCustomerTypePharmacy As System.Windows.Forms.CheckBox
    Friend WithEvents chkCustomerTypeIndividual As System.Windows.Forms.CheckBox
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents btbSearch As System.Windows.Forms.Button
    Friend WithEvents LblCount As System.Windows.Forms.Label
    Friend WithEvents Panel8 As System.Windows.Forms.Panel
    Friend WithEvents cmbCustomerClassificationFilter As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Column1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column13 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column12 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column8 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column6 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column7 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column9 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents WhatsAppSendCountDisplay As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents WhatsAppLastSentAtDisplay As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents CustomerCreatedAtDisplay As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents CustomerUpdatedAtDisplay As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column10 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column11 As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
