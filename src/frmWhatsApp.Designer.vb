Imports Microsoft.Web.WebView2.WinForms

Partial Class frmWhatsApp

    Private ReadOnly headerPanel As New Panel()
    Private ReadOnly picWhatsApp As New PictureBox()
    Private ReadOnly lblTitle As New Label()
    Private ReadOnly btnToggleSidebar As New Button()

    Private ReadOnly sidebarPanel As New Panel()
    Private ReadOnly sidebarHeader As New Label()
    Private ReadOnly inputCard As New Panel()
    Private ReadOnly lblPhone As New Label()
    Private ReadOnly txtPhone As New TextBox()
    Private ReadOnly lblMessage As New Label()
    Private ReadOnly txtMessage As New TextBox()
    Private ReadOnly btnSend As New Button()
    Private ReadOnly actionsPanel As New FlowLayoutPanel()
    Private ReadOnly btnHome As New Button()
    Private ReadOnly btnRefresh As New Button()
    Private ReadOnly btnOpenSettings As New Button()

    Private ReadOnly statusCard As New Panel()
    Private ReadOnly lblStatusTitle As New Label()
    Private ReadOnly lblStatusValue As New Label()
    Private ReadOnly lblHint As New Label()

    Private ReadOnly webHostPanel As New Panel()
    Private ReadOnly webView As New WebView2()
End Class
