' A dialog that collects a phone number and message, shows a live character and SMS-part estimate,
' and queues the message through SmsLocalIntegration.QueueSms. The parameterized constructor
' prefills the fields and stores the customer code, name and invoice number. RefreshParts runs at
' construction, on Reset and on every edit of the message.
Imports System.Linq
Imports System.Windows.Forms

Public Class frmSendSms
    Private ReadOnly _customerCode As String
    Private ReadOnly _customerName As String
    Private ReadOnly _invoiceNo As String

    Public Sub New()
        InitializeComponent()
        RefreshParts()
    End Sub

    Public Sub New(phone As String, message As String, customerCode As String, customerName As String, Optional invoiceNo As String = "")
        InitializeComponent()
        _customerCode = customerCode
        _customerName = customerName
        _invoiceNo = invoiceNo
        txtPhone.Text = phone
        txtMessage.Text = message
        ' An empty name shows a fixed label; otherwise the label is the name, followed by " -
        ' code" only when the code is non-empty.
        lblCustomer.Text = If(customerName = "", "رسالة مخصصة", customerName & If(customerCode = "", "", " - " & customerCode))
        RefreshParts()
    End Sub

    ''' <summary>
    ''' The stored customer fields are read-only, so after Reset they still take precedence over the
    ''' cleared text boxes.
    ''' </summary>
    Public Sub Reset()
        txtCustomerID.Clear()
        txtCustomerName.Clear()
        txtPhone.Clear()
        txtMessage.Clear()
        lblCustomer.Text = "رسالة مخصصة"
        RefreshParts()
    End Sub

    Private Sub txtMessage_TextChanged(sender As Object, e As EventArgs) Handles txtMessage.TextChanged
        RefreshParts()
    End Sub

    Private Sub RefreshParts()
        ' Any character above code 127 switches the estimate to 70 characters per part instead of
        ' 160. For example, 150 characters with one such character gives Ceiling(150/70) = 3
        ' parts, while empty text still reports 1 part because of Math.Max.
        Dim hasArabicOrUnicode = txtMessage.Text.Any(Function(c) AscW(c) > 127)
        Dim charsPerPart = If(hasArabicOrUnicode, 70, 160)
        Dim parts = Math.Max(1, CInt(Math.Ceiling(txtMessage.Text.Length / charsPerPart)))
        lblParts.Text = "عدد الحروف: " & txtMessage.Text.Length & "   |   أجزاء SMS المتوقعة: " & parts
    End Sub

    Private Sub btnSend_Click(sender As Object, e As EventArgs) Handles btnSend.Click
        ' The length check counts trimmed characters of any kind, not digits.
        If txtPhone.Text.Trim.Length < 7 OrElse txtMessage.Text.Trim = "" Then
            MessageBox.Show("راجع رقم العميل ونص الرسالة.", "SMS", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        ' Constructor values win unless they are null or whitespace. With the parameterless
        ' constructor they are Nothing, so the text boxes are used and _invoiceNo is passed as
        ' Nothing.
        Dim customerId = If(String.IsNullOrWhiteSpace(_customerCode), txtCustomerID.Text, _customerCode)
        Dim customerName = If(String.IsNullOrWhiteSpace(_customerName), txtCustomerName.Text, _customerName)
        Dim jobId = SmsLocalIntegration.QueueSms(txtPhone.Text, txtMessage.Text, customerId, customerName, _invoiceNo)
        MessageBox.Show("تم إرسال الطلب إلى موبايل الصيدلية. رقم العملية: " & jobId, "SMS", MessageBoxButtons.OK, MessageBoxIcon.Information)
        ' Setting OK lets ShowDialog callers tell a queued send from a cancel.
        DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Close()
    End Sub

    ''' <summary>
    ''' Exposes the phone box to callers under this name.
    ''' </summary>
    Public ReadOnly Property txtContactNo As TextBox
        Get
            Return txtPhone
        End Get
    End Property
End Class
