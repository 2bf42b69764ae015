<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmPeriodicInventoryReport
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.lblNetCostDifference = New System.Windows.Forms.Label()
        Me.lblDecreaseCost = New System.Windows.Forms.Label()
        Me.lblIncreaseCost = New System.Windows.Forms.Label()
        Me.lblTotalCostAfter = New System.Windows.Forms.Label()
        Me.lblTotalCostBefore = New System.Windows.Forms.Label()
        Me.dgw = New System.Windows.Forms.DataGridView()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.cmbCategoryFilter = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.lblNotAuditedCount = New System.Windows.Forms.Label()
        Me.lblAuditedCount = New System.Windows.Forms.Label()
        Me.lblProductsCount = New System.Windows.Forms.Label()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.btnExportExcel = New System.Windows.Forms.Button()
        Me.btnReset = New System.Windows.Forms.Button()
        Me.btnGetData = New System.Windows.Forms.Button()
        Me.grpAuditStatus = New System.Windows.Forms.GroupBox()
        Me.rbNotAudited = New System.Windows.Forms.RadioButton()
        Me.rbAudited = New System.Windows.Forms.RadioButton()
        Me.rbAll = New System.Windows.Forms.RadioButton()
        Me.txtSearch = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.cmbWarehouse = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.dtpDateTo = New System.Windows.Forms.DateTimePicker()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.dtpDateFrom = New System.Windows.Forms.DateTimePicker()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Panel1.SuspendLayout()
        Me.Panel5.SuspendLayout()
        CType(Me.dgw, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel4.SuspendLayout()
        Me.grpAuditStatus.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.Panel5)
        Me.Panel1.Controls.Add(Me.dgw)
        Me.Panel1.Controls.Add(Me.Panel4)
        Me.Panel1.Controls.Add(Me.Panel2)
        Me.Panel1.Location = New System.Drawing.Point(4, 4)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(1335, 735)
        Me.Panel1.TabIndex = 0
        '
        'Panel5
        '
        Me.Panel5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel5.Controls.Add(Me.lblNetCostDifference)
        Me.Panel5.Controls.Add(Me.lblDecreaseCost)
        Me.Panel5.Controls.Add(Me.lblIncreaseCost)
        Me.Panel5.Controls.Add(Me.lblTotalCostAfter)
        Me.Panel5.Controls.Add(Me.lblTotalCostBefore)
        Me.Panel5.Location = New System.Drawing.Point(9, 643)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(1279, 79)
        Me.Panel5.TabIndex = 3
        '
        'lblNetCostDifference
        '
        Me.lblNetCostDifference.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblNetCostDifference.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold)
        Me.lblNetCostDifference.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.lblNetCostDifference.Location = New System.Drawing.Point(436, 45)
        Me.lblNetCostDifference.Name = "lblNetCostDifference"
        Me.lblNetCostDifference.Size = New System.Drawing.Size(245, 24)
        Me.lblNetCostDifference.TabIndex = 4
        Me.lblNetCostDifference.Text = "صافي الفرق = 0.000"
        Me.lblNetCostDifference.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblDecreaseCost
        '
        Me.lblDecreaseCost.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDecreaseCost.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold)
        Me.lblDecreaseCost.ForeColor = System.Drawing.Color.Firebrick
        Me.lblDecreaseCost.Location = New System.Drawing.Point(724, 45)
        Me.lblDecreaseCost.Name = "lblDecreaseCost"
        Me.lblDecreaseCost.Size = New System.Drawing.Size(245, 24)
        Me.lblDecreaseCost.TabIndex = 3
        Me.lblDecreaseCost.Text = "فرق النقصان = 0.000"
        Me.lblDecreaseCost.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblIncreaseCost
        '
        Me.lblIncreaseCost.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblIncreaseCost.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold)
        Me.lblIncreaseCost.ForeColor = System.Drawing.Color.Blue
        Me.lblIncreaseCost.Location = New System.Drawing.Point(1021, 45)
        Me.lblIncreaseCost.Name = "lblIncreaseCost"
        Me.lblIncreaseCost.Size = New System.Drawing.Size(245, 24)
        Me.lblIncreaseCost.TabIndex = 2
        Me.lblIncreaseCost.Text = "فرق الزيادة = 0.000"
        Me.lblIncreaseCost.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblTotalCostAfter
        '
        Me.lblTotalCostAfter.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTotalCostAfter.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold)
        Me.lblTotalCostAfter.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.lblTotalCostAfter.Location = New System.Drawing.Point(593, 12)
        Me.lblTotalCostAfter.Name = "lblTotalCostAfter"
        Me.lblTotalCostAfter.Size = New System.Drawing.Size(376, 24)
        Me.lblTotalCostAfter.TabIndex = 1
        Me.lblTotalCostAfter.Text = "إجمالي التكلفة بعد الجرد = 0.000"
        Me.lblTotalCostAfter.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblTotalCostBefore
        '
        Me.lblTotalCostBefore.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTotalCostBefore.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold)
        Me.lblTotalCostBefore.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.lblTotalCostBefore.Location = New System.Drawing.Point(887, 12)
        Me.lblTotalCostBefore.Name = "lblTotalCostBefore"
        Me.lblTotalCostBefore.Size = New System.Drawing.Size(383, 24)
        Me.lblTotalCostBefore.TabIndex = 0
        Me.lblTotalCostBefore.Text = "إجمالي التكلفة قبل الجرد = 0.000"
        Me.lblTotalCostBefore.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'dgw
        '
        Me.dgw.AllowUserToAddRows = False
        Me.dgw.AllowUserToDeleteRows = False
        Me.dgw.BackgroundColor = System.Drawing.Color.White
        Me.dgw.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgw.Location = New System.Drawing.Point(9, 237)
        Me.dgw.MultiSelect = False
        Me.dgw.Name = "dgw"
        Me.dgw.ReadOnly = True
        Me.dgw.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.dgw.RowHeadersWidth = 51
        Me.dgw.RowTemplate.Height = 26
        Me.dgw.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgw.Size = New System.Drawing.Size(1279, 400)
        Me.dgw.TabIndex = 2
        '
        'Panel4
        '
        Me.Panel4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel4.Controls.Add(Me.cmbCategoryFilter)
        Me.Panel4.Controls.Add(Me.Label6)
        Me.Panel4.Controls.Add(Me.lblNotAuditedCount)
        Me.Panel4.Controls.Add(Me.lblAuditedCount)
        Me.Panel4.Controls.Add(Me.lblProductsCount)
        Me.Panel4.Controls.Add(Me.btnClose)
        Me.Panel4.Controls.Add(Me.btnExportExcel)
        Me.Panel4.Controls.Add(Me.btnReset)
        Me.Panel4.Controls.Add(Me.btnGetData)
        Me.Panel4.Controls.Add(Me.grpAuditStatus)
        Me.Panel4.Controls.Add(Me.txtSearch)
        Me.Panel4.Controls.Add(Me.Label5)
        Me.Panel4.Controls.Add(Me.cmbWarehouse)
        Me.Panel4.Controls.Add(Me.Label4)
        Me.Panel4.Controls.Add(Me.dtpDateTo)
        Me.Panel4.Controls.Add(Me.Label3)
        Me.Panel4.Controls.Add(Me.dtpDateFrom)
        Me.Panel4.Controls.Add(Me.Label2)
        Me.Panel4.Location = New System.Drawing.Point(9, 75)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(1279, 156)
        Me.Panel4.TabIndex = 1
        '
        'cmbCategoryFilter
        '
        Me.cmbCategoryFilter.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbCategoryFilter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCategoryFilter.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Bold)
        Me.cmbCategoryFilter.FormattingEnabled = True
        Me.cmbCategoryFilter.Location = New System.Drawing.Point(683, 111)
        Me.cmbCategoryFilter.Name = "cmbCategoryFilter"
        Me.cmbCategoryFilter.Size = New System.Drawing.Size(161, 31)
        Me.cmbCategoryFilter.TabIndex = 17
        '
        'Label6
        '
        Me.Label6.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label6.BackColor = System.Drawing.Color.DarkSlateGray
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold)
        Me.Label6.ForeColor = System.Drawing.Color.White
        Me.Label6.Location = New System.Drawing.Point(683, 83)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(160, 24)
        Me.Label6.TabIndex = 16
        Me.Label6.Text = "الفئة"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblNotAuditedCount
        '
        Me.lblNotAuditedCount.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblNotAuditedCount.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold)
        Me.lblNotAuditedCount.ForeColor = System.Drawing.Color.Firebrick
        Me.lblNotAuditedCount.Location = New System.Drawing.Point(11, 105)
        Me.lblNotAuditedCount.Name = "lblNotAuditedCount"
        Me.lblNotAuditedCount.Size = New System.Drawing.Size(166, 24)
        Me.lblNotAuditedCount.TabIndex = 15
        Me.lblNotAuditedCount.Text = "لم يتم جردها: 0"
        Me.lblNotAuditedCount.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblAuditedCount
        '
        Me.lblAuditedCount.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblAuditedCount.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold)
        Me.lblAuditedCount.ForeColor = System.Drawing.Color.ForestGreen
        Me.lblAuditedCount.Location = New System.Drawing.Point(11, 69)
        Me.lblAuditedCount.Name = "lblAuditedCount"
        Me.lblAuditedCount.Size = New System.Drawing.Size(166, 24)
        Me.lblAuditedCount.TabIndex = 14
        Me.lblAuditedCount.Text = "تم جردها: 0"
        Me.lblAuditedCount.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblProductsCount
        '
        Me.lblProductsCount.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblProductsCount.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold)
        Me.lblProductsCount.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.lblProductsCount.Location = New System.Drawing.Point(11, 20)
        Me.lblProductsCount.Name = "lblProductsCount"
        Me.lblProductsCount.Size = New System.Drawing.Size(166, 24)
        Me.lblProductsCount.TabIndex = 13
        Me.lblProductsCount.Text = "عدد الأصناف: 0"
        Me.lblProductsCount.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.BackColor = System.Drawing.Color.SteelBlue
        Me.btnClose.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnClose.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold)
        Me.btnClose.ForeColor = System.Drawing.Color.White
        Me.btnClose.Location = New System.Drawing.Point(191, 101)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(98, 33)
        Me.btnClose.TabIndex = 12
        Me.btnClose.Text = "إغلاق"
        Me.btnClose.UseVisualStyleBackColor = False
        '
        'btnExportExcel
        '
        Me.btnExportExcel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnExportExcel.BackColor = System.Drawing.Color.ForestGreen
        Me.btnExportExcel.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnExportExcel.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold)
        Me.btnExportExcel.ForeColor = System.Drawing.Color.White
        Me.btnExportExcel.Location = New System.Drawing.Point(191, 18)
        Me.btnExportExcel.Name = "btnExportExcel"
        Me.btnExportExcel.Size = New System.Drawing.Size(98, 33)
        Me.btnExportExcel.TabIndex = 11
        Me.btnExportExcel.Text = "تصدير إكسل"
        Me.btnExportExcel.UseVisualStyleBackColor = False
        '
        'btnReset
        '
        Me.btnReset.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnReset.BackColor = System.Drawing.Color.Firebrick
        Me.btnReset.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnReset.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold)
        Me.btnReset.ForeColor = System.Drawing.Color.White
        Me.btnReset.Location = New System.Drawing.Point(307, 101)
        Me.btnReset.Name = "btnReset"
        Me.btnReset.Size = New System.Drawing.Size(98, 33)
        Me.btnReset.TabIndex = 10
        Me.btnReset.Text = "إعادة تعيين"
        Me.btnReset.UseVisualStyleBackColor = False
        '
        'btnGetData
        '
        Me.btnGetData.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnGetData.BackColor = System.Drawing.Color.Goldenrod
        Me.btnGetData.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnGetData.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold)
        Me.btnGetData.ForeColor = System.Drawing.Color.Black
        Me.btnGetData.Location = New System.Drawing.Point(307, 18)
        Me.btnGetData.Name = "btnGetData"
        Me.btnGetData.Size = New System.Drawing.Size(98, 33)
        Me.btnGetData.TabIndex = 9
        Me.btnGetData.Text = "عرض التقرير"
        Me.btnGetData.UseVisualStyleBackColor = False
        '
        'grpAuditStatus
        '
        Me.grpAuditStatus.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpAuditStatus.Controls.Add(Me.rbNotAudited)
        Me.grpAuditStatus.Controls.Add(Me.rbAudited)
        Me.grpAuditStatus.Controls.Add(Me.rbAll)
        Me.grpAuditStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Bold)
        Me.grpAuditStatus.Location = New System.Drawing.Point(426, 86)
        Me.grpAuditStatus.Name = "grpAuditStatus"
        Me.grpAuditStatus.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.grpAuditStatus.Size = New System.Drawing.Size(251, 60)
        Me.grpAuditStatus.TabIndex = 8
        Me.grpAuditStatus.TabStop = False
        Me.grpAuditStatus.Text = "حالة الجرد"
        '
        'rbNotAudited
        '
        Me.rbNotAudited.AutoSize = True
        Me.rbNotAudited.Location = New System.Drawing.Point(0, 25)
        Me.rbNotAudited.Name = "rbNotAudited"
        Me.rbNotAudited.Size = New System.Drawing.Size(103, 24)
        Me.rbNotAudited.TabIndex = 2
        Me.rbNotAudited.Text = "لم يتم جرده"
        Me.rbNotAudited.UseVisualStyleBackColor = True
        '
        'rbAudited
        '
        Me.rbAudited.AutoSize = True
        Me.rbAudited.Location = New System.Drawing.Point(101, 25)
        Me.rbAudited.Name = "rbAudited"
        Me.rbAudited.Size = New System.Drawing.Size(80, 24)
        Me.rbAudited.TabIndex = 1
        Me.rbAudited.Text = "تم جرده"
        Me.rbAudited.UseVisualStyleBackColor = True
        '
        'rbAll
        '
        Me.rbAll.AutoSize = True
        Me.rbAll.Checked = True
        Me.rbAll.Location = New System.Drawing.Point(183, 25)
        Me.rbAll.Name = "rbAll"
        Me.rbAll.Size = New System.Drawing.Size(58, 24)
        Me.rbAll.TabIndex = 0
        Me.rbAll.TabStop = True
        Me.rbAll.Text = "الكل"
        Me.rbAll.UseVisualStyleBackColor = True
        '
        'txtSearch
        '
        Me.txtSearch.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSearch.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Bold)
        Me.txtSearch.Location = New System.Drawing.Point(426, 55)
        Me.txtSearch.Name = "txtSearch"
        Me.txtSearch.Size = New System.Drawing.Size(251, 30)
        Me.txtSearch.TabIndex = 7
        '
        'Label5
        '
        Me.Label5.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label5.BackColor = System.Drawing.Color.DarkSlateGray
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold)
        Me.Label5.ForeColor = System.Drawing.Color.White
        Me.Label5.Location = New System.Drawing.Point(426, 21)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(250, 24)
        Me.Label5.TabIndex = 6
        Me.Label5.Text = "بحث: كود / اسم / باركود / مستخدم / مخزن"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmbWarehouse
        '
        Me.cmbWarehouse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbWarehouse.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbWarehouse.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Bold)
        Me.cmbWarehouse.FormattingEnabled = True
        Me.cmbWarehouse.Location = New System.Drawing.Point(683, 49)
        Me.cmbWarehouse.Name = "cmbWarehouse"
        Me.cmbWarehouse.Size = New System.Drawing.Size(161, 31)
        Me.cmbWarehouse.TabIndex = 5
        '
        'Label4
        '
        Me.Label4.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label4.BackColor = System.Drawing.Color.DarkSlateGray
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold)
        Me.Label4.ForeColor = System.Drawing.Color.White
        Me.Label4.Location = New System.Drawing.Point(683, 15)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(160, 24)
        Me.Label4.TabIndex = 4
        Me.Label4.Text = "المخزن"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'dtpDateTo
        '
        Me.dtpDateTo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dtpDateTo.CustomFormat = "dd/MM/yyyy hh:mm tt"
        Me.dtpDateTo.Font = New System.Drawing.Font("Times New Roman", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtpDateTo.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpDateTo.Location = New System.Drawing.Point(850, 52)
        Me.dtpDateTo.Name = "dtpDateTo"
        Me.dtpDateTo.Size = New System.Drawing.Size(203, 27)
        Me.dtpDateTo.TabIndex = 3
        '
        'Label3
        '
        Me.Label3.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label3.BackColor = System.Drawing.Color.DarkSlateGray
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold)
        Me.Label3.ForeColor = System.Drawing.Color.White
        Me.Label3.Location = New System.Drawing.Point(850, 15)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(203, 24)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "إلى تاريخ"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'dtpDateFrom
        '
        Me.dtpDateFrom.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dtpDateFrom.CustomFormat = "dd/MM/yyyy hh:mm tt"
        Me.dtpDateFrom.Font = New System.Drawing.Font("Times New Roman", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtpDateFrom.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpDateFrom.Location = New System.Drawing.Point(1063, 52)
        Me.dtpDateFrom.Name = "dtpDateFrom"
        Me.dtpDateFrom.Size = New System.Drawing.Size(203, 27)
        Me.dtpDateFrom.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label2.BackColor = System.Drawing.Color.DarkSlateGray
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold)
        Me.Label2.ForeColor = System.Drawing.Color.White
        Me.Label2.Location = New System.Drawing.Point(1063, 15)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(203, 24)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "من تاريخ"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.Color.DarkSlateGray
        Me.Panel2.Controls.Add(Me.Label1)
        Me.Panel2.Location = New System.Drawing.Point(9, 8)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(1279, 57)
        Me.Panel2.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 18.0!, System.Drawing.FontStyle.Bold)
        Me.Label1.ForeColor = System.Drawing.Color.White
        Me.Label1.Location = New System.Drawing.Point(484, 10)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(317, 36)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "تقرير الجرد الدوري للمخازن"
        '
        'frmPeriodicInventoryReport
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.DarkSlateGray
        Me.ClientSize = New System.Drawing.Size(1302, 744)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "frmPeriodicInventoryReport"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "تقرير الجرد الدوري للمخازن"
        Me.Panel1.ResumeLayout(False)
        Me.Panel5.ResumeLayout(False)
        CType(Me.dgw, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        Me.grpAuditStatus.ResumeLayout(False)
        Me.grpAuditStatus.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents lblNetCostDifference As System.Windows.Forms.Label
    Friend WithEvents lblDecreaseCost As System.Windows.Forms.Label
    Friend WithEvents lblIncreaseCost As System.Windows.Forms.Label
    Friend WithEvents lblTotalCostAfter As System.Windows.Forms.Label
    Friend WithEvents lblTotalCostBefore As System.Windows.Forms.Label
    Friend WithEvents dgw As System.Windows.Forms.DataGridView
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents cmbCategoryFilter As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents lblNotAuditedCount As System.Windows.Forms.Label
    Friend WithEvents lblAuditedCount As System.Windows.Forms.Label
    Friend WithEvents lblProductsCount As System.Windows.Forms.Label
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents btnExportExcel As System.Windows.Forms.Button
    Friend WithEvents btnReset As System.Windows.Forms.Button
    Friend WithEvents btnGetData As System.Windows.Forms.Button
    Friend WithEvents grpAuditStatus As System.Windows.Forms.GroupBox
    Friend WithEvents rbNotAudited As System.Windows.Forms.RadioButton
    Friend WithEvents rbAudited As System.Windows.Forms.RadioButton
    Friend WithEvents rbAll As System.Windows.Forms.RadioButton
    Friend WithEvents txtSearch As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents cmbWarehouse As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents dtpDateTo As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents dtpDateFrom As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
End Class
