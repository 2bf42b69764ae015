' Keeps one hidden form that hosts a WebView2 showing WhatsApp Web with a persistent profile
' folder, and sends a message by opening a send link and then pressing Enter in the chat's message
' box. SendMessageAsync awaits EnsureBrowserReadyAsync, which shows the form off-screen and starts
' browser setup once; later calls reuse that stored setup task. Sending first tries script-fired
' Enter key events up to ten times. If those fail, it presses Enter through DevTools, but only
' after a script confirms the text is in the box. ReleaseInstance closes and disposes the form and
' clears the shared field, so the next GetInstance builds a fresh form.
Imports System.IO
Imports Microsoft.Web.WebView2.Core
Imports Microsoft.Web.WebView2.WinForms
Imports Newtonsoft.Json

Public Class WhatsAppWebBackgroundSender
    Inherits Form

    ''' <summary>
    ''' The single shared form. GetInstance replaces it whenever it is missing or already disposed.
    ''' </summary>
    Private Shared _instance As WhatsAppWebBackgroundSender
    Private ReadOnly webView As WebView2
    ''' <summary>
    ''' Stores the first setup task so repeated callers await the same work and the browser
    ''' environment is created only once. Dispose clears it.
    ''' </summary>
    Private initializationTask As Task

    Public Shared Function GetInstance() As WhatsAppWebBackgroundSender
        If _instance Is Nothing OrElse _instance.IsDisposed Then
            _instance = New WhatsAppWebBackgroundSender()
        End If

        Return _instance
    End Function

    Public Shared Sub ReleaseInstance()
        If _instance Is Nothing Then
            Return
        End If

        Try
            If _instance.IsHandleCreated Then
                ' Once the window handle exists, the release is posted with BeginInvoke so Close
                ' and Dispose run on the form's own thread. This method returns before that
                ' release actually runs. If posting throws, the release runs right here instead.
                _instance.BeginInvoke(CType(AddressOf ReleaseCurrentInstance, MethodInvoker))
            Else
                ReleaseCurrentInstance()
            End If
        Catch
            ReleaseCurrentInstance()
        End Try
    End Sub

    Private Shared Sub ReleaseCurrentInstance()
        If _instance Is Nothing Then
            Return
        End If

        ' Errors from Close or Dispose are swallowed. The Finally block still clears the field, so
        ' GetInstance always gets a chance to build a new form.
        Try
            If Not _instance.IsDisposed Then
                _instance.Close()
                _instance.Dispose()
            End If
        Catch
        Finally
            _instance = Nothing
        End Try
    End Sub

    Private Sub New()
        webView = New WebView2()

        ShowInTaskbar = False
        FormBorderStyle = FormBorderStyle.None
        StartPosition = FormStartPosition.Manual
        ' The form is 1100x800 but sits far from the origin at 0.01 opacity, with no taskbar
        ' entry. It is really shown (see EnsureHiddenWindow), yet it stays out of view.
        Location = New Point(-20000, -20000)
        Size = New Size(1100, 800)
        Opacity = 0.01
        BackColor = Color.Black
        Text = "WhatsAppBackgroundSender"

        webView.AllowExternalDrop = False
        webView.CreationProperties = Nothing
        webView.DefaultBackgroundColor = Color.White
        webView.Dock = DockStyle.Fill
        Controls.Add(webView)
    End Sub

    Private Sub EnsureHiddenWindow()
        If Not Visible Then
            Show()
        End If
    End Sub

    Protected Overrides ReadOnly Property ShowWithoutActivation As Boolean
        Get
            ' Returning True lets Show display the form without taking focus from the user's
            ' active window.
            Return True
        End Get
    End Property

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Each cleanup step has its own Try, so a failure while removing or disposing the WebView2
        ' still reaches the base Dispose.
        Try
            If disposing Then
                initializationTask = Nothing

                Try
                    Controls.Remove(webView)
                Catch
                End Try

                Try
                    webView.Dispose()
                Catch
                End Try
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private Async Function InitializeBrowserAsync() As Task
        Dim userDataFolder As String = WhatsAppHelper.GetWhatsAppWebProfileFolder()
        ' The user data folder holds the browser's cookies and storage. Creating it first and
        ' reusing it lets the login session survive across new instances.
        Directory.CreateDirectory(userDataFolder)
        Dim environment As CoreWebView2Environment = Await CoreWebView2Environment.CreateAsync(Nothing, userDataFolder, Nothing)
        Await webView.EnsureCoreWebView2Async(environment)

        ' The home page is loaded only when nothing has been loaded yet. SendMessageAsync
        ' navigates to the send link afterwards anyway.
        If webView.Source Is Nothing Then
            webView.Source = New Uri("https://web.whatsapp.com/")
        End If
    End Function

    ' The page scripts' shared functions: whitespace-collapsed text, and the chat's message box.
    Private Const ComposerScriptFunctions As String =
        "  function normalizeText(value) {" &
        "    return (value || '').replace(/\s+/g, ' ').trim();" &
        "  }" &
        "  function findComposer() {" &
        "    return document.querySelector('footer [contenteditable=""true""][role=""textbox""]') ||" &
        "           document.querySelector('div[contenteditable=""true""][data-tab][role=""textbox""]') ||" &
        "           document.querySelector('div[contenteditable=""true""][data-tab]') ||" &
        "           document.querySelector('div[contenteditable=""true""][role=""textbox""]');" &
        "  }"

    Private Async Function TrySendMessageWithEnterAsync(ByVal expectedMessage As String) As Task(Of Boolean)
        If webView.CoreWebView2 Is Nothing Then
            Return False
        End If

        ' JSON serialization turns the message into a quoted, escaped JavaScript string literal,
        ' so quotes or newlines cannot break the script. A null message becomes an empty literal.
        Dim serializedMessage As String = JsonConvert.SerializeObject(If(expectedMessage, String.Empty))
        ' The script types the message itself if the box is still empty, returns false if the
        ' normalized text is missing, and otherwise fires keydown, keypress and keyup for Enter.
        ' With an empty message both checks are skipped, so Enter is fired whenever a message box
        ' exists.
        Dim scriptTemplate As String =
            "(function () {" &
            ComposerScriptFunctions &
            "  var composer = findComposer();" &
            "  if (!composer) { return false; }" &
            "  var expectedText = normalizeText(" & serializedMessage & ");" &
            "  var currentText = normalizeText(composer.innerText || composer.textContent || composer.value || '');" &
            "  if (expectedText.length > 0 && currentText.length === 0) {" &
            "    composer.focus();" &
            "    document.execCommand('insertText', false, " & serializedMessage & ");" &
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

        ' Up to 10 tries, each 900 ms apart, giving about 9 seconds before the fallback.
        ' ExecuteScriptAsync returns JSON, so success arrives as the text "true". The 1200 ms
        ' pause gives the page time to send before the caller goes on.
        For attempt As Integer = 1 To 10
            Await Task.Delay(900)

            Dim serializedResult As String = Await webView.CoreWebView2.ExecuteScriptAsync(scriptTemplate)
            If String.Equals(serializedResult, "true", StringComparison.OrdinalIgnoreCase) Then
                Await Task.Delay(1200)
                Return True
            End If
        Next

        ' A native Enter is sent only when the composer still holds the expected text, and the
        ' caller then gets True. Otherwise nothing is sent and the caller gets False.
        Dim verifyScript As String =
            "(function () {" &
            ComposerScriptFunctions &
            "  var composer = findComposer();" &
            "  if (!composer) { return false; }" &
            "  var expectedText = normalizeText(" & serializedMessage & ");" &
            "  var currentText = normalizeText(composer.innerText || composer.textContent || composer.value || '');" &
            "  return expectedText.length === 0 || currentText.indexOf(expectedText) >= 0;" &
            "})();"
        Dim verifyResult As String = Await webView.CoreWebView2.ExecuteScriptAsync(verifyScript)
        If Not String.Equals(verifyResult, "true", StringComparison.OrdinalIgnoreCase) Then
            Return False
        End If

        ' DevTools input events go through the browser's real input path, unlike events created
        ' with dispatchEvent inside the page.
        Await DispatchEnterWithDevToolsAsync()
        Await Task.Delay(1200)
        Return True
    End Function

    Private Async Function DispatchEnterWithDevToolsAsync() As Task
        If webView.CoreWebView2 Is Nothing Then
            Return
        End If

        ' These events mimic a physical Enter press: rawKeyDown, then a char event carrying a
        ' carriage return, then keyUp, sent in that order.
        Dim keyDown As String = "{""type"":""rawKeyDown"",""key"":""Enter"",""code"":""Enter"",""windowsVirtualKeyCode"":13,""nativeVirtualKeyCode"":13}"
        Dim charEvent As String = "{""type"":""char"",""key"":""\r"",""text"":""\r"",""unmodifiedText"":""\r"",""windowsVirtualKeyCode"":13,""nativeVirtualKeyCode"":13}"
        Dim keyUp As String = "{""type"":""keyUp"",""key"":""Enter"",""code"":""Enter"",""windowsVirtualKeyCode"":13,""nativeVirtualKeyCode"":13}"

        Await webView.CoreWebView2.CallDevToolsProtocolMethodAsync("Input.dispatchKeyEvent", keyDown)
        Await webView.CoreWebView2.CallDevToolsProtocolMethodAsync("Input.dispatchKeyEvent", charEvent)
        Await webView.CoreWebView2.CallDevToolsProtocolMethodAsync("Input.dispatchKeyEvent", keyUp)
    End Function

    Public Async Function EnsureBrowserReadyAsync() As Task
        EnsureHiddenWindow()

        ' If setup fails, the failed task stays stored. Every later await rethrows its exception
        ' until the form is disposed.
        If initializationTask Is Nothing Then
            initializationTask = InitializeBrowserAsync()
        End If

        Await initializationTask
    End Function

    Public Async Function SendMessageAsync(ByVal recipient As String, ByVal message As String) As Task(Of Boolean)
        ' NormalizeNumber gets "20" as its first argument. If the result is blank, False is
        ' returned before the browser is touched.
        Dim normalizedRecipient As String = WhatsAppHelper.NormalizeNumber("20", recipient)
        If String.IsNullOrWhiteSpace(normalizedRecipient) Then
            Return False
        End If

        Await EnsureBrowserReadyAsync()

        ' The message is percent-encoded for the text query parameter. The recipient is inserted
        ' exactly as NormalizeNumber returned it.
        Dim encodedMessage As String = Uri.EscapeDataString(If(message, ""))
        Dim targetUrl As String = "https://web.whatsapp.com/send?phone=" & normalizedRecipient & "&text=" & encodedMessage

        If webView.CoreWebView2 IsNot Nothing Then
            ' Navigate is used once the core exists. Setting Source is the fallback when it does
            ' not.
            webView.CoreWebView2.Navigate(targetUrl)
        Else
            webView.Source = New Uri(targetUrl)
        End If

        ' A fixed 2.5 second pause lets the chat start loading before the message box checks
        ' begin.
        Await Task.Delay(2500)

        Return Await TrySendMessageWithEnterAsync(message)
    End Function
End Class
