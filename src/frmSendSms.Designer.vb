<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmSendSms
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblHeader As Label
    Friend WithEvents lblCustomer As Label
    Friend WithEvents lblPhone As Label
    Friend WithEvents txtPhone As TextBox
    Friend WithEvents lblMessage As Label
    Friend WithEvents txtMessage As TextBox
    Friend WithEvents lblParts As Label
    Friend WithEvents btnSend As Button
    Friend WithEvents btnCancel As Button
    Public ReadOnly lblUser As New System.Windows.Forms.Label()
    Public ReadOnly txtCustomerID As New System.Windows.Forms.TextBox()
    Public ReadOnly txtCustomerName As New System.Windows.Forms.TextBox()

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.lblHeader = New System.Windows.Forms.Label()
        Me.lblCustomer = New System.Windows.Forms.Label()
        Me.lblPhone = New System.Windows.Forms.Label()
        Me.txtPhone = New System.Windows.Forms.TextBox()
        Me.lblMessage = New System.Windows.Forms.Label()
        Me.txtMessage = New System.Windows.Forms.TextBox()
        Me.lblParts = New System.Windows.Forms.Label()
        Me.btnSend = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblHeader
        '
        Me.lblHeader.BackColor = System.Drawing.Color.FromArgb(CType(CType(20, Byte), Integer), CType(CType(44, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.lblHeader.ForeColor = System.Drawing.Color.White
        Me.lblHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblHeader.Height = 58
        Me.lblHeader.Font = New System.Drawing.Font("Tajawal", 18.0!, System.Drawing.FontStyle.Bold)
        Me.lblHeader.Text = "إرسال رسالة SMS"
        Me.lblHeader.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblCustomer
        '
        Me.lblCustomer.Location = New System.Drawing.Point(25, 75)
        Me.lblCustomer.Size = New System.Drawing.Size(600, 30)
        Me.lblCustomer.Font = New System.Drawing.Font("Tajawal", 12.0!, System.Drawing.FontStyle.Bold)
        Me.lblCustomer.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblPhone
        '
        Me.lblPhone.Location = New System.Drawing.Point(520, 115)
        Me.lblPhone.Size = New System.Drawing.Size(105, 30)
        Me.lblPhone.Text = "رقم العميل :"
        Me.lblPhone.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtPhone
        '
        Me.txtPhone.Location = New System.Drawing.Point(25, 115)
        Me.txtPhone.Size = New System.Drawing.Size(485, 30)
        Me.txtPhone.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold)
        Me.txtPhone.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblMessage
        '
        Me.lblMessage.Location = New System.Drawing.Point(520, 157)
        Me.lblMessage.Size = New System.Drawing.Size(105, 30)
        Me.lblMessage.Text = "نص الرسالة :"
        Me.lblMessage.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtMessage
        '
        Me.txtMessage.Location = New System.Drawing.Point(25, 157)
        Me.txtMessage.Size = New System.Drawing.Size(485, 180)
        Me.txtMessage.Multiline = True
        Me.txtMessage.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtMessage.Font = New System.Drawing.Font("Tajawal", 12.0!)
        '
        'lblParts
        '
        Me.lblParts.Location = New System.Drawing.Point(25, 342)
        Me.lblParts.Size = New System.Drawing.Size(485, 26)
        Me.lblParts.ForeColor = System.Drawing.Color.DimGray
        Me.lblParts.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnSend
        '
        Me.btnSend.Location = New System.Drawing.Point(345, 382)
        Me.btnSend.Size = New System.Drawing.Size(165, 48)
        Me.btnSend.BackColor = System.Drawing.Color.FromArgb(CType(CType(20, Byte), Integer), CType(CType(164, Byte), Integer), CType(CType(91, Byte), Integer))
        Me.btnSend.ForeColor = System.Drawing.Color.White
        Me.btnSend.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSend.Font = New System.Drawing.Font("Tajawal", 12.0!, System.Drawing.FontStyle.Bold)
        Me.btnSend.Text = "إرسال للموبايل"
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(160, 382)
        Me.btnCancel.Size = New System.Drawing.Size(165, 48)
        Me.btnCancel.BackColor = System.Drawing.Color.SlateGray
        Me.btnCancel.ForeColor = System.Drawing.Color.White
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCancel.Font = New System.Drawing.Font("Tajawal", 12.0!, System.Drawing.FontStyle.Bold)
        Me.btnCancel.Text = "إلغاء"
        '
        'frmSendSms
        '
        Me.ClientSize = New System.Drawing.Size(650, 455)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblHeader, Me.lblCustomer, Me.lblPhone, Me.txtPhone, Me.lblMessage, Me.txtMessage, Me.lblParts, Me.btnSend, Me.btnCancel})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Text = "SMS"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
