Imports ClosedXML.Excel
Imports Newtonsoft.Json.Linq

' The catalogue tabs' members that the other pieces of this form call: the Codna Drug browse
' (paging, category search, the product double-click and the API key), the saved Aumet
' marketplace data (SQLite pages, exports, the period price report) and the Aumet web tabs.
Partial Public Class frmNewItemsAndPrices

    Private Const aumetPageSize As Integer = 100
    Private ReadOnly codnaPageSize As Integer = 100
    Private codnaOffset As Integer
    ''' <summary>Grid row index → the product it shows ("id", "name"), for the double-click.</summary>
    Private ReadOnly Codna_rows As New Dictionary(Of Integer, JObject)
    Private ReadOnly arCodnaApi As New CodnaApiKey()

    ''' <summary>The stop button and closing the form end a running marketplace import.</summary>
    Private WriteOnly Property aumetStop As Boolean
        Set(value As Boolean)
            If value Then aumetCancellation?.Cancel()
        End Set
    End Property

    ''' <summary>The install's catalogue key, kept in SQL for every device.</summary>
    Friend NotInheritable Class CodnaApiKey
        Friend Sub SaveApiKey(key As String)
            FenvizoCatalogAccess.Save(cs, key)
        End Sub
    End Class

    ''' <summary>What one catalogue browse fetches with: connection, report kind, product and
    ''' distributor codes, and the screen to renew the subscription on.</summary>
    Friend NotInheritable Class accScope
        Friend jqb As String
        Friend jqc As String
        Friend jqd As String
        Friend jqe As String
        Friend jqf As frmNewItemsAndPrices
    End Class

    Partial Friend NotInheritable Class acc
        Friend jqm As accScope
        Friend jqk As FenvizoCatalogAccess
        Friend jql As String
    End Class

#Region "Codna Drug browse"

    Private Async Sub RunCodnaSearch()
        Await BrowseCodna(codnaOffset \ codnaPageSize + 1)
    End Sub

    ''' <summary>The search button: the categories are read again with the next browse, which
    ''' starts from the first page.</summary>
    Private Sub RefreshCodnaCategories()
        codnaCategoriesLoaded = False
        codnaOffset = 0
        RunCodnaSearch()
    End Sub

    ''' <summary>Enter in the search box looks in every category from the first page.</summary>
    Private Async Function SearchCodnaAllCategories() As Task
        codnaOffset = 0
        If codnaCategory.SelectedIndex > 0 Then
            ' The category change runs the search.
            codnaCategory.SelectedIndex = 0
        Else
            Await BrowseCodna(1)
        End If
    End Function

    Private Sub ResetCodnaBrowse()
        codnaOffset = 0
        codnaPrevious_Click()
    End Sub

    ''' <summary>Shows the distributors' offers of one product.</summary>
    Private Async Function ShowCodnaItemPages(productId As String, productName As String) As Task
        If productId = "" OrElse codnaBusy Then Return
        codnaKind.SelectedIndex = 1
        codnaSearch.Text = ""
        codnaDistributor.Text = ""
        codnaProduct.Text = productId
        codnaOffset = 0
        Await BrowseCodna(1)
        If Not IsDisposed Then codnaStatus.Text = productName.Replace(Environment.NewLine, " / ") & " | " & codnaStatus.Text
    End Function

    Private Function ExportCodnaExcel() As Task
        ExportCodna_Click()
        Return Task.CompletedTask
    End Function

    ''' <summary>A newly saved key is used from the next browse on, with its own categories.</summary>
    Private Sub InitializeCodnaClient()
        codnaCategoriesLoaded = False
        codnaChecked = False
    End Sub

#End Region

