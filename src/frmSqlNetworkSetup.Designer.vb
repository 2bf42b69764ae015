<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSqlNetworkSetup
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
        Me.pnlHeader = New System.Windows.Forms.Panel()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.pnlBody = New System.Windows.Forms.Panel()
        Me.lblInstances = New System.Windows.Forms.Label()
        Me.dgvInstances = New System.Windows.Forms.DataGridView()
        Me.colInstance = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colInstanceId = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colTcp = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colPort = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDynamic = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colService = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.lblPort = New System.Windows.Forms.Label()
        Me.numPort = New System.Windows.Forms.NumericUpDown()
        Me.chkFirewall = New System.Windows.Forms.CheckBox()
        Me.chkBrowser = New System.Windows.Forms.CheckBox()
        Me.chkRestart = New System.Windows.Forms.CheckBox()
        Me.lblClientHint = New System.Windows.Forms.Label()
        Me.txtLog = New System.Windows.Forms.TextBox()
        Me.pnlButtons = New System.Windows.Forms.Panel()
        Me.btnApply = New System.Windows.Forms.Button()
        Me.btnCopy = New System.Windows.Forms.Button()
        Me.btnRefresh = New System.Windows.Forms.Button()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.pnlHeader.SuspendLayout()
        Me.pnlBody.SuspendLayout()
        CType(Me.dgvInstances, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numPort, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlHeader
        '
        Me.pnlHeader.BackColor = System.Drawing.Color.DarkSlateGray
        Me.pnlHeader.Controls.Add(Me.lblTitle)
        Me.pnlHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlHeader.Location = New System.Drawing.Point(0, 0)
        Me.pnlHeader.Name = "pnlHeader"
        Me.pnlHeader.Size = New System.Drawing.Size(760, 56)
        Me.pnlHeader.TabIndex = 0
        '
        'lblTitle
        '
        Me.lblTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTitle.Font = New System.Drawing.Font("Tahoma", 14.0!, System.Drawing.FontStyle.Bold)
        Me.lblTitle.ForeColor = System.Drawing.Color.White
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Text = "فتح SQL Server للشبكة — جهاز السيرفر"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pnlBody
        '
        Me.pnlBody.BackColor = System.Drawing.Color.WhiteSmoke
        Me.pnlBody.Controls.Add(Me.lblInstances)
        Me.pnlBody.Controls.Add(Me.dgvInstances)
        Me.pnlBody.Controls.Add(Me.lblPort)
        Me.pnlBody.Controls.Add(Me.numPort)
        Me.pnlBody.Controls.Add(Me.chkFirewall)
        Me.pnlBody.Controls.Add(Me.chkBrowser)
        Me.pnlBody.Controls.Add(Me.chkRestart)
        Me.pnlBody.Controls.Add(Me.lblClientHint)
        Me.pnlBody.Controls.Add(Me.txtLog)
        Me.pnlBody.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlBody.Location = New System.Drawing.Point(0, 56)
        Me.pnlBody.Name = "pnlBody"
        Me.pnlBody.Size = New System.Drawing.Size(760, 486)
        Me.pnlBody.TabIndex = 1
        '
        'lblInstances
        '
        Me.lblInstances.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblInstances.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.lblInstances.Location = New System.Drawing.Point(16, 10)
        Me.lblInstances.Name = "lblInstances"
        Me.lblInstances.Size = New System.Drawing.Size(728, 22)
        Me.lblInstances.Text = "SQL Server المتثبت على الجهاز ده — اختار اللي البرنامج شغال عليه:"
        '
        'dgvInstances
        '
        Me.dgvInstances.AllowUserToAddRows = False
        Me.dgvInstances.AllowUserToDeleteRows = False
        Me.dgvInstances.AllowUserToResizeRows = False
        Me.dgvInstances.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvInstances.BackgroundColor = System.Drawing.Color.White
        Me.dgvInstances.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvInstances.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colInstance, Me.colInstanceId, Me.colTcp, Me.colPort, Me.colDynamic, Me.colService})
        Me.dgvInstances.Font = New System.Drawing.Font("Tahoma", 9.75!)
        Me.dgvInstances.Location = New System.Drawing.Point(16, 34)
        Me.dgvInstances.MultiSelect = False
        Me.dgvInstances.Name = "dgvInstances"
        Me.dgvInstances.ReadOnly = True
        Me.dgvInstances.RowHeadersVisible = False
        Me.dgvInstances.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvInstances.Size = New System.Drawing.Size(728, 120)
        Me.dgvInstances.TabIndex = 1
        '
        'colInstance
        '
        Me.colInstance.HeaderText = "الاسم"
        Me.colInstance.Name = "colInstance"
        Me.colInstance.ReadOnly = True
        '
        'colInstanceId
        '
        Me.colInstanceId.HeaderText = "الإصدار (Instance ID)"
        Me.colInstanceId.Name = "colInstanceId"
        Me.colInstanceId.ReadOnly = True
        '
        'colTcp
        '
        Me.colTcp.FillWeight = 50.0!
        Me.colTcp.HeaderText = "TCP"
        Me.colTcp.Name = "colTcp"
        Me.colTcp.ReadOnly = True
        '
        'colPort
        '
        Me.colPort.FillWeight = 60.0!
        Me.colPort.HeaderText = "البورت"
        Me.colPort.Name = "colPort"
        Me.colPort.ReadOnly = True
        '
        'colDynamic
        '
        Me.colDynamic.FillWeight = 60.0!
        Me.colDynamic.HeaderText = "بورت متغير"
        Me.colDynamic.Name = "colDynamic"
        Me.colDynamic.ReadOnly = True
        '
        'colService
        '
        Me.colService.FillWeight = 60.0!
        Me.colService.HeaderText = "الخدمة"
        Me.colService.Name = "colService"
        Me.colService.ReadOnly = True
        '
        'lblPort
        '
        Me.lblPort.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblPort.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.lblPort.Location = New System.Drawing.Point(16, 166)
        Me.lblPort.Name = "lblPort"
        Me.lblPort.Size = New System.Drawing.Size(120, 26)
        Me.lblPort.Text = "البورت الثابت"
        Me.lblPort.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'numPort
        '
        Me.numPort.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.numPort.Location = New System.Drawing.Point(140, 166)
        Me.numPort.Maximum = New Decimal(New Integer() {65535, 0, 0, 0})
        Me.numPort.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numPort.Name = "numPort"
        Me.numPort.Size = New System.Drawing.Size(110, 28)
        Me.numPort.TabIndex = 2
        Me.numPort.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.numPort.Value = New Decimal(New Integer() {1435, 0, 0, 0})
        '
        'chkFirewall
        '
        Me.chkFirewall.Checked = True
        Me.chkFirewall.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkFirewall.Font = New System.Drawing.Font("Tahoma", 9.75!)
        Me.chkFirewall.Location = New System.Drawing.Point(16, 200)
        Me.chkFirewall.Name = "chkFirewall"
        Me.chkFirewall.Size = New System.Drawing.Size(728, 24)
        Me.chkFirewall.TabIndex = 3
        Me.chkFirewall.Text = "فتح البورت في الفايروول (TCP) — ومعاه بورت SQL Browser (UDP 1434)"
        '
        'chkBrowser
        '
        Me.chkBrowser.Checked = True
        Me.chkBrowser.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkBrowser.Font = New System.Drawing.Font("Tahoma", 9.75!)
        Me.chkBrowser.Location = New System.Drawing.Point(16, 226)
        Me.chkBrowser.Name = "chkBrowser"
        Me.chkBrowser.Size = New System.Drawing.Size(728, 24)
        Me.chkBrowser.TabIndex = 4
        Me.chkBrowser.Text = "تشغيل خدمة SQL Browser تلقائي (علشان الأجهزة تلاقي السيرفر بالاسم)"
        '
        'chkRestart
        '
        Me.chkRestart.Checked = True
        Me.chkRestart.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkRestart.Font = New System.Drawing.Font("Tahoma", 9.75!)
        Me.chkRestart.Location = New System.Drawing.Point(16, 252)
        Me.chkRestart.Name = "chkRestart"
        Me.chkRestart.Size = New System.Drawing.Size(728, 24)
        Me.chkRestart.TabIndex = 5
        Me.chkRestart.Text = "إعادة تشغيل خدمة SQL بعد التعديل (لازم علشان البورت يشتغل — الأجهزة المتصلة هتفص" &
    "ل ثواني)"
        '
        'lblClientHint
        '
        Me.lblClientHint.BackColor = System.Drawing.Color.FromArgb(CType(CType(232, Byte), Integer), CType(CType(244, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.lblClientHint.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold)
        Me.lblClientHint.ForeColor = System.Drawing.Color.SteelBlue
        Me.lblClientHint.Location = New System.Drawing.Point(16, 282)
        Me.lblClientHint.Name = "lblClientHint"
        Me.lblClientHint.Padding = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.lblClientHint.Size = New System.Drawing.Size(728, 44)
        Me.lblClientHint.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtLog
        '
        Me.txtLog.BackColor = System.Drawing.Color.White
        Me.txtLog.Font = New System.Drawing.Font("Consolas", 9.0!)
        Me.txtLog.Location = New System.Drawing.Point(16, 334)
        Me.txtLog.Multiline = True
        Me.txtLog.Name = "txtLog"
        Me.txtLog.ReadOnly = True
        Me.txtLog.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtLog.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtLog.Size = New System.Drawing.Size(728, 140)
        Me.txtLog.TabIndex = 6
        Me.txtLog.WordWrap = False
        '
        'pnlButtons
        '
        Me.pnlButtons.BackColor = System.Drawing.Color.White
        Me.pnlButtons.Controls.Add(Me.btnApply)
        Me.pnlButtons.Controls.Add(Me.btnCopy)
        Me.pnlButtons.Controls.Add(Me.btnRefresh)
        Me.pnlButtons.Controls.Add(Me.btnClose)
        Me.pnlButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlButtons.Location = New System.Drawing.Point(0, 542)
        Me.pnlButtons.Name = "pnlButtons"
        Me.pnlButtons.Size = New System.Drawing.Size(760, 60)
        Me.pnlButtons.TabIndex = 2
        '
        'btnApply
        '
        Me.btnApply.BackColor = System.Drawing.Color.ForestGreen
        Me.btnApply.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnApply.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.btnApply.ForeColor = System.Drawing.Color.White
        Me.btnApply.Location = New System.Drawing.Point(16, 11)
        Me.btnApply.Name = "btnApply"
        Me.btnApply.Size = New System.Drawing.Size(230, 38)
        Me.btnApply.TabIndex = 0
        Me.btnApply.Text = "تطبيق (يحتاج صلاحية مدير)"
        Me.btnApply.UseVisualStyleBackColor = False
        '
        'btnCopy
        '
        Me.btnCopy.BackColor = System.Drawing.Color.SteelBlue
        Me.btnCopy.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCopy.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.btnCopy.ForeColor = System.Drawing.Color.White
        Me.btnCopy.Location = New System.Drawing.Point(256, 11)
        Me.btnCopy.Name = "btnCopy"
        Me.btnCopy.Size = New System.Drawing.Size(150, 38)
        Me.btnCopy.TabIndex = 1
        Me.btnCopy.Text = "نسخ الأوامر"
        Me.btnCopy.UseVisualStyleBackColor = False
        '
        'btnRefresh
        '
        Me.btnRefresh.BackColor = System.Drawing.Color.SlateGray
        Me.btnRefresh.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRefresh.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.btnRefresh.ForeColor = System.Drawing.Color.White
        Me.btnRefresh.Location = New System.Drawing.Point(416, 11)
        Me.btnRefresh.Name = "btnRefresh"
        Me.btnRefresh.Size = New System.Drawing.Size(120, 38)
        Me.btnRefresh.TabIndex = 2
        Me.btnRefresh.Text = "تحديث"
        Me.btnRefresh.UseVisualStyleBackColor = False
        '
        'btnClose
        '
        Me.btnClose.BackColor = System.Drawing.Color.Firebrick
        Me.btnClose.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnClose.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.btnClose.ForeColor = System.Drawing.Color.White
        Me.btnClose.Location = New System.Drawing.Point(624, 11)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(120, 38)
        Me.btnClose.TabIndex = 3
        Me.btnClose.Text = "إغلاق"
        Me.btnClose.UseVisualStyleBackColor = False
        '
        'frmSqlNetworkSetup
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(760, 602)
        Me.Controls.Add(Me.pnlBody)
        Me.Controls.Add(Me.pnlButtons)
        Me.Controls.Add(Me.pnlHeader)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSqlNetworkSetup"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "فتح SQL Server للشبكة"
        Me.pnlHeader.ResumeLayout(False)
        Me.pnlBody.ResumeLayout(False)
        Me.pnlBody.PerformLayout()
        CType(Me.dgvInstances, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numPort, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlButtons.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents pnlHeader As Panel
    Friend WithEvents lblTitle As Label
    Friend WithEvents pnlBody As Panel
    Friend WithEvents lblInstances As Label
    Friend WithEvents dgvInstances As DataGridView
    Friend WithEvents colInstance As DataGridViewTextBoxColumn
    Friend WithEvents colInstanceId As DataGridViewTextBoxColumn
    Friend WithEvents colTcp As DataGridViewTextBoxColumn
    Friend WithEvents colPort As DataGridViewTextBoxColumn
    Friend WithEvents colDynamic As DataGridViewTextBoxColumn
    Friend WithEvents colService As DataGridViewTextBoxColumn
    Friend WithEvents lblPort As Label
    Friend WithEvents numPort As NumericUpDown
    Friend WithEvents chkFirewall As CheckBox
    Friend WithEvents chkBrowser As CheckBox
    Friend WithEvents chkRestart As CheckBox
    Friend WithEvents lblClientHint As Label
    Friend WithEvents txtLog As TextBox
    Friend WithEvents pnlButtons As Panel
    Friend WithEvents btnApply As Button
    Friend WithEvents btnCopy As Button
    Friend WithEvents btnRefresh As Button
    Friend WithEvents btnClose As Button
End Class
