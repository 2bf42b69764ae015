Partial Class frmAumetOnlineOrder
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.pnlHeader = New System.Windows.Forms.Panel()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.tabMain = New System.Windows.Forms.TabControl()
        Me.tabSettings = New System.Windows.Forms.TabPage()
        Me.grpApi = New System.Windows.Forms.GroupBox()
        Me.btnConnectApi = New System.Windows.Forms.Button()
        Me.btnSaveSettings = New System.Windows.Forms.Button()
        Me.txtBaseUrl = New System.Windows.Forms.TextBox()
        Me.lblBaseUrl = New System.Windows.Forms.Label()
        Me.nudCountryId = New System.Windows.Forms.NumericUpDown()
        Me.lblCountryId = New System.Windows.Forms.Label()
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.lblPassword = New System.Windows.Forms.Label()
        Me.grpPharmacy = New System.Windows.Forms.GroupBox()
        Me.lblPharmacyIdValue = New System.Windows.Forms.Label()
        Me.lblPharmacyId = New System.Windows.Forms.Label()
        Me.txtPharmacyEmail = New System.Windows.Forms.TextBox()
        Me.lblPharmacyEmail = New System.Windows.Forms.Label()
        Me.txtMobile = New System.Windows.Forms.TextBox()
        Me.lblMobile = New System.Windows.Forms.Label()
        Me.txtPharmacySerial = New System.Windows.Forms.TextBox()
        Me.lblPharmacySerial = New System.Windows.Forms.Label()
        Me.txtPharmacyName = New System.Windows.Forms.TextBox()
        Me.lblPharmacyName = New System.Windows.Forms.Label()
        Me.tabDistributors = New System.Windows.Forms.TabPage()
        Me.btnClearDistributors = New System.Windows.Forms.Button()
        Me.btnSelectAllDistributors = New System.Windows.Forms.Button()
        Me.btnLoadDistributors = New System.Windows.Forms.Button()
        Me.lblDistributorHint = New System.Windows.Forms.Label()
        Me.dgvDistributors = New System.Windows.Forms.DataGridView()
        Me.colSelectDistributor = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.colDistributorId = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDistributorName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDistributorCity = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDistributorCoverageAreas = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colMinOrderValue = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colAverageRate = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colPartnerDiscount = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colPriorityScore = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.tabOrderStatus = New System.Windows.Forms.TabPage()
        Me.btnSendOrder = New System.Windows.Forms.Button()
        Me.lblProductsCount = New System.Windows.Forms.Label()
        Me.dgvProducts = New System.Windows.Forms.DataGridView()
        Me.colOrderProductCode = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colOrderProductNameAr = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colOrderProductNameEn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colOrderBarcode = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colOrderRequiredQty = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colOrderPrice = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.txtRequestBody = New System.Windows.Forms.TextBox()
        Me.lblRequestBody = New System.Windows.Forms.Label()
        Me.txtStatusLog = New System.Windows.Forms.TextBox()
        Me.lblStatusLog = New System.Windows.Forms.Label()
        Me.tabOrderTracking = New System.Windows.Forms.TabPage()
        Me.btnCopyTrackingUrl = New System.Windows.Forms.Button()
        Me.btnOpenTrackingUrl = New System.Windows.Forms.Button()
        Me.btnRefreshTracking = New System.Windows.Forms.Button()
        Me.txtTrackingDetails = New System.Windows.Forms.TextBox()
        Me.lblTrackingDetails = New System.Windows.Forms.Label()
        Me.txtTrackingUrl = New System.Windows.Forms.TextBox()
        Me.lblTrackingUrl = New System.Windows.Forms.Label()
        Me.dgvOrderTracking = New System.Windows.Forms.DataGridView()
        Me.colTrackingCreatedAt = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colTrackingStatus = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colTrackingPharmacyId = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colTrackingProductCount = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colTrackingDistributorCount = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colTrackingBulkOrderId = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.pnlFooter = New System.Windows.Forms.Panel()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.pnlHeader.SuspendLayout()
        Me.tabMain.SuspendLayout()
        Me.tabSettings.SuspendLayout()
        Me.grpApi.SuspendLayout()
        CType(Me.nudCountryId, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpPharmacy.SuspendLayout()
        Me.tabDistributors.SuspendLayout()
        CType(Me.dgvDistributors, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabOrderStatus.SuspendLayout()
        CType(Me.dgvProducts, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabOrderTracking.SuspendLayout()
        CType(Me.dgvOrderTracking, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlFooter.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlHeader
        '
        Me.pnlHeader.BackColor = System.Drawing.Color.DarkSlateGray
        Me.pnlHeader.Controls.Add(Me.lblTitle)
        Me.pnlHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlHeader.Location = New System.Drawing.Point(0, 0)
        Me.pnlHeader.Name = "pnlHeader"
        Me.pnlHeader.Size = New System.Drawing.Size(1084, 52)
        Me.pnlHeader.TabIndex = 0
        '
        'lblTitle
        '
        Me.lblTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.0!, System.Drawing.FontStyle.Bold)
        Me.lblTitle.ForeColor = System.Drawing.Color.White
        Me.lblTitle.Location = New System.Drawing.Point(0, 0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(1084, 52)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "طلب أون لاين"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'tabMain
        '
        Me.tabMain.Controls.Add(Me.tabSettings)
        Me.tabMain.Controls.Add(Me.tabDistributors)
        Me.tabMain.Controls.Add(Me.tabOrderStatus)
        Me.tabMain.Controls.Add(Me.tabOrderTracking)
        Me.tabMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabMain.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.tabMain.Location = New System.Drawing.Point(0, 52)
        Me.tabMain.Name = "tabMain"
        Me.tabMain.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.tabMain.RightToLeftLayout = True
        Me.tabMain.SelectedIndex = 0
        Me.tabMain.Size = New System.Drawing.Size(1084, 577)
        Me.tabMain.TabIndex = 1
        '
        'tabSettings
        '
        Me.tabSettings.BackColor = System.Drawing.Color.WhiteSmoke
        Me.tabSettings.Controls.Add(Me.grpApi)
        Me.tabSettings.Controls.Add(Me.grpPharmacy)
        Me.tabSettings.Location = New System.Drawing.Point(4, 27)
        Me.tabSettings.Name = "tabSettings"
        Me.tabSettings.Padding = New System.Windows.Forms.Padding(10)
        Me.tabSettings.Size = New System.Drawing.Size(1076, 546)
        Me.tabSettings.TabIndex = 0
        Me.tabSettings.Text = "الإعدادات"
        '
        'grpApi
        '
        Me.grpApi.Controls.Add(Me.btnConnectApi)
        Me.grpApi.Controls.Add(Me.btnSaveSettings)
        Me.grpApi.Controls.Add(Me.txtBaseUrl)
        Me.grpApi.Controls.Add(Me.lblBaseUrl)
        Me.grpApi.Controls.Add(Me.nudCountryId)
        Me.grpApi.Controls.Add(Me.lblCountryId)
        Me.grpApi.Controls.Add(Me.txtPassword)
        Me.grpApi.Controls.Add(Me.lblPassword)
        Me.grpApi.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.grpApi.Location = New System.Drawing.Point(13, 203)
        Me.grpApi.Name = "grpApi"
        Me.grpApi.Size = New System.Drawing.Size(1050, 178)
        Me.grpApi.TabIndex = 1
        Me.grpApi.TabStop = False
        Me.grpApi.Text = "بيانات الربط"
        '
        'btnConnectApi
        '
        Me.btnConnectApi.BackColor = System.Drawing.Color.RoyalBlue
        Me.btnConnectApi.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnConnectApi.ForeColor = System.Drawing.Color.White
        Me.btnConnectApi.Location = New System.Drawing.Point(149, 118)
        Me.btnConnectApi.Name = "btnConnectApi"
        Me.btnConnectApi.Size = New System.Drawing.Size(151, 37)
        Me.btnConnectApi.TabIndex = 5
        Me.btnConnectApi.Text = "اختبار الاتصال"
        Me.btnConnectApi.UseVisualStyleBackColor = False
        '
        'btnSaveSettings
        '
        Me.btnSaveSettings.BackColor = System.Drawing.Color.ForestGreen
        Me.btnSaveSettings.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSaveSettings.ForeColor = System.Drawing.Color.White
        Me.btnSaveSettings.Location = New System.Drawing.Point(20, 118)
        Me.btnSaveSettings.Name = "btnSaveSettings"
        Me.btnSaveSettings.Size = New System.Drawing.Size(115, 37)
        Me.btnSaveSettings.TabIndex = 4
        Me.btnSaveSettings.Text = "حفظ"
        Me.btnSaveSettings.UseVisualStyleBackColor = False
        '
        'txtBaseUrl
        '
        Me.txtBaseUrl.Location = New System.Drawing.Point(472, 77)
        Me.txtBaseUrl.Name = "txtBaseUrl"
        Me.txtBaseUrl.Size = New System.Drawing.Size(344, 28)
        Me.txtBaseUrl.TabIndex = 7
        Me.txtBaseUrl.Text = "https://marketplace.aumet.com"
        Me.txtBaseUrl.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblBaseUrl
        '
        Me.lblBaseUrl.AutoSize = True
        Me.lblBaseUrl.Location = New System.Drawing.Point(822, 81)
        Me.lblBaseUrl.Name = "lblBaseUrl"
        Me.lblBaseUrl.Size = New System.Drawing.Size(45, 21)
        Me.lblBaseUrl.TabIndex = 6
        Me.lblBaseUrl.Text = "URL"
        '
        'nudCountryId
        '
        Me.nudCountryId.Location = New System.Drawing.Point(20, 35)
        Me.nudCountryId.Maximum = New Decimal(New Integer() {999, 0, 0, 0})
        Me.nudCountryId.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudCountryId.Name = "nudCountryId"
        Me.nudCountryId.Size = New System.Drawing.Size(146, 28)
        Me.nudCountryId.TabIndex = 3
        Me.nudCountryId.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.nudCountryId.Value = New Decimal(New Integer() {32, 0, 0, 0})
        '
        'lblCountryId
        '
        Me.lblCountryId.AutoSize = True
        Me.lblCountryId.Location = New System.Drawing.Point(172, 39)
        Me.lblCountryId.Name = "lblCountryId"
        Me.lblCountryId.Size = New System.Drawing.Size(92, 21)
        Me.lblCountryId.TabIndex = 2
        Me.lblCountryId.Text = "رقم الدولة"
        '
        'txtPassword
        '
        Me.txtPassword.Location = New System.Drawing.Point(472, 35)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.Size = New System.Drawing.Size(344, 28)
        Me.txtPassword.TabIndex = 1
        Me.txtPassword.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblPassword
        '
        Me.lblPassword.AutoSize = True
        Me.lblPassword.Location = New System.Drawing.Point(822, 39)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.Size = New System.Drawing.Size(101, 21)
        Me.lblPassword.TabIndex = 0
        Me.lblPassword.Text = "كلمة المرور"
        '
        'grpPharmacy
        '
        Me.grpPharmacy.Controls.Add(Me.lblPharmacyIdValue)
        Me.grpPharmacy.Controls.Add(Me.lblPharmacyId)
        Me.grpPharmacy.Controls.Add(Me.txtPharmacyEmail)
        Me.grpPharmacy.Controls.Add(Me.lblPharmacyEmail)
        Me.grpPharmacy.Controls.Add(Me.txtMobile)
        Me.grpPharmacy.Controls.Add(Me.lblMobile)
        Me.grpPharmacy.Controls.Add(Me.txtPharmacySerial)
        Me.grpPharmacy.Controls.Add(Me.lblPharmacySerial)
        Me.grpPharmacy.Controls.Add(Me.txtPharmacyName)
        Me.grpPharmacy.Controls.Add(Me.lblPharmacyName)
        Me.grpPharmacy.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.grpPharmacy.Location = New System.Drawing.Point(13, 14)
        Me.grpPharmacy.Name = "grpPharmacy"
        Me.grpPharmacy.Size = New System.Drawing.Size(1050, 214)
        Me.grpPharmacy.TabIndex = 0
        Me.grpPharmacy.TabStop = False
        Me.grpPharmacy.Text = "بيانات الصيدلية"
        '
        'lblPharmacyIdValue
        '
        Me.lblPharmacyIdValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblPharmacyIdValue.Location = New System.Drawing.Point(20, 122)
        Me.lblPharmacyIdValue.Name = "lblPharmacyIdValue"
        Me.lblPharmacyIdValue.Size = New System.Drawing.Size(146, 28)
        Me.lblPharmacyIdValue.TabIndex = 7
        Me.lblPharmacyIdValue.Text = "0"
        Me.lblPharmacyIdValue.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblPharmacyId
        '
        Me.lblPharmacyId.AutoSize = True
        Me.lblPharmacyId.Location = New System.Drawing.Point(172, 126)
        Me.lblPharmacyId.Name = "lblPharmacyId"
        Me.lblPharmacyId.Size = New System.Drawing.Size(118, 21)
        Me.lblPharmacyId.TabIndex = 6
        Me.lblPharmacyId.Text = "Pharmacy Id"
        '
        'txtPharmacyEmail
        '
        Me.txtPharmacyEmail.Location = New System.Drawing.Point(472, 161)
        Me.txtPharmacyEmail.Name = "txtPharmacyEmail"
        Me.txtPharmacyEmail.Size = New System.Drawing.Size(344, 28)
        Me.txtPharmacyEmail.TabIndex = 9
        Me.txtPharmacyEmail.Text = "pharmacy.user@mail.example"
        Me.txtPharmacyEmail.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblPharmacyEmail
        '
        Me.lblPharmacyEmail.AutoSize = True
        Me.lblPharmacyEmail.Location = New System.Drawing.Point(822, 165)
        Me.lblPharmacyEmail.Name = "lblPharmacyEmail"
        Me.lblPharmacyEmail.Size = New System.Drawing.Size(127, 21)
        Me.lblPharmacyEmail.TabIndex = 8
        Me.lblPharmacyEmail.Text = "إيميل الصيدلية"
        '
        'txtMobile
        '
        Me.txtMobile.Location = New System.Drawing.Point(472, 119)
        Me.txtMobile.Name = "txtMobile"
        Me.txtMobile.Size = New System.Drawing.Size(344, 28)
        Me.txtMobile.TabIndex = 5
        Me.txtMobile.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblMobile
        '
        Me.lblMobile.AutoSize = True
        Me.lblMobile.Location = New System.Drawing.Point(822, 123)
        Me.lblMobile.Name = "lblMobile"
        Me.lblMobile.Size = New System.Drawing.Size(162, 21)
        Me.lblMobile.TabIndex = 4
        Me.lblMobile.Text = "رقم الهاتف المحلي"
        '
        'txtPharmacySerial
        '
        Me.txtPharmacySerial.Location = New System.Drawing.Point(472, 77)
        Me.txtPharmacySerial.Name = "txtPharmacySerial"
        Me.txtPharmacySerial.Size = New System.Drawing.Size(344, 28)
        Me.txtPharmacySerial.TabIndex = 3
        Me.txtPharmacySerial.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblPharmacySerial
        '
        Me.lblPharmacySerial.AutoSize = True
        Me.lblPharmacySerial.Location = New System.Drawing.Point(822, 81)
        Me.lblPharmacySerial.Name = "lblPharmacySerial"
        Me.lblPharmacySerial.Size = New System.Drawing.Size(91, 21)
        Me.lblPharmacySerial.TabIndex = 2
        Me.lblPharmacySerial.Text = "المسلسل"
        '
        'txtPharmacyName
        '
        Me.txtPharmacyName.Location = New System.Drawing.Point(472, 35)
        Me.txtPharmacyName.Name = "txtPharmacyName"
        Me.txtPharmacyName.Size = New System.Drawing.Size(344, 28)
        Me.txtPharmacyName.TabIndex = 1
        Me.txtPharmacyName.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblPharmacyName
        '
        Me.lblPharmacyName.AutoSize = True
        Me.lblPharmacyName.Location = New System.Drawing.Point(822, 39)
        Me.lblPharmacyName.Name = "lblPharmacyName"
        Me.lblPharmacyName.Size = New System.Drawing.Size(121, 21)
        Me.lblPharmacyName.TabIndex = 0
        Me.lblPharmacyName.Text = "اسم الصيدلية"
        '
        'tabDistributors
        '
        Me.tabDistributors.BackColor = System.Drawing.Color.WhiteSmoke
        Me.tabDistributors.Controls.Add(Me.btnClearDistributors)
        Me.tabDistributors.Controls.Add(Me.btnSelectAllDistributors)
        Me.tabDistributors.Controls.Add(Me.btnLoadDistributors)
        Me.tabDistributors.Controls.Add(Me.lblDistributorHint)
        Me.tabDistributors.Controls.Add(Me.dgvDistributors)
        Me.tabDistributors.Location = New System.Drawing.Point(4, 27)
        Me.tabDistributors.Name = "tabDistributors"
        Me.tabDistributors.Padding = New System.Windows.Forms.Padding(10)
        Me.tabDistributors.Size = New System.Drawing.Size(1076, 546)
        Me.tabDistributors.TabIndex = 1
        Me.tabDistributors.Text = "المخازن المتاحة"
        '
        'btnClearDistributors
        '
        Me.btnClearDistributors.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClearDistributors.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.btnClearDistributors.Location = New System.Drawing.Point(782, 14)
        Me.btnClearDistributors.Name = "btnClearDistributors"
        Me.btnClearDistributors.Size = New System.Drawing.Size(127, 32)
        Me.btnClearDistributors.TabIndex = 4
        Me.btnClearDistributors.Text = "إلغاء التحديد"
        Me.btnClearDistributors.UseVisualStyleBackColor = True
        '
        'btnSelectAllDistributors
        '
        Me.btnSelectAllDistributors.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSelectAllDistributors.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.btnSelectAllDistributors.Location = New System.Drawing.Point(915, 14)
        Me.btnSelectAllDistributors.Name = "btnSelectAllDistributors"
        Me.btnSelectAllDistributors.Size = New System.Drawing.Size(148, 32)
        Me.btnSelectAllDistributors.TabIndex = 3
        Me.btnSelectAllDistributors.Text = "تحديد الكل"
        Me.btnSelectAllDistributors.UseVisualStyleBackColor = True
        '
        'btnLoadDistributors
        '
        Me.btnLoadDistributors.BackColor = System.Drawing.Color.RoyalBlue
        Me.btnLoadDistributors.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnLoadDistributors.ForeColor = System.Drawing.Color.White
        Me.btnLoadDistributors.Location = New System.Drawing.Point(13, 14)
        Me.btnLoadDistributors.Name = "btnLoadDistributors"
        Me.btnLoadDistributors.Size = New System.Drawing.Size(154, 32)
        Me.btnLoadDistributors.TabIndex = 2
        Me.btnLoadDistributors.Text = "تحميل المخازن"
        Me.btnLoadDistributors.UseVisualStyleBackColor = False
        '
        'lblDistributorHint
        '
        Me.lblDistributorHint.AutoSize = True
        Me.lblDistributorHint.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.lblDistributorHint.Location = New System.Drawing.Point(176, 21)
        Me.lblDistributorHint.Name = "lblDistributorHint"
        Me.lblDistributorHint.Size = New System.Drawing.Size(417, 18)
        Me.lblDistributorHint.TabIndex = 1
        Me.lblDistributorHint.Text = "اختر الموزعين المراد إرسال الطلب لهم، أو اتركه بدون اختيار."
        '
        'dgvDistributors
        '
        Me.dgvDistributors.AllowUserToAddRows = False
        Me.dgvDistributors.AllowUserToDeleteRows = False
        Me.dgvDistributors.AllowUserToOrderColumns = True
        Me.dgvDistributors.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvDistributors.BackgroundColor = System.Drawing.Color.White
        Me.dgvDistributors.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.DarkSlateGray
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        DataGridViewCellStyle1.ForeColor = System.Drawing.Color.White
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvDistributors.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.dgvDistributors.ColumnHeadersHeight = 36
        Me.dgvDistributors.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.dgvDistributors.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colSelectDistributor, Me.colDistributorId, Me.colDistributorName, Me.colDistributorCity, Me.colDistributorCoverageAreas, Me.colMinOrderValue, Me.colAverageRate, Me.colPartnerDiscount, Me.colPriorityScore})
        Me.dgvDistributors.EnableHeadersVisualStyles = False
        Me.dgvDistributors.Location = New System.Drawing.Point(13, 56)
        Me.dgvDistributors.MultiSelect = False
        Me.dgvDistributors.Name = "dgvDistributors"
        Me.dgvDistributors.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.dgvDistributors.RowHeadersVisible = False
        Me.dgvDistributors.RowHeadersWidth = 51
        Me.dgvDistributors.RowTemplate.Height = 28
        Me.dgvDistributors.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvDistributors.Size = New System.Drawing.Size(1050, 474)
        Me.dgvDistributors.TabIndex = 0
        '
        'colSelectDistributor
        '
        Me.colSelectDistributor.HeaderText = "اختيار"
        Me.colSelectDistributor.MinimumWidth = 6
        Me.colSelectDistributor.Name = "colSelectDistributor"
        Me.colSelectDistributor.Width = 60
        '
        'colDistributorId
        '
        Me.colDistributorId.HeaderText = "الكود"
        Me.colDistributorId.MinimumWidth = 6
        Me.colDistributorId.Name = "colDistributorId"
        Me.colDistributorId.ReadOnly = True
        Me.colDistributorId.Width = 85
        '
        'colDistributorName
        '
        Me.colDistributorName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colDistributorName.HeaderText = "اسم المخزن/الموزع"
        Me.colDistributorName.MinimumWidth = 6
        Me.colDistributorName.Name = "colDistributorName"
        Me.colDistributorName.ReadOnly = True
        '
        'colDistributorCity
        '
        Me.colDistributorCity.HeaderText = "المدينة"
        Me.colDistributorCity.MinimumWidth = 6
        Me.colDistributorCity.Name = "colDistributorCity"
        Me.colDistributorCity.ReadOnly = True
        Me.colDistributorCity.Width = 110
        '
        'colDistributorCoverageAreas
        '
        Me.colDistributorCoverageAreas.HeaderText = "مناطق التوزيع"
        Me.colDistributorCoverageAreas.MinimumWidth = 6
        Me.colDistributorCoverageAreas.Name = "colDistributorCoverageAreas"
        Me.colDistributorCoverageAreas.ReadOnly = True
        Me.colDistributorCoverageAreas.Width = 220
        '
        'colMinOrderValue
        '
        Me.colMinOrderValue.HeaderText = "أقل طلب"
        Me.colMinOrderValue.MinimumWidth = 6
        Me.colMinOrderValue.Name = "colMinOrderValue"
        Me.colMinOrderValue.ReadOnly = True
        Me.colMinOrderValue.Width = 90
        '
        'colAverageRate
        '
        Me.colAverageRate.HeaderText = "التقييم"
        Me.colAverageRate.MinimumWidth = 6
        Me.colAverageRate.Name = "colAverageRate"
        Me.colAverageRate.ReadOnly = True
        Me.colAverageRate.Width = 90
        '
        'colPartnerDiscount
        '
        Me.colPartnerDiscount.HeaderText = "الخصم"
        Me.colPartnerDiscount.MinimumWidth = 6
        Me.colPartnerDiscount.Name = "colPartnerDiscount"
        Me.colPartnerDiscount.ReadOnly = True
        Me.colPartnerDiscount.Width = 90
        '
        'colPriorityScore
        '
        Me.colPriorityScore.HeaderText = "الأولوية"
        Me.colPriorityScore.MinimumWidth = 6
        Me.colPriorityScore.Name = "colPriorityScore"
        Me.colPriorityScore.ReadOnly = True
        Me.colPriorityScore.Width = 90
        '
        'tabOrderStatus
        '
        Me.tabOrderStatus.BackColor = System.Drawing.Color.WhiteSmoke
        Me.tabOrderStatus.Controls.Add(Me.btnSendOrder)
        Me.tabOrderStatus.Controls.Add(Me.lblProductsCount)
        Me.tabOrderStatus.Controls.Add(Me.dgvProducts)
        Me.tabOrderStatus.Controls.Add(Me.txtRequestBody)
        Me.tabOrderStatus.Controls.Add(Me.lblRequestBody)
        Me.tabOrderStatus.Controls.Add(Me.txtStatusLog)
        Me.tabOrderStatus.Controls.Add(Me.lblStatusLog)
        Me.tabOrderStatus.Location = New System.Drawing.Point(4, 27)
        Me.tabOrderStatus.Name = "tabOrderStatus"
        Me.tabOrderStatus.Padding = New System.Windows.Forms.Padding(10)
        Me.tabOrderStatus.Size = New System.Drawing.Size(1076, 546)
        Me.tabOrderStatus.TabIndex = 2
        Me.tabOrderStatus.Text = "حالة الطلب"
        '
        'btnSendOrder
        '
        Me.btnSendOrder.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSendOrder.BackColor = System.Drawing.Color.ForestGreen
        Me.btnSendOrder.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSendOrder.ForeColor = System.Drawing.Color.White
        Me.btnSendOrder.Location = New System.Drawing.Point(853, 16)
        Me.btnSendOrder.Name = "btnSendOrder"
        Me.btnSendOrder.Size = New System.Drawing.Size(210, 36)
        Me.btnSendOrder.TabIndex = 4
        Me.btnSendOrder.Text = "إرسال الطلب الآن"
        Me.btnSendOrder.UseVisualStyleBackColor = False
        '
        'lblProductsCount
        '
        Me.lblProductsCount.AutoSize = True
        Me.lblProductsCount.ForeColor = System.Drawing.Color.RoyalBlue
        Me.lblProductsCount.Location = New System.Drawing.Point(13, 25)
        Me.lblProductsCount.Name = "lblProductsCount"
        Me.lblProductsCount.Size = New System.Drawing.Size(112, 18)
        Me.lblProductsCount.TabIndex = 3
        Me.lblProductsCount.Text = "عدد الأصناف: 0"
        '
        'dgvProducts
        '
        Me.dgvProducts.AllowUserToAddRows = False
        Me.dgvProducts.AllowUserToDeleteRows = False
        Me.dgvProducts.AllowUserToOrderColumns = True
        Me.dgvProducts.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvProducts.BackgroundColor = System.Drawing.Color.White
        Me.dgvProducts.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle2.BackColor = System.Drawing.Color.DarkSlateGray
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        DataGridViewCellStyle2.ForeColor = System.Drawing.Color.White
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvProducts.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle2
        Me.dgvProducts.ColumnHeadersHeight = 36
        Me.dgvProducts.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.dgvProducts.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colOrderProductCode, Me.colOrderProductNameAr, Me.colOrderProductNameEn, Me.colOrderBarcode, Me.colOrderRequiredQty, Me.colOrderPrice})
        Me.dgvProducts.EnableHeadersVisualStyles = False
        Me.dgvProducts.Location = New System.Drawing.Point(13, 59)
        Me.dgvProducts.MultiSelect = False
        Me.dgvProducts.Name = "dgvProducts"
        Me.dgvProducts.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.dgvProducts.RowHeadersVisible = False
        Me.dgvProducts.RowHeadersWidth = 51
        Me.dgvProducts.RowTemplate.Height = 28
        Me.dgvProducts.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvProducts.Size = New System.Drawing.Size(1050, 240)
        Me.dgvProducts.TabIndex = 2
        '
        'colOrderProductCode
        '
        Me.colOrderProductCode.HeaderText = "الكود"
        Me.colOrderProductCode.MinimumWidth = 6
        Me.colOrderProductCode.Name = "colOrderProductCode"
        Me.colOrderProductCode.ReadOnly = True
        Me.colOrderProductCode.Width = 90
        '
        'colOrderProductNameAr
        '
        Me.colOrderProductNameAr.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colOrderProductNameAr.HeaderText = "الاسم العربي"
        Me.colOrderProductNameAr.MinimumWidth = 6
        Me.colOrderProductNameAr.Name = "colOrderProductNameAr"
        Me.colOrderProductNameAr.ReadOnly = True
        '
        'colOrderProductNameEn
        '
        Me.colOrderProductNameEn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colOrderProductNameEn.HeaderText = "الاسم الإنجليزي"
        Me.colOrderProductNameEn.MinimumWidth = 6
        Me.colOrderProductNameEn.Name = "colOrderProductNameEn"
        Me.colOrderProductNameEn.ReadOnly = True
        '
        'colOrderBarcode
        '
        Me.colOrderBarcode.HeaderText = "الباركود"
        Me.colOrderBarcode.MinimumWidth = 6
        Me.colOrderBarcode.Name = "colOrderBarcode"
        Me.colOrderBarcode.ReadOnly = True
        Me.colOrderBarcode.Width = 130
        '
        'colOrderRequiredQty
        '
        Me.colOrderRequiredQty.HeaderText = "الكمية المطلوبة"
        Me.colOrderRequiredQty.MinimumWidth = 6
        Me.colOrderRequiredQty.Name = "colOrderRequiredQty"
        Me.colOrderRequiredQty.Width = 120
        '
        'colOrderPrice
        '
        Me.colOrderPrice.HeaderText = "السعر"
        Me.colOrderPrice.MinimumWidth = 6
        Me.colOrderPrice.Name = "colOrderPrice"
        Me.colOrderPrice.ReadOnly = True
        Me.colOrderPrice.Width = 80
        '
        'txtRequestBody
        '
        Me.txtRequestBody.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtRequestBody.BackColor = System.Drawing.Color.White
        Me.txtRequestBody.Font = New System.Drawing.Font("Consolas", 9.5!)
        Me.txtRequestBody.Location = New System.Drawing.Point(13, 329)
        Me.txtRequestBody.Multiline = True
        Me.txtRequestBody.Name = "txtRequestBody"
        Me.txtRequestBody.ReadOnly = True
        Me.txtRequestBody.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtRequestBody.Size = New System.Drawing.Size(1050, 90)
        Me.txtRequestBody.TabIndex = 6
        '
        'lblRequestBody
        '
        Me.lblRequestBody.AutoSize = True
        Me.lblRequestBody.Location = New System.Drawing.Point(13, 305)
        Me.lblRequestBody.Name = "lblRequestBody"
        Me.lblRequestBody.Size = New System.Drawing.Size(110, 18)
        Me.lblRequestBody.TabIndex = 5
        Me.lblRequestBody.Text = "Request Body"
        '
        'txtStatusLog
        '
        Me.txtStatusLog.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtStatusLog.BackColor = System.Drawing.Color.White
        Me.txtStatusLog.Font = New System.Drawing.Font("Consolas", 10.0!)
        Me.txtStatusLog.Location = New System.Drawing.Point(13, 449)
        Me.txtStatusLog.Multiline = True
        Me.txtStatusLog.Name = "txtStatusLog"
        Me.txtStatusLog.ReadOnly = True
        Me.txtStatusLog.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtStatusLog.Size = New System.Drawing.Size(1050, 81)
        Me.txtStatusLog.TabIndex = 1
        Me.txtStatusLog.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblStatusLog
        '
        Me.lblStatusLog.AutoSize = True
        Me.lblStatusLog.Location = New System.Drawing.Point(13, 425)
        Me.lblStatusLog.Name = "lblStatusLog"
        Me.lblStatusLog.Size = New System.Drawing.Size(91, 18)
        Me.lblStatusLog.TabIndex = 0
        Me.lblStatusLog.Text = "سجل الحالة"
        '
        'tabOrderTracking
        '
        Me.tabOrderTracking.BackColor = System.Drawing.Color.WhiteSmoke
        Me.tabOrderTracking.Controls.Add(Me.btnCopyTrackingUrl)
        Me.tabOrderTracking.Controls.Add(Me.btnOpenTrackingUrl)
        Me.tabOrderTracking.Controls.Add(Me.btnRefreshTracking)
        Me.tabOrderTracking.Controls.Add(Me.txtTrackingDetails)
        Me.tabOrderTracking.Controls.Add(Me.lblTrackingDetails)
        Me.tabOrderTracking.Controls.Add(Me.txtTrackingUrl)
        Me.tabOrderTracking.Controls.Add(Me.lblTrackingUrl)
        Me.tabOrderTracking.Controls.Add(Me.dgvOrderTracking)
        Me.tabOrderTracking.Location = New System.Drawing.Point(4, 27)
        Me.tabOrderTracking.Name = "tabOrderTracking"
        Me.tabOrderTracking.Padding = New System.Windows.Forms.Padding(10)
        Me.tabOrderTracking.Size = New System.Drawing.Size(1076, 546)
        Me.tabOrderTracking.TabIndex = 3
        Me.tabOrderTracking.Text = "متابعة الأوردر"
        '
        'btnCopyTrackingUrl
        '
        Me.btnCopyTrackingUrl.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCopyTrackingUrl.BackColor = System.Drawing.Color.SteelBlue
        Me.btnCopyTrackingUrl.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCopyTrackingUrl.ForeColor = System.Drawing.Color.White
        Me.btnCopyTrackingUrl.Location = New System.Drawing.Point(739, 14)
        Me.btnCopyTrackingUrl.Name = "btnCopyTrackingUrl"
        Me.btnCopyTrackingUrl.Size = New System.Drawing.Size(152, 34)
        Me.btnCopyTrackingUrl.TabIndex = 7
        Me.btnCopyTrackingUrl.Text = "نسخ الرابط"
        Me.btnCopyTrackingUrl.UseVisualStyleBackColor = False
        '
        'btnOpenTrackingUrl
        '
        Me.btnOpenTrackingUrl.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOpenTrackingUrl.BackColor = System.Drawing.Color.ForestGreen
        Me.btnOpenTrackingUrl.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnOpenTrackingUrl.ForeColor = System.Drawing.Color.White
        Me.btnOpenTrackingUrl.Location = New System.Drawing.Point(897, 14)
        Me.btnOpenTrackingUrl.Name = "btnOpenTrackingUrl"
        Me.btnOpenTrackingUrl.Size = New System.Drawing.Size(166, 34)
        Me.btnOpenTrackingUrl.TabIndex = 6
        Me.btnOpenTrackingUrl.Text = "فتح رابط المتابعة"
        Me.btnOpenTrackingUrl.UseVisualStyleBackColor = False
        '
        'btnRefreshTracking
        '
        Me.btnRefreshTracking.BackColor = System.Drawing.Color.RoyalBlue
        Me.btnRefreshTracking.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRefreshTracking.ForeColor = System.Drawing.Color.White
        Me.btnRefreshTracking.Location = New System.Drawing.Point(13, 14)
        Me.btnRefreshTracking.Name = "btnRefreshTracking"
        Me.btnRefreshTracking.Size = New System.Drawing.Size(147, 34)
        Me.btnRefreshTracking.TabIndex = 5
        Me.btnRefreshTracking.Text = "تحديث القائمة"
        Me.btnRefreshTracking.UseVisualStyleBackColor = False
        '
        'txtTrackingDetails
        '
        Me.txtTrackingDetails.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTrackingDetails.BackColor = System.Drawing.Color.White
        Me.txtTrackingDetails.Font = New System.Drawing.Font("Consolas", 9.5!)
        Me.txtTrackingDetails.Location = New System.Drawing.Point(13, 382)
        Me.txtTrackingDetails.Multiline = True
        Me.txtTrackingDetails.Name = "txtTrackingDetails"
        Me.txtTrackingDetails.ReadOnly = True
        Me.txtTrackingDetails.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtTrackingDetails.Size = New System.Drawing.Size(1050, 148)
        Me.txtTrackingDetails.TabIndex = 4
        Me.txtTrackingDetails.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblTrackingDetails
        '
        Me.lblTrackingDetails.AutoSize = True
        Me.lblTrackingDetails.Location = New System.Drawing.Point(13, 357)
        Me.lblTrackingDetails.Name = "lblTrackingDetails"
        Me.lblTrackingDetails.Size = New System.Drawing.Size(107, 18)
        Me.lblTrackingDetails.TabIndex = 3
        Me.lblTrackingDetails.Text = "تفاصيل الأوردر"
        '
        'txtTrackingUrl
        '
        Me.txtTrackingUrl.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTrackingUrl.BackColor = System.Drawing.Color.White
        Me.txtTrackingUrl.Location = New System.Drawing.Point(13, 320)
        Me.txtTrackingUrl.Name = "txtTrackingUrl"
        Me.txtTrackingUrl.ReadOnly = True
        Me.txtTrackingUrl.Size = New System.Drawing.Size(1050, 26)
        Me.txtTrackingUrl.TabIndex = 2
        Me.txtTrackingUrl.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblTrackingUrl
        '
        Me.lblTrackingUrl.AutoSize = True
        Me.lblTrackingUrl.Location = New System.Drawing.Point(13, 295)
        Me.lblTrackingUrl.Name = "lblTrackingUrl"
        Me.lblTrackingUrl.Size = New System.Drawing.Size(95, 18)
        Me.lblTrackingUrl.TabIndex = 1
        Me.lblTrackingUrl.Text = "رابط المتابعة"
        '
        'dgvOrderTracking
        '
        Me.dgvOrderTracking.AllowUserToAddRows = False
        Me.dgvOrderTracking.AllowUserToDeleteRows = False
        Me.dgvOrderTracking.AllowUserToResizeRows = False
        Me.dgvOrderTracking.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvOrderTracking.BackgroundColor = System.Drawing.Color.White
        Me.dgvOrderTracking.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.dgvOrderTracking.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvOrderTracking.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colTrackingCreatedAt, Me.colTrackingStatus, Me.colTrackingPharmacyId, Me.colTrackingProductCount, Me.colTrackingDistributorCount, Me.colTrackingBulkOrderId})
        Me.dgvOrderTracking.Location = New System.Drawing.Point(13, 58)
        Me.dgvOrderTracking.MultiSelect = False
        Me.dgvOrderTracking.Name = "dgvOrderTracking"
        Me.dgvOrderTracking.ReadOnly = True
        Me.dgvOrderTracking.RowHeadersVisible = False
        Me.dgvOrderTracking.RowHeadersWidth = 51
        Me.dgvOrderTracking.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvOrderTracking.Size = New System.Drawing.Size(1050, 225)
        Me.dgvOrderTracking.TabIndex = 0
        '
        'colTrackingCreatedAt
        '
        Me.colTrackingCreatedAt.HeaderText = "التاريخ"
        Me.colTrackingCreatedAt.MinimumWidth = 6
        Me.colTrackingCreatedAt.Name = "colTrackingCreatedAt"
        Me.colTrackingCreatedAt.ReadOnly = True
        Me.colTrackingCreatedAt.Width = 150
        '
        'colTrackingStatus
        '
        Me.colTrackingStatus.HeaderText = "الحالة"
        Me.colTrackingStatus.MinimumWidth = 6
        Me.colTrackingStatus.Name = "colTrackingStatus"
        Me.colTrackingStatus.ReadOnly = True
        Me.colTrackingStatus.Width = 120
        '
        'colTrackingPharmacyId
        '
        Me.colTrackingPharmacyId.HeaderText = "Pharmacy Id"
        Me.colTrackingPharmacyId.MinimumWidth = 6
        Me.colTrackingPharmacyId.Name = "colTrackingPharmacyId"
        Me.colTrackingPharmacyId.ReadOnly = True
        Me.colTrackingPharmacyId.Width = 120
        '
        'colTrackingProductCount
        '
        Me.colTrackingProductCount.HeaderText = "عدد الأصناف"
        Me.colTrackingProductCount.MinimumWidth = 6
        Me.colTrackingProductCount.Name = "colTrackingProductCount"
        Me.colTrackingProductCount.ReadOnly = True
        Me.colTrackingProductCount.Width = 110
        '
        'colTrackingDistributorCount
        '
        Me.colTrackingDistributorCount.HeaderText = "عدد الموزعين"
        Me.colTrackingDistributorCount.MinimumWidth = 6
        Me.colTrackingDistributorCount.Name = "colTrackingDistributorCount"
        Me.colTrackingDistributorCount.ReadOnly = True
        Me.colTrackingDistributorCount.Width = 110
        '
        'colTrackingBulkOrderId
        '
        Me.colTrackingBulkOrderId.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colTrackingBulkOrderId.HeaderText = "Bulk Order Id"
        Me.colTrackingBulkOrderId.MinimumWidth = 6
        Me.colTrackingBulkOrderId.Name = "colTrackingBulkOrderId"
        Me.colTrackingBulkOrderId.ReadOnly = True
        '
        'pnlFooter
        '
        Me.pnlFooter.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlFooter.Controls.Add(Me.btnClose)
        Me.pnlFooter.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlFooter.Location = New System.Drawing.Point(0, 629)
        Me.pnlFooter.Name = "pnlFooter"
        Me.pnlFooter.Size = New System.Drawing.Size(1084, 55)
        Me.pnlFooter.TabIndex = 2
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.btnClose.Location = New System.Drawing.Point(942, 11)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(127, 31)
        Me.btnClose.TabIndex = 0
        Me.btnClose.Text = "إغلاق"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'frmAumetOnlineOrder
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(1084, 684)
        Me.Controls.Add(Me.tabMain)
        Me.Controls.Add(Me.pnlFooter)
        Me.Controls.Add(Me.pnlHeader)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAumetOnlineOrder"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "طلب أون لاين"
        Me.pnlHeader.ResumeLayout(False)
        Me.tabMain.ResumeLayout(False)
        Me.tabSettings.ResumeLayout(False)
        Me.grpApi.ResumeLayout(False)
        Me.grpApi.PerformLayout()
        CType(Me.nudCountryId, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpPharmacy.ResumeLayout(False)
        Me.grpPharmacy.PerformLayout()
        Me.tabDistributors.ResumeLayout(False)
        Me.tabDistributors.PerformLayout()
        CType(Me.dgvDistributors, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabOrderStatus.ResumeLayout(False)
        Me.tabOrderStatus.PerformLayout()
        CType(Me.dgvProducts, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabOrderTracking.ResumeLayout(False)
        Me.tabOrderTracking.PerformLayout()
        CType(Me.dgvOrderTracking, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlFooter.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
