''' <summary>
''' The window in the corner of the screen that tells of an incoming call: the caller's number and
''' customer, with buttons to open the customer's card or a sales invoice for them. One window
''' shows the latest call and rings until the call is taken, here or elsewhere.
''' </summary>
Public Class IncomingCallPopup
    Inherits Form

    Private Shared _current As IncomingCallPopup
    Private _logId As Integer
    Private _customerCode As String = ""
    Friend ReadOnly lblNumber As New Label With {.Dock = DockStyle.Top, .Height = 40, .TextAlign = ContentAlignment.MiddleCenter, .Font = New Font("Tahoma", 15, FontStyle.Bold), .ForeColor = Color.White, .BackColor = Color.FromArgb(20, 44, 68)}
    Friend ReadOnly lblCustomer As New Label With {.Dock = DockStyle.Top, .Height = 34, .TextAlign = ContentAlignment.MiddleCenter, .Font = New Font("Tahoma", 12, FontStyle.Bold)}
    Friend ReadOnly lblState As New Label With {.Dock = DockStyle.Top, .Height = 26, .TextAlign = ContentAlignment.MiddleCenter, .ForeColor = Color.DimGray}
    Friend ReadOnly btnOpenCustomer As New Button With {.Text = "فتح ملف العميل", .Size = New Size(120, 34)}
    Friend ReadOnly btnSalesInvoice As New Button With {.Text = "فاتورة بيع", .Size = New Size(100, 34)}
    Friend ReadOnly btnClose As New Button With {.Text = "إغلاق", .Size = New Size(70, 34)}
    Private ReadOnly _closeTimer As New Timer With {.Interval = 4000}

    Public Sub New()
        Text = "مكالمة واردة"
        FormBorderStyle = FormBorderStyle.FixedToolWindow
        StartPosition = FormStartPosition.Manual
        TopMost = True
        ShowInTaskbar = False
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        Font = New Font("Tahoma", 10)
        ClientSize = New Size(330, 150)
        Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 44, .Padding = New Padding(4)}
        buttons.Controls.AddRange({btnOpenCustomer, btnSalesInvoice, btnClose})
        Controls.AddRange({buttons, lblState, lblCustomer, lblNumber})
        AddHandler btnOpenCustomer.Click, Sub() TakeCall(AddressOf CallerIdIntegration.OpenCustomer)
        AddHandler btnSalesInvoice.Click, Sub() TakeCall(AddressOf CallerIdIntegration.OpenSalesInvoice)
        AddHandler btnClose.Click, Sub() Close()
        AddHandler _closeTimer.Tick, Sub() Close()
        AddHandler FormClosed, Sub()
                                   _closeTimer.Dispose()
                                   CallerRingtone.StopSound()
                               End Sub
    End Sub

    ''' <summary>Shown without taking the focus from the screen the user is typing in.</summary>
    Protected Overrides ReadOnly Property ShowWithoutActivation As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>The call log row of the call shown, 0 when no call is shown.</summary>
    Public Shared ReadOnly Property CurrentLogId As Integer
        Get
            Return If(_current Is Nothing OrElse _current.IsDisposed, 0, _current._logId)
        End Get
    End Property

    Public Shared Sub ShowCall(number As String, customer As CallerCustomerInfo, logId As Integer)
        If _current Is Nothing OrElse _current.IsDisposed Then _current = New IncomingCallPopup()
        With _current
            ._logId = logId
            ._customerCode = If(customer Is Nothing, "", customer.CustomerCode)
            ._closeTimer.Stop()
            .lblNumber.Text = number
            .lblCustomer.Text = If(._customerCode = "", "عميل غير مسجل", customer.CustomerName & " - " & ._customerCode)
            .lblState.Text = "يرن…"
            .btnOpenCustomer.Enabled = ._customerCode <> ""
            .btnSalesInvoice.Enabled = ._customerCode <> ""
            Dim area As Rectangle = Screen.PrimaryScreen.WorkingArea
            .Location = New Point(area.Right - .Width - 16, area.Bottom - .Height - 16)
            .Show()
        End With
        CallerRingtone.Play()
    End Sub

    ''' <summary>Another employee took the call: says who, then closes.</summary>
    Public Shared Sub CloseHandled(handledBy As String)
        Finish("تم التعامل مع المكالمة بواسطة: " & handledBy)
    End Sub

    ''' <summary>The phone reports the call answered, ended or missed: says so, then closes.</summary>
    Public Shared Sub CloseForPhoneState(status As String)
        Select Case status
            Case "Answered" : Finish("تم الرد على المكالمة")
            Case "Missed" : Finish("مكالمة فائتة")
            Case Else : Finish("انتهت المكالمة")
        End Select
    End Sub

    Private Shared Sub Finish(message As String)
        If _current Is Nothing OrElse _current.IsDisposed Then Return
        CallerRingtone.StopSound()
        _current.lblState.Text = message
        _current.btnOpenCustomer.Enabled = False
        _current.btnSalesInvoice.Enabled = False
        _current._closeTimer.Start()
    End Sub

    Private Sub TakeCall(open As Action(Of String, Integer))
        Dim code As String = _customerCode
        Dim logId As Integer = _logId
        Close()
        open(code, logId)
    End Sub

End Class
