<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmWhatsAppProtection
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
        Dim dataGridViewCellStyleA As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim dataGridViewCellStyleB As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim dataGridViewCellStyleC As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim dataGridViewCellStyleD As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.pnlHeader = New System.Windows.Forms.Panel()
        Me.lblSubtitle = New System.Windows.Forms.Label()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.tabs = New System.Windows.Forms.TabControl()
        Me.tabSettings = New System.Windows.Forms.TabPage()
        Me.chkEnabled = New System.Windows.Forms.CheckBox()
        Me.lblDailyLimit = New System.Windows.Forms.Label()
        Me.numDailyLimit = New System.Windows.Forms.NumericUpDown()
        Me.lblToday = New System.Windows.Forms.Label()
        Me.lblDelay = New System.Windows.Forms.Label()
        Me.numMinDelay = New System.Windows.Forms.NumericUpDown()
        Me.lblDelayTo = New System.Windows.Forms.Label()
        Me.numMaxDelay = New System.Windows.Forms.NumericUpDown()
        Me.lblDelayUnit = New System.Windows.Forms.Label()
        Me.lblQuiet = New System.Windows.Forms.Label()
        Me.dtpQuietFrom = New System.Windows.Forms.DateTimePicker()
        Me.lblQuietTo = New System.Windows.Forms.Label()
        Me.dtpQuietTo = New System.Windows.Forms.DateTimePicker()
        Me.lblOptOutWords = New System.Windows.Forms.Label()
        Me.txtOptOutWords = New System.Windows.Forms.TextBox()
        Me.lblHint = New System.Windows.Forms.Label()
        Me.btnSaveSettings = New System.Windows.Forms.Button()
        Me.tabOptOut = New System.Windows.Forms.TabPage()
        Me.dgvOptOut = New System.Windows.Forms.DataGridView()
        Me.colOptPhone = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colOptName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colOptAt = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colOptSource = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colOptText = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colOptKey = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.pnlOptOutTools = New System.Windows.Forms.Panel()
        Me.lblAddPhone = New System.Windows.Forms.Label()
        Me.txtAddPhone = New System.Windows.Forms.TextBox()
        Me.btnAddOptOut = New System.Windows.Forms.Button()
        Me.btnRemoveOptOut = New System.Windows.Forms.Button()
        Me.tabLog = New System.Windows.Forms.TabPage()
        Me.dgvLog = New System.Windows.Forms.DataGridView()
        Me.colLogAt = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colLogPhone = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colLogKind = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colLogMethod = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colLogResult = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colLogReason = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colLogPreview = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colLogUser = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colLogDevice = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.pnlLogTools = New System.Windows.Forms.Panel()
        Me.lblLogFrom = New System.Windows.Forms.Label()
        Me.dtpLogFrom = New System.Windows.Forms.DateTimePicker()
        Me.lblLogTo = New System.Windows.Forms.Label()
        Me.dtpLogTo = New System.Windows.Forms.DateTimePicker()
        Me.btnLoadLog = New System.Windows.Forms.Button()
        Me.lblLogSummary = New System.Windows.Forms.Label()
        Me.pnlHeader.SuspendLayout()
        Me.tabs.SuspendLayout()
        Me.tabSettings.SuspendLayout()
        CType(Me.numDailyLimit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numMinDelay, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numMaxDelay, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabOptOut.SuspendLayout()
        CType(Me.dgvOptOut, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlOptOutTools.SuspendLayout()
        Me.tabLog.SuspendLayout()
        CType(Me.dgvLog, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlLogTools.SuspendLayout()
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
        Me.pnlHeader.Size = New System.Drawing.Size(1000, 74)
        Me.pnlHeader.TabIndex = 0
        '
        'lblSubtitle
        '
        Me.lblSubtitle.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblSubtitle.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.lblSubtitle.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.lblSubtitle.Location = New System.Drawing.Point(0, 44)
        Me.lblSubtitle.Name = "lblSubtitle"
        Me.lblSubtitle.Size = New System.Drawing.Size(1000, 24)
        Me.lblSubtitle.TabIndex = 1
        Me.lblSubtitle.Text = "على كل رسائل البرنامج (بيع، عميل جديد، طلبات العملاء، تذكير) ولكل الأجهزة على ال" &
    "قاعدة دي"
        Me.lblSubtitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblTitle
        '
        Me.lblTitle.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblTitle.Font = New System.Drawing.Font("Tahoma", 14.0!, System.Drawing.FontStyle.Bold)
        Me.lblTitle.ForeColor = System.Drawing.Color.White
        Me.lblTitle.Location = New System.Drawing.Point(0, 0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(1000, 44)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "الحماية من حظر رقم الواتساب"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'tabs
        '
        Me.tabs.Controls.Add(Me.tabSettings)
        Me.tabs.Controls.Add(Me.tabOptOut)
        Me.tabs.Controls.Add(Me.tabLog)
        Me.tabs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabs.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.tabs.Location = New System.Drawing.Point(0, 74)
        Me.tabs.Name = "tabs"
        Me.tabs.RightToLeftLayout = True
        Me.tabs.SelectedIndex = 0
        Me.tabs.Size = New System.Drawing.Size(1000, 526)
        Me.tabs.TabIndex = 1
        '
        'tabSettings
        '
        Me.tabSettings.BackColor = System.Drawing.Color.WhiteSmoke
        Me.tabSettings.Controls.Add(Me.chkEnabled)
        Me.tabSettings.Controls.Add(Me.lblDailyLimit)
        Me.tabSettings.Controls.Add(Me.numDailyLimit)
        Me.tabSettings.Controls.Add(Me.lblToday)
        Me.tabSettings.Controls.Add(Me.lblDelay)
        Me.tabSettings.Controls.Add(Me.numMinDelay)
        Me.tabSettings.Controls.Add(Me.lblDelayTo)
        Me.tabSettings.Controls.Add(Me.numMaxDelay)
        Me.tabSettings.Controls.Add(Me.lblDelayUnit)
        Me.tabSettings.Controls.Add(Me.lblQuiet)
        Me.tabSettings.Controls.Add(Me.dtpQuietFrom)
        Me.tabSettings.Controls.Add(Me.lblQuietTo)
        Me.tabSettings.Controls.Add(Me.dtpQuietTo)
        Me.tabSettings.Controls.Add(Me.lblOptOutWords)
        Me.tabSettings.Controls.Add(Me.txtOptOutWords)
        Me.tabSettings.Controls.Add(Me.lblHint)
        Me.tabSettings.Controls.Add(Me.btnSaveSettings)
        Me.tabSettings.Location = New System.Drawing.Point(4, 30)
        Me.tabSettings.Name = "tabSettings"
        Me.tabSettings.Size = New System.Drawing.Size(992, 492)
        Me.tabSettings.TabIndex = 0
        Me.tabSettings.Text = "الإعدادات"
        '
        'chkEnabled
        '
        Me.chkEnabled.Location = New System.Drawing.Point(560, 20)
        Me.chkEnabled.Name = "chkEnabled"
        Me.chkEnabled.Size = New System.Drawing.Size(410, 28)
        Me.chkEnabled.TabIndex = 0
        Me.chkEnabled.Text = "تشغيل الحماية (الحد اليومي + الهدوء + المهلة العشوائية)"
        '
        'lblDailyLimit
        '
        Me.lblDailyLimit.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.lblDailyLimit.Location = New System.Drawing.Point(690, 70)
        Me.lblDailyLimit.Name = "lblDailyLimit"
        Me.lblDailyLimit.Size = New System.Drawing.Size(280, 28)
        Me.lblDailyLimit.TabIndex = 20
        Me.lblDailyLimit.Text = "أقصى عدد رسائل في اليوم"
        Me.lblDailyLimit.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'numDailyLimit
        '
        Me.numDailyLimit.Location = New System.Drawing.Point(560, 70)
        Me.numDailyLimit.Maximum = New Decimal(New Integer() {5000, 0, 0, 0})
        Me.numDailyLimit.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numDailyLimit.Name = "numDailyLimit"
        Me.numDailyLimit.Size = New System.Drawing.Size(120, 28)
        Me.numDailyLimit.TabIndex = 1
        Me.numDailyLimit.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.numDailyLimit.Value = New Decimal(New Integer() {150, 0, 0, 0})
        '
        'lblToday
        '
        Me.lblToday.ForeColor = System.Drawing.Color.RoyalBlue
        Me.lblToday.Location = New System.Drawing.Point(250, 70)
        Me.lblToday.Name = "lblToday"
        Me.lblToday.Size = New System.Drawing.Size(300, 28)
        Me.lblToday.TabIndex = 21
        Me.lblToday.Text = "اتبعت النهارده: 0"
        Me.lblToday.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblDelay
        '
        Me.lblDelay.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.lblDelay.Location = New System.Drawing.Point(690, 120)
        Me.lblDelay.Name = "lblDelay"
        Me.lblDelay.Size = New System.Drawing.Size(280, 28)
        Me.lblDelay.TabIndex = 22
        Me.lblDelay.Text = "مهلة عشوائية بين الرسائل من"
        Me.lblDelay.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'numMinDelay
        '
        Me.numMinDelay.Location = New System.Drawing.Point(600, 120)
        Me.numMinDelay.Maximum = New Decimal(New Integer() {120, 0, 0, 0})
        Me.numMinDelay.Name = "numMinDelay"
        Me.numMinDelay.Size = New System.Drawing.Size(80, 28)
        Me.numMinDelay.TabIndex = 2
        Me.numMinDelay.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.numMinDelay.Value = New Decimal(New Integer() {4, 0, 0, 0})
        '
        'lblDelayTo
        '
        Me.lblDelayTo.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.lblDelayTo.Location = New System.Drawing.Point(550, 120)
        Me.lblDelayTo.Name = "lblDelayTo"
        Me.lblDelayTo.Size = New System.Drawing.Size(45, 28)
        Me.lblDelayTo.TabIndex = 23
        Me.lblDelayTo.Text = "إلى"
        Me.lblDelayTo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'numMaxDelay
        '
        Me.numMaxDelay.Location = New System.Drawing.Point(465, 120)
        Me.numMaxDelay.Maximum = New Decimal(New Integer() {300, 0, 0, 0})
        Me.numMaxDelay.Name = "numMaxDelay"
        Me.numMaxDelay.Size = New System.Drawing.Size(80, 28)
        Me.numMaxDelay.TabIndex = 3
        Me.numMaxDelay.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.numMaxDelay.Value = New Decimal(New Integer() {12, 0, 0, 0})
        '
        'lblDelayUnit
        '
        Me.lblDelayUnit.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.lblDelayUnit.Location = New System.Drawing.Point(380, 120)
        Me.lblDelayUnit.Name = "lblDelayUnit"
        Me.lblDelayUnit.Size = New System.Drawing.Size(80, 28)
        Me.lblDelayUnit.TabIndex = 24
        Me.lblDelayUnit.Text = "ثانية"
        Me.lblDelayUnit.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblQuiet
        '
        Me.lblQuiet.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.lblQuiet.Location = New System.Drawing.Point(690, 170)
        Me.lblQuiet.Name = "lblQuiet"
        Me.lblQuiet.Size = New System.Drawing.Size(280, 28)
        Me.lblQuiet.TabIndex = 25
        Me.lblQuiet.Text = "ما تبعتش رسائل تلقائية من الساعة"
        Me.lblQuiet.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'dtpQuietFrom
        '
        Me.dtpQuietFrom.CustomFormat = "HH:mm"
        Me.dtpQuietFrom.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpQuietFrom.Location = New System.Drawing.Point(580, 170)
        Me.dtpQuietFrom.Name = "dtpQuietFrom"
        Me.dtpQuietFrom.ShowUpDown = True
        Me.dtpQuietFrom.Size = New System.Drawing.Size(100, 28)
        Me.dtpQuietFrom.TabIndex = 4
        '
        'lblQuietTo
        '
        Me.lblQuietTo.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.lblQuietTo.Location = New System.Drawing.Point(500, 170)
        Me.lblQuietTo.Name = "lblQuietTo"
        Me.lblQuietTo.Size = New System.Drawing.Size(75, 28)
        Me.lblQuietTo.TabIndex = 26
        Me.lblQuietTo.Text = "للساعة"
        Me.lblQuietTo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'dtpQuietTo
        '
        Me.dtpQuietTo.CustomFormat = "HH:mm"
        Me.dtpQuietTo.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpQuietTo.Location = New System.Drawing.Point(395, 170)
        Me.dtpQuietTo.Name = "dtpQuietTo"
        Me.dtpQuietTo.ShowUpDown = True
        Me.dtpQuietTo.Size = New System.Drawing.Size(100, 28)
        Me.dtpQuietTo.TabIndex = 5
        '
        'lblOptOutWords
        '
        Me.lblOptOutWords.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.lblOptOutWords.Location = New System.Drawing.Point(690, 220)
        Me.lblOptOutWords.Name = "lblOptOutWords"
        Me.lblOptOutWords.Size = New System.Drawing.Size(280, 28)
        Me.lblOptOutWords.TabIndex = 27
        Me.lblOptOutWords.Text = "كلمات إيقاف الرسائل (العميل يكتبها)"
        Me.lblOptOutWords.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtOptOutWords
        '
        Me.txtOptOutWords.Location = New System.Drawing.Point(250, 220)
        Me.txtOptOutWords.Name = "txtOptOutWords"
        Me.txtOptOutWords.Size = New System.Drawing.Size(430, 28)
        Me.txtOptOutWords.TabIndex = 6
        '
        'lblHint
        '
        Me.lblHint.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.lblHint.ForeColor = System.Drawing.Color.DimGray
        Me.lblHint.Location = New System.Drawing.Point(250, 265)
        Me.lblHint.Name = "lblHint"
        Me.lblHint.Size = New System.Drawing.Size(720, 150)
        Me.lblHint.TabIndex = 28
        Me.lblHint.Text = "• الرسائل اللي اتأجلت بسبب الهدوء أو الحد اليومي بتفضل في طلبات العملاء ""وصل"" وب" &
    "تتبعت لما يبقى مسموح." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "• رسالة الاختبار والإرسال اليدوي مش عليهم حد و" &
    "لا هدوء، بس بيتسجلوا." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "• الرسائل التلقائية بيتضاف في آخرها: ""لإيقا" &
    "ف الرسائل اكتب: إيقاف""، واللي يكتبها ما يجيلوش رسائل تانية." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "• ابدأ بحد ق" &
    "ليل للرقم الجديد (50 مثلًا) وزوّده تدريجيًا."
        '
        'btnSaveSettings
        '
        Me.btnSaveSettings.BackColor = System.Drawing.Color.ForestGreen
        Me.btnSaveSettings.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSaveSettings.ForeColor = System.Drawing.Color.White
        Me.btnSaveSettings.Location = New System.Drawing.Point(780, 430)
        Me.btnSaveSettings.Name = "btnSaveSettings"
        Me.btnSaveSettings.Size = New System.Drawing.Size(190, 40)
        Me.btnSaveSettings.TabIndex = 7
        Me.btnSaveSettings.Text = "حفظ الإعدادات"
        Me.btnSaveSettings.UseVisualStyleBackColor = False
        '
        'tabOptOut
        '
        Me.tabOptOut.Controls.Add(Me.dgvOptOut)
        Me.tabOptOut.Controls.Add(Me.pnlOptOutTools)
        Me.tabOptOut.Location = New System.Drawing.Point(4, 30)
        Me.tabOptOut.Name = "tabOptOut"
        Me.tabOptOut.Size = New System.Drawing.Size(992, 492)
        Me.tabOptOut.TabIndex = 1
        Me.tabOptOut.Text = "أرقام موقوف عنها الرسائل"
        '
        'dgvOptOut
        '
        Me.dgvOptOut.AllowUserToAddRows = False
        Me.dgvOptOut.AllowUserToDeleteRows = False
        Me.dgvOptOut.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvOptOut.BackgroundColor = System.Drawing.Color.White
        dataGridViewCellStyleA.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        dataGridViewCellStyleA.BackColor = System.Drawing.Color.DarkSlateGray
        dataGridViewCellStyleA.ForeColor = System.Drawing.Color.White
        dataGridViewCellStyleA.SelectionBackColor = System.Drawing.Color.DarkSlateGray
        Me.dgvOptOut.ColumnHeadersDefaultCellStyle = dataGridViewCellStyleA
        Me.dgvOptOut.ColumnHeadersHeight = 34
        Me.dgvOptOut.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colOptPhone, Me.colOptName, Me.colOptAt, Me.colOptSource, Me.colOptText, Me.colOptKey})
        dataGridViewCellStyleB.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        dataGridViewCellStyleB.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        dataGridViewCellStyleB.SelectionBackColor = System.Drawing.Color.LightSteelBlue
        dataGridViewCellStyleB.SelectionForeColor = System.Drawing.Color.Black
        Me.dgvOptOut.DefaultCellStyle = dataGridViewCellStyleB
        Me.dgvOptOut.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvOptOut.EnableHeadersVisualStyles = False
        Me.dgvOptOut.Location = New System.Drawing.Point(0, 56)
        Me.dgvOptOut.MultiSelect = False
        Me.dgvOptOut.Name = "dgvOptOut"
        Me.dgvOptOut.ReadOnly = True
        Me.dgvOptOut.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.dgvOptOut.RowHeadersVisible = False
        Me.dgvOptOut.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvOptOut.Size = New System.Drawing.Size(992, 436)
        Me.dgvOptOut.TabIndex = 1
        '
        'colOptPhone
        '
        Me.colOptPhone.HeaderText = "الموبايل"
        Me.colOptPhone.Name = "colOptPhone"
        Me.colOptPhone.ReadOnly = True
        '
        'colOptName
        '
        Me.colOptName.HeaderText = "الاسم"
        Me.colOptName.Name = "colOptName"
        Me.colOptName.ReadOnly = True
        '
        'colOptAt
        '
        Me.colOptAt.HeaderText = "من إمتى"
        Me.colOptAt.Name = "colOptAt"
        Me.colOptAt.ReadOnly = True
        '
        'colOptSource
        '
        Me.colOptSource.HeaderText = "إزاي"
        Me.colOptSource.Name = "colOptSource"
        Me.colOptSource.ReadOnly = True
        '
        'colOptText
        '
        Me.colOptText.FillWeight = 140.0!
        Me.colOptText.HeaderText = "اللي كتبه"
        Me.colOptText.Name = "colOptText"
        Me.colOptText.ReadOnly = True
        '
        'colOptKey
        '
        Me.colOptKey.HeaderText = "Key"
        Me.colOptKey.Name = "colOptKey"
        Me.colOptKey.ReadOnly = True
        Me.colOptKey.Visible = False
        '
        'pnlOptOutTools
        '
        Me.pnlOptOutTools.BackColor = System.Drawing.Color.WhiteSmoke
        Me.pnlOptOutTools.Controls.Add(Me.lblAddPhone)
        Me.pnlOptOutTools.Controls.Add(Me.txtAddPhone)
        Me.pnlOptOutTools.Controls.Add(Me.btnAddOptOut)
        Me.pnlOptOutTools.Controls.Add(Me.btnRemoveOptOut)
        Me.pnlOptOutTools.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlOptOutTools.Location = New System.Drawing.Point(0, 0)
        Me.pnlOptOutTools.Name = "pnlOptOutTools"
        Me.pnlOptOutTools.Size = New System.Drawing.Size(992, 56)
        Me.pnlOptOutTools.TabIndex = 0
        '
        'lblAddPhone
        '
        Me.lblAddPhone.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.lblAddPhone.Location = New System.Drawing.Point(840, 14)
        Me.lblAddPhone.Name = "lblAddPhone"
        Me.lblAddPhone.Size = New System.Drawing.Size(140, 28)
        Me.lblAddPhone.TabIndex = 10
        Me.lblAddPhone.Text = "إيقاف رقم يدويًا"
        Me.lblAddPhone.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtAddPhone
        '
        Me.txtAddPhone.Location = New System.Drawing.Point(660, 14)
        Me.txtAddPhone.Name = "txtAddPhone"
        Me.txtAddPhone.Size = New System.Drawing.Size(175, 28)
        Me.txtAddPhone.TabIndex = 0
        Me.txtAddPhone.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'btnAddOptOut
        '
        Me.btnAddOptOut.BackColor = System.Drawing.Color.Firebrick
        Me.btnAddOptOut.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAddOptOut.ForeColor = System.Drawing.Color.White
        Me.btnAddOptOut.Location = New System.Drawing.Point(520, 12)
        Me.btnAddOptOut.Name = "btnAddOptOut"
        Me.btnAddOptOut.Size = New System.Drawing.Size(130, 32)
        Me.btnAddOptOut.TabIndex = 1
        Me.btnAddOptOut.Text = "إيقاف"
        Me.btnAddOptOut.UseVisualStyleBackColor = False
        '
        'btnRemoveOptOut
        '
        Me.btnRemoveOptOut.BackColor = System.Drawing.Color.SeaGreen
        Me.btnRemoveOptOut.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRemoveOptOut.ForeColor = System.Drawing.Color.White
        Me.btnRemoveOptOut.Location = New System.Drawing.Point(12, 12)
        Me.btnRemoveOptOut.Name = "btnRemoveOptOut"
        Me.btnRemoveOptOut.Size = New System.Drawing.Size(240, 32)
        Me.btnRemoveOptOut.TabIndex = 2
        Me.btnRemoveOptOut.Text = "رجّع الرسائل للرقم المحدد"
        Me.btnRemoveOptOut.UseVisualStyleBackColor = False
        '
        'tabLog
        '
        Me.tabLog.Controls.Add(Me.dgvLog)
        Me.tabLog.Controls.Add(Me.pnlLogTools)
        Me.tabLog.Location = New System.Drawing.Point(4, 30)
        Me.tabLog.Name = "tabLog"
        Me.tabLog.Size = New System.Drawing.Size(992, 492)
        Me.tabLog.TabIndex = 2
        Me.tabLog.Text = "سجل الإرسال"
        '
        'dgvLog
        '
        Me.dgvLog.AllowUserToAddRows = False
        Me.dgvLog.AllowUserToDeleteRows = False
        Me.dgvLog.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvLog.BackgroundColor = System.Drawing.Color.White
        dataGridViewCellStyleC.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        dataGridViewCellStyleC.BackColor = System.Drawing.Color.DarkSlateGray
        dataGridViewCellStyleC.ForeColor = System.Drawing.Color.White
        dataGridViewCellStyleC.SelectionBackColor = System.Drawing.Color.DarkSlateGray
        Me.dgvLog.ColumnHeadersDefaultCellStyle = dataGridViewCellStyleC
        Me.dgvLog.ColumnHeadersHeight = 34
        Me.dgvLog.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colLogAt, Me.colLogPhone, Me.colLogKind, Me.colLogMethod, Me.colLogResult, Me.colLogReason, Me.colLogPreview, Me.colLogUser, Me.colLogDevice})
        dataGridViewCellStyleD.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        dataGridViewCellStyleD.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        dataGridViewCellStyleD.SelectionBackColor = System.Drawing.Color.LightSteelBlue
        dataGridViewCellStyleD.SelectionForeColor = System.Drawing.Color.Black
        Me.dgvLog.DefaultCellStyle = dataGridViewCellStyleD
        Me.dgvLog.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvLog.EnableHeadersVisualStyles = False
        Me.dgvLog.Location = New System.Drawing.Point(0, 56)
        Me.dgvLog.MultiSelect = False
        Me.dgvLog.Name = "dgvLog"
        Me.dgvLog.ReadOnly = True
        Me.dgvLog.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.dgvLog.RowHeadersVisible = False
        Me.dgvLog.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvLog.Size = New System.Drawing.Size(992, 436)
        Me.dgvLog.TabIndex = 1
        '
        'colLogAt
        '
        Me.colLogAt.FillWeight = 80.0!
        Me.colLogAt.HeaderText = "الوقت"
        Me.colLogAt.Name = "colLogAt"
        Me.colLogAt.ReadOnly = True
        '
        'colLogPhone
        '
        Me.colLogPhone.FillWeight = 75.0!
        Me.colLogPhone.HeaderText = "الموبايل"
        Me.colLogPhone.Name = "colLogPhone"
        Me.colLogPhone.ReadOnly = True
        '
        'colLogKind
        '
        Me.colLogKind.FillWeight = 65.0!
        Me.colLogKind.HeaderText = "النوع"
        Me.colLogKind.Name = "colLogKind"
        Me.colLogKind.ReadOnly = True
        '
        'colLogMethod
        '
        Me.colLogMethod.FillWeight = 60.0!
        Me.colLogMethod.HeaderText = "الطريقة"
        Me.colLogMethod.Name = "colLogMethod"
        Me.colLogMethod.ReadOnly = True
        '
        'colLogResult
        '
        Me.colLogResult.FillWeight = 60.0!
        Me.colLogResult.HeaderText = "النتيجة"
        Me.colLogResult.Name = "colLogResult"
        Me.colLogResult.ReadOnly = True
        '
        'colLogReason
        '
        Me.colLogReason.FillWeight = 110.0!
        Me.colLogReason.HeaderText = "السبب"
        Me.colLogReason.Name = "colLogReason"
        Me.colLogReason.ReadOnly = True
        '
        'colLogPreview
        '
        Me.colLogPreview.FillWeight = 160.0!
        Me.colLogPreview.HeaderText = "أول الرسالة"
        Me.colLogPreview.Name = "colLogPreview"
        Me.colLogPreview.ReadOnly = True
        '
        'colLogUser
        '
        Me.colLogUser.FillWeight = 55.0!
        Me.colLogUser.HeaderText = "المستخدم"
        Me.colLogUser.Name = "colLogUser"
        Me.colLogUser.ReadOnly = True
        '
        'colLogDevice
        '
        Me.colLogDevice.FillWeight = 60.0!
        Me.colLogDevice.HeaderText = "الجهاز"
        Me.colLogDevice.Name = "colLogDevice"
        Me.colLogDevice.ReadOnly = True
        '
        'pnlLogTools
        '
        Me.pnlLogTools.BackColor = System.Drawing.Color.WhiteSmoke
        Me.pnlLogTools.Controls.Add(Me.lblLogFrom)
        Me.pnlLogTools.Controls.Add(Me.dtpLogFrom)
        Me.pnlLogTools.Controls.Add(Me.lblLogTo)
        Me.pnlLogTools.Controls.Add(Me.dtpLogTo)
        Me.pnlLogTools.Controls.Add(Me.btnLoadLog)
        Me.pnlLogTools.Controls.Add(Me.lblLogSummary)
        Me.pnlLogTools.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlLogTools.Location = New System.Drawing.Point(0, 0)
        Me.pnlLogTools.Name = "pnlLogTools"
        Me.pnlLogTools.Size = New System.Drawing.Size(992, 56)
        Me.pnlLogTools.TabIndex = 0
        '
        'lblLogFrom
        '
        Me.lblLogFrom.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.lblLogFrom.Location = New System.Drawing.Point(920, 14)
        Me.lblLogFrom.Name = "lblLogFrom"
        Me.lblLogFrom.Size = New System.Drawing.Size(60, 28)
        Me.lblLogFrom.TabIndex = 10
        Me.lblLogFrom.Text = "من"
        Me.lblLogFrom.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'dtpLogFrom
        '
        Me.dtpLogFrom.CustomFormat = "dd/MM/yyyy"
        Me.dtpLogFrom.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpLogFrom.Location = New System.Drawing.Point(775, 14)
        Me.dtpLogFrom.Name = "dtpLogFrom"
        Me.dtpLogFrom.Size = New System.Drawing.Size(140, 28)
        Me.dtpLogFrom.TabIndex = 0
        '
        'lblLogTo
        '
        Me.lblLogTo.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.lblLogTo.Location = New System.Drawing.Point(715, 14)
        Me.lblLogTo.Name = "lblLogTo"
        Me.lblLogTo.Size = New System.Drawing.Size(55, 28)
        Me.lblLogTo.TabIndex = 11
        Me.lblLogTo.Text = "إلى"
        Me.lblLogTo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'dtpLogTo
        '
        Me.dtpLogTo.CustomFormat = "dd/MM/yyyy"
        Me.dtpLogTo.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpLogTo.Location = New System.Drawing.Point(570, 14)
        Me.dtpLogTo.Name = "dtpLogTo"
        Me.dtpLogTo.Size = New System.Drawing.Size(140, 28)
        Me.dtpLogTo.TabIndex = 1
        '
        'btnLoadLog
        '
        Me.btnLoadLog.BackColor = System.Drawing.Color.Goldenrod
        Me.btnLoadLog.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnLoadLog.Location = New System.Drawing.Point(440, 12)
        Me.btnLoadLog.Name = "btnLoadLog"
        Me.btnLoadLog.Size = New System.Drawing.Size(120, 32)
        Me.btnLoadLog.TabIndex = 2
        Me.btnLoadLog.Text = "عرض"
        Me.btnLoadLog.UseVisualStyleBackColor = False
        '
        'lblLogSummary
        '
        Me.lblLogSummary.ForeColor = System.Drawing.Color.DimGray
        Me.lblLogSummary.Location = New System.Drawing.Point(12, 14)
        Me.lblLogSummary.Name = "lblLogSummary"
        Me.lblLogSummary.Size = New System.Drawing.Size(420, 28)
        Me.lblLogSummary.TabIndex = 12
        Me.lblLogSummary.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'frmWhatsAppProtection
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(1000, 600)
        Me.Controls.Add(Me.tabs)
        Me.Controls.Add(Me.pnlHeader)
        Me.MinimizeBox = False
        Me.Name = "frmWhatsAppProtection"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "الحماية من الحظر وسجل الإرسال"
        Me.pnlHeader.ResumeLayout(False)
        Me.tabs.ResumeLayout(False)
        Me.tabSettings.ResumeLayout(False)
        Me.tabSettings.PerformLayout()
        CType(Me.numDailyLimit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numMinDelay, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numMaxDelay, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabOptOut.ResumeLayout(False)
        CType(Me.dgvOptOut, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlOptOutTools.ResumeLayout(False)
        Me.pnlOptOutTools.PerformLayout()
        Me.tabLog.ResumeLayout(False)
        CType(Me.dgvLog, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlLogTools.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlHeader As Panel
    Friend WithEvents lblSubtitle As Label
    Friend WithEvents lblTitle As Label
    Friend WithEvents tabs As TabControl
    Friend WithEvents tabSettings As TabPage
    Friend WithEvents chkEnabled As CheckBox
    Friend WithEvents lblDailyLimit As Label
    Friend WithEvents numDailyLimit As NumericUpDown
    Friend WithEvents lblToday As Label
    Friend WithEvents lblDelay As Label
    Friend WithEvents numMinDelay As NumericUpDown
    Friend WithEvents lblDelayTo As Label
    Friend WithEvents numMaxDelay As NumericUpDown
    Friend WithEvents lblDelayUnit As Label
    Friend WithEvents lblQuiet As Label
    Friend WithEvents dtpQuietFrom As DateTimePicker
    Friend WithEvents lblQuietTo As Label
    Friend WithEvents dtpQuietTo As DateTimePicker
    Friend WithEvents lblOptOutWords As Label
    Friend WithEvents txtOptOutWords As TextBox
    Friend WithEvents lblHint As Label
    Friend WithEvents btnSaveSettings As Button
    Friend WithEvents tabOptOut As TabPage
    Friend WithEvents dgvOptOut As DataGridView
    Friend WithEvents colOptPhone As DataGridViewTextBoxColumn
    Friend WithEvents colOptName As DataGridViewTextBoxColumn
    Friend WithEvents colOptAt As DataGridViewTextBoxColumn
    Friend WithEvents colOptSource As DataGridViewTextBoxColumn
    Friend WithEvents colOptText As DataGridViewTextBoxColumn
    Friend WithEvents colOptKey As DataGridViewTextBoxColumn
    Friend WithEvents pnlOptOutTools As Panel
    Friend WithEvents lblAddPhone As Label
    Friend WithEvents txtAddPhone As TextBox
    Friend WithEvents btnAddOptOut As Button
    Friend WithEvents btnRemoveOptOut As Button
    Friend WithEvents tabLog As TabPage
    Friend WithEvents dgvLog As DataGridView
    Friend WithEvents colLogAt As DataGridViewTextBoxColumn
    Friend WithEvents colLogPhone As DataGridViewTextBoxColumn
    Friend WithEvents colLogKind As DataGridViewTextBoxColumn
    Friend WithEvents colLogMethod As DataGridViewTextBoxColumn
    Friend WithEvents colLogResult As DataGridViewTextBoxColumn
    Friend WithEvents colLogReason As DataGridViewTextBoxColumn
    Friend WithEvents colLogPreview As DataGridViewTextBoxColumn
    Friend WithEvents colLogUser As DataGridViewTextBoxColumn
    Friend WithEvents colLogDevice As DataGridViewTextBoxColumn
    Friend WithEvents pnlLogTools As Panel
    Friend WithEvents lblLogFrom As Label
    Friend WithEvents dtpLogFrom As DateTimePicker
    Friend WithEvents lblLogTo As Label
    Friend WithEvents dtpLogTo As DateTimePicker
    Friend WithEvents btnLoadLog As Button
    Friend WithEvents lblLogSummary As Label
End Class
