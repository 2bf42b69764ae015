' Runs the Lamma WhatsApp provider's actions from the settings form, with HandleLammaButtonAsync
' sending each button to its matching action. PollLammaLinkAsync checks the link state and updates
' the QR picture, pairing code box and status label. It stops _linkTimer once linking succeeds,
' fails or runs past LinkPollMaxMinutes from _linkPollStartedAt.
Imports LammaClient = Codna.ErpTls.Lamma.LammaClient
Partial Public Class frmWhatsAppSetting
    Inherits System.Windows.Forms.Form

    Private Async Function PollLammaLinkAsync() As Task
        ' Skips this call if an earlier poll is still awaiting the server, so polls never overlap,
        ' and does nothing after the form is disposed.
        If _linkPollBusy OrElse IsDisposed Then Return
        _linkPollBusy = True
        Try
            ' With a limit of 3 minutes, a poll at 3.5 minutes stops the timer and asks the user
            ' to request a new QR.
            If (DateTime.Now - _linkPollStartedAt).TotalMinutes > LinkPollMaxMinutes Then
                _linkTimer.Stop()
                lblStatus.Text = "انتهى وقت الربط. اضغط QR تاني لو لسه ما ربطتش."
                Return
            End If
            Dim info = Await LammaClient.GetLinkAsync(CurrentLammaConfig())
            ' The comparison ignores case, so "Connected" also ends linking; the QR and code are
            ' cleared because they no longer apply.
            If String.Equals(info.Status, "connected", StringComparison.OrdinalIgnoreCase) Then
                _linkTimer.Stop()
                picQr.Image = Nothing
                txt_Code.Text = ""
                Await RefreshLammaStatusAsync(False)
                lblStatus.Text = "تم ربط الرقم بنجاح"
                MessageBox.Show("تم ربط رقم الواتساب بلمّة. جرّب إرسال رسالة اختبار.", "لمّة", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If
            If info.QrImage IsNot Nothing Then
                picQr.Image = info.QrImage
                lblStatus.Text = "امسح الـ QR من واتساب ← الأجهزة المرتبطة ← ربط جهاز"
            End If
            ' In VB, a Nothing code also equals "", so it is skipped; when a QR and a code both
            ' arrive, the code's instruction replaces the QR text.
            If info.PairingCode <> "" Then
                txt_Code.Text = info.PairingCode
                lblStatus.Text = "اكتب الكود ده في واتساب ← الأجهزة المرتبطة ← الربط برقم الهاتف"
            End If
            SetLammaStatus("في انتظار الربط...", Color.DarkOrange)
        Catch ex As Exception
            ' Stopping the timer keeps the same error from being shown on every later tick.
            If _linkTimer IsNot Nothing Then _linkTimer.Stop()
            ShowLammaError(ex, "ربط لمّة")
        Finally
            ' Runs on the early returns too, so the guard is always released.
            _linkPollBusy = False
        End Try
    End Function

    Private Async Function RequestLammaPairingCodeAsync() As Task
        If Not RequireLammaKey() Then Return

        Dim mobile As String = txtMobileNo.Text.Trim
        If mobile = "" Then
            MessageBox.Show("اكتب رقم الموبايل اللي عليه واتساب الصيدلية في خانة الموبايل.", "كود الربط", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        ' The mobile number asks for a phone-number pairing code, while the QR buttons pass "".
        Await StartLammaLinkAsync(mobile)
    End Function

    Private Async Function SendLammaTestAsync() As Task
        If Not RequireLammaKey() Then Return
        Dim mobile As String = txtMobileNo.Text.Trim
        If mobile = "" Then
            MessageBox.Show("اكتب رقم الموبايل اللي هتبعتله الاختبار.", "رسالة اختبار", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        ' The number is validated and then normalized with country code "20" before sending.
        If Not WhatsAppHelper.IsValidWhatsAppNumber("20", mobile) Then
            MessageBox.Show("رقم الموبايل غير صالح.", "رسالة اختبار", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        lblStatus.Text = "جاري الإرسال عن طريق لمّة..."
        Dim config = CurrentLammaConfig()
        ' If enabled, the send goes through WhatsAppHelper.SendGuardedAsync; otherwise
        ' LammaClient.SendTextAsync is called directly with the same config.
        If config.Enabled Then
            Await WhatsAppHelper.SendGuardedAsync(WhatsAppHelper.NormalizeNumber("20", mobile), "رسالة اختبار من TorreVel عن طريق لمّة - " & DateTime.Now.ToString("yyyy-MM-dd HH:mm"), "اختبار", Nothing, "", "")
        Else
            Await LammaClient.SendTextAsync(config, WhatsAppHelper.NormalizeNumber("20", mobile), "رسالة اختبار من TorreVel عن طريق لمّة - " & DateTime.Now.ToString("yyyy-MM-dd HH:mm"))
        End If
        ' There is no Try here, so send errors reach HandleLammaButtonAsync, which shows them.
        lblStatus.Text = "تم إرسال رسالة الاختبار"
        MessageBox.Show("تم إرسال رسالة الاختبار.", "لمّة", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Function

    ''' <summary>
    ''' Returns False only when not in Lamma mode; otherwise True, even if the action failed or no
    ''' button matched.
    ''' </summary>
    Private Async Function HandleLammaButtonAsync(button As Button) As Task(Of Boolean)
        If Not IsLammaMode() Then Return False

        Try
            If button Is btnNew Then
                Await RequestLammaTrialAsync()
            ElseIf button Is btnCreateSession Then
                OpenLammaDashboard()
            ElseIf button Is btnGetQr Then
                Await StartLammaLinkAsync("")
            ElseIf button Is btnPairingCode Then
                Await RequestLammaPairingCodeAsync()
            ElseIf button Is btnReconnect Then
                Await StartLammaLinkAsync("")
            ElseIf button Is btnDelete Then
                DisconnectLamma()
            ElseIf button Is btnStatus Then
                Await RefreshLammaStatusAsync(True)
            ElseIf button Is btn_test Then
                Await SendLammaTestAsync()
            ElseIf button Is btnSave Then
                Await SaveLammaAsync()
            End If
        Catch ex As Exception
            ShowLammaError(ex, button.Text)
        End Try

        Return True
    End Function

End Class
