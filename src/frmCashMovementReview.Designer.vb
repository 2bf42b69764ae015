<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmCashMovementReview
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
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.pnlHeader = New System.Windows.Forms.Panel()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.lblHint = New System.Windows.Forms.Label()
        Me.pnlFilters = New System.Windows.Forms.Panel()
        Me.lblFrom = New System.Windows.Forms.Label()
        Me.dtpFrom = New System.Windows.Forms.DateTimePicker()
        Me.lblTo = New System.Windows.Forms.Label()
        Me.dtpTo = New System.Windows.Forms.DateTimePicker()
        Me.lblState = New System.Windows.Forms.Label()
        Me.cmbState = New System.Windows.Forms.ComboBox()
        Me.lblSource = New System.Windows.Forms.Label()
        Me.cmbSource = New System.Windows.Forms.ComboBox()
        Me.lblSearch = New System.Windows.Forms.Label()
        Me.txtSearch = New System.Windows.Forms.TextBox()
        Me.btnRefresh = New System.Windows.Forms.Button()
        Me.lblSummary = New System.Windows.Forms.Label()
        Me.dgvMovements = New System.Windows.Forms.DataGridView()
        Me.tabDetails = New System.Windows.Forms.TabControl()
        Me.tabInfo = New System.Windows.Forms.TabPage()
        Me.txtDetails = New System.Windows.Forms.TextBox()
        Me.tabHistory = New System.Windows.Forms.TabPage()
        Me.dgvHistory = New System.Windows.Forms.DataGridView()
        Me.pnlActions = New System.Windows.Forms.Panel()
        Me.lblNote = New System.Windows.Forms.Label()
        Me.txtReviewNote = New System.Windows.Forms.TextBox()
        Me.btnApprove = New System.Windows.Forms.Button()
        Me.btnNote = New System.Windows.Forms.Button()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.pnlHeader.SuspendLayout()
        Me.pnlFilters.SuspendLayout()
        CType(Me.dgvMovements, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabDetails.SuspendLayout()
        Me.tabInfo.SuspendLayout()
        Me.tabHistory.SuspendLayout()
        CType(Me.dgvHistory, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlActions.SuspendLayout()
        Me.SuspendLayout()
        Me.pnlHeader.BackColor = System.Drawing.Color.FromArgb(47, 79, 79)
        Me.pnlHeader.Controls.Add(Me.lblTitle)
        Me.pnlHeader.Controls.Add(Me.lblHint)
        Me.pnlHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlHeader.Location = New System.Drawing.Point(0, 0)
        Me.pnlHeader.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.pnlHeader.Name = "pnlHeader"
        Me.pnlHeader.Size = New System.Drawing.Size(1247, 34)
        Me.pnlHeader.TabIndex = 0
        Me.lblTitle.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTitle.Font = New System.Drawing.Font("Tahoma", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.ForeColor = System.Drawing.Color.White
        Me.lblTitle.Location = New System.Drawing.Point(1022, 4)
        Me.lblTitle.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(221, 23)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "مراجعة الحركات النقدية"
        Me.lblHint.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblHint.Font = New System.Drawing.Font("Tahoma", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHint.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.lblHint.Location = New System.Drawing.Point(222, 8)
        Me.lblHint.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblHint.Name = "lblHint"
        Me.lblHint.Size = New System.Drawing.Size(796, 24)
        Me.lblHint.TabIndex = 1
        Me.lblHint.Text = "مراجعة لاحقة للحركات المنفذة — الاعتماد لا يغيّر الأرصدة ولا يوقف الصرف أو التوريد"
        Me.pnlFilters.Controls.Add(Me.lblFrom)
        Me.pnlFilters.Controls.Add(Me.dtpFrom)
        Me.pnlFilters.Controls.Add(Me.lblTo)
        Me.pnlFilters.Controls.Add(Me.dtpTo)
        Me.pnlFilters.Controls.Add(Me.lblState)
        Me.pnlFilters.Controls.Add(Me.cmbState)
        Me.pnlFilters.Controls.Add(Me.lblSource)
        Me.pnlFilters.Controls.Add(Me.cmbSource)
        Me.pnlFilters.Controls.Add(Me.lblSearch)
        Me.pnlFilters.Controls.Add(Me.txtSearch)
        Me.pnlFilters.Controls.Add(Me.btnRefresh)
        Me.pnlFilters.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlFilters.Location = New System.Drawing.Point(0, 34)
        Me.pnlFilters.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.pnlFilters.Name = "pnlFilters"
        Me.pnlFilters.Size = New System.Drawing.Size(1247, 73)
        Me.pnlFilters.TabIndex = 1
        Me.lblFrom.Location = New System.Drawing.Point(1152, 11)
        Me.lblFrom.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblFrom.Name = "lblFrom"
        Me.lblFrom.Size = New System.Drawing.Size(80, 19)
        Me.lblFrom.TabIndex = 0
        Me.lblFrom.Text = "من تاريخ"
        Me.dtpFrom.CustomFormat = "yyyy/MM/dd"
        Me.dtpFrom.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpFrom.Location = New System.Drawing.Point(1006, 9)
        Me.dtpFrom.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.dtpFrom.Name = "dtpFrom"
        Me.dtpFrom.Size = New System.Drawing.Size(142, 23)
        Me.dtpFrom.TabIndex = 1
        Me.lblTo.Location = New System.Drawing.Point(927, 12)
        Me.lblTo.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblTo.Name = "lblTo"
        Me.lblTo.Size = New System.Drawing.Size(62, 19)
        Me.lblTo.TabIndex = 2
        Me.lblTo.Text = "إلى تاريخ"
        Me.dtpTo.CustomFormat = "yyyy/MM/dd"
        Me.dtpTo.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpTo.Location = New System.Drawing.Point(783, 9)
        Me.dtpTo.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.dtpTo.Name = "dtpTo"
        Me.dtpTo.Size = New System.Drawing.Size(147, 23)
        Me.dtpTo.TabIndex = 3
        Me.lblState.Location = New System.Drawing.Point(667, 11)
        Me.lblState.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblState.Name = "lblState"
        Me.lblState.Size = New System.Drawing.Size(106, 19)
        Me.lblState.TabIndex = 4
        Me.lblState.Text = "حالة المراجعة"
        Me.cmbState.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbState.Items.AddRange(New Object() {"الكل", "غير المراجعة", "تمت المراجعة", "تحتاج توضيح", "تغيرت بعد المراجعة"})
        Me.cmbState.Location = New System.Drawing.Point(467, 9)
        Me.cmbState.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.cmbState.Name = "cmbState"
        Me.cmbState.Size = New System.Drawing.Size(196, 24)
        Me.cmbState.TabIndex = 5
        Me.lblSource.Location = New System.Drawing.Point(352, 11)
        Me.lblSource.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblSource.Name = "lblSource"
        Me.lblSource.Size = New System.Drawing.Size(106, 19)
        Me.lblSource.TabIndex = 6
        Me.lblSource.Text = "مصدر الحركة"
        Me.cmbSource.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSource.Items.AddRange(New Object() {"كل الحركات", "تسليم الدرج", "صرف / توريد / تحويل"})
        Me.cmbSource.Location = New System.Drawing.Point(135, 9)
        Me.cmbSource.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.cmbSource.Name = "cmbSource"
        Me.cmbSource.Size = New System.Drawing.Size(214, 24)
        Me.cmbSource.TabIndex = 7
        Me.lblSearch.Location = New System.Drawing.Point(1103, 44)
        Me.lblSearch.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblSearch.Name = "lblSearch"
        Me.lblSearch.Size = New System.Drawing.Size(129, 19)
        Me.lblSearch.TabIndex = 8
        Me.lblSearch.Text = "بحث في الحركات"
        Me.txtSearch.Location = New System.Drawing.Point(312, 42)
        Me.txtSearch.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.txtSearch.Name = "txtSearch"
        Me.txtSearch.Size = New System.Drawing.Size(782, 23)
        Me.txtSearch.TabIndex = 9
        Me.btnRefresh.BackColor = System.Drawing.Color.FromArgb(47, 79, 79)
        Me.btnRefresh.ForeColor = System.Drawing.Color.White
        Me.btnRefresh.Location = New System.Drawing.Point(135, 40)
        Me.btnRefresh.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.btnRefresh.Name = "btnRefresh"
        Me.btnRefresh.Size = New System.Drawing.Size(160, 26)
        Me.btnRefresh.TabIndex = 10
        Me.btnRefresh.Text = "عرض / تحديث"
        Me.btnRefresh.UseVisualStyleBackColor = False
        Me.lblSummary.BackColor = System.Drawing.Color.FromArgb(232, 241, 242)
        Me.lblSummary.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblSummary.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblSummary.Location = New System.Drawing.Point(0, 107)
        Me.lblSummary.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblSummary.Name = "lblSummary"
        Me.lblSummary.Size = New System.Drawing.Size(1247, 29)
        Me.lblSummary.TabIndex = 2
        Me.lblSummary.Text = "لا توجد حركات معروضة"
        Me.lblSummary.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.dgvMovements.AllowUserToAddRows = False
        Me.dgvMovements.AllowUserToDeleteRows = False
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.FromArgb(245, 248, 250)
        Me.dgvMovements.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.dgvMovements.BackgroundColor = System.Drawing.Color.White
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.Color.FromArgb(47, 79, 79)
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Tahoma", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.Color.White
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvMovements.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle2
        Me.dgvMovements.ColumnHeadersHeight = 38
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Tahoma", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.Color.FromArgb(210, 231, 241)
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvMovements.DefaultCellStyle = DataGridViewCellStyle3
        Me.dgvMovements.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvMovements.EnableHeadersVisualStyles = False
        Me.dgvMovements.Location = New System.Drawing.Point(0, 136)
        Me.dgvMovements.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.dgvMovements.MultiSelect = False
        Me.dgvMovements.Name = "dgvMovements"
        Me.dgvMovements.ReadOnly = True
        Me.dgvMovements.RowHeadersVisible = False
        Me.dgvMovements.RowHeadersWidth = 51
        Me.dgvMovements.RowTemplate.Height = 30
        Me.dgvMovements.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvMovements.Size = New System.Drawing.Size(1247, 190)
        Me.dgvMovements.TabIndex = 3
        Me.tabDetails.Controls.Add(Me.tabInfo)
        Me.tabDetails.Controls.Add(Me.tabHistory)
        Me.tabDetails.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.tabDetails.Location = New System.Drawing.Point(0, 326)
        Me.tabDetails.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.tabDetails.Name = "tabDetails"
        Me.tabDetails.SelectedIndex = 0
        Me.tabDetails.Size = New System.Drawing.Size(1247, 147)
        Me.tabDetails.TabIndex = 4
        Me.tabInfo.Controls.Add(Me.txtDetails)
        Me.tabInfo.Location = New System.Drawing.Point(4, 25)
        Me.tabInfo.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.tabInfo.Name = "tabInfo"
        Me.tabInfo.Size = New System.Drawing.Size(1239, 118)
        Me.tabInfo.TabIndex = 0
        Me.tabInfo.Text = "تفاصيل الحركة"
        Me.txtDetails.BackColor = System.Drawing.Color.White
        Me.txtDetails.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtDetails.Location = New System.Drawing.Point(0, 0)
        Me.txtDetails.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.txtDetails.Multiline = True
        Me.txtDetails.Name = "txtDetails"
        Me.txtDetails.ReadOnly = True
        Me.txtDetails.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtDetails.Size = New System.Drawing.Size(1239, 118)
        Me.txtDetails.TabIndex = 0
        Me.tabHistory.Controls.Add(Me.dgvHistory)
        Me.tabHistory.Location = New System.Drawing.Point(4, 25)
        Me.tabHistory.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.tabHistory.Name = "tabHistory"
        Me.tabHistory.Size = New System.Drawing.Size(1239, 118)
        Me.tabHistory.TabIndex = 1
        Me.tabHistory.Text = "سجل المراجعات"
        Me.dgvHistory.AllowUserToAddRows = False
        Me.dgvHistory.AllowUserToDeleteRows = False
        DataGridViewCellStyle4.BackColor = System.Drawing.Color.FromArgb(245, 248, 250)
        Me.dgvHistory.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle4
        Me.dgvHistory.BackgroundColor = System.Drawing.Color.White
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle5.BackColor = System.Drawing.Color.FromArgb(47, 79, 79)
        DataGridViewCellStyle5.Font = New System.Drawing.Font("Tahoma", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle5.ForeColor = System.Drawing.Color.White
        DataGridViewCellStyle5.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvHistory.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle5
        Me.dgvHistory.ColumnHeadersHeight = 38
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle6.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle6.Font = New System.Drawing.Font("Tahoma", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle6.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle6.SelectionBackColor = System.Drawing.Color.FromArgb(210, 231, 241)
        DataGridViewCellStyle6.SelectionForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvHistory.DefaultCellStyle = DataGridViewCellStyle6
        Me.dgvHistory.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvHistory.EnableHeadersVisualStyles = False
        Me.dgvHistory.Location = New System.Drawing.Point(0, 0)
        Me.dgvHistory.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.dgvHistory.MultiSelect = False
        Me.dgvHistory.Name = "dgvHistory"
        Me.dgvHistory.ReadOnly = True
        Me.dgvHistory.RowHeadersVisible = False
        Me.dgvHistory.RowHeadersWidth = 51
        Me.dgvHistory.RowTemplate.Height = 30
        Me.dgvHistory.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvHistory.Size = New System.Drawing.Size(1239, 118)
        Me.dgvHistory.TabIndex = 0
        Me.pnlActions.Controls.Add(Me.lblNote)
        Me.pnlActions.Controls.Add(Me.txtReviewNote)
        Me.pnlActions.Controls.Add(Me.btnApprove)
        Me.pnlActions.Controls.Add(Me.btnNote)
        Me.pnlActions.Controls.Add(Me.btnClose)
        Me.pnlActions.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlActions.Location = New System.Drawing.Point(0, 473)
        Me.pnlActions.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.pnlActions.Name = "pnlActions"
        Me.pnlActions.Size = New System.Drawing.Size(1247, 85)
        Me.pnlActions.TabIndex = 5
        Me.lblNote.Location = New System.Drawing.Point(1077, 7)
        Me.lblNote.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblNote.Name = "lblNote"
        Me.lblNote.Size = New System.Drawing.Size(151, 18)
        Me.lblNote.TabIndex = 0
        Me.lblNote.Text = "ملاحظة المحاسب"
        Me.txtReviewNote.Location = New System.Drawing.Point(394, 27)
        Me.txtReviewNote.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.txtReviewNote.MaxLength = 1000
        Me.txtReviewNote.Multiline = True
        Me.txtReviewNote.Name = "txtReviewNote"
        Me.txtReviewNote.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtReviewNote.Size = New System.Drawing.Size(839, 45)
        Me.txtReviewNote.TabIndex = 1
        Me.btnApprove.BackColor = System.Drawing.Color.FromArgb(46, 125, 50)
        Me.btnApprove.Enabled = False
        Me.btnApprove.ForeColor = System.Drawing.Color.White
        Me.btnApprove.Location = New System.Drawing.Point(174, 23)
        Me.btnApprove.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.btnApprove.Name = "btnApprove"
        Me.btnApprove.Size = New System.Drawing.Size(106, 48)
        Me.btnApprove.TabIndex = 2
        Me.btnApprove.Text = "اعتماد المراجعة"
        Me.btnApprove.UseVisualStyleBackColor = False
        Me.btnNote.BackColor = System.Drawing.Color.FromArgb(255, 236, 179)
        Me.btnNote.Enabled = False
        Me.btnNote.Location = New System.Drawing.Point(286, 23)
        Me.btnNote.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.btnNote.Name = "btnNote"
        Me.btnNote.Size = New System.Drawing.Size(110, 48)
        Me.btnNote.TabIndex = 3
        Me.btnNote.Text = "تحتاج توضيح"
        Me.btnNote.UseVisualStyleBackColor = False
        Me.btnClose.Location = New System.Drawing.Point(10, 23)
        Me.btnClose.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(158, 48)
        Me.btnClose.TabIndex = 4
        Me.btnClose.Text = "إغلاق"
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1247, 558)
        Me.Controls.Add(Me.dgvMovements)
        Me.Controls.Add(Me.lblSummary)
        Me.Controls.Add(Me.pnlFilters)
        Me.Controls.Add(Me.pnlHeader)
        Me.Controls.Add(Me.tabDetails)
        Me.Controls.Add(Me.pnlActions)
        Me.Font = New System.Drawing.Font("Tahoma", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.MinimumSize = New System.Drawing.Size(1140, 605)
        Me.Name = "frmCashMovementReview"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "مراجعة الحركات النقدية"
        Me.pnlHeader.ResumeLayout(False)
        Me.pnlFilters.ResumeLayout(False)
        Me.pnlFilters.PerformLayout()
        CType(Me.dgvMovements, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabDetails.ResumeLayout(False)
        Me.tabInfo.ResumeLayout(False)
        Me.tabInfo.PerformLayout()
        Me.tabHistory.ResumeLayout(False)
        CType(Me.dgvHistory, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlActions.ResumeLayout(False)
        Me.pnlActions.PerformLayout()
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents pnlHeader As Panel
    Friend WithEvents lblTitle As Label
    Friend WithEvents lblHint As Label
    Friend WithEvents pnlFilters As Panel
    Friend WithEvents lblFrom As Label
    Friend WithEvents dtpFrom As DateTimePicker
    Friend WithEvents lblTo As Label
    Friend WithEvents dtpTo As DateTimePicker
    Friend WithEvents lblState As Label
    Friend WithEvents cmbState As ComboBox
    Friend WithEvents lblSource As Label
    Friend WithEvents cmbSource As ComboBox
    Friend WithEvents lblSearch As Label
    Friend WithEvents txtSearch As TextBox
    Friend WithEvents btnRefresh As Button
    Friend WithEvents lblSummary As Label
    Friend WithEvents dgvMovements As DataGridView
    Friend WithEvents tabDetails As TabControl
    Friend WithEvents tabInfo As TabPage
    Friend WithEvents txtDetails As TextBox
    Friend WithEvents tabHistory As TabPage
    Friend WithEvents dgvHistory As DataGridView
    Friend WithEvents pnlActions As Panel
    Friend WithEvents lblNote As Label
    Friend WithEvents txtReviewNote As TextBox
    Friend WithEvents btnApprove As Button
    Friend WithEvents btnNote As Button
    Friend WithEvents btnClose As Button
    Friend WithEvents colID As DataGridViewTextBoxColumn
    Friend WithEvents colDate As DataGridViewTextBoxColumn
    Friend WithEvents colOperation As DataGridViewTextBoxColumn
    Friend WithEvents colFrom As DataGridViewTextBoxColumn
    Friend WithEvents colTo As DataGridViewTextBoxColumn
    Friend WithEvents colAmount As DataGridViewTextBoxColumn
    Friend WithEvents colDifference As DataGridViewTextBoxColumn
    Friend WithEvents colEmployee As DataGridViewTextBoxColumn
    Friend WithEvents colStatus As DataGridViewTextBoxColumn
    Friend WithEvents colReviewer As DataGridViewTextBoxColumn
    Friend WithEvents colReviewedAt As DataGridViewTextBoxColumn
    Friend WithEvents colHistoryDate As DataGridViewTextBoxColumn
    Friend WithEvents colHistoryUser As DataGridViewTextBoxColumn
    Friend WithEvents colHistoryState As DataGridViewTextBoxColumn
    Friend WithEvents colHistoryNote As DataGridViewTextBoxColumn
End Class
