' Downloads only the distributor directory for the account's country from the Aumet marketplace,
' without fetching items or prices, and saves it to a local SQLite catalog. The handler checks the
' settings, logs in, fetches the distributors, then saves them on a background thread. A shared
' cancellation source and the disabled controls prevent a second load from starting, and the
' Finally block restores the controls after success, cancellation or failure.
Imports System.IO
Imports System.Data.OleDb
Imports System.Windows.Forms

Partial Public Class frmNewItemsAndPrices
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    Private Async Sub ImportAumetDistributors(sender As Object, e As EventArgs)
        ' A non-null aumetCancellation marks a load in progress, and only the Finally block clears
        ' it, so this check blocks re-entry.
        If aumetLoading OrElse aumetCancellation IsNot Nothing Then Exit Sub
        aumetCancellation = New Threading.CancellationTokenSource()
        Dim token = aumetCancellation.Token
        aumetDistributorButton.Enabled = False
        aumetCatalogButton.Enabled = False
        aumetImport.Enabled = False
        aumetCountry.Enabled = False
        aumetDistributorButton.Text = "جاري تحميل الموزعين فقط..."

        Try
            Dim countryId As Integer
            Dim databasePath As String = Nothing
            Dim catalogDistributors As List(Of AumetDistributorInfo) = Nothing
            Dim settings = AumetOnlineOrderService.LoadSettings()
            Dim baseUri As Uri = Nothing
            ' The base URL must be absolute, https, on marketplace.aumet.com and on the default
            ' port; anything else throws an InvalidOperationException, whose message the catch
            ' shows as is.
            If Not (Uri.TryCreate(settings.BaseUrl, UriKind.Absolute, baseUri) AndAlso baseUri.Scheme = "https" AndAlso baseUri.Host = "marketplace.aumet.com") OrElse Not baseUri.IsDefaultPort Then
                Throw New InvalidOperationException("عنوان أوميت في الإعدادات غير صالح.")
            End If
            countryId = Convert.ToInt32(aumetCountry.Value)
            ' The directory belongs to the account's country, so a different selected country is
            ' rejected before logging in.
            If Not (countryId = settings.CountryId) Then Throw New InvalidOperationException("دليل الموزعين مرتبط ببلد الحساب؛ اختر نفس دولة إعدادات أوميت.")
            aumetStatus.Text = "جاري تسجيل الدخول لتحميل دليل الموزعين فقط..."
            Dim loginToken = Await AumetOnlineOrderService.LoginAsync(settings)
            token.ThrowIfCancellationRequested()
            aumetStatus.Text = "جاري تحميل موزعي حسابك وبياناتهم بدون طلب الأصناف..."
            catalogDistributors = Await AumetOnlineOrderService.GetDistributorsWithFallbackAsync(settings, settings.PharmacyId, loginToken, token)
            token.ThrowIfCancellationRequested()
            databasePath = Path.Combine(AumetRoot(), "aumet-catalog.sqlite")
            ' Saving runs on a thread-pool thread to keep the UI responsive; its result is the
            ' count shown below.
            Dim distributorCount = Await Task.Run(Function() PersistDistributorsDirectory(databasePath, catalogDistributors, countryId))
            ' The form may have closed during the awaits, and writing to disposed controls would
            ' fail.
            If IsDisposed Then Exit Sub
            aumetTabs.SelectedIndex = 2
            aumetStatus.Text = "تم حفظ / تحديث " & distributorCount & " موزع فريد. اضغط عرض المحفوظ."
            aumetLogs.AppendText(DateTime.Now.ToString("g") & " | دليل الموزعين فقط: " & distributorCount & " موزع؛ بدون تحميل أصناف أو أسعار." & Environment.NewLine)
        Catch ex As OperationCanceledException
            If Not IsDisposed Then aumetStatus.Text = "تم إيقاف تحميل الموزعين."
        Catch ex As Exception
            If Not IsDisposed Then
                ' Only InvalidOperationException messages reach the user; other errors get a
                ' generic message.
                aumetStatus.Text = If(TypeOf ex Is InvalidOperationException, ex.Message, "تعذر تحميل دليل الموزعين. تحقق من الاتصال وإعدادات الحساب وصلاحياته.")
                aumetLogs.AppendText(aumetStatus.Text & Environment.NewLine)
            End If
        Finally
            ' Clearing the source releases the re-entry guard at the top.
            aumetCancellation.Dispose()
            aumetCancellation = Nothing
            If Not IsDisposed Then
                aumetDistributorButton.Enabled = True
                aumetDistributorButton.Text = "تحميل / تحديث الموزعين فقط"
                aumetCatalogButton.Enabled = True
                aumetImport.Enabled = True
                aumetCountry.Enabled = True
            End If
        End Try
    End Sub

End Class
