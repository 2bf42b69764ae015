Partial Public Class frmDataMigrationCenter
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.pnlHeader = New System.Windows.Forms.Panel()
        Me.lblHeaderSubTitle = New System.Windows.Forms.Label()
        Me.lblHeaderTitle = New System.Windows.Forms.Label()
        Me.tabMain = New System.Windows.Forms.TabControl()
        Me.tabOverview = New System.Windows.Forms.TabPage()
        Me.grpStatus = New System.Windows.Forms.GroupBox()
        Me.lblSchemaSummary = New System.Windows.Forms.Label()
        Me.lblStatusValue = New System.Windows.Forms.Label()
        Me.lblStatusTitle = New System.Windows.Forms.Label()
        Me.grpTargetEntities = New System.Windows.Forms.GroupBox()
        Me.clbTargetEntities = New System.Windows.Forms.CheckedListBox()
        Me.grpMigrationMode = New System.Windows.Forms.GroupBox()
        Me.chkFullHistory = New System.Windows.Forms.CheckBox()
        Me.chkBasicDataOnly = New System.Windows.Forms.CheckBox()
        Me.tabSource = New System.Windows.Forms.TabPage()
        Me.grpSourceNotes = New System.Windows.Forms.GroupBox()
        Me.txtSourceNotes = New System.Windows.Forms.TextBox()
        Me.grpSourceConnection = New System.Windows.Forms.GroupBox()
        Me.btnLoadSchema = New System.Windows.Forms.Button()
        Me.btnTestConnection = New System.Windows.Forms.Button()
        Me.btnImportGeniusNames = New System.Windows.Forms.Button()
        Me.btnUpdateGeniusBarcodes = New System.Windows.Forms.Button()
        Me.txtSourcePassword = New System.Windows.Forms.TextBox()
        Me.lblSourcePassword = New System.Windows.Forms.Label()
        Me.txtSourceUser = New System.Windows.Forms.TextBox()
        Me.lblSourceUser = New System.Windows.Forms.Label()
        Me.txtSourceDatabase = New System.Windows.Forms.TextBox()
        Me.lblSourceDatabase = New System.Windows.Forms.Label()
        Me.txtSourceServer = New System.Windows.Forms.TextBox()
        Me.lblSourceServer = New System.Windows.Forms.Label()
        Me.grpSourceProgram = New System.Windows.Forms.GroupBox()
        Me.txtProgram4Name = New System.Windows.Forms.TextBox()
        Me.txtProgram3Name = New System.Windows.Forms.TextBox()
        Me.txtProgram2Name = New System.Windows.Forms.TextBox()
        Me.txtProgram1Name = New System.Windows.Forms.TextBox()
        Me.rdoProgram4 = New System.Windows.Forms.RadioButton()
        Me.rdoProgram3 = New System.Windows.Forms.RadioButton()
        Me.rdoProgram2 = New System.Windows.Forms.RadioButton()
        Me.rdoProgram1 = New System.Windows.Forms.RadioButton()
        Me.tabTables = New System.Windows.Forms.TabPage()
        Me.grpRelatedTables = New System.Windows.Forms.GroupBox()
        Me.lblRelatedTablesHint = New System.Windows.Forms.Label()
        Me.dgvRelatedTables = New System.Windows.Forms.DataGridView()
        Me.colRelatedTableRole = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colRelatedSourceTable = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colRelatedTargetTable = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colRelatedNotes = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.grpMainTables = New System.Windows.Forms.GroupBox()
        Me.dgvMainTables = New System.Windows.Forms.DataGridView()
        Me.colEntityName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colSourceTable = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colTargetTable = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colTableReady = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.tabFields = New System.Windows.Forms.TabPage()
        Me.grpFieldMapDetails = New System.Windows.Forms.GroupBox()
        Me.dgvFieldMapDetails = New System.Windows.Forms.DataGridView()
        Me.colDetailSourceField = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDetailTargetField = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDetailExample = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDetailRequired = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.grpFieldMapMaster = New System.Windows.Forms.GroupBox()
        Me.dgvFieldMapMaster = New System.Windows.Forms.DataGridView()
        Me.colSourceField = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colTargetField = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colFieldType = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colIsRequired = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.tabRun = New System.Windows.Forms.TabPage()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.btnSaveTemplate = New System.Windows.Forms.Button()
        Me.btnStartMigration = New System.Windows.Forms.Button()
        Me.btnPreviewMigration = New System.Windows.Forms.Button()
        Me.progressMigration = New System.Windows.Forms.ProgressBar()
        Me.txtExecutionLog = New System.Windows.Forms.TextBox()
        Me.lblExecutionLog = New System.Windows.Forms.Label()
        Me.pnlHeader.SuspendLayout()
        Me.tabMain.SuspendLayout()
        Me.tabOverview.SuspendLayout()
        Me.grpStatus.SuspendLayout()
        Me.grpTargetEntities.SuspendLayout()
        Me.grpMigrationMode.SuspendLayout()
        Me.tabSource.SuspendLayout()
        Me.grpSourceNotes.SuspendLayout()
        Me.grpSourceConnection.SuspendLayout()
        Me.grpSourceProgram.SuspendLayout()
        Me.tabTables.SuspendLayout()
        Me.grpRelatedTables.SuspendLayout()
        CType(Me.dgvRelatedTables, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpMainTables.SuspendLayout()
        CType(Me.dgvMainTables, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabFields.SuspendLayout()
        Me.grpFieldMapDetails.SuspendLayout()
        CType(Me.dgvFieldMapDetails, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpFieldMapMaster.SuspendLayout()
        CType(Me.dgvFieldMapMaster, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabRun.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlHeader
        '
        Me.pnlHeader.BackColor = System.Drawing.Color.DarkSlateGray
        Me.pnlHeader.Controls.Add(Me.lblHeaderSubTitle)
        Me.pnlHeader.Controls.Add(Me.lblHeaderTitle)
        Me.pnlHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlHeader.Location = New System.Drawing.Point(0, 0)
        Me.pnlHeader.Name = "pnlHeader"
        Me.pnlHeader.Size = New System.Drawing.Size(1080, 97)
        Me.pnlHeader.TabIndex = 0
        '
        'lblHeaderSubTitle
        '
        Me.lblHeaderSubTitle.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblHeaderSubTitle.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHeaderSubTitle.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.lblHeaderSubTitle.Location = New System.Drawing.Point(0, 34)
        Me.lblHeaderSubTitle.Name = "lblHeaderSubTitle"
        Me.lblHeaderSubTitle.Size = New System.Drawing.Size(1080, 39)
        Me.lblHeaderSubTitle.TabIndex = 1
        Me.lblHeaderSubTitle.Text = "شاشة تجهيز تحويل البيانات الأساسية من برامج السوق إلى قاعدة بيانات البرنامج"
        Me.lblHeaderSubTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblHeaderTitle
        '
        Me.lblHeaderTitle.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblHeaderTitle.Font = New System.Drawing.Font("Tahoma", 16.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHeaderTitle.ForeColor = System.Drawing.Color.White
        Me.lblHeaderTitle.Location = New System.Drawing.Point(0, 0)
        Me.lblHeaderTitle.Name = "lblHeaderTitle"
        Me.lblHeaderTitle.Size = New System.Drawing.Size(1080, 34)
        Me.lblHeaderTitle.TabIndex = 0
        Me.lblHeaderTitle.Text = "مركز تحويل البيانات"
        Me.lblHeaderTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'tabMain
        '
        Me.tabMain.Controls.Add(Me.tabOverview)
        Me.tabMain.Controls.Add(Me.tabSource)
        Me.tabMain.Controls.Add(Me.tabTables)
        Me.tabMain.Controls.Add(Me.tabFields)
        Me.tabMain.Controls.Add(Me.tabRun)
        Me.tabMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabMain.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tabMain.Location = New System.Drawing.Point(0, 97)
        Me.tabMain.Name = "tabMain"
        Me.tabMain.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.tabMain.RightToLeftLayout = True
        Me.tabMain.SelectedIndex = 0
        Me.tabMain.Size = New System.Drawing.Size(1080, 627)
        Me.tabMain.TabIndex = 1
        '
        'tabOverview
        '
        Me.tabOverview.Controls.Add(Me.grpStatus)
        Me.tabOverview.Controls.Add(Me.grpTargetEntities)
        Me.tabOverview.Controls.Add(Me.grpMigrationMode)
        Me.tabOverview.Location = New System.Drawing.Point(4, 27)
        Me.tabOverview.Name = "tabOverview"
        Me.tabOverview.Padding = New System.Windows.Forms.Padding(9, 10, 9, 10)
        Me.tabOverview.Size = New System.Drawing.Size(1072, 596)
        Me.tabOverview.TabIndex = 0
        Me.tabOverview.Text = "نظرة عامة"
        Me.tabOverview.UseVisualStyleBackColor = True
        '
        'grpStatus
        '
        Me.grpStatus.Controls.Add(Me.lblSchemaSummary)
        Me.grpStatus.Controls.Add(Me.lblStatusValue)
        Me.grpStatus.Controls.Add(Me.lblStatusTitle)
        Me.grpStatus.Font = New System.Drawing.Font("Tahoma", 10.2!, System.Drawing.FontStyle.Bold)
        Me.grpStatus.Location = New System.Drawing.Point(12, 16)
        Me.grpStatus.Name = "grpStatus"
        Me.grpStatus.Size = New System.Drawing.Size(472, 170)
        Me.grpStatus.TabIndex = 2
        Me.grpStatus.TabStop = False
        Me.grpStatus.Text = "حالة المشروع"
        '
        'lblSchemaSummary
        '
        Me.lblSchemaSummary.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSchemaSummary.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.lblSchemaSummary.Location = New System.Drawing.Point(18, 78)
        Me.lblSchemaSummary.Name = "lblSchemaSummary"
        Me.lblSchemaSummary.Size = New System.Drawing.Size(438, 70)
        Me.lblSchemaSummary.TabIndex = 2
        Me.lblSchemaSummary.Text = "في انتظار أسماء الجداول والحقول من البرنامج المصدر."
        '
        'lblStatusValue
        '
        Me.lblStatusValue.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblStatusValue.BackColor = System.Drawing.Color.Honeydew
        Me.lblStatusValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblStatusValue.Font = New System.Drawing.Font("Tahoma", 10.2!, System.Drawing.FontStyle.Bold)
        Me.lblStatusValue.ForeColor = System.Drawing.Color.DarkGreen
        Me.lblStatusValue.Location = New System.Drawing.Point(275, 33)
        Me.lblStatusValue.Name = "lblStatusValue"
        Me.lblStatusValue.Size = New System.Drawing.Size(180, 31)
        Me.lblStatusValue.TabIndex = 1
        Me.lblStatusValue.Text = "جاهز"
        Me.lblStatusValue.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblStatusTitle
        '
        Me.lblStatusTitle.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblStatusTitle.AutoSize = True
        Me.lblStatusTitle.Font = New System.Drawing.Font("Tahoma", 10.2!, System.Drawing.FontStyle.Bold)
        Me.lblStatusTitle.Location = New System.Drawing.Point(146, 38)
        Me.lblStatusTitle.Name = "lblStatusTitle"
        Me.lblStatusTitle.Size = New System.Drawing.Size(123, 21)
        Me.lblStatusTitle.TabIndex = 0
        Me.lblStatusTitle.Text = "حالة الشاشة:"
        '
        'grpTargetEntities
        '
        Me.grpTargetEntities.Controls.Add(Me.clbTargetEntities)
        Me.grpTargetEntities.Font = New System.Drawing.Font("Tahoma", 10.2!, System.Drawing.FontStyle.Bold)
        Me.grpTargetEntities.Location = New System.Drawing.Point(12, 204)
        Me.grpTargetEntities.Name = "grpTargetEntities"
        Me.grpTargetEntities.Size = New System.Drawing.Size(472, 395)
        Me.grpTargetEntities.TabIndex = 1
        Me.grpTargetEntities.TabStop = False
        Me.grpTargetEntities.Text = "البيانات المستهدفة في التحويل"
        '
        'clbTargetEntities
        '
        Me.clbTargetEntities.CheckOnClick = True
        Me.clbTargetEntities.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.clbTargetEntities.FormattingEnabled = True
        Me.clbTargetEntities.Items.AddRange(New Object() {TargetEntityCompanyProfile, TargetEntityWarehouses, TargetEntityUnits, TargetEntityMainCategories, TargetEntitySubCategories, TargetEntityProducts, TargetEntityOpeningBalances, TargetEntityOpeningStockByExpiry, TargetEntityCustomers, TargetEntityCustomerCurrentBalances, TargetEntityCustomerOriginDiscounts, TargetEntitySuppliers, TargetEntitySalesRepresentatives, TargetEntityCashBanksAndPos})
        Me.clbTargetEntities.Location = New System.Drawing.Point(18, 31)
        Me.clbTargetEntities.Name = "clbTargetEntities"
        Me.clbTargetEntities.Size = New System.Drawing.Size(437, 340)
        Me.clbTargetEntities.TabIndex = 0
        '
        'grpMigrationMode
        '
        Me.grpMigrationMode.Controls.Add(Me.chkFullHistory)
        Me.grpMigrationMode.Controls.Add(Me.chkBasicDataOnly)
        Me.grpMigrationMode.Font = New System.Drawing.Font("Tahoma", 10.2!, System.Drawing.FontStyle.Bold)
        Me.grpMigrationMode.Location = New System.Drawing.Point(500, 16)
        Me.grpMigrationMode.Name = "grpMigrationMode"
        Me.grpMigrationMode.Size = New System.Drawing.Size(560, 170)
        Me.grpMigrationMode.TabIndex = 0
        Me.grpMigrationMode.TabStop = False
        Me.grpMigrationMode.Text = "نمط التحويل"
        '
        'chkFullHistory
        '
        Me.chkFullHistory.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkFullHistory.AutoSize = True
        Me.chkFullHistory.Font = New System.Drawing.Font("Tahoma", 10.2!)
        Me.chkFullHistory.Location = New System.Drawing.Point(118, 103)
        Me.chkFullHistory.Name = "chkFullHistory"
        Me.chkFullHistory.Size = New System.Drawing.Size(426, 25)
        Me.chkFullHistory.TabIndex = 1
        Me.chkFullHistory.Text = "تحويل التاريخ الكامل للفواتير والحركات لاحقًا - مؤجل حاليًا"
        Me.chkFullHistory.UseVisualStyleBackColor = True
        '
        'chkBasicDataOnly
        '
        Me.chkBasicDataOnly.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkBasicDataOnly.AutoSize = True
        Me.chkBasicDataOnly.Checked = True
        Me.chkBasicDataOnly.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkBasicDataOnly.Font = New System.Drawing.Font("Tahoma", 10.2!)
        Me.chkBasicDataOnly.Location = New System.Drawing.Point(112, 49)
        Me.chkBasicDataOnly.Name = "chkBasicDataOnly"
        Me.chkBasicDataOnly.Size = New System.Drawing.Size(432, 25)
        Me.chkBasicDataOnly.TabIndex = 0
        Me.chkBasicDataOnly.Text = "تحويل البيانات الأساسية فقط والأرصدة الافتتاحية - الحالي"
        Me.chkBasicDataOnly.UseVisualStyleBackColor = True
        '
        'tabSource
        '
        Me.tabSource.Controls.Add(Me.grpSourceNotes)
        Me.tabSource.Controls.Add(Me.grpSourceConnection)
        Me.tabSource.Controls.Add(Me.grpSourceProgram)
        Me.tabSource.Location = New System.Drawing.Point(4, 27)
        Me.tabSource.Name = "tabSource"
        Me.tabSource.Padding = New System.Windows.Forms.Padding(9, 10, 9, 10)
        Me.tabSource.Size = New System.Drawing.Size(1072, 596)
        Me.tabSource.TabIndex = 1
        Me.tabSource.Text = "مصدر البيانات"
        Me.tabSource.UseVisualStyleBackColor = True
        '
        'grpSourceNotes
        '
        Me.grpSourceNotes.Controls.Add(Me.txtSourceNotes)
        Me.grpSourceNotes.Font = New System.Drawing.Font("Tahoma", 10.2!, System.Drawing.FontStyle.Bold)
        Me.grpSourceNotes.Location = New System.Drawing.Point(12, 362)
        Me.grpSourceNotes.Name = "grpSourceNotes"
        Me.grpSourceNotes.Size = New System.Drawing.Size(1048, 237)
        Me.grpSourceNotes.TabIndex = 2
        Me.grpSourceNotes.TabStop = False
        Me.grpSourceNotes.Text = "ملاحظات عن البرنامج المصدر"
        '
        'txtSourceNotes
        '
        Me.txtSourceNotes.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.txtSourceNotes.Location = New System.Drawing.Point(16, 31)
        Me.txtSourceNotes.Multiline = True
        Me.txtSourceNotes.Name = "txtSourceNotes"
        Me.txtSourceNotes.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtSourceNotes.Size = New System.Drawing.Size(1017, 190)
        Me.txtSourceNotes.TabIndex = 0
        '
        'grpSourceConnection
        '
        Me.grpSourceConnection.Controls.Add(Me.btnLoadSchema)
        Me.grpSourceConnection.Controls.Add(Me.btnTestConnection)
        Me.grpSourceConnection.Controls.Add(Me.btnImportGeniusNames)
        Me.grpSourceConnection.Controls.Add(Me.btnUpdateGeniusBarcodes)
        Me.grpSourceConnection.Controls.Add(Me.txtSourcePassword)
        Me.grpSourceConnection.Controls.Add(Me.lblSourcePassword)
        Me.grpSourceConnection.Controls.Add(Me.txtSourceUser)
        Me.grpSourceConnection.Controls.Add(Me.lblSourceUser)
        Me.grpSourceConnection.Controls.Add(Me.txtSourceDatabase)
        Me.grpSourceConnection.Controls.Add(Me.lblSourceDatabase)
        Me.grpSourceConnection.Controls.Add(Me.txtSourceServer)
        Me.grpSourceConnection.Controls.Add(Me.lblSourceServer)
        Me.grpSourceConnection.Font = New System.Drawing.Font("Tahoma", 10.2!, System.Drawing.FontStyle.Bold)
        Me.grpSourceConnection.Location = New System.Drawing.Point(12, 140)
        Me.grpSourceConnection.Name = "grpSourceConnection"
        Me.grpSourceConnection.Size = New System.Drawing.Size(1048, 206)
        Me.grpSourceConnection.TabIndex = 1
        Me.grpSourceConnection.TabStop = False
        Me.grpSourceConnection.Text = "بيانات الاتصال بالمصدر"
        '
        'btnLoadSchema
        '
        Me.btnLoadSchema.BackColor = System.Drawing.Color.SteelBlue
        Me.btnLoadSchema.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnLoadSchema.ForeColor = System.Drawing.Color.White
        Me.btnLoadSchema.Location = New System.Drawing.Point(16, 97)
        Me.btnLoadSchema.Name = "btnLoadSchema"
        Me.btnLoadSchema.Size = New System.Drawing.Size(154, 39)
        Me.btnLoadSchema.TabIndex = 9
        Me.btnLoadSchema.Text = "تحميل الجداول"
        Me.btnLoadSchema.UseVisualStyleBackColor = False
        '
        'btnTestConnection
        '
        Me.btnTestConnection.BackColor = System.Drawing.Color.ForestGreen
        Me.btnTestConnection.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnTestConnection.ForeColor = System.Drawing.Color.White
        Me.btnTestConnection.Location = New System.Drawing.Point(186, 97)
        Me.btnTestConnection.Name = "btnTestConnection"
        Me.btnTestConnection.Size = New System.Drawing.Size(154, 39)
        Me.btnTestConnection.TabIndex = 8
        Me.btnTestConnection.Text = "اختبار الاتصال"
        Me.btnTestConnection.UseVisualStyleBackColor = False
        '
        'btnImportGeniusNames
        '
        Me.btnImportGeniusNames.BackColor = System.Drawing.Color.DarkOrange
        Me.btnImportGeniusNames.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnImportGeniusNames.ForeColor = System.Drawing.Color.White
        Me.btnImportGeniusNames.Location = New System.Drawing.Point(356, 97)
        Me.btnImportGeniusNames.Name = "btnImportGeniusNames"
        Me.btnImportGeniusNames.Size = New System.Drawing.Size(210, 39)
        Me.btnImportGeniusNames.TabIndex = 10
        Me.btnImportGeniusNames.Text = "استيراد أسماء الأصناف"
        Me.btnImportGeniusNames.UseVisualStyleBackColor = False
        '
        'btnUpdateGeniusBarcodes
        '
        Me.btnUpdateGeniusBarcodes.BackColor = System.Drawing.Color.Teal
        Me.btnUpdateGeniusBarcodes.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnUpdateGeniusBarcodes.ForeColor = System.Drawing.Color.White
        Me.btnUpdateGeniusBarcodes.Location = New System.Drawing.Point(356, 147)
        Me.btnUpdateGeniusBarcodes.Name = "btnUpdateGeniusBarcodes"
        Me.btnUpdateGeniusBarcodes.Size = New System.Drawing.Size(210, 39)
        Me.btnUpdateGeniusBarcodes.TabIndex = 11
        Me.btnUpdateGeniusBarcodes.Text = "تحديث الباركودات فقط"
        Me.btnUpdateGeniusBarcodes.UseVisualStyleBackColor = False
        '
        'txtSourcePassword
        '
        Me.txtSourcePassword.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.txtSourcePassword.Location = New System.Drawing.Point(16, 43)
        Me.txtSourcePassword.Name = "txtSourcePassword"
        Me.txtSourcePassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtSourcePassword.Size = New System.Drawing.Size(221, 26)
        Me.txtSourcePassword.TabIndex = 7
        Me.txtSourcePassword.Text = "<password>"
        '
        'lblSourcePassword
        '
        Me.lblSourcePassword.AutoSize = True
        Me.lblSourcePassword.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblSourcePassword.Location = New System.Drawing.Point(250, 47)
        Me.lblSourcePassword.Name = "lblSourcePassword"
        Me.lblSourcePassword.Size = New System.Drawing.Size(80, 18)
        Me.lblSourcePassword.TabIndex = 6
        Me.lblSourcePassword.Text = "كلمة السر"
        '
        'txtSourceUser
        '
        Me.txtSourceUser.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.txtSourceUser.Location = New System.Drawing.Point(345, 43)
        Me.txtSourceUser.Name = "txtSourceUser"
        Me.txtSourceUser.PasswordChar = Global.Microsoft.VisualBasic.ChrW(0)
        Me.txtSourceUser.Size = New System.Drawing.Size(221, 26)
        Me.txtSourceUser.TabIndex = 5
        Me.txtSourceUser.Text = "migration_user"
        '
        'lblSourceUser
        '
        Me.lblSourceUser.AutoSize = True
        Me.lblSourceUser.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblSourceUser.Location = New System.Drawing.Point(576, 47)
        Me.lblSourceUser.Name = "lblSourceUser"
        Me.lblSourceUser.Size = New System.Drawing.Size(115, 18)
        Me.lblSourceUser.TabIndex = 4
        Me.lblSourceUser.Text = "اسم المستخدم"
        '
        'txtSourceDatabase
        '
        Me.txtSourceDatabase.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.txtSourceDatabase.Location = New System.Drawing.Point(707, 43)
        Me.txtSourceDatabase.Name = "txtSourceDatabase"
        Me.txtSourceDatabase.Size = New System.Drawing.Size(208, 26)
        Me.txtSourceDatabase.TabIndex = 3
        Me.txtSourceDatabase.Text = "genius"
        '
        'lblSourceDatabase
        '
        Me.lblSourceDatabase.AutoSize = True
        Me.lblSourceDatabase.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblSourceDatabase.Location = New System.Drawing.Point(934, 46)
        Me.lblSourceDatabase.Name = "lblSourceDatabase"
        Me.lblSourceDatabase.Size = New System.Drawing.Size(102, 18)
        Me.lblSourceDatabase.TabIndex = 2
        Me.lblSourceDatabase.Text = "قاعدة البيانات"
        '
        'txtSourceServer
        '
        Me.txtSourceServer.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.txtSourceServer.Location = New System.Drawing.Point(707, 93)
        Me.txtSourceServer.Name = "txtSourceServer"
        Me.txtSourceServer.Size = New System.Drawing.Size(208, 26)
        Me.txtSourceServer.TabIndex = 1
        Me.txtSourceServer.Text = "203.0.113.10"
        '
        'lblSourceServer
        '
        Me.lblSourceServer.AutoSize = True
        Me.lblSourceServer.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblSourceServer.Location = New System.Drawing.Point(921, 97)
        Me.lblSourceServer.Name = "lblSourceServer"
        Me.lblSourceServer.Size = New System.Drawing.Size(121, 18)
        Me.lblSourceServer.TabIndex = 0
        Me.lblSourceServer.Text = "السيرفر/المسار"
        '
        'grpSourceProgram
        '
        Me.grpSourceProgram.Controls.Add(Me.txtProgram4Name)
        Me.grpSourceProgram.Controls.Add(Me.txtProgram3Name)
        Me.grpSourceProgram.Controls.Add(Me.txtProgram2Name)
        Me.grpSourceProgram.Controls.Add(Me.txtProgram1Name)
        Me.grpSourceProgram.Controls.Add(Me.rdoProgram4)
        Me.grpSourceProgram.Controls.Add(Me.rdoProgram3)
        Me.grpSourceProgram.Controls.Add(Me.rdoProgram2)
        Me.grpSourceProgram.Controls.Add(Me.rdoProgram1)
        Me.grpSourceProgram.Font = New System.Drawing.Font("Tahoma", 10.2!, System.Drawing.FontStyle.Bold)
        Me.grpSourceProgram.Location = New System.Drawing.Point(12, 15)
        Me.grpSourceProgram.Name = "grpSourceProgram"
        Me.grpSourceProgram.Size = New System.Drawing.Size(1048, 108)
        Me.grpSourceProgram.TabIndex = 0
        Me.grpSourceProgram.TabStop = False
        Me.grpSourceProgram.Text = "البرامج المدعومة مبدئيًا"
        '
        'txtProgram4Name
        '
        Me.txtProgram4Name.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.txtProgram4Name.Location = New System.Drawing.Point(16, 59)
        Me.txtProgram4Name.Name = "txtProgram4Name"
        Me.txtProgram4Name.Size = New System.Drawing.Size(189, 26)
        Me.txtProgram4Name.TabIndex = 7
        Me.txtProgram4Name.Text = "OTHER"
        Me.txtProgram4Name.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtProgram3Name
        '
        Me.txtProgram3Name.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.txtProgram3Name.Location = New System.Drawing.Point(276, 59)
        Me.txtProgram3Name.Name = "txtProgram3Name"
        Me.txtProgram3Name.Size = New System.Drawing.Size(189, 26)
        Me.txtProgram3Name.TabIndex = 6
        Me.txtProgram3Name.Text = "OD"
        Me.txtProgram3Name.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtProgram2Name
        '
        Me.txtProgram2Name.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.txtProgram2Name.Location = New System.Drawing.Point(538, 59)
        Me.txtProgram2Name.Name = "txtProgram2Name"
        Me.txtProgram2Name.Size = New System.Drawing.Size(189, 26)
        Me.txtProgram2Name.TabIndex = 5
        Me.txtProgram2Name.Text = "ES"
        Me.txtProgram2Name.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtProgram1Name
        '
        Me.txtProgram1Name.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.txtProgram1Name.Location = New System.Drawing.Point(827, 59)
        Me.txtProgram1Name.Name = "txtProgram1Name"
        Me.txtProgram1Name.Size = New System.Drawing.Size(189, 26)
        Me.txtProgram1Name.TabIndex = 4
        Me.txtProgram1Name.Text = "BC"
        Me.txtProgram1Name.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'rdoProgram4
        '
        Me.rdoProgram4.AutoSize = True
        Me.rdoProgram4.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.rdoProgram4.Location = New System.Drawing.Point(123, 30)
        Me.rdoProgram4.Name = "rdoProgram4"
        Me.rdoProgram4.Size = New System.Drawing.Size(88, 22)
        Me.rdoProgram4.TabIndex = 3
        Me.rdoProgram4.TabStop = True
        Me.rdoProgram4.Text = "البرنامج 4"
        Me.rdoProgram4.UseVisualStyleBackColor = True
        '
        'rdoProgram3
        '
        Me.rdoProgram3.AutoSize = True
        Me.rdoProgram3.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.rdoProgram3.Location = New System.Drawing.Point(383, 30)
        Me.rdoProgram3.Name = "rdoProgram3"
        Me.rdoProgram3.Size = New System.Drawing.Size(88, 22)
        Me.rdoProgram3.TabIndex = 2
        Me.rdoProgram3.TabStop = True
        Me.rdoProgram3.Text = "البرنامج 3"
        Me.rdoProgram3.UseVisualStyleBackColor = True
        '
        'rdoProgram2
        '
        Me.rdoProgram2.AutoSize = True
        Me.rdoProgram2.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.rdoProgram2.Location = New System.Drawing.Point(646, 30)
        Me.rdoProgram2.Name = "rdoProgram2"
        Me.rdoProgram2.Size = New System.Drawing.Size(88, 22)
        Me.rdoProgram2.TabIndex = 1
        Me.rdoProgram2.TabStop = True
        Me.rdoProgram2.Text = "البرنامج 2"
        Me.rdoProgram2.UseVisualStyleBackColor = True
        '
        'rdoProgram1
        '
        Me.rdoProgram1.AutoSize = True
        Me.rdoProgram1.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.rdoProgram1.Location = New System.Drawing.Point(934, 30)
        Me.rdoProgram1.Name = "rdoProgram1"
        Me.rdoProgram1.Size = New System.Drawing.Size(88, 22)
        Me.rdoProgram1.TabIndex = 0
        Me.rdoProgram1.TabStop = True
        Me.rdoProgram1.Text = "البرنامج 1"
        Me.rdoProgram1.UseVisualStyleBackColor = True
        '
        'tabTables
        '
        Me.tabTables.Controls.Add(Me.grpRelatedTables)
        Me.tabTables.Controls.Add(Me.grpMainTables)
        Me.tabTables.Location = New System.Drawing.Point(4, 27)
        Me.tabTables.Name = "tabTables"
        Me.tabTables.Padding = New System.Windows.Forms.Padding(9, 10, 9, 10)
        Me.tabTables.Size = New System.Drawing.Size(1072, 617)
        Me.tabTables.TabIndex = 2
        Me.tabTables.Text = "الجداول والربط"
        Me.tabTables.UseVisualStyleBackColor = True
        '
        'grpRelatedTables
        '
        Me.grpRelatedTables.Controls.Add(Me.lblRelatedTablesHint)
        Me.grpRelatedTables.Controls.Add(Me.dgvRelatedTables)
        Me.grpRelatedTables.Font = New System.Drawing.Font("Tahoma", 10.2!, System.Drawing.FontStyle.Bold)
        Me.grpRelatedTables.Location = New System.Drawing.Point(12, 317)
        Me.grpRelatedTables.Name = "grpRelatedTables"
        Me.grpRelatedTables.Size = New System.Drawing.Size(1048, 282)
        Me.grpRelatedTables.TabIndex = 1
        Me.grpRelatedTables.TabStop = False
        Me.grpRelatedTables.Text = "الجداول المرتبطة"
        '
        'lblRelatedTablesHint
        '
        Me.lblRelatedTablesHint.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.lblRelatedTablesHint.ForeColor = System.Drawing.Color.Firebrick
        Me.lblRelatedTablesHint.Location = New System.Drawing.Point(18, 27)
        Me.lblRelatedTablesHint.Name = "lblRelatedTablesHint"
        Me.lblRelatedTablesHint.Size = New System.Drawing.Size(1015, 21)
        Me.lblRelatedTablesHint.TabIndex = 1
        Me.lblRelatedTablesHint.Text = "مثل: جدول الوحدات - المواد الفعالة - المنشأ - المجموعة العلمية - طريقة الاستخدام" &
    " - أرصدة الصلاحية"
        '
        'dgvRelatedTables
        '
        Me.dgvRelatedTables.AllowUserToAddRows = False
        Me.dgvRelatedTables.AllowUserToDeleteRows = False
        Me.dgvRelatedTables.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvRelatedTables.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colRelatedTableRole, Me.colRelatedSourceTable, Me.colRelatedTargetTable, Me.colRelatedNotes})
        Me.dgvRelatedTables.Location = New System.Drawing.Point(16, 55)
        Me.dgvRelatedTables.Name = "dgvRelatedTables"
        Me.dgvRelatedTables.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.dgvRelatedTables.RowHeadersWidth = 51
        Me.dgvRelatedTables.RowTemplate.Height = 26
        Me.dgvRelatedTables.Size = New System.Drawing.Size(1017, 209)
        Me.dgvRelatedTables.TabIndex = 0
        '
        'colRelatedTableRole
        '
        Me.colRelatedTableRole.HeaderText = "الدور"
        Me.colRelatedTableRole.MinimumWidth = 6
        Me.colRelatedTableRole.Name = "colRelatedTableRole"
        Me.colRelatedTableRole.Width = 180
        '
        'colRelatedSourceTable
        '
        Me.colRelatedSourceTable.HeaderText = "جدول المصدر"
        Me.colRelatedSourceTable.MinimumWidth = 6
        Me.colRelatedSourceTable.Name = "colRelatedSourceTable"
        Me.colRelatedSourceTable.Width = 250
        '
        'colRelatedTargetTable
        '
        Me.colRelatedTargetTable.HeaderText = "الجدول عندنا"
        Me.colRelatedTargetTable.MinimumWidth = 6
        Me.colRelatedTargetTable.Name = "colRelatedTargetTable"
        Me.colRelatedTargetTable.Width = 220
        '
        'colRelatedNotes
        '
        Me.colRelatedNotes.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colRelatedNotes.HeaderText = "ملاحظات"
        Me.colRelatedNotes.MinimumWidth = 6
        Me.colRelatedNotes.Name = "colRelatedNotes"
        '
        'grpMainTables
        '
        Me.grpMainTables.Controls.Add(Me.dgvMainTables)
        Me.grpMainTables.Font = New System.Drawing.Font("Tahoma", 10.2!, System.Drawing.FontStyle.Bold)
        Me.grpMainTables.Location = New System.Drawing.Point(12, 15)
        Me.grpMainTables.Name = "grpMainTables"
        Me.grpMainTables.Size = New System.Drawing.Size(1048, 286)
        Me.grpMainTables.TabIndex = 0
        Me.grpMainTables.TabStop = False
        Me.grpMainTables.Text = "الجداول الرئيسية"
        '
        'dgvMainTables
        '
        Me.dgvMainTables.AllowUserToAddRows = False
        Me.dgvMainTables.AllowUserToDeleteRows = False
        Me.dgvMainTables.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvMainTables.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colEntityName, Me.colSourceTable, Me.colTargetTable, Me.colTableReady})
        Me.dgvMainTables.Location = New System.Drawing.Point(16, 30)
        Me.dgvMainTables.Name = "dgvMainTables"
        Me.dgvMainTables.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.dgvMainTables.RowHeadersWidth = 51
        Me.dgvMainTables.RowTemplate.Height = 26
        Me.dgvMainTables.Size = New System.Drawing.Size(1017, 238)
        Me.dgvMainTables.TabIndex = 0
        '
        'colEntityName
        '
        Me.colEntityName.HeaderText = "الكيان"
        Me.colEntityName.MinimumWidth = 6
        Me.colEntityName.Name = "colEntityName"
        Me.colEntityName.Width = 220
        '
        'colSourceTable
        '
        Me.colSourceTable.HeaderText = "جدول المصدر"
        Me.colSourceTable.MinimumWidth = 6
        Me.colSourceTable.Name = "colSourceTable"
        Me.colSourceTable.Width = 320
        '
        'colTargetTable
        '
        Me.colTargetTable.HeaderText = "الجدول عندنا"
        Me.colTargetTable.MinimumWidth = 6
        Me.colTargetTable.Name = "colTargetTable"
        Me.colTargetTable.Width = 320
        '
        'colTableReady
        '
        Me.colTableReady.HeaderText = "جاهز"
        Me.colTableReady.MinimumWidth = 6
        Me.colTableReady.Name = "colTableReady"
        Me.colTableReady.Width = 80
        '
        'tabFields
        '
        Me.tabFields.Controls.Add(Me.grpFieldMapDetails)
        Me.tabFields.Controls.Add(Me.grpFieldMapMaster)
        Me.tabFields.Location = New System.Drawing.Point(4, 27)
        Me.tabFields.Name = "tabFields"
        Me.tabFields.Padding = New System.Windows.Forms.Padding(9, 10, 9, 10)
        Me.tabFields.Size = New System.Drawing.Size(1072, 617)
        Me.tabFields.TabIndex = 3
        Me.tabFields.Text = "الحقول المطلوبة"
        Me.tabFields.UseVisualStyleBackColor = True
        '
        'grpFieldMapDetails
        '
        Me.grpFieldMapDetails.Controls.Add(Me.dgvFieldMapDetails)
        Me.grpFieldMapDetails.Font = New System.Drawing.Font("Tahoma", 10.2!, System.Drawing.FontStyle.Bold)
        Me.grpFieldMapDetails.Location = New System.Drawing.Point(12, 317)
        Me.grpFieldMapDetails.Name = "grpFieldMapDetails"
        Me.grpFieldMapDetails.Size = New System.Drawing.Size(1048, 282)
        Me.grpFieldMapDetails.TabIndex = 1
        Me.grpFieldMapDetails.TabStop = False
        Me.grpFieldMapDetails.Text = "ربط حقول الجداول المرتبطة"
        '
        'dgvFieldMapDetails
        '
        Me.dgvFieldMapDetails.AllowUserToAddRows = False
        Me.dgvFieldMapDetails.AllowUserToDeleteRows = False
        Me.dgvFieldMapDetails.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvFieldMapDetails.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colDetailSourceField, Me.colDetailTargetField, Me.colDetailExample, Me.colDetailRequired})
        Me.dgvFieldMapDetails.Location = New System.Drawing.Point(16, 31)
        Me.dgvFieldMapDetails.Name = "dgvFieldMapDetails"
        Me.dgvFieldMapDetails.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.dgvFieldMapDetails.RowHeadersWidth = 51
        Me.dgvFieldMapDetails.RowTemplate.Height = 26
        Me.dgvFieldMapDetails.Size = New System.Drawing.Size(1017, 233)
        Me.dgvFieldMapDetails.TabIndex = 0
        '
        'colDetailSourceField
        '
        Me.colDetailSourceField.HeaderText = "حقل المصدر"
        Me.colDetailSourceField.MinimumWidth = 6
        Me.colDetailSourceField.Name = "colDetailSourceField"
        Me.colDetailSourceField.Width = 250
        '
        'colDetailTargetField
        '
        Me.colDetailTargetField.HeaderText = "الحقل عندنا"
        Me.colDetailTargetField.MinimumWidth = 6
        Me.colDetailTargetField.Name = "colDetailTargetField"
        Me.colDetailTargetField.Width = 250
        '
        'colDetailExample
        '
        Me.colDetailExample.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colDetailExample.HeaderText = "مثال / ملاحظات"
        Me.colDetailExample.MinimumWidth = 6
        Me.colDetailExample.Name = "colDetailExample"
        '
        'colDetailRequired
        '
        Me.colDetailRequired.HeaderText = "إجباري"
        Me.colDetailRequired.MinimumWidth = 6
        Me.colDetailRequired.Name = "colDetailRequired"
        Me.colDetailRequired.Width = 70
        '
        'grpFieldMapMaster
        '
        Me.grpFieldMapMaster.Controls.Add(Me.dgvFieldMapMaster)
        Me.grpFieldMapMaster.Font = New System.Drawing.Font("Tahoma", 10.2!, System.Drawing.FontStyle.Bold)
        Me.grpFieldMapMaster.Location = New System.Drawing.Point(12, 15)
        Me.grpFieldMapMaster.Name = "grpFieldMapMaster"
        Me.grpFieldMapMaster.Size = New System.Drawing.Size(1048, 286)
        Me.grpFieldMapMaster.TabIndex = 0
        Me.grpFieldMapMaster.TabStop = False
        Me.grpFieldMapMaster.Text = "ربط الحقول الأساسية"
        '
        'dgvFieldMapMaster
        '
        Me.dgvFieldMapMaster.AllowUserToAddRows = False
        Me.dgvFieldMapMaster.AllowUserToDeleteRows = False
        Me.dgvFieldMapMaster.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvFieldMapMaster.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colSourceField, Me.colTargetField, Me.colFieldType, Me.colIsRequired})
        Me.dgvFieldMapMaster.Location = New System.Drawing.Point(16, 30)
        Me.dgvFieldMapMaster.Name = "dgvFieldMapMaster"
        Me.dgvFieldMapMaster.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.dgvFieldMapMaster.RowHeadersWidth = 51
        Me.dgvFieldMapMaster.RowTemplate.Height = 26
        Me.dgvFieldMapMaster.Size = New System.Drawing.Size(1017, 238)
        Me.dgvFieldMapMaster.TabIndex = 0
        '
        'colSourceField
        '
        Me.colSourceField.HeaderText = "حقل المصدر"
        Me.colSourceField.MinimumWidth = 6
        Me.colSourceField.Name = "colSourceField"
        Me.colSourceField.Width = 270
        '
        'colTargetField
        '
        Me.colTargetField.HeaderText = "الحقل عندنا"
        Me.colTargetField.MinimumWidth = 6
        Me.colTargetField.Name = "colTargetField"
        Me.colTargetField.Width = 270
        '
        'colFieldType
        '
        Me.colFieldType.HeaderText = "نوع البيانات"
        Me.colFieldType.MinimumWidth = 6
        Me.colFieldType.Name = "colFieldType"
        Me.colFieldType.Width = 180
        '
        'colIsRequired
        '
        Me.colIsRequired.HeaderText = "إجباري"
        Me.colIsRequired.MinimumWidth = 6
        Me.colIsRequired.Name = "colIsRequired"
        Me.colIsRequired.Width = 80
        '
        'tabRun
        '
        Me.tabRun.Controls.Add(Me.btnClose)
        Me.tabRun.Controls.Add(Me.btnSaveTemplate)
        Me.tabRun.Controls.Add(Me.btnStartMigration)
        Me.tabRun.Controls.Add(Me.btnPreviewMigration)
        Me.tabRun.Controls.Add(Me.progressMigration)
        Me.tabRun.Controls.Add(Me.txtExecutionLog)
        Me.tabRun.Controls.Add(Me.lblExecutionLog)
        Me.tabRun.Location = New System.Drawing.Point(4, 27)
        Me.tabRun.Name = "tabRun"
        Me.tabRun.Padding = New System.Windows.Forms.Padding(9, 10, 9, 10)
        Me.tabRun.Size = New System.Drawing.Size(1072, 617)
        Me.tabRun.TabIndex = 4
        Me.tabRun.Text = "التنفيذ"
        Me.tabRun.UseVisualStyleBackColor = True
        '
        'btnClose
        '
        Me.btnClose.BackColor = System.Drawing.Color.Firebrick
        Me.btnClose.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnClose.ForeColor = System.Drawing.Color.White
        Me.btnClose.Location = New System.Drawing.Point(21, 554)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(153, 41)
        Me.btnClose.TabIndex = 6
        Me.btnClose.Text = "إغلاق"
        Me.btnClose.UseVisualStyleBackColor = False
        '
        'btnSaveTemplate
        '
        Me.btnSaveTemplate.BackColor = System.Drawing.Color.SteelBlue
        Me.btnSaveTemplate.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSaveTemplate.ForeColor = System.Drawing.Color.White
        Me.btnSaveTemplate.Location = New System.Drawing.Point(192, 554)
        Me.btnSaveTemplate.Name = "btnSaveTemplate"
        Me.btnSaveTemplate.Size = New System.Drawing.Size(172, 41)
        Me.btnSaveTemplate.TabIndex = 5
        Me.btnSaveTemplate.Text = "تهيئة قاعدة الاستقبال"
        Me.btnSaveTemplate.UseVisualStyleBackColor = False
        '
        'btnStartMigration
        '
        Me.btnStartMigration.BackColor = System.Drawing.Color.ForestGreen
        Me.btnStartMigration.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnStartMigration.ForeColor = System.Drawing.Color.White
        Me.btnStartMigration.Location = New System.Drawing.Point(381, 554)
        Me.btnStartMigration.Name = "btnStartMigration"
        Me.btnStartMigration.Size = New System.Drawing.Size(172, 41)
        Me.btnStartMigration.TabIndex = 4
        Me.btnStartMigration.Text = "تنفيذ التحويل"
        Me.btnStartMigration.UseVisualStyleBackColor = False
        '
        'btnPreviewMigration
        '
        Me.btnPreviewMigration.BackColor = System.Drawing.Color.Goldenrod
        Me.btnPreviewMigration.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnPreviewMigration.ForeColor = System.Drawing.Color.White
        Me.btnPreviewMigration.Location = New System.Drawing.Point(570, 554)
        Me.btnPreviewMigration.Name = "btnPreviewMigration"
        Me.btnPreviewMigration.Size = New System.Drawing.Size(172, 41)
        Me.btnPreviewMigration.TabIndex = 3
        Me.btnPreviewMigration.Text = "معاينة قبل التنفيذ"
        Me.btnPreviewMigration.UseVisualStyleBackColor = False
        '
        'progressMigration
        '
        Me.progressMigration.Location = New System.Drawing.Point(21, 507)
        Me.progressMigration.Name = "progressMigration"
        Me.progressMigration.Size = New System.Drawing.Size(1020, 26)
        Me.progressMigration.TabIndex = 2
        '
        'txtExecutionLog
        '
        Me.txtExecutionLog.Font = New System.Drawing.Font("Consolas", 9.0!)
        Me.txtExecutionLog.Location = New System.Drawing.Point(21, 48)
        Me.txtExecutionLog.Multiline = True
        Me.txtExecutionLog.Name = "txtExecutionLog"
        Me.txtExecutionLog.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtExecutionLog.Size = New System.Drawing.Size(1021, 441)
        Me.txtExecutionLog.TabIndex = 1
        '
        'lblExecutionLog
        '
        Me.lblExecutionLog.AutoSize = True
        Me.lblExecutionLog.Font = New System.Drawing.Font("Tahoma", 10.2!, System.Drawing.FontStyle.Bold)
        Me.lblExecutionLog.Location = New System.Drawing.Point(950, 18)
        Me.lblExecutionLog.Name = "lblExecutionLog"
        Me.lblExecutionLog.Size = New System.Drawing.Size(113, 21)
        Me.lblExecutionLog.TabIndex = 0
        Me.lblExecutionLog.Text = "سجل التنفيذ"
        '
        'frmDataMigrationCenter
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1080, 724)
        Me.Controls.Add(Me.tabMain)
        Me.Controls.Add(Me.pnlHeader)
        Me.Name = "frmDataMigrationCenter"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "تحويل البيانات"
        Me.pnlHeader.ResumeLayout(False)
        Me.tabMain.ResumeLayout(False)
        Me.tabOverview.ResumeLayout(False)
        Me.grpStatus.ResumeLayout(False)
        Me.grpStatus.PerformLayout()
        Me.grpTargetEntities.ResumeLayout(False)
        Me.grpMigrationMode.ResumeLayout(False)
        Me.grpMigrationMode.PerformLayout()
        Me.tabSource.ResumeLayout(False)
        Me.grpSourceNotes.ResumeLayout(False)
        Me.grpSourceNotes.PerformLayout()
        Me.grpSourceConnection.ResumeLayout(False)
        Me.grpSourceConnection.PerformLayout()
        Me.grpSourceProgram.ResumeLayout(False)
        Me.grpSourceProgram.PerformLayout()
        Me.tabTables.ResumeLayout(False)
        Me.grpRelatedTables.ResumeLayout(False)
        CType(Me.dgvRelatedTables, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpMainTables.ResumeLayout(False)
        CType(Me.dgvMainTables, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabFields.ResumeLayout(False)
        Me.grpFieldMapDetails.ResumeLayout(False)
        CType(Me.dgvFieldMapDetails, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpFieldMapMaster.ResumeLayout(False)
        CType(Me.dgvFieldMapMaster, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabRun.ResumeLayout(False)
        Me.tabRun.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
