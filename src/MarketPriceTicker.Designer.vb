Imports Microsoft.Web.WebView2.WinForms

Partial Class MarketPriceTicker
    Inherits UserControl

    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then refreshTimer.Dispose()
        MyBase.Dispose(disposing)
        If disposing Then
            tickerFont?.Dispose()
            tickerFonts.Dispose()
            If IO.File.Exists(fontFile) Then
                RemoveFontResourceEx(fontFile, 16, IntPtr.Zero)
            End If
        End If
    End Sub

    Private ReadOnly totalLabel As New Label
    Private ReadOnly period As New ComboBox
    Private ReadOnly refreshButton As New Button
    Private ReadOnly openButton As New Button
    Private ReadOnly canvas As New TickerCanvas
    Private ReadOnly browser As New WebView2
    Private ReadOnly refreshTimer As New Timer With {.Interval = 300000}
End Class
