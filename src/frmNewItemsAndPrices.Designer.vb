Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json.Linq

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmNewItemsAndPrices
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    Private periodChangedOnly As CheckBox
    Private periodFrom As DateTimePicker
    Private periodUntil As DateTimePicker
    Private periodSearch As TextBox
    Private periodGrid As DataGridView
    Private periodStatus As Label
    Private periodNext As Button
    Private periodPrevious As Button
    Private periodToolbar As FlowLayoutPanel
    Private periodOffset As Integer
    Private periodBusy As Boolean

    Private codnaKind As ComboBox
    Private codnaSearch As TextBox
    Private codnaProduct As TextBox
    Private codnaDistributor As TextBox
    Private codnaDate As DateTimePicker
    Private codnaDateTo As DateTimePicker
    Private codnaPeriod As ComboBox
    Private codnaCategory As ComboBox
    Private codnaCategoriesLoaded As Boolean
    Private codnaGrid As DataGridView
    Private codnaStatus As Label
    Private codnaPrevious As Button
    Private codnaNext As Button
    Private codnaJoin As Button
    Private codnaToolbar As FlowLayoutPanel
    Private codnaPage As Integer = 1
    Private codnaBusy As Boolean
    Private codnaChecked As Boolean
    Private Const CodnaMaxDays As Integer = 62
    Private Const CodnaMaxPagesPerDay As Integer = 50
    Private aumetDistributorButton As Button
    Private aumetCatalogButton As Button
    Private aumetProgress As ProgressBar
    Private aumetProgressText As Label
    Private aumetOffset As Integer
    Private aumetNext As Button
    Private aumetPrevious As Button
    Private aumetGrids As New List(Of DataGridView)
    Private aumetLoading As Boolean
    Private aumetCountry As NumericUpDown
    Private aumetRaw As New Dictionary(Of String, Newtonsoft.Json.Linq.JObject)(StringComparer.Ordinal)
    Private aumetLoadedCountry As Integer = -1
    Private aumetSearch As TextBox
    Private aumetNewCount As Integer
    Private aumetChangedCount As Integer
    Private aumetCancellation As Threading.CancellationTokenSource
    Private aumetStart As NumericUpDown
    Private aumetEnd As NumericUpDown
    Private aumetDelay As NumericUpDown
    Private aumetImport As Button
    Private aumetStatus As Label
    Private aumetTabs As TabControl
    Private aumetLogs As TextBox
    Private aumetOffers As DataTable
    Private aumetProducts As DataTable
    Private aumetDistributors As DataTable
    Private Const AumetWebHome As String = "https://marketplace.aumet.com/"
    Private Const AumetLearnProductUrl As String = "https://marketplace.aumet.com/pharmacy/product/search?product_id=186159"
    Private Const AumetCartUrl As String = "https://marketplace.aumet.com/pharmacy/cart"
    Private Const AumetOrdersUrl As String = "https://marketplace.aumet.com/pharmacy/order/history"
    Private ReadOnly Shared CodnaKinds() As String = {"products", "offers", "distributors", "changes"}
    Private ReadOnly Shared AumetWebPages()() As String = New String()() {
        New String() {"home", "الرئيسية", AumetWebHome},
        New String() {"cart", "الكارت", AumetCartUrl},
        New String() {"orders", "الطلبات", AumetOrdersUrl},
        New String() {"distributors", "الموزعين", ""},
        New String() {"catalog", "كتالوج الأصناف", ""},
        New String() {"link", "ربط الأصناف بأوميت", ""},
        New String() {"prices", "تغيّر الأسعار", ""}
    }
    Private aumetWebTabs As TabControl
    Private aumetWebStatus As Label
    Private aumetWebSettings As LocalScreenSettings
    Private aumetWebEnvironmentTask As Threading.Tasks.Task(Of Microsoft.Web.WebView2.Core.CoreWebView2Environment)
    Private ReadOnly aumetWebViews As New Dictionary(Of String, Microsoft.Web.WebView2.WinForms.WebView2)(StringComparer.Ordinal)
    Private aumetWebInitialized As Boolean
    Private Const DrugEyeHost As String = "drugeye.pharorg.com"
    Private Const DrugEyeOrganizationDomain As String = "pharorg.com"
    Private drugCertNote As String = ""
    Private browserStarting As Boolean
    Private Const DrugEyeUrl As String = "https://drugeye.pharorg.com/drugeyeapp/android-search/drugeye-android-live-go.aspx"
    Private drugStarting As Boolean
    Private drugOpened As Boolean
    Private drugNavigationId As ULong

    ''' <summary>
    ''' Required designer variable.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    Friend WithEvents drugView As Microsoft.Web.WebView2.WinForms.WebView2
    Friend WithEvents drugToolbar As System.Windows.Forms.Panel
    Friend WithEvents btnDrugRefresh As System.Windows.Forms.Button

    Friend WithEvents lblDrugStatus As System.Windows.Forms.Label

    Friend WithEvents tabMain As System.Windows.Forms.TabControl
    Friend WithEvents tabRadar As System.Windows.Forms.TabPage
    Friend WithEvents tabDrug As System.Windows.Forms.TabPage
    Friend WithEvents tabOnline As System.Windows.Forms.TabPage
    Friend WithEvents tabMarkt As System.Windows.Forms.TabPage
    Friend WithEvents radarView As Microsoft.Web.WebView2.WinForms.WebView2
    Friend WithEvents browserToolbar As System.Windows.Forms.Panel
    Friend WithEvents btnRefresh As System.Windows.Forms.Button

    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents tabAumet As System.Windows.Forms.TabPage

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeAumetPeriod()
        Dim page As New TabPage("أسعار خلال فترة")
        periodToolbar = New FlowLayoutPanel With {.Dock = DockStyle.Top, .Height = 75, .AutoScroll = True}
        periodFrom = New DateTimePicker With {.Format = DateTimePickerFormat.Short, .Value = Date.Today.AddDays(-30), .Width = 120}
        periodUntil = New DateTimePicker With {.Format = DateTimePickerFormat.Short, .Value = Date.Today, .Width = 120}
        periodChangedOnly = New CheckBox With {.Text = "الأسعار المتغيرة فقط", .Checked = True, .AutoSize = True}
        Dim exportButton As New Button With {.Text = "تصدير تقرير Excel", .AutoSize = True}
        AddHandler exportButton.Click, AddressOf ExportPeriodReport
        periodSearch = New TextBox With {.Width = 180}
        Dim showButton As New Button With {.Text = "عرض الفترة", .AutoSize = True}
        periodPrevious = New Button With {.Text = "السابق", .Enabled = False}
        periodNext = New Button With {.Text = "التالي", .Enabled = False}
        periodStatus = New Label With {.AutoSize = True, .Text = "الفترة بتوقيت القاهرة حسب الرصد؛ المتغير من سجل الأسعار. أفضل سعر من آخر عروض محفوظة وليس ضمانًا لسعر الشراء."}
        periodToolbar.Controls.AddRange(New Control() {
            New Label With {.Text = "من", .AutoSize = True}, periodFrom,
            New Label With {.Text = "إلى", .AutoSize = True}, periodUntil,
            New Label With {.Text = "اسم / كود الصنف", .AutoSize = True}, periodSearch,
            periodChangedOnly, showButton, exportButton, periodPrevious, periodNext, periodStatus})
        periodGrid = New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .AllowUserToDeleteRows = False, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None, .RowHeadersVisible = False}
        page.Controls.Add(periodGrid)
        page.Controls.Add(periodToolbar)
        aumetTabs.TabPages.Add(page)
        AddHandler showButton.Click, AddressOf LoadAumetPeriod
        AddHandler periodNext.Click, AddressOf NextAumetPeriod
        AddHandler periodPrevious.Click, AddressOf PreviousAumetPeriod
        For Each picker As DateTimePicker In New DateTimePicker() {periodFrom, periodUntil}
            AddHandler picker.ValueChanged, AddressOf ResetAumetPeriod
        Next
        AddHandler periodChangedOnly.CheckedChanged, AddressOf ResetAumetPeriod
        AddHandler periodSearch.TextChanged, AddressOf ResetAumetPeriod
        AddHandler aumetCountry.ValueChanged, AddressOf ResetAumetPeriod
    End Sub

    Private Sub ResetAumetPeriod(sender As Object, e As EventArgs)
        If periodBusy Then Return
        periodOffset = 0
        periodGrid.DataSource = Nothing
        periodNext.Enabled = False
        periodPrevious.Enabled = False
    End Sub

    Private Shared Function CairoUtc(value As Date) As Date
        Return TimeZoneInfo.ConvertTimeToUtc(Date.SpecifyKind(value, DateTimeKind.Unspecified), TimeZoneInfo.FindSystemTimeZoneById("Egypt Standard Time"))
    End Function

    Private Shared Function BuildPriceReportTable(batch As JObject) As DataTable
        Dim table As DataTable = BuildPeriodTable(batch)
        Dim rowIndex As Integer
        For Each column As DataColumn In table.Columns
            If column.ColumnName.Contains("آخر تحديث أوميت UTC") Then column.ColumnName = column.ColumnName.Replace("آخر تحديث أوميت UTC", "آخر رصد UTC")
        Next
        For Each columnName As String In New String() {"وقت آخر تغير بالقاهرة", "مخزن آخر تغير", "كود عرض آخر تغير", "حقول تغيرت", "عدد تغيرات الفترة"}
            table.Columns.Add(columnName, GetType(String))
        Next
        For Each priceField As String In New String() {"unit_price", "best_price", "retail_selling_price"}
            For Each suffix As String In New String() {" سابق", " جديد", " فرق"}
                table.Columns.Add(priceField & suffix, GetType(Decimal))
            Next
        Next
        rowIndex = 0
        For Each record As JToken In CType(batch("records"), JArray)
            Dim change As JObject = TryCast(record("change"), JObject)
            If change IsNot Nothing Then
                Dim row As DataRow = table.Rows(rowIndex)
                Dim changedAt As DateTimeOffset = DateTimeOffset.Parse(CStr(change("at")), CultureInfo.InvariantCulture)
                row("وقت آخر تغير بالقاهرة") = TimeZoneInfo.ConvertTime(changedAt, TimeZoneInfo.FindSystemTimeZoneById("Egypt Standard Time")).ToString("yyyy-MM-dd HH:mm:ss")
                row("مخزن آخر تغير") = ProductText(change("after"), "entity.name") & " [" & ProductText(change("after"), "entity_id") & "]"
                row("كود عرض آخر تغير") = ProductText(change("after"), "id")
                row("حقول تغيرت") = change("fields").ToString(Newtonsoft.Json.Formatting.None)
                row("عدد تغيرات الفترة") = CStr(change("count"))
                For Each priceField As String In New String() {"unit_price", "best_price", "retail_selling_price"}
                    Dim before As Decimal? = PeriodNumber(change("before"), priceField)
                    Dim after As Decimal? = PeriodNumber(change("after"), priceField)
                    row(priceField & " سابق") = NumberCell(before)
                    row(priceField & " جديد") = NumberCell(after)
                    If before.HasValue AndAlso after.HasValue Then row(priceField & " فرق") = after.Value - before.Value
                Next
            End If
            rowIndex += 1
        Next
        Return table
    End Function

    Private Shared Function PeriodNumber(item As JToken, path As String) As Decimal?
        Dim number As Decimal
        If AumetCatalogStore.TryNumber(ProductText(item, path), number) Then
            Return number
        Else
            Return Nothing
        End If
    End Function

    Private Shared Function PeriodDiscount(item As JToken) As Decimal?
        Dim best As Decimal? = Nothing
        Dim discounts As JArray = TryCast(item("discounts"), JArray)
        If discounts Is Nothing Then Return Nothing
        For Each discount As JToken In discounts
            Dim value As Decimal? = PeriodNumber(discount, "discount")
            If value.HasValue AndAlso value.Value >= 0D AndAlso value.Value <= 100D AndAlso (Not best.HasValue OrElse value.Value > best.Value) Then best = value
        Next
        Return best
    End Function

    Private Shared Function NumberCell(value As Decimal?) As Object
        Return If(value.HasValue, CObj(value.GetValueOrDefault()), DBNull.Value)
    End Function

    Private Shared Function BuildPeriodTable(batch As JObject) As DataTable
        Dim table As New DataTable()
        For Each columnName As String In New String() {"كود أوميت", "اسم عربي", "اسم إنجليزي", "مخزن أفضل سعر", "مخزن أفضل خصم"}
            table.Columns.Add(columnName, GetType(String))
        Next
        table.Columns.Add("أفضل سعر معلن متاح", GetType(Decimal))
        table.Columns.Add("أفضل خصم معلن %", GetType(Decimal))
        For Each record As JToken In CType(batch("records"), JArray)
            Dim row As DataRow = table.NewRow()
            row(0) = CStr(record("id"))
            Dim names As New List(Of String)
            names.Add(ProductText(record("product"), "label.name"))
            Dim labels As JArray = TryCast(record("product")("labels"), JArray)
            If labels IsNot Nothing Then
                names.AddRange(labels.Select(Function(x) ProductText(x, "name")))
            End If
            row(1) = String.Join(" / ", names.Where(Function(x) Regex.IsMatch(x, "[\u0600-\u06FF]")).Distinct())
            row(2) = String.Join(" / ", names.Where(Function(x) Regex.IsMatch(x, "[A-Za-z]") AndAlso Not Regex.IsMatch(x, "[\u0600-\u06FF]")).Distinct())
            Dim bestPrice As Decimal? = Nothing
            Dim bestDiscount As Decimal? = Nothing
            Dim offers As JArray = CType(record("offers"), JArray)
            For Each entry As JToken In offers
                Dim offer As JToken = entry("offer")
                Dim stock As Decimal? = PeriodNumber(offer, "stock")
                If Not stock.HasValue OrElse stock.Value <= 0D Then Continue For
                Dim price As Decimal? = PeriodNumber(offer, "best_price")
                Dim discount As Decimal? = PeriodDiscount(offer)
                Dim store As String = ProductText(entry("distributor"), "name") & " [" & ProductText(offer, "entity_id") & "]"
                If price.HasValue AndAlso price.Value > 0D AndAlso (Not bestPrice.HasValue OrElse price.Value < bestPrice.Value) Then
                    bestPrice = price
                    row("مخزن أفضل سعر") = store
                End If
                If discount.HasValue AndAlso (Not bestDiscount.HasValue OrElse discount.Value > bestDiscount.Value) Then
                    bestDiscount = discount
                    row("مخزن أفضل خصم") = store
                End If
            Next
            row("أفضل سعر معلن متاح") = NumberCell(bestPrice)
            row("أفضل خصم معلن %") = NumberCell(bestDiscount)
            For Each distributorOffers As IGrouping(Of String, JToken) In offers.GroupBy(Function(x) ProductText(x("offer"), "entity_id"))
                Dim firstEntry As JToken = distributorOffers.First()
                Dim firstOffer As JToken = firstEntry("offer")
                Dim prefix As String = ProductText(firstEntry("distributor"), "name") & " [" & distributorOffers.Key & "] / "
                For Each textColumn As String In New String() {"كود المخزن", "اسم المخزن", "كود الصنف بالمخزن", "كود العرض", "آخر تحديث أوميت UTC", "شروط الخصم", "عدد العروض"}
                    If Not table.Columns.Contains(prefix & textColumn) Then table.Columns.Add(prefix & textColumn, GetType(String))
                Next
                For Each numberColumn As String In New String() {"سعر شراء معلن", "سعر الوحدة", "سعر بيع جمهور", "خصم %", "كمية"}
                    If Not table.Columns.Contains(prefix & numberColumn) Then table.Columns.Add(prefix & numberColumn, GetType(Decimal))
                Next
                row(prefix & "كود المخزن") = distributorOffers.Key
                row(prefix & "اسم المخزن") = ProductText(firstEntry("distributor"), "name")
                row(prefix & "كود الصنف بالمخزن") = ProductText(firstOffer, "item_code")
                row(prefix & "كود العرض") = ProductText(firstOffer, "id")
                row(prefix & "آخر تحديث أوميت UTC") = CStr(firstEntry("updated"))
                row(prefix & "شروط الخصم") = ProductText(firstOffer, "discounts")
                row(prefix & "عدد العروض") = distributorOffers.Count().ToString()
                row(prefix & "سعر شراء معلن") = NumberCell(PeriodNumber(firstOffer, "best_price"))
                row(prefix & "سعر الوحدة") = NumberCell(PeriodNumber(firstOffer, "unit_price"))
                row(prefix & "سعر بيع جمهور") = NumberCell(PeriodNumber(firstOffer, "retail_selling_price"))
                row(prefix & "خصم %") = NumberCell(PeriodDiscount(firstOffer))
                row(prefix & "كمية") = NumberCell(PeriodNumber(firstOffer, "stock"))
            Next
            table.Rows.Add(row)
        Next
        Return table
    End Function

End Class
