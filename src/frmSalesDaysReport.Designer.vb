<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSalesDaysReport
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
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.lblDiscountTotal = New System.Windows.Forms.Label()
        Me.lblPaidTotal = New System.Windows.Forms.Label()
        Me.lblAfterDiscount = New System.Windows.Forms.Label()
        Me.lblGrossTotal = New System.Windows.Forms.Label()
        Me.lblItemsCount = New System.Windows.Forms.Label()
        Me.lblInvoiceCount = New System.Windows.Forms.Label()
        Me.lblDaysCount = New System.Windows.Forms.Label()
        Me.dgw = New System.Windows.Forms.DataGridView()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.btnExportExcel = New System.Windows.Forms.Button()
        Me.btnReset = New System.Windows.Forms.Button()
        Me.btnGetData = New System.Windows.Forms.Button()
        Me.chkByHour = New System.Windows.Forms.CheckBox()
        Me.lblTimeTo = New System.Windows.Forms.Label()
        Me.dtpTimeTo = New System.Windows.Forms.DateTimePicker()
        Me.lblTimeFrom = New System.Windows.Forms.Label()
        Me.dtpTimeFrom = New System.Windows.Forms.DateTimePicker()
        Me.cmbWarehouse = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.dtpDateTo = New System.Windows.Forms.DateTimePicker()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.dtpDateFrom = New System.Windows.Forms.DateTimePicker()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Panel1.SuspendLayout()
        Me.Panel5.SuspendLayout()
        CType(Me.dgw, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel4.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.Panel5)
        Me.Panel1.Controls.Add(Me.dgw)
        Me.Panel1.Controls.Add(Me.Panel4)
        Me.Panel1.Controls.Add(Me.Panel2)
        Me.Panel1.Location = New System.Drawing.Point(4, 4)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(1434, 734)
        Me.Panel1.TabIndex = 0
        '
        'Panel5
        '
        Me.Panel5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel5.Controls.Add(Me.lblDiscountTotal)
        Me.Panel5.Controls.Add(Me.lblPaidTotal)
        Me.Panel5.Controls.Add(Me.lblAfterDiscount)
        Me.Panel5.Controls.Add(Me.lblGrossTotal)
        Me.Panel5.Controls.Add(Me.lblItemsCount)
        Me.Panel5.Controls.Add(Me.lblInvoiceCount)
        Me.Panel5.Controls.Add(Me.lblDaysCount)
        Me.Panel5.Location = New System.Drawing.Point(10, 646)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(1412, 74)
        Me.Panel5.TabIndex = 3
        '
        'lblDiscountTotal
        '
        Me.lblDiscountTotal.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblDiscountTotal.ForeColor = System.Drawing.Color.Firebrick
        Me.lblDiscountTotal.Location = New System.Drawing.Point(14, 42)
        Me.lblDiscountTotal.Name = "lblDiscountTotal"
        Me.lblDiscountTotal.Size = New System.Drawing.Size(240, 23)
        Me.lblDiscountTotal.TabIndex = 6
        Me.lblDiscountTotal.Text = "الخصم = 0.00"
        Me.lblDiscountTotal.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblPaidTotal
        '
        Me.lblPaidTotal.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblPaidTotal.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.lblPaidTotal.Location = New System.Drawing.Point(260, 42)
        Me.lblPaidTotal.Name = "lblPaidTotal"
        Me.lblPaidTotal.Size = New System.Drawing.Size(240, 23)
        Me.lblPaidTotal.TabIndex = 5
        Me.lblPaidTotal.Text = "نقدية البيع = 0.00"
        Me.lblPaidTotal.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblAfterDiscount
        '
        Me.lblAfterDiscount.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblAfterDiscount.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.lblAfterDiscount.Location = New System.Drawing.Point(506, 42)
        Me.lblAfterDiscount.Name = "lblAfterDiscount"
        Me.lblAfterDiscount.Size = New System.Drawing.Size(240, 23)
        Me.lblAfterDiscount.TabIndex = 4
        Me.lblAfterDiscount.Text = "بعد الخصم = 0.00"
        Me.lblAfterDiscount.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblGrossTotal
        '
        Me.lblGrossTotal.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblGrossTotal.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.lblGrossTotal.Location = New System.Drawing.Point(752, 42)
        Me.lblGrossTotal.Name = "lblGrossTotal"
        Me.lblGrossTotal.Size = New System.Drawing.Size(240, 23)
        Me.lblGrossTotal.TabIndex = 3
        Me.lblGrossTotal.Text = "قيمة الفواتير = 0.00"
        Me.lblGrossTotal.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblItemsCount
        '
        Me.lblItemsCount.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblItemsCount.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.lblItemsCount.Location = New System.Drawing.Point(998, 42)
        Me.lblItemsCount.Name = "lblItemsCount"
        Me.lblItemsCount.Size = New System.Drawing.Size(180, 23)
        Me.lblItemsCount.TabIndex = 2
        Me.lblItemsCount.Text = "عدد الأصناف: 0"
        Me.lblItemsCount.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblInvoiceCount
        '
        Me.lblInvoiceCount.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblInvoiceCount.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.lblInvoiceCount.Location = New System.Drawing.Point(14, 10)
        Me.lblInvoiceCount.Name = "lblInvoiceCount"
        Me.lblInvoiceCount.Size = New System.Drawing.Size(240, 23)
        Me.lblInvoiceCount.TabIndex = 1
        Me.lblInvoiceCount.Text = "عدد الفواتير: 0"
        Me.lblInvoiceCount.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblDaysCount
        '
        Me.lblDaysCount.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblDaysCount.ForeColor = System.Drawing.Color.DarkSlateGray
        Me.lblDaysCount.Location = New System.Drawing.Point(260, 10)
        Me.lblDaysCount.Name = "lblDaysCount"
        Me.lblDaysCount.Size = New System.Drawing.Size(240, 23)
        Me.lblDaysCount.TabIndex = 0
        Me.lblDaysCount.Text = "عدد الأيام: 0"
        Me.lblDaysCount.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'dgw
        '
        Me.dgw.AllowUserToAddRows = False
        Me.dgw.AllowUserToDeleteRows = False
        Me.dgw.BackgroundColor = System.Drawing.Color.White
        Me.dgw.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.dgw.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Tahoma", 9.0!)
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgw.DefaultCellStyle = DataGridViewCellStyle1
        Me.dgw.Location = New System.Drawing.Point(10, 196)
        Me.dgw.MultiSelect = False
        Me.dgw.Name = "dgw"
        Me.dgw.ReadOnly = True
        Me.dgw.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.dgw.RowHeadersWidth = 51
        Me.dgw.RowTemplate.Height = 28
        Me.dgw.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgw.Size = New System.Drawing.Size(1412, 444)
        Me.dgw.TabIndex = 2
        '
        'Panel4
        '
        Me.Panel4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel4.Controls.Add(Me.btnClose)
        Me.Panel4.Controls.Add(Me.btnExportExcel)
        Me.Panel4.Controls.Add(Me.btnReset)
        Me.Panel4.Controls.Add(Me.btnGetData)
        Me.Panel4.Controls.Add(Me.chkByHour)
        Me.Panel4.Controls.Add(Me.lblTimeTo)
        Me.Panel4.Controls.Add(Me.dtpTimeTo)
        Me.Panel4.Controls.Add(Me.lblTimeFrom)
        Me.Panel4.Controls.Add(Me.dtpTimeFrom)
        Me.Panel4.Controls.Add(Me.cmbWarehouse)
        Me.Panel4.Controls.Add(Me.Label4)
        Me.Panel4.Controls.Add(Me.dtpDateTo)
        Me.Panel4.Controls.Add(Me.Label3)
        Me.Panel4.Controls.Add(Me.dtpDateFrom)
        Me.Panel4.Controls.Add(Me.Label2)
        Me.Panel4.Location = New System.Drawing.Point(10, 74)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(1412, 116)
        Me.Panel4.TabIndex = 1
        '
        'btnClose
        '
        Me.btnClose.BackColor = System.Drawing.Color.SteelBlue
        Me.btnClose.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnClose.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.btnClose.ForeColor = System.Drawing.Color.White
        Me.btnClose.Location = New System.Drawing.Point(18, 66)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(122, 33)
        Me.btnClose.TabIndex = 9
        Me.btnClose.Text = "إغلاق"
        Me.btnClose.UseVisualStyleBackColor = False
        '
        'btnExportExcel
        '
        Me.btnExportExcel.BackColor = System.Drawing.Color.ForestGreen
        Me.btnExportExcel.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnExportExcel.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.btnExportExcel.ForeColor = System.Drawing.Color.White
        Me.btnExportExcel.Image = My.Resources.Resources.Excel_icon
        Me.btnExportExcel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnExportExcel.Location = New System.Drawing.Point(18, 18)
        Me.btnExportExcel.Name = "btnExportExcel"
        Me.btnExportExcel.Size = New System.Drawing.Size(160, 35)
        Me.btnExportExcel.TabIndex = 8
        Me.btnExportExcel.Text = "تصدير للأكسل"
        Me.btnExportExcel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnExportExcel.UseVisualStyleBackColor = False
        '
        'btnReset
        '
        Me.btnReset.BackColor = System.Drawing.Color.Firebrick
        Me.btnReset.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnReset.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.btnReset.ForeColor = System.Drawing.Color.White
        Me.btnReset.Location = New System.Drawing.Point(196, 18)
        Me.btnReset.Name = "btnReset"
        Me.btnReset.Size = New System.Drawing.Size(122, 35)
        Me.btnReset.TabIndex = 7
        Me.btnReset.Text = "تفريغ"
        Me.btnReset.UseVisualStyleBackColor = False
        '
        'btnGetData
        '
        Me.btnGetData.BackColor = System.Drawing.Color.Goldenrod
        Me.btnGetData.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnGetData.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.btnGetData.ForeColor = System.Drawing.Color.Black
        Me.btnGetData.Location = New System.Drawing.Point(196, 64)
        Me.btnGetData.Name = "btnGetData"
        Me.btnGetData.Size = New System.Drawing.Size(122, 35)
        Me.btnGetData.TabIndex = 6
        Me.btnGetData.Text = "بحث"
        Me.btnGetData.UseVisualStyleBackColor = False
        '
        'chkByHour
        '
        Me.chkByHour.AutoSize = True
        Me.chkByHour.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.chkByHour.Location = New System.Drawing.Point(496, 57)
        Me.chkByHour.Name = "chkByHour"
        Me.chkByHour.Size = New System.Drawing.Size(113, 25)
        Me.chkByHour.TabIndex = 10
        Me.chkByHour.Text = "حسب الساعة"
        Me.chkByHour.UseVisualStyleBackColor = True
        '
        'lblTimeTo
        '
        Me.lblTimeTo.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblTimeTo.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblTimeTo.ForeColor = System.Drawing.Color.White
        Me.lblTimeTo.Location = New System.Drawing.Point(414, 19)
        Me.lblTimeTo.Name = "lblTimeTo"
        Me.lblTimeTo.Size = New System.Drawing.Size(78, 24)
        Me.lblTimeTo.TabIndex = 11
        Me.lblTimeTo.Text = "إلى ساعة"
        Me.lblTimeTo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'dtpTimeTo
        '
        Me.dtpTimeTo.CustomFormat = "HH:mm"
        Me.dtpTimeTo.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Bold)
        Me.dtpTimeTo.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpTimeTo.Location = New System.Drawing.Point(414, 51)
        Me.dtpTimeTo.Name = "dtpTimeTo"
        Me.dtpTimeTo.ShowUpDown = True
        Me.dtpTimeTo.Size = New System.Drawing.Size(78, 30)
        Me.dtpTimeTo.TabIndex = 12
        '
        'lblTimeFrom
        '
        Me.lblTimeFrom.BackColor = System.Drawing.Color.DarkSlateGray
        Me.lblTimeFrom.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblTimeFrom.ForeColor = System.Drawing.Color.White
        Me.lblTimeFrom.Location = New System.Drawing.Point(330, 19)
        Me.lblTimeFrom.Name = "lblTimeFrom"
        Me.lblTimeFrom.Size = New System.Drawing.Size(78, 24)
        Me.lblTimeFrom.TabIndex = 13
        Me.lblTimeFrom.Text = "من ساعة"
        Me.lblTimeFrom.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'dtpTimeFrom
        '
        Me.dtpTimeFrom.CustomFormat = "HH:mm"
        Me.dtpTimeFrom.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Bold)
        Me.dtpTimeFrom.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpTimeFrom.Location = New System.Drawing.Point(330, 51)
        Me.dtpTimeFrom.Name = "dtpTimeFrom"
        Me.dtpTimeFrom.ShowUpDown = True
        Me.dtpTimeFrom.Size = New System.Drawing.Size(78, 30)
        Me.dtpTimeFrom.TabIndex = 14
        '
        'cmbWarehouse
        '
        Me.cmbWarehouse.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbWarehouse.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Bold)
        Me.cmbWarehouse.FormattingEnabled = True
        Me.cmbWarehouse.Location = New System.Drawing.Point(641, 51)
        Me.cmbWarehouse.Name = "cmbWarehouse"
        Me.cmbWarehouse.Size = New System.Drawing.Size(218, 31)
        Me.cmbWarehouse.TabIndex = 5
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.DarkSlateGray
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.Label4.ForeColor = System.Drawing.Color.White
        Me.Label4.Location = New System.Drawing.Point(641, 19)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(218, 24)
        Me.Label4.TabIndex = 4
        Me.Label4.Text = "المخزن"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'dtpDateTo
        '
        Me.dtpDateTo.CustomFormat = "dd/MM/yyyy"
        Me.dtpDateTo.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Bold)
        Me.dtpDateTo.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpDateTo.Location = New System.Drawing.Point(882, 51)
        Me.dtpDateTo.Name = "dtpDateTo"
        Me.dtpDateTo.Size = New System.Drawing.Size(218, 30)
        Me.dtpDateTo.TabIndex = 3
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.DarkSlateGray
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.Label3.ForeColor = System.Drawing.Color.White
        Me.Label3.Location = New System.Drawing.Point(882, 19)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(218, 24)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "إلى"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'dtpDateFrom
        '
        Me.dtpDateFrom.CustomFormat = "dd/MM/yyyy"
        Me.dtpDateFrom.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Bold)
        Me.dtpDateFrom.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpDateFrom.Location = New System.Drawing.Point(1123, 51)
        Me.dtpDateFrom.Name = "dtpDateFrom"
        Me.dtpDateFrom.Size = New System.Drawing.Size(218, 30)
        Me.dtpDateFrom.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.DarkSlateGray
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.Label2.ForeColor = System.Drawing.Color.White
        Me.Label2.Location = New System.Drawing.Point(1123, 19)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(218, 24)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "من"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.Color.DarkSlateGray
        Me.Panel2.Controls.Add(Me.Label1)
        Me.Panel2.Location = New System.Drawing.Point(10, 9)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(1412, 59)
        Me.Panel2.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Font = New System.Drawing.Font("Droid Arabic Kufi", 13.0!, System.Drawing.FontStyle.Bold)
        Me.Label1.ForeColor = System.Drawing.Color.White
        Me.Label1.Location = New System.Drawing.Point(623, 11)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(165, 34)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "تقرير مبيعات أيام"
        '
        'frmSalesDaysReport
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.DarkSlateGray
        Me.ClientSize = New System.Drawing.Size(1442, 742)
        Me.Controls.Add(Me.Panel1)
        Me.Name = "frmSalesDaysReport"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "مبيعات أيام"
        Me.Panel1.ResumeLayout(False)
        Me.Panel5.ResumeLayout(False)
        CType(Me.dgw, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel4.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents lblDiscountTotal As System.Windows.Forms.Label
    Friend WithEvents lblPaidTotal As System.Windows.Forms.Label
    Friend WithEvents lblAfterDiscount As System.Windows.Forms.Label
    Friend WithEvents lblGrossTotal As System.Windows.Forms.Label
    Friend WithEvents lblItemsCount As System.Windows.Forms.Label
    Friend WithEvents lblInvoiceCount As System.Windows.Forms.Label
    Friend WithEvents lblDaysCount As System.Windows.Forms.Label
    Friend WithEvents dgw As System.Windows.Forms.DataGridView
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents btnExportExcel As System.Windows.Forms.Button
    Friend WithEvents btnReset As System.Windows.Forms.Button
    Friend WithEvents btnGetData As System.Windows.Forms.Button
    Friend WithEvents chkByHour As System.Windows.Forms.CheckBox
    Friend WithEvents lblTimeTo As System.Windows.Forms.Label
    Friend WithEvents dtpTimeTo As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblTimeFrom As System.Windows.Forms.Label
    Friend WithEvents dtpTimeFrom As System.Windows.Forms.DateTimePicker
    Friend WithEvents cmbWarehouse As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents dtpDateTo As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents dtpDateFrom As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
End Class
