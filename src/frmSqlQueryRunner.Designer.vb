Partial Class frmSqlQueryRunner
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.tabMain = New System.Windows.Forms.TabControl()
        Me.tabSqlRunner = New System.Windows.Forms.TabPage()
        Me.PanelBottom = New System.Windows.Forms.Panel()
        Me.dgwResult = New System.Windows.Forms.DataGridView()
        Me.lblResult = New System.Windows.Forms.Label()
        Me.PanelTop = New System.Windows.Forms.Panel()
        Me.lblHint = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnClear = New System.Windows.Forms.Button()
        Me.btnExecute = New System.Windows.Forms.Button()
        Me.txtQuery = New System.Windows.Forms.TextBox()
        Me.tabStockIssues = New System.Windows.Forms.TabPage()
        Me.pnlStockGridHost = New System.Windows.Forms.Panel()
        Me.dgwStockIssues = New System.Windows.Forms.DataGridView()
        Me.colIssueType = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colSafeRepairState = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colProductCode = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colProductName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colBarcode = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colExpiryDateText = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colTempQty = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colMovementQty = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDifferenceQty = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colSuggestedAction = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.pnlStockActionBar = New System.Windows.Forms.Panel()
        Me.btnsetstock0 = New System.Windows.Forms.Button()
        Me.btnexportexcel = New System.Windows.Forms.Button()
        Me.lblStockIssuesStatus = New System.Windows.Forms.Label()
        Me.btnRefreshStockIssues = New System.Windows.Forms.Button()
        Me.btnSafeRepairStockIssues = New System.Windows.Forms.Button()
        Me.pnlStockSummary = New System.Windows.Forms.Panel()
        Me.pnlRepairableSummary = New System.Windows.Forms.Panel()
        Me.lblRepairableCount = New System.Windows.Forms.Label()
        Me.lblRepairableTitle = New System.Windows.Forms.Label()
        Me.pnlMovementNegativeSummary = New System.Windows.Forms.Panel()
        Me.lblMovementNegativeCount = New System.Windows.Forms.Label()
        Me.lblMovementNegativeTitle = New System.Windows.Forms.Label()
        Me.pnlTempNegativeSummary = New System.Windows.Forms.Panel()
        Me.lblTempNegativeCount = New System.Windows.Forms.Label()
        Me.lblTempNegativeTitle = New System.Windows.Forms.Label()
        Me.pnlStockHeader = New System.Windows.Forms.Panel()
        Me.lblStockIssuesSubtitle = New System.Windows.Forms.Label()
        Me.lblStockIssuesTitle = New System.Windows.Forms.Label()
        Me.tabStockComparison = New System.Windows.Forms.TabPage()
        Me.pnlComparisonGridHost = New System.Windows.Forms.Panel()
        Me.dgwStockComparison = New System.Windows.Forms.DataGridView()
        Me.colComparisonDifferenceType = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colComparisonRootCause = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colComparisonSafeStep = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colComparisonProductCode = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colComparisonProductName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colComparisonBarcode = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colComparisonExpiryDateText = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colComparisonTempQty = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colComparisonMovementQty = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colComparisonDifferenceQty = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.pnlComparisonActionBar = New System.Windows.Forms.Panel()
        Me.btnOpenSafeSyncQueryInSql = New System.Windows.Forms.Button()
        Me.btnOpenComparisonQueryInSql = New System.Windows.Forms.Button()
        Me.btnExportStockComparison = New System.Windows.Forms.Button()
        Me.btnRefreshStockComparison = New System.Windows.Forms.Button()
        Me.cboStockComparisonFilter = New System.Windows.Forms.ComboBox()
        Me.lblStockComparisonFilter = New System.Windows.Forms.Label()
        Me.lblStockComparisonStatus = New System.Windows.Forms.Label()
        Me.pnlComparisonSummary = New System.Windows.Forms.Panel()
        Me.pnlComparisonUnsafeSummary = New System.Windows.Forms.Panel()
        Me.lblStockComparisonUnsafeCount = New System.Windows.Forms.Label()
        Me.lblComparisonUnsafeTitle = New System.Windows.Forms.Label()
        Me.pnlComparisonMovementOnlySummary = New System.Windows.Forms.Panel()
        Me.lblStockComparisonMovementOnlyCount = New System.Windows.Forms.Label()
        Me.lblComparisonMovementOnlyTitle = New System.Windows.Forms.Label()
        Me.pnlComparisonTempOnlySummary = New System.Windows.Forms.Panel()
        Me.lblStockComparisonTempOnlyCount = New System.Windows.Forms.Label()
        Me.lblComparisonTempOnlyTitle = New System.Windows.Forms.Label()
        Me.pnlComparisonDiffSummary = New System.Windows.Forms.Panel()
        Me.lblStockComparisonDiffCount = New System.Windows.Forms.Label()
        Me.lblComparisonDiffTitle = New System.Windows.Forms.Label()
        Me.pnlComparisonHeader = New System.Windows.Forms.Panel()
        Me.lblComparisonSubtitle = New System.Windows.Forms.Label()
        Me.lblComparisonTitle = New System.Windows.Forms.Label()
        Me.tabStockDoctor = New System.Windows.Forms.TabPage()
        Me.pnlStockDoctorMovementsGridHost = New System.Windows.Forms.Panel()
        Me.dgwStockDoctorMovements = New System.Windows.Forms.DataGridView()
        Me.colDoctorMovementDate = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDoctorMovementTypeText = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDoctorQty = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDoctorSignedQty = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDoctorRunningBalance = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDoctorWarehouseName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDoctorMovementBarcode = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDoctorMovementExpiryDateText = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDoctorReferenceNo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDoctorReferenceId = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.pnlStockDoctorSummaryGridHost = New System.Windows.Forms.Panel()
        Me.dgwStockDoctorSummary = New System.Windows.Forms.DataGridView()
        Me.colDoctorBarcode = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDoctorExpiryDateText = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDoctorTempQty = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDoctorMovementQty = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDoctorDifferenceQty = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDoctorStateText = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDoctorSuggestedAction = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.pnlStockDoctorProductCaption = New System.Windows.Forms.Panel()
        Me.lblStockDoctorProductCaption = New System.Windows.Forms.Label()
        Me.pnlStockDoctorActionBar = New System.Windows.Forms.Panel()
        Me.btnOpenStockDoctorQueryInSql = New System.Windows.Forms.Button()
        Me.btnSyncStockDoctorTemp = New System.Windows.Forms.Button()
        Me.btnAnalyzeStockDoctor = New System.Windows.Forms.Button()
        Me.txtStockDoctorLookup = New System.Windows.Forms.TextBox()
        Me.lblStockDoctorStatus = New System.Windows.Forms.Label()
        Me.pnlStockDoctorSummary = New System.Windows.Forms.Panel()
        Me.pnlStockDoctorNegativeSummary = New System.Windows.Forms.Panel()
        Me.lblStockDoctorNegativeSteps = New System.Windows.Forms.Label()
        Me.lblStockDoctorNegativeTitle = New System.Windows.Forms.Label()
        Me.pnlStockDoctorTempSummary = New System.Windows.Forms.Panel()
        Me.lblStockDoctorTempBalance = New System.Windows.Forms.Label()
        Me.lblStockDoctorTempTitle = New System.Windows.Forms.Label()
        Me.pnlStockDoctorMovementSummary = New System.Windows.Forms.Panel()
        Me.lblStockDoctorMovementBalance = New System.Windows.Forms.Label()
        Me.lblStockDoctorMovementTitle = New System.Windows.Forms.Label()
        Me.pnlStockDoctorHeader = New System.Windows.Forms.Panel()
        Me.lblStockDoctorSubtitle = New System.Windows.Forms.Label()
        Me.lblStockDoctorTitle = New System.Windows.Forms.Label()
        Me.tabMain.SuspendLayout()
        Me.tabSqlRunner.SuspendLayout()
        Me.PanelBottom.SuspendLayout()
        CType(Me.dgwResult, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelTop.SuspendLayout()
        Me.tabStockIssues.SuspendLayout()
        Me.pnlStockGridHost.SuspendLayout()
        CType(Me.dgwStockIssues, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlStockActionBar.SuspendLayout()
        Me.pnlStockSummary.SuspendLayout()
        Me.pnlRepairableSummary.SuspendLayout()
        Me.pnlMovementNegativeSummary.SuspendLayout()
        Me.pnlTempNegativeSummary.SuspendLayout()
        Me.pnlStockHeader.SuspendLayout()
        Me.tabStockComparison.SuspendLayout()
        Me.pnlComparisonGridHost.SuspendLayout()
        CType(Me.dgwStockComparison, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlComparisonActionBar.SuspendLayout()
        Me.pnlComparisonSummary.SuspendLayout()
        Me.pnlComparisonUnsafeSummary.SuspendLayout()
        Me.pnlComparisonMovementOnlySummary.SuspendLayout()
        Me.pnlComparisonTempOnlySummary.SuspendLayout()
        Me.pnlComparisonDiffSummary.SuspendLayout()
        Me.pnlComparisonHeader.SuspendLayout()
        Me.tabStockDoctor.SuspendLayout()
        Me.pnlStockDoctorMovementsGridHost.SuspendLayout()
        CType(Me.dgwStockDoctorMovements, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlStockDoctorSummaryGridHost.SuspendLayout()
        CType(Me.dgwStockDoctorSummary, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlStockDoctorProductCaption.SuspendLayout()
        Me.pnlStockDoctorActionBar.SuspendLayout()
        Me.pnlStockDoctorSummary.SuspendLayout()
        Me.pnlStockDoctorNegativeSummary.SuspendLayout()
        Me.pnlStockDoctorTempSummary.SuspendLayout()
        Me.pnlStockDoctorMovementSummary.SuspendLayout()
        Me.pnlStockDoctorHeader.SuspendLayout()
        Me.SuspendLayout()
        '
        'tabMain
        '
        Me.tabMain.Controls.Add(Me.tabSqlRunner)
        Me.tabMain.Controls.Add(Me.tabStockIssues)
        Me.tabMain.Controls.Add(Me.tabStockComparison)
        Me.tabMain.Controls.Add(Me.tabStockDoctor)
        Me.tabMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabMain.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold)
        Me.tabMain.Location = New System.Drawing.Point(0, 0)
        Me.tabMain.Name = "tabMain"
        Me.tabMain.Padding = New System.Drawing.Point(18, 8)
        Me.tabMain.SelectedIndex = 0
        Me.tabMain.Size = New System.Drawing.Size(1184, 749)
        Me.tabMain.TabIndex = 0
        '
        'tabSqlRunner
        '
        Me.tabSqlRunner.BackColor = System.Drawing.Color.WhiteSmoke
        Me.tabSqlRunner.Controls.Add(Me.PanelBottom)
        Me.tabSqlRunner.Controls.Add(Me.PanelTop)
        Me.tabSqlRunner.Location = New System.Drawing.Point(4, 38)
        Me.tabSqlRunner.Name = "tabSqlRunner"
        Me.tabSqlRunner.Padding = New System.Windows.Forms.Padding(3)
        Me.tabSqlRunner.Size = New System.Drawing.Size(1176, 707)
        Me.tabSqlRunner.TabIndex = 0
        Me.tabSqlRunner.Text = "تشغيل أوامر SQL"
        '
        'PanelBottom
        '
        Me.PanelBottom.Controls.Add(Me.dgwResult)
        Me.PanelBottom.Controls.Add(Me.lblResult)
        Me.PanelBottom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelBottom.Location = New System.Drawing.Point(3, 250)
        Me.PanelBottom.Name = "PanelBottom"
        Me.PanelBottom.Padding = New System.Windows.Forms.Padding(16, 0, 16, 16)
        Me.PanelBottom.Size = New System.Drawing.Size(1170, 454)
        Me.PanelBottom.TabIndex = 1
        '
        'dgwResult
        '
        Me.dgwResult.AllowUserToAddRows = False
        Me.dgwResult.AllowUserToDeleteRows = False
        Me.dgwResult.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.DisplayedCells
        Me.dgwResult.BackgroundColor = System.Drawing.Color.White
        Me.dgwResult.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgwResult.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgwResult.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgwResult.Location = New System.Drawing.Point(16, 36)
        Me.dgwResult.Name = "dgwResult"
        Me.dgwResult.ReadOnly = True
        Me.dgwResult.RowHeadersWidth = 51
        Me.dgwResult.RowTemplate.Height = 26
        Me.dgwResult.Size = New System.Drawing.Size(1138, 402)
        Me.dgwResult.TabIndex = 1
        '
        'lblResult
        '
        Me.lblResult.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblResult.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblResult.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblResult.Location = New System.Drawing.Point(16, 0)
        Me.lblResult.Name = "lblResult"
        Me.lblResult.Size = New System.Drawing.Size(1138, 36)
        Me.lblResult.TabIndex = 0
        Me.lblResult.Text = "النتيجة ستظهر هنا"
        Me.lblResult.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'PanelTop
        '
        Me.PanelTop.BackColor = System.Drawing.Color.White
        Me.PanelTop.Controls.Add(Me.lblHint)
        Me.PanelTop.Controls.Add(Me.Label1)
        Me.PanelTop.Controls.Add(Me.btnClear)
        Me.PanelTop.Controls.Add(Me.btnExecute)
        Me.PanelTop.Controls.Add(Me.txtQuery)
        Me.PanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelTop.Location = New System.Drawing.Point(3, 3)
        Me.PanelTop.Name = "PanelTop"
        Me.PanelTop.Padding = New System.Windows.Forms.Padding(16)
        Me.PanelTop.Size = New System.Drawing.Size(1170, 247)
        Me.PanelTop.TabIndex = 0
        '
        'lblHint
        '
        Me.lblHint.AutoSize = True
        Me.lblHint.ForeColor = System.Drawing.Color.DimGray
        Me.lblHint.Location = New System.Drawing.Point(20, 205)
        Me.lblHint.Name = "lblHint"
        Me.lblHint.Size = New System.Drawing.Size(779, 21)
        Me.lblHint.TabIndex = 4
        Me.lblHint.Text = "يمكنك تنفيذ أوامر SELECT أو أوامر التعديل. سيتم طلب تأكيد قبل تنفيذ أي أوامر تؤثر على البيانات."
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.Label1.Location = New System.Drawing.Point(1027, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(123, 21)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "نص الاستعلام"
        '
        'btnClear
        '
        Me.btnClear.BackColor = System.Drawing.Color.Firebrick
        Me.btnClear.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnClear.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold)
        Me.btnClear.ForeColor = System.Drawing.Color.White
        Me.btnClear.Location = New System.Drawing.Point(16, 161)
        Me.btnClear.Name = "btnClear"
        Me.btnClear.Size = New System.Drawing.Size(120, 34)
        Me.btnClear.TabIndex = 2
        Me.btnClear.Text = "مسح"
        Me.btnClear.UseVisualStyleBackColor = False
        '
        'btnExecute
        '
        Me.btnExecute.BackColor = System.Drawing.Color.SeaGreen
        Me.btnExecute.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnExecute.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold)
        Me.btnExecute.ForeColor = System.Drawing.Color.White
        Me.btnExecute.Location = New System.Drawing.Point(142, 161)
        Me.btnExecute.Name = "btnExecute"
        Me.btnExecute.Size = New System.Drawing.Size(140, 34)
        Me.btnExecute.TabIndex = 1
        Me.btnExecute.Text = "تنفيذ"
        Me.btnExecute.UseVisualStyleBackColor = False
        '
        'txtQuery
        '
        Me.txtQuery.AcceptsReturn = True
        Me.txtQuery.AcceptsTab = True
        Me.txtQuery.Font = New System.Drawing.Font("Consolas", 11.0!)
        Me.txtQuery.Location = New System.Drawing.Point(16, 36)
        Me.txtQuery.Multiline = True
        Me.txtQuery.Name = "txtQuery"
        Me.txtQuery.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtQuery.Size = New System.Drawing.Size(1129, 119)
        Me.txtQuery.TabIndex = 0
        Me.txtQuery.WordWrap = False
        '
        'tabStockIssues
        '
        Me.tabStockIssues.BackColor = System.Drawing.Color.WhiteSmoke
        Me.tabStockIssues.Controls.Add(Me.pnlStockGridHost)
        Me.tabStockIssues.Controls.Add(Me.pnlStockActionBar)
        Me.tabStockIssues.Controls.Add(Me.pnlStockSummary)
        Me.tabStockIssues.Controls.Add(Me.pnlStockHeader)
        Me.tabStockIssues.Location = New System.Drawing.Point(4, 38)
        Me.tabStockIssues.Name = "tabStockIssues"
        Me.tabStockIssues.Padding = New System.Windows.Forms.Padding(3)
        Me.tabStockIssues.Size = New System.Drawing.Size(1176, 707)
        Me.tabStockIssues.TabIndex = 1
        Me.tabStockIssues.Text = "مشاكل الاستوك"
        '
        'pnlStockGridHost
        '
        Me.pnlStockGridHost.Controls.Add(Me.dgwStockIssues)
        Me.pnlStockGridHost.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlStockGridHost.Location = New System.Drawing.Point(3, 233)
        Me.pnlStockGridHost.Name = "pnlStockGridHost"
        Me.pnlStockGridHost.Padding = New System.Windows.Forms.Padding(16, 0, 16, 16)
        Me.pnlStockGridHost.Size = New System.Drawing.Size(1170, 471)
        Me.pnlStockGridHost.TabIndex = 3
        '
        'dgwStockIssues
        '
        Me.dgwStockIssues.AllowUserToAddRows = False
        Me.dgwStockIssues.AllowUserToDeleteRows = False
        Me.dgwStockIssues.AllowUserToResizeRows = False
        Me.dgwStockIssues.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.dgwStockIssues.BackgroundColor = System.Drawing.Color.White
        Me.dgwStockIssues.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgwStockIssues.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgwStockIssues.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colIssueType, Me.colSafeRepairState, Me.colProductCode, Me.colProductName, Me.colBarcode, Me.colExpiryDateText, Me.colTempQty, Me.colMovementQty, Me.colDifferenceQty, Me.colSuggestedAction})
        Me.dgwStockIssues.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgwStockIssues.Location = New System.Drawing.Point(16, 0)
        Me.dgwStockIssues.MultiSelect = False
        Me.dgwStockIssues.Name = "dgwStockIssues"
        Me.dgwStockIssues.ReadOnly = True
        Me.dgwStockIssues.RowHeadersVisible = False
        Me.dgwStockIssues.RowHeadersWidth = 51
        Me.dgwStockIssues.RowTemplate.Height = 28
        Me.dgwStockIssues.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgwStockIssues.Size = New System.Drawing.Size(1138, 455)
        Me.dgwStockIssues.TabIndex = 0
        '
        'colIssueType
        '
        Me.colIssueType.DataPropertyName = "IssueType"
        Me.colIssueType.HeaderText = "نوع المشكلة"
        Me.colIssueType.MinimumWidth = 6
        Me.colIssueType.Name = "colIssueType"
        Me.colIssueType.ReadOnly = True
        Me.colIssueType.Width = 170
        '
        'colSafeRepairState
        '
        Me.colSafeRepairState.DataPropertyName = "SafeRepairState"
        Me.colSafeRepairState.HeaderText = "الإصلاح الآمن"
        Me.colSafeRepairState.MinimumWidth = 6
        Me.colSafeRepairState.Name = "colSafeRepairState"
        Me.colSafeRepairState.ReadOnly = True
        Me.colSafeRepairState.Width = 110
        '
        'colProductCode
        '
        Me.colProductCode.DataPropertyName = "ProductCode"
        Me.colProductCode.HeaderText = "كود الصنف"
        Me.colProductCode.MinimumWidth = 6
        Me.colProductCode.Name = "colProductCode"
        Me.colProductCode.ReadOnly = True
        Me.colProductCode.Width = 110
        '
        'colProductName
        '
        Me.colProductName.DataPropertyName = "ProductName"
        Me.colProductName.HeaderText = "اسم الصنف"
        Me.colProductName.MinimumWidth = 6
        Me.colProductName.Name = "colProductName"
        Me.colProductName.ReadOnly = True
        Me.colProductName.Width = 220
        '
        'colBarcode
        '
        Me.colBarcode.DataPropertyName = "Barcode"
        Me.colBarcode.HeaderText = "الباركود"
        Me.colBarcode.MinimumWidth = 6
        Me.colBarcode.Name = "colBarcode"
        Me.colBarcode.ReadOnly = True
        Me.colBarcode.Width = 140
        '
        'colExpiryDateText
        '
        Me.colExpiryDateText.DataPropertyName = "ExpiryDateText"
        Me.colExpiryDateText.HeaderText = "الصلاحية"
        Me.colExpiryDateText.MinimumWidth = 6
        Me.colExpiryDateText.Name = "colExpiryDateText"
        Me.colExpiryDateText.ReadOnly = True
        Me.colExpiryDateText.Width = 95
        '
        'colTempQty
        '
        Me.colTempQty.DataPropertyName = "TempQty"
        Me.colTempQty.HeaderText = "أقل رصيد"
        Me.colTempQty.MinimumWidth = 6
        Me.colTempQty.Name = "colTempQty"
        Me.colTempQty.ReadOnly = True
        Me.colTempQty.Width = 120
        '
        'colMovementQty
        '
        Me.colMovementQty.DataPropertyName = "MovementQty"
        Me.colMovementQty.HeaderText = "رصيد الحركات"
        Me.colMovementQty.MinimumWidth = 6
        Me.colMovementQty.Name = "colMovementQty"
        Me.colMovementQty.ReadOnly = True
        Me.colMovementQty.Width = 120
        '
        'colDifferenceQty
        '
        Me.colDifferenceQty.DataPropertyName = "DifferenceQty"
        Me.colDifferenceQty.HeaderText = "الفرق"
        Me.colDifferenceQty.MinimumWidth = 6
        Me.colDifferenceQty.Name = "colDifferenceQty"
        Me.colDifferenceQty.ReadOnly = True
        Me.colDifferenceQty.Width = 90
        '
        'colSuggestedAction
        '
        Me.colSuggestedAction.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colSuggestedAction.DataPropertyName = "SuggestedAction"
        Me.colSuggestedAction.HeaderText = "الإجراء المقترح"
        Me.colSuggestedAction.MinimumWidth = 6
        Me.colSuggestedAction.Name = "colSuggestedAction"
        Me.colSuggestedAction.ReadOnly = True
        '
        'pnlStockActionBar
        '
        Me.pnlStockActionBar.BackColor = System.Drawing.Color.White
        Me.pnlStockActionBar.Controls.Add(Me.btnsetstock0)
        Me.pnlStockActionBar.Controls.Add(Me.btnexportexcel)
        Me.pnlStockActionBar.Controls.Add(Me.lblStockIssuesStatus)
        Me.pnlStockActionBar.Controls.Add(Me.btnRefreshStockIssues)
        Me.pnlStockActionBar.Controls.Add(Me.btnSafeRepairStockIssues)
        Me.pnlStockActionBar.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlStockActionBar.Location = New System.Drawing.Point(3, 179)
        Me.pnlStockActionBar.Name = "pnlStockActionBar"
        Me.pnlStockActionBar.Padding = New System.Windows.Forms.Padding(16, 10, 16, 10)
        Me.pnlStockActionBar.Size = New System.Drawing.Size(1170, 54)
        Me.pnlStockActionBar.TabIndex = 2
        '
        'btnsetstock0
        '
        Me.btnsetstock0.BackColor = System.Drawing.Color.Salmon
        Me.btnsetstock0.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnsetstock0.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold)
        Me.btnsetstock0.ForeColor = System.Drawing.Color.White
        Me.btnsetstock0.Location = New System.Drawing.Point(445, 6)
        Me.btnsetstock0.Name = "btnsetstock0"
        Me.btnsetstock0.Size = New System.Drawing.Size(142, 34)
        Me.btnsetstock0.TabIndex = 4
        Me.btnsetstock0.Text = "تصفير السوالب"
        Me.btnsetstock0.UseVisualStyleBackColor = False
        '
        'btnexportexcel
        '
        Me.btnexportexcel.BackColor = System.Drawing.Color.Gold
        Me.btnexportexcel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnexportexcel.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold)
        Me.btnexportexcel.ForeColor = System.Drawing.Color.White
        Me.btnexportexcel.Location = New System.Drawing.Point(8, 7)
        Me.btnexportexcel.Name = "btnexportexcel"
        Me.btnexportexcel.Size = New System.Drawing.Size(138, 34)
        Me.btnexportexcel.TabIndex = 3
        Me.btnexportexcel.Text = "تصدير اكسيل"
        Me.btnexportexcel.UseVisualStyleBackColor = False
        '
        'lblStockIssuesStatus
        '
        Me.lblStockIssuesStatus.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblStockIssuesStatus.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold)
        Me.lblStockIssuesStatus.ForeColor = System.Drawing.Color.DimGray
        Me.lblStockIssuesStatus.Location = New System.Drawing.Point(603, 7)
        Me.lblStockIssuesStatus.Name = "lblStockIssuesStatus"
        Me.lblStockIssuesStatus.Size = New System.Drawing.Size(561, 34)
        Me.lblStockIssuesStatus.TabIndex = 2
        Me.lblStockIssuesStatus.Text = "اضغط تحديث لتحميل المشاكل الحالية."
        Me.lblStockIssuesStatus.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnRefreshStockIssues
        '
        Me.btnRefreshStockIssues.BackColor = System.Drawing.Color.SteelBlue
        Me.btnRefreshStockIssues.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRefreshStockIssues.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold)
        Me.btnRefreshStockIssues.ForeColor = System.Drawing.Color.White
        Me.btnRefreshStockIssues.Location = New System.Drawing.Point(297, 7)
        Me.btnRefreshStockIssues.Name = "btnRefreshStockIssues"
        Me.btnRefreshStockIssues.Size = New System.Drawing.Size(142, 34)
        Me.btnRefreshStockIssues.TabIndex = 1
        Me.btnRefreshStockIssues.Text = "تحديث المشاكل"
        Me.btnRefreshStockIssues.UseVisualStyleBackColor = False
        '
        'btnSafeRepairStockIssues
        '
        Me.btnSafeRepairStockIssues.BackColor = System.Drawing.Color.SeaGreen
        Me.btnSafeRepairStockIssues.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSafeRepairStockIssues.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold)
        Me.btnSafeRepairStockIssues.ForeColor = System.Drawing.Color.White
        Me.btnSafeRepairStockIssues.Location = New System.Drawing.Point(152, 7)
        Me.btnSafeRepairStockIssues.Name = "btnSafeRepairStockIssues"
        Me.btnSafeRepairStockIssues.Size = New System.Drawing.Size(138, 34)
        Me.btnSafeRepairStockIssues.TabIndex = 0
        Me.btnSafeRepairStockIssues.Text = "إصلاح آمن"
        Me.btnSafeRepairStockIssues.UseVisualStyleBackColor = False
        '
        'pnlStockSummary
        '
        Me.pnlStockSummary.BackColor = System.Drawing.Color.WhiteSmoke
        Me.pnlStockSummary.Controls.Add(Me.pnlRepairableSummary)
        Me.pnlStockSummary.Controls.Add(Me.pnlMovementNegativeSummary)
        Me.pnlStockSummary.Controls.Add(Me.pnlTempNegativeSummary)
        Me.pnlStockSummary.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlStockSummary.Location = New System.Drawing.Point(3, 95)
        Me.pnlStockSummary.Name = "pnlStockSummary"
        Me.pnlStockSummary.Padding = New System.Windows.Forms.Padding(16, 14, 16, 14)
        Me.pnlStockSummary.Size = New System.Drawing.Size(1170, 84)
        Me.pnlStockSummary.TabIndex = 1
        '
        'pnlRepairableSummary
        '
        Me.pnlRepairableSummary.BackColor = System.Drawing.Color.FromArgb(CType(CType(222, Byte), Integer), CType(CType(242, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.pnlRepairableSummary.Controls.Add(Me.lblRepairableCount)
        Me.pnlRepairableSummary.Controls.Add(Me.lblRepairableTitle)
        Me.pnlRepairableSummary.Location = New System.Drawing.Point(16, 14)
        Me.pnlRepairableSummary.Name = "pnlRepairableSummary"
        Me.pnlRepairableSummary.Size = New System.Drawing.Size(360, 56)
        Me.pnlRepairableSummary.TabIndex = 2
        '
        'lblRepairableCount
        '
        Me.lblRepairableCount.Dock = System.Windows.Forms.DockStyle.Left
        Me.lblRepairableCount.Font = New System.Drawing.Font("Tahoma", 13.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRepairableCount.ForeColor = System.Drawing.Color.SeaGreen
        Me.lblRepairableCount.Location = New System.Drawing.Point(0, 0)
        Me.lblRepairableCount.Name = "lblRepairableCount"
        Me.lblRepairableCount.Size = New System.Drawing.Size(79, 56)
        Me.lblRepairableCount.TabIndex = 1
        Me.lblRepairableCount.Text = "0"
        Me.lblRepairableCount.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblRepairableTitle
        '
        Me.lblRepairableTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblRepairableTitle.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblRepairableTitle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(33, Byte), Integer), CType(CType(84, Byte), Integer), CType(CType(48, Byte), Integer))
        Me.lblRepairableTitle.Location = New System.Drawing.Point(0, 0)
        Me.lblRepairableTitle.Name = "lblRepairableTitle"
        Me.lblRepairableTitle.Padding = New System.Windows.Forms.Padding(0, 0, 18, 0)
        Me.lblRepairableTitle.Size = New System.Drawing.Size(360, 56)
        Me.lblRepairableTitle.TabIndex = 0
        Me.lblRepairableTitle.Text = "مشاكل قابلة للإصلاح الآمن"
        Me.lblRepairableTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pnlMovementNegativeSummary
        '
        Me.pnlMovementNegativeSummary.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(236, Byte), Integer))
        Me.pnlMovementNegativeSummary.Controls.Add(Me.lblMovementNegativeCount)
        Me.pnlMovementNegativeSummary.Controls.Add(Me.lblMovementNegativeTitle)
        Me.pnlMovementNegativeSummary.Location = New System.Drawing.Point(405, 14)
        Me.pnlMovementNegativeSummary.Name = "pnlMovementNegativeSummary"
        Me.pnlMovementNegativeSummary.Size = New System.Drawing.Size(360, 56)
        Me.pnlMovementNegativeSummary.TabIndex = 1
        '
        'lblMovementNegativeCount
        '
        Me.lblMovementNegativeCount.Dock = System.Windows.Forms.DockStyle.Left
        Me.lblMovementNegativeCount.Font = New System.Drawing.Font("Tahoma", 13.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMovementNegativeCount.ForeColor = System.Drawing.Color.Firebrick
        Me.lblMovementNegativeCount.Location = New System.Drawing.Point(0, 0)
        Me.lblMovementNegativeCount.Name = "lblMovementNegativeCount"
        Me.lblMovementNegativeCount.Size = New System.Drawing.Size(67, 56)
        Me.lblMovementNegativeCount.TabIndex = 1
        Me.lblMovementNegativeCount.Text = "0"
        Me.lblMovementNegativeCount.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblMovementNegativeTitle
        '
        Me.lblMovementNegativeTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblMovementNegativeTitle.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblMovementNegativeTitle.ForeColor = System.Drawing.Color.Firebrick
        Me.lblMovementNegativeTitle.Location = New System.Drawing.Point(0, 0)
        Me.lblMovementNegativeTitle.Name = "lblMovementNegativeTitle"
        Me.lblMovementNegativeTitle.Padding = New System.Windows.Forms.Padding(0, 0, 18, 0)
        Me.lblMovementNegativeTitle.Size = New System.Drawing.Size(360, 56)
        Me.lblMovementNegativeTitle.TabIndex = 0
        Me.lblMovementNegativeTitle.Text = "رصيد سالب في StockMovement"
        Me.lblMovementNegativeTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pnlTempNegativeSummary
        '
        Me.pnlTempNegativeSummary.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(244, Byte), Integer), CType(CType(223, Byte), Integer))
        Me.pnlTempNegativeSummary.Controls.Add(Me.lblTempNegativeCount)
        Me.pnlTempNegativeSummary.Controls.Add(Me.lblTempNegativeTitle)
        Me.pnlTempNegativeSummary.Location = New System.Drawing.Point(794, 14)
        Me.pnlTempNegativeSummary.Name = "pnlTempNegativeSummary"
        Me.pnlTempNegativeSummary.Size = New System.Drawing.Size(360, 56)
        Me.pnlTempNegativeSummary.TabIndex = 0
        '
        'lblTempNegativeCount
        '
        Me.lblTempNegativeCount.Dock = System.Windows.Forms.DockStyle.Left
        Me.lblTempNegativeCount.Font = New System.Drawing.Font("Tahoma", 13.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTempNegativeCount.ForeColor = System.Drawing.Color.DarkOrange
        Me.lblTempNegativeCount.Location = New System.Drawing.Point(0, 0)
        Me.lblTempNegativeCount.Name = "lblTempNegativeCount"
        Me.lblTempNegativeCount.Size = New System.Drawing.Size(75, 56)
        Me.lblTempNegativeCount.TabIndex = 1
        Me.lblTempNegativeCount.Text = "0"
        Me.lblTempNegativeCount.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblTempNegativeTitle
        '
        Me.lblTempNegativeTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTempNegativeTitle.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblTempNegativeTitle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(160, Byte), Integer), CType(CType(94, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblTempNegativeTitle.Location = New System.Drawing.Point(0, 0)
        Me.lblTempNegativeTitle.Name = "lblTempNegativeTitle"
        Me.lblTempNegativeTitle.Padding = New System.Windows.Forms.Padding(0, 0, 18, 0)
        Me.lblTempNegativeTitle.Size = New System.Drawing.Size(360, 56)
        Me.lblTempNegativeTitle.TabIndex = 0
        Me.lblTempNegativeTitle.Text = "هبوط تحت الصفر"
        Me.lblTempNegativeTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pnlStockHeader
        '
        Me.pnlStockHeader.BackColor = System.Drawing.Color.FromArgb(CType(CType(37, Byte), Integer), CType(CType(84, Byte), Integer), CType(CType(86, Byte), Integer))
        Me.pnlStockHeader.Controls.Add(Me.lblStockIssuesSubtitle)
        Me.pnlStockHeader.Controls.Add(Me.lblStockIssuesTitle)
        Me.pnlStockHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlStockHeader.Location = New System.Drawing.Point(3, 3)
        Me.pnlStockHeader.Name = "pnlStockHeader"
        Me.pnlStockHeader.Size = New System.Drawing.Size(1170, 92)
        Me.pnlStockHeader.TabIndex = 0
        '
        'lblStockIssuesSubtitle
        '
        Me.lblStockIssuesSubtitle.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblStockIssuesSubtitle.Font = New System.Drawing.Font("Tahoma", 9.75!)
        Me.lblStockIssuesSubtitle.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.lblStockIssuesSubtitle.Location = New System.Drawing.Point(0, 50)
        Me.lblStockIssuesSubtitle.Name = "lblStockIssuesSubtitle"
        Me.lblStockIssuesSubtitle.Padding = New System.Windows.Forms.Padding(24, 0, 24, 0)
        Me.lblStockIssuesSubtitle.Size = New System.Drawing.Size(1170, 27)
        Me.lblStockIssuesSubtitle.TabIndex = 1
        Me.lblStockIssuesSubtitle.Text = "يعرض الحالات الحرجة في الرصيد ويقدم إصلاحًا محافظًا للرصيد المؤقت فقط."
        Me.lblStockIssuesSubtitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblStockIssuesTitle
        '
        Me.lblStockIssuesTitle.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblStockIssuesTitle.Font = New System.Drawing.Font("Tahoma", 16.0!, System.Drawing.FontStyle.Bold)
        Me.lblStockIssuesTitle.ForeColor = System.Drawing.Color.White
        Me.lblStockIssuesTitle.Location = New System.Drawing.Point(0, 0)
        Me.lblStockIssuesTitle.Name = "lblStockIssuesTitle"
        Me.lblStockIssuesTitle.Padding = New System.Windows.Forms.Padding(24, 12, 24, 0)
        Me.lblStockIssuesTitle.Size = New System.Drawing.Size(1170, 50)
        Me.lblStockIssuesTitle.TabIndex = 0
        Me.lblStockIssuesTitle.Text = "مركز تشخيص مشاكل الاستوك"
        Me.lblStockIssuesTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'tabStockComparison
        '
        Me.tabStockComparison.BackColor = System.Drawing.Color.WhiteSmoke
        Me.tabStockComparison.Controls.Add(Me.pnlComparisonGridHost)
        Me.tabStockComparison.Controls.Add(Me.pnlComparisonActionBar)
        Me.tabStockComparison.Controls.Add(Me.pnlComparisonSummary)
        Me.tabStockComparison.Controls.Add(Me.pnlComparisonHeader)
        Me.tabStockComparison.Location = New System.Drawing.Point(4, 38)
        Me.tabStockComparison.Name = "tabStockComparison"
        Me.tabStockComparison.Padding = New System.Windows.Forms.Padding(3)
        Me.tabStockComparison.Size = New System.Drawing.Size(1176, 707)
        Me.tabStockComparison.TabIndex = 2
        Me.tabStockComparison.Text = "مقارنة الأرصدة"
        '
        'pnlComparisonGridHost
        '
        Me.pnlComparisonGridHost.Controls.Add(Me.dgwStockComparison)
        Me.pnlComparisonGridHost.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlComparisonGridHost.Location = New System.Drawing.Point(3, 233)
        Me.pnlComparisonGridHost.Name = "pnlComparisonGridHost"
        Me.pnlComparisonGridHost.Padding = New System.Windows.Forms.Padding(16, 0, 16, 16)
        Me.pnlComparisonGridHost.Size = New System.Drawing.Size(1170, 471)
        Me.pnlComparisonGridHost.TabIndex = 3
        '
        'dgwStockComparison
        '
        Me.dgwStockComparison.AllowUserToAddRows = False
        Me.dgwStockComparison.AllowUserToDeleteRows = False
        Me.dgwStockComparison.AllowUserToResizeRows = False
        Me.dgwStockComparison.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.dgwStockComparison.BackgroundColor = System.Drawing.Color.White
        Me.dgwStockComparison.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgwStockComparison.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgwStockComparison.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colComparisonDifferenceType, Me.colComparisonRootCause, Me.colComparisonSafeStep, Me.colComparisonProductCode, Me.colComparisonProductName, Me.colComparisonBarcode, Me.colComparisonExpiryDateText, Me.colComparisonTempQty, Me.colComparisonMovementQty, Me.colComparisonDifferenceQty})
        Me.dgwStockComparison.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgwStockComparison.Location = New System.Drawing.Point(16, 0)
        Me.dgwStockComparison.MultiSelect = False
        Me.dgwStockComparison.Name = "dgwStockComparison"
        Me.dgwStockComparison.ReadOnly = True
        Me.dgwStockComparison.RowHeadersVisible = False
        Me.dgwStockComparison.RowHeadersWidth = 51
        Me.dgwStockComparison.RowTemplate.Height = 28
        Me.dgwStockComparison.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgwStockComparison.Size = New System.Drawing.Size(1138, 455)
        Me.dgwStockComparison.TabIndex = 0
        '
        'colComparisonDifferenceType
        '
        Me.colComparisonDifferenceType.DataPropertyName = "DifferenceTypeText"
        Me.colComparisonDifferenceType.HeaderText = "نوع الفرق"
        Me.colComparisonDifferenceType.MinimumWidth = 6
        Me.colComparisonDifferenceType.Name = "colComparisonDifferenceType"
        Me.colComparisonDifferenceType.ReadOnly = True
        Me.colComparisonDifferenceType.Width = 120
        '
        'colComparisonRootCause
        '
        Me.colComparisonRootCause.DataPropertyName = "RootCauseText"
        Me.colComparisonRootCause.HeaderText = "السبب المرجح"
        Me.colComparisonRootCause.MinimumWidth = 6
        Me.colComparisonRootCause.Name = "colComparisonRootCause"
        Me.colComparisonRootCause.ReadOnly = True
        Me.colComparisonRootCause.Width = 150
        '
        'colComparisonSafeStep
        '
        Me.colComparisonSafeStep.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colComparisonSafeStep.DataPropertyName = "SafeStepText"
        Me.colComparisonSafeStep.HeaderText = "الخطوة الأنسب"
        Me.colComparisonSafeStep.MinimumWidth = 230
        Me.colComparisonSafeStep.Name = "colComparisonSafeStep"
        Me.colComparisonSafeStep.ReadOnly = True
        '
        'colComparisonProductCode
        '
        Me.colComparisonProductCode.DataPropertyName = "ProductCode"
        Me.colComparisonProductCode.HeaderText = "الكود"
        Me.colComparisonProductCode.MinimumWidth = 6
        Me.colComparisonProductCode.Name = "colComparisonProductCode"
        Me.colComparisonProductCode.ReadOnly = True
        Me.colComparisonProductCode.Width = 95
        '
        'colComparisonProductName
        '
        Me.colComparisonProductName.DataPropertyName = "ProductName"
        Me.colComparisonProductName.HeaderText = "الصنف"
        Me.colComparisonProductName.MinimumWidth = 6
        Me.colComparisonProductName.Name = "colComparisonProductName"
        Me.colComparisonProductName.ReadOnly = True
        Me.colComparisonProductName.Width = 220
        '
        'colComparisonBarcode
        '
        Me.colComparisonBarcode.DataPropertyName = "Barcode"
        Me.colComparisonBarcode.HeaderText = "الباركود"
        Me.colComparisonBarcode.MinimumWidth = 6
        Me.colComparisonBarcode.Name = "colComparisonBarcode"
        Me.colComparisonBarcode.ReadOnly = True
        Me.colComparisonBarcode.Width = 120
        '
        'colComparisonExpiryDateText
        '
        Me.colComparisonExpiryDateText.DataPropertyName = "ExpiryDateText"
        Me.colComparisonExpiryDateText.HeaderText = "الصلاحية"
        Me.colComparisonExpiryDateText.MinimumWidth = 6
        Me.colComparisonExpiryDateText.Name = "colComparisonExpiryDateText"
        Me.colComparisonExpiryDateText.ReadOnly = True
        Me.colComparisonExpiryDateText.Width = 90
        '
        'colComparisonTempQty
        '
        Me.colComparisonTempQty.DataPropertyName = "TempQty"
        Me.colComparisonTempQty.HeaderText = "إجمالي الوارد"
        Me.colComparisonTempQty.MinimumWidth = 6
        Me.colComparisonTempQty.Name = "colComparisonTempQty"
        Me.colComparisonTempQty.ReadOnly = True
        Me.colComparisonTempQty.Width = 95
        '
        'colComparisonMovementQty
        '
        Me.colComparisonMovementQty.DataPropertyName = "MovementQty"
        Me.colComparisonMovementQty.HeaderText = "رصيد الحركات"
        Me.colComparisonMovementQty.MinimumWidth = 6
        Me.colComparisonMovementQty.Name = "colComparisonMovementQty"
        Me.colComparisonMovementQty.ReadOnly = True
        Me.colComparisonMovementQty.Width = 110
        '
        'colComparisonDifferenceQty
        '
        Me.colComparisonDifferenceQty.DataPropertyName = "DifferenceQty"
        Me.colComparisonDifferenceQty.HeaderText = "الفرق"
        Me.colComparisonDifferenceQty.MinimumWidth = 6
        Me.colComparisonDifferenceQty.Name = "colComparisonDifferenceQty"
        Me.colComparisonDifferenceQty.ReadOnly = True
        Me.colComparisonDifferenceQty.Width = 90
        '
        'pnlComparisonActionBar
        '
        Me.pnlComparisonActionBar.BackColor = System.Drawing.Color.White
        Me.pnlComparisonActionBar.Controls.Add(Me.btnOpenSafeSyncQueryInSql)
        Me.pnlComparisonActionBar.Controls.Add(Me.btnOpenComparisonQueryInSql)
        Me.pnlComparisonActionBar.Controls.Add(Me.btnExportStockComparison)
        Me.pnlComparisonActionBar.Controls.Add(Me.btnRefreshStockComparison)
        Me.pnlComparisonActionBar.Controls.Add(Me.cboStockComparisonFilter)
        Me.pnlComparisonActionBar.Controls.Add(Me.lblStockComparisonFilter)
        Me.pnlComparisonActionBar.Controls.Add(Me.lblStockComparisonStatus)
        Me.pnlComparisonActionBar.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlComparisonActionBar.Location = New System.Drawing.Point(3, 179)
        Me.pnlComparisonActionBar.Name = "pnlComparisonActionBar"
        Me.pnlComparisonActionBar.Padding = New System.Windows.Forms.Padding(16, 8, 16, 8)
        Me.pnlComparisonActionBar.Size = New System.Drawing.Size(1170, 54)
        Me.pnlComparisonActionBar.TabIndex = 2
        '
        'btnOpenSafeSyncQueryInSql
        '
        Me.btnOpenSafeSyncQueryInSql.BackColor = System.Drawing.Color.FromArgb(CType(CType(180, Byte), Integer), CType(CType(120, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.btnOpenSafeSyncQueryInSql.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnOpenSafeSyncQueryInSql.Font = New System.Drawing.Font("Tahoma", 8.75!, System.Drawing.FontStyle.Bold)
        Me.btnOpenSafeSyncQueryInSql.ForeColor = System.Drawing.Color.White
        Me.btnOpenSafeSyncQueryInSql.Location = New System.Drawing.Point(16, 8)
        Me.btnOpenSafeSyncQueryInSql.Name = "btnOpenSafeSyncQueryInSql"
        Me.btnOpenSafeSyncQueryInSql.Size = New System.Drawing.Size(150, 34)
        Me.btnOpenSafeSyncQueryInSql.TabIndex = 6
        Me.btnOpenSafeSyncQueryInSql.Text = "فتح SQL المزامنة"
        Me.btnOpenSafeSyncQueryInSql.UseVisualStyleBackColor = False
        '
        'btnOpenComparisonQueryInSql
        '
        Me.btnOpenComparisonQueryInSql.BackColor = System.Drawing.Color.FromArgb(CType(CType(93, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(155, Byte), Integer))
        Me.btnOpenComparisonQueryInSql.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnOpenComparisonQueryInSql.Font = New System.Drawing.Font("Tahoma", 8.75!, System.Drawing.FontStyle.Bold)
        Me.btnOpenComparisonQueryInSql.ForeColor = System.Drawing.Color.White
        Me.btnOpenComparisonQueryInSql.Location = New System.Drawing.Point(172, 8)
        Me.btnOpenComparisonQueryInSql.Name = "btnOpenComparisonQueryInSql"
        Me.btnOpenComparisonQueryInSql.Size = New System.Drawing.Size(150, 34)
        Me.btnOpenComparisonQueryInSql.TabIndex = 5
        Me.btnOpenComparisonQueryInSql.Text = "فتح SQL المقارنة"
        Me.btnOpenComparisonQueryInSql.UseVisualStyleBackColor = False
        '
        'btnExportStockComparison
        '
        Me.btnExportStockComparison.BackColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(90, Byte), Integer), CType(CType(140, Byte), Integer))
        Me.btnExportStockComparison.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnExportStockComparison.Font = New System.Drawing.Font("Tahoma", 8.75!, System.Drawing.FontStyle.Bold)
        Me.btnExportStockComparison.ForeColor = System.Drawing.Color.White
        Me.btnExportStockComparison.Location = New System.Drawing.Point(328, 8)
        Me.btnExportStockComparison.Name = "btnExportStockComparison"
        Me.btnExportStockComparison.Size = New System.Drawing.Size(120, 34)
        Me.btnExportStockComparison.TabIndex = 4
        Me.btnExportStockComparison.Text = "تصدير"
        Me.btnExportStockComparison.UseVisualStyleBackColor = False
        '
        'btnRefreshStockComparison
        '
        Me.btnRefreshStockComparison.BackColor = System.Drawing.Color.SeaGreen
        Me.btnRefreshStockComparison.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRefreshStockComparison.Font = New System.Drawing.Font("Tahoma", 8.75!, System.Drawing.FontStyle.Bold)
        Me.btnRefreshStockComparison.ForeColor = System.Drawing.Color.White
        Me.btnRefreshStockComparison.Location = New System.Drawing.Point(454, 8)
        Me.btnRefreshStockComparison.Name = "btnRefreshStockComparison"
        Me.btnRefreshStockComparison.Size = New System.Drawing.Size(120, 34)
        Me.btnRefreshStockComparison.TabIndex = 3
        Me.btnRefreshStockComparison.Text = "تحديث"
        Me.btnRefreshStockComparison.UseVisualStyleBackColor = False
        '
        'cboStockComparisonFilter
        '
        Me.cboStockComparisonFilter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboStockComparisonFilter.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.cboStockComparisonFilter.FormattingEnabled = True
        Me.cboStockComparisonFilter.Items.AddRange(New Object() {"الكل", IssueTypeNegativeCurrent, "هبوط أثناء التسلسل", "بدون مرجع", "بدون باركود", "بدون صلاحية", "جاهز للتصحيح", "مراجعة يدوية"})
        Me.cboStockComparisonFilter.Location = New System.Drawing.Point(580, 10)
        Me.cboStockComparisonFilter.Name = "cboStockComparisonFilter"
        Me.cboStockComparisonFilter.Size = New System.Drawing.Size(170, 26)
        Me.cboStockComparisonFilter.TabIndex = 2
        '
        'lblStockComparisonFilter
        '
        Me.lblStockComparisonFilter.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblStockComparisonFilter.Location = New System.Drawing.Point(756, 10)
        Me.lblStockComparisonFilter.Name = "lblStockComparisonFilter"
        Me.lblStockComparisonFilter.Size = New System.Drawing.Size(70, 26)
        Me.lblStockComparisonFilter.TabIndex = 1
        Me.lblStockComparisonFilter.Text = "فلتر"
        Me.lblStockComparisonFilter.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblStockComparisonStatus
        '
        Me.lblStockComparisonStatus.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblStockComparisonStatus.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.lblStockComparisonStatus.ForeColor = System.Drawing.Color.FromArgb(CType(CType(44, Byte), Integer), CType(CType(62, Byte), Integer), CType(CType(80, Byte), Integer))
        Me.lblStockComparisonStatus.Location = New System.Drawing.Point(832, 7)
        Me.lblStockComparisonStatus.Name = "lblStockComparisonStatus"
        Me.lblStockComparisonStatus.Size = New System.Drawing.Size(332, 34)
        Me.lblStockComparisonStatus.TabIndex = 0
        Me.lblStockComparisonStatus.Text = "اضغط تحديث لتحليل الرصيد الحالي من StockMovement."
        Me.lblStockComparisonStatus.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'pnlComparisonSummary
        '
        Me.pnlComparisonSummary.Controls.Add(Me.pnlComparisonUnsafeSummary)
        Me.pnlComparisonSummary.Controls.Add(Me.pnlComparisonMovementOnlySummary)
        Me.pnlComparisonSummary.Controls.Add(Me.pnlComparisonTempOnlySummary)
        Me.pnlComparisonSummary.Controls.Add(Me.pnlComparisonDiffSummary)
        Me.pnlComparisonSummary.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlComparisonSummary.Location = New System.Drawing.Point(3, 95)
        Me.pnlComparisonSummary.Name = "pnlComparisonSummary"
        Me.pnlComparisonSummary.Padding = New System.Windows.Forms.Padding(16, 14, 16, 14)
        Me.pnlComparisonSummary.Size = New System.Drawing.Size(1170, 84)
        Me.pnlComparisonSummary.TabIndex = 1
        '
        'pnlComparisonUnsafeSummary
        '
        Me.pnlComparisonUnsafeSummary.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(242, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.pnlComparisonUnsafeSummary.Controls.Add(Me.lblStockComparisonUnsafeCount)
        Me.pnlComparisonUnsafeSummary.Controls.Add(Me.lblComparisonUnsafeTitle)
        Me.pnlComparisonUnsafeSummary.Location = New System.Drawing.Point(16, 14)
        Me.pnlComparisonUnsafeSummary.Name = "pnlComparisonUnsafeSummary"
        Me.pnlComparisonUnsafeSummary.Size = New System.Drawing.Size(270, 56)
        Me.pnlComparisonUnsafeSummary.TabIndex = 3
        '
        'lblStockComparisonUnsafeCount
        '
        Me.lblStockComparisonUnsafeCount.Dock = System.Windows.Forms.DockStyle.Left
        Me.lblStockComparisonUnsafeCount.Font = New System.Drawing.Font("Tahoma", 13.8!, System.Drawing.FontStyle.Bold)
        Me.lblStockComparisonUnsafeCount.ForeColor = System.Drawing.Color.Firebrick
        Me.lblStockComparisonUnsafeCount.Location = New System.Drawing.Point(0, 0)
        Me.lblStockComparisonUnsafeCount.Name = "lblStockComparisonUnsafeCount"
        Me.lblStockComparisonUnsafeCount.Size = New System.Drawing.Size(67, 56)
        Me.lblStockComparisonUnsafeCount.TabIndex = 1
        Me.lblStockComparisonUnsafeCount.Text = "0"
        Me.lblStockComparisonUnsafeCount.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblComparisonUnsafeTitle
        '
        Me.lblComparisonUnsafeTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblComparisonUnsafeTitle.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblComparisonUnsafeTitle.ForeColor = System.Drawing.Color.Firebrick
        Me.lblComparisonUnsafeTitle.Location = New System.Drawing.Point(0, 0)
        Me.lblComparisonUnsafeTitle.Name = "lblComparisonUnsafeTitle"
        Me.lblComparisonUnsafeTitle.Padding = New System.Windows.Forms.Padding(0, 0, 18, 0)
        Me.lblComparisonUnsafeTitle.Size = New System.Drawing.Size(270, 56)
        Me.lblComparisonUnsafeTitle.TabIndex = 0
        Me.lblComparisonUnsafeTitle.Text = "مراجعة يدوية أولاً"
        Me.lblComparisonUnsafeTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pnlComparisonMovementOnlySummary
        '
        Me.pnlComparisonMovementOnlySummary.BackColor = System.Drawing.Color.FromArgb(CType(CType(237, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.pnlComparisonMovementOnlySummary.Controls.Add(Me.lblStockComparisonMovementOnlyCount)
        Me.pnlComparisonMovementOnlySummary.Controls.Add(Me.lblComparisonMovementOnlyTitle)
        Me.pnlComparisonMovementOnlySummary.Location = New System.Drawing.Point(305, 14)
        Me.pnlComparisonMovementOnlySummary.Name = "pnlComparisonMovementOnlySummary"
        Me.pnlComparisonMovementOnlySummary.Size = New System.Drawing.Size(270, 56)
        Me.pnlComparisonMovementOnlySummary.TabIndex = 2
        '
        'lblStockComparisonMovementOnlyCount
        '
        Me.lblStockComparisonMovementOnlyCount.Dock = System.Windows.Forms.DockStyle.Left
        Me.lblStockComparisonMovementOnlyCount.Font = New System.Drawing.Font("Tahoma", 13.8!, System.Drawing.FontStyle.Bold)
        Me.lblStockComparisonMovementOnlyCount.ForeColor = System.Drawing.Color.FromArgb(CType(CType(30, Byte), Integer), CType(CType(90, Byte), Integer), CType(CType(140, Byte), Integer))
        Me.lblStockComparisonMovementOnlyCount.Location = New System.Drawing.Point(0, 0)
        Me.lblStockComparisonMovementOnlyCount.Name = "lblStockComparisonMovementOnlyCount"
        Me.lblStockComparisonMovementOnlyCount.Size = New System.Drawing.Size(67, 56)
        Me.lblStockComparisonMovementOnlyCount.TabIndex = 1
        Me.lblStockComparisonMovementOnlyCount.Text = "0"
        Me.lblStockComparisonMovementOnlyCount.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblComparisonMovementOnlyTitle
        '
        Me.lblComparisonMovementOnlyTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblComparisonMovementOnlyTitle.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblComparisonMovementOnlyTitle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(30, Byte), Integer), CType(CType(90, Byte), Integer), CType(CType(140, Byte), Integer))
        Me.lblComparisonMovementOnlyTitle.Location = New System.Drawing.Point(0, 0)
        Me.lblComparisonMovementOnlyTitle.Name = "lblComparisonMovementOnlyTitle"
        Me.lblComparisonMovementOnlyTitle.Padding = New System.Windows.Forms.Padding(0, 0, 18, 0)
        Me.lblComparisonMovementOnlyTitle.Size = New System.Drawing.Size(270, 56)
        Me.lblComparisonMovementOnlyTitle.TabIndex = 0
        Me.lblComparisonMovementOnlyTitle.Text = "في الحركات فقط"
        Me.lblComparisonMovementOnlyTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pnlComparisonTempOnlySummary
        '
        Me.pnlComparisonTempOnlySummary.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(248, Byte), Integer), CType(CType(232, Byte), Integer))
        Me.pnlComparisonTempOnlySummary.Controls.Add(Me.lblStockComparisonTempOnlyCount)
        Me.pnlComparisonTempOnlySummary.Controls.Add(Me.lblComparisonTempOnlyTitle)
        Me.pnlComparisonTempOnlySummary.Location = New System.Drawing.Point(594, 14)
        Me.pnlComparisonTempOnlySummary.Name = "pnlComparisonTempOnlySummary"
        Me.pnlComparisonTempOnlySummary.Size = New System.Drawing.Size(270, 56)
        Me.pnlComparisonTempOnlySummary.TabIndex = 1
        '
        'lblStockComparisonTempOnlyCount
        '
        Me.lblStockComparisonTempOnlyCount.Dock = System.Windows.Forms.DockStyle.Left
        Me.lblStockComparisonTempOnlyCount.Font = New System.Drawing.Font("Tahoma", 13.8!, System.Drawing.FontStyle.Bold)
        Me.lblStockComparisonTempOnlyCount.ForeColor = System.Drawing.Color.DarkOrange
        Me.lblStockComparisonTempOnlyCount.Location = New System.Drawing.Point(0, 0)
        Me.lblStockComparisonTempOnlyCount.Name = "lblStockComparisonTempOnlyCount"
        Me.lblStockComparisonTempOnlyCount.Size = New System.Drawing.Size(67, 56)
        Me.lblStockComparisonTempOnlyCount.TabIndex = 1
        Me.lblStockComparisonTempOnlyCount.Text = "0"
        Me.lblStockComparisonTempOnlyCount.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblComparisonTempOnlyTitle
        '
        Me.lblComparisonTempOnlyTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblComparisonTempOnlyTitle.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblComparisonTempOnlyTitle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(160, Byte), Integer), CType(CType(94, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblComparisonTempOnlyTitle.Location = New System.Drawing.Point(0, 0)
        Me.lblComparisonTempOnlyTitle.Name = "lblComparisonTempOnlyTitle"
        Me.lblComparisonTempOnlyTitle.Padding = New System.Windows.Forms.Padding(0, 0, 18, 0)
        Me.lblComparisonTempOnlyTitle.Size = New System.Drawing.Size(270, 56)
        Me.lblComparisonTempOnlyTitle.TabIndex = 0
        Me.lblComparisonTempOnlyTitle.Text = IssueTypeNegativeCurrent
        Me.lblComparisonTempOnlyTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pnlComparisonDiffSummary
        '
        Me.pnlComparisonDiffSummary.BackColor = System.Drawing.Color.FromArgb(CType(CType(239, Byte), Integer), CType(CType(249, Byte), Integer), CType(CType(243, Byte), Integer))
        Me.pnlComparisonDiffSummary.Controls.Add(Me.lblStockComparisonDiffCount)
        Me.pnlComparisonDiffSummary.Controls.Add(Me.lblComparisonDiffTitle)
        Me.pnlComparisonDiffSummary.Location = New System.Drawing.Point(883, 14)
        Me.pnlComparisonDiffSummary.Name = "pnlComparisonDiffSummary"
        Me.pnlComparisonDiffSummary.Size = New System.Drawing.Size(270, 56)
        Me.pnlComparisonDiffSummary.TabIndex = 0
        '
        'lblStockComparisonDiffCount
        '
        Me.lblStockComparisonDiffCount.Dock = System.Windows.Forms.DockStyle.Left
        Me.lblStockComparisonDiffCount.Font = New System.Drawing.Font("Tahoma", 13.8!, System.Drawing.FontStyle.Bold)
        Me.lblStockComparisonDiffCount.ForeColor = System.Drawing.Color.SeaGreen
        Me.lblStockComparisonDiffCount.Location = New System.Drawing.Point(0, 0)
        Me.lblStockComparisonDiffCount.Name = "lblStockComparisonDiffCount"
        Me.lblStockComparisonDiffCount.Size = New System.Drawing.Size(67, 56)
        Me.lblStockComparisonDiffCount.TabIndex = 1
        Me.lblStockComparisonDiffCount.Text = "0"
        Me.lblStockComparisonDiffCount.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblComparisonDiffTitle
        '
        Me.lblComparisonDiffTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblComparisonDiffTitle.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblComparisonDiffTitle.ForeColor = System.Drawing.Color.SeaGreen
        Me.lblComparisonDiffTitle.Location = New System.Drawing.Point(0, 0)
        Me.lblComparisonDiffTitle.Name = "lblComparisonDiffTitle"
        Me.lblComparisonDiffTitle.Padding = New System.Windows.Forms.Padding(0, 0, 18, 0)
        Me.lblComparisonDiffTitle.Size = New System.Drawing.Size(270, 56)
        Me.lblComparisonDiffTitle.TabIndex = 0
        Me.lblComparisonDiffTitle.Text = "إجمالي الفروقات"
        Me.lblComparisonDiffTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pnlComparisonHeader
        '
        Me.pnlComparisonHeader.BackColor = System.Drawing.Color.White
        Me.pnlComparisonHeader.Controls.Add(Me.lblComparisonSubtitle)
        Me.pnlComparisonHeader.Controls.Add(Me.lblComparisonTitle)
        Me.pnlComparisonHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlComparisonHeader.Location = New System.Drawing.Point(3, 3)
        Me.pnlComparisonHeader.Name = "pnlComparisonHeader"
        Me.pnlComparisonHeader.Size = New System.Drawing.Size(1170, 92)
        Me.pnlComparisonHeader.TabIndex = 0
        '
        'lblComparisonSubtitle
        '
        Me.lblComparisonSubtitle.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblComparisonSubtitle.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.lblComparisonSubtitle.ForeColor = System.Drawing.Color.DimGray
        Me.lblComparisonSubtitle.Location = New System.Drawing.Point(0, 50)
        Me.lblComparisonSubtitle.Name = "lblComparisonSubtitle"
        Me.lblComparisonSubtitle.Padding = New System.Windows.Forms.Padding(24, 0, 24, 0)
        Me.lblComparisonSubtitle.Size = New System.Drawing.Size(1170, 30)
        Me.lblComparisonSubtitle.TabIndex = 1
        Me.lblComparisonSubtitle.Text = "يعرض التنبيهات الفعلية من StockMovement مثل السالب، الهبوط أثناء التسلسل، والبيانات الناقصة."
        Me.lblComparisonSubtitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblComparisonTitle
        '
        Me.lblComparisonTitle.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblComparisonTitle.Font = New System.Drawing.Font("Tahoma", 16.0!, System.Drawing.FontStyle.Bold)
        Me.lblComparisonTitle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(37, Byte), Integer), CType(CType(84, Byte), Integer), CType(CType(86, Byte), Integer))
        Me.lblComparisonTitle.Location = New System.Drawing.Point(0, 0)
        Me.lblComparisonTitle.Name = "lblComparisonTitle"
        Me.lblComparisonTitle.Padding = New System.Windows.Forms.Padding(24, 12, 24, 0)
        Me.lblComparisonTitle.Size = New System.Drawing.Size(1170, 50)
        Me.lblComparisonTitle.TabIndex = 0
        Me.lblComparisonTitle.Text = "مقارنة أرصدة الأصناف"
        Me.lblComparisonTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'tabStockDoctor
        '
        Me.tabStockDoctor.BackColor = System.Drawing.Color.WhiteSmoke
        Me.tabStockDoctor.Controls.Add(Me.pnlStockDoctorMovementsGridHost)
        Me.tabStockDoctor.Controls.Add(Me.pnlStockDoctorSummaryGridHost)
        Me.tabStockDoctor.Controls.Add(Me.pnlStockDoctorProductCaption)
        Me.tabStockDoctor.Controls.Add(Me.pnlStockDoctorActionBar)
        Me.tabStockDoctor.Controls.Add(Me.pnlStockDoctorSummary)
        Me.tabStockDoctor.Controls.Add(Me.pnlStockDoctorHeader)
        Me.tabStockDoctor.Location = New System.Drawing.Point(4, 38)
        Me.tabStockDoctor.Name = "tabStockDoctor"
        Me.tabStockDoctor.Padding = New System.Windows.Forms.Padding(3)
        Me.tabStockDoctor.Size = New System.Drawing.Size(1176, 707)
        Me.tabStockDoctor.TabIndex = 3
        Me.tabStockDoctor.Text = "تشخيص صنف"
        '
        'pnlStockDoctorMovementsGridHost
        '
        Me.pnlStockDoctorMovementsGridHost.Controls.Add(Me.dgwStockDoctorMovements)
        Me.pnlStockDoctorMovementsGridHost.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlStockDoctorMovementsGridHost.Location = New System.Drawing.Point(3, 478)
        Me.pnlStockDoctorMovementsGridHost.Name = "pnlStockDoctorMovementsGridHost"
        Me.pnlStockDoctorMovementsGridHost.Padding = New System.Windows.Forms.Padding(16, 0, 16, 16)
        Me.pnlStockDoctorMovementsGridHost.Size = New System.Drawing.Size(1170, 226)
        Me.pnlStockDoctorMovementsGridHost.TabIndex = 5
        '
        'dgwStockDoctorMovements
        '
        Me.dgwStockDoctorMovements.AllowUserToAddRows = False
        Me.dgwStockDoctorMovements.AllowUserToDeleteRows = False
        Me.dgwStockDoctorMovements.AllowUserToResizeRows = False
        Me.dgwStockDoctorMovements.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.dgwStockDoctorMovements.BackgroundColor = System.Drawing.Color.White
        Me.dgwStockDoctorMovements.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgwStockDoctorMovements.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgwStockDoctorMovements.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colDoctorMovementDate, Me.colDoctorMovementTypeText, Me.colDoctorQty, Me.colDoctorSignedQty, Me.colDoctorRunningBalance, Me.colDoctorWarehouseName, Me.colDoctorMovementBarcode, Me.colDoctorMovementExpiryDateText, Me.colDoctorReferenceNo, Me.colDoctorReferenceId})
        Me.dgwStockDoctorMovements.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgwStockDoctorMovements.Location = New System.Drawing.Point(16, 0)
        Me.dgwStockDoctorMovements.MultiSelect = False
        Me.dgwStockDoctorMovements.Name = "dgwStockDoctorMovements"
        Me.dgwStockDoctorMovements.ReadOnly = True
        Me.dgwStockDoctorMovements.RowHeadersVisible = False
        Me.dgwStockDoctorMovements.RowHeadersWidth = 51
        Me.dgwStockDoctorMovements.RowTemplate.Height = 28
        Me.dgwStockDoctorMovements.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgwStockDoctorMovements.Size = New System.Drawing.Size(1138, 210)
        Me.dgwStockDoctorMovements.TabIndex = 0
        '
        'colDoctorMovementDate
        '
        Me.colDoctorMovementDate.DataPropertyName = "MovementDateText"
        Me.colDoctorMovementDate.HeaderText = "تاريخ الحركة"
        Me.colDoctorMovementDate.MinimumWidth = 6
        Me.colDoctorMovementDate.Name = "colDoctorMovementDate"
        Me.colDoctorMovementDate.ReadOnly = True
        Me.colDoctorMovementDate.Width = 150
        '
        'colDoctorMovementTypeText
        '
        Me.colDoctorMovementTypeText.DataPropertyName = "MovementTypeText"
        Me.colDoctorMovementTypeText.HeaderText = "نوع الحركة"
        Me.colDoctorMovementTypeText.MinimumWidth = 6
        Me.colDoctorMovementTypeText.Name = "colDoctorMovementTypeText"
        Me.colDoctorMovementTypeText.ReadOnly = True
        Me.colDoctorMovementTypeText.Width = 110
        '
        'colDoctorQty
        '
        Me.colDoctorQty.DataPropertyName = "Qty"
        Me.colDoctorQty.HeaderText = "الكمية"
        Me.colDoctorQty.MinimumWidth = 6
        Me.colDoctorQty.Name = "colDoctorQty"
        Me.colDoctorQty.ReadOnly = True
        Me.colDoctorQty.Width = 80
        '
        'colDoctorSignedQty
        '
        Me.colDoctorSignedQty.DataPropertyName = "SignedQty"
        Me.colDoctorSignedQty.HeaderText = "تأثير الحركة"
        Me.colDoctorSignedQty.MinimumWidth = 6
        Me.colDoctorSignedQty.Name = "colDoctorSignedQty"
        Me.colDoctorSignedQty.ReadOnly = True
        Me.colDoctorSignedQty.Width = 95
        '
        'colDoctorRunningBalance
        '
        Me.colDoctorRunningBalance.DataPropertyName = "RunningBalance"
        Me.colDoctorRunningBalance.HeaderText = "الرصيد التراكمي"
        Me.colDoctorRunningBalance.MinimumWidth = 6
        Me.colDoctorRunningBalance.Name = "colDoctorRunningBalance"
        Me.colDoctorRunningBalance.ReadOnly = True
        Me.colDoctorRunningBalance.Width = 110
        '
        'colDoctorWarehouseName
        '
        Me.colDoctorWarehouseName.DataPropertyName = "WarehouseName"
        Me.colDoctorWarehouseName.HeaderText = "المخزن"
        Me.colDoctorWarehouseName.MinimumWidth = 6
        Me.colDoctorWarehouseName.Name = "colDoctorWarehouseName"
        Me.colDoctorWarehouseName.ReadOnly = True
        Me.colDoctorWarehouseName.Width = 130
        '
        'colDoctorMovementBarcode
        '
        Me.colDoctorMovementBarcode.DataPropertyName = "Barcode"
        Me.colDoctorMovementBarcode.HeaderText = "الباركود"
        Me.colDoctorMovementBarcode.MinimumWidth = 6
        Me.colDoctorMovementBarcode.Name = "colDoctorMovementBarcode"
        Me.colDoctorMovementBarcode.ReadOnly = True
        Me.colDoctorMovementBarcode.Width = 120
        '
        'colDoctorMovementExpiryDateText
        '
        Me.colDoctorMovementExpiryDateText.DataPropertyName = "ExpiryDateText"
        Me.colDoctorMovementExpiryDateText.HeaderText = "الصلاحية"
        Me.colDoctorMovementExpiryDateText.MinimumWidth = 6
        Me.colDoctorMovementExpiryDateText.Name = "colDoctorMovementExpiryDateText"
        Me.colDoctorMovementExpiryDateText.ReadOnly = True
        Me.colDoctorMovementExpiryDateText.Width = 85
        '
        'colDoctorReferenceNo
        '
        Me.colDoctorReferenceNo.DataPropertyName = "ReferenceNo"
        Me.colDoctorReferenceNo.HeaderText = "المرجع"
        Me.colDoctorReferenceNo.MinimumWidth = 6
        Me.colDoctorReferenceNo.Name = "colDoctorReferenceNo"
        Me.colDoctorReferenceNo.ReadOnly = True
        Me.colDoctorReferenceNo.Width = 140
        '
        'colDoctorReferenceId
        '
        Me.colDoctorReferenceId.DataPropertyName = "ReferenceIDText"
        Me.colDoctorReferenceId.HeaderText = "رقم المرجع"
        Me.colDoctorReferenceId.MinimumWidth = 6
        Me.colDoctorReferenceId.Name = "colDoctorReferenceId"
        Me.colDoctorReferenceId.ReadOnly = True
        Me.colDoctorReferenceId.Width = 90
        '
        'pnlStockDoctorSummaryGridHost
        '
        Me.pnlStockDoctorSummaryGridHost.Controls.Add(Me.dgwStockDoctorSummary)
        Me.pnlStockDoctorSummaryGridHost.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlStockDoctorSummaryGridHost.Location = New System.Drawing.Point(3, 275)
        Me.pnlStockDoctorSummaryGridHost.Name = "pnlStockDoctorSummaryGridHost"
        Me.pnlStockDoctorSummaryGridHost.Padding = New System.Windows.Forms.Padding(16, 0, 16, 16)
        Me.pnlStockDoctorSummaryGridHost.Size = New System.Drawing.Size(1170, 203)
        Me.pnlStockDoctorSummaryGridHost.TabIndex = 4
        '
        'dgwStockDoctorSummary
        '
        Me.dgwStockDoctorSummary.AllowUserToAddRows = False
        Me.dgwStockDoctorSummary.AllowUserToDeleteRows = False
        Me.dgwStockDoctorSummary.AllowUserToResizeRows = False
        Me.dgwStockDoctorSummary.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.dgwStockDoctorSummary.BackgroundColor = System.Drawing.Color.White
        Me.dgwStockDoctorSummary.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgwStockDoctorSummary.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgwStockDoctorSummary.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colDoctorBarcode, Me.colDoctorExpiryDateText, Me.colDoctorTempQty, Me.colDoctorMovementQty, Me.colDoctorDifferenceQty, Me.colDoctorStateText, Me.colDoctorSuggestedAction})
        Me.dgwStockDoctorSummary.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgwStockDoctorSummary.Location = New System.Drawing.Point(16, 0)
        Me.dgwStockDoctorSummary.MultiSelect = False
        Me.dgwStockDoctorSummary.Name = "dgwStockDoctorSummary"
        Me.dgwStockDoctorSummary.ReadOnly = True
        Me.dgwStockDoctorSummary.RowHeadersVisible = False
        Me.dgwStockDoctorSummary.RowHeadersWidth = 51
        Me.dgwStockDoctorSummary.RowTemplate.Height = 28
        Me.dgwStockDoctorSummary.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgwStockDoctorSummary.Size = New System.Drawing.Size(1138, 187)
        Me.dgwStockDoctorSummary.TabIndex = 0
        '
        'colDoctorBarcode
        '
        Me.colDoctorBarcode.DataPropertyName = "Barcode"
        Me.colDoctorBarcode.HeaderText = "الباركود"
        Me.colDoctorBarcode.MinimumWidth = 6
        Me.colDoctorBarcode.Name = "colDoctorBarcode"
        Me.colDoctorBarcode.ReadOnly = True
        Me.colDoctorBarcode.Width = 140
        '
        'colDoctorExpiryDateText
        '
        Me.colDoctorExpiryDateText.DataPropertyName = "ExpiryDateText"
        Me.colDoctorExpiryDateText.HeaderText = "الصلاحية"
        Me.colDoctorExpiryDateText.MinimumWidth = 6
        Me.colDoctorExpiryDateText.Name = "colDoctorExpiryDateText"
        Me.colDoctorExpiryDateText.ReadOnly = True
        Me.colDoctorExpiryDateText.Width = 90
        '
        'colDoctorTempQty
        '
        Me.colDoctorTempQty.DataPropertyName = "TempQty"
        Me.colDoctorTempQty.HeaderText = "إجمالي الوارد"
        Me.colDoctorTempQty.MinimumWidth = 6
        Me.colDoctorTempQty.Name = "colDoctorTempQty"
        Me.colDoctorTempQty.ReadOnly = True
        Me.colDoctorTempQty.Width = 95
        '
        'colDoctorMovementQty
        '
        Me.colDoctorMovementQty.DataPropertyName = "MovementQty"
        Me.colDoctorMovementQty.HeaderText = "رصيد الحركات"
        Me.colDoctorMovementQty.MinimumWidth = 6
        Me.colDoctorMovementQty.Name = "colDoctorMovementQty"
        Me.colDoctorMovementQty.ReadOnly = True
        Me.colDoctorMovementQty.Width = 110
        '
        'colDoctorDifferenceQty
        '
        Me.colDoctorDifferenceQty.DataPropertyName = "DifferenceQty"
        Me.colDoctorDifferenceQty.HeaderText = "الفرق"
        Me.colDoctorDifferenceQty.MinimumWidth = 6
        Me.colDoctorDifferenceQty.Name = "colDoctorDifferenceQty"
        Me.colDoctorDifferenceQty.ReadOnly = True
        Me.colDoctorDifferenceQty.Width = 90
        '
        'colDoctorStateText
        '
        Me.colDoctorStateText.DataPropertyName = "StateText"
        Me.colDoctorStateText.HeaderText = "الحالة"
        Me.colDoctorStateText.MinimumWidth = 6
        Me.colDoctorStateText.Name = "colDoctorStateText"
        Me.colDoctorStateText.ReadOnly = True
        Me.colDoctorStateText.Width = 160
        '
        'colDoctorSuggestedAction
        '
        Me.colDoctorSuggestedAction.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colDoctorSuggestedAction.DataPropertyName = "SuggestedAction"
        Me.colDoctorSuggestedAction.HeaderText = "الإجراء المقترح"
        Me.colDoctorSuggestedAction.MinimumWidth = 240
        Me.colDoctorSuggestedAction.Name = "colDoctorSuggestedAction"
        Me.colDoctorSuggestedAction.ReadOnly = True
        '
        'pnlStockDoctorProductCaption
        '
        Me.pnlStockDoctorProductCaption.BackColor = System.Drawing.Color.White
        Me.pnlStockDoctorProductCaption.Controls.Add(Me.lblStockDoctorProductCaption)
        Me.pnlStockDoctorProductCaption.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlStockDoctorProductCaption.Location = New System.Drawing.Point(3, 233)
        Me.pnlStockDoctorProductCaption.Name = "pnlStockDoctorProductCaption"
        Me.pnlStockDoctorProductCaption.Padding = New System.Windows.Forms.Padding(16, 4, 16, 4)
        Me.pnlStockDoctorProductCaption.Size = New System.Drawing.Size(1170, 42)
        Me.pnlStockDoctorProductCaption.TabIndex = 3
        '
        'lblStockDoctorProductCaption
        '
        Me.lblStockDoctorProductCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblStockDoctorProductCaption.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold)
        Me.lblStockDoctorProductCaption.ForeColor = System.Drawing.Color.FromArgb(CType(CType(44, Byte), Integer), CType(CType(62, Byte), Integer), CType(CType(80, Byte), Integer))
        Me.lblStockDoctorProductCaption.Location = New System.Drawing.Point(16, 4)
        Me.lblStockDoctorProductCaption.Name = "lblStockDoctorProductCaption"
        Me.lblStockDoctorProductCaption.Size = New System.Drawing.Size(1138, 34)
        Me.lblStockDoctorProductCaption.TabIndex = 0
        Me.lblStockDoctorProductCaption.Text = "لم يتم اختيار صنف بعد."
        Me.lblStockDoctorProductCaption.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'pnlStockDoctorActionBar
        '
        Me.pnlStockDoctorActionBar.BackColor = System.Drawing.Color.White
        Me.pnlStockDoctorActionBar.Controls.Add(Me.btnOpenStockDoctorQueryInSql)
        Me.pnlStockDoctorActionBar.Controls.Add(Me.btnSyncStockDoctorTemp)
        Me.pnlStockDoctorActionBar.Controls.Add(Me.btnAnalyzeStockDoctor)
        Me.pnlStockDoctorActionBar.Controls.Add(Me.txtStockDoctorLookup)
        Me.pnlStockDoctorActionBar.Controls.Add(Me.lblStockDoctorStatus)
        Me.pnlStockDoctorActionBar.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlStockDoctorActionBar.Location = New System.Drawing.Point(3, 179)
        Me.pnlStockDoctorActionBar.Name = "pnlStockDoctorActionBar"
        Me.pnlStockDoctorActionBar.Padding = New System.Windows.Forms.Padding(16, 8, 16, 8)
        Me.pnlStockDoctorActionBar.Size = New System.Drawing.Size(1170, 54)
        Me.pnlStockDoctorActionBar.TabIndex = 2
        '
        'btnOpenStockDoctorQueryInSql
        '
        Me.btnOpenStockDoctorQueryInSql.BackColor = System.Drawing.Color.FromArgb(CType(CType(93, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(155, Byte), Integer))
        Me.btnOpenStockDoctorQueryInSql.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnOpenStockDoctorQueryInSql.Font = New System.Drawing.Font("Tahoma", 8.75!, System.Drawing.FontStyle.Bold)
        Me.btnOpenStockDoctorQueryInSql.ForeColor = System.Drawing.Color.White
        Me.btnOpenStockDoctorQueryInSql.Location = New System.Drawing.Point(16, 8)
        Me.btnOpenStockDoctorQueryInSql.Name = "btnOpenStockDoctorQueryInSql"
        Me.btnOpenStockDoctorQueryInSql.Size = New System.Drawing.Size(150, 34)
        Me.btnOpenStockDoctorQueryInSql.TabIndex = 4
        Me.btnOpenStockDoctorQueryInSql.Text = "فتح SQL التشخيص"
        Me.btnOpenStockDoctorQueryInSql.UseVisualStyleBackColor = False
        '
        'btnSyncStockDoctorTemp
        '
        Me.btnSyncStockDoctorTemp.BackColor = System.Drawing.Color.FromArgb(CType(CType(180, Byte), Integer), CType(CType(120, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.btnSyncStockDoctorTemp.Enabled = False
        Me.btnSyncStockDoctorTemp.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSyncStockDoctorTemp.Font = New System.Drawing.Font("Tahoma", 8.75!, System.Drawing.FontStyle.Bold)
        Me.btnSyncStockDoctorTemp.ForeColor = System.Drawing.Color.White
        Me.btnSyncStockDoctorTemp.Location = New System.Drawing.Point(172, 8)
        Me.btnSyncStockDoctorTemp.Name = "btnSyncStockDoctorTemp"
        Me.btnSyncStockDoctorTemp.Size = New System.Drawing.Size(160, 34)
        Me.btnSyncStockDoctorTemp.TabIndex = 3
        Me.btnSyncStockDoctorTemp.Text = "إضافة تصحيح للصنف"
        Me.btnSyncStockDoctorTemp.UseVisualStyleBackColor = False
        '
        'btnAnalyzeStockDoctor
        '
        Me.btnAnalyzeStockDoctor.BackColor = System.Drawing.Color.SeaGreen
        Me.btnAnalyzeStockDoctor.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAnalyzeStockDoctor.Font = New System.Drawing.Font("Tahoma", 8.75!, System.Drawing.FontStyle.Bold)
        Me.btnAnalyzeStockDoctor.ForeColor = System.Drawing.Color.White
        Me.btnAnalyzeStockDoctor.Location = New System.Drawing.Point(338, 8)
        Me.btnAnalyzeStockDoctor.Name = "btnAnalyzeStockDoctor"
        Me.btnAnalyzeStockDoctor.Size = New System.Drawing.Size(100, 34)
        Me.btnAnalyzeStockDoctor.TabIndex = 2
        Me.btnAnalyzeStockDoctor.Text = "تشخيص"
        Me.btnAnalyzeStockDoctor.UseVisualStyleBackColor = False
        '
        'txtStockDoctorLookup
        '
        Me.txtStockDoctorLookup.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.txtStockDoctorLookup.Location = New System.Drawing.Point(444, 12)
        Me.txtStockDoctorLookup.Name = "txtStockDoctorLookup"
        Me.txtStockDoctorLookup.Size = New System.Drawing.Size(240, 26)
        Me.txtStockDoctorLookup.TabIndex = 1
        '
        'lblStockDoctorStatus
        '
        Me.lblStockDoctorStatus.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblStockDoctorStatus.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.lblStockDoctorStatus.ForeColor = System.Drawing.Color.FromArgb(CType(CType(44, Byte), Integer), CType(CType(62, Byte), Integer), CType(CType(80, Byte), Integer))
        Me.lblStockDoctorStatus.Location = New System.Drawing.Point(690, 7)
        Me.lblStockDoctorStatus.Name = "lblStockDoctorStatus"
        Me.lblStockDoctorStatus.Size = New System.Drawing.Size(474, 34)
        Me.lblStockDoctorStatus.TabIndex = 0
        Me.lblStockDoctorStatus.Text = "اكتب كود الصنف أو الباركود ثم اضغط تشخيص."
        Me.lblStockDoctorStatus.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'pnlStockDoctorSummary
        '
        Me.pnlStockDoctorSummary.Controls.Add(Me.pnlStockDoctorNegativeSummary)
        Me.pnlStockDoctorSummary.Controls.Add(Me.pnlStockDoctorTempSummary)
        Me.pnlStockDoctorSummary.Controls.Add(Me.pnlStockDoctorMovementSummary)
        Me.pnlStockDoctorSummary.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlStockDoctorSummary.Location = New System.Drawing.Point(3, 95)
        Me.pnlStockDoctorSummary.Name = "pnlStockDoctorSummary"
        Me.pnlStockDoctorSummary.Padding = New System.Windows.Forms.Padding(16, 14, 16, 14)
        Me.pnlStockDoctorSummary.Size = New System.Drawing.Size(1170, 84)
        Me.pnlStockDoctorSummary.TabIndex = 1
        '
        'pnlStockDoctorNegativeSummary
        '
        Me.pnlStockDoctorNegativeSummary.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(242, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.pnlStockDoctorNegativeSummary.Controls.Add(Me.lblStockDoctorNegativeSteps)
        Me.pnlStockDoctorNegativeSummary.Controls.Add(Me.lblStockDoctorNegativeTitle)
        Me.pnlStockDoctorNegativeSummary.Location = New System.Drawing.Point(16, 14)
        Me.pnlStockDoctorNegativeSummary.Name = "pnlStockDoctorNegativeSummary"
        Me.pnlStockDoctorNegativeSummary.Size = New System.Drawing.Size(360, 56)
        Me.pnlStockDoctorNegativeSummary.TabIndex = 2
        '
        'lblStockDoctorNegativeSteps
        '
        Me.lblStockDoctorNegativeSteps.Dock = System.Windows.Forms.DockStyle.Left
        Me.lblStockDoctorNegativeSteps.Font = New System.Drawing.Font("Tahoma", 13.8!, System.Drawing.FontStyle.Bold)
        Me.lblStockDoctorNegativeSteps.ForeColor = System.Drawing.Color.Firebrick
        Me.lblStockDoctorNegativeSteps.Location = New System.Drawing.Point(0, 0)
        Me.lblStockDoctorNegativeSteps.Name = "lblStockDoctorNegativeSteps"
        Me.lblStockDoctorNegativeSteps.Size = New System.Drawing.Size(67, 56)
        Me.lblStockDoctorNegativeSteps.TabIndex = 1
        Me.lblStockDoctorNegativeSteps.Text = "0"
        Me.lblStockDoctorNegativeSteps.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblStockDoctorNegativeTitle
        '
        Me.lblStockDoctorNegativeTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblStockDoctorNegativeTitle.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblStockDoctorNegativeTitle.ForeColor = System.Drawing.Color.Firebrick
        Me.lblStockDoctorNegativeTitle.Location = New System.Drawing.Point(0, 0)
        Me.lblStockDoctorNegativeTitle.Name = "lblStockDoctorNegativeTitle"
        Me.lblStockDoctorNegativeTitle.Padding = New System.Windows.Forms.Padding(0, 0, 18, 0)
        Me.lblStockDoctorNegativeTitle.Size = New System.Drawing.Size(360, 56)
        Me.lblStockDoctorNegativeTitle.TabIndex = 0
        Me.lblStockDoctorNegativeTitle.Text = "خطوات سالبة في التسلسل"
        Me.lblStockDoctorNegativeTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pnlStockDoctorTempSummary
        '
        Me.pnlStockDoctorTempSummary.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(248, Byte), Integer), CType(CType(232, Byte), Integer))
        Me.pnlStockDoctorTempSummary.Controls.Add(Me.lblStockDoctorTempBalance)
        Me.pnlStockDoctorTempSummary.Controls.Add(Me.lblStockDoctorTempTitle)
        Me.pnlStockDoctorTempSummary.Location = New System.Drawing.Point(405, 14)
        Me.pnlStockDoctorTempSummary.Name = "pnlStockDoctorTempSummary"
        Me.pnlStockDoctorTempSummary.Size = New System.Drawing.Size(360, 56)
        Me.pnlStockDoctorTempSummary.TabIndex = 1
        '
        'lblStockDoctorTempBalance
        '
        Me.lblStockDoctorTempBalance.Dock = System.Windows.Forms.DockStyle.Left
        Me.lblStockDoctorTempBalance.Font = New System.Drawing.Font("Tahoma", 13.8!, System.Drawing.FontStyle.Bold)
        Me.lblStockDoctorTempBalance.ForeColor = System.Drawing.Color.DarkOrange
        Me.lblStockDoctorTempBalance.Location = New System.Drawing.Point(0, 0)
        Me.lblStockDoctorTempBalance.Name = "lblStockDoctorTempBalance"
        Me.lblStockDoctorTempBalance.Size = New System.Drawing.Size(79, 56)
        Me.lblStockDoctorTempBalance.TabIndex = 1
        Me.lblStockDoctorTempBalance.Text = "0"
        Me.lblStockDoctorTempBalance.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblStockDoctorTempTitle
        '
        Me.lblStockDoctorTempTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblStockDoctorTempTitle.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblStockDoctorTempTitle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(160, Byte), Integer), CType(CType(94, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblStockDoctorTempTitle.Location = New System.Drawing.Point(0, 0)
        Me.lblStockDoctorTempTitle.Name = "lblStockDoctorTempTitle"
        Me.lblStockDoctorTempTitle.Padding = New System.Windows.Forms.Padding(0, 0, 18, 0)
        Me.lblStockDoctorTempTitle.Size = New System.Drawing.Size(360, 56)
        Me.lblStockDoctorTempTitle.TabIndex = 0
        Me.lblStockDoctorTempTitle.Text = "أقل رصيد"
        Me.lblStockDoctorTempTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pnlStockDoctorMovementSummary
        '
        Me.pnlStockDoctorMovementSummary.BackColor = System.Drawing.Color.FromArgb(CType(CType(237, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.pnlStockDoctorMovementSummary.Controls.Add(Me.lblStockDoctorMovementBalance)
        Me.pnlStockDoctorMovementSummary.Controls.Add(Me.lblStockDoctorMovementTitle)
        Me.pnlStockDoctorMovementSummary.Location = New System.Drawing.Point(794, 14)
        Me.pnlStockDoctorMovementSummary.Name = "pnlStockDoctorMovementSummary"
        Me.pnlStockDoctorMovementSummary.Size = New System.Drawing.Size(360, 56)
        Me.pnlStockDoctorMovementSummary.TabIndex = 0
        '
        'lblStockDoctorMovementBalance
        '
        Me.lblStockDoctorMovementBalance.Dock = System.Windows.Forms.DockStyle.Left
        Me.lblStockDoctorMovementBalance.Font = New System.Drawing.Font("Tahoma", 13.8!, System.Drawing.FontStyle.Bold)
        Me.lblStockDoctorMovementBalance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(30, Byte), Integer), CType(CType(90, Byte), Integer), CType(CType(140, Byte), Integer))
        Me.lblStockDoctorMovementBalance.Location = New System.Drawing.Point(0, 0)
        Me.lblStockDoctorMovementBalance.Name = "lblStockDoctorMovementBalance"
        Me.lblStockDoctorMovementBalance.Size = New System.Drawing.Size(79, 56)
        Me.lblStockDoctorMovementBalance.TabIndex = 1
        Me.lblStockDoctorMovementBalance.Text = "0"
        Me.lblStockDoctorMovementBalance.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblStockDoctorMovementTitle
        '
        Me.lblStockDoctorMovementTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblStockDoctorMovementTitle.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblStockDoctorMovementTitle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(30, Byte), Integer), CType(CType(90, Byte), Integer), CType(CType(140, Byte), Integer))
        Me.lblStockDoctorMovementTitle.Location = New System.Drawing.Point(0, 0)
        Me.lblStockDoctorMovementTitle.Name = "lblStockDoctorMovementTitle"
        Me.lblStockDoctorMovementTitle.Padding = New System.Windows.Forms.Padding(0, 0, 18, 0)
        Me.lblStockDoctorMovementTitle.Size = New System.Drawing.Size(360, 56)
        Me.lblStockDoctorMovementTitle.TabIndex = 0
        Me.lblStockDoctorMovementTitle.Text = "رصيد الحركات"
        Me.lblStockDoctorMovementTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pnlStockDoctorHeader
        '
        Me.pnlStockDoctorHeader.BackColor = System.Drawing.Color.White
        Me.pnlStockDoctorHeader.Controls.Add(Me.lblStockDoctorSubtitle)
        Me.pnlStockDoctorHeader.Controls.Add(Me.lblStockDoctorTitle)
        Me.pnlStockDoctorHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlStockDoctorHeader.Location = New System.Drawing.Point(3, 3)
        Me.pnlStockDoctorHeader.Name = "pnlStockDoctorHeader"
        Me.pnlStockDoctorHeader.Size = New System.Drawing.Size(1170, 92)
        Me.pnlStockDoctorHeader.TabIndex = 0
        '
        'lblStockDoctorSubtitle
        '
        Me.lblStockDoctorSubtitle.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblStockDoctorSubtitle.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.lblStockDoctorSubtitle.ForeColor = System.Drawing.Color.DimGray
        Me.lblStockDoctorSubtitle.Location = New System.Drawing.Point(0, 50)
        Me.lblStockDoctorSubtitle.Name = "lblStockDoctorSubtitle"
        Me.lblStockDoctorSubtitle.Padding = New System.Windows.Forms.Padding(24, 0, 24, 0)
        Me.lblStockDoctorSubtitle.Size = New System.Drawing.Size(1170, 30)
        Me.lblStockDoctorSubtitle.TabIndex = 1
        Me.lblStockDoctorSubtitle.Text = "يعرض فرق الرصيد الحالي وتسلسل الحركات لتحديد مصدر المشكلة بدقة."
        Me.lblStockDoctorSubtitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblStockDoctorTitle
        '
        Me.lblStockDoctorTitle.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblStockDoctorTitle.Font = New System.Drawing.Font("Tahoma", 16.0!, System.Drawing.FontStyle.Bold)
        Me.lblStockDoctorTitle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(37, Byte), Integer), CType(CType(84, Byte), Integer), CType(CType(86, Byte), Integer))
        Me.lblStockDoctorTitle.Location = New System.Drawing.Point(0, 0)
        Me.lblStockDoctorTitle.Name = "lblStockDoctorTitle"
        Me.lblStockDoctorTitle.Padding = New System.Windows.Forms.Padding(24, 12, 24, 0)
        Me.lblStockDoctorTitle.Size = New System.Drawing.Size(1170, 50)
        Me.lblStockDoctorTitle.TabIndex = 0
        Me.lblStockDoctorTitle.Text = "تشخيص صنف"
        Me.lblStockDoctorTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'frmSqlQueryRunner
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1184, 749)
        Me.Controls.Add(Me.tabMain)
        Me.Name = "frmSqlQueryRunner"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "أدوات SQL والاستوك"
        Me.tabStockIssues.Text = "تشخيص الحركات"
        Me.tabStockComparison.Text = "تحليل الرصيد"
        Me.tabStockDoctor.Text = "تشخيص صنف"
        Me.Text = "أدوات SQL والمخزون"
        Me.lblStockIssuesTitle.Text = "مركز تشخيص StockMovement"
        Me.lblTempNegativeTitle.Text = "هبوط تحت الصفر"
        Me.colTempQty.HeaderText = "أقل رصيد"
        Me.colMovementQty.HeaderText = "الرصيد الحالي"
        Me.colDifferenceQty.HeaderText = "كمية التصحيح"
        Me.btnSafeRepairStockIssues.Text = "إضافة تسويات آمنة"
        Me.btnsetstock0.Text = "فتح SQL التصحيح"
        Me.lblComparisonTitle.Text = "تحليل الرصيد الحالي"
        Me.lblComparisonSubtitle.Text = "يعرض التنبيهات الفعلية من StockMovement مثل السالب، الهبوط أثناء التسلسل، والبيانات الناقصة."
        Me.lblComparisonDiffTitle.Text = "إجمالي التنبيهات"
        Me.lblComparisonTempOnlyTitle.Text = IssueTypeNegativeCurrent
        Me.lblComparisonMovementOnlyTitle.Text = "هبوط أثناء التسلسل"
        Me.lblComparisonUnsafeTitle.Text = "مراجعة يدوية"
        Me.colComparisonTempQty.HeaderText = "إجمالي الوارد"
        Me.colComparisonMovementQty.HeaderText = "الرصيد الحالي"
        Me.colComparisonDifferenceQty.HeaderText = "أقل رصيد"
        Me.btnOpenSafeSyncQueryInSql.Text = "فتح SQL التصحيح"
        Me.btnOpenComparisonQueryInSql.Text = "فتح SQL التحليل"
        Me.lblStockComparisonStatus.Text = "اضغط تحديث لتحليل الرصيد الحالي من StockMovement."
        Me.cboStockComparisonFilter.Items.Clear()
        Me.cboStockComparisonFilter.Items.AddRange(New Object() {"الكل", IssueTypeNegativeCurrent, "هبوط أثناء التسلسل", "بدون مرجع", "بدون باركود", "بدون صلاحية", "جاهز للتصحيح", "مراجعة يدوية"})
        Me.lblStockDoctorMovementTitle.Text = "الرصيد الحالي"
        Me.lblStockDoctorTempTitle.Text = "أقل رصيد"
        Me.lblStockDoctorNegativeTitle.Text = "خطوات سالبة"
        Me.colDoctorTempQty.HeaderText = "إجمالي الوارد"
        Me.colDoctorMovementQty.HeaderText = "الرصيد الحالي"
        Me.colDoctorDifferenceQty.HeaderText = "أقل رصيد"
        Me.btnSyncStockDoctorTemp.Text = "إضافة تصحيح للصنف"
        Me.lblStockDoctorSubtitle.Text = "يعرض الرصيد الحالي وتسلسل الحركات لتحديد مصدر المشكلة بدقة."
        Me.tabMain.ResumeLayout(False)
        Me.tabSqlRunner.ResumeLayout(False)
        Me.PanelBottom.ResumeLayout(False)
        CType(Me.dgwResult, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelTop.ResumeLayout(False)
        Me.PanelTop.PerformLayout()
        Me.tabStockIssues.ResumeLayout(False)
        Me.pnlStockGridHost.ResumeLayout(False)
        CType(Me.dgwStockIssues, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlStockActionBar.ResumeLayout(False)
        Me.pnlStockSummary.ResumeLayout(False)
        Me.pnlRepairableSummary.ResumeLayout(False)
        Me.pnlMovementNegativeSummary.ResumeLayout(False)
        Me.pnlTempNegativeSummary.ResumeLayout(False)
        Me.pnlStockHeader.ResumeLayout(False)
        Me.tabStockComparison.ResumeLayout(False)
        Me.pnlComparisonGridHost.ResumeLayout(False)
        CType(Me.dgwStockComparison, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlComparisonActionBar.ResumeLayout(False)
        Me.pnlComparisonSummary.ResumeLayout(False)
        Me.pnlComparisonUnsafeSummary.ResumeLayout(False)
        Me.pnlComparisonMovementOnlySummary.ResumeLayout(False)
        Me.pnlComparisonTempOnlySummary.ResumeLayout(False)
        Me.pnlComparisonDiffSummary.ResumeLayout(False)
        Me.pnlComparisonHeader.ResumeLayout(False)
        Me.tabStockDoctor.ResumeLayout(False)
        Me.pnlStockDoctorMovementsGridHost.ResumeLayout(False)
        CType(Me.dgwStockDoctorMovements, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlStockDoctorSummaryGridHost.ResumeLayout(False)
        CType(Me.dgwStockDoctorSummary, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlStockDoctorProductCaption.ResumeLayout(False)
        Me.pnlStockDoctorActionBar.ResumeLayout(False)
        Me.pnlStockDoctorActionBar.PerformLayout()
        Me.pnlStockDoctorSummary.ResumeLayout(False)
        Me.pnlStockDoctorNegativeSummary.ResumeLayout(False)
        Me.pnlStockDoctorTempSummary.ResumeLayout(False)
        Me.pnlStockDoctorMovementSummary.ResumeLayout(False)
        Me.pnlStockDoctorHeader.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
