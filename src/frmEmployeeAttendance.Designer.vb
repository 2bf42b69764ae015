<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEmployeeAttendance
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
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.tabMain = New System.Windows.Forms.TabControl()
        Me.tabCheckIn = New System.Windows.Forms.TabPage()
        Me.dgvCheckIn = New System.Windows.Forms.DataGridView()
        Me.colCheckInId = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCheckInEmployeeId = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCheckInEmployeeCode = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCheckInEmployeeName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCheckInJobTitle = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCheckInDate = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCheckInTime = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCheckInBy = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.pnlCheckInBottom = New System.Windows.Forms.Panel()
        Me.lblCheckInCount = New System.Windows.Forms.Label()
        Me.pnlCheckInTop = New System.Windows.Forms.Panel()
        Me.btnRefreshCheckIn = New System.Windows.Forms.Button()
        Me.lblCheckInStatus = New System.Windows.Forms.Label()
        Me.lblCheckInHint = New System.Windows.Forms.Label()
        Me.txtCheckInCode = New System.Windows.Forms.TextBox()
        Me.lblCheckInCode = New System.Windows.Forms.Label()
        Me.tabCheckOut = New System.Windows.Forms.TabPage()
        Me.dgvCheckOut = New System.Windows.Forms.DataGridView()
        Me.colOpenAttendanceId = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colOpenEmployeeId = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colOpenEmployeeCode = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colOpenEmployeeName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colOpenJobTitle = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colOpenWorkDate = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colOpenCheckInTime = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colOpenDuration = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.pnlCheckOutBottom = New System.Windows.Forms.Panel()
        Me.lblCheckOutCount = New System.Windows.Forms.Label()
        Me.pnlCheckOutTop = New System.Windows.Forms.Panel()
        Me.btnRefreshCheckOut = New System.Windows.Forms.Button()
        Me.lblCheckOutStatus = New System.Windows.Forms.Label()
        Me.lblCheckOutHint = New System.Windows.Forms.Label()
        Me.txtCheckOutCode = New System.Windows.Forms.TextBox()
        Me.lblCheckOutCode = New System.Windows.Forms.Label()
        Me.tabReport = New System.Windows.Forms.TabPage()
        Me.dgvReport = New System.Windows.Forms.DataGridView()
        Me.colReportAttendanceId = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colReportEmployeeCode = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colReportEmployeeName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colReportJobTitle = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colReportWorkDate = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colReportCheckIn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colReportCheckOut = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colReportDuration = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colReportStatus = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.pnlReportBottom = New System.Windows.Forms.Panel()
        Me.lblReportSummary = New System.Windows.Forms.Label()
        Me.pnlReportTop = New System.Windows.Forms.Panel()
        Me.btnReportExportExcel = New System.Windows.Forms.Button()
        Me.btnReportRefresh = New System.Windows.Forms.Button()
        Me.btnReportSearch = New System.Windows.Forms.Button()
        Me.rdoReportSpecificEmployee = New System.Windows.Forms.RadioButton()
        Me.rdoReportAllEmployees = New System.Windows.Forms.RadioButton()
        Me.txtReportEmployee = New System.Windows.Forms.TextBox()
        Me.lblReportEmployee = New System.Windows.Forms.Label()
        Me.dtpReportTo = New System.Windows.Forms.DateTimePicker()
        Me.lblReportTo = New System.Windows.Forms.Label()
        Me.dtpReportFrom = New System.Windows.Forms.DateTimePicker()
        Me.lblReportFrom = New System.Windows.Forms.Label()
        Me.pnlBottom = New System.Windows.Forms.Panel()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.tabMain.SuspendLayout()
        Me.tabCheckIn.SuspendLayout()
        CType(Me.dgvCheckIn, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlCheckInBottom.SuspendLayout()
        Me.pnlCheckInTop.SuspendLayout()
        Me.tabCheckOut.SuspendLayout()
        CType(Me.dgvCheckOut, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlCheckOutBottom.SuspendLayout()
        Me.pnlCheckOutTop.SuspendLayout()
        Me.tabReport.SuspendLayout()
        CType(Me.dgvReport, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlReportBottom.SuspendLayout()
        Me.pnlReportTop.SuspendLayout()
        Me.pnlBottom.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblTitle
        '
        Me.lblTitle.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblTitle.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblTitle.Font = New System.Drawing.Font("Tahoma", 18.0!, System.Drawing.FontStyle.Bold)
        Me.lblTitle.ForeColor = System.Drawing.Color.White
        Me.lblTitle.Location = New System.Drawing.Point(0, 0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(1176, 64)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "الحضور والانصراف"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'tabMain
        '
        Me.tabMain.Controls.Add(Me.tabCheckIn)
        Me.tabMain.Controls.Add(Me.tabCheckOut)
        Me.tabMain.Controls.Add(Me.tabReport)
        Me.tabMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabMain.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.tabMain.Location = New System.Drawing.Point(0, 64)
        Me.tabMain.Name = "tabMain"
        Me.tabMain.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.tabMain.RightToLeftLayout = True
        Me.tabMain.SelectedIndex = 0
        Me.tabMain.Size = New System.Drawing.Size(1176, 694)
        Me.tabMain.TabIndex = 1
        '
        'tabCheckIn
        '
        Me.tabCheckIn.Controls.Add(Me.dgvCheckIn)
        Me.tabCheckIn.Controls.Add(Me.pnlCheckInBottom)
        Me.tabCheckIn.Controls.Add(Me.pnlCheckInTop)
        Me.tabCheckIn.Location = New System.Drawing.Point(4, 30)
        Me.tabCheckIn.Name = "tabCheckIn"
        Me.tabCheckIn.Padding = New System.Windows.Forms.Padding(7, 8, 7, 8)
        Me.tabCheckIn.Size = New System.Drawing.Size(1168, 660)
        Me.tabCheckIn.TabIndex = 0
        Me.tabCheckIn.Text = "الحضور"
        Me.tabCheckIn.UseVisualStyleBackColor = True
        '
        'dgvCheckIn
        '
        Me.dgvCheckIn.AllowUserToAddRows = False
        Me.dgvCheckIn.AllowUserToDeleteRows = False
        Me.dgvCheckIn.AllowUserToResizeRows = False
        Me.dgvCheckIn.BackgroundColor = System.Drawing.Color.White
        Me.dgvCheckIn.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvCheckIn.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colCheckInId, Me.colCheckInEmployeeId, Me.colCheckInEmployeeCode, Me.colCheckInEmployeeName, Me.colCheckInJobTitle, Me.colCheckInDate, Me.colCheckInTime, Me.colCheckInBy})
        Me.dgvCheckIn.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvCheckIn.Location = New System.Drawing.Point(7, 122)
        Me.dgvCheckIn.MultiSelect = False
        Me.dgvCheckIn.Name = "dgvCheckIn"
        Me.dgvCheckIn.ReadOnly = True
        Me.dgvCheckIn.RowHeadersVisible = False
        Me.dgvCheckIn.RowHeadersWidth = 51
        Me.dgvCheckIn.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvCheckIn.Size = New System.Drawing.Size(1154, 496)
        Me.dgvCheckIn.TabIndex = 1
        '
        'colCheckInId
        '
        Me.colCheckInId.HeaderText = "AttendanceID"
        Me.colCheckInId.MinimumWidth = 6
        Me.colCheckInId.Name = "colCheckInId"
        Me.colCheckInId.ReadOnly = True
        Me.colCheckInId.Visible = False
        Me.colCheckInId.Width = 125
        '
        'colCheckInEmployeeId
        '
        Me.colCheckInEmployeeId.HeaderText = "EmployeeID"
        Me.colCheckInEmployeeId.MinimumWidth = 6
        Me.colCheckInEmployeeId.Name = "colCheckInEmployeeId"
        Me.colCheckInEmployeeId.ReadOnly = True
        Me.colCheckInEmployeeId.Visible = False
        Me.colCheckInEmployeeId.Width = 125
        '
        'colCheckInEmployeeCode
        '
        Me.colCheckInEmployeeCode.HeaderText = "الكود"
        Me.colCheckInEmployeeCode.MinimumWidth = 6
        Me.colCheckInEmployeeCode.Name = "colCheckInEmployeeCode"
        Me.colCheckInEmployeeCode.ReadOnly = True
        Me.colCheckInEmployeeCode.Width = 120
        '
        'colCheckInEmployeeName
        '
        Me.colCheckInEmployeeName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colCheckInEmployeeName.HeaderText = "اسم الموظف"
        Me.colCheckInEmployeeName.MinimumWidth = 6
        Me.colCheckInEmployeeName.Name = "colCheckInEmployeeName"
        Me.colCheckInEmployeeName.ReadOnly = True
        '
        'colCheckInJobTitle
        '
        Me.colCheckInJobTitle.HeaderText = "الوظيفة"
        Me.colCheckInJobTitle.MinimumWidth = 6
        Me.colCheckInJobTitle.Name = "colCheckInJobTitle"
        Me.colCheckInJobTitle.ReadOnly = True
        Me.colCheckInJobTitle.Width = 160
        '
        'colCheckInDate
        '
        Me.colCheckInDate.HeaderText = "التاريخ"
        Me.colCheckInDate.MinimumWidth = 6
        Me.colCheckInDate.Name = "colCheckInDate"
        Me.colCheckInDate.ReadOnly = True
        Me.colCheckInDate.Width = 140
        '
        'colCheckInTime
        '
        Me.colCheckInTime.HeaderText = "وقت الحضور"
        Me.colCheckInTime.MinimumWidth = 6
        Me.colCheckInTime.Name = "colCheckInTime"
        Me.colCheckInTime.ReadOnly = True
        Me.colCheckInTime.Width = 180
        '
        'colCheckInBy
        '
        Me.colCheckInBy.HeaderText = "سجل بواسطة"
        Me.colCheckInBy.MinimumWidth = 6
        Me.colCheckInBy.Name = "colCheckInBy"
        Me.colCheckInBy.ReadOnly = True
        Me.colCheckInBy.Width = 180
        '
        'pnlCheckInBottom
        '
        Me.pnlCheckInBottom.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlCheckInBottom.Controls.Add(Me.lblCheckInCount)
        Me.pnlCheckInBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlCheckInBottom.Location = New System.Drawing.Point(7, 618)
        Me.pnlCheckInBottom.Name = "pnlCheckInBottom"
        Me.pnlCheckInBottom.Size = New System.Drawing.Size(1154, 34)
        Me.pnlCheckInBottom.TabIndex = 2
        '
        'lblCheckInCount
        '
        Me.lblCheckInCount.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblCheckInCount.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.lblCheckInCount.Location = New System.Drawing.Point(0, 0)
        Me.lblCheckInCount.Name = "lblCheckInCount"
        Me.lblCheckInCount.Padding = New System.Windows.Forms.Padding(10, 0, 10, 0)
        Me.lblCheckInCount.Size = New System.Drawing.Size(1152, 32)
        Me.lblCheckInCount.TabIndex = 0
        Me.lblCheckInCount.Text = "عدد الحضور اليوم: 0"
        Me.lblCheckInCount.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pnlCheckInTop
        '
        Me.pnlCheckInTop.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlCheckInTop.Controls.Add(Me.btnRefreshCheckIn)
        Me.pnlCheckInTop.Controls.Add(Me.lblCheckInStatus)
        Me.pnlCheckInTop.Controls.Add(Me.lblCheckInHint)
        Me.pnlCheckInTop.Controls.Add(Me.txtCheckInCode)
        Me.pnlCheckInTop.Controls.Add(Me.lblCheckInCode)
        Me.pnlCheckInTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlCheckInTop.Location = New System.Drawing.Point(7, 8)
        Me.pnlCheckInTop.Name = "pnlCheckInTop"
        Me.pnlCheckInTop.Size = New System.Drawing.Size(1154, 114)
        Me.pnlCheckInTop.TabIndex = 0
        '
        'btnRefreshCheckIn
        '
        Me.btnRefreshCheckIn.Location = New System.Drawing.Point(26, 18)
        Me.btnRefreshCheckIn.Name = "btnRefreshCheckIn"
        Me.btnRefreshCheckIn.Size = New System.Drawing.Size(102, 36)
        Me.btnRefreshCheckIn.TabIndex = 4
        Me.btnRefreshCheckIn.Text = "تحديث"
        Me.btnRefreshCheckIn.UseVisualStyleBackColor = True
        '
        'lblCheckInStatus
        '
        Me.lblCheckInStatus.BackColor = System.Drawing.Color.Honeydew
        Me.lblCheckInStatus.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblCheckInStatus.ForeColor = System.Drawing.Color.DarkGreen
        Me.lblCheckInStatus.Location = New System.Drawing.Point(26, 67)
        Me.lblCheckInStatus.Name = "lblCheckInStatus"
        Me.lblCheckInStatus.Size = New System.Drawing.Size(1104, 29)
        Me.lblCheckInStatus.TabIndex = 3
        Me.lblCheckInStatus.Text = "جاهز لتسجيل الحضور"
        Me.lblCheckInStatus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblCheckInHint
        '
        Me.lblCheckInHint.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.lblCheckInHint.Location = New System.Drawing.Point(467, 21)
        Me.lblCheckInHint.Name = "lblCheckInHint"
        Me.lblCheckInHint.Size = New System.Drawing.Size(376, 30)
        Me.lblCheckInHint.TabIndex = 2
        Me.lblCheckInHint.Text = "اكتب كود الموظف ثم اضغط Enter لتسجيل الحضور"
        Me.lblCheckInHint.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtCheckInCode
        '
        Me.txtCheckInCode.Location = New System.Drawing.Point(849, 20)
        Me.txtCheckInCode.Name = "txtCheckInCode"
        Me.txtCheckInCode.Size = New System.Drawing.Size(193, 28)
        Me.txtCheckInCode.TabIndex = 1
        Me.txtCheckInCode.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblCheckInCode
        '
        Me.lblCheckInCode.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblCheckInCode.ForeColor = System.Drawing.Color.White
        Me.lblCheckInCode.Location = New System.Drawing.Point(1048, 18)
        Me.lblCheckInCode.Name = "lblCheckInCode"
        Me.lblCheckInCode.Size = New System.Drawing.Size(82, 32)
        Me.lblCheckInCode.TabIndex = 0
        Me.lblCheckInCode.Text = "كود الموظف"
        Me.lblCheckInCode.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'tabCheckOut
        '
        Me.tabCheckOut.Controls.Add(Me.dgvCheckOut)
        Me.tabCheckOut.Controls.Add(Me.pnlCheckOutBottom)
        Me.tabCheckOut.Controls.Add(Me.pnlCheckOutTop)
        Me.tabCheckOut.Location = New System.Drawing.Point(4, 30)
        Me.tabCheckOut.Name = "tabCheckOut"
        Me.tabCheckOut.Padding = New System.Windows.Forms.Padding(7, 8, 7, 8)
        Me.tabCheckOut.Size = New System.Drawing.Size(1168, 660)
        Me.tabCheckOut.TabIndex = 1
        Me.tabCheckOut.Text = "الانصراف"
        Me.tabCheckOut.UseVisualStyleBackColor = True
        '
        'dgvCheckOut
        '
        Me.dgvCheckOut.AllowUserToAddRows = False
        Me.dgvCheckOut.AllowUserToDeleteRows = False
        Me.dgvCheckOut.AllowUserToResizeRows = False
        Me.dgvCheckOut.BackgroundColor = System.Drawing.Color.White
        Me.dgvCheckOut.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvCheckOut.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colOpenAttendanceId, Me.colOpenEmployeeId, Me.colOpenEmployeeCode, Me.colOpenEmployeeName, Me.colOpenJobTitle, Me.colOpenWorkDate, Me.colOpenCheckInTime, Me.colOpenDuration})
        Me.dgvCheckOut.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvCheckOut.Location = New System.Drawing.Point(7, 122)
        Me.dgvCheckOut.MultiSelect = False
        Me.dgvCheckOut.Name = "dgvCheckOut"
        Me.dgvCheckOut.ReadOnly = True
        Me.dgvCheckOut.RowHeadersVisible = False
        Me.dgvCheckOut.RowHeadersWidth = 51
        Me.dgvCheckOut.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvCheckOut.Size = New System.Drawing.Size(1154, 496)
        Me.dgvCheckOut.TabIndex = 1
        '
        'colOpenAttendanceId
        '
        Me.colOpenAttendanceId.HeaderText = "AttendanceID"
        Me.colOpenAttendanceId.MinimumWidth = 6
        Me.colOpenAttendanceId.Name = "colOpenAttendanceId"
        Me.colOpenAttendanceId.ReadOnly = True
        Me.colOpenAttendanceId.Visible = False
        Me.colOpenAttendanceId.Width = 125
        '
        'colOpenEmployeeId
        '
        Me.colOpenEmployeeId.HeaderText = "EmployeeID"
        Me.colOpenEmployeeId.MinimumWidth = 6
        Me.colOpenEmployeeId.Name = "colOpenEmployeeId"
        Me.colOpenEmployeeId.ReadOnly = True
        Me.colOpenEmployeeId.Visible = False
        Me.colOpenEmployeeId.Width = 125
        '
        'colOpenEmployeeCode
        '
        Me.colOpenEmployeeCode.HeaderText = "الكود"
        Me.colOpenEmployeeCode.MinimumWidth = 6
        Me.colOpenEmployeeCode.Name = "colOpenEmployeeCode"
        Me.colOpenEmployeeCode.ReadOnly = True
        Me.colOpenEmployeeCode.Width = 120
        '
        'colOpenEmployeeName
        '
        Me.colOpenEmployeeName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colOpenEmployeeName.HeaderText = "اسم الموظف"
        Me.colOpenEmployeeName.MinimumWidth = 6
        Me.colOpenEmployeeName.Name = "colOpenEmployeeName"
        Me.colOpenEmployeeName.ReadOnly = True
        '
        'colOpenJobTitle
        '
        Me.colOpenJobTitle.HeaderText = "الوظيفة"
        Me.colOpenJobTitle.MinimumWidth = 6
        Me.colOpenJobTitle.Name = "colOpenJobTitle"
        Me.colOpenJobTitle.ReadOnly = True
        Me.colOpenJobTitle.Width = 160
        '
        'colOpenWorkDate
        '
        Me.colOpenWorkDate.HeaderText = "تاريخ الحضور"
        Me.colOpenWorkDate.MinimumWidth = 6
        Me.colOpenWorkDate.Name = "colOpenWorkDate"
        Me.colOpenWorkDate.ReadOnly = True
        Me.colOpenWorkDate.Width = 140
        '
        'colOpenCheckInTime
        '
        Me.colOpenCheckInTime.HeaderText = "وقت الحضور"
        Me.colOpenCheckInTime.MinimumWidth = 6
        Me.colOpenCheckInTime.Name = "colOpenCheckInTime"
        Me.colOpenCheckInTime.ReadOnly = True
        Me.colOpenCheckInTime.Width = 180
        '
        'colOpenDuration
        '
        Me.colOpenDuration.HeaderText = "وقت الانصراف"
        Me.colOpenDuration.MinimumWidth = 6
        Me.colOpenDuration.Name = "colOpenDuration"
        Me.colOpenDuration.ReadOnly = True
        Me.colOpenDuration.Width = 180
        '
        'pnlCheckOutBottom
        '
        Me.pnlCheckOutBottom.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlCheckOutBottom.Controls.Add(Me.lblCheckOutCount)
        Me.pnlCheckOutBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlCheckOutBottom.Location = New System.Drawing.Point(7, 618)
        Me.pnlCheckOutBottom.Name = "pnlCheckOutBottom"
        Me.pnlCheckOutBottom.Size = New System.Drawing.Size(1154, 34)
        Me.pnlCheckOutBottom.TabIndex = 2
        '
        'lblCheckOutCount
        '
        Me.lblCheckOutCount.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblCheckOutCount.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.lblCheckOutCount.Location = New System.Drawing.Point(0, 0)
        Me.lblCheckOutCount.Name = "lblCheckOutCount"
        Me.lblCheckOutCount.Padding = New System.Windows.Forms.Padding(10, 0, 10, 0)
        Me.lblCheckOutCount.Size = New System.Drawing.Size(1152, 32)
        Me.lblCheckOutCount.TabIndex = 0
        Me.lblCheckOutCount.Text = "عدد المنصرفين اليوم: 0"
        Me.lblCheckOutCount.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pnlCheckOutTop
        '
        Me.pnlCheckOutTop.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlCheckOutTop.Controls.Add(Me.btnRefreshCheckOut)
        Me.pnlCheckOutTop.Controls.Add(Me.lblCheckOutStatus)
        Me.pnlCheckOutTop.Controls.Add(Me.lblCheckOutHint)
        Me.pnlCheckOutTop.Controls.Add(Me.txtCheckOutCode)
        Me.pnlCheckOutTop.Controls.Add(Me.lblCheckOutCode)
        Me.pnlCheckOutTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlCheckOutTop.Location = New System.Drawing.Point(7, 8)
        Me.pnlCheckOutTop.Name = "pnlCheckOutTop"
        Me.pnlCheckOutTop.Size = New System.Drawing.Size(1154, 114)
        Me.pnlCheckOutTop.TabIndex = 0
        '
        'btnRefreshCheckOut
        '
        Me.btnRefreshCheckOut.Location = New System.Drawing.Point(26, 18)
        Me.btnRefreshCheckOut.Name = "btnRefreshCheckOut"
        Me.btnRefreshCheckOut.Size = New System.Drawing.Size(102, 36)
        Me.btnRefreshCheckOut.TabIndex = 4
        Me.btnRefreshCheckOut.Text = "تحديث"
        Me.btnRefreshCheckOut.UseVisualStyleBackColor = True
        '
        'lblCheckOutStatus
        '
        Me.lblCheckOutStatus.BackColor = System.Drawing.Color.MistyRose
        Me.lblCheckOutStatus.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblCheckOutStatus.ForeColor = System.Drawing.Color.Maroon
        Me.lblCheckOutStatus.Location = New System.Drawing.Point(26, 67)
        Me.lblCheckOutStatus.Name = "lblCheckOutStatus"
        Me.lblCheckOutStatus.Size = New System.Drawing.Size(1104, 29)
        Me.lblCheckOutStatus.TabIndex = 3
        Me.lblCheckOutStatus.Text = "جاهز لتسجيل الانصراف"
        Me.lblCheckOutStatus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblCheckOutHint
        '
        Me.lblCheckOutHint.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.lblCheckOutHint.Location = New System.Drawing.Point(467, 21)
        Me.lblCheckOutHint.Name = "lblCheckOutHint"
        Me.lblCheckOutHint.Size = New System.Drawing.Size(376, 30)
        Me.lblCheckOutHint.TabIndex = 2
        Me.lblCheckOutHint.Text = "اكتب كود الموظف ثم اضغط Enter لتسجيل الانصراف"
        Me.lblCheckOutHint.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtCheckOutCode
        '
        Me.txtCheckOutCode.Location = New System.Drawing.Point(849, 20)
        Me.txtCheckOutCode.Name = "txtCheckOutCode"
        Me.txtCheckOutCode.Size = New System.Drawing.Size(193, 28)
        Me.txtCheckOutCode.TabIndex = 1
        Me.txtCheckOutCode.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblCheckOutCode
        '
        Me.lblCheckOutCode.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblCheckOutCode.ForeColor = System.Drawing.Color.White
        Me.lblCheckOutCode.Location = New System.Drawing.Point(1048, 18)
        Me.lblCheckOutCode.Name = "lblCheckOutCode"
        Me.lblCheckOutCode.Size = New System.Drawing.Size(82, 32)
        Me.lblCheckOutCode.TabIndex = 0
        Me.lblCheckOutCode.Text = "كود الموظف"
        Me.lblCheckOutCode.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'tabReport
        '
        Me.tabReport.Controls.Add(Me.dgvReport)
        Me.tabReport.Controls.Add(Me.pnlReportBottom)
        Me.tabReport.Controls.Add(Me.pnlReportTop)
        Me.tabReport.Location = New System.Drawing.Point(4, 30)
        Me.tabReport.Name = "tabReport"
        Me.tabReport.Padding = New System.Windows.Forms.Padding(7, 8, 7, 8)
        Me.tabReport.Size = New System.Drawing.Size(1168, 660)
        Me.tabReport.TabIndex = 2
        Me.tabReport.Text = "التقرير"
        Me.tabReport.UseVisualStyleBackColor = True
        '
        'dgvReport
        '
        Me.dgvReport.AllowUserToAddRows = False
        Me.dgvReport.AllowUserToDeleteRows = False
        Me.dgvReport.AllowUserToResizeRows = False
        Me.dgvReport.BackgroundColor = System.Drawing.Color.White
        Me.dgvReport.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvReport.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colReportAttendanceId, Me.colReportEmployeeCode, Me.colReportEmployeeName, Me.colReportJobTitle, Me.colReportWorkDate, Me.colReportCheckIn, Me.colReportCheckOut, Me.colReportDuration, Me.colReportStatus})
        Me.dgvReport.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvReport.Location = New System.Drawing.Point(7, 110)
        Me.dgvReport.MultiSelect = False
        Me.dgvReport.Name = "dgvReport"
        Me.dgvReport.ReadOnly = True
        Me.dgvReport.RowHeadersVisible = False
        Me.dgvReport.RowHeadersWidth = 51
        Me.dgvReport.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvReport.Size = New System.Drawing.Size(1154, 508)
        Me.dgvReport.TabIndex = 1
        '
        'colReportAttendanceId
        '
        Me.colReportAttendanceId.HeaderText = "AttendanceID"
        Me.colReportAttendanceId.MinimumWidth = 6
        Me.colReportAttendanceId.Name = "colReportAttendanceId"
        Me.colReportAttendanceId.ReadOnly = True
        Me.colReportAttendanceId.Visible = False
        Me.colReportAttendanceId.Width = 125
        '
        'colReportEmployeeCode
        '
        Me.colReportEmployeeCode.HeaderText = "الكود"
        Me.colReportEmployeeCode.MinimumWidth = 6
        Me.colReportEmployeeCode.Name = "colReportEmployeeCode"
        Me.colReportEmployeeCode.ReadOnly = True
        Me.colReportEmployeeCode.Width = 120
        '
        'colReportEmployeeName
        '
        Me.colReportEmployeeName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colReportEmployeeName.HeaderText = "اسم الموظف"
        Me.colReportEmployeeName.MinimumWidth = 200
        Me.colReportEmployeeName.Name = "colReportEmployeeName"
        Me.colReportEmployeeName.ReadOnly = True
        '
        'colReportJobTitle
        '
        Me.colReportJobTitle.HeaderText = "الوظيفة"
        Me.colReportJobTitle.MinimumWidth = 6
        Me.colReportJobTitle.Name = "colReportJobTitle"
        Me.colReportJobTitle.ReadOnly = True
        Me.colReportJobTitle.Width = 160
        '
        'colReportWorkDate
        '
        Me.colReportWorkDate.HeaderText = "التاريخ"
        Me.colReportWorkDate.MinimumWidth = 6
        Me.colReportWorkDate.Name = "colReportWorkDate"
        Me.colReportWorkDate.ReadOnly = True
        Me.colReportWorkDate.Width = 140
        '
        'colReportCheckIn
        '
        Me.colReportCheckIn.HeaderText = "الحضور"
        Me.colReportCheckIn.MinimumWidth = 6
        Me.colReportCheckIn.Name = "colReportCheckIn"
        Me.colReportCheckIn.ReadOnly = True
        Me.colReportCheckIn.Width = 180
        '
        'colReportCheckOut
        '
        Me.colReportCheckOut.HeaderText = "الانصراف"
        Me.colReportCheckOut.MinimumWidth = 6
        Me.colReportCheckOut.Name = "colReportCheckOut"
        Me.colReportCheckOut.ReadOnly = True
        Me.colReportCheckOut.Width = 180
        '
        'colReportDuration
        '
        Me.colReportDuration.HeaderText = "ساعات العمل"
        Me.colReportDuration.MinimumWidth = 6
        Me.colReportDuration.Name = "colReportDuration"
        Me.colReportDuration.ReadOnly = True
        Me.colReportDuration.Width = 140
        '
        'colReportStatus
        '
        Me.colReportStatus.HeaderText = "الحالة"
        Me.colReportStatus.MinimumWidth = 6
        Me.colReportStatus.Name = "colReportStatus"
        Me.colReportStatus.ReadOnly = True
        Me.colReportStatus.Width = 140
        '
        'pnlReportBottom
        '
        Me.pnlReportBottom.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlReportBottom.Controls.Add(Me.lblReportSummary)
        Me.pnlReportBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlReportBottom.Location = New System.Drawing.Point(7, 618)
        Me.pnlReportBottom.Name = "pnlReportBottom"
        Me.pnlReportBottom.Size = New System.Drawing.Size(1154, 34)
        Me.pnlReportBottom.TabIndex = 2
        '
        'lblReportSummary
        '
        Me.lblReportSummary.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblReportSummary.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.lblReportSummary.Location = New System.Drawing.Point(0, 0)
        Me.lblReportSummary.Name = "lblReportSummary"
        Me.lblReportSummary.Padding = New System.Windows.Forms.Padding(10, 0, 10, 0)
        Me.lblReportSummary.Size = New System.Drawing.Size(1152, 32)
        Me.lblReportSummary.TabIndex = 0
        Me.lblReportSummary.Text = "عدد السجلات: 0"
        Me.lblReportSummary.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pnlReportTop
        '
        Me.pnlReportTop.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlReportTop.Controls.Add(Me.btnReportExportExcel)
        Me.pnlReportTop.Controls.Add(Me.btnReportRefresh)
        Me.pnlReportTop.Controls.Add(Me.btnReportSearch)
        Me.pnlReportTop.Controls.Add(Me.rdoReportSpecificEmployee)
        Me.pnlReportTop.Controls.Add(Me.rdoReportAllEmployees)
        Me.pnlReportTop.Controls.Add(Me.txtReportEmployee)
        Me.pnlReportTop.Controls.Add(Me.lblReportEmployee)
        Me.pnlReportTop.Controls.Add(Me.dtpReportTo)
        Me.pnlReportTop.Controls.Add(Me.lblReportTo)
        Me.pnlReportTop.Controls.Add(Me.dtpReportFrom)
        Me.pnlReportTop.Controls.Add(Me.lblReportFrom)
        Me.pnlReportTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlReportTop.Location = New System.Drawing.Point(7, 8)
        Me.pnlReportTop.Name = "pnlReportTop"
        Me.pnlReportTop.Size = New System.Drawing.Size(1154, 102)
        Me.pnlReportTop.TabIndex = 0
        '
        'btnReportExportExcel
        '
        Me.btnReportExportExcel.Location = New System.Drawing.Point(320, 51)
        Me.btnReportExportExcel.Name = "btnReportExportExcel"
        Me.btnReportExportExcel.Size = New System.Drawing.Size(93, 36)
        Me.btnReportExportExcel.TabIndex = 10
        Me.btnReportExportExcel.Text = "إكسل"
        Me.btnReportExportExcel.UseVisualStyleBackColor = True
        '
        'btnReportRefresh
        '
        Me.btnReportRefresh.Location = New System.Drawing.Point(419, 51)
        Me.btnReportRefresh.Name = "btnReportRefresh"
        Me.btnReportRefresh.Size = New System.Drawing.Size(93, 36)
        Me.btnReportRefresh.TabIndex = 9
        Me.btnReportRefresh.Text = "تحديث"
        Me.btnReportRefresh.UseVisualStyleBackColor = True
        '
        'btnReportSearch
        '
        Me.btnReportSearch.Location = New System.Drawing.Point(517, 51)
        Me.btnReportSearch.Name = "btnReportSearch"
        Me.btnReportSearch.Size = New System.Drawing.Size(93, 36)
        Me.btnReportSearch.TabIndex = 8
        Me.btnReportSearch.Text = "بحث"
        Me.btnReportSearch.UseVisualStyleBackColor = True
        '
        'rdoReportSpecificEmployee
        '
        Me.rdoReportSpecificEmployee.Checked = True
        Me.rdoReportSpecificEmployee.Location = New System.Drawing.Point(649, 57)
        Me.rdoReportSpecificEmployee.Name = "rdoReportSpecificEmployee"
        Me.rdoReportSpecificEmployee.Size = New System.Drawing.Size(104, 24)
        Me.rdoReportSpecificEmployee.TabIndex = 7
        Me.rdoReportSpecificEmployee.TabStop = True
        Me.rdoReportSpecificEmployee.Text = "بالموظف"
        Me.rdoReportSpecificEmployee.UseVisualStyleBackColor = True
        '
        'rdoReportAllEmployees
        '
        Me.rdoReportAllEmployees.Location = New System.Drawing.Point(759, 57)
        Me.rdoReportAllEmployees.Name = "rdoReportAllEmployees"
        Me.rdoReportAllEmployees.Size = New System.Drawing.Size(148, 24)
        Me.rdoReportAllEmployees.TabIndex = 6
        Me.rdoReportAllEmployees.Text = "كل الموظفين"
        Me.rdoReportAllEmployees.UseVisualStyleBackColor = True
        '
        'txtReportEmployee
        '
        Me.txtReportEmployee.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtReportEmployee.Location = New System.Drawing.Point(192, 12)
        Me.txtReportEmployee.Name = "txtReportEmployee"
        Me.txtReportEmployee.Size = New System.Drawing.Size(232, 26)
        Me.txtReportEmployee.TabIndex = 5
        Me.txtReportEmployee.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblReportEmployee
        '
        Me.lblReportEmployee.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblReportEmployee.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblReportEmployee.ForeColor = System.Drawing.Color.White
        Me.lblReportEmployee.Location = New System.Drawing.Point(430, 13)
        Me.lblReportEmployee.Name = "lblReportEmployee"
        Me.lblReportEmployee.Size = New System.Drawing.Size(149, 27)
        Me.lblReportEmployee.TabIndex = 4
        Me.lblReportEmployee.Text = "كود أو اسم الموظف"
        Me.lblReportEmployee.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'dtpReportTo
        '
        Me.dtpReportTo.CustomFormat = "yyyy/MM/dd HH:mm:ss"
        Me.dtpReportTo.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtpReportTo.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpReportTo.Location = New System.Drawing.Point(585, 13)
        Me.dtpReportTo.Name = "dtpReportTo"
        Me.dtpReportTo.Size = New System.Drawing.Size(217, 26)
        Me.dtpReportTo.TabIndex = 3
        '
        'lblReportTo
        '
        Me.lblReportTo.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblReportTo.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblReportTo.ForeColor = System.Drawing.Color.White
        Me.lblReportTo.Location = New System.Drawing.Point(808, 12)
        Me.lblReportTo.Name = "lblReportTo"
        Me.lblReportTo.Size = New System.Drawing.Size(56, 28)
        Me.lblReportTo.TabIndex = 2
        Me.lblReportTo.Text = "إلى"
        Me.lblReportTo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'dtpReportFrom
        '
        Me.dtpReportFrom.CustomFormat = "yyyy/MM/dd HH:mm:ss"
        Me.dtpReportFrom.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtpReportFrom.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpReportFrom.Location = New System.Drawing.Point(875, 14)
        Me.dtpReportFrom.Name = "dtpReportFrom"
        Me.dtpReportFrom.Size = New System.Drawing.Size(217, 26)
        Me.dtpReportFrom.TabIndex = 1
        '
        'lblReportFrom
        '
        Me.lblReportFrom.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblReportFrom.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblReportFrom.ForeColor = System.Drawing.Color.White
        Me.lblReportFrom.Location = New System.Drawing.Point(1093, 14)
        Me.lblReportFrom.Name = "lblReportFrom"
        Me.lblReportFrom.Size = New System.Drawing.Size(56, 28)
        Me.lblReportFrom.TabIndex = 0
        Me.lblReportFrom.Text = "من"
        Me.lblReportFrom.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pnlBottom
        '
        Me.pnlBottom.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlBottom.Controls.Add(Me.btnClose)
        Me.pnlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlBottom.Location = New System.Drawing.Point(0, 758)
        Me.pnlBottom.Name = "pnlBottom"
        Me.pnlBottom.Size = New System.Drawing.Size(1176, 52)
        Me.pnlBottom.TabIndex = 2
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(10, 8)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(98, 32)
        Me.btnClose.TabIndex = 0
        Me.btnClose.Text = "إغلاق"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'frmEmployeeAttendance
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1176, 810)
        Me.Controls.Add(Me.tabMain)
        Me.Controls.Add(Me.pnlBottom)
        Me.Controls.Add(Me.lblTitle)
        Me.MinimumSize = New System.Drawing.Size(1052, 760)
        Me.Name = "frmEmployeeAttendance"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "الحضور والانصراف"
        Me.tabMain.ResumeLayout(False)
        Me.tabCheckIn.ResumeLayout(False)
        CType(Me.dgvCheckIn, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlCheckInBottom.ResumeLayout(False)
        Me.pnlCheckInTop.ResumeLayout(False)
        Me.pnlCheckInTop.PerformLayout()
        Me.tabCheckOut.ResumeLayout(False)
        CType(Me.dgvCheckOut, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlCheckOutBottom.ResumeLayout(False)
        Me.pnlCheckOutTop.ResumeLayout(False)
        Me.pnlCheckOutTop.PerformLayout()
        Me.tabReport.ResumeLayout(False)
        CType(Me.dgvReport, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlReportBottom.ResumeLayout(False)
        Me.pnlReportTop.ResumeLayout(False)
        Me.pnlReportTop.PerformLayout()
        Me.pnlBottom.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents lblTitle As Label
    Friend WithEvents tabMain As TabControl
    Friend WithEvents tabCheckIn As TabPage
    Friend WithEvents pnlCheckInTop As Panel
    Friend WithEvents txtCheckInCode As TextBox
    Friend WithEvents lblCheckInCode As Label
    Friend WithEvents lblCheckInHint As Label
    Friend WithEvents lblCheckInStatus As Label
    Friend WithEvents btnRefreshCheckIn As Button
    Friend WithEvents dgvCheckIn As DataGridView
    Friend WithEvents pnlCheckInBottom As Panel
    Friend WithEvents lblCheckInCount As Label
    Friend WithEvents tabCheckOut As TabPage
    Friend WithEvents pnlCheckOutBottom As Panel
    Friend WithEvents lblCheckOutCount As Label
    Friend WithEvents dgvCheckOut As DataGridView
    Friend WithEvents pnlCheckOutTop As Panel
    Friend WithEvents btnRefreshCheckOut As Button
    Friend WithEvents lblCheckOutStatus As Label
    Friend WithEvents lblCheckOutHint As Label
    Friend WithEvents txtCheckOutCode As TextBox
    Friend WithEvents lblCheckOutCode As Label
    Friend WithEvents tabReport As TabPage
    Friend WithEvents pnlReportBottom As Panel
    Friend WithEvents lblReportSummary As Label
    Friend WithEvents dgvReport As DataGridView
    Friend WithEvents pnlReportTop As Panel
    Friend WithEvents btnReportExportExcel As Button
    Friend WithEvents btnReportRefresh As Button
    Friend WithEvents btnReportSearch As Button
    Friend WithEvents rdoReportSpecificEmployee As RadioButton
    Friend WithEvents rdoReportAllEmployees As RadioButton
    Friend WithEvents txtReportEmployee As TextBox
    Friend WithEvents lblReportEmployee As Label
    Friend WithEvents dtpReportTo As DateTimePicker
    Friend WithEvents lblReportTo As Label
    Friend WithEvents dtpReportFrom As DateTimePicker
    Friend WithEvents lblReportFrom As Label
    Friend WithEvents pnlBottom As Panel
    Friend WithEvents btnClose As Button
    Friend WithEvents colCheckInId As DataGridViewTextBoxColumn
    Friend WithEvents colCheckInEmployeeId As DataGridViewTextBoxColumn
    Friend WithEvents colCheckInEmployeeCode As DataGridViewTextBoxColumn
    Friend WithEvents colCheckInEmployeeName As DataGridViewTextBoxColumn
    Friend WithEvents colCheckInJobTitle As DataGridViewTextBoxColumn
    Friend WithEvents colCheckInDate As DataGridViewTextBoxColumn
    Friend WithEvents colCheckInTime As DataGridViewTextBoxColumn
    Friend WithEvents colCheckInBy As DataGridViewTextBoxColumn
    Friend WithEvents colOpenAttendanceId As DataGridViewTextBoxColumn
    Friend WithEvents colOpenEmployeeId As DataGridViewTextBoxColumn
    Friend WithEvents colOpenEmployeeCode As DataGridViewTextBoxColumn
    Friend WithEvents colOpenEmployeeName As DataGridViewTextBoxColumn
    Friend WithEvents colOpenJobTitle As DataGridViewTextBoxColumn
    Friend WithEvents colOpenWorkDate As DataGridViewTextBoxColumn
    Friend WithEvents colOpenCheckInTime As DataGridViewTextBoxColumn
    Friend WithEvents colOpenDuration As DataGridViewTextBoxColumn
    Friend WithEvents colReportAttendanceId As DataGridViewTextBoxColumn
    Friend WithEvents colReportEmployeeCode As DataGridViewTextBoxColumn
    Friend WithEvents colReportEmployeeName As DataGridViewTextBoxColumn
    Friend WithEvents colReportJobTitle As DataGridViewTextBoxColumn
    Friend WithEvents colReportWorkDate As DataGridViewTextBoxColumn
    Friend WithEvents colReportCheckIn As DataGridViewTextBoxColumn
    Friend WithEvents colReportCheckOut As DataGridViewTextBoxColumn
    Friend WithEvents colReportDuration As DataGridViewTextBoxColumn
    Friend WithEvents colReportStatus As DataGridViewTextBoxColumn
End Class
