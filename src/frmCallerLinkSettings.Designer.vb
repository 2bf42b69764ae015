<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmCallerLinkSettings
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer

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

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        pnlHeader = New Panel()
        lblTitle = New Label()
        picQr = New PictureBox()
        lblInstructions = New Label()
        lblPharmacy = New Label()
        txtPharmacyName = New TextBox()
        lblIp = New Label()
        txtIp = New TextBox()
        lblPort = New Label()
        numPort = New NumericUpDown()
        btnDetectIp = New Button()
        btnSave = New Button()
        btnClose = New Button()
        lblStatus = New Label()
        dgvDevices = New DataGridView()
        lblDevices = New Label()
        txtDeviceId = New TextBox()
        txtDeviceName = New TextBox()
        txtSim1 = New TextBox()
        txtSim2 = New TextBox()
        lblSim1 = New Label()
        lblSim2 = New Label()
        cmbAssignedComputer = New ComboBox()
        cmbOutboundSim = New ComboBox()
        chkDeviceCalls = New CheckBox()
        chkDeviceSms = New CheckBox()
        chkDeviceActive = New CheckBox()
        btnNewDevice = New Button()
        btnSaveDevice = New Button()
        grpRing = New GroupBox()
        txtRingFile = New TextBox()
        btnChooseRing = New Button()
        trkRingVolume = New TrackBar()
        lblRingVolume = New Label()
        chkRingMuted = New CheckBox()
        btnTestRing = New Button()
        btnStopRing = New Button()
        btnSaveRing = New Button()
        pnlHeader.SuspendLayout()
        CType(picQr, ComponentModel.ISupportInitialize).BeginInit()
        CType(numPort, ComponentModel.ISupportInitialize).BeginInit()
        CType(dgvDevices, ComponentModel.ISupportInitialize).BeginInit()
        CType(trkRingVolume, ComponentModel.ISupportInitialize).BeginInit()
        SuspendLayout()
        ' 
        ' pnlHeader
        ' 
        pnlHeader.BackColor = Color.FromArgb(CType(CType(20, Byte), Integer), CType(CType(44, Byte), Integer), CType(CType(68, Byte), Integer))
        pnlHeader.Controls.Add(lblTitle)
        pnlHeader.Dock = DockStyle.Top
        pnlHeader.Height = 62
        ' 
        ' lblTitle
        ' 
        lblTitle.Dock = DockStyle.Fill
        lblTitle.Font = New Font("Tahoma", 16F, FontStyle.Bold)
        lblTitle.ForeColor = Color.White
        lblTitle.Text = "إعداد ربط موبايل الصيدلية"
        lblTitle.TextAlign = ContentAlignment.MiddleCenter
        ' 
        ' picQr
        ' 
        picQr.BackColor = Color.White
        picQr.BorderStyle = BorderStyle.FixedSingle
        picQr.Location = New Point(28, 93)
        picQr.Size = New Size(310, 310)
        picQr.SizeMode = PictureBoxSizeMode.CenterImage
        ' 
        ' lblInstructions
        ' 
        lblInstructions.Font = New Font("Tahoma", 10F, FontStyle.Bold)
        lblInstructions.Location = New Point(28, 417)
        lblInstructions.Size = New Size(310, 58)
        lblInstructions.Text = "افتح كاميرا الموبايل وامسح الكود، ثم افتح الرابط في تطبيق TorreVel Caller Link."
        lblInstructions.TextAlign = ContentAlignment.MiddleCenter
        ' 
        ' lblPharmacy
        ' 
        lblPharmacy.AutoSize = True
        lblPharmacy.Location = New Point(594, 111)
        lblPharmacy.Text = "اسم الصيدلية:"
        ' 
        ' txtPharmacyName
        ' 
        txtPharmacyName.Location = New Point(386, 139)
        txtPharmacyName.Size = New Size(320, 27)
        ' 
        ' lblIp
        ' 
        lblIp.AutoSize = True
        lblIp.Location = New Point(607, 193)
        lblIp.Text = "عنوان الكمبيوتر:"
        ' 
        ' txtIp
        ' 
        txtIp.Location = New Point(496, 221)
        txtIp.RightToLeft = RightToLeft.No
        txtIp.Size = New Size(210, 27)
        ' 
        ' lblPort
        ' 
        lblPort.AutoSize = True
        lblPort.Location = New Point(641, 274)
        lblPort.Text = "المنفذ:"
        ' 
        ' numPort
        ' 
        numPort.Location = New Point(566, 302)
        numPort.Maximum = New Decimal(New Integer() {65535, 0, 0, 0})
        numPort.Minimum = New Decimal(New Integer() {1024, 0, 0, 0})
        numPort.Size = New Size(140, 27)
        numPort.Value = New Decimal(New Integer() {17891, 0, 0, 0})
        ' 
        ' btnDetectIp
        ' 
        btnDetectIp.Location = New Point(386, 219)
        btnDetectIp.Size = New Size(100, 32)
        btnDetectIp.Text = "اكتشاف"
        ' 
        ' btnSave
        ' 
        btnSave.BackColor = Color.FromArgb(CType(CType(22, Byte), Integer), CType(CType(145, Byte), Integer), CType(CType(75, Byte), Integer))
        btnSave.FlatStyle = FlatStyle.Flat
        btnSave.ForeColor = Color.White
        btnSave.Location = New Point(566, 367)
        btnSave.Size = New Size(140, 42)
        btnSave.Text = "حفظ وتحديث QR"
        ' 
        ' btnClose
        ' 
        btnClose.BackColor = Color.FromArgb(CType(CType(90, Byte), Integer), CType(CType(100, Byte), Integer), CType(CType(110, Byte), Integer))
        btnClose.FlatStyle = FlatStyle.Flat
        btnClose.ForeColor = Color.White
        btnClose.Location = New Point(416, 367)
        btnClose.Size = New Size(140, 42)
        btnClose.Text = "إغلاق"
        ' 
        ' lblStatus
        ' 
        lblStatus.ForeColor = Color.DarkGreen
        lblStatus.Location = New Point(386, 431)
        lblStatus.Size = New Size(320, 44)
        lblStatus.TextAlign = ContentAlignment.MiddleCenter
        ' 
        ' lblDevices
        ' 
        lblDevices.SetBounds(760, 82, 320, 30)
        lblDevices.Text = "بيانات الموبايل والتوجيه"
        lblDevices.Font = New Font("Tahoma", 12F, FontStyle.Bold)
        lblDevices.TextAlign = ContentAlignment.MiddleCenter
        ' 
        ' txtDeviceId
        ' 
        txtDeviceId.SetBounds(760, 120, 320, 27)
        txtDeviceId.ReadOnly = True
        ' 
        ' txtDeviceName
        ' 
        txtDeviceName.SetBounds(760, 157, 320, 27)
        ' 
        ' lblSim1
        ' 
        lblSim1.SetBounds(760, 190, 155, 22)
        lblSim1.Text = "رقم موبايل SIM 1"
        lblSim1.TextAlign = ContentAlignment.MiddleCenter
        ' 
        ' lblSim2
        ' 
        lblSim2.SetBounds(925, 190, 155, 22)
        lblSim2.Text = "رقم موبايل SIM 2"
        lblSim2.TextAlign = ContentAlignment.MiddleCenter
        ' 
        ' txtSim1
        ' 
        txtSim1.SetBounds(760, 215, 155, 27)
        txtSim1.RightToLeft = RightToLeft.No
        txtSim1.TextAlign = HorizontalAlignment.Center
        ' 
        ' txtSim2
        ' 
        txtSim2.SetBounds(925, 215, 155, 27)
        txtSim2.RightToLeft = RightToLeft.No
        txtSim2.TextAlign = HorizontalAlignment.Center
        ' 
        ' cmbAssignedComputer
        ' 
        cmbAssignedComputer.SetBounds(760, 252, 320, 28)
        cmbAssignedComputer.DropDownStyle = ComboBoxStyle.DropDownList
        ' 
        ' cmbOutboundSim
        ' 
        cmbOutboundSim.SetBounds(760, 289, 155, 28)
        cmbOutboundSim.DropDownStyle = ComboBoxStyle.DropDownList
        cmbOutboundSim.Items.AddRange(New Object() {"SIM 1", "SIM 2"})
        ' 
        ' chkDeviceCalls
        ' 
        chkDeviceCalls.SetBounds(925, 289, 155, 28)
        chkDeviceCalls.Text = "استقبال المكالمات"
        chkDeviceCalls.Checked = True
        ' 
        ' chkDeviceSms
        ' 
        chkDeviceSms.SetBounds(760, 326, 155, 28)
        chkDeviceSms.Text = "إرسال الرسائل"
        chkDeviceSms.Checked = True
        ' 
        ' chkDeviceActive
        ' 
        chkDeviceActive.SetBounds(925, 326, 155, 28)
        chkDeviceActive.Text = "الموبايل نشط"
        chkDeviceActive.Checked = True
        ' 
        ' btnNewDevice
        ' 
        btnNewDevice.SetBounds(760, 371, 150, 40)
        btnNewDevice.Text = "موبايل جديد"
        StyleActionButton(btnNewDevice, Color.SteelBlue)
        ' 
        ' btnSaveDevice
        ' 
        btnSaveDevice.SetBounds(930, 371, 150, 40)
        btnSaveDevice.Text = "حفظ الموبايل"
        StyleActionButton(btnSaveDevice, Color.ForestGreen)
        ' 
        ' grpRing
        ' 
        grpRing.SetBounds(365, 475, 715, 115)
        grpRing.Text = "صوت جرس المكالمة على هذا الكمبيوتر"
        ' 
        ' txtRingFile
        ' 
        txtRingFile.SetBounds(15, 28, 360, 27)
        txtRingFile.ReadOnly = True
        txtRingFile.RightToLeft = RightToLeft.No
        ' 
        ' btnChooseRing
        ' 
        btnChooseRing.SetBounds(385, 26, 100, 31)
        btnChooseRing.Text = "اختيار صوت"
        ' 
        ' trkRingVolume
        ' 
        trkRingVolume.SetBounds(495, 22, 140, 38)
        trkRingVolume.Minimum = 0
        trkRingVolume.Maximum = 100
        trkRingVolume.TickFrequency = 10
        trkRingVolume.Value = 90
        ' 
        ' lblRingVolume
        ' 
        lblRingVolume.SetBounds(635, 27, 65, 26)
        lblRingVolume.Text = "90%"
        lblRingVolume.TextAlign = ContentAlignment.MiddleCenter
        ' 
        ' chkRingMuted
        ' 
        chkRingMuted.SetBounds(590, 70, 110, 28)
        chkRingMuted.Text = "صامت"
        ' 
        ' btnTestRing
        ' 
        btnTestRing.SetBounds(470, 68, 105, 31)
        btnTestRing.Text = "تجربة"
        ' 
        ' btnStopRing
        ' 
        btnStopRing.SetBounds(355, 68, 105, 31)
        btnStopRing.Text = "إيقاف"
        ' 
        ' btnSaveRing
        ' 
        btnSaveRing.SetBounds(225, 68, 120, 31)
        btnSaveRing.Text = "حفظ الجرس"
        grpRing.Controls.AddRange(New Control() {txtRingFile, btnChooseRing, trkRingVolume, lblRingVolume, chkRingMuted, btnTestRing, btnStopRing, btnSaveRing})
        ' 
        ' dgvDevices
        ' 
        dgvDevices.SetBounds(28, 610, 1052, 145)
        dgvDevices.ReadOnly = True
        dgvDevices.AllowUserToAddRows = False
        dgvDevices.AllowUserToDeleteRows = False
        dgvDevices.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        dgvDevices.MultiSelect = False
        dgvDevices.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        dgvDevices.RowHeadersVisible = False
        ' 
        ' frmCallerLinkSettings
        ' 
        ClientSize = New Size(1110, 780)
        Controls.Add(grpRing)
        Controls.Add(dgvDevices)
        Controls.Add(lblDevices)
        Controls.Add(txtDeviceId)
        Controls.Add(txtDeviceName)
        Controls.Add(lblSim1)
        Controls.Add(lblSim2)
        Controls.Add(txtSim1)
        Controls.Add(txtSim2)
        Controls.Add(cmbAssignedComputer)
        Controls.Add(cmbOutboundSim)
        Controls.Add(chkDeviceCalls)
        Controls.Add(chkDeviceSms)
        Controls.Add(chkDeviceActive)
        Controls.Add(btnNewDevice)
        Controls.Add(btnSaveDevice)
        Controls.Add(lblStatus)
        Controls.Add(btnClose)
        Controls.Add(btnSave)
        Controls.Add(btnDetectIp)
        Controls.Add(numPort)
        Controls.Add(lblPort)
        Controls.Add(txtIp)
        Controls.Add(lblIp)
        Controls.Add(txtPharmacyName)
        Controls.Add(lblPharmacy)
        Controls.Add(lblInstructions)
        Controls.Add(picQr)
        Controls.Add(pnlHeader)
        Font = New Font("Tahoma", 10F)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        Name = "frmCallerLinkSettings"
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        StartPosition = FormStartPosition.CenterParent
        Text = "إعداد ربط الموبايل"
        pnlHeader.ResumeLayout(False)
        CType(picQr, ComponentModel.ISupportInitialize).EndInit()
        CType(numPort, ComponentModel.ISupportInitialize).EndInit()
        CType(dgvDevices, ComponentModel.ISupportInitialize).EndInit()
        CType(trkRingVolume, ComponentModel.ISupportInitialize).EndInit()
        ResumeLayout(False)
        PerformLayout()
    End Sub

    Friend WithEvents pnlHeader As Panel
    Friend WithEvents lblTitle As Label
    Friend WithEvents picQr As PictureBox
    Friend WithEvents lblInstructions As Label
    Friend WithEvents lblPharmacy As Label
    Friend WithEvents txtPharmacyName As TextBox
    Friend WithEvents lblIp As Label
    Friend WithEvents txtIp As TextBox
    Friend WithEvents lblPort As Label
    Friend WithEvents numPort As NumericUpDown
    Friend WithEvents btnDetectIp As Button
    Friend WithEvents btnSave As Button
    Friend WithEvents btnClose As Button
    Friend WithEvents lblStatus As Label
    Friend WithEvents dgvDevices As DataGridView
    Friend WithEvents lblDevices As Label
    Friend WithEvents txtDeviceId As TextBox
    Friend WithEvents txtDeviceName As TextBox
    Friend WithEvents txtSim1 As TextBox
    Friend WithEvents txtSim2 As TextBox
    Friend WithEvents lblSim1 As Label
    Friend WithEvents lblSim2 As Label
    Friend WithEvents cmbAssignedComputer As ComboBox
    Friend WithEvents cmbOutboundSim As ComboBox
    Friend WithEvents chkDeviceCalls As CheckBox
    Friend WithEvents chkDeviceSms As CheckBox
    Friend WithEvents chkDeviceActive As CheckBox
    Friend WithEvents btnNewDevice As Button
    Friend WithEvents btnSaveDevice As Button
    Friend WithEvents grpRing As GroupBox
    Friend WithEvents txtRingFile As TextBox
    Friend WithEvents btnChooseRing As Button
    Friend WithEvents trkRingVolume As TrackBar
    Friend WithEvents lblRingVolume As Label
    Friend WithEvents chkRingMuted As CheckBox
    Friend WithEvents btnTestRing As Button
    Friend WithEvents btnStopRing As Button
    Friend WithEvents btnSaveRing As Button
End Class
