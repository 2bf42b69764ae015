' Hosts WhatsApp Web inside a dockable WebView2 panel, so the program can open a chat with a
' number and prefilled text and then try to send it by pressing Enter through injected script. The
' constructor builds the whole layout in code and fills the phone box from saved settings. The
' browser starts on Load through EnsureBrowserReadyAsync, which keeps one shared initialization
' task that every browser action awaits first. SendMessageAsync runs validation, then
' OpenConversationAsync, then a fixed wait, then TrySendMessageWithEnterAsync, and the sidebar's
' send button uses that same path. Navigation events, buttons and the send path all report through
' one status label, and a user close only hides the form so the browser session stays alive.
Imports System.IO
Imports Microsoft.Web.WebView2.Core
Imports Microsoft.Web.WebView2.WinForms
Imports Newtonsoft.Json
Imports WeifenLuo.WinFormsUI.Docking

Partial Public Class frmWhatsApp
    Inherits DockContent

    ''' <summary>
    ''' Drives both the sidebar's visibility and the toggle button's caption. It starts False, so
    ''' the send panel is hidden until the header image or toggle button is clicked.
    ''' </summary>
    Private sidebarExpanded As Boolean = False

    ''' <summary>
    ''' Stays Nothing until the first EnsureBrowserReadyAsync call. After that, every caller awaits
    ''' this same task instead of starting a new browser environment.
    ''' </summary>
    Private initializationTask As Task
    ''' <summary>
    ''' Set once the navigation handlers are attached, so they are never attached twice to the same
    ''' CoreWebView2.
    ''' </summary>
    Private webHandlersAttached As Boolean

    ''' <summary>
    ''' Only builds controls and reads saved defaults; no browser work happens here, because
    ''' WebView2 initialization waits for the Load event.
    ''' </summary>
    Public Sub New()
        InitializeWhatsAppScreen()
        LoadSavedDefaults()
    End Sub

    Private Sub InitializeWhatsAppScreen()
        ' Layout is suspended while dozens of properties and child controls are set, so the form
        ' lays out once at ResumeLayout instead of after each change.
        SuspendLayout()
        AutoScaleMode = AutoScaleMode.Font
        BackColor = Color.FromArgb(243, 246, 249)
        CloseButton = True
        CloseButtonVisible = True
        Font = New Font("Segoe UI", 9.0!, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
        HideOnClose = True
        ' The form is mirrored right-to-left to match its right-to-left captions.
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        TabText = "WhatsApp"
        Text = "WhatsApp"

        headerPanel.BackColor = Color.FromArgb(18, 140, 126)
        headerPanel.Dock = DockStyle.Top
        headerPanel.Height = 72
        headerPanel.Padding = New Padding(18, 10, 18, 10)

        picWhatsApp.Dock = DockStyle.Right
        picWhatsApp.Size = New Size(46, 46)
        picWhatsApp.SizeMode = PictureBoxSizeMode.Zoom
        picWhatsApp.Cursor = Cursors.Hand
        ' If the image resource cannot be loaded, the picture box stays empty, but the sidebar can
        ' still be toggled with the header button.
        Try
            picWhatsApp.Image = My.Resources.whatsapp
        Catch
        End Try

        lblTitle.Dock = DockStyle.Fill
        lblTitle.Font = New Font("Segoe UI Semibold", 18.0!, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))
        lblTitle.ForeColor = Color.White
        lblTitle.Text = "WhatsApp"
        lblTitle.TextAlign = ContentAlignment.MiddleRight

        ConfigureSecondaryButton(btnToggleSidebar, "إظهار لوحة الإرسال")
        btnToggleSidebar.Dock = DockStyle.Right
        btnToggleSidebar.Width = 170
        btnToggleSidebar.Cursor = Cursors.Hand
        btnToggleSidebar.AccessibleName = "إظهار أو إخفاء لوحة الإرسال"

        ' Docked siblings are laid out from the last added to the first. So picWhatsApp docks at
        ' the outer edge, the toggle button docks next to it, and the Fill title takes the
        ' remaining width.
        headerPanel.Controls.Add(lblTitle)
        headerPanel.Controls.Add(btnToggleSidebar)
        headerPanel.Controls.Add(picWhatsApp)

        sidebarPanel.BackColor = Color.White
        sidebarPanel.Dock = DockStyle.Right
        sidebarPanel.Padding = New Padding(14)
        sidebarPanel.Width = 290
        ' The initial visibility comes from sidebarExpanded, so ToggleSidebar and the startup
        ' state can't disagree.
        sidebarPanel.Visible = sidebarExpanded

        sidebarHeader.Dock = DockStyle.Top
        sidebarHeader.Font = New Font("Segoe UI Semibold", 15.0!, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))
        sidebarHeader.ForeColor = Color.FromArgb(18, 140, 126)
        sidebarHeader.Height = 38
        sidebarHeader.Text = "لوحة الإرسال"
        sidebarHeader.TextAlign = ContentAlignment.MiddleRight

        inputCard.BackColor = Color.FromArgb(250, 251, 252)
        inputCard.BorderStyle = BorderStyle.FixedSingle
        inputCard.Dock = DockStyle.Top
        inputCard.Height = 390
        inputCard.Padding = New Padding(12)

        lblPhone.AutoSize = True
        lblPhone.Font = New Font("Segoe UI Semibold", 10.0!, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))
        lblPhone.ForeColor = Color.FromArgb(49, 63, 79)
        lblPhone.Location = New Point(12, 12)
        lblPhone.Text = "رقم الموبايل"

        txtPhone.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        txtPhone.Font = New Font("Segoe UI", 10.0!, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
        txtPhone.Location = New Point(12, 38)
        txtPhone.Size = New Size(252, 30)
        txtPhone.TextAlign = HorizontalAlignment.Left

        lblMessage.AutoSize = True
        lblMessage.Font = New Font("Segoe UI Semibold", 10.0!, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))
        lblMessage.ForeColor = Color.FromArgb(49, 63, 79)
        lblMessage.Location = New Point(12, 82)
        lblMessage.Text = "الرسالة"

        txtMessage.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        txtMessage.Font = New Font("Segoe UI", 10.0!, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
        txtMessage.Location = New Point(12, 108)
        txtMessage.Multiline = True
        txtMessage.ScrollBars = ScrollBars.Vertical
        txtMessage.Size = New Size(252, 150)
        txtMessage.TextAlign = HorizontalAlignment.Right

        ConfigurePrimaryButton(btnSend, "إرسال")
        btnSend.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        btnSend.Location = New Point(12, 272)
        btnSend.Size = New Size(252, 44)

        actionsPanel.AutoSize = False
        actionsPanel.FlowDirection = FlowDirection.TopDown
        actionsPanel.Location = New Point(12, 324)
        actionsPanel.Size = New Size(252, 110)
        actionsPanel.WrapContents = False
        actionsPanel.BackColor = Color.Transparent

        ConfigureSecondaryButton(btnHome, "الصفحة الرئيسية")
        ConfigureSecondaryButton(btnRefresh, "تحديث")
        ConfigureSecondaryButton(btnOpenSettings, "الإعدادات")

        actionsPanel.Controls.Add(btnHome)
        actionsPanel.Controls.Add(btnRefresh)
        actionsPanel.Controls.Add(btnOpenSettings)

        inputCard.Controls.Add(lblPhone)
        inputCard.Controls.Add(txtPhone)
        inputCard.Controls.Add(lblMessage)
        inputCard.Controls.Add(txtMessage)
        inputCard.Controls.Add(btnSend)
        inputCard.Controls.Add(actionsPanel)

        statusCard.BackColor = Color.White
        statusCard.BorderStyle = BorderStyle.FixedSingle
        statusCard.Dock = DockStyle.Fill
        statusCard.Padding = New Padding(12)

        lblStatusTitle.AutoSize = True
        lblStatusTitle.Dock = DockStyle.Top
        lblStatusTitle.Font = New Font("Segoe UI Semibold", 10.0!, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))
        lblStatusTitle.ForeColor = Color.FromArgb(49, 63, 79)
        lblStatusTitle.Text = "الحالة"

        lblStatusValue.Dock = DockStyle.Top
        lblStatusValue.Font = New Font("Segoe UI", 10.0!, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
        lblStatusValue.ForeColor = Color.FromArgb(18, 140, 126)
        lblStatusValue.Height = 42
        lblStatusValue.Padding = New Padding(0, 8, 0, 0)
        lblStatusValue.Text = "جاهز"

        lblHint.Dock = DockStyle.Fill
        lblHint.Font = New Font("Segoe UI", 9.0!, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
        lblHint.ForeColor = Color.DimGray
        lblHint.Text = "سجل الدخول مرة واحدة من خلال QR داخل واتساب ويب. بعد ذلك يمكن للنظام فتح المحادثة ومحاولة الإرسال تلقائيًا."

        ' In the same last-added-first docking order, the title takes the top, the status value
        ' sits below it, and the hint fills what is left.
        statusCard.Controls.Add(lblHint)
        statusCard.Controls.Add(lblStatusValue)
        statusCard.Controls.Add(lblStatusTitle)

        sidebarPanel.Controls.Add(statusCard)
        sidebarPanel.Controls.Add(inputCard)
        sidebarPanel.Controls.Add(sidebarHeader)

        webHostPanel.BackColor = Color.White
        webHostPanel.Dock = DockStyle.Fill
        webHostPanel.Padding = New Padding(10)

        webView.AllowExternalDrop = False
        ' No creation properties are set here. The environment, including the profile folder, is
        ' passed in later by InitializeBrowserAsync.
        webView.CreationProperties = Nothing
        webView.DefaultBackgroundColor = Color.White
        webView.Dock = DockStyle.Fill
        webView.ZoomFactor = 1.0R

        webHostPanel.Controls.Add(webView)

        ' The header is added last, so it docks first and spans the full width. The sidebar then
        ' docks beside the Fill browser panel beneath it.
        Controls.Add(webHostPanel)
        Controls.Add(sidebarPanel)
        Controls.Add(headerPanel)

        ' Browser initialization is tied to Load rather than the constructor, so it runs only when
        ' the form is first shown.
        AddHandler Load, AddressOf frmWhatsApp_Load
        AddHandler picWhatsApp.Click, AddressOf ToggleSidebar
        AddHandler btnToggleSidebar.Click, AddressOf ToggleSidebar
        AddHandler btnSend.Click, AddressOf btnSend_Click
        AddHandler btnHome.Click, AddressOf btnHome_Click
        AddHandler btnRefresh.Click, AddressOf btnRefresh_Click
        AddHandler btnOpenSettings.Click, AddressOf btnOpenSettings_Click

        ResumeLayout()
    End Sub

    Private Sub ToggleSidebar(sender As Object, e As EventArgs)
        ' Visibility and caption change inside one suspended layout pass. ResumeLayout(True) then
        ' re-docks the browser panel into the freed or taken width.
        SuspendLayout()
        sidebarExpanded = Not sidebarExpanded
        sidebarPanel.Visible = sidebarExpanded
        btnToggleSidebar.Text = If(sidebarExpanded, "إخفاء لوحة الإرسال", "إظهار لوحة الإرسال")
        ResumeLayout(True)
    End Sub

    Private Sub ConfigurePrimaryButton(target As Button, caption As String)
        target.BackColor = Color.FromArgb(18, 140, 126)
        target.FlatAppearance.BorderSize = 0
        target.FlatStyle = FlatStyle.Flat
        target.Font = New Font("Segoe UI Semibold", 11.0!, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))
        target.ForeColor = Color.White
        target.Text = caption
        ' Turning off the visual-style back color is what lets the custom BackColor show on a flat
        ' button.
        target.UseVisualStyleBackColor = False
    End Sub

    Private Sub ConfigureSecondaryButton(target As Button, caption As String)
        target.BackColor = Color.FromArgb(239, 244, 247)
        target.FlatAppearance.BorderColor = Color.FromArgb(212, 224, 230)
        target.FlatStyle = FlatStyle.Flat
        target.Font = New Font("Segoe UI", 9.5!, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
        target.ForeColor = Color.FromArgb(49, 63, 79)
        ' The 8-pixel bottom margin spaces the buttons in the top-down flow panel, and the 252
        ' width matches that panel's width.
        target.Margin = New Padding(0, 0, 0, 8)
        target.Size = New Size(252, 30)
        target.Text = caption
        target.UseVisualStyleBackColor = False
    End Sub

    ''' <summary>
    ''' Runs at construction and again after the settings dialog closes, so a changed default number
    ''' shows up. Each run also clears any message already typed.
    ''' </summary>
    Private Sub LoadSavedDefaults()
        Try
            ' A null MobileNo becomes an empty string, and any failure reading the settings leaves
            ' the phone box empty instead of stopping the form from opening.
            Dim waSettings = WhatsAppHelper.LoadWhatsAppSettingsFromIni()
            txtPhone.Text = If(waSettings.MobileNo, "").Trim()
        Catch
            txtPhone.Text = ""
        End Try

        txtMessage.Text = ""
    End Sub

    Private Sub WebView_NavigationStarting(sender As Object, e As CoreWebView2NavigationStartingEventArgs)
        UpdateBrowserStatus("جاري فتح المحادثة...")
    End Sub

    Private Sub WebView_NavigationCompleted(sender As Object, e As CoreWebView2NavigationCompletedEventArgs)
        If e.IsSuccess Then
            UpdateBrowserStatus("تم تحميل الصفحة بنجاح.")
        Else
            UpdateBrowserStatus("فشل تحميل الصفحة داخل واتساب ويب.")
        End If
    End Sub

    Private Sub btnOpenSettings_Click(sender As Object, e As EventArgs)
        Try
            ' The Using block disposes the modal dialog once it closes, and the defaults are
            ' reloaded only after ShowDialog returns.
            Using frm As New frmWhatsAppSetting()
                frm.ShowDialog(Me)
            End Using

            LoadSavedDefaults()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "WhatsApp", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' A blank or whitespace-only input returns an empty string without calling the helper.
    ''' Otherwise the fixed prefix "20" goes to WhatsAppHelper.NormalizeNumber, and if that throws,
    ''' the trimmed input is returned exactly as typed.
    ''' </summary>
    Private Function NormalizeRecipientForUi(recipient As String) As String
        Dim normalizedValue As String = (If(recipient, "")).Trim()

        If normalizedValue = "" Then
            Return ""
        End If

        Try
            Return WhatsAppHelper.NormalizeNumber("20", normalizedValue)
        Catch
            Return normalizedValue
        End Try
    End Function

    ''' <summary>
    ''' An empty recipient gives the bare home URL and drops the message. Otherwise the text is
    ''' percent-encoded, so a message of "hi &amp; bye" becomes text=hi%20%26%20bye and cannot break
    ''' the query string.
    ''' </summary>
    Private Function BuildWhatsAppWebUrl(recipient As String, message As String) As String
        Dim encodedMessage As String = Uri.EscapeDataString(If(message, ""))
        Dim normalizedRecipient As String = NormalizeRecipientForUi(recipient)

        If normalizedRecipient = "" Then
            Return "https://web.whatsapp.com/"
        End If

        Return $"https://web.whatsapp.com/send?phone={normalizedRecipient}&text={encodedMessage}"
    End Function

    Private Sub UpdateBrowserStatus(message As String)
        ' A null message clears the label instead of throwing.
        lblStatusValue.Text = (If(message, "")).Trim()
    End Sub

    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        ' Only a close started by the user is turned into Hide, which keeps the WebView and its
        ' logged-in page for the next call. Other reasons, such as application shutdown, reach the
        ' base class and really close.
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            Hide()
            Return
        End If

        MyBase.OnFormClosing(e)
    End Sub

    ''' <summary>
    ''' Caching the task means the Load handler and a caller such as OpenConversationAsync can both
    ''' await it, while the browser is created only once.
    ''' </summary>
    Public Async Function EnsureBrowserReadyAsync() As Task
        If initializationTask Is Nothing Then
            initializationTask = InitializeBrowserAsync()
        End If

        Await initializationTask
    End Function

    ''' <summary>
    ''' Copies the normalized number and the message into the sidebar boxes first, so the user can
    ''' see what is being opened even before the browser is ready.
    ''' </summary>
    Public Async Function OpenConversationAsync(recipient As String, message As String) As Task
        Dim normalizedRecipient As String = NormalizeRecipientForUi(recipient)
        txtPhone.Text = normalizedRecipient
        txtMessage.Text = If(message, "")

        Await EnsureBrowserReadyAsync()

        Dim url As String = BuildWhatsAppWebUrl(normalizedRecipient, message)
        ' Navigate is used once CoreWebView2 exists. Setting Source is the fallback when it does
        ' not.
        If webView.CoreWebView2 IsNot Nothing Then
            webView.CoreWebView2.Navigate(url)
        Else
            webView.Source = New Uri(url)
        End If

        UpdateBrowserStatus("تم فتح المحادثة داخل واتساب ويب.")
    End Function

    Public Async Function SendMessageAsync(recipient As String, message As String) As Task(Of Boolean)
        Dim normalizedRecipient As String = NormalizeRecipientForUi(recipient)
        Dim normalizedMessage As String = (If(message, "")).Trim()

        ' Both checks throw plain exceptions whose messages btnSend_Click shows directly to the
        ' user. The message is trimmed, so whitespace-only text counts as empty.
        If normalizedRecipient = "" Then
            Throw New Exception("من فضلك اكتب رقم الموبايل.")
        End If

        If normalizedMessage = "" Then
            Throw New Exception("من فضلك اكتب الرسالة.")
        End If

        Await OpenConversationAsync(normalizedRecipient, normalizedMessage)

        ' Gives the chat page a fixed 2.5 seconds to start loading before polling for the
        ' composer.
        Await Task.Delay(2500)

        Dim messageSent As Boolean = Await TrySendMessageWithEnterAsync(normalizedMessage)

        If messageSent Then
            UpdateBrowserStatus("تم إرسال الرسالة بنجاح.")
            Return True
        End If

        UpdateBrowserStatus("تم فتح المحادثة لكن تعذر الضغط على Enter تلقائيًا.")
        Return False
    End Function

    ''' <summary>
    ''' Async Sub event handler, so every exception is caught here and shown in the status label,
    ''' since nothing awaits this method.
    ''' </summary>
    Private Async Sub frmWhatsApp_Load(sender As Object, e As EventArgs)
        Try
            Await EnsureBrowserReadyAsync()
        Catch ex As Exception
            UpdateBrowserStatus("تعذر تحميل واتساب ويب: " & ex.Message)
        End Try
    End Sub

    Private Async Function InitializeBrowserAsync() As Task
        UpdateBrowserStatus("جاري تحميل واتساب ويب...")

        ' The folder is created before the environment, and it is used as the WebView2 user data
        ' folder. Cookies and the WhatsApp Web login therefore persist between runs.
        Dim profileFolder As String = WhatsAppHelper.GetWhatsAppWebProfileFolder()
        Directory.CreateDirectory(profileFolder)

        ' Passing Nothing as the first argument uses the installed WebView2 runtime rather than a
        ' bundled browser folder.
        Dim environment As CoreWebView2Environment = Await CoreWebView2Environment.CreateAsync(Nothing, profileFolder)
        Await webView.EnsureCoreWebView2Async(environment)

        If Not webHandlersAttached AndAlso webView.CoreWebView2 IsNot Nothing Then
            webHandlersAttached = True
            AddHandler webView.CoreWebView2.NavigationStarting, AddressOf WebView_NavigationStarting
            AddHandler webView.CoreWebView2.NavigationCompleted, AddressOf WebView_NavigationCompleted
        End If

        ' The home page is loaded only if nothing was navigated yet, so a Source set earlier is
        ' not overwritten.
        If webView.Source Is Nothing Then
            webView.Source = New Uri("https://web.whatsapp.com/")
        End If

        UpdateBrowserStatus("واتساب ويب جاهز.")
    End Function

    Private Async Sub btnSend_Click(sender As Object, e As EventArgs)
        Try
            ' A False result means the chat opened but Enter could not be confirmed, so the user
            ' is told to press it by hand. Validation failures arrive as exceptions.
            Dim messageSent As Boolean = Await SendMessageAsync(txtPhone.Text.Trim(), txtMessage.Text)

            If Not messageSent Then
                MessageBox.Show("تم فتح المحادثة لكن لم يتم الإرسال التلقائي. تأكد أن المحادثة جاهزة ثم اضغط Enter يدويًا.", "WhatsApp", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "WhatsApp", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Async Sub btnHome_Click(sender As Object, e As EventArgs)
        Try
            Await EnsureBrowserReadyAsync()

            If webView.CoreWebView2 IsNot Nothing Then
                webView.CoreWebView2.Navigate("https://web.whatsapp.com/")
            Else
                webView.Source = New Uri("https://web.whatsapp.com/")
            End If

            UpdateBrowserStatus("تم فتح الصفحة الرئيسية.")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "WhatsApp", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Async Sub btnRefresh_Click(sender As Object, e As EventArgs)
        Try
            Await EnsureBrowserReadyAsync()
            ' Initialization is awaited first, so Reload runs against a created browser.
            webView.Reload()
            UpdateBrowserStatus("تم تحديث الصفحة.")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "WhatsApp", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Polls up to 10 times, waiting 900 ms before each try, so the composer gets about 9 seconds
    ''' plus script time to appear. A true result waits another 1200 ms before returning, so the
    ''' page can act on the Enter. After the tenth miss nothing is sent and the result is False.
    ''' </summary>
    Private Async Function TrySendMessageWithEnterAsync(expectedMessage As String) As Task(Of Boolean)
        Await EnsureBrowserReadyAsync()

        ' Without a CoreWebView2, no script can run, so this counts as not sent and no polling
        ' happens.
        If webView.CoreWebView2 Is Nothing Then
            Return False
        End If

        ' JSON-serializing the message turns it into a valid JavaScript string literal. Quotes,
        ' backslashes and line breaks inside it can't break the injected script.
        Dim expectedText As String = JsonConvert.SerializeObject(If(expectedMessage, ""))
        ' The script finds the composer with four selectors, in order. If the composer is empty,
        ' it inserts the text, then returns false unless the whitespace-collapsed composer text
        ' contains the expected text. For example, an expected "Hi  there" matches a composer that
        ' shows "Hi there". Only then does it focus the composer and dispatch keydown, keypress
        ' and keyup for Enter.
        Dim script As String =
            "(function () {" &
            "  function normalizeText(value) {" &
            "    return (value || '').replace(/\s+/g, ' ').trim();" &
            "  }" &
            "  function findComposer() {" &
            "    return document.querySelector('footer [contenteditable=""true""][role=""textbox""]') ||" &
            "           document.querySelector('div[contenteditable=""true""][data-tab][role=""textbox""]') ||" &
            "           document.querySelector('div[contenteditable=""true""][data-tab]') ||" &
            "           document.querySelector('div[contenteditable=""true""][role=""textbox""]');" &
            "  }" &
            "  var composer = findComposer();" &
            "  if (!composer) { return false; }" &
            "  var expectedText = normalizeText(" & expectedText & ");" &
            "  var currentText = normalizeText(composer.innerText || composer.textContent || composer.value || '');" &
            "  if (expectedText.length > 0 && currentText.length === 0) {" &
            "    composer.focus();" &
            "    document.execCommand('insertText', false, " & expectedText & ");" &
            "    currentText = normalizeText(composer.innerText || composer.textContent || composer.value || '');" &
            "  }" &
            "  if (expectedText.length > 0 && currentText.indexOf(expectedText) < 0) { return false; }" &
            "  composer.focus();" &
            "  ['keydown', 'keypress', 'keyup'].forEach(function (eventName) {" &
            "    composer.dispatchEvent(new KeyboardEvent(eventName, {" &
            "      key: 'Enter'," &
            "      code: 'Enter'," &
            "      which: 13," &
            "      keyCode: 13," &
            "      bubbles: true," &
            "      cancelable: true" &
            "    }));" &
            "  });" &
            "  return true;" &
            "})();"

        Dim attempt As Integer = 0

        Do
            attempt += 1
            Await Task.Delay(900)

            ' ExecuteScriptAsync returns the script's value JSON-encoded. So a JavaScript true
            ' arrives as the string "true", and false or no result never matches.
            Dim resultJson As String = Await webView.CoreWebView2.ExecuteScriptAsync(script)

            If String.Equals(resultJson, "true", StringComparison.OrdinalIgnoreCase) Then
                Await Task.Delay(1200)
                Return True
            End If

            ' The counter is checked after each failed try, so exactly ten scripts run before
            ' giving up.
            If attempt >= 10 Then Return False
        Loop
    End Function
End Class
