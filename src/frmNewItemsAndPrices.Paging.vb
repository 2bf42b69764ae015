' Handlers here move between result pages for two online sources, each by adjusting a page number
' or offset field and then awaiting a shared loader. Codna paging passes a one-based page number
' to BrowseCodna, clamped at 1 when going back. The Aumet handlers shift a zero-based offset,
' clamped at 0, and do nothing while their busy flags are set. Clicking a row in any Codna mode
' other than 1 or 2 switches to Products, filtered by that row's code.
Imports System.Data.SqlClient
Imports Microsoft.Web.WebView2.Core
Imports Microsoft.Web.WebView2.WinForms
Imports System.ComponentModel
Imports System.Net.Mail
Imports System.Drawing.Printing
Imports Codna.ErpTls
Imports ClosedXML.Excel
Imports Newtonsoft.Json
Imports System.Net.Http

Partial Public Class frmNewItemsAndPrices
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    ' ===== Aumet Live — Period Paging =====
    Private Async Sub AumetPeriodPrevPage()
        If periodBusy Then Exit Sub
        ' Steps back 100 rows, so an offset of 50 lands on 0 rather than -50.
        periodOffset = Math.Max(0, periodOffset - 100)
        Await LoadAumetPeriod()
    End Sub

    ' ===== Codna — Check login once when the online tab is shown =====
    Private Async Sub CodnaOnlineTabEntered()
        If Me.tabMain.SelectedTab IsNot Me.tabOnline Then Exit Sub
        ' The flag is set before the await, so switching tabs again during the check does not
        ' start a second one.
        If Not codnaChecked Then
            codnaChecked = True
            Await RefreshCodnaLink(False)
        End If
    End Sub

    ' ===== Codna — Browse from the first page =====
    Private Async Sub CodnaBrowseFirstPage()
        Await BrowseCodna(1)
    End Sub

    ' ===== Codna — Categories Sidebar =====
    Private Async Sub CodnaCategoriesRefresh()
        ' Reloads only when categories are loaded and the grid already shows results.
        If Not (codnaCategoriesLoaded AndAlso codnaGrid.DataSource IsNot Nothing) Then Exit Sub
        Await BrowseCodna(1)
    End Sub


    ' ===== Codna — Pagination =====
    Private Async Sub CodnaPrevPage()
        Await BrowseCodna(Math.Max(1, codnaPage - 1))
    End Sub
    Private Async Sub CodnaNextPage()
        ' There is no upper bound here; the page number simply grows by one.
        Await BrowseCodna(codnaPage + 1)
    End Sub


    ' ===== Codna — Search by Enter Key =====
    Private Async Sub CodnaSearch_KeyDown(sender As Object, e As KeyEventArgs)
        If e.KeyCode = Keys.Enter Then
            ' Stops Enter from also reaching the text box as a key press.
            e.SuppressKeyPress = True
            Await BrowseCodna(1)
        End If
    End Sub

    ' ===== Codna — Click on Category Row (open its products) =====
    Private Async Sub CodnaGrid_CellClick(sender As Object, e As DataGridViewCellEventArgs)
        ' Header clicks (row index -1) are ignored.
        If e.RowIndex < 0 OrElse codnaKind.SelectedIndex = 1 Then Exit Sub   ' Only in Category mode

        If codnaKind.SelectedIndex = 2 Then Exit Sub

        Dim dt As DataTable = TryCast(codnaGrid.DataSource, DataTable)
        If dt Is Nothing OrElse Not dt.Columns.Contains("كود") Then Exit Sub

        Dim productCode As String = Convert.ToString(codnaGrid.Rows(e.RowIndex).Cells("كود").Value)
        If productCode = "" Then Exit Sub

        ' Jump to Products grid, filtered by product code
        codnaKind.SelectedIndex = 1   ' Products
        ' The other filters are cleared so that only the product code narrows the results.
        codnaProduct.Text = productCode
        codnaSearch.Text = ""
        codnaDistributor.Text = ""

        Await BrowseCodna(1)
    End Sub

    ' ===== Aumet Live — Paging =====
    Private Async Sub AumetPrevPage()
        If aumetLoading OrElse aumetCancellation IsNot Nothing Then Exit Sub
        ' For example, an offset of 20 with a page size of 50 gives 0.
        aumetOffset = Math.Max(0, aumetOffset - aumetPageSize)
        Await BrowseAumet()
    End Sub

    Private Async Sub AumetNextPage()
        If aumetLoading OrElse aumetCancellation IsNot Nothing Then Exit Sub
        aumetOffset = aumetOffset + aumetPageSize
        Await BrowseAumet()
    End Sub

End Class
