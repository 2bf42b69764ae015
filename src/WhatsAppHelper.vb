' Sends WhatsApp messages to customers after a customer is saved or a sale is recorded, and sends
' free-form messages. It picks one of four channels (a REST API, an in-app web session, a desktop
' deep link, or Lamma) from an INI file next to the executable, and lets an active Lamma
' configuration override that choice. Message text comes from template files whose placeholders
' are filled from Customer, Company and invoice rows read with SqlClient. Every real send passes
' through SendGuardedAsync. It asks WhatsAppGuard for permission, adds the opt-out footer where
' needed, waits for a send slot, dispatches, and logs the outcome. The synchronous wrappers run
' the async paths on the thread pool and block. The desktop path also uses Win32 calls and
' simulated keystrokes to confirm the send and then return focus to the app.
Imports System.Net
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Text
Imports Newtonsoft.Json.Linq
Imports System.Data.SqlClient
Imports System.IO
Imports System.Runtime.InteropServices
Imports Sales_and_Inventory_System.OfflineWebLink

Module WhatsAppHelper

    ''' <summary>
    ''' One printed line of the invoice items section. Quantity is already expressed in the sold
    ''' unit, because the item query divides by UnitQty.
    ''' </summary>
    Private Class InvoiceWhatsAppItem
        Public Property Quantity As Decimal
        Public Property ProductName As String = ""
        Public Property UnitName As String = ""
        Public Property LineTotal As Decimal
    End Class

    ''' <summary>
    ''' Totals and lines for one invoice. LoadInvoiceWhatsAppData fills and derives these values,
    ''' and ApplySaleTemplate reads them to fill the rich sale template.
    ''' </summary>
    Private Class InvoiceWhatsAppData
        Public Property InvoiceDate As Date?
        Public Property SubTotal As Decimal
        Public Property DeliveryCharge As Decimal
        Public Property DiscountTotal As Decimal
        Public Property ExtraCharges As Decimal
        Public Property GrandTotal As Decimal
        Public Property SalesUserName As String = ""
        ''' <summary>
        ''' The property is read-only but the list itself is mutable; LoadInvoiceWhatsAppData
        ''' appends to it row by row.
        ''' </summary>
        Public ReadOnly Property Items As New List(Of InvoiceWhatsAppItem)
    End Class

    ''' <summary>
    ''' Win32 show command passed to ShowWindowAsync to minimize whatever window is in front after
    ''' the desktop send is confirmed.
    ''' </summary>
    Private Const SW_MINIMIZE As Integer = 6

    ''' <summary>
    ''' Returns the handle of the window that currently has focus, which may belong to another
    ''' process such as WhatsApp Desktop.
    ''' </summary>
    <DllImport("user32.dll", SetLastError:=True)>
    Private Function GetForegroundWindow() As IntPtr
    End Function

    ''' <summary>
    ''' Posts the show command to the target window without waiting for that window's thread to
    ''' process it.
    ''' </summary>
    <DllImport("user32.dll", SetLastError:=True)>
    Private Function ShowWindowAsync(hWnd As IntPtr, nCmdShow As Integer) As Boolean
    End Function

    ''' <summary>
    ''' ReadIniValue re-reads this file on every call, so edits take effect on the next send without
    ''' a restart.
    ''' </summary>
    Private ReadOnly iniPath As String =
        Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "WhatsAppSettings.ini")

    ''' <summary>
    ''' Welcome-message template. A missing file makes ReadMessageTemplate return built-in text
    ''' instead.
    ''' </summary>
    Private ReadOnly templatePath As String =
        Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "message.txt")
    ''' <summary>
    ''' Sale-message template. A missing file yields an empty template, which selects the built-in
    ''' rich layout.
    ''' </summary>
    Private ReadOnly saleTemplatePath As String =
        Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sale_message.txt")
    ''' <summary>
    ''' The dispatch channels. Values are never read from the INI as numbers;
    ''' GetConfiguredSendMethod derives them from the free-text SendMethod setting.
    ''' </summary>
    Public Enum WhatsAppSendMethod
        Api = 0
        Web = 1
        DirectLink = 2
        Lamma = 3
    End Enum

    ''' <summary>
    ''' Only builds the per-user local application data path; it does not create the folder.
    ''' </summary>
    Public Function GetWhatsAppWebProfileFolder() As String
        Return Path.Combine(
            Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
            "SalesAndInventorySystem",
            "WhatsAppWebProfile")
    End Function
    ''' <summary>
    ''' Flat settings holder filled by LoadWhatsAppSettingsFromIni. That loader sets CountryCode to
    ''' 20 and ContentType to string on every path instead of reading them. The two mode fields are
    ''' kept within 0 to 2 by NormalizeAutoSendMode.
    ''' </summary>
    Public Class WhatsAppSettings
        Public Property BaseUrl As String
        Public Property ApiKey As String
        Public Property SessionId As String
        Public Property CountryCode As String
        Public Property ContentType As String
        Public Property MobileNo As String
        Public Property Code As String
        Public Property SendMethod As String
        Public Property AfterSaleMode As Integer
        Public Property AfterCustomerSaveMode As Integer
    End Class

    ''' <summary>
    ''' Matching is trimmed and case-insensitive. For example, " WhatsAppDesktop " maps to
    ''' DirectLink. Null settings, an empty value and any unrecognised text all fall back to Api.
    ''' </summary>
    Public Function GetConfiguredSendMethod(settings As WhatsAppSettings) As WhatsAppSendMethod
        If settings Is Nothing Then Return WhatsAppSendMethod.Api

        Select Case If(settings.SendMethod, "").Trim().ToLowerInvariant()
            Case "lamma"
                Return WhatsAppSendMethod.Lamma
            Case "web", "whatsappweb"
                Return WhatsAppSendMethod.Web
            Case "link", "direct", "url", "directlink", "desktop", "whatsappdesktop"
                Return WhatsAppSendMethod.DirectLink
            Case Else
                Return WhatsAppSendMethod.Api
        End Select
    End Function

    ''' <summary>
    ''' Only the exact value 1 (after trimming) turns background loading on. Any other text, a
    ''' missing key, or a read error gives False.
    ''' </summary>
    Public Function IsWebBackgroundLoadEnabled() As Boolean
        Try
            Return ReadIniValue("WhatsApp", "WebBackgroundLoad", "0").Trim() = "1"
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Out-of-range values become 2, not the nearest bound. So -1 and 5 both become 2, while 0, 1
    ''' and 2 pass through unchanged.
    ''' </summary>
    Public Function NormalizeAutoSendMode(value As Integer) As Integer
        If value < 0 OrElse value > 2 Then Return 2
        Return value
    End Function

    ''' <summary>
    ''' Blocks the calling thread until the async status check finishes. Any exception, including a
    ''' missing INI, is reported as not ready.
    ''' </summary>
    Public Function IsSessionReadyForSend() As Boolean
        Try
            Return IsSessionReadyForSendAsync().GetAwaiter().GetResult()
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs the async welcome send on the thread pool and blocks until it finishes. Errors are
    ''' shown in a message box and reported as False: missing settings, a customer not found, an
    ''' empty number, or API failures. A guard refusal does not reach this catch, because the async
    ''' method turns it into True.
    ''' </summary>
    Public Function SendWelcomeWhatsAppAfterSave(customerCode As String) As Boolean
        Try
            Return Task.Run(Function() SendWelcomeWhatsAppAfterSaveAsync(customerCode)).GetAwaiter().GetResult()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "WhatsApp Debug", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same blocking pattern as the welcome wrapper, for the post-sale message. Guard refusals come
    ''' back as True, and every other exception is shown and returned as False.
    ''' </summary>
    Public Function SendSaleWhatsAppAfterSave(customerCode As String, invoiceNo As String, netTotal As Decimal, Optional responsibleUserName As String = "") As Boolean
        Try
            Return Task.Run(Function() SendSaleWhatsAppAfterSaveAsync(customerCode, invoiceNo, netTotal, responsibleUserName)).GetAwaiter().GetResult()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "WhatsApp Debug", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Only builds text; nothing is sent. The item lines are joined with CRLF, and itemCount is
    ''' printed as given without checking it against the lines. The shop name costs one database
    ''' query per call.
    ''' </summary>
    Public Function BuildSupplierOrderMessage(supplierName As String, itemLines As IEnumerable(Of String), itemCount As Integer) As String
        Return "*طلب أصناف من " & GetConfiguredShopName() & "*" & vbCrLf &
               "*المورد* : " & supplierName & vbCrLf &
               "*التاريخ* : " & Date.Now.ToString("dd/MM/yyyy HH:mm:ss") & vbCrLf &
               "=======================" & vbCrLf &
               String.Join(vbCrLf, itemLines) & vbCrLf &
               "=======================" & vbCrLf &
               "*عدد الأصناف* : " & itemCount.ToString()
    End Function

    ''' <summary>
    ''' Uses the async method's default kind, which SendGuardedAsync sends without the opt-out
    ''' footer. Unlike the welcome and sale paths, a guard refusal is not caught downstream. It
    ''' arrives here as an exception, is shown, and returns False.
    ''' </summary>
    Public Function SendCustomMessage(recipientMobile As String, message As String) As Boolean
        Try
            Return Task.Run(Function() SendCustomMessageAsync(recipientMobile, message)).GetAwaiter().GetResult()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "WhatsApp Debug", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The caption is stored as the method label in every WhatsAppGuard.RecordSend entry, so it
    ''' must follow the same mapping as GetConfiguredSendMethod.
    ''' </summary>
    Private Function SendMethodCaption(settings As WhatsAppSettings) As String
        Select Case GetConfiguredSendMethod(settings)
            Case WhatsAppSendMethod.Lamma : Return "لمّة"
            Case WhatsAppSendMethod.Web : Return "واتساب ويب"
            Case WhatsAppSendMethod.DirectLink
                Return "واتساب ديسكتوب"
            Case Else
                Return "واتساب API"
        End Select
    End Function

    ''' <summary>
    ''' Called at the start of every send, so it always reflects the current files. Without the INI,
    ''' an active Lamma configuration alone supplies all settings (both auto-send modes set to 2);
    ''' otherwise the method throws. With the INI, values are read from the WhatsApp section. If
    ''' Lamma is active, it overrides the method, URL, key and session, but MobileNo and the modes
    ''' still come from the INI.
    ''' </summary>
    Public Function LoadWhatsAppSettingsFromIni() As WhatsAppSettings

        Dim lammaCfg As LammaClient.LammaConfig = LammaClient.TryLoadConfig()
        ' Lamma counts as active only when all three hold: a configuration loaded, it is enabled,
        ' and it has a key.
        Dim lammaActive As Boolean = lammaCfg IsNot Nothing AndAlso lammaCfg.Enabled AndAlso lammaCfg.HasKey

        If Not File.Exists(iniPath) Then
            If lammaActive Then
                Return New WhatsAppSettings With {
                    .BaseUrl = lammaCfg.BaseUrl,
                    .ApiKey = lammaCfg.ApiKey,
                    .SessionId = lammaCfg.ChannelId,
                    .MobileNo = lammaCfg.ChannelPhone,
                    .Code = "",
                    .SendMethod = "Lamma",
                    .AfterSaleMode = 2,
                    .AfterCustomerSaveMode = 2,
                    .CountryCode = "20",
                    .ContentType = "string"
                }
            End If

            ' This message reaches the user through the wrappers' message box.
            Throw New Exception("WhatsAppSettings.ini not found next to exe")
        End If

        ' Val reads only the leading numeric part, so "1x" gives 1 and non-numeric text gives 0
        ' before NormalizeAutoSendMode runs.
        Dim settings As New WhatsAppSettings With {
            .BaseUrl = ReadIniValue("WhatsApp", "ApiUrl"),
            .ApiKey = ReadIniValue("WhatsApp", "ApiKey"),
            .SessionId = ReadIniValue("WhatsApp", "SessionId"),
            .MobileNo = ReadIniValue("WhatsApp", "MobileNo"),
            .Code = ReadIniValue("WhatsApp", "Code", ""),
            .SendMethod = ReadIniValue("WhatsApp", "SendMethod", "Api"),
            .AfterSaleMode = NormalizeAutoSendMode(CInt(Val(ReadIniValue("WhatsApp", "AfterSaleMode", "2")))),
            .AfterCustomerSaveMode = NormalizeAutoSendMode(CInt(Val(ReadIniValue("WhatsApp", "AfterCustomerSaveMode", "2")))),
            .CountryCode = "20",
            .ContentType = "string"
        }

        ' The API path needs a base URL, so a blank ApiUrl entry falls back to the built-in
        ' endpoint.
        If String.IsNullOrWhiteSpace(settings.BaseUrl) Then
            settings.BaseUrl = "https://backendapi.wpsenderx.com/api"
        End If

        ' Overrides only the fields the Lamma client uses; Code, MobileNo and the auto-send modes
        ' stay as read from the INI.
        If lammaActive Then
            settings.SendMethod = "Lamma"
            settings.BaseUrl = lammaCfg.BaseUrl
            settings.ApiKey = lammaCfg.ApiKey
            settings.SessionId = lammaCfg.ChannelId
        ElseIf String.Equals(settings.SendMethod, "Lamma", StringComparison.OrdinalIgnoreCase) Then
            settings.SendMethod = "Api"
        End If

        Return settings

    End Function

    ''' <summary>
    ''' Minimal INI parser. It reads the whole file on each call and matches section and key names
    ''' case-insensitively. The first matching key in the section wins, so later duplicates are
    ''' ignored. Lines starting with ';' are comments, values are trimmed, and quotes are kept as
    ''' literal text. A missing file or key returns defaultValue. Lines before any [section] header
    ''' belong to an empty section name.
    ''' </summary>
    Private Function ReadIniValue(section As String, key As String, Optional defaultValue As String = "") As String

        If Not File.Exists(iniPath) Then
            Return defaultValue
        End If

        Dim lines = File.ReadAllLines(iniPath, System.Text.Encoding.UTF8)
        Dim currentSection As String = ""

        For Each line In lines

            Dim trimmed = line.Trim()

            If trimmed = "" Then Continue For
            If trimmed.StartsWith(";") Then Continue For

            ' A header line replaces the current section even if the same section appeared
            ' earlier, so keys from repeated sections are still found.
            If trimmed.StartsWith("[") AndAlso trimmed.EndsWith("]") Then
                currentSection = trimmed.Substring(1, trimmed.Length - 2).Trim()
                Continue For
            End If

            If Not String.Equals(currentSection, section, StringComparison.OrdinalIgnoreCase) Then Continue For

            ' The line is split at the first '=', so values may themselves contain '='. For
            ' example, "ApiUrl = a=b" yields key ApiUrl and value "a=b".
            Dim pos = trimmed.IndexOf("="c)

            If pos > -1 Then

                Dim k = trimmed.Substring(0, pos).Trim()
                Dim v = trimmed.Substring(pos + 1).Trim()

                If String.Equals(k, key, StringComparison.OrdinalIgnoreCase) Then
                    Return v
                End If

            End If

        Next

        Return defaultValue

    End Function

    ''' <summary>
    ''' A present but empty file returns an empty string. BuildWelcomeMessageFromTemplate then
    ''' replaces it with its own default text, so a blank message is never sent.
    ''' </summary>
    Public Function ReadMessageTemplate() As String

        If Not File.Exists(templatePath) Then
            Return "نتشرف بخدمتك ونسعد بزيارتك دائمًا."
        End If

        Dim text = File.ReadAllText(templatePath, Encoding.UTF8)
        Return If(text, "").Trim()

    End Function

    ''' <summary>
    ''' An empty result makes BuildRichSaleMessage use its built-in layout rather than send a blank
    ''' message.
    ''' </summary>
    Public Function ReadSaleMessageTemplate() As String

        If Not File.Exists(saleTemplatePath) Then
            Return ""
        End If

        Dim text = File.ReadAllText(saleTemplatePath, Encoding.UTF8)
        Return If(text, "").Trim()

    End Function

    ''' <summary>
    ''' Fixed layout. The greeting appears only when a name is given, the customer code lines always
    ''' appear, and the template is appended when non-blank. The final Trim removes the trailing
    ''' newline left by AppendLine.
    ''' </summary>
    Public Function BuildWelcomeMessage(custCode As String, template As String, custName As String) As String

        If custCode Is Nothing Then custCode = ""
        If template Is Nothing Then template = ""
        If custName Is Nothing Then custName = ""

        Dim sb As New StringBuilder()
        If custName.Trim() <> "" Then
            sb.AppendLine("أهلاً " & custName)
        End If
        sb.AppendLine("كود حضرتك عندنا:")
        sb.AppendLine(custCode)
        If template.Trim() <> "" Then
            sb.AppendLine(template)
        End If
        Return sb.ToString().Trim()

    End Function

    ''' <summary>
    ''' The total uses the format 0.##, so 150.50 prints as 150.5 and 150 prints as 150, with the
    ''' current culture's decimal separator. A blank template is replaced by a fixed closing line.
    ''' </summary>
    Public Function BuildSaleMessage(invoiceNo As String, netTotal As Decimal, custName As String, template As String) As String
        Dim sb As New StringBuilder()
        If Not String.IsNullOrWhiteSpace(custName) Then
            sb.AppendLine("أهلاً " & custName.Trim())
        End If
        sb.AppendLine("شكراً لشرائك من عندنا")
        If Not String.IsNullOrWhiteSpace(invoiceNo) Then
            sb.AppendLine("رقم الفاتورة: " & invoiceNo.Trim())
        End If
        sb.AppendLine("إجمالي الفاتورة: " & netTotal.ToString("0.##"))
        If Not String.IsNullOrWhiteSpace(template) Then
            sb.AppendLine(template.Trim())
        Else
            sb.AppendLine("نتشرف بخدمتك ونسعد بزيارتك مرة أخرى.")
        End If
        Return sb.ToString().Trim()
    End Function

    ''' <summary>
    ''' Fills {customerName}, {customerId} and {shopName}. Any {invoiceId} or {total} in a custom
    ''' welcome template becomes empty, because those arguments are passed as blanks.
    ''' </summary>
    Public Function BuildWelcomeMessageFromTemplate(custCode As String, template As String, custName As String) As String
        Dim text As String = template
        If String.IsNullOrWhiteSpace(text) Then
            text = "أهلا وسهلا يا {customerName}" & vbCrLf &
                   "كود حضرتك عندنا: {customerId}" & vbCrLf &
                   "شكرا لزيارتك لنا في {shopName}"
        End If

        Return ApplyTemplate(text, custCode, custName, "", "", GetConfiguredShopName()).Trim()
    End Function

    ''' <summary>
    ''' {customerId} is passed blank here, and the total uses format 0.## like BuildSaleMessage.
    ''' </summary>
    Public Function BuildSaleMessageFromTemplate(invoiceNo As String, netTotal As Decimal, custName As String, template As String) As String
        Dim text As String = template
        If String.IsNullOrWhiteSpace(text) Then
            text = "أهلا وسهلا {customerName}" & vbCrLf &
                   "تم تسجيل فاتورتك رقم {invoiceId}" & vbCrLf &
                   "إجمالي الفاتورة: {total}" & vbCrLf &
                   "شكرا لزيارتك لنا في {shopName}"
        End If

        Return ApplyTemplate(text, "", custName, invoiceNo, netTotal.ToString("0.##"), GetConfiguredShopName()).Trim()
    End Function

    ''' <summary>
    ''' Loads invoice data before choosing a template, so even a custom template can use the invoice
    ''' placeholders. A blank template, or one that matches the older built-in layout, is replaced
    ''' by the current layout. The current layout adds discount, extra charges, net total,
    ''' responsible user and receipt footer. Any other custom template is used unchanged.
    ''' </summary>
    Private Function BuildRichSaleMessage(invoiceNo As String, netTotal As Decimal, custName As String, template As String, responsibleUserName As String) As String
        Dim invoiceData As InvoiceWhatsAppData = LoadInvoiceWhatsAppData(invoiceNo, netTotal)
        Dim text As String = template
        Dim legacyRichTemplate As String =
            "*مرحبا بكم فى {shopName}*" & vbCrLf &
            "*تم إستلام الطلب وهو الأن فى مرحلة التجهيز*" & vbCrLf &
            "*رقم الفاتورة* : {invoiceId}" & vbCrLf &
            "*التاريخ* : {invoiceDate}" & vbCrLf &
            "=======================" & vbCrLf &
            "{items}" & vbCrLf &
            "=======================" & vbCrLf &
            "*الإجمالى قبل الخدمة* : {subTotal}" & vbCrLf &
            "*خدمة التوصيل* : {deliveryCharge}" & vbCrLf &
            "*الإجمالى* : {grandTotal}"

        ' The comparison ignores case, outer whitespace and CR/LF differences, so a saved copy of
        ' the old default is still recognised after an editor changes its line endings.
        If String.IsNullOrWhiteSpace(text) OrElse
           String.Equals(NormalizeTemplateForComparison(text), NormalizeTemplateForComparison(legacyRichTemplate), StringComparison.OrdinalIgnoreCase) Then
            text =
                "*مرحبا بكم فى {shopName}*" & vbCrLf &
                "*تم إستلام الطلب وهو الأن فى مرحلة التجهيز*" & vbCrLf &
                "*رقم الفاتورة* : {invoiceId}" & vbCrLf &
                "*التاريخ* : {invoiceDate}" & vbCrLf &
                "=======================" & vbCrLf &
                "{items}" & vbCrLf &
                "=======================" & vbCrLf &
                "*الإجمالى* : {subTotal}" & vbCrLf &
                "*الخصم* : {discountTotal}" & vbCrLf &
                "*مصاريف إضافية* : {extraCharges}" & vbCrLf &
                "*الصافى* : {netTotal}" & vbCrLf &
                "*المسئول* : {salesUser}" & vbCrLf &
                "{receiptFooter}"
        End If

        Return ApplySaleTemplate(text, custName, invoiceNo, invoiceData, netTotal, responsibleUserName).Trim()
    End Function


    ''' <summary>
    ''' Converts CRLF and lone CR to LF, then trims. Spacing inside lines is left as it is, so an
    ''' extra space still counts as a different template.
    ''' </summary>
    Private Function NormalizeTemplateForComparison(value As String) As String
        Return If(value, "").
            Replace(vbCrLf, vbLf).
            Replace(vbCr, vbLf).
            Trim()
    End Function
    ''' <summary>
    ''' Fills the template in two passes. ApplyTemplate handles the generic placeholders first, then
    ''' this method handles the invoice-specific ones. {total}, {netTotal} and {grandTotal} all
    ''' receive the same grand total, formatted 0.00.
    ''' </summary>
    Private Function ApplySaleTemplate(template As String, customerName As String, invoiceNo As String,
                                       invoiceData As InvoiceWhatsAppData, fallbackGrandTotal As Decimal,
                                       responsibleUserName As String) As String
        ' Without invoice data, every field is zero except GrandTotal, so only totals and names
        ' render meaningfully.
        If invoiceData Is Nothing Then
            invoiceData = New InvoiceWhatsAppData With {.GrandTotal = fallbackGrandTotal}
        End If

        ' When the loaded grand total is zero or negative, the caller's total is used. A missing
        ' subtotal is then taken as grand total minus delivery, floored at zero. For example,
        ' grand 100 and delivery 15 give subtotal 85.
        Dim grandTotal As Decimal = If(invoiceData.GrandTotal > 0D, invoiceData.GrandTotal, fallbackGrandTotal)
        Dim subTotal As Decimal = invoiceData.SubTotal
        If subTotal <= 0D Then subTotal = Math.Max(0D, grandTotal - invoiceData.DeliveryCharge)

        ' responsibleUserName is trimmed directly, so it must not be Nothing; the optional
        ' parameters upstream default it to an empty string. The name passed by the caller takes
        ' precedence over the EmployeeSerial read from the invoice.
        Dim salesUserName As String = responsibleUserName.Trim()
        If salesUserName = "" Then salesUserName = invoiceData.SalesUserName.Trim()

        ' The same persisted receipt ending used for printed receipts, with an empty default when
        ' none is stored.
        Dim receiptFooter As String = CompanySettingsHelper.GetPersistedReceiptEndingText("")
        Dim invoiceDateText As String = ""
        ' Without a stored invoice date, {invoiceDate} renders as empty text. Otherwise it uses
        ' day/month/year with a 24-hour time.
        If invoiceData.InvoiceDate.HasValue Then
            invoiceDateText = invoiceData.InvoiceDate.Value.ToString("dd/MM/yyyy HH:mm:ss")
        End If

        Dim renderedMessage As String =
            ApplyTemplate(template, "", customerName, invoiceNo, grandTotal.ToString("0.00"), GetConfiguredShopName())
        renderedMessage = renderedMessage.Replace("{invoiceDate}", invoiceDateText)
        renderedMessage = renderedMessage.Replace("{items}", BuildInvoiceItemsText(invoiceData.Items))
        renderedMessage = renderedMessage.Replace("{subTotal}", subTotal.ToString("0.00"))
        renderedMessage = renderedMessage.Replace("{discountTotal}", invoiceData.DiscountTotal.ToString("0.00"))
        renderedMessage = renderedMessage.Replace("{extraCharges}", invoiceData.ExtraCharges.ToString("0.00"))
        renderedMessage = renderedMessage.Replace("{netTotal}", grandTotal.ToString("0.00"))
        renderedMessage = renderedMessage.Replace("{salesUser}", salesUserName)
        renderedMessage = renderedMessage.Replace("{receiptFooter}", receiptFooter)
        renderedMessage = renderedMessage.Replace("{deliveryCharge}", invoiceData.DeliveryCharge.ToString("0.00"))
        renderedMessage = renderedMessage.Replace("{grandTotal}", grandTotal.ToString("0.00"))
        Return renderedMessage
    End Function

    ''' <summary>
    ''' Runs two queries on one connection, the invoice header and then its lines, and then derives
    ''' missing totals. Any database error is swallowed, so the result keeps whatever was read
    ''' before the failure plus the fallback total. A blank invoice number skips the database
    ''' entirely.
    ''' </summary>
    Private Function LoadInvoiceWhatsAppData(invoiceNo As String, fallbackGrandTotal As Decimal) As InvoiceWhatsAppData
        Dim result As New InvoiceWhatsAppData With {.GrandTotal = fallbackGrandTotal}
        If String.IsNullOrWhiteSpace(invoiceNo) Then Return result

        Try
            Using connection As New SqlConnection(SqlAppLogin.WithAppLogin(My.Settings.DBConnectionString))
                connection.Open()

                ' Lines are ordered by IP_ID when that column exists and by product then invoice
                ' id otherwise, so the printed order is stable on either schema.
                Dim itemSortSql As String = If(WhatsAppTableHasColumn(connection, "Invoice_Product", "IP_ID"), "ip.IP_ID", "ip.ProductID, ip.InvoiceID")

                ' ISNULL makes every numeric column non-null, so Convert.ToDecimal never receives
                ' DBNull. TOP 1 takes a single header row even if the invoice number repeats.
                Using cmd As New SqlCommand(
                    "SELECT TOP 1 InvoiceDate, ISNULL(GrandTotal,0), ISNULL(ExtraCharges,0), ISNULL(InvoiceDiscountAmount,0), ISNULL(EmployeeSerial,N'') " &
                    "FROM dbo.InvoiceInfo WHERE InvoiceNo=@InvoiceNo", connection)
                    cmd.Parameters.AddWithValue("@InvoiceNo", invoiceNo.Trim())
                    Using reader As SqlDataReader = cmd.ExecuteReader()
                        If reader.Read() Then
                            If Not reader.IsDBNull(0) Then result.InvoiceDate = reader.GetDateTime(0)
                            result.GrandTotal = Convert.ToDecimal(reader.GetValue(1))
                            result.DeliveryCharge = Convert.ToDecimal(reader.GetValue(2))
                            result.ExtraCharges = Convert.ToDecimal(reader.GetValue(2))
                            result.DiscountTotal = Convert.ToDecimal(reader.GetValue(3))
                            ' EmployeeSerial is stored as the sales user name and is used only
                            ' when the caller gives no responsible user.
                            result.SalesUserName = If(reader.IsDBNull(4), "", Convert.ToString(reader.GetValue(4)).Trim())
                        End If
                    End Using
                End Using

                ' DisplayQty converts base-unit quantity into the sold unit. For example, Qty 12
                ' with UnitQty 6 prints 2, while a zero or null UnitQty keeps Qty. The inner joins
                ' drop any line whose product or invoice row is missing.
                Using cmd As New SqlCommand(
                    "SELECT CASE WHEN ISNULL(ip.UnitQty, 0) > 0 THEN ip.Qty / ip.UnitQty ELSE ip.Qty END AS DisplayQty, " &
                    "RTRIM(ISNULL(p.ProductName, N'')) AS ProductName, " &
                    "RTRIM(ISNULL(ip.UnitName, N'')) AS UnitName, " &
                    "ISNULL(ip.TotalAmount, 0) AS LineTotal " &
                    "FROM dbo.Invoice_Product ip " &
                    "INNER JOIN dbo.Product p ON p.PID = ip.ProductID " &
                    "INNER JOIN dbo.InvoiceInfo ii ON ii.Inv_ID = ip.InvoiceID " &
                    "WHERE ii.InvoiceNo=@InvoiceNo ORDER BY " & itemSortSql, connection)
                    cmd.Parameters.AddWithValue("@InvoiceNo", invoiceNo.Trim())
                    Using reader As SqlDataReader = cmd.ExecuteReader()
                        While reader.Read()
                            Dim item As New InvoiceWhatsAppItem With {
                            .Quantity = Convert.ToDecimal(reader.GetValue(0)),
                            .ProductName = If(reader.IsDBNull(1), "", reader.GetString(1).Trim()),
                            .UnitName = If(reader.IsDBNull(2), "", reader.GetString(2).Trim()),
                            .LineTotal = Convert.ToDecimal(reader.GetValue(3))
                            }
                            result.Items.Add(item)
                        End While
                    End Using
                End Using
            End Using
        Catch
        End Try

        ' A subtotal from the lines overrides nothing stored, since the header query does not read
        ' one. For example, lines of 40 and 60 give a subtotal of 100.
        If result.Items.Count > 0 Then
            result.SubTotal = result.Items.Sum(Function(item) item.LineTotal)
        End If

        ' With no lines, the subtotal is worked back from the header. For example, grand 90,
        ' extras 10 and discount 20 give 90 - 10 + 20 = 100.
        If result.SubTotal <= 0D AndAlso result.GrandTotal > 0D Then
            result.SubTotal = Math.Max(0D, result.GrandTotal - result.ExtraCharges + result.DiscountTotal)
        End If

        ' The reverse derivation applies when the header total is missing. For example, subtotal
        ' 100, discount 20 and extras 10 give 90.
        If result.GrandTotal <= 0D Then
            result.GrandTotal = result.SubTotal - result.DiscountTotal + result.ExtraCharges
        End If

        ' Last resort: if the derivation still gives zero or less, the total passed by the caller
        ' is used.
        If result.GrandTotal <= 0D Then
            result.GrandTotal = fallbackGrandTotal
        End If


        Return result
    End Function

    ''' <summary>
    ''' Checks, via COL_LENGTH, that both columns needed to link log rows to customers and invoices
    ''' exist. Any query error counts as False. Callers embed the log-based SQL fragments only when
    ''' this returns True.
    ''' </summary>
    Public Function SendLogHasLinks(connection As SqlConnection) As Boolean
        Try
            Using cmd As New SqlCommand(
                "SELECT CASE WHEN COL_LENGTH('dbo.WhatsAppSendLog','InvoiceNo') IS NOT NULL AND COL_LENGTH('dbo.WhatsAppSendLog','CustomerCode') IS NOT NULL THEN 1 ELSE 0 END",
                connection)
                Return Convert.ToInt32(cmd.ExecuteScalar()) = 1
            End Using
        Catch
            Return False
        End Try
    End Function

    ' إجمالى الرسائل = العداد القديم + السجل الجديد (بدون ازدواج عند التشغيل).
    Public Function CustomerSendCountSql(customerExpr As String, legacyCountExpr As String) As String
        ' customerExpr and legacyCountExpr are inserted verbatim into the query text, so they must
        ' be SQL expressions such as c.CustomerID. Only log rows with result sent and the
        ' new-customer kind are counted.
        Return "(" & legacyCountExpr & " + (SELECT COUNT(1) FROM dbo.WhatsAppSendLog wl WHERE wl.CustomerCode = " &
               customerExpr & " AND wl.Result = N'sent' AND wl.Kind = N'عميل جديد'))"
    End Function

    ' آخر إرسال = الأحدث بين الحقل القديم (قد يكون فارغاً بعد التشغيل) وآخر سجل.
    Public Function CustomerLastSentSql(customerExpr As String, legacyLastExpr As String) As String
        ' MAX returns NULL when the customer has no matching log rows, and NewerDateSql then falls
        ' back to the legacy value.
        Dim logMax As String =
            "(SELECT MAX(wl.SentAt) FROM dbo.WhatsAppSendLog wl WHERE wl.CustomerCode = " &
            customerExpr & " AND wl.Result = N'sent' AND wl.Kind = N'عميل جديد')"
        Return NewerDateSql(legacyLastExpr, logMax)
    End Function

    ' مثل العميل، لكن بمفتاح الفاتورة.
    Public Function InvoiceSendCountSql(invoiceExpr As String, legacyCountExpr As String) As String
        ' Unlike the customer count, this counts every sent log row for the invoice regardless of
        ' kind.
        Return "(" & legacyCountExpr & " + (SELECT COUNT(1) FROM dbo.WhatsAppSendLog wl WHERE wl.InvoiceNo = " &
               invoiceExpr & " AND wl.Result = N'sent'))"
    End Function

    ''' <summary>
    ''' Same NULL behaviour as CustomerLastSentSql, keyed by invoice number and counting sent rows
    ''' of any kind.
    ''' </summary>
    Public Function InvoiceLastSentSql(invoiceExpr As String, legacyLastExpr As String) As String
        Dim logMax As String =
            "(SELECT MAX(wl.SentAt) FROM dbo.WhatsAppSendLog wl WHERE wl.InvoiceNo = " &
            invoiceExpr & " AND wl.Result = N'sent')"
        Return NewerDateSql(legacyLastExpr, logMax)
    End Function

    ''' <summary>
    ''' Builds a two-row derived table and takes MAX. Because MAX ignores NULLs, whichever date
    ''' exists wins, and the result is NULL only when both are NULL.
    ''' </summary>
    Private Function NewerDateSql(a As String, b As String) As String
        Return "(SELECT MAX(d) FROM (VALUES (" & a & "), (" & b & ")) AS v(d))"
    End Function

    ''' <summary>
    ''' Looks up INFORMATION_SCHEMA by table and column name without a schema filter, so a
    ''' same-named table in any schema counts. Blank arguments, a null connection and query errors
    ''' all give False.
    ''' </summary>
    Private Function WhatsAppTableHasColumn(connection As SqlConnection, tableName As String, columnName As String) As Boolean
        If connection Is Nothing OrElse String.IsNullOrWhiteSpace(tableName) OrElse String.IsNullOrWhiteSpace(columnName) Then Return False
        Try
            Using cmd As New SqlCommand("SELECT COUNT(1) FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME=@TableName AND COLUMN_NAME=@ColumnName", connection)
                cmd.Parameters.AddWithValue("@TableName", tableName.Trim())
                cmd.Parameters.AddWithValue("@ColumnName", columnName.Trim())
                Return Convert.ToInt32(cmd.ExecuteScalar()) > 0
            End Using
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Produces one line per item. For example, quantity 2, unit "box", name "Tea" and total 30
    ''' give "*(2.00 box)* Tea = *30.00*", where the asterisks are WhatsApp bold markers. Null items
    ''' are skipped, a blank name becomes a generic word, and an empty list gives an empty string.
    ''' </summary>
    Private Function BuildInvoiceItemsText(items As IEnumerable(Of InvoiceWhatsAppItem)) As String
        If items Is Nothing Then Return ""

        Dim lines As New List(Of String)()
        For Each item In items
            If item Is Nothing Then Continue For
            Dim productText As String = If(item.ProductName, "").Trim()
            If productText = "" Then productText = "صنف"
            Dim quantityText As String = item.Quantity.ToString("0.00")
            If Not String.IsNullOrWhiteSpace(item.UnitName) Then quantityText &= " " & item.UnitName.Trim()
            lines.Add("*(" & quantityText & ")* " & productText & " = *" & item.LineTotal.ToString("0.00") & "*")
        Next

        Return String.Join(vbCrLf, lines.ToArray())
    End Function

    ''' <summary>
    ''' Replaces every occurrence of each placeholder with ordinal matching and treats null
    ''' arguments as empty. Unknown placeholders are left intact, which ApplySaleTemplate relies on
    ''' for its second pass.
    ''' </summary>
    Public Function ApplyTemplate(template As String, customerId As String, customerName As String, invoiceId As String, total As String, shopName As String) As String
        Dim s As String = If(template, "")
        s = s.Replace("{customerId}", If(customerId, "").Trim())
        s = s.Replace("{customerName}", If(customerName, "").Trim())
        s = s.Replace("{invoiceId}", If(invoiceId, "").Trim())
        s = s.Replace("{total}", If(total, "").Trim())
        s = s.Replace("{shopName}", If(shopName, "").Trim())
        Return s
    End Function

    ''' <summary>
    ''' Opens its own connection and reads the first Company row by ID. A null value or any error
    ''' returns an empty string, so templates simply lose the shop name.
    ''' </summary>
    Private Function GetConfiguredShopName() As String
        Try
            Using con As New SqlConnection(SqlAppLogin.WithAppLogin(My.Settings.DBConnectionString))
                con.Open()
                Using cmd As New SqlCommand("SELECT TOP 1 RTRIM(companyName) FROM Company ORDER BY ID", con)
                    Dim value = cmd.ExecuteScalar()
                    If value IsNot Nothing AndAlso value IsNot DBNull.Value Then
                        Return value.ToString().Trim()
                    End If
                End Using
            End Using
        Catch
        End Try

        Return ""
    End Function

    ''' <summary>
    ''' Creates a new client on each call; callers dispose it with Using. It sends the key in the
    ''' X-API-Key header and asks for JSON responses.
    ''' </summary>
    Private Function CreateApiClient(apiKey As String) As HttpClient

        Dim client As New HttpClient()

        client.DefaultRequestHeaders.Clear()
        client.DefaultRequestHeaders.Add("X-API-Key", apiKey)
        client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))

        Return client

    End Function

    ''' <summary>
    ''' Prefers whichever number has exactly 11 digits once non-digits are stripped, checking the
    ''' first before the second. The returned value keeps its original formatting: "010-1234-5678"
    ''' has 11 digits and comes back with its dashes. If neither qualifies, the first number is
    ''' returned trimmed.
    ''' </summary>
    Public Function CustomerWhatsAppNumber(contactNo As String, contactNo2 As String) As String

        Dim digits = Function(s As String) New String((If(s, "")).Where(AddressOf Char.IsDigit).ToArray())
        If digits(contactNo).Length = 11 Then Return contactNo.Trim()
        If digits(contactNo2).Length = 11 Then Return contactNo2.Trim()
        Return (If(contactNo, "")).Trim()

    End Function

    ''' <summary>
    ''' The ByRef outputs are assigned only when a row is found; otherwise they keep the caller's
    ''' values and the method returns False. There is no Try here, so connection and query errors
    ''' propagate to the calling send path.
    ''' </summary>
    Public Function LoadCustomerDataFromDb(customerCode As String,
                                           ByRef custId As String,
                                           ByRef mobile As String,
                                           ByRef custName As String) As Boolean

        Using con As New SqlConnection(SqlAppLogin.WithAppLogin(My.Settings.DBConnectionString))

            con.Open()

            Dim sql =
