' Links the pharmacy's WhatsApp sending to a remote messaging account. The form can save an API
' key, read the state of the account's number, request a trial account, and start a QR or
' pairing-code link. Each path gets its settings from CurrentLammaConfig and fetches the account's
' channels with GetChannelsAsync. PickChannel selects one channel, whose id and phone are written
' back through LammaClient.SaveConfig. Saving and requesting a trial both set the INI SendMethod
' value to "Lamma". Linking runs one poll right away, then polls again every three seconds through
' a shared timer.
Partial Public Class frmWhatsAppSetting
    Inherits Form

    ''' <summary>
    ''' The key is checked by fetching channels before anything is saved. There is no Try here, so
    ''' if GetChannelsAsync throws, nothing is saved and the exception goes to the caller.
    ''' </summary>
    Private Async Function SaveLammaAsync() As Task
        Dim cfg As LammaClient.LammaConfig = CurrentLammaConfig()
        If Not cfg.HasKey Then
            MessageBox.Show("اكتب مفتاح لمّة أو اطلب التجربة الأول.", "لمّة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        lblStatus.Text = "جاري التأكد من المفتاح..."
        Dim chns As List(Of LammaClient.LammaChannel) = Await LammaClient.GetChannelsAsync(cfg.BaseUrl, cfg.ApiKey)
        Dim chn As LammaClient.LammaChannel = LammaClient.PickChannel(chns, cfg.ChannelId)
        ' When the account has no channel, the id and phone are stored as empty strings instead of
        ' aborting. The settings are still saved and enabled.
        cfg.ChannelId = If(chn Is Nothing, "", chn.Id)
        cfg.ChannelPhone = If(chn Is Nothing, "", chn.Phone)
        cfg.Enabled = True
        LammaClient.SaveConfig(cfg, Environment.UserName)
        WriteIniValue("WhatsApp", "SendMethod", "Lamma")
        FillLammaFields()
        ' Passing False means a failed refresh only writes its message to lblStatus and shows no
        ' dialog.
        Await RefreshLammaStatusAsync(False)   ' لو موصول هيظهر متصل فوراً، لو لأ هيظهر مفصول
        lblStatus.Text = "تم حفظ ربط لمّة للصيدلية كلها (كل الأجهزة على القاعدة دي)"
        MessageBox.Show("تم الحفظ. كل الأجهزة على القاعدة دي هتبعت عن طريق لمّة.", "لمّة", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Function

    ' دالة واحدة لقراءة الحالة من لمّة وتوزيعها على الشاشة
    Private Async Function RefreshLammaStatusAsync(showErrors As Boolean) As Task
        Dim cfg As LammaClient.LammaConfig = CurrentLammaConfig()
        ' Without a key, no network call is made and the status simply shows as unlinked.
        If Not cfg.HasKey Then
            SetLammaStatus("غير مربوط", Color.Gray)
            Return
        End If
        Try
            lblStatus.Text = "جاري قراءة حالة الرقم من لمّة..."
            Dim chns As List(Of LammaClient.LammaChannel) = Await LammaClient.GetChannelsAsync(cfg.BaseUrl, cfg.ApiKey)
            Dim chn As LammaClient.LammaChannel = LammaClient.PickChannel(chns, cfg.ChannelId)
            If chn Is Nothing Then
                SetLammaStatus("مفيش رقم على الحساب", Color.Red)
                lblLastSend.Text = ""
                lblStatus.Text = "حساب لمّة مفيهوش أرقام. اربط رقم من لوحة لمّة"
                Return
            End If

            ' حالة الرقم (بتتقري أوتوماتيك)
            txtSessionId.Text = chn.Id
            lblLastSend.Text = "الرقم: " & chn.Name & If(chn.Phone = "", "", " (" & chn.Phone & ")")
            If chn.IsConnected Then
                SetLammaStatus("متصل — جاهز للإرسال", Color.Green)
                picQr.Image = Nothing
            Else
                SetLammaStatus("مفصول (" & chn.Status & ") — اربط بالـ QR أو الكود", Color.Red)
            End If

            ' The picked channel is written back only when it differs from what is stored. It is
            ' saved only if the settings are already enabled. Example: the stored id is empty and
            ' the account has one channel "abc", so ChannelId becomes "abc" and is saved when
            ' Enabled is True.
            If chn.Id <> cfg.ChannelId OrElse chn.Phone <> cfg.ChannelPhone Then
                cfg.ChannelId = chn.Id
                cfg.ChannelPhone = chn.Phone
                If cfg.Enabled Then LammaClient.SaveConfig(cfg, Environment.UserName)
            End If

            ' بيانات الخطة
            ShowTrialInfo()
            ' The count covers every channel on the account, not just the picked one.
            lblStatus.Text = "لمّة: " & chns.Count.ToString() & " رقم على الحساب"
        Catch ex As Exception
            SetLammaStatus("تعذر قراءة الحالة", Color.Red)
            ' showErrors decides between an error dialog and a quiet label message.
            If showErrors Then ShowLammaError(ex, "حالة لمّة") Else lblStatus.Text = ex.Message
        End Try
    End Function

    Private Async Function RequestLammaTrialAsync() As Task
        ' بنجمع بيانات الشركة مسبقًا
        Dim comp As LammaClient.CompanyTrialData = LammaClient.LoadCompanyTrialData()
        ' The company name and phone are both required; an empty email is allowed.
        If comp.CompanyName = "" OrElse comp.Phone = "" Then
            MessageBox.Show("لازم اسم الشركة ورقم التليفون يكونوا متسجلين في بيانات الشركة (إعدادات النظام ← بيانات الشركة) قبل طلب التجربة.", "تجربة لمّة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        Dim msg As String =
            "هيتعمل للصيدلية حساب تجريبي على لمّة لمدة 3 أيام بالبيانات دي:" & vbCrLf & vbCrLf &
            "الاسم: " & comp.CompanyName & vbCrLf &
            "التليفون: " & comp.Phone & vbCrLf &
            "الإيميل: " & If(comp.Email = "", "(هيتعمل إيميل داخلي)", comp.Email) & vbCrLf &
            "العنوان: " & comp.Address & vbCrLf & vbCrLf &
            "الحساب هيبقى للصيدلية كلها (كل الأجهزة على القاعدة دي). تكمل؟"
        If MessageBox.Show(msg, "تجربة لمّة 3 أيام", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return

        lblStatus.Text = "جاري طلب التجربة من لمّة..."
        ' btnNew is re-enabled only when the trial request throws, before the exception is
        ' rethrown. After success it stays disabled.
        btnNew.Enabled = False
        Dim res As LammaClient.LammaTrialResult
        Try
            res = Await LammaClient.RequestTrialAsync(comp, Environment.UserName)
        Catch
            btnNew.Enabled = True
            Throw
        End Try
        ' The settings are reloaded after the trial so that _lammaConfig holds what LoadConfig now
        ' returns. The follow-up link uses that reloaded value.
        _lammaConfig = LammaClient.LoadConfig()
        WriteIniValue("WhatsApp", "SendMethod", "Lamma")
        FillLammaFields()
        If res.DashboardPassword <> "" Then
            Dim credText As String = "إيميل: " & res.DashboardEmail & vbCrLf & "كلمة السر: " & res.DashboardPassword
            ' A clipboard failure is ignored so the credentials dialog still appears.
            Try : Clipboard.SetText(credText) : Catch : End Try
            MessageBox.Show("تم تفعيل التجربة." & vbCrLf & vbCrLf &
                            "بيانات دخول لوحة لمّة (بتظهر مرة واحدة بس، واتنسخت في الحافظة):" & vbCrLf &
                            credText & vbCrLf & vbCrLf &
                            "دلوقتي اربط رقم الواتساب بالـ QR اللي هيظهر.", "تجربة لمّة", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        ' A link starts automatically only when the reloaded settings already hold a channel id.
        If _lammaConfig.ChannelId <> "" Then Await StartLammaLinkAsync("")
    End Function

    ' طلب ربط/QR/كود الاقتران
    ' سايب الرقم فاضي → يطلب QR كالعادة | حاطط رقم → يطلب كود اقتران
    Private Async Function StartLammaLinkAsync(pairingPhone As String) As Task
        If Not RequireLammaKey() Then Return
        Dim cfg As LammaClient.LammaConfig = CurrentLammaConfig()
        ' With no stored channel id, a refresh that shows errors fills txtSessionId from the
        ' picked channel. That text becomes the id for this link only and is not saved here. If it
        ' is still empty, linking stops.
        If cfg.ChannelId = "" Then
            Await RefreshLammaStatusAsync(True)
            cfg = CurrentLammaConfig()
            cfg.ChannelId = txtSessionId.Text.Trim()
            If cfg.ChannelId = "" Then Return
        End If
        lblStatus.Text = If(pairingPhone = "", "جاري تجهيز الـ QR...", "جاري طلب كود الربط...")
        ' An empty pairingPhone asks for a QR code; a number asks for a pairing code.
        Await LammaClient.ConnectAsync(cfg, pairingPhone)
        ' التايمر بيسحب الـ QR/الكود لحد ما يتربط
        _linkPollStartedAt = DateTime.Now
        ' The timer is created once and reused on later calls, ticking every 3000 ms.
        If _linkTimer Is Nothing Then
            _linkTimer = New Timer() With {.Interval = 3000}
        End If
        _linkTimer.Start()
        ' An immediate poll avoids waiting three seconds for the first QR or code.
        Await PollLammaLinkAsync()
    End Function

    ''' <summary>
    ''' Each tick runs another poll for as long as the timer stays started.
    ''' </summary>
    Private Async Sub _linkTimer_Tick(sender As Object, e As EventArgs) Handles _linkTimer.Tick
        Await PollLammaLinkAsync()
    End Sub

End Class
