<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSecurityRoles
    Inherits System.Windows.Forms.Form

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
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.pnlHeader = New System.Windows.Forms.Panel()
        Me.lblSubtitle = New System.Windows.Forms.Label()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.mainLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.grpRoleScreens = New System.Windows.Forms.GroupBox()
        Me.tblRoleScreens = New System.Windows.Forms.TableLayoutPanel()
        Me.tblRoleFilter = New System.Windows.Forms.TableLayoutPanel()
        Me.lblRoleScreenSummary = New System.Windows.Forms.Label()
        Me.txtRoleScreenFilter = New System.Windows.Forms.TextBox()
        Me.flpRoleBulkButtons = New System.Windows.Forms.FlowLayoutPanel()
        Me.btnRoleSelectAll = New System.Windows.Forms.Button()
        Me.btnRoleClearAll = New System.Windows.Forms.Button()
        Me.btnRoleSelectVisible = New System.Windows.Forms.Button()
        Me.btnRoleClearVisible = New System.Windows.Forms.Button()
        Me.dgvRoleScreens = New System.Windows.Forms.DataGridView()
        Me.grpRoleInfo = New System.Windows.Forms.GroupBox()
        Me.tblRoleInfo = New System.Windows.Forms.TableLayoutPanel()
        Me.lblRoleName = New System.Windows.Forms.Label()
        Me.txtRoleName = New System.Windows.Forms.TextBox()
        Me.lblRoleNotes = New System.Windows.Forms.Label()
        Me.txtRoleNotes = New System.Windows.Forms.TextBox()
        Me.chkRoleIsActive = New System.Windows.Forms.CheckBox()
        Me.flpRoleButtons = New System.Windows.Forms.FlowLayoutPanel()
        Me.btnRoleNew = New System.Windows.Forms.Button()
        Me.btnRoleSave = New System.Windows.Forms.Button()
        Me.btnRoleDelete = New System.Windows.Forms.Button()
        Me.lblExistingRoles = New System.Windows.Forms.Label()
        Me.dgvRolesList = New System.Windows.Forms.DataGridView()
        Me.pnlBottom = New System.Windows.Forms.Panel()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.pnlHeader.SuspendLayout()
        Me.mainLayout.SuspendLayout()
        Me.grpRoleScreens.SuspendLayout()
        Me.tblRoleScreens.SuspendLayout()
        Me.tblRoleFilter.SuspendLayout()
        Me.flpRoleBulkButtons.SuspendLayout()
        CType(Me.dgvRoleScreens, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpRoleInfo.SuspendLayout()
        Me.tblRoleInfo.SuspendLayout()
        Me.flpRoleButtons.SuspendLayout()
        CType(Me.dgvRolesList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlBottom.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlHeader
        '
        Me.pnlHeader.BackColor = System.Drawing.Color.DarkSlateGray
        Me.pnlHeader.Controls.Add(Me.lblSubtitle)
        Me.pnlHeader.Controls.Add(Me.lblTitle)
        Me.pnlHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlHeader.Location = New System.Drawing.Point(0, 0)
        Me.pnlHeader.Name = "pnlHeader"
        Me.pnlHeader.Size = New System.Drawing.Size(1298, 94)
        Me.pnlHeader.TabIndex = 0
        '
        'lblSubtitle
        '
        Me.lblSubtitle.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblSubtitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSubtitle.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.lblSubtitle.Location = New System.Drawing.Point(0, 54)
        Me.lblSubtitle.Name = "lblSubtitle"
        Me.lblSubtitle.Size = New System.Drawing.Size(1298, 28)
        Me.lblSubtitle.TabIndex = 1
        Me.lblSubtitle.Text = "إدارة شاشات البرنامج وربطها بالأدوار بطريقة مستقلة وواضحة"
        Me.lblSubtitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblTitle
        '
        Me.lblTitle.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 18.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.ForeColor = System.Drawing.Color.White
        Me.lblTitle.Location = New System.Drawing.Point(0, 0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(1298, 54)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "الأدوار والصلاحيات"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'mainLayout
        '
        Me.mainLayout.ColumnCount = 2
        Me.mainLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 73.0!))
        Me.mainLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 27.0!))
        Me.mainLayout.Controls.Add(Me.grpRoleScreens, 0, 0)
        Me.mainLayout.Controls.Add(Me.grpRoleInfo, 1, 0)
        Me.mainLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.mainLayout.Location = New System.Drawing.Point(0, 94)
        Me.mainLayout.Name = "mainLayout"
        Me.mainLayout.Padding = New System.Windows.Forms.Padding(16, 16, 16, 10)
        Me.mainLayout.RowCount = 1
        Me.mainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.mainLayout.Size = New System.Drawing.Size(1298, 668)
        Me.mainLayout.TabIndex = 1
        '
        'grpRoleScreens
        '
        Me.grpRoleScreens.BackColor = System.Drawing.Color.White
        Me.grpRoleScreens.Controls.Add(Me.tblRoleScreens)
        Me.grpRoleScreens.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpRoleScreens.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold)
        Me.grpRoleScreens.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.grpRoleScreens.Location = New System.Drawing.Point(361, 19)
        Me.grpRoleScreens.Name = "grpRoleScreens"
        Me.grpRoleScreens.Padding = New System.Windows.Forms.Padding(9, 10, 9, 10)
        Me.grpRoleScreens.Size = New System.Drawing.Size(918, 636)
        Me.grpRoleScreens.TabIndex = 0
        Me.grpRoleScreens.TabStop = False
        Me.grpRoleScreens.Text = "شاشات البرنامج"
        '
        'tblRoleScreens
        '
        Me.tblRoleScreens.ColumnCount = 1
        Me.tblRoleScreens.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblRoleScreens.Controls.Add(Me.tblRoleFilter, 0, 0)
        Me.tblRoleScreens.Controls.Add(Me.flpRoleBulkButtons, 0, 1)
        Me.tblRoleScreens.Controls.Add(Me.dgvRoleScreens, 0, 2)
        Me.tblRoleScreens.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblRoleScreens.Location = New System.Drawing.Point(9, 29)
        Me.tblRoleScreens.Name = "tblRoleScreens"
        Me.tblRoleScreens.RowCount = 3
        Me.tblRoleScreens.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 42.0!))
        Me.tblRoleScreens.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.tblRoleScreens.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblRoleScreens.Size = New System.Drawing.Size(900, 597)
        Me.tblRoleScreens.TabIndex = 0
        '
        'tblRoleFilter
        '
        Me.tblRoleFilter.ColumnCount = 2
        Me.tblRoleFilter.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblRoleFilter.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 192.0!))
        Me.tblRoleFilter.Controls.Add(Me.lblRoleScreenSummary, 1, 0)
        Me.tblRoleFilter.Controls.Add(Me.txtRoleScreenFilter, 0, 0)
        Me.tblRoleFilter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblRoleFilter.Location = New System.Drawing.Point(3, 3)
        Me.tblRoleFilter.Name = "tblRoleFilter"
        Me.tblRoleFilter.RowCount = 1
        Me.tblRoleFilter.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblRoleFilter.Size = New System.Drawing.Size(894, 36)
        Me.tblRoleFilter.TabIndex = 0
        '
        'lblRoleScreenSummary
        '
        Me.lblRoleScreenSummary.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblRoleScreenSummary.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.5!, System.Drawing.FontStyle.Bold)
        Me.lblRoleScreenSummary.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.lblRoleScreenSummary.Location = New System.Drawing.Point(3, 0)
        Me.lblRoleScreenSummary.Name = "lblRoleScreenSummary"
        Me.lblRoleScreenSummary.Size = New System.Drawing.Size(186, 36)
        Me.lblRoleScreenSummary.TabIndex = 0
        Me.lblRoleScreenSummary.Text = "المحدد: 0 / 0"
        Me.lblRoleScreenSummary.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtRoleScreenFilter
        '
        Me.txtRoleScreenFilter.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtRoleScreenFilter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtRoleScreenFilter.Location = New System.Drawing.Point(195, 3)
        Me.txtRoleScreenFilter.Name = "txtRoleScreenFilter"
        Me.txtRoleScreenFilter.Size = New System.Drawing.Size(696, 26)
        Me.txtRoleScreenFilter.TabIndex = 1
        Me.txtRoleScreenFilter.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'flpRoleBulkButtons
        '
        Me.flpRoleBulkButtons.Controls.Add(Me.btnRoleSelectAll)
        Me.flpRoleBulkButtons.Controls.Add(Me.btnRoleClearAll)
        Me.flpRoleBulkButtons.Controls.Add(Me.btnRoleSelectVisible)
        Me.flpRoleBulkButtons.Controls.Add(Me.btnRoleClearVisible)
        Me.flpRoleBulkButtons.Dock = System.Windows.Forms.DockStyle.Fill
        Me.flpRoleBulkButtons.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.flpRoleBulkButtons.Location = New System.Drawing.Point(3, 45)
        Me.flpRoleBulkButtons.Name = "flpRoleBulkButtons"
        Me.flpRoleBulkButtons.Size = New System.Drawing.Size(894, 34)
        Me.flpRoleBulkButtons.TabIndex = 1
        '
        'btnRoleSelectAll
        '
        Me.btnRoleSelectAll.Location = New System.Drawing.Point(3, 3)
        Me.btnRoleSelectAll.Name = "btnRoleSelectAll"
        Me.btnRoleSelectAll.Size = New System.Drawing.Size(96, 28)
        Me.btnRoleSelectAll.TabIndex = 0
        Me.btnRoleSelectAll.Text = "اختيار الكل"
        Me.btnRoleSelectAll.UseVisualStyleBackColor = True
        '
        'btnRoleClearAll
        '
        Me.btnRoleClearAll.Location = New System.Drawing.Point(105, 3)
        Me.btnRoleClearAll.Name = "btnRoleClearAll"
        Me.btnRoleClearAll.Size = New System.Drawing.Size(96, 28)
        Me.btnRoleClearAll.TabIndex = 1
        Me.btnRoleClearAll.Text = "إلغاء الكل"
        Me.btnRoleClearAll.UseVisualStyleBackColor = True
        '
        'btnRoleSelectVisible
        '
        Me.btnRoleSelectVisible.Location = New System.Drawing.Point(207, 3)
        Me.btnRoleSelectVisible.Name = "btnRoleSelectVisible"
        Me.btnRoleSelectVisible.Size = New System.Drawing.Size(107, 28)
        Me.btnRoleSelectVisible.TabIndex = 2
        Me.btnRoleSelectVisible.Text = "اختيار الظاهر"
        Me.btnRoleSelectVisible.UseVisualStyleBackColor = True
        '
        'btnRoleClearVisible
        '
        Me.btnRoleClearVisible.Location = New System.Drawing.Point(320, 3)
        Me.btnRoleClearVisible.Name = "btnRoleClearVisible"
        Me.btnRoleClearVisible.Size = New System.Drawing.Size(107, 28)
        Me.btnRoleClearVisible.TabIndex = 3
        Me.btnRoleClearVisible.Text = "إلغاء الظاهر"
        Me.btnRoleClearVisible.UseVisualStyleBackColor = True
        '
        'dgvRoleScreens
        '
        Me.dgvRoleScreens.AllowUserToAddRows = False
        Me.dgvRoleScreens.AllowUserToDeleteRows = False
        Me.dgvRoleScreens.AllowUserToResizeRows = False
        Me.dgvRoleScreens.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvRoleScreens.BackgroundColor = System.Drawing.Color.White
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.Color.DarkSlateGray
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold)
        DataGridViewCellStyle3.ForeColor = System.Drawing.Color.White
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvRoleScreens.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.dgvRoleScreens.ColumnHeadersHeight = 30
        Me.dgvRoleScreens.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvRoleScreens.EnableHeadersVisualStyles = False
        Me.dgvRoleScreens.Location = New System.Drawing.Point(3, 85)
        Me.dgvRoleScreens.MultiSelect = False
        Me.dgvRoleScreens.Name = "dgvRoleScreens"
        Me.dgvRoleScreens.RowHeadersVisible = False
        Me.dgvRoleScreens.RowHeadersWidth = 51
        Me.dgvRoleScreens.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvRoleScreens.Size = New System.Drawing.Size(894, 509)
        Me.dgvRoleScreens.TabIndex = 2
        '
        'grpRoleInfo
        '
        Me.grpRoleInfo.BackColor = System.Drawing.Color.White
        Me.grpRoleInfo.Controls.Add(Me.tblRoleInfo)
        Me.grpRoleInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpRoleInfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold)
        Me.grpRoleInfo.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.grpRoleInfo.Location = New System.Drawing.Point(19, 19)
        Me.grpRoleInfo.Name = "grpRoleInfo"
        Me.grpRoleInfo.Padding = New System.Windows.Forms.Padding(9, 10, 9, 10)
        Me.grpRoleInfo.Size = New System.Drawing.Size(336, 636)
        Me.grpRoleInfo.TabIndex = 1
        Me.grpRoleInfo.TabStop = False
        Me.grpRoleInfo.Text = "بيانات الدور"
        '
        'tblRoleInfo
        '
        Me.tblRoleInfo.ColumnCount = 1
        Me.tblRoleInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblRoleInfo.Controls.Add(Me.lblRoleName, 0, 0)
        Me.tblRoleInfo.Controls.Add(Me.txtRoleName, 0, 1)
        Me.tblRoleInfo.Controls.Add(Me.lblRoleNotes, 0, 2)
        Me.tblRoleInfo.Controls.Add(Me.txtRoleNotes, 0, 3)
        Me.tblRoleInfo.Controls.Add(Me.chkRoleIsActive, 0, 4)
        Me.tblRoleInfo.Controls.Add(Me.flpRoleButtons, 0, 5)
        Me.tblRoleInfo.Controls.Add(Me.lblExistingRoles, 0, 6)
        Me.tblRoleInfo.Controls.Add(Me.dgvRolesList, 0, 7)
        Me.tblRoleInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblRoleInfo.Location = New System.Drawing.Point(9, 29)
        Me.tblRoleInfo.Name = "tblRoleInfo"
        Me.tblRoleInfo.RowCount = 8
        Me.tblRoleInfo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.tblRoleInfo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 38.0!))
        Me.tblRoleInfo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.tblRoleInfo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 110.0!))
        Me.tblRoleInfo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.tblRoleInfo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 44.0!))
        Me.tblRoleInfo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 28.0!))
        Me.tblRoleInfo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblRoleInfo.Size = New System.Drawing.Size(318, 597)
        Me.tblRoleInfo.TabIndex = 0
        '
        'lblRoleName
        '
        Me.lblRoleName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblRoleName.Location = New System.Drawing.Point(3, 0)
        Me.lblRoleName.Name = "lblRoleName"
        Me.lblRoleName.Size = New System.Drawing.Size(312, 26)
        Me.lblRoleName.TabIndex = 0
        Me.lblRoleName.Text = "اسم الدور"
        Me.lblRoleName.TextAlign = System.Drawing.ContentAlignment.BottomRight
        '
        'txtRoleName
        '
        Me.txtRoleName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtRoleName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtRoleName.Location = New System.Drawing.Point(3, 29)
        Me.txtRoleName.Name = "txtRoleName"
        Me.txtRoleName.Size = New System.Drawing.Size(312, 26)
        Me.txtRoleName.TabIndex = 1
        Me.txtRoleName.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblRoleNotes
        '
        Me.lblRoleNotes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblRoleNotes.Location = New System.Drawing.Point(3, 64)
        Me.lblRoleNotes.Name = "lblRoleNotes"
        Me.lblRoleNotes.Size = New System.Drawing.Size(312, 26)
        Me.lblRoleNotes.TabIndex = 2
        Me.lblRoleNotes.Text = "ملاحظات"
        Me.lblRoleNotes.TextAlign = System.Drawing.ContentAlignment.BottomRight
        '
        'txtRoleNotes
        '
        Me.txtRoleNotes.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtRoleNotes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtRoleNotes.Location = New System.Drawing.Point(3, 93)
        Me.txtRoleNotes.Multiline = True
        Me.txtRoleNotes.Name = "txtRoleNotes"
        Me.txtRoleNotes.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtRoleNotes.Size = New System.Drawing.Size(312, 104)
        Me.txtRoleNotes.TabIndex = 3
        Me.txtRoleNotes.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'chkRoleIsActive
        '
        Me.chkRoleIsActive.AutoSize = True
        Me.chkRoleIsActive.Location = New System.Drawing.Point(258, 203)
        Me.chkRoleIsActive.Name = "chkRoleIsActive"
        Me.chkRoleIsActive.Size = New System.Drawing.Size(57, 24)
        Me.chkRoleIsActive.TabIndex = 4
        Me.chkRoleIsActive.Text = "نشط"
        Me.chkRoleIsActive.UseVisualStyleBackColor = True
        '
        'flpRoleButtons
        '
        Me.flpRoleButtons.Controls.Add(Me.btnRoleNew)
        Me.flpRoleButtons.Controls.Add(Me.btnRoleSave)
        Me.flpRoleButtons.Controls.Add(Me.btnRoleDelete)
        Me.flpRoleButtons.Dock = System.Windows.Forms.DockStyle.Fill
        Me.flpRoleButtons.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.flpRoleButtons.Location = New System.Drawing.Point(3, 235)
        Me.flpRoleButtons.Name = "flpRoleButtons"
        Me.flpRoleButtons.Size = New System.Drawing.Size(312, 38)
        Me.flpRoleButtons.TabIndex = 5
        '
        'btnRoleNew
        '
        Me.btnRoleNew.Location = New System.Drawing.Point(3, 3)
        Me.btnRoleNew.Name = "btnRoleNew"
        Me.btnRoleNew.Size = New System.Drawing.Size(79, 30)
        Me.btnRoleNew.TabIndex = 0
        Me.btnRoleNew.Text = "دور جديد"
        Me.btnRoleNew.UseVisualStyleBackColor = True
        '
        'btnRoleSave
        '
        Me.btnRoleSave.Location = New System.Drawing.Point(88, 3)
        Me.btnRoleSave.Name = "btnRoleSave"
        Me.btnRoleSave.Size = New System.Drawing.Size(79, 30)
        Me.btnRoleSave.TabIndex = 1
        Me.btnRoleSave.Text = "حفظ الدور"
        Me.btnRoleSave.UseVisualStyleBackColor = True
        '
        'btnRoleDelete
        '
        Me.btnRoleDelete.Location = New System.Drawing.Point(173, 3)
        Me.btnRoleDelete.Name = "btnRoleDelete"
        Me.btnRoleDelete.Size = New System.Drawing.Size(79, 30)
        Me.btnRoleDelete.TabIndex = 2
        Me.btnRoleDelete.Text = "حذف الدور"
        Me.btnRoleDelete.UseVisualStyleBackColor = True
        '
        'lblExistingRoles
        '
        Me.lblExistingRoles.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblExistingRoles.Location = New System.Drawing.Point(3, 276)
        Me.lblExistingRoles.Name = "lblExistingRoles"
        Me.lblExistingRoles.Size = New System.Drawing.Size(312, 28)
        Me.lblExistingRoles.TabIndex = 6
        Me.lblExistingRoles.Text = "الأدوار الموجودة"
        Me.lblExistingRoles.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'dgvRolesList
        '
        Me.dgvRolesList.AllowUserToAddRows = False
        Me.dgvRolesList.AllowUserToDeleteRows = False
        Me.dgvRolesList.AllowUserToResizeRows = False
        Me.dgvRolesList.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvRolesList.BackgroundColor = System.Drawing.Color.White
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.Color.DarkSlateGray
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold)
        DataGridViewCellStyle4.ForeColor = System.Drawing.Color.White
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvRolesList.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle4
        Me.dgvRolesList.ColumnHeadersHeight = 30
        Me.dgvRolesList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvRolesList.EnableHeadersVisualStyles = False
        Me.dgvRolesList.Location = New System.Drawing.Point(3, 307)
        Me.dgvRolesList.MultiSelect = False
        Me.dgvRolesList.Name = "dgvRolesList"
        Me.dgvRolesList.ReadOnly = True
        Me.dgvRolesList.RowHeadersVisible = False
        Me.dgvRolesList.RowHeadersWidth = 51
        Me.dgvRolesList.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvRolesList.Size = New System.Drawing.Size(312, 287)
        Me.dgvRolesList.TabIndex = 7
        '
        'pnlBottom
        '
        Me.pnlBottom.BackColor = System.Drawing.Color.White
        Me.pnlBottom.Controls.Add(Me.btnClose)
        Me.pnlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlBottom.Location = New System.Drawing.Point(0, 762)
        Me.pnlBottom.Name = "pnlBottom"
        Me.pnlBottom.Size = New System.Drawing.Size(1298, 64)
        Me.pnlBottom.TabIndex = 2
        '
        'btnClose
        '
        Me.btnClose.BackColor = System.Drawing.Color.DarkSlateGray
        Me.btnClose.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnClose.ForeColor = System.Drawing.Color.White
        Me.btnClose.Location = New System.Drawing.Point(30, 14)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(105, 36)
        Me.btnClose.TabIndex = 0
        Me.btnClose.Text = "إغلاق"
        Me.btnClose.UseVisualStyleBackColor = False
        '
        'frmSecurityRoles
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ClientSize = New System.Drawing.Size(1298, 826)
        Me.Controls.Add(Me.mainLayout)
        Me.Controls.Add(Me.pnlBottom)
        Me.Controls.Add(Me.pnlHeader)
        Me.Name = "frmSecurityRoles"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "الأدوار والصلاحيات"
        Me.pnlHeader.ResumeLayout(False)
        Me.mainLayout.ResumeLayout(False)
        Me.grpRoleScreens.ResumeLayout(False)
        Me.tblRoleScreens.ResumeLayout(False)
        Me.tblRoleFilter.ResumeLayout(False)
        Me.tblRoleFilter.PerformLayout()
        Me.flpRoleBulkButtons.ResumeLayout(False)
        CType(Me.dgvRoleScreens, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpRoleInfo.ResumeLayout(False)
        Me.tblRoleInfo.ResumeLayout(False)
        Me.tblRoleInfo.PerformLayout()
        Me.flpRoleButtons.ResumeLayout(False)
        CType(Me.dgvRolesList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlBottom.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents pnlHeader As Panel
    Friend WithEvents lblSubtitle As Label
    Friend WithEvents lblTitle As Label
    Friend WithEvents mainLayout As TableLayoutPanel
    Friend WithEvents grpRoleScreens As GroupBox
    Friend WithEvents tblRoleScreens As TableLayoutPanel
    Friend WithEvents tblRoleFilter As TableLayoutPanel
    Friend WithEvents lblRoleScreenSummary As Label
    Friend WithEvents txtRoleScreenFilter As TextBox
    Friend WithEvents flpRoleBulkButtons As FlowLayoutPanel
    Friend WithEvents btnRoleSelectAll As Button
    Friend WithEvents btnRoleClearAll As Button
    Friend WithEvents btnRoleSelectVisible As Button
    Friend WithEvents btnRoleClearVisible As Button
    Friend WithEvents dgvRoleScreens As DataGridView
    Friend WithEvents grpRoleInfo As GroupBox
    Friend WithEvents tblRoleInfo As TableLayoutPanel
    Friend WithEvents lblRoleName As Label
    Friend WithEvents txtRoleName As TextBox
    Friend WithEvents lblRoleNotes As Label
    Friend WithEvents txtRoleNotes As TextBox
    Friend WithEvents chkRoleIsActive As CheckBox
    Friend WithEvents flpRoleButtons As FlowLayoutPanel
    Friend WithEvents btnRoleNew As Button
    Friend WithEvents btnRoleSave As Button
    Friend WithEvents btnRoleDelete As Button
    Friend WithEvents lblExistingRoles As Label
    Friend WithEvents dgvRolesList As DataGridView
    Friend WithEvents pnlBottom As Panel
    Friend WithEvents btnClose As Button
End Class
