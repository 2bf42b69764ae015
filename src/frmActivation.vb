''' <summary>
''' The licence activation window LicenseService shows when this device has no valid licence: it
''' registers the client through LicenseService.RegisterClient or asks the licence server again.
''' It closes with OK only after one of them succeeded.
''' </summary>
Public Class frmActivation
    Inherits Form

    ''' <summary>
    ''' Set when the periodic server check is overdue: OK then also needs that check to be current.
    ''' </summary>
    Public Property RequireSuccessfulMonthlyCheck As Boolean

    ''' <summary>
    ''' The four client fields below are filled from saved settings in the constructor, while the
    ''' two activation fields start empty each time the form opens.
    ''' </summary>
    Private ReadOnly txtOrgName As New TextBox With {.Width = 280}
    Private ReadOnly txtResponsible As New TextBox With {.Width = 280}
    Private ReadOnly txtMobile As New TextBox With {.Width = 280}
    Private ReadOnly txtAddress As New TextBox With {.Width = 280}
    Private ReadOnly txtActivationUser As New TextBox With {.Width = 280}
    Private ReadOnly txtActivationPassword As New TextBox With {.Width = 280, .UseSystemPasswordChar = True}
    Private ReadOnly lblStatus As New Label With {.AutoSize = True, .MaximumSize = New Size(460, 0)}
    Private ReadOnly btnRegister As New Button With {.Text = "تسجيل وتفعيل", .Width = 130, .Height = 32}
    Private ReadOnly btnCheck As New Button With {.Text = "تحقق من السيرفر", .Width = 130, .Height = 32}
    ''' <summary>
    ''' Its Cancel result, together with CancelButton in the constructor, lets both this button and
    ''' the Escape key close the form with a result other than OK.
    ''' </summary>
    Private ReadOnly btnClose As New Button With {.Text = "خروج", .Width = 100, .Height = 32, .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Text = "تفعيل البرنامج"
        Name = "frmActivation"
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        Font = New Font("Tahoma", 10)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterScreen
        ' GrowAndShrink lets the form follow the layout panel, so the status label, capped at 460
        ' pixels wide, wraps and makes the form taller as its text grows.
        AutoSize = True
        AutoSizeMode = AutoSizeMode.GrowAndShrink
        CancelButton = btnClose

        ' Two columns: the status label and the button row span both, and each AddField call fills
        ' one row with caption then box, because the panel places each added control in the next
        ' free cell.
        Dim layout As New TableLayoutPanel With {.ColumnCount = 2, .AutoSize = True, .Padding = New Padding(12), .Dock = DockStyle.Fill}
        layout.Controls.Add(lblStatus, 0, 0)
        layout.SetColumnSpan(lblStatus, 2)
        AddField(layout, "اسم الصيدلية / المؤسسة", txtOrgName)
        AddField(layout, "المسؤول", txtResponsible)
        AddField(layout, "الموبايل", txtMobile)
        AddField(layout, "العنوان", txtAddress)
        AddField(layout, "مستخدم التفعيل", txtActivationUser)
        AddField(layout, "كلمة مرور التفعيل", txtActivationPassword)
        Dim buttons As New FlowLayoutPanel With {.AutoSize = True}
        buttons.Controls.AddRange({btnRegister, btnCheck, btnClose})
        layout.Controls.Add(buttons)
        layout.SetColumnSpan(buttons, 2)
        Controls.Add(layout)

        txtOrgName.Text = My.Settings.ClientOrgName
        txtResponsible.Text = My.Settings.ClientResponsible
        txtMobile.Text = My.Settings.ClientMobile
        txtAddress.Text = My.Settings.ClientAddress
        AddHandler btnRegister.Click, AddressOf btnRegister_Click
        AddHandler btnCheck.Click, AddressOf btnCheck_Click
        ' The status is shown once here and again after each button attempt, whether or not that
        ' attempt succeeded.
        ShowLicenseStatus()
    End Sub

    Private Shared Sub AddField(layout As TableLayoutPanel, caption As String, box As Control)
        layout.Controls.Add(New Label With {.Text = caption, .AutoSize = True, .Anchor = AnchorStyles.Right})
        layout.Controls.Add(box)
    End Sub

    ''' <summary>
    ''' An empty client id is read as not activated; otherwise the id, expiry and last server check
    ''' all come from LicenseService.
    ''' </summary>
    Private Sub ShowLicenseStatus()
        Dim clientId As String = LicenseService.GetLicenseClientId()
        lblStatus.Text = If(clientId = "", "هذا الجهاز غير مفعّل. أدخل بيانات الصيدلية ثم اضغط تسجيل وتفعيل.",
                            "رقم العميل: " & clientId & vbCrLf &
                            "صالح حتى: " & LicenseService.GetLicenseExpiresAtUtcForUi() & vbCrLf &
                            "آخر تحقق من السيرفر: " & LicenseService.GetLastServerCheckDisplayText())
    End Sub

    Private Sub btnRegister_Click(sender As Object, e As EventArgs)
        ' Organisation, responsible person and mobile are required, while address and activation
        ' credentials may be blank. The password is the only value passed untrimmed.
        If txtOrgName.Text.Trim() = "" OrElse txtResponsible.Text.Trim() = "" OrElse txtMobile.Text.Trim() = "" Then
            MessageBox.Show(Me, "من فضلك أدخل اسم الصيدلية والمسؤول ورقم الموبايل.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        ' Finally restores the cursor even if RegisterClient throws, but ShowLicenseStatus is then
        ' skipped because the exception leaves the handler.
        Cursor = Cursors.WaitCursor
        Try
            If LicenseService.RegisterClient(txtOrgName.Text.Trim(), txtResponsible.Text.Trim(), txtMobile.Text.Trim(), txtAddress.Text.Trim(),
                                             txtActivationUser.Text.Trim(), txtActivationPassword.Text) Then
                ' A successful registration can still leave the form open when CloseIfLicensed
                ' finds the licence expired or the check due; the status line below then shows the
                ' new state.
                CloseIfLicensed()
            End If
        Finally
            Cursor = Cursors.Default
        End Try
        ShowLicenseStatus()
    End Sub

    Private Sub btnCheck_Click(sender As Object, e As EventArgs)
        Cursor = Cursors.WaitCursor
        Try
            ' OrElse means RefreshFromServer runs only when TryRecoverFromServer returns False.
            If LicenseService.TryRecoverFromServer(True) OrElse LicenseService.RefreshFromServer(0, True) Then
                CloseIfLicensed()
            Else
                MessageBox.Show(Me, "تعذر التحقق من الترخيص من السيرفر.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Finally
            Cursor = Cursors.Default
        End Try
        ShowLicenseStatus()
    End Sub

    ''' <summary>
    ''' A successful call alone does not close the form: the licence must not be expired, and with
    ''' RequireSuccessfulMonthlyCheck set the online check must no longer be due. Otherwise the form
    ''' stays open for another try.
    ''' </summary>
    Private Sub CloseIfLicensed()
        If LicenseService.IsExpired() Then Return
        If RequireSuccessfulMonthlyCheck AndAlso LicenseService.IsOnlineCheckDue() Then Return
        DialogResult = DialogResult.OK
        Close()
    End Sub
End Class
