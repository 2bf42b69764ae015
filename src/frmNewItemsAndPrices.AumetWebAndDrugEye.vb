Imports Microsoft.Web.WebView2.WinForms
Imports Microsoft.Web.WebView2.Core
Imports System.Data
Imports ClosedXML.Excel
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports AltoControls
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Globalization
Imports Newtonsoft.Json.Linq
Imports System.Threading.Tasks


Partial Public Class frmNewItemsAndPrices
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

#Region "Aumet web"

    Private Sub DisplayAumetPage(ByVal root As JObject)
        ' The whole page is checked before any row is loaded, so one offer without an offer,
        ' product or distributor id rejects the page and leaves all three tables untouched. The
        ' tables change only in the second loop.
        Dim data As JArray = TryCast(root("data"), JArray)
        If data Is Nothing Then
            Throw New InvalidDataException("الاستجابة لا تحتوي على قائمة عروض صالحة.")
        End If

        For Each token As JToken In data
            Dim offer As JObject = TryCast(token, JObject)
            If offer Is Nothing OrElse String.IsNullOrEmpty(AumetText(offer, "id")) OrElse String.IsNullOrEmpty(AumetText(offer, "product_id")) OrElse String.IsNullOrEmpty(AumetText(offer, "entity_id")) Then
                Throw New InvalidDataException("عرض بدون معرّف صالح للصنف أو الموزع.")
            End If
        Next

        For Each token As JToken In data
            Dim offer As JObject = TryCast(token, JObject)
            ' An offer with no country value is kept. Otherwise the country must match the
            ' selected country as an invariant integer string: with aumetCountry at 2, an offer
            ' with country "2" is loaded and one with "5" is skipped.
            Dim country As String = AumetText(offer, "entity.country.id")
            If country IsNot Nothing AndAlso country <> Convert.ToInt32(aumetCountry.Value).ToString(CultureInfo.InvariantCulture) Then
                Continue For
            End If

            Dim productId As String = AumetText(offer, "product_id")
            Dim entityId As String = AumetText(offer, "entity_id")
            Dim productName As String = AumetText(offer, "product.label.name")
            Dim entityName As String = AumetText(offer, "entity.name")

            ' LoadDataRow with True updates the row that has the same primary key, if the table
            ' defines one, and marks it unchanged. The same product or distributor appearing in
            ' many offers therefore refreshes one row instead of adding duplicates.
            aumetProducts.LoadDataRow(New Object() {productId, productName, AumetText(offer, "product.manufacturer_name")}, True)
            aumetDistributors.LoadDataRow(New Object() {entityId, entityName}, True)
            AddAllAumetFields(aumetProducts, productId, offer("product"))
            AddAllAumetFields(aumetDistributors, entityId, offer("entity"))

            Dim row As DataRow = aumetOffers.NewRow()
            ' The order of these keys fixes the first nine columns of aumetOffers. Reordering
            ' either the array or the table's columns puts values into the wrong fields.
            Dim keys As String() = {"id", "product_id", "entity_id", "item_code", "product.label.name", "entity.name", "expiry_date", "discounts", "bonuses"}
            For i As Integer = 0 To keys.Length - 1
                row(i) = If(AumetText(offer, keys(i)), DBNull.Value)
            Next
            ' The collection time comes from the response root, not the offer, so every offer on
            ' one page gets the same value.
            row("وقت الرصد") = If(AumetText(root, "codna_collected_at"), DBNull.Value)

            Dim issues As New List(Of String)
            ' These values go into columns 10 to 13 by position. For example, "stock" is index 3
            ' and lands in column 13, so the table layout must keep these four columns there and
            ' in this order.
            Dim numbers As String() = {"unit_price", "best_price", "retail_selling_price", "stock"}
            For i As Integer = 0 To numbers.Length - 1
                Dim raw As String = AumetText(offer, numbers(i))
                Dim value As Decimal
                ' A missing value leaves the cell at its default and adds no note. Only a value
                ' that is present but fails TryNumber is reported in the notes column.
                If AumetCatalogStore.TryNumber(raw, value) Then
                    row(10 + i) = value
                ElseIf raw IsNot Nothing Then
                    issues.Add(numbers(i) & ": قيمة غير رقمية؛ راجع البيانات الأصلية")
                End If
            Next
            row("آخر تحديث لدى أوميت") = If(AumetText(offer, "updated_at"), DBNull.Value)
            row("ملاحظات القيم") = String.Join(" | ", issues)
            ' The row built above is only a template from NewRow and is never added itself. Its
            ' values go through LoadDataRow so a repeated offer id updates the existing row.
            aumetOffers.LoadDataRow(row.ItemArray, True)
            AddAllAumetFields(aumetOffers, AumetText(offer, "id"), offer)
            ' A deep clone is stored so the kept JSON does not share nodes with this response. A
            ' later offer with the same id replaces the earlier copy.
            aumetRaw(AumetText(offer, "id")) = DirectCast(offer.DeepClone(), JObject)
        Next
    End Sub

    Private Sub InitializeAumetWeb(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' This runs both from Load and from ShowAumetTab when the tabs are missing. The flag is
        ' set before anything is built, so the toolbar and tabs are created only once.
        If aumetWebInitialized Then Exit Sub
        aumetWebInitialized = True
        aumetWebSettings = LocalScreenSettings.Load("frmNewItemsAndPrices.aumet")
        tabAumet.Text = "أوميت"

        Dim toolbar As New FlowLayoutPanel() With {.Dock = DockStyle.Top, .AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink, .WrapContents = True, .Padding = New Padding(4, 3, 4, 2)}
        toolbar.Controls.Add(AumetWebButton("رجوع", 70, Sub() CurrentAumetView()?.GoBack()))
        toolbar.Controls.Add(AumetWebButton("إعادة تحميل", 95, Sub() CurrentAumetView()?.Reload()))
        toolbar.Controls.Add(AumetWebButton("حفظ الصفحة دي للتاب", 150, Sub() PinCurrentAumetPage()))
        toolbar.Controls.Add(AumetWebButton("ملء بيانات الدخول", 130, Sub() FillAumetLogin()))
        toolbar.Controls.Add(AumetWebButton("تعرّف على صيدليتي", 135, Sub() LearnAumetSession()))
        toolbar.Controls.Add(AumetWebButton("استلام الطلبات", 110, Sub() Call New frmAumetOrdersReceive().Show(Me)))
        aumetWebStatus = New Label() With {.AutoSize = True, .Margin = New Padding(10, 8, 4, 0), .ForeColor = Color.DimGray}
        toolbar.Controls.Add(aumetWebStatus)

        aumetWebTabs = New TabControl() With {.Dock = DockStyle.Fill, .RightToLeftLayout = True}
        ' Each AumetWebPages entry is used as key, caption and default URL at indexes 0, 1 and 2.
        ' The key is kept in the page Tag, where CurrentAumetKey reads it back.
        For Each entry As String() In AumetWebPages
            aumetWebTabs.TabPages.Add(New TabPage(entry(1)) With {.Tag = entry(0)})
        Next
        tabAumet.Controls.Add(aumetWebTabs)
        ' The toolbar is added after the Fill tab control. WinForms docks later-added controls
        ' first, so the top strip takes its height before the tabs fill the remaining space.
        tabAumet.Controls.Add(toolbar)

        AddHandler aumetWebTabs.SelectedIndexChanged, AddressOf LoadCurrentAumetTab
        AddHandler tabMain.SelectedIndexChanged, AddressOf MainTabChangedForAumet
        ' AumetWebSession.Changed is accessed through the type rather than an instance. The
        ' FormClosed hook added next pairs this subscription with UnwatchAumetSession.
        AddHandler AumetWebSession.Changed, AddressOf ShowAumetSessionStatus
        AddHandler Me.FormClosed, AddressOf UnwatchAumetSession
        ShowAumetSessionStatus()
    End Sub

    Private Function AumetWebButton(ByVal caption As String, ByVal width As Integer, ByVal action As Action) As Button
        Dim webButton As New Button() With {.Text = caption, .Width = width, .Height = 28, .Margin = New Padding(3, 1, 3, 0)}
        ' Click needs an EventHandler signature, so the lambda discards sender and args and just
        ' runs the caption's action.
        AddHandler webButton.Click, Sub() action()
        Return webButton
    End Function

    Public Sub ShowAumetTab(Optional ByVal key As String = "home")
        ' The tabs can be requested before Load has fired, so they are built on demand here.
        If aumetWebTabs Is Nothing Then InitializeAumetWeb(Me, EventArgs.Empty)
        tabMain.SelectedTab = tabAumet
        For Each page As TabPage In aumetWebTabs.TabPages
            ' If no tab has the requested key, the selection is left as it is and the currently
            ' selected tab is loaded instead.
            If CStr(page.Tag) = key Then
                aumetWebTabs.SelectedTab = page
                Exit For
            End If
        Next
        LoadAumetPage(CurrentAumetKey())
    End Sub

    Private Function CurrentAumetKey() As String
        ' "home" is the fallback both before the tabs exist and when nothing is selected.
        If aumetWebTabs Is Nothing OrElse aumetWebTabs.SelectedTab Is Nothing Then Return "home"
        Return CStr(aumetWebTabs.SelectedTab.Tag)
    End Function

    Private Function CurrentAumetView() As WebView2
        Dim view As WebView2 = Nothing
        ' Nothing is returned until a view has been created for the current key. The toolbar's
        ' back and reload buttons use ?. so they do nothing in that case.
        aumetWebViews.TryGetValue(CurrentAumetKey(), view)
        Return view
    End Function

    Private Function AumetPageUrl(ByVal key As String) As String
        ' A URL pinned under "url.<key>" wins over the default. With no pin and an unknown key the
        ' result is an empty string.
        Dim pinnedUrl As String = aumetWebSettings.GetText("url." & key, "")
        If pinnedUrl <> "" Then Return pinnedUrl
        Dim entry As String() = AumetWebPages.FirstOrDefault(Function(page) page(0) = key)
        Return If(entry Is Nothing, "", entry(2))
    End Function

    Private Function EnsureAumetEnvironment() As Task(Of CoreWebView2Environment)
        ' The creation task is cached, so every Aumet view shares one environment and one user
        ' data folder under local application data, and with it the same cookies and login.
        ' Passing Nothing as the browser folder uses the installed WebView2 runtime.
        If aumetWebEnvironmentTask Is Nothing Then
            Dim folder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "SalesAndInventory", "Aumet")
            aumetWebEnvironmentTask = CoreWebView2Environment.CreateAsync(Nothing, folder)
        End If
        Return aumetWebEnvironmentTask
    End Function

    Private Sub CaptureAumetRequest(ByVal sender As Object, ByVal e As CoreWebView2WebResourceRequestedEventArgs)
        Dim requestUri As Uri = Nothing
        If Not Uri.TryCreate(e.Request.Uri, UriKind.Absolute, requestUri) Then Exit Sub
        ' Only API calls to hosts ending in the Aumet domain are inspected. Page, image and script
        ' requests are ignored.
        If Not requestUri.Host.EndsWith("aumet.com", StringComparison.OrdinalIgnoreCase) OrElse Not requestUri.AbsolutePath.StartsWith("/api/", StringComparison.Ordinal) Then Exit Sub

        Dim pharmacyId As Integer = 0
        Dim coverageArea As String = Nothing
        For Each pair As String In requestUri.Query.TrimStart("?"c).Split("&"c)
            Dim separator As Integer = pair.IndexOf("="c)
            ' Pairs with no "=", or with "=" first, are skipped. Before unescaping, "+" is turned
            ' into a space in the value only.
            If separator <= 0 Then Continue For
            Dim key As String = Uri.UnescapeDataString(pair.Substring(0, separator))
            Dim value As String = Uri.UnescapeDataString(pair.Substring(separator + 1).Replace("+", " ")).Trim()
            ' TryParse writes 0 when parsing fails, so a later non-numeric pharmacy_id in the same
            ' query clears an earlier valid one. An empty coverage_area never overwrites a found
            ' value.
            If key = "pharmacy_id" Then Integer.TryParse(value, pharmacyId)
            If key = "coverage_area" AndAlso value <> "" Then coverageArea = value
        Next

        Dim cartId As Long = 0
        ' The pattern matches both "/api/cart/57/items" and "/api/v2/cart/57/items", capturing 57.
        ' The trailing slash is required, so a path ending in "/cart/57" yields no cart id.
        Dim cartIdText As Match = Regex.Match(requestUri.AbsolutePath, "^/api/(?:v2/)?cart/(\d+)/")
        If cartIdText.Success Then Long.TryParse(cartIdText.Groups(1).Value, cartId)
        ' The request is ignored unless at least one of the three values was found. Values that
        ' were not found are passed as 0 or Nothing.
        If pharmacyId > 0 OrElse coverageArea IsNot Nothing OrElse cartId > 0 Then AumetWebSession.Remember(pharmacyId, coverageArea, cartId)
    End Sub

    Private Sub ShowAumetSessionStatus()
        If IsDisposed OrElse aumetWebStatus Is Nothing Then Exit Sub
        ' The session-changed event may arrive off the UI thread, so the update is queued back
        ' onto the form's thread. The disposed check above stops it from touching a closed form.
        If InvokeRequired Then
            BeginInvoke(New MethodInvoker(AddressOf ShowAumetSessionStatus))
            Exit Sub
        End If
        Dim session As AumetWebSession = AumetWebSession.Load()
        aumetWebStatus.Text = $"الصيدلية: {If(session.PharmacyId > 0, session.PharmacyId.ToString(CultureInfo.InvariantCulture), "لسه")} · المنطقة: {If(session.CoverageArea <> "", "✓", "لسه")} · الكارت: {If(session.CartId > 0, session.CartId.ToString(CultureInfo.InvariantCulture), "لسه")}"
        ' Green needs both IsReadyForPrices and a known cart; anything less shows orange.
        aumetWebStatus.ForeColor = If(session.IsReadyForPrices AndAlso session.CartId > 0, Color.SeaGreen, Color.DarkOrange)
    End Sub

    Private Sub PinCurrentAumetPage()
        Dim view As WebView2 = CurrentAumetView()
        If view Is Nothing OrElse view.CoreWebView2 Is Nothing Then Exit Sub
        Dim currentUrl As String = view.CoreWebView2.Source
        Dim absolute As Uri = Nothing
        If Not Uri.TryCreate(currentUrl, UriKind.Absolute, absolute) OrElse Not absolute.Host.EndsWith("aumet.com", StringComparison.OrdinalIgnoreCase) Then
            MessageBox.Show("الصفحة دي مش من أوميت.", "أوميت", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        ' The exact current address is saved under the tab's key, and AumetPageUrl returns it for
        ' this tab from then on.
        aumetWebSettings.SetValue("url." & CurrentAumetKey(), currentUrl)
        aumetWebStatus.Text = $"اتحفظت: تاب ""{aumetWebTabs.SelectedTab.Text}"" هيفتح على الصفحة دي على طول."
    End Sub


#End Region

#Region "Drug Eye certificate"

    Private Sub InitializeDrugEyeCertificate(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' CoreWebView2 is Nothing until initialization completes, so the certificate and
        ' navigation handlers can only be attached inside this callback, and only when it
        ' succeeded.
        AddHandler drugView.CoreWebView2InitializationCompleted, Sub(s, args)
                                                                      If args.IsSuccess AndAlso drugView.CoreWebView2 IsNot Nothing Then
                                                                          AddHandler drugView.CoreWebView2.ServerCertificateErrorDetected, AddressOf AllowDrugEyeCertificate
                                                                          AddHandler drugView.CoreWebView2.NavigationCompleted, AddressOf ShowDrugCertNote
                                                                          drugCertNote = "فحص الشهادة جاهز"
                                                                      Else
                                                                          drugCertNote = "تعذر تجهيز فحص الشهادة"
                                                                      End If
                                                                  End Sub
    End Sub

    Private Sub AllowDrugEyeCertificate(ByVal sender As Object, ByVal e As CoreWebView2ServerCertificateErrorDetectedEventArgs)
        Dim requestUri As Uri = Nothing
        ' The first gate requires https and an exact match on the Drug Eye host. Any other site
        ' keeps WebView2's default handling, and only a note is recorded.
        If Not Uri.TryCreate(e.RequestUri, UriKind.Absolute, requestUri) OrElse requestUri.Scheme <> "https" OrElse Not String.Equals(requestUri.Host, DrugEyeHost, StringComparison.OrdinalIgnoreCase) Then
            drugCertNote = "موقع تاني: " & e.RequestUri
            Exit Sub
        End If

        ' The second gate lets only a wrong common name or an expired certificate go on to the
        ' check. Every other certificate error keeps the default action.
        If e.ErrorStatus <> CoreWebView2WebErrorStatus.CertificateCommonNameIsIncorrect AndAlso e.ErrorStatus <> CoreWebView2WebErrorStatus.CertificateExpired Then
            drugCertNote = "نوع الخطأ " & e.ErrorStatus.ToString & " (مش مسموح)"
            Exit Sub
        End If

        Try
            Using certificate As New Security.Cryptography.X509Certificates.X509Certificate2(PemToDer(e.ServerCertificate.ToPemEncoding))
                Using chain As New Security.Cryptography.X509Certificates.X509Chain()
                    ' The issuer certificates sent by the server are given as an extra store so
                    ' the chain can be built from them. Revocation is not checked, so no network
                    ' lookup happens during the build.
                    chain.ChainPolicy.RevocationMode = Security.Cryptography.X509Certificates.X509RevocationMode.NoCheck
                    For Each issuer As String In e.ServerCertificate.PemEncodedIssuerCertificateChain
                        chain.ChainPolicy.ExtraStore.Add(New Security.Cryptography.X509Certificates.X509Certificate2(PemToDer(issuer)))
                    Next
                    Dim chainValid As Boolean = chain.Build(certificate)
                    Dim statusText As String = String.Join(", ", chain.ChainStatus.Select(Function(x) x.Status.ToString()))
                    Dim hostName As String = certificate.GetNameInfo(Security.Cryptography.X509Certificates.X509NameType.DnsName, False)
                    ' The DNS name must equal the organisation domain or end with the subdomain
                    ' suffix. An empty name fails both tests.
                    Dim hostMatches As Boolean = String.Equals(hostName, DrugEyeOrganizationDomain, StringComparison.OrdinalIgnoreCase) OrElse hostName.EndsWith(".pharorg.com", StringComparison.OrdinalIgnoreCase)
                    ' expiryOnly needs at least one status and every status to be a time fault or
                    ' NoError. A chain that fails for any other reason is refused, even if its
                    ' name matches.
                    Dim expiryOnly As Boolean = chain.ChainStatus.Length > 0 AndAlso chain.ChainStatus.All(Function(x) x.Status = Security.Cryptography.X509Certificates.X509ChainStatusFlags.NotTimeValid OrElse x.Status = Security.Cryptography.X509Certificates.X509ChainStatusFlags.NotTimeNested OrElse x.Status = Security.Cryptography.X509Certificates.X509ChainStatusFlags.NoError)

                    If hostMatches AndAlso (chainValid OrElse expiryOnly) Then
                        ' AlwaysAllow also lets WebView2 skip raising this event for the same
                        ' certificate again during the session. Every rejecting path leaves Action
                        ' unchanged.
                        e.Action = CoreWebView2ServerCertificateErrorAction.AlwaysAllow
                        drugCertNote = "اتقبلت (" & hostName & ")"
                    Else
                        drugCertNote = $"مرفوضة: {statusText} · الاسم {certificate.GetNameInfo(Security.Cryptography.X509Certificates.X509NameType.DnsName, False)} · صالحة حتى {certificate.NotAfter:yyyy-MM-dd}"
                    End If
                End Using
            End Using
        Catch ex As Exception
            ' A malformed PEM or a failure while building the certificate or chain lands here,
            ' leaving the action at its default.
            drugCertNote = "خطأ في الفحص: " & ex.Message
        End Try
    End Sub

    Private Shared Function PemToDer(ByVal pem As String) As Byte()
        ' The BEGIN/END armour lines and all whitespace are removed, leaving bare base64. A null
        ' input becomes an empty array, and the certificate constructor then rejects it inside the
        ' caller's Try.
        Dim base64 As String = Regex.Replace(If(pem, ""), "-----[^-]+-----|\s", "")
        Return Convert.FromBase64String(base64)
    End Function

    Private Sub RadarNavigationCompleted(ByVal sender As Object, ByVal e As CoreWebView2NavigationCompletedEventArgs)
        ' Navigation events can fire after the form is closed, so the label is only touched while
        ' the form is alive.
        If IsDisposed Then Exit Sub
        lblStatus.Text = If(e.IsSuccess, "رادار الأسعار", "تعذر تحميل الصفحة. تحقق من الاتصال ثم اضغط إعادة تحميل.")
    End Sub

    Private Sub DrugTabSelected(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown, tabMain.SelectedIndexChanged
        ' Drug Eye is opened lazily, the first time its tab is selected on show or on a tab
        ' change. The drugOpened flag keeps later selections from opening it again.
        If tabMain.SelectedTab Is tabDrug AndAlso Not drugOpened Then OpenDrug(sender, e)
    End Sub

    Private Sub DrugNavigationStarting(ByVal sender As Object, ByVal e As CoreWebView2NavigationStartingEventArgs)
        If IsDisposed Then Exit Sub
        ' The id of the latest navigation that started is kept in drugNavigationId, and the status
        ' label shows loading until it is replaced.
        drugNavigationId = e.NavigationId
        lblDrugStatus.Text = "جاري تحميل Drug Eye..."
    End Sub


#End Region

    ''' <summary>
    ''' Disposing the designer components sits inside Try, so the base Dispose in Finally still runs
    ''' if that throws.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
