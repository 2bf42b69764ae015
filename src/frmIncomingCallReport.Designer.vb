<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmIncomingCallReport
    Inherits System.Windows.Forms.Form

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

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.pnlHeader = New System.Windows.Forms.Panel()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.pnlFilters = New System.Windows.Forms.Panel()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.btnExportExcel = New System.Windows.Forms.Button()
        Me.btnReset = New System.Windows.Forms.Button()
        Me.btnShow = New System.Windows.Forms.Button()
        Me.btnResendSms = New System.Windows.Forms.Button()
        Me.cmbEmployee = New System.Windows.Forms.ComboBox()
        Me.lblEmployee = New System.Windows.Forms.Label()
        Me.cmbCustomer = New System.Windows.Forms.ComboBox()
        Me.lblCustomer = New System.Windows.Forms.Label()
        Me.dtpTo = New System.Windows.Forms.DateTimePicker()
        Me.lblTo = New System.Windows.Forms.Label()
        Me.dtpFrom = New System.Windows.Forms.DateTimePicker()
        Me.lblFrom = New System.Windows.Forms.Label()
        Me.tabReports = New System.Windows.Forms.TabControl()
        Me.tabCalls = New System.Windows.Forms.TabPage()
        Me.tabSms = New System.Windows.Forms.TabPage()
        Me.dgw = New System.Windows.Forms.DataGridView()
        Me.dgwSms = New System.Windows.Forms.DataGridView()
        Me.pnlSummary = New System.Windows.Forms.Panel()
        Me.lblTotalDuration = New System.Windows.Forms.Label()
        Me.lblMissed = New System.Windows.Forms.Label()
        Me.lblAnswered = New System.Windows.Forms.Label()
        Me.lblTotalCalls = New System.Windows.Forms.Label()
        Me.pnlSmsSummary = New System.Windows.Forms.Panel()
        Me.lblSmsFailed = New System.Windows.Forms.Label()
        Me.lblSmsSent = New System.Windows.Forms.Label()
        Me.lblSmsTotal = New System.Windows.Forms.Label()
        Me.pnlHeader.SuspendLayout()
        Me.pnlFilters.SuspendLayout()
        Me.tabReports.SuspendLayout()
        Me.tabCalls.SuspendLayout()
        Me.tabSms.SuspendLayout()
        CType(Me.dgw, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgwSms, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlSummary.SuspendLayout()
        Me.pnlSmsSummary.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlHeader
        '
        Me.pnlHeader.BackColor = System.Drawing.Color.FromArgb(20, 44, 68)
        Me.pnlHeader.Controls.Add(Me.lblTitle)
        Me.pnlHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlHeader.Height = 64
        '
        'lblTitle
        '
        Me.lblTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTitle.Font = New System.Drawing.Font("Tahoma", 17.0!, System.Drawing.FontStyle.Bold)
        Me.lblTitle.ForeColor = System.Drawing.Color.White
        Me.lblTitle.Text = "تقرير سجل المكالمات"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pnlFilters
        '
        Me.pnlFilters.BackColor = System.Drawing.Color.WhiteSmoke
        Me.pnlFilters.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlFilters.Height = 122
        Me.pnlFilters.Controls.AddRange(New System.Windows.Forms.Control() {Me.btnClose, Me.btnExportExcel, Me.btnReset, Me.btnShow, Me.btnResendSms, Me.cmbEmployee, Me.lblEmployee, Me.cmbCustomer, Me.lblCustomer, Me.dtpTo, Me.lblTo, Me.dtpFrom, Me.lblFrom})
        '
        'btnClose
        '
        Me.btnClose.SetBounds(18, 68, 105, 38)
        Me.btnClose.Text = "إغلاق"
        StyleButton(Me.btnClose, System.Drawing.Color.FromArgb(90, 100, 110))
        '
        'btnExportExcel
        '
        Me.btnExportExcel.SetBounds(132, 68, 135, 38)
        Me.btnExportExcel.Text = "تصدير Excel"
        StyleButton(Me.btnExportExcel, System.Drawing.Color.FromArgb(22, 145, 75))
        '
        'btnReset
        '
        Me.btnReset.SetBounds(276, 68, 105, 38)
        Me.btnReset.Text = "إعادة ضبط"
        StyleButton(Me.btnReset, System.Drawing.Color.FromArgb(90, 100, 110))
        '
        'btnShow
        '
        Me.btnShow.SetBounds(390, 68, 130, 38)
        Me.btnShow.Text = "عرض التقرير"
        StyleButton(Me.btnShow, System.Drawing.Color.FromArgb(20, 90, 150))
        '
        'btnResendSms
        '
        Me.btnResendSms.SetBounds(530, 68, 165, 38)
        Me.btnResendSms.Text = "إعادة إرسال المحدد"
        StyleButton(Me.btnResendSms, System.Drawing.Color.FromArgb(230, 126, 34))
        '
        'cmbEmployee
        '
        Me.cmbEmployee.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEmployee.SetBounds(18, 25, 230, 28)
        '
        'lblEmployee
        '
        Me.lblEmployee.AutoSize = True
        Me.lblEmployee.Location = New System.Drawing.Point(254, 29)
        Me.lblEmployee.Text = "الموظف:"
        '
        'cmbCustomer
        '
        Me.cmbCustomer.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCustomer.SetBounds(338, 25, 265, 28)
        '
        'lblCustomer
        '
        Me.lblCustomer.AutoSize = True
        Me.lblCustomer.Location = New System.Drawing.Point(609, 29)
        Me.lblCustomer.Text = "العميل:"
        '
        'dtpTo
        '
        Me.dtpTo.CustomFormat = "yyyy/MM/dd"
        Me.dtpTo.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpTo.SetBounds(687, 25, 170, 27)
        '
        'lblTo
        '
        Me.lblTo.AutoSize = True
        Me.lblTo.Location = New System.Drawing.Point(863, 29)
        Me.lblTo.Text = "إلى:"
        '
        'dtpFrom
        '
        Me.dtpFrom.CustomFormat = "yyyy/MM/dd"
        Me.dtpFrom.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpFrom.SetBounds(916, 25, 170, 27)
        '
        'lblFrom
        '
        Me.lblFrom.AutoSize = True
        Me.lblFrom.Location = New System.Drawing.Point(1092, 29)
        Me.lblFrom.Text = "من:"
        '
        'dgw
        '
        Me.dgw.AllowUserToAddRows = False
        Me.dgw.AllowUserToDeleteRows = False
        Me.dgw.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgw.BackgroundColor = System.Drawing.Color.White
        Me.dgw.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgw.ColumnHeadersHeight = 38
        Me.dgw.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgw.MultiSelect = False
        Me.dgw.ReadOnly = True
        Me.dgw.RowHeadersVisible = False
        Me.dgw.RowTemplate.Height = 30
        Me.dgw.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        '
        'dgwSms
        '
        Me.dgwSms.AllowUserToAddRows = False
        Me.dgwSms.AllowUserToDeleteRows = False
        Me.dgwSms.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.DisplayedCells
        Me.dgwSms.BackgroundColor = System.Drawing.Color.White
        Me.dgwSms.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgwSms.ColumnHeadersHeight = 38
        Me.dgwSms.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgwSms.MultiSelect = False
        Me.dgwSms.ReadOnly = True
        Me.dgwSms.RowHeadersVisible = False
        Me.dgwSms.Font = New System.Drawing.Font("Tahoma", 8.5!, System.Drawing.FontStyle.Regular)
        Me.dgwSms.ColumnHeadersDefaultCellStyle.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.dgwSms.RowTemplate.Height = 26
        Me.dgwSms.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        '
        'pnlSummary
        '
        Me.pnlSummary.BackColor = System.Drawing.Color.FromArgb(235, 240, 245)
        Me.pnlSummary.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlSummary.Height = 56
        Me.pnlSummary.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblTotalDuration, Me.lblMissed, Me.lblAnswered, Me.lblTotalCalls})
        StyleSummary(Me.lblTotalDuration, 18, 300, "إجمالي مدة المكالمات: 00:00:00", System.Drawing.Color.Black)
        StyleSummary(Me.lblMissed, 420, 170, "مكالمات فائتة: 0", System.Drawing.Color.Firebrick)
        StyleSummary(Me.lblAnswered, 700, 190, "تم الرد عليها: 0", System.Drawing.Color.DarkGreen)
        StyleSummary(Me.lblTotalCalls, 1000, 220, "إجمالي المكالمات: 0", System.Drawing.Color.Black)
        '
        'pnlSmsSummary
        '
        Me.pnlSmsSummary.BackColor = System.Drawing.Color.FromArgb(235, 240, 245)
        Me.pnlSmsSummary.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlSmsSummary.Height = 56
        Me.pnlSmsSummary.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblSmsFailed, Me.lblSmsSent, Me.lblSmsTotal})
        StyleSummary(Me.lblSmsFailed, 350, 220, "رسائل فاشلة: 0", System.Drawing.Color.Firebrick)
        StyleSummary(Me.lblSmsSent, 650, 220, "تم إرسالها: 0", System.Drawing.Color.DarkGreen)
        StyleSummary(Me.lblSmsTotal, 950, 260, "إجمالي الرسائل: 0", System.Drawing.Color.Black)
        '
        'tabCalls
        '
        Me.tabCalls.Text = "المكالمات"
        Me.tabCalls.Padding = New System.Windows.Forms.Padding(3)
        Me.tabCalls.Controls.Add(Me.dgw)
        Me.tabCalls.Controls.Add(Me.pnlSummary)
        '
        'tabSms
        '
        Me.tabSms.Text = "الرسائل SMS"
        Me.tabSms.Padding = New System.Windows.Forms.Padding(3)
        Me.tabSms.Controls.Add(Me.dgwSms)
        Me.tabSms.Controls.Add(Me.pnlSmsSummary)
        '
        'tabReports
        '
        Me.tabReports.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabReports.Controls.Add(Me.tabCalls)
        Me.tabReports.Controls.Add(Me.tabSms)
        Me.tabReports.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.tabReports.ItemSize = New System.Drawing.Size(130, 30)
        Me.tabReports.SizeMode = System.Windows.Forms.TabSizeMode.Fixed
        '
        'frmIncomingCallReport
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1260, 700)
        Me.Controls.Add(Me.tabReports)
        Me.Controls.Add(Me.pnlFilters)
        Me.Controls.Add(Me.pnlHeader)
        Me.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.MinimumSize = New System.Drawing.Size(1050, 600)
        Me.Name = "frmIncomingCallReport"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "تقرير سجل المكالمات"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.pnlHeader.ResumeLayout(False)
        Me.pnlFilters.ResumeLayout(False)
        Me.pnlFilters.PerformLayout()
        Me.tabReports.ResumeLayout(False)
        Me.tabCalls.ResumeLayout(False)
        Me.tabSms.ResumeLayout(False)
        CType(Me.dgw, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgwSms, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlSummary.ResumeLayout(False)
        Me.pnlSmsSummary.ResumeLayout(False)
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents pnlHeader As Panel
    Friend WithEvents lblTitle As Label
    Friend WithEvents pnlFilters As Panel
    Friend WithEvents dtpFrom As DateTimePicker
    Friend WithEvents dtpTo As DateTimePicker
    Friend WithEvents cmbCustomer As ComboBox
    Friend WithEvents cmbEmployee As ComboBox
    Friend WithEvents btnShow As Button
    Friend WithEvents btnResendSms As Button
    Friend WithEvents btnReset As Button
    Friend WithEvents btnExportExcel As Button
    Friend WithEvents btnClose As Button
    Friend WithEvents lblFrom As Label
    Friend WithEvents lblTo As Label
    Friend WithEvents lblCustomer As Label
    Friend WithEvents lblEmployee As Label
    Friend WithEvents dgw As DataGridView
    Friend WithEvents tabReports As TabControl
    Friend WithEvents tabCalls As TabPage
    Friend WithEvents tabSms As TabPage
    Friend WithEvents dgwSms As DataGridView
    Friend WithEvents pnlSummary As Panel
    Friend WithEvents lblTotalCalls As Label
    Friend WithEvents lblAnswered As Label
    Friend WithEvents lblMissed As Label
    Friend WithEvents lblTotalDuration As Label
    Friend WithEvents pnlSmsSummary As Panel
    Friend WithEvents lblSmsTotal As Label
    Friend WithEvents lblSmsSent As Label
    Friend WithEvents lblSmsFailed As Label
End Class