"SELECT CustomerID, [Name], ContactNo, ContactNo2 FROM Customer WHERE CustomerID=@cid"

            Using cmd As New SqlCommand(sql, con)

                cmd.Parameters.AddWithValue("@cid", customerCode)

                Using r = cmd.ExecuteReader()

                    If r.Read() Then

                        ' DBNull is not Nothing, so the If passes it through, but its ToString
                        ' gives an empty string, so a null column still becomes "".
                        custId = (If(r("CustomerID"), "")).ToString()

                        custName = (If(r("Name"), "")).ToString()

                        mobile = CustomerWhatsAppNumber(r("ContactNo").ToString(), r("ContactNo2").ToString())

                        Return True

                    End If

                End Using

            End Using

        End Using

        Return False

    End Function

    ''' <summary>
    ''' Resets both outputs first, so a False result always leaves zero and Nothing. The query
    ''' adapts to the schema: missing legacy columns become constants. When the send log has link
    ''' columns, the legacy values are combined with the log through the SQL fragment builders. Any
    ''' error gives False.
    ''' </summary>
    Public Function GetCustomerWhatsAppTracking(customerCode As String,
                                                ByRef sendCount As Integer,
                                                ByRef lastSentAt As Date?) As Boolean
        sendCount = 0
        lastSentAt = Nothing
        If String.IsNullOrWhiteSpace(customerCode) Then Return False

        Try
            Using con As New SqlConnection(SqlAppLogin.WithAppLogin(My.Settings.DBConnectionString))
                con.Open()

                Dim hasCount As Boolean = WhatsAppTableHasColumn(con, "Customer", "WhatsAppSendCount")
                Dim hasLast As Boolean = WhatsAppTableHasColumn(con, "Customer", "WhatsAppLastSentAt")
                Dim countExpr As String = If(hasCount, "ISNULL(c.WhatsAppSendCount, 0)", "0")
                Dim lastExpr As String = If(hasLast, "c.WhatsAppLastSentAt", "CAST(NULL AS DATETIME)")

                ' إجمالى الرسائل = العداد القديم + السجل الجديد (بدون ازدواج عند التشغيل)
                Dim selCount As String = countExpr
                Dim selLast As String = lastExpr
                If SendLogHasLinks(con) Then
                    selCount = CustomerSendCountSql("c.CustomerID", countExpr)
                    selLast = CustomerLastSentSql("c.CustomerID", lastExpr)
                End If

                Dim sql As String =
                    "SELECT TOP 1 " & selCount & ", " & selLast &
                    " FROM dbo.Customer c WHERE c.CustomerID=@CustomerID ORDER BY c.ID DESC"
                Using cmd As New SqlCommand(sql, con)
                    cmd.Parameters.AddWithValue("@CustomerID", customerCode.Trim())
                    Using rdr As SqlDataReader = cmd.ExecuteReader()
                        If rdr.Read Then
                            ' Val tolerates any numeric text the combined expression returns.
                            sendCount = CInt(Val(rdr.GetValue(0).ToString))
                            If Not rdr.IsDBNull(1) Then lastSentAt = Convert.ToDateTime(rdr.GetValue(1))
                            Return True
                        End If
                    End Using
                End Using
            End Using
        Catch
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Keeps digits only, strips all leading zeros, then prefixes the country code unless the
    ''' number already starts with it. For example, country 20 and "0101 234 5678" give 1012345678
    ''' and then 201012345678. countryCode must not be Nothing, because StartsWith would throw. A
    ''' non-blank value with no digits returns just the country code.
    ''' </summary>
    Public Function NormalizeNumber(countryCode As String, mobile As String) As String

        If String.IsNullOrWhiteSpace(mobile) Then Return ""

        Dim sbAll As New Text.StringBuilder()
        For Each ch As Char In mobile
            If ch >= "0"c AndAlso ch <= "9"c Then sbAll.Append(ch)
        Next
        Dim num As String = sbAll.ToString()
        While num.StartsWith("0") : num = num.Substring(1) : End While

        If Not num.StartsWith(countryCode) Then
            num = countryCode & num
        End If

        Return num

    End Function

    ''' <summary>
    ''' Accepts the normalized number only if it has 10 to 15 digits, and its local part has at
    ''' least 8 digits, is not all zeros, and is not one repeated digit. For example, country 20 and
    ''' "01111111111" give local part 1111111111, which is rejected as all the same.
    ''' </summary>
    Public Function IsValidWhatsAppNumber(countryCode As String, mobile As String) As Boolean
        Dim num As String = NormalizeNumber(countryCode, mobile)
        If String.IsNullOrWhiteSpace(num) Then Return False

        For Each ch As Char In num
            If ch < "0"c OrElse ch > "9"c Then Return False
        Next

        If num.Length < 10 OrElse num.Length > 15 Then Return False

        Dim cc As String = ""
        If Not String.IsNullOrWhiteSpace(countryCode) Then
            For Each ch As Char In countryCode
                If ch >= "0"c AndAlso ch <= "9"c Then cc &= ch
            Next
        End If

        Dim local As String = num
        ' The country code is taken off only when the number starts with its digit-only form, so
        ' the local-length check measures the subscriber part.
        If cc <> "" AndAlso num.StartsWith(cc, StringComparison.Ordinal) Then
            local = num.Substring(cc.Length)
        End If

        If local.Length < 8 Then Return False
        If local.Trim("0"c).Length = 0 Then Return False

        Dim allSame As Boolean = True
        For i As Integer = 1 To local.Length - 1
            If local(i) <> local(0) Then
                allSame = False
                Exit For
            End If
        Next
        If allSame Then Return False

        Return True
    End Function

    ''' <summary>
    ''' Minimizes whichever window is in front at that moment, which after the Enter keystroke is
    ''' expected to be WhatsApp Desktop. Failures are ignored.
    ''' </summary>
    Private Sub MinimizeForegroundWindow()
        Try
            Dim handle = GetForegroundWindow()
            If handle = IntPtr.Zero Then Return
            ShowWindowAsync(handle, SW_MINIMIZE)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Preference order: the active form if it qualifies, then the most recently opened qualifying
    ''' form, then any visible form (even login or splash), otherwise Nothing.
    ''' </summary>
    Private Function GetPreferredForegroundForm() As Form
        Try
            Dim activeForm As Form = Form.ActiveForm
            If IsForegroundCandidate(activeForm) Then Return activeForm

            If Application.OpenForms Is Nothing OrElse Application.OpenForms.Count = 0 Then Return Nothing

            For i As Integer = Application.OpenForms.Count - 1 To 0 Step -1
                Dim candidate = Application.OpenForms(i)
                If IsForegroundCandidate(candidate) Then Return candidate
            Next

            For i As Integer = Application.OpenForms.Count - 1 To 0 Step -1
                Dim candidate = Application.OpenForms(i)
                If candidate IsNot Nothing AndAlso Not candidate.IsDisposed AndAlso candidate.Visible Then
                    Return candidate
                End If
            Next
        Catch
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Rejects null, disposed and hidden forms, plus any form whose Name contains login or splash
    ''' in any letter case.
    ''' </summary>
    Private Function IsForegroundCandidate(target As Form) As Boolean
        If target Is Nothing OrElse target.IsDisposed OrElse Not target.Visible Then Return False

        Dim name As String = If(target.Name, "").Trim().ToLowerInvariant()
        If name.Contains("login") OrElse name.Contains("splash") Then Return False

        Return True
    End Function

    ''' <summary>
    ''' Restores a minimized form and then brings it forward, activates it and focuses it. From a
    ''' background thread the work is queued with BeginInvoke and this method does not wait for it.
    ''' All errors are ignored.
    ''' </summary>
    Private Sub BringCurrentAppToFront(Optional preferredForm As Form = Nothing)
        Try
            Dim target As Form = preferredForm
            If Not IsForegroundCandidate(target) Then target = GetPreferredForegroundForm()
            If target Is Nothing OrElse target.IsDisposed OrElse Not target.Visible Then Return

            If target.InvokeRequired Then
                target.BeginInvoke(New MethodInvoker(Sub()
                                                         Try
                                                             If target.WindowState = FormWindowState.Minimized Then
                                                                 target.WindowState = FormWindowState.Normal
                                                             End If
                                                             target.BringToFront()
                                                             target.Activate()
                                                             target.Focus()
                                                         Catch
                                                         End Try
                                                     End Sub))
            Else
                If target.WindowState = FormWindowState.Minimized Then
                    target.WindowState = FormWindowState.Normal
                End If
                target.BringToFront()
                target.Activate()
                target.Focus()
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Backslashes are doubled first so the later escapes are not doubled again. CRLF is converted
    ''' before LF so each line break becomes a single \n. Only backslash, double quote and these
    ''' line breaks are converted.
    ''' </summary>
    Public Function EscapeJson(s As String) As String
        If s Is Nothing Then Return ""
        Return s.Replace("\", "\\").Replace("""", "\""").Replace(vbCrLf, "\n").Replace(vbLf, "\n")
    End Function

    ''' <summary>
    ''' Thrown by SendGuardedAsync after it has logged a blocked or deferred send. Deferred tells
    ''' the two states apart, and the welcome and sale paths catch this exception and report True.
    ''' </summary>
    Public Class WhatsAppGuardException
        Inherits Exception

        Public ReadOnly Property Deferred As Boolean

        Public Sub New(reason As String, deferred As Boolean)
            MyBase.New(reason)
            Me.Deferred = deferred
        End Sub
    End Class

    ''' <summary>
    ''' Link and web methods need no session check, so they are always ready. For the API and Lamma,
    ''' the status text must contain "connected" without "disconnect" (so "disconnected" fails), or
    ''' contain the Arabic word for connected. Any error, including missing settings, gives False.
    ''' </summary>
    Public Async Function IsSessionReadyForSendAsync() As Task(Of Boolean)

        Try

            Dim settings As WhatsAppSettings =
                LoadWhatsAppSettingsFromIni()

            Dim sendMethod As WhatsAppSendMethod =
                GetConfiguredSendMethod(settings)

            If sendMethod = WhatsAppSendMethod.DirectLink OrElse sendMethod = WhatsAppSendMethod.Web Then
                Return True
            End If

            Dim sessionStatus As String =
                Await GetSessionStatusAsync(
                    settings
                )

            Dim status As String =
                sessionStatus.ToLower().Trim()

            Return (status.Contains("connected") AndAlso Not status.Contains("disconnect")) _
                OrElse status.Contains("متصل")

        Catch

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Loads settings, the template and the customer, and throws when the customer is missing or
    ''' the normalized number is empty. Unlike the sale path, it does not call IsValidWhatsAppNumber
    ''' first, so any non-empty normalized number goes to the guard.
    ''' </summary>
    Public Async Function SendWelcomeWhatsAppAfterSaveAsync(customerCode As String) As Task(Of Boolean)

        Dim settings = LoadWhatsAppSettingsFromIni()
        Dim template = ReadMessageTemplate()
        Dim custName As String = ""

        Dim custId As String = ""
        Dim mobile As String = ""

        If Not LoadCustomerDataFromDb(customerCode, custId, mobile, custName) Then
            Throw New Exception("تعذر تحميل بيانات العميل من قاعدة البيانات")
        End If

        Dim normalized As String = NormalizeNumber(If(settings.CountryCode, "20"), mobile)
        If String.IsNullOrWhiteSpace(normalized) Then
            Throw New Exception("رقم الموبايل غير صالح")
        End If

        Dim msg As String = BuildWelcomeMessageFromTemplate(customerCode, template, custName)
        Dim sent As Boolean

        Try
            ' A guard refusal is reported to the caller as True, so the customer save is not
            ' treated as a failed send; other exceptions propagate to the wrapper.
            sent = Await SendGuardedAsync(normalized, msg, "عميل جديد",, "", customerCode)
        Catch gex As WhatsAppGuardException
            Return True
        End Try

        Return sent
    End Function

    ''' <summary>
    ''' Validates the number with IsValidWhatsAppNumber before normalizing. It prefers the currency
    ''' receipt text when that data exists and falls back to the rich template. A guard refusal
    ''' returns True, as in the welcome path.
    ''' </summary>
    Public Async Function SendSaleWhatsAppAfterSaveAsync(customerCode As String, invoiceNo As String, netTotal As Decimal, Optional responsibleUserName As String = "") As Task(Of Boolean)
        Dim settings = LoadWhatsAppSettingsFromIni()
        Dim custId As String = ""
        Dim mobile As String = ""
        Dim custName As String = ""

        If Not LoadCustomerDataFromDb(customerCode, custId, mobile, custName) Then
            Throw New Exception("تعذر تحميل بيانات العميل من قاعدة البيانات")
        End If
        If Not IsValidWhatsAppNumber(If(settings.CountryCode, "20"), mobile) Then
            Throw New Exception("رقم موبايل العميل غير صالح")
        End If

        Dim normalized As String = NormalizeNumber(If(settings.CountryCode, "20"), mobile)
        If String.IsNullOrWhiteSpace(normalized) Then
            Throw New Exception("رقم موبايل العميل غير صالح")
        End If

        Dim msg As String = ""
        Try
            ' Any exception, or no receipt data, leaves msg empty, which selects the rich template
            ' fallback below.
            Dim data = CurrencyReceiptHelper.LoadCurrencyReceiptData(SqlAppLogin.WithAppLogin(My.Settings.DBConnectionString), invoiceNo)
            If data IsNot Nothing Then
                msg = CurrencyReceiptHelper.BuildCurrencyReceiptText(
                    data, custName, responsibleUserName, CompanySettingsHelper.GetPersistedReceiptEndingText(""))
            End If
        Catch
            msg = ""
        End Try
        If msg = "" Then
            msg = BuildRichSaleMessage(invoiceNo, netTotal, custName, ReadSaleMessageTemplate(), responsibleUserName)
        End If
        Dim sent As Boolean

        Try
            sent = Await SendGuardedAsync(normalized, msg, "رسالة بيع",, invoiceNo, customerCode)
        Catch gex As WhatsAppGuardException
            Return True
        End Try

        Return sent
    End Function

    ''' <summary>
    ''' The default kind is manual, which SendGuardedAsync sends without the opt-out footer. Guard
    ''' exceptions are not caught here and reach the caller.
    ''' </summary>
    Public Async Function SendCustomMessageAsync(recipientMobile As String, message As String, Optional kind As String = "يدوي") As Task(Of Boolean)
        Dim settings = LoadWhatsAppSettingsFromIni()
        If Not IsValidWhatsAppNumber(If(settings.CountryCode, "20"), recipientMobile) Then
            Throw New Exception("رقم الموبايل غير صالح")
        End If

        Dim normalized As String = NormalizeNumber(If(settings.CountryCode, "20"), recipientMobile)
        If String.IsNullOrWhiteSpace(normalized) Then
            Throw New Exception("رقم الموبايل غير صالح")
        End If

        Return Await SendGuardedAsync(normalized, message, kind)
    End Function

    ''' <summary>
    ''' Central send pipeline. It reloads settings, asks the guard, adds the footer when needed,
    ''' waits for a slot, dispatches, and writes exactly one log entry per attempt. A refused send
    ''' is logged as blocked or deferred and then thrown as WhatsAppGuardException. The logged
    ''' message includes any footer that was added.
    ''' </summary>
    Public Async Function SendGuardedAsync(normalizedRecipient As String,
                                           message As String,
                                           kind As String,
                                           Optional conversationId As Action(Of String) = Nothing,
                                           Optional invoiceNo As String = "",
                                           Optional customerCode As String = "") As Task(Of Boolean)
        Dim settings As WhatsAppSettings = LoadWhatsAppSettingsFromIni()
        Dim methodCaption As String = SendMethodCaption(settings)
        Dim guardDecision = WhatsAppGuard.CheckAllowed(normalizedRecipient, kind)
        If Not guardDecision.Allowed Then
            Dim guardResult As String = If(guardDecision.Deferred, "deferred", "blocked")
            WhatsAppGuard.RecordSend(normalizedRecipient, kind, methodCaption, guardResult, guardDecision.Reason, message, invoiceNo, customerCode)
            Throw New WhatsAppGuardException(guardDecision.Reason, guardDecision.Deferred)
        End If
        ' رسالة الاختبار واليدوية تُرسل بدون تذييل إلغاء الاشتراك.
        If kind <> "اختبار" AndAlso kind <> "يدوي" Then
            message = WhatsAppGuard.WithOptOutFooter(message)
        End If
        ' Awaited before dispatch, so the throttle delay counts against this call and not against
        ' the actual send.
        Await WhatsAppGuard.WaitForSendSlotAsync(kind)
        ' إرسال فعلي — سجّل sent فقط إذا تأكد النجاح.
        Dim success As Boolean
        Try
            ' Lamma is handled here, not in SendConfiguredMessageAsync, so the conversation id can
            ' be passed to the optional callback. Success means the call returned without an
            ' exception.
            If GetConfiguredSendMethod(settings) = WhatsAppSendMethod.Lamma Then
                Dim convId As String = Await LammaClient.SendTextGetConversationAsync(
                    LammaClient.LoadConfig(), normalizedRecipient, message)
                If conversationId IsNot Nothing Then conversationId(convId)
                success = True
            Else
                success = Await SendConfiguredMessageAsync(settings, normalizedRecipient, message)
            End If
            ' success is False only when a non-Lamma method returns False; the log then records
            ' failed with a generic reason.
            WhatsAppGuard.RecordSend(normalizedRecipient, kind, methodCaption,
                                     If(success, "sent", "failed"), If(success, "", "تعذر الإرسال"), message,
                                     invoiceNo, customerCode)
        Catch ex As Exception
            ' Exceptions are logged as failed with their message and then rethrown unchanged, so
            ' the caller still sees the original error.
            WhatsAppGuard.RecordSend(normalizedRecipient, kind, methodCaption, "failed", ex.Message, message, invoiceNo, customerCode)
            Throw
        End Try
        Return success
    End Function

    ''' <summary>
    ''' The link, web and Lamma methods dispatch without validating the API fields. The API path
    ''' requires URL, key and session id, then checks session status before posting. A disconnected
    ''' session throws here and is not reconnected.
    ''' </summary>
    Private Async Function SendConfiguredMessageAsync(settings As WhatsAppSettings, normalizedRecipient As String, message As String) As Task(Of Boolean)
        Dim sendMethod As WhatsAppSendMethod = GetConfiguredSendMethod(settings)

        If sendMethod = WhatsAppSendMethod.DirectLink Then
            Return Await OpenWhatsAppDirectAsync(normalizedRecipient, message)
        End If

        If sendMethod = WhatsAppSendMethod.Web Then
            Return Await OpenWhatsAppWebAsync(normalizedRecipient, message)
        End If

        If sendMethod = WhatsAppSendMethod.Lamma Then
            Return Await LammaClient.SendTextAsync(LammaClient.LoadConfig(), normalizedRecipient, message)
        End If

        If String.IsNullOrWhiteSpace(settings.BaseUrl) Then
            Throw New Exception("API URL غير محدد في إعدادات الواتساب")
        End If

        If String.IsNullOrWhiteSpace(settings.ApiKey) Then
            Throw New Exception("API Key غير محدد في إعدادات الواتساب")
        End If

        If String.IsNullOrWhiteSpace(settings.SessionId) Then
            Throw New Exception("Session Id غير محدد في إعدادات الواتساب")
        End If

        Dim sessionStatus As String = Await GetSessionStatusAsync(settings)
        Dim status As String = sessionStatus.ToLower().Trim()

        ' The inverse of the readiness rule in IsSessionReadyForSendAsync, so both checks accept
        ' and reject the same status texts.
        If (Not status.Contains("connected") OrElse status.Contains("disconnect")) AndAlso Not status.Contains("متصل") Then
            Throw New Exception("السيشن غير متصلة أو غير جاهزة للإرسال")
        End If

        Return Await SendWhatsAppTextAsync(
            settings.BaseUrl,
            settings.ApiKey,
            settings.SessionId,
            normalizedRecipient,
            message,
            If(settings.ContentType, "string")
        )
    End Function

    ''' <summary>
    ''' For Lamma, picks the configured channel from the listed channels and reports plain connected
    ''' or disconnected text, so the same substring checks work for both back ends. For the API, a
    ''' non-success response throws with its body. Otherwise it returns the top-level status, then
    ''' data.status, and else the raw body. Invalid JSON throws from JObject.Parse.
    ''' </summary>
    Public Async Function GetSessionStatusAsync(settings As WhatsAppSettings) As Task(Of String)

        ' Lamma: WhatsAppSettings here carries the Lamma credentials (see LoadWhatsAppSettingsFromIni)
        If GetConfiguredSendMethod(settings) = WhatsAppSendMethod.Lamma Then
            Dim list = Await LammaClient.GetChannelsAsync(settings.BaseUrl, settings.ApiKey)
            Dim lch = LammaClient.PickChannel(list, settings.SessionId)
            If lch Is Nothing Then Return "disconnected"
            If lch.IsConnected Then Return "connected"
            Return "disconnected"
        End If

        Using client As HttpClient = CreateApiClient(settings.ApiKey)

            Dim url As String =
                settings.BaseUrl.TrimEnd("/"c) & "/whatsapp-session/" & settings.SessionId & "/status"

            Dim response As HttpResponseMessage =
                Await client.GetAsync(url)

            Dim resText As String =
                Await response.Content.ReadAsStringAsync()

            If Not response.IsSuccessStatusCode Then
                Throw New Exception("Status Error: " & resText)
            End If

            Dim json As JObject =
                JObject.Parse(resText)

            If json("status") IsNot Nothing Then
                Return json("status").ToString()
            End If

            If json("data") IsNot Nothing AndAlso json("data")("status") IsNot Nothing Then
                Return json("data")("status").ToString()
            End If

            Return resText

        End Using

    End Function

    ''' <summary>
    ''' Lamma channels cannot be reconnected from here; the exception text tells the user to re-link
    ''' the number from the settings screen. For the API, this posts an empty reconnect request and
    ''' throws on a non-success status.
    ''' </summary>
    Public Async Function ReconnectSessionAsync(settings As WhatsAppSettings) As Task

        If GetConfiguredSendMethod(settings) = WhatsAppSendMethod.Lamma Then
            Throw New Exception("رقم الواتساب على لمّة مفصول. افتح إعدادات الواتساب واعمل ربط بالـ QR أو كود الربط.")
        End If

        Using client As HttpClient =
            CreateApiClient(settings.ApiKey)

            Dim url As String =
                settings.BaseUrl.TrimEnd("/"c) & "/whatsapp-session/" & settings.SessionId & "/reconnect"

            Dim response As HttpResponseMessage =
                Await client.PostAsync(url, Nothing)

            Dim resText As String =
                Await response.Content.ReadAsStringAsync()

            If Not response.IsSuccessStatusCode Then
                Throw New Exception("Reconnect Error: " & resText)
            End If

        End Using

    End Function

    ''' <summary>
    ''' Skips link and web methods. Otherwise it makes one reconnect attempt, waits two seconds,
    ''' rechecks, and throws if the status still looks disconnected. The test searches for
    ''' disconnect wording, so an unrecognised status such as pending passes.
    ''' </summary>
    Public Async Function EnsureSessionConnectedAsync(settings As WhatsAppSettings) As Task

        Dim sendMethod = GetConfiguredSendMethod(settings)
        If sendMethod = WhatsAppSendMethod.DirectLink OrElse sendMethod = WhatsAppSendMethod.Web Then Return

        Dim status As String =
            Await GetSessionStatusAsync(
                settings
            )

        Dim test As String =
            status.ToLower()

        If test.Contains("disconnect") _
            OrElse test.Contains("reconnect") _
            OrElse test.Contains("not connected") _
            OrElse test.Contains("مفصول") Then

            Await ReconnectSessionAsync(
                settings
            )

            Await Task.Delay(2000)

            status =
                Await GetSessionStatusAsync(
                    settings
                )

            test =
                status.ToLower()

        End If

        If test.Contains("disconnect") _
            OrElse test.Contains("reconnect") _
            OrElse test.Contains("not connected") _
            OrElse test.Contains("مفصول") Then

            Throw New Exception(
                "السيشن مازالت غير متصلة. اعمل Reconnect أو QR من شاشة الإعدادات ثم جرّب مرة أخرى."
            )

        End If

    End Function

    ''' <summary>
    ''' The JSON body is built by hand with EscapeJson and sends no_duplication as false. A 504
    ''' response returns True, any other non-success status throws, a body whose status is "fail"
    ''' throws, and everything else, including an empty body, returns True.
    ''' </summary>
    Public Async Function SendWhatsAppTextAsync(baseUrl As String,
                                                 apiKey As String,
                                                 sessionId As String,
                                                 recipient As String,
                                                 message As String,
                                                 contentType As String) As Task(Of Boolean)
        Using client As HttpClient =
            CreateApiClient(
                apiKey
            )
            Dim fullUrl As String = baseUrl.TrimEnd("/"c) & "/messages/send"
            Dim bodyJson As String = "{" &
                """recipients"":""" & EscapeJson(recipient) & """," &
                """message"":""" & EscapeJson(message) & """," &
                """contentType"":""" & EscapeJson(If(contentType, "string")) & """," &
                """sessionId"":""" & EscapeJson(sessionId) & """," &
                """no_duplication"":false" &
            "}"
            Dim content As New StringContent(
                bodyJson,
                Encoding.UTF8,
                "application/json"
            )
            Dim response As HttpResponseMessage =
                Await client.PostAsync(
                    fullUrl,
                    content
                )
            Dim responseText As String =
                Await response.Content.ReadAsStringAsync()
            ' رد التقفيل يعني ان التالى عالق بسبب إرسال سابق بطيء، وليس فشلاً؛ الرسالة
            ' غالباً وصلت بعد خروج الدفعة، فلا تُعتبر فشلاً (لا تُفشِل الدفعة ولا تُسجَّل failed).
            If response.StatusCode = HttpStatusCode.GatewayTimeout Then
                Return True
            End If
            If Not response.IsSuccessStatusCode Then
                Throw New Exception("Send Message Error: " & responseText)
            End If
            ' A non-empty success body must be JSON; otherwise JObject.Parse throws and
            ' SendGuardedAsync logs the send as failed.
            If Not String.IsNullOrWhiteSpace(responseText) Then
                Dim json = JObject.Parse(responseText)
                If json("status") IsNot Nothing AndAlso json("status").ToString().ToLower() = "fail" Then
                    Throw New Exception("Send Message Error: " & responseText)
                End If
            End If
            Return True
        End Using
    End Function

    Private Async Function OpenWhatsAppDirectAsync(recipient As String, message As String) As Task(Of Boolean)

        Dim encodedText As String =
            Uri.EscapeDataString(
                If(message, "")
            )

        Dim link As String =
            "whatsapp://send?phone=" & recipient & "&text=" & encodedText

        ' Captured before the launch, so focus can be returned to the form the user was on, not to
        ' the WhatsApp window.
        Dim previousForm As Form =
            GetPreferredForegroundForm()

        Try

            Dim psi As New ProcessStartInfo(
                link
            )

            psi.UseShellExecute = True

            Process.Start(
                psi
            )

            Await TryConfirmWhatsAppDesktopSendAsync(
                previousForm
            )

            Return True

        Catch

            BringCurrentAppToFront(previousForm)

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Prefers an open frmWhatsApp form and otherwise uses the shared background sender. Any error
    ''' gives False. ReleaseInstance runs in Finally on every path, including when the open form did
    ''' the sending.
    ''' </summary>
    Private Async Function OpenWhatsAppWebAsync(recipient As String, message As String) As Task(Of Boolean)

        Try

            Dim webForm = Application.OpenForms.
                OfType(Of frmWhatsApp)().
                FirstOrDefault(Function(candidate) candidate IsNot Nothing AndAlso Not candidate.IsDisposed)

            If webForm IsNot Nothing Then
                Return Await webForm.SendMessageAsync(recipient, message)
            End If

            Dim sender = WhatsAppWebBackgroundSender.GetInstance()
            Return Await sender.SendMessageAsync(recipient, message)

        Catch
            Return False
        Finally
            WhatsAppWebBackgroundSender.ReleaseInstance()
        End Try

    End Function

    ''' <summary>
    ''' Tries to activate a window titled with either name, up to 10 times, 400 ms apart (about 4
    ''' seconds). It then presses Enter, minimizes the foreground window and returns focus to the
    ''' app. If no window is found it only restores focus. All errors are swallowed, so the caller
    ''' never sees a failure from this step.
    ''' </summary>
    Private Async Function TryConfirmWhatsAppDesktopSendAsync(Optional preferredForm As Form = Nothing) As Task

        Try

            Dim windowFound As Boolean = False

            For attempt As Integer = 1 To 10

                For Each windowTitle In {"WhatsApp", "واتساب"}

                    Try

                        ' AppActivate throws when no window with the title exists, and that
                        ' exception is what moves the loop on to the next title.
                        AppActivate(windowTitle)
                        windowFound = True
                        ' Leaves only the inner title loop; the windowFound check below then ends
                        ' the retry loop.
                        Exit For

                    Catch
                    End Try

                Next

                If windowFound Then Exit For

                Await Task.Delay(400)

            Next

            If Not windowFound Then

                BringCurrentAppToFront(preferredForm)
                Return

            End If

            ' Gives the activated window a moment to take focus before the keystroke.
            Await Task.Delay(250)

            ' SendKeys goes to whatever window has focus, so this relies on AppActivate having
            ' brought WhatsApp forward.
            SendKeys.SendWait("{ENTER}")

            ' Lets WhatsApp process the Enter before its window is minimized.
            Await Task.Delay(600)
            MinimizeForegroundWindow()

            BringCurrentAppToFront(preferredForm)

        Catch

        End Try

    End Function

End Module
