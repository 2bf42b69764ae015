' The WhatsApp screens on the main menu.
Partial Public Class frmMainMenu

    ' No catalogue item opens the protection screen; it sits under the WhatsApp settings item and
    ' takes that item's permission.
    Private WithEvents WhatsAppProtectionToolStripMenuItem As New ToolStripMenuItem("الحماية من الحظر (واتساب)") With {.Name = "WhatsAppProtectionToolStripMenuItem"}

    Private Sub frmMainMenu_WhatsAppLoad(sender As Object, e As EventArgs) Handles MyBase.Load
        WebView2PaintFilter.Install()
        Dim items = CType(اعدادتالواتسابToolStripMenuItem.OwnerItem, ToolStripMenuItem).DropDownItems
        items.Insert(items.IndexOf(اعدادتالواتسابToolStripMenuItem) + 1, WhatsAppProtectionToolStripMenuItem)
    End Sub

    Private Sub WhatsAppProtectionToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles WhatsAppProtectionToolStripMenuItem.Click
        If Not HasScreenPermission("whatsapp_settings", WhatsAppProtectionToolStripMenuItem.Text) Then Return
        Using frm As New frmWhatsAppProtection()
            frm.ShowDialog(Me)
        End Using
    End Sub

End Class
