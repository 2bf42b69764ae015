Partial Public Class frmWhatsAppSetting

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtApiUrl = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtApiKey = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtSessionId = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtMobileNo = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txt_Code = New System.Windows.Forms.TextBox()
        Me.lblConnStatus = New System.Windows.Forms.Label()
        Me.lblReadyStatus = New System.Windows.Forms.Label()
        Me.lblLastSend = New System.Windows.Forms.Label()
        Me.lblCreatedAt = New System.Windows.Forms.Label()
        Me.lblTotal = New System.Windows.Forms.Label()
        Me.lblSuccess = New System.Windows.Forms.Label()
        Me.lblFailed = New System.Windows.Forms.Label()
        Me.picQr = New System.Windows.Forms.PictureBox()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.btnNew = New System.Windows.Forms.Button()
        Me.btnCreateSession = New System.Windows.Forms.Button()
        Me.btnGetQr = New System.Windows.Forms.Button()
        Me.btnPairingCode = New System.Windows.Forms.Button()
        Me.btnReconnect = New System.Windows.Forms.Button()
        Me.btnDelete = New System.Windows.Forms.Button()
        Me.btnStatus = New System.Windows.Forms.Button()
        Me.btn_test = New System.Windows.Forms.Button()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.lblStatus = New System.Windows.Forms.Label()
        CType(Me.picQr, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel3.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Segoe UI Semibold", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Label1.Location = New System.Drawing.Point(8, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(504, 30)
        Me.Label1.Text = "إعدادات الواتساب"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Segoe UI Semibold", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label2.Location = New System.Drawing.Point(8, 50)
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "API URL :"
        '
        'txtApiUrl
        '
        Me.txtApiUrl.Location = New System.Drawing.Point(110, 47)
        Me.txtApiUrl.Name = "txtApiUrl"
        Me.txtApiUrl.Size = New System.Drawing.Size(402, 27)
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Segoe UI Semibold", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label5.Location = New System.Drawing.Point(8, 84)
        Me.Label5.Name = "Label5"
        Me.Label5.Text = "API Key :"
        '
        'txtApiKey
        '
        Me.txtApiKey.Location = New System.Drawing.Point(110, 81)
        Me.txtApiKey.Name = "txtApiKey"
        Me.txtApiKey.Size = New System.Drawing.Size(402, 27)
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Segoe UI Semibold", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label6.Location = New System.Drawing.Point(8, 118)
        Me.Label6.Name = "Label6"
        Me.Label6.Text = "Session ID :"
        '
        'txtSessionId
        '
        Me.txtSessionId.Location = New System.Drawing.Point(110, 115)
        Me.txtSessionId.Name = "txtSessionId"
        Me.txtSessionId.Size = New System.Drawing.Size(402, 27)
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Segoe UI Semibold", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label7.Location = New System.Drawing.Point(8, 152)
        Me.Label7.Name = "Label7"
        Me.Label7.Text = "Mobile No :"
        '
        'txtMobileNo
        '
        Me.txtMobileNo.Location = New System.Drawing.Point(110, 149)
        Me.txtMobileNo.Name = "txtMobileNo"
        Me.txtMobileNo.Size = New System.Drawing.Size(402, 27)
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Segoe UI Semibold", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label3.Location = New System.Drawing.Point(8, 186)
        Me.Label3.Name = "Label3"
        Me.Label3.Text = "Code :"
        '
        'txt_Code
        '
        Me.txt_Code.Location = New System.Drawing.Point(110, 183)
        Me.txt_Code.Name = "txt_Code"
        Me.txt_Code.Size = New System.Drawing.Size(402, 27)
        '
        'lblConnStatus
        '
        Me.lblConnStatus.AutoSize = True
        Me.lblConnStatus.Font = New System.Drawing.Font("Segoe UI Semibold", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblConnStatus.Location = New System.Drawing.Point(8, 232)
        Me.lblConnStatus.Name = "lblConnStatus"
        Me.lblConnStatus.Text = "-"
        '
        'lblReadyStatus
        '
        Me.lblReadyStatus.AutoSize = True
        Me.lblReadyStatus.Font = New System.Drawing.Font("Segoe UI Semibold", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblReadyStatus.Location = New System.Drawing.Point(8, 256)
        Me.lblReadyStatus.Name = "lblReadyStatus"
        Me.lblReadyStatus.Text = "-"
        '
        'lblLastSend
        '
        Me.lblLastSend.AutoSize = True
        Me.lblLastSend.Font = New System.Drawing.Font("Segoe UI Semibold", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblLastSend.Location = New System.Drawing.Point(8, 280)
        Me.lblLastSend.Name = "lblLastSend"
        Me.lblLastSend.Text = "-"
        '
        'lblCreatedAt
        '
        Me.lblCreatedAt.AutoSize = True
        Me.lblCreatedAt.Font = New System.Drawing.Font("Segoe UI Semibold", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblCreatedAt.Location = New System.Drawing.Point(8, 304)
        Me.lblCreatedAt.Name = "lblCreatedAt"
        Me.lblCreatedAt.Text = "-"
        '
        'lblTotal
        '
        Me.lblTotal.AutoSize = True
        Me.lblTotal.Font = New System.Drawing.Font("Segoe UI Semibold", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblTotal.Location = New System.Drawing.Point(300, 232)
        Me.lblTotal.Name = "lblTotal"
        Me.lblTotal.Text = "-"
        '
        'lblSuccess
        '
        Me.lblSuccess.AutoSize = True
        Me.lblSuccess.Font = New System.Drawing.Font("Segoe UI Semibold", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblSuccess.Location = New System.Drawing.Point(300, 256)
        Me.lblSuccess.Name = "lblSuccess"
        Me.lblSuccess.Text = "-"
        '
        'lblFailed
        '
        Me.lblFailed.AutoSize = True
        Me.lblFailed.Font = New System.Drawing.Font("Segoe UI Semibold", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblFailed.Location = New System.Drawing.Point(300, 280)
        Me.lblFailed.Name = "lblFailed"
        Me.lblFailed.Text = "-"
        '
        'picQr
        '
        Me.picQr.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picQr.Location = New System.Drawing.Point(530, 47)
        Me.picQr.Name = "picQr"
        Me.picQr.Size = New System.Drawing.Size(222, 222)
        Me.picQr.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        '
        'Panel3
        '
        Me.Panel3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel3.Controls.Add(Me.btnNew)
        Me.Panel3.Controls.Add(Me.btnCreateSession)
        Me.Panel3.Controls.Add(Me.btnGetQr)
        Me.Panel3.Controls.Add(Me.btnPairingCode)
        Me.Panel3.Controls.Add(Me.btnReconnect)
        Me.Panel3.Controls.Add(Me.btnDelete)
        Me.Panel3.Controls.Add(Me.btnStatus)
        Me.Panel3.Controls.Add(Me.btn_test)
        Me.Panel3.Controls.Add(Me.btnSave)
        Me.Panel3.Location = New System.Drawing.Point(8, 340)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(744, 84)
        '
        'btnNew
        '
        Me.btnNew.Location = New System.Drawing.Point(0, 0)
        Me.btnNew.Name = "btnNew"
        Me.btnNew.Size = New System.Drawing.Size(144, 36)
        Me.btnNew.Text = "New"
        Me.btnNew.UseVisualStyleBackColor = True
        '
        'btnCreateSession
        '
        Me.btnCreateSession.Location = New System.Drawing.Point(148, 0)
        Me.btnCreateSession.Name = "btnCreateSession"
        Me.btnCreateSession.Size = New System.Drawing.Size(144, 36)
        Me.btnCreateSession.Text = "Create Session"
        Me.btnCreateSession.UseVisualStyleBackColor = True
        '
        'btnGetQr
        '
        Me.btnGetQr.Location = New System.Drawing.Point(296, 0)
        Me.btnGetQr.Name = "btnGetQr"
        Me.btnGetQr.Size = New System.Drawing.Size(144, 36)
        Me.btnGetQr.Text = "Get QR"
        Me.btnGetQr.UseVisualStyleBackColor = True
        '
        'btnPairingCode
        '
        Me.btnPairingCode.Location = New System.Drawing.Point(444, 0)
        Me.btnPairingCode.Name = "btnPairingCode"
        Me.btnPairingCode.Size = New System.Drawing.Size(144, 36)
        Me.btnPairingCode.Text = "Pairing Code"
        Me.btnPairingCode.UseVisualStyleBackColor = True
        '
        'btnReconnect
        '
        Me.btnReconnect.Location = New System.Drawing.Point(592, 0)
        Me.btnReconnect.Name = "btnReconnect"
        Me.btnReconnect.Size = New System.Drawing.Size(144, 36)
        Me.btnReconnect.Text = "Reconnect"
        Me.btnReconnect.UseVisualStyleBackColor = True
        '
        'btnDelete
        '
        Me.btnDelete.Location = New System.Drawing.Point(0, 42)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(144, 36)
        Me.btnDelete.Text = "Delete Session"
        Me.btnDelete.UseVisualStyleBackColor = True
        '
        'btnStatus
        '
        Me.btnStatus.Location = New System.Drawing.Point(148, 42)
        Me.btnStatus.Name = "btnStatus"
        Me.btnStatus.Size = New System.Drawing.Size(144, 36)
        Me.btnStatus.Text = "Status"
        Me.btnStatus.UseVisualStyleBackColor = True
        '
        'btn_test
        '
        Me.btn_test.Location = New System.Drawing.Point(296, 42)
        Me.btn_test.Name = "btn_test"
        Me.btn_test.Size = New System.Drawing.Size(144, 36)
        Me.btn_test.Text = "Send Test"
        Me.btn_test.UseVisualStyleBackColor = True
        '
        'btnSave
        '
        Me.btnSave.Location = New System.Drawing.Point(444, 42)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(144, 36)
        Me.btnSave.Text = "Save"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'lblStatus
        '
        Me.lblStatus.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblStatus.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.lblStatus.Location = New System.Drawing.Point(0, 434)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(760, 26)
        Me.lblStatus.Text = "Ready"
        Me.lblStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'frmWhatsAppSetting
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(760, 460)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtApiUrl)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.txtApiKey)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.txtSessionId)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.txtMobileNo)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txt_Code)
        Me.Controls.Add(Me.lblConnStatus)
        Me.Controls.Add(Me.lblReadyStatus)
        Me.Controls.Add(Me.lblLastSend)
        Me.Controls.Add(Me.lblCreatedAt)
        Me.Controls.Add(Me.lblTotal)
        Me.Controls.Add(Me.lblSuccess)
        Me.Controls.Add(Me.lblFailed)
        Me.Controls.Add(Me.picQr)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.lblStatus)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmWhatsAppSetting"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "إعدادات الواتساب"
        CType(Me.picQr, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel3.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
