' Drives the form's embedded WebView2 browsers: it fills Aumet's login form with saved
' credentials, walks the "home" Aumet tab through a product page and then the cart until the
' stored web session reports a pharmacy and a cart id, and starts or reloads the price-radar and
' Drug Eye browsers. Each browser-opening method blocks re-entry with a flag and disables its
' refresh button until it finishes. After every await it checks IsDisposed, because the form can
' close while a call is waiting. The radar and Drug Eye each get their own user-data folder under
' local app data, so their profiles stay separate.
Imports Microsoft.Web.WebView2.Core
Imports Microsoft.Web.WebView2.WinForms
Imports Newtonsoft.Json

Partial Public Class frmNewItemsAndPrices
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    ''' <summary>
    ''' Acts only when the current Aumet view is already on marketplace.aumet.com, so the saved
    ''' mobile and password go into no other host's page.
    ''' </summary>
    Private Async Sub FillAumetLogin()
        Dim view As WebView2 = CurrentAumetView()
        If view Is Nothing OrElse view.CoreWebView2 Is Nothing Then Return

        Dim currentUrl As Uri = Nothing
        If Not Uri.TryCreate(view.CoreWebView2.Source, UriKind.Absolute, currentUrl) OrElse currentUrl.Host <> "marketplace.aumet.com" Then
            Return
        End If

        Dim saved = AumetOnlineOrderService.LoadSettings()
        ' Both fields must be non-blank; whitespace-only values count as missing.
        If String.IsNullOrWhiteSpace(saved.Mobile) OrElse String.IsNullOrWhiteSpace(saved.Password) Then
            MessageBox.Show("مفيش موبايل وباسورد أوميت في إعدادات البرنامج.", "أوميت", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        ' ملء بيانات الدخول في صفحة الموقع نفسها (مش الـ API) عشان الشاشة نفسها اللي تدخل الصيدلي.
        Dim script As String =
            "(function(m,p){" &
            "var vis=function(e){return e&&e.offsetParent!==null&&!e.disabled&&!e.readOnly;};" &
            "var set=function(e,v){var d=Object.getOwnPropertyDescriptor(HTMLInputElement.prototype,'value');d.set.call(e,v);e.dispatchEvent(new Event('input',{bubbles:true}));e.dispatchEvent(new Event('change',{bubbles:true}));};" &
            "var pw=[].slice.call(document.querySelectorAll('input[type=password]')).filter(vis)[0];" &
            "var user=[].slice.call(document.querySelectorAll('input[type=tel],input[type=text],input[type=number],input:not([type])')).filter(vis)[0];" &
            "if(!pw||!user)return 'no-form';" &
            "set(user,m);set(pw,p);return 'ok';})(" & JsonConvert.SerializeObject(saved.Mobile.Trim()) & "," & JsonConvert.SerializeObject(saved.Password.Trim()) & ")"
        ' The script takes the first visible, enabled, writable password input and the first
        ' visible text-like input. It sets their values through the native HTMLInputElement setter
        ' and fires bubbling input and change events, so page scripts that track input state see
        ' the new values. Credentials are embedded with JsonConvert so quotes inside them stay
        ' valid JavaScript string literals.
        Try
            Dim result As String = Await view.CoreWebView2.ExecuteScriptAsync(script)
            ' ExecuteScriptAsync returns the value JSON-encoded, for example "ok" with quotes, so
            ' Contains is used rather than equality; "no-form" does not contain "ok".
            aumetWebStatus.Text = If(result.Contains("ok"),
                                     "اتملت البيانات. دوس زرار الدخول في الصفحة.",
                                     "مفيش صفحة دخول ظاهرة دلوقتي.")
        Catch
            aumetWebStatus.Text = "تعذر ملء البيانات."
        End Try
    End Sub

    Private Async Sub LearnAumetSession()
        ShowAumetTab("home")
        Dim view As WebView2 = Nothing
        ' استنى متصفح التاب "home" يجهز.
        Dim wait As Integer = 1
        ' Polls every 500 ms until the "home" view exists and is initialised; wait runs from 1 up
        ' to 21, so at most 20 delays, about 10 seconds.
        Do While Not (aumetWebViews.TryGetValue("home", view) AndAlso view.CoreWebView2 IsNot Nothing)
            Await Task.Delay(500)
            wait += 1
            If wait > 20 Then Exit Do
        Loop
        ' On timeout the view may still be missing or uninitialised, so the method stops without a
        ' message.
        If view Is Nothing OrElse view.CoreWebView2 Is Nothing Then Return

        aumetWebStatus.Text = "بنتعرّف على صيدليتك… (لو طلب دخول، سجّل دخول ودوس الزرار تاني)"
        view.CoreWebView2.Navigate(AumetLearnProductUrl)
        ' نستنى لحد ما نتعرّف على الصيدلية أو يعدّي الوقت.
        Dim waitPharmacy As Integer = 1
        ' Re-reads the stored session on each tick; 30 delays of 500 ms give about 15 seconds
        ' before it gives up.
        Do
            Await Task.Delay(500)
            If Me.IsDisposed Then Return
            If AumetWebSession.Load().IsReadyForPrices Then Exit Do
            waitPharmacy += 1
        Loop While waitPharmacy <= 30

        ' بعد الصيدلية نروح للكارت.
        view.CoreWebView2.Navigate(AumetCartUrl)
        ' The cart page is opened even if the pharmacy wait timed out; it is done once CartId is
        ' positive, again within 15 seconds.
        Dim waitCart As Integer = 1
        Do
            Await Task.Delay(500)
            If Me.IsDisposed Then Return
            If AumetWebSession.Load().CartId > 0L Then Exit Do
            waitCart += 1
        Loop While waitCart <= 30

        Dim current = AumetWebSession.Load()
        ShowAumetSessionStatus()
        ' Success needs both conditions from one fresh load, so a cart without a pharmacy still
        ' shows the warning.
        If current.IsReadyForPrices AndAlso current.CartId > 0L Then
            MessageBox.Show("تمام، اتعرفنا على صيدليتك وكارت أوميت. نواقص أوميت في شاشة أصناف حد الطلب جاهزة.", "أوميت", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            MessageBox.Show("لسه ناقص بيانات. اتأكد إنك مسجّل دخول في أوميت هنا، وبعدين دوس ""تعرّف على صيدليتي"" تاني.", "أوميت", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    Private Async Sub ShowDrugCertNote(sender As Object, e As CoreWebView2NavigationCompletedEventArgs)
        ' Runs only after a failed navigation, and only when a certificate note exists.
        If e.IsSuccess OrElse drugCertNote = "" Then Return
        ' After the 1.5 s delay the form may be gone, hence the check below.
        Await Task.Delay(1500)
        If Me.IsDisposed Then Return
        lblDrugStatus.Text = "شهادة Drug Eye: " & drugCertNote
    End Sub

    ''' <summary>
    ''' Runs on first show and on refresh. The first call builds the environment and hooks
    ''' NavigationCompleted once; later calls only navigate again, so the handler is never attached
    ''' twice.
    ''' </summary>
    Private Async Sub OpenRadar(sender As Object, e As EventArgs) Handles Me.Shown, btnRefresh.Click
        If browserStarting Then Return
        browserStarting = True
        btnRefresh.Enabled = False
        lblStatus.Text = "جاري تحميل رادار الأسعار..."

        Try
            If radarView.CoreWebView2 Is Nothing Then
                Dim userDataFolder As String = System.IO.Path.Combine(
                    Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
                    "SalesAndInventory",
                    "PharmaRadar")
                ' Awaiting here lets the form close, so each await is followed by a disposal
                ' check.
                Dim webEnvironment = Await CoreWebView2Environment.CreateAsync(Nothing, userDataFolder)
                If Me.IsDisposed Then Return
                Await radarView.EnsureCoreWebView2Async(webEnvironment)
                If Me.IsDisposed Then Return
                AddHandler radarView.CoreWebView2.NavigationCompleted, AddressOf RadarNavigationCompleted
                radarView.Source = New Uri("https://price-monitor.example/")
            Else
                radarView.CoreWebView2.Navigate("https://price-monitor.example/")
            End If
        Catch ex As Exception
            If Not Me.IsDisposed Then
                lblStatus.Text = "تعذر فتح الموقع. تأكد من الإنترنت وتثبيت Microsoft Edge WebView2، ثم اضغط إعادة تحميل."
            End If
        Finally
            ' Finally also runs on the early Returns, so the flag is always cleared.
            browserStarting = False
            If Not Me.IsDisposed Then btnRefresh.Enabled = True
        End Try
    End Sub

    Private Async Sub OpenDrug(sender As Object, e As EventArgs) Handles btnDrugRefresh.Click
        ' Also refuses to start on a disposed form, since nothing else stops a click from arriving
        ' late.
        If drugStarting OrElse Me.IsDisposed Then Return
        drugStarting = True
        btnDrugRefresh.Enabled = False
        lblDrugStatus.Text = "جاري تحميل Drug Eye..."

        Try
            If drugView.CoreWebView2 Is Nothing Then
                Dim userDataFolder As String = System.IO.Path.Combine(
                    Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
                    "SalesAndInventory",
                    "DrugEye")
                Dim webEnvironment = Await CoreWebView2Environment.CreateAsync(Nothing, userDataFolder)
                If Me.IsDisposed Then Return
                Await drugView.EnsureCoreWebView2Async(webEnvironment)
                If Me.IsDisposed Then Return

                ' The three handlers are attached only when the core is first created.
                AddHandler drugView.CoreWebView2.NavigationStarting, AddressOf DrugNavigationStarting
                AddHandler drugView.CoreWebView2.DOMContentLoaded, AddressOf DrugDocumentLoaded
                AddHandler drugView.CoreWebView2.NavigationCompleted, AddressOf DrugNavigationCompleted
            End If

            ' Set before Navigate and reset in Catch, so it is True only when navigation was
            ' actually requested.
            drugOpened = True
            drugView.CoreWebView2.Navigate(DrugEyeUrl)
        Catch ex As Exception
            drugOpened = False
            If Not Me.IsDisposed Then
                lblDrugStatus.Text = "تعذر فتح Drug Eye. تأكد من الإنترنت وتثبيت WebView2 ثم اضغط إعادة تحميل."
            End If
        Finally
            drugStarting = False
            If Not Me.IsDisposed Then btnDrugRefresh.Enabled = True
        End Try
    End Sub
End Class
