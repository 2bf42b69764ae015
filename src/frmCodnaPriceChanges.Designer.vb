Imports Microsoft.Web.WebView2.WinForms
Imports WeifenLuo.WinFormsUI.Docking

Partial Class frmCodnaPriceChanges
    Inherits DockContent

    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then view.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    Private ReadOnly view As WebView2 = New WebView2 With {.Dock = DockStyle.Fill}
End Class
