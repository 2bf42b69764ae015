<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSetting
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
    Friend WithEvents tabPharmacyDiscount As TabPage
    Friend WithEvents txtLocalReserve As TextBox
    Friend WithEvents txtImportedReserve As TextBox
    Friend WithEvents txtOtherReserve As TextBox
    Friend WithEvents btnSavePharmacyPolicy As Button
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnZkSettings = New System.Windows.Forms.Button()
        Me.btnDeleteAllLogs = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.chkAllowServiceProductSalesReturn = New System.Windows.Forms.CheckBox()
        Me.lblPeriodicInventoryAlertDays = New System.Windows.Forms.Label()
        Me.numPeriodicInventoryAlertDays = New System.Windows.Forms.NumericUpDown()
        Me.chkProductBarcodeScannerEnterSaves = New System.Windows.Forms.CheckBox()
        CType(Me.numPeriodicInventoryAlertDays, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnZkSettings
        '
        Me.btnZkSettings.Location = New System.Drawing.Point(111, 375)
        Me.btnZkSettings.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.btnZkSettings.Name = "btnZkSettings"
        Me.btnZkSettings.Size = New System.Drawing.Size(327, 49)
        Me.btnZkSettings.TabIndex = 0
        Me.btnZkSettings.Text = "إعدادات جهاز البصمة ZK"
        '
        'btnDeleteAllLogs
        '
        Me.btnDeleteAllLogs.BackColor = System.Drawing.Color.Maroon
        Me.btnDeleteAllLogs.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnDeleteAllLogs.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDeleteAllLogs.ForeColor = System.Drawing.Color.White
        Me.btnDeleteAllLogs.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnDeleteAllLogs.Location = New System.Drawing.Point(177, 82)
        Me.btnDeleteAllLogs.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.btnDeleteAllLogs.Name = "btnDeleteAllLogs"
        Me.btnDeleteAllLogs.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.btnDeleteAllLogs.Size = New System.Drawing.Size(191, 80)
        Me.btnDeleteAllLogs.TabIndex = 1
        Me.btnDeleteAllLogs.Text = "حذف التنشيط"
        Me.btnDeleteAllLogs.UseVisualStyleBackColor = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(0, 26)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(512, 25)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "تحذير :: الرجاء عدم الضغط على الزر ,,,, سيتم حذف تنشيط النسخه"
        '
        'chkAllowServiceProductSalesReturn
        '
        Me.chkAllowServiceProductSalesReturn.AutoSize = True
        Me.chkAllowServiceProductSalesReturn.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAllowServiceProductSalesReturn.Location = New System.Drawing.Point(215, 187)
        Me.chkAllowServiceProductSalesReturn.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.chkAllowServiceProductSalesReturn.Name = "chkAllowServiceProductSalesReturn"
        Me.chkAllowServiceProductSalesReturn.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.chkAllowServiceProductSalesReturn.Size = New System.Drawing.Size(258, 29)
        Me.chkAllowServiceProductSalesReturn.TabIndex = 3
        Me.chkAllowServiceProductSalesReturn.Text = "السماح بمرتجع الصنف الخدمي"
        Me.chkAllowServiceProductSalesReturn.UseVisualStyleBackColor = True
        '
        'lblPeriodicInventoryAlertDays
        '
        Me.lblPeriodicInventoryAlertDays.AutoSize = True
        Me.lblPeriodicInventoryAlertDays.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPeriodicInventoryAlertDays.Location = New System.Drawing.Point(252, 226)
        Me.lblPeriodicInventoryAlertDays.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblPeriodicInventoryAlertDays.Name = "lblPeriodicInventoryAlertDays"
        Me.lblPeriodicInventoryAlertDays.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.lblPeriodicInventoryAlertDays.Size = New System.Drawing.Size(215, 25)
        Me.lblPeriodicInventoryAlertDays.TabIndex = 4
        Me.lblPeriodicInventoryAlertDays.Text = "عدد أيام تنبيه الجرد الدوري"
        '
        'numPeriodicInventoryAlertDays
        '
        Me.numPeriodicInventoryAlertDays.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.numPeriodicInventoryAlertDays.Location = New System.Drawing.Point(28, 221)
        Me.numPeriodicInventoryAlertDays.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.numPeriodicInventoryAlertDays.Maximum = New Decimal(New Integer() {365, 0, 0, 0})
        Me.numPeriodicInventoryAlertDays.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numPeriodicInventoryAlertDays.Name = "numPeriodicInventoryAlertDays"
        Me.numPeriodicInventoryAlertDays.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.numPeriodicInventoryAlertDays.Size = New System.Drawing.Size(191, 30)
        Me.numPeriodicInventoryAlertDays.TabIndex = 5
        Me.numPeriodicInventoryAlertDays.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.numPeriodicInventoryAlertDays.Value = New Decimal(New Integer() {30, 0, 0, 0})
        '
        'chkProductBarcodeScannerEnterSaves
        '
        Me.chkProductBarcodeScannerEnterSaves.AutoSize = True
        Me.chkProductBarcodeScannerEnterSaves.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkProductBarcodeScannerEnterSaves.Location = New System.Drawing.Point(28, 275)
        Me.chkProductBarcodeScannerEnterSaves.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.chkProductBarcodeScannerEnterSaves.Name = "chkProductBarcodeScannerEnterSaves"
        Me.chkProductBarcodeScannerEnterSaves.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.chkProductBarcodeScannerEnterSaves.Size = New System.Drawing.Size(445, 29)
        Me.chkProductBarcodeScannerEnterSaves.TabIndex = 6
        Me.chkProductBarcodeScannerEnterSaves.Text = "اسكان باركود الصنف يعمل حفظ مباشر في شاشة الصنف"
        Me.chkProductBarcodeScannerEnterSaves.UseVisualStyleBackColor = True
        '
        'frmSetting
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(538, 449)
        Me.Controls.Add(Me.btnZkSettings)
        Me.Controls.Add(Me.chkProductBarcodeScannerEnterSaves)
        Me.Controls.Add(Me.numPeriodicInventoryAlertDays)
        Me.Controls.Add(Me.lblPeriodicInventoryAlertDays)
        Me.Controls.Add(Me.chkAllowServiceProductSalesReturn)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnDeleteAllLogs)
        Me.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.MaximizeBox = False
        Me.Name = "frmSetting"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        CType(Me.numPeriodicInventoryAlertDays, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents btnZkSettings As Button
    Friend WithEvents btnDeleteAllLogs As Button
    Friend WithEvents Label1 As Label
    Friend WithEvents chkAllowServiceProductSalesReturn As CheckBox
    Friend WithEvents lblPeriodicInventoryAlertDays As Label
    Friend WithEvents numPeriodicInventoryAlertDays As NumericUpDown
    Friend WithEvents chkProductBarcodeScannerEnterSaves As CheckBox
End Class
