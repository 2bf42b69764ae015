' Shows a scrolling strip of market price changes for a chosen period, drawn from one of two
' sources: a catalog reader queried on a background task (source "codna"), or a hidden WebView2
' page whose DOM is read by script (source "radar"). Period and source are saved to the exe's
' appSettings and read back in OnLoad. Loading only starts after OnLoad sets started.
' RefreshPrices is the single entry point for the button, the timer, period changes and source
' changes. The loading flag allows one fetch at a time, and a requested period snapshot lets a
' finished fetch restart itself when the period has changed meanwhile.
Imports Newtonsoft.Json.Linq
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.Configuration
Imports Microsoft.Web.WebView2.Core

''' <summary>
''' The same brown border colour is used by both buttons and by OnPaint, so changing it in only one
''' place splits the look.
''' </summary>
Public Class MarketPriceTicker

    ''' <summary>
    ''' The stored value is a period key such as "week", not the combo index; OnLoad maps it back
    ''' through the same ordered key array that PeriodKey uses.
    ''' </summary>
    Const PeriodSettingKey As String = "MarketPriceTickerPeriod"
    ''' <summary>
    ''' Public so other code can read or write the source setting with the same key; ReadSource and
    ''' ChangeSource use it too.
    ''' </summary>
    Public Const SourceSettingKey As String = "MarketPriceTickerSource"
    <DllImport("gdi32.dll", CharSet:=CharSet.Unicode)> Private Shared Function AddFontResourceEx(ByVal fileName As String, ByVal flags As UInteger, ByVal reserved As IntPtr) As Integer
    End Function

    <DllImport("gdi32.dll", CharSet:=CharSet.Unicode)> Private Shared Function RemoveFontResourceEx(ByVal fileName As String, ByVal flags As UInteger, ByVal reserved As IntPtr) As Boolean
    End Function
    ''' <summary>
    ''' Holds only "codna" or "radar", because ReadSource and ChangeSource both reduce any input to
    ''' one of these two.
    ''' </summary>
    Private source As String = "codna"
    ''' <summary>
    ''' Bumped by ApplySource on every source change, so a codna fetch that began earlier sees a
    ''' different number and drops its result.
    ''' </summary>
    Private loadVersion As Integer
    Private ReadOnly tickerFonts As New Drawing.Text.PrivateFontCollection
    Private tickerFont As Font
    Private fontFile As String
    ''' <summary>
    ''' True from the start of RefreshPrices until the fetch's Finally runs (codna) or
    ''' NavigationCompleted runs (radar); calls made while it is set return at once.
    ''' </summary>
    Private loading As Boolean
    Private started As Boolean


    ''' <summary>
    ''' The period key captured when the current fetch began, compared against the live combo to
    ''' spot a change made during loading.
    ''' </summary>
    Private requestedPeriod As String
    Public Event OpenRadar As EventHandler

    Public Sub New()
        Height = 52
        Padding = New Padding(2)
        DoubleBuffered = True
        BackColor = Color.White
        ForeColor = Color.Black
        ' The bundled font sits in a Fonts folder beside the executable; if it is missing, the
        ' font is requested by family name instead.
        fontFile = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Fonts", "Cairo-Bold.ttf")
        If IO.File.Exists(fontFile) Then
            tickerFonts.AddFontFile(fontFile)
            AddFontResourceEx(fontFile, 16, IntPtr.Zero)
            ' Families(0) is safe here only because the file was just added to the otherwise empty
            ' collection.
            tickerFont = New Font(tickerFonts.Families(0), 10, FontStyle.Bold)
        Else
            tickerFont = New Font("Cairo", 10, FontStyle.Bold)
        End If
        Font = tickerFont
        Dim title = New Label With {.Text = "تغيّر أسعار السوق", .Dock = DockStyle.Right, .Width = 145, .TextAlign = ContentAlignment.MiddleCenter}
        period.Dock = DockStyle.Right
        period.Width = 145
        period.DropDownStyle = ComboBoxStyle.DropDownList
        period.Items.AddRange({"اليوم", "أمس", "آخر 7 أيام", "آخر 30 يوم", "الأرشيف"})
        period.SelectedIndex = 0
        period.RightToLeft = RightToLeft.Yes
        refreshButton.Text = "تحديث"
        refreshButton.Dock = DockStyle.Left
        refreshButton.Width = 100
        openButton.Text = "رادار الأسعار"
        openButton.Dock = DockStyle.Left
        openButton.Width = 135
        ' Both buttons take BackColor as it stands at this point, after the constructor has set it
        ' to white.
        For Each button In {refreshButton, openButton}
            button.FlatStyle = FlatStyle.Flat
            button.FlatAppearance.BorderColor = Color.FromArgb(155, 112, 78)
            button.FlatAppearance.MouseOverBackColor = Color.FromArgb(248, 243, 236)
            button.Padding = New Padding(8, 0, 8, 0)
            button.AutoEllipsis = False
            button.ForeColor = Color.Black
            button.BackColor = BackColor
        Next
        canvas.Font = tickerFont
        canvas.Dock = DockStyle.Fill
        canvas.BackColor = BackColor
        canvas.ForeColor = ForeColor
        browser.Visible = False
        browser.Size = New Size(1, 1)
        ' The canvas is added first, so its Fill dock gets whatever space is left once the later
        ' edge-docked label, combo and buttons are placed.
        Controls.Add(canvas)
        totalLabel.Text = "—"
        totalLabel.Dock = DockStyle.Right
        totalLabel.Width = 60
        totalLabel.TextAlign = ContentAlignment.MiddleCenter
        totalLabel.RightToLeft = RightToLeft.Yes
        Controls.Add(totalLabel)

        Controls.Add(period)
        Controls.Add(title)
        Controls.Add(refreshButton)
        Controls.Add(openButton)
        Controls.Add(browser)
        AddHandler period.SelectedIndexChanged, AddressOf PeriodChanged
        AddHandler refreshButton.Click, AddressOf RefreshPrices
        AddHandler refreshTimer.Tick, AddressOf RefreshPrices
        ' The control raises OpenRadar and does nothing else with the click, leaving it to the
        ' host to decide what opening means.
        AddHandler openButton.Click, Sub() RaiseEvent OpenRadar(Me, EventArgs.Empty)
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ' The started check makes this run once; the design-time checks keep config reads, the
        ' timer and network work out of the designer.
        If Not DesignMode AndAlso LicenseManager.UsageMode <> LicenseUsageMode.Designtime AndAlso Not started Then
            Dim saved = ConfigurationManager.AppSettings(PeriodSettingKey)
            ' An unknown or absent saved value gives -1, which falls back to index 0, the first
            ' period.
            Dim index = Array.IndexOf({"today", "yesterday", "week", "month", "archive"}, saved)
            period.SelectedIndex = If(index >= 0, index, 0)
            ApplySource(ReadSource())
            started = True
            canvas.StartAnimation()
            refreshTimer.Start()
            RefreshPrices(Me, EventArgs.Empty)
        End If
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        Using pen As New Pen(Color.FromArgb(155, 112, 78), 2)
            e.Graphics.DrawRectangle(pen, 1, 1, Math.Max(0, Width - 2), Math.Max(0, Height - 2))
        End Using
    End Sub
    ''' <summary>
    ''' Ignored before OnLoad, because setting SelectedIndex in the constructor and in OnLoad also
    ''' raises this event.
    ''' </summary>
    Private Sub PeriodChanged(sender As Object, e As EventArgs)
        If Not started OrElse IsDisposed Then Return
        totalLabel.Text = "—"
        Try
            ' A failure to save only shows a warning; the refresh below still runs with the new
            ' period.
            Dim config = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
            Dim setting = config.AppSettings.Settings(PeriodSettingKey)
            If setting Is Nothing Then
                config.AppSettings.Settings.Add(PeriodSettingKey, PeriodKey())
            Else
                setting.Value = PeriodKey()
            End If
            config.Save(ConfigurationSaveMode.Modified)
            ConfigurationManager.RefreshSection("appSettings")
        Catch ex As Exception
            MessageBox.Show(
                Me,
                "تعذر حفظ الفترة في الكونفيج. تأكد من صلاحية الكتابة على ملف إعدادات البرنامج.",
                "حفظ فترة أسعار السوق",
                MessageBoxButtons.OK,
                MessageBoxIcon.Exclamation)
        End Try

        RefreshPrices(sender, e)
    End Sub

    Private Function PeriodKey() As String
        ' Math.Max guards against SelectedIndex being -1. The array order must match the combo
        ' items added in the constructor.
        Return {"today", "yesterday", "week", "month", "archive"}(Math.Max(0, period.SelectedIndex))
    End Function

    Public Shared Function ReadSource() As String
        ' Any value except exactly "radar", including a missing one, gives "codna".
        Return If(ConfigurationManager.AppSettings(SourceSettingKey) = "radar", "radar", "codna")
    End Function

    Public ReadOnly Property CurrentSource As String
        Get
            Return source
        End Get
    End Property

    Public ReadOnly Property CurrentPeriodKey As String
        Get
            Return PeriodKey()
        End Get
    End Property

    Public ReadOnly Property TickerTextFont As Font
        Get
            Return tickerFont
        End Get
    End Property

    Public Sub ChangeSource(value As String)
        ' Anything other than "codna" becomes "radar", the opposite default to ReadSource.
        value = If(value = "codna", "codna", "radar")
        Dim config = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
        Dim setting = config.AppSettings.Settings(SourceSettingKey)
        If setting Is Nothing Then
            config.AppSettings.Settings.Add(SourceSettingKey, value)
        Else
            setting.Value = value
        End If
        config.Save(ConfigurationSaveMode.Modified)
        ConfigurationManager.RefreshSection("appSettings")
        ApplySource(value)
        If started Then
            ' Clears loading so the refresh below is not blocked by a codna fetch still in flight.
            ' That fetch already sees a newer loadVersion, so it neither shows its result nor
            ' clears loading later.
            loading = False
            RefreshPrices(Me, EventArgs.Empty)
        End If
    End Sub

    Private Sub ApplySource(value As String)
        source = value
        loadVersion += 1
        openButton.Text = If(source = "codna", "Codna Items", "رادار الأسعار")
        ' Intervals are in milliseconds: 1800000 is 30 minutes for codna and 300000 is 5 minutes
        ' for radar.
        refreshTimer.Interval = If(source = "codna", 1800000, 300000)
    End Sub

    Private Async Sub RefreshPrices(sender As Object, e As EventArgs)
        ' A period change or click made during a load returns here. The Finally blocks of both
        ' paths compare the period afterwards and issue the missed refresh.
        If Not started OrElse loading OrElse IsDisposed Then Return
        loading = True
        requestedPeriod = PeriodKey()
        totalLabel.Text = "—"
        canvas.SetContent("جاري تحميل تغيّرات أسعار السوق...", False)
        If source = "codna" Then
            Await RefreshFromCodna()
            Return
        End If
        Try
            ' The WebView2 environment is made once, on the first radar refresh, with its own
            ' user-data folder under LocalApplicationData. The IsDisposed checks after each await
            ' stop the setup if the control closed meanwhile.
            If browser.CoreWebView2 Is Nothing Then
                Dim userData = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "SalesAndInventory", "PharmaRadar")
                Dim webEnvironment = Await CoreWebView2Environment.CreateAsync(Nothing, userData)
                If IsDisposed Then Return
                Await browser.EnsureCoreWebView2Async(webEnvironment)
                If IsDisposed Then Return
                AddHandler browser.CoreWebView2.NavigationCompleted, AddressOf NavigationCompleted
            End If
            ' Navigation only starts the load; loading stays true until NavigationCompleted
            ' handles the page. Only setup or navigate failures reset it here.
            browser.CoreWebView2.Navigate("https://pricewatch.example/?tab=" & requestedPeriod)
        Catch ex As Exception
            loading = False
            If Not IsDisposed Then canvas.SetContent("تعذر الاتصال برادار الأسعار — تأكد من الإنترنت وWebView2 ثم اضغط تحديث", False)
        End Try
    End Sub

    ''' <summary>
    ''' Reads up to 50 changes between two dates, for example "week" on a given day gives today
    ''' minus 6 through today, which is 7 days inclusive. "month" covers 30 days and "archive" 62.
    ''' </summary>
    Private Async Function RefreshFromCodna() As Task
        Const Limit As Integer = 50
        Dim version = loadVersion
        ' version and period are snapshots, so results can be checked against the live state after
        ' each await.
        Dim period = requestedPeriod
        Dim fromDate = Date.Today
        Dim toDate = Date.Today
        Select Case period
            Case "yesterday"
                fromDate = Date.Today.AddDays(-1)
                toDate = fromDate
            Case "week"
                fromDate = Date.Today.AddDays(-6)
            Case "month"
                fromDate = Date.Today.AddDays(-29)
            Case "archive"
                fromDate = Date.Today.AddDays(-61)
        End Select
        Dim connectionString = ModCS.cs
        Try
            Dim reader = Await Task.Run(Function() FenvizoCatalogAccess.Read(connectionString))
            ' A Nothing reader means no catalog link is set up; a message is shown instead of
            ' rows.
            If IsDisposed OrElse version <> loadVersion Then Return
            If reader Is Nothing Then
                canvas.SetContent("البرنامج مش مربوط بكودنا درج — افتح Codna Items واضغط طلب الانضمام", False)
                Return
            End If
            Dim rows = Await reader.FetchChanges(fromDate, toDate, Limit)
            ' Results are also dropped if the period changed during the fetch; the Finally then
            ' starts a fresh load for the new period.
            If IsDisposed OrElse version <> loadVersion OrElse period <> PeriodKey() Then Return
            totalLabel.Text = rows.Count.ToString()
            If rows.Count = 0 Then
                canvas.SetContent("لا توجد أصناف تغيّر سعرها في السوق خلال الفترة المحددة", False)
                Return
            End If
            Dim culture = Globalization.CultureInfo.InvariantCulture
            Dim runs As New List(Of TickerTextRun)
            For Each row In rows
                Dim changeDate = row.Key
                Dim item = row.Value
                Dim productName = CStr(item("name_ar"))
                If String.IsNullOrWhiteSpace(productName) Then productName = CStr(item("name_en"))
                Dim oldPrice As Decimal, newPrice As Decimal
                ' Rows with no usable name in either language, or a price that does not parse as
                ' invariant decimal, are skipped silently.
                If String.IsNullOrWhiteSpace(productName) OrElse
                    Not Decimal.TryParse(CStr(item("old_price")), Globalization.NumberStyles.Any, culture, oldPrice) OrElse
                Not Decimal.TryParse(CStr(item("new_price")), Globalization.NumberStyles.Any, culture, newPrice) Then Continue For

                runs.Add(New TickerTextRun($"{productName.Trim()}   |   القديم: {oldPrice.ToString("0.##", culture)} ج   ←   الجديد: {newPrice.ToString("0.##", culture)} ج   ", Color.Black, True))
                ' For example, old 40 and new 45 gives 5 * 100 / 40 = 12.5, shown as "+12.5%" in
                ' green. A zero or negative old price shows 0 in place of a percentage.
                Dim deltaPercent As Decimal = If(oldPrice > 0D, Math.Round((newPrice - oldPrice) * 100D / oldPrice, 1), 0D)
                Dim deltaColor = If(newPrice > oldPrice, Color.FromArgb(0, 170, 65), If(newPrice < oldPrice, Color.FromArgb(220, 35, 45), Color.Black))
                runs.Add(New TickerTextRun($"({deltaPercent.ToString("+0.#;-0.#;0", culture)}%)", deltaColor, False))
                runs.Add(New TickerTextRun($"   {changeDate.ToString("dd/MM/yyyy", culture)}     ◆     ", Color.Black, True))
            Next
            If runs.Count = 0 Then
                canvas.SetContent("تعذر قراءة أسعار الأصناف من كودنا درج", False)
            Else
                canvas.SetRuns(runs)
            End If
        Catch ex As FenvizoUnauthorizedException
            If Not IsDisposed AndAlso version = loadVersion Then canvas.SetContent(ex.Message & " افتح Codna Items لتجديد الربط.", False)
        Catch ex As InvalidOperationException
            If Not IsDisposed AndAlso version = loadVersion Then canvas.SetContent(ex.Message, False)
        Catch ex As Exception
            If Not IsDisposed AndAlso version = loadVersion Then canvas.SetContent("تعذر قراءة أسعار السوق من كودنا درج — تأكد من الإنترنت واضغط تحديث", False)
        Finally
            ' Only the fetch that matches the current version clears loading. A fetch overtaken by
            ' ChangeSource leaves the flag to the newer load.
            If version = loadVersion Then
                loading = False
                If Not IsDisposed AndAlso period <> PeriodKey() Then RefreshPrices(Me, EventArgs.Empty)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Handles every navigation of the shared browser and ends the radar load started in
    ''' RefreshPrices. It reads the page through one script that returns auth, paid and count flags
    ''' plus card rows as JSON.
    ''' </summary>
    Private Async Sub NavigationCompleted(sender As Object, e As CoreWebView2NavigationCompletedEventArgs)
        If IsDisposed OrElse source <> "radar" Then Return
        Try
            ' A page loaded for an older period is ignored here, but the Finally still clears
            ' loading and triggers the refresh for the current period.
            If requestedPeriod <> PeriodKey() Then Return
            If Not e.IsSuccess Then
                canvas.SetContent("تعذر تحميل أسعار السوق — اضغط تحديث للمحاولة مرة أخرى", False)
                Return
            End If
            Dim sourceUrl As Uri = Nothing
            ' Content is read only when the page the browser ended on is https on the expected
            ' host, so a redirect elsewhere shows a message instead.
            If Not Uri.TryCreate(browser.Source.ToString(), UriKind.Absolute, sourceUrl) OrElse sourceUrl.Scheme <> Uri.UriSchemeHttps OrElse sourceUrl.Host <> "pricewatch.example" Then
                canvas.SetContent("مصدر الأسعار غير متاح — افتح رادار الأسعار", False)
                Return
            End If
            Dim result = Await browser.ExecuteScriptAsync("(() => { const paid = document.querySelector('section.list.paid'); const count = document.querySelector('.count b'); return {authenticated:!!document.querySelector('nav.tabs'), paid:!!paid, count:count?count.textContent.trim():null, rows:paid?Array.from(paid.querySelectorAll('article.card')).map(c=>({name:c.querySelector('h3')?.textContent.trim(),oldPrice:c.querySelector('.tag s')?.textContent.trim(),newPrice:c.querySelector('.tag strong')?.textContent.trim(),percent:c.querySelector('.pct')?.textContent.trim(),date:c.querySelector('time')?.textContent.trim()})):[]}; })()")
            If IsDisposed OrElse requestedPeriod <> PeriodKey() Then Return
            Dim data = JObject.Parse(result)
            Dim count As Integer
            ' The total is updated only for a signed-in page whose count text parses as a
            ' non-negative integer; otherwise the dash set at refresh start remains.
            If CBool(data("authenticated")) AndAlso Integer.TryParse(CStr(data("count")), count) AndAlso count >= 0 Then totalLabel.Text = count.ToString()
            If Not CBool(data("authenticated")) Then
                canvas.SetContent("افتح رادار الأسعار وسجّل الدخول ثم اضغط تحديث لعرض أسعار السوق", False)
            ElseIf CStr(data("count")) = "0" Then
                canvas.SetContent("لا توجد أصناف تغيّر سعرها في السوق خلال الفترة المحددة", False)
            ElseIf Not CBool(data("paid")) Then
                canvas.SetContent("عرض الأسعار يتطلب اشتراكًا متاحًا في رادار الأسعار", False)
            Else
                Dim runs As New List(Of TickerTextRun)
                For Each rowToken In CType(data("rows"), JArray)
                    Dim row = CType(rowToken, JObject)
                    If String.IsNullOrWhiteSpace(CStr(row("name"))) OrElse String.IsNullOrWhiteSpace(CStr(row("oldPrice"))) OrElse String.IsNullOrWhiteSpace(CStr(row("newPrice"))) Then Continue For
                    runs.Add(New TickerTextRun(CStr(row("name")) & "   |   القديم: " & CStr(row("oldPrice")) & " ج   ←   الجديد: " & CStr(row("newPrice")) & " ج   ", Color.Black, True))
                    Dim percent = If(CStr(row("percent")), "").Trim()
                    Dim deltaColor = Color.Black
                    If percent.StartsWith("+", StringComparison.Ordinal) Then deltaColor = Color.FromArgb(0, 170, 65)
                    ' Checks both ASCII hyphen and the Unicode minus sign, since either may prefix
                    ' a falling percentage; with neither sign the text stays black.
                    If percent.StartsWith("-", StringComparison.Ordinal) OrElse percent.StartsWith("−", StringComparison.Ordinal) Then deltaColor = Color.FromArgb(220, 35, 45)
                    runs.Add(New TickerTextRun("(" & percent & ")", deltaColor, False))
                    runs.Add(New TickerTextRun("   " & CStr(row("date")) & "     ◆     ", Color.Black, True))
                Next
                If runs.Count = 0 Then
                    canvas.SetContent("تعذر قراءة أسعار الأصناف من المصدر — افتح رادار الأسعار", False)
                Else
                    canvas.SetRuns(runs)
                End If
            End If
        Catch ex As Exception
            If Not IsDisposed Then canvas.SetContent("تعذر قراءة أسعار السوق — اضغط تحديث أو افتح رادار الأسعار", False)
        Finally
            loading = False
            ' Runs even on early returns inside the Try, so loading is always cleared on this path
            ' and a period changed mid-load gets its own refresh.
            If Not IsDisposed AndAlso requestedPeriod <> PeriodKey() Then RefreshPrices(Me, EventArgs.Empty)
        End Try
    End Sub

End Class