#Region "Aumet saved catalogue"

    Private Sub OpenAumetProduct(grid As DataGridView, table As DataTable, e As DataGridViewCellEventArgs)
        Dim viewer As New CellDetailsViewer(Nothing) With {.Grid = grid, .Table = table, .OwnerForm = Me}
        viewer.ShowCellDetails(grid, e)
    End Sub

    Private Shared Function BrowseAumetDb(databasePath As String, countryId As Integer, tab As Integer, search As String, offset As Integer) As JObject
        Return New AumetPageReader(Nothing) With {.DatabasePath = databasePath, .Scope = countryId, .ResultKind = tab, .Filter = search, .Offset = offset}.ReadPage()
    End Function

    Private Shared Sub ExportAumetExcelDb(databasePath As String, tab As Integer, countryId As Integer, search As String, displayedProducts As DataTable, savePath As String)
        Dim exporter As New AumetExcelExporter(Nothing) With {.Table = displayedProducts, .FilePath = savePath,
            .Options = New AumetExportOptions(Nothing) With {.DatabasePath = databasePath, .ResultKind = tab, .Scope = countryId, .Filter = search}}
        exporter.Export()
    End Sub

    Private Shared Function SaveAumetChangesDb(root As JObject, catalogMode As Boolean, databasePath As String, countryId As Integer) As Integer()
        Return New ComparedPageWriter With {.DatabasePath = databasePath, .ItemId = countryId, .Page = root, .ToOld = catalogMode}.Save()
    End Function

    Private Shared Function PersistDistributorsDirectory(databasePath As String, distributors As List(Of AumetDistributorInfo), countryId As Integer) As Integer
        Return New DistributorWriter With {.DatabasePath = databasePath, .Scope = countryId, .Distributors = distributors}.Save()
    End Function

    ''' <summary>One page of 100 products for the period: recorded price changes and the offers
    ''' seen in it.</summary>
    Private Shared Function LoadAumetPeriodPage(countryId As Integer, fromUtc As Date, untilUtc As Date, catalog As String, query As String, changedOnly As Boolean, pageOffset As Integer) As JObject
        Using store = AumetCatalogStore.OpenShared(catalog, 20)
            Return store.PriceReport(countryId, fromUtc, untilUtc, query, pageOffset, changedOnly)
        End Using
    End Function

    Private Shared Function AumetPeriodTable(result As JObject) As DataTable
        Return BuildPriceReportTable(result)
    End Function

    ''' <summary>Every page of the period report in one sheet; the distributor columns of all
    ''' pages are merged.</summary>
    Private Shared Sub SaveAumetPeriodExcel(filePath As String, countryId As Integer, fromUtc As Date, untilUtc As Date, catalog As String, query As String, changedOnly As Boolean)
        Dim report As DataTable = Nothing
        Dim offset = 0
        Do
            Dim page = LoadAumetPeriodPage(countryId, fromUtc, untilUtc, catalog, query, changedOnly, offset)
            Dim table = BuildPriceReportTable(page)
            If report Is Nothing Then report = table Else report.Merge(table, False, MissingSchemaAction.Add)
            If Not CBool(page("hasMore")) Then Exit Do
            offset += 100
        Loop
        Using workbook As New XLWorkbook()
            workbook.Worksheets.Add(report, "Aumet")
            workbook.SaveAs(filePath)
        End Using
    End Sub

    Private Sub NextAumetPeriod(sender As Object, e As EventArgs)
        aumetNext_Click()
    End Sub

    Private Sub PreviousAumetPeriod(sender As Object, e As EventArgs)
        AumetPeriodPrevPage()
    End Sub

#End Region

#Region "Aumet web tabs"

    Private Sub LoadCurrentAumetTab(sender As Object, e As EventArgs)
        LoadAumetPage(CurrentAumetKey())
    End Sub

    Private Sub MainTabChangedForAumet(sender As Object, e As EventArgs)
        AumetTabSelected()
    End Sub

    Private Sub UnwatchAumetSession(sender As Object, e As EventArgs)
        RemoveAumetHandler()
    End Sub

#End Region

End Class
