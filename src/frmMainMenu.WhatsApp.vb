' The WhatsApp screens on the main menu, and the WhatsApp work it runs in the background while the
' program is open: orders taken on WhatsApp pulled into the inbox with their alerts, order stages
' pushed back, customer and opt-out replies read, the catalogue and customers synced to Lamma, the
' send log kept, and WhatsApp Web loaded at start when the settings ask for it.
Partial Public Class frmMainMenu

    ' No catalogue item opens these two screens; they sit under the WhatsApp settings item and
    ' take that item's permission.
    Private WithEvents WhatsAppProtectionToolStripMenuItem As New ToolStripMenuItem("الحماية من الحظر (واتساب)") With {.Name = "WhatsAppProtectionToolStripMenuItem"}
    Private WithEvents WhatsAppWebToolStripMenuItem As New ToolStripMenuItem("واتساب ويب") With {.Name = "WhatsAppWebToolStripMenuItem"}

    Private WithEvents _whatsAppTimer As New Timer With {.Interval = 60000}
    Private _whatsAppBusy As Boolean
    Private _whatsAppAlertMark As Integer = -1
    Private _lammaSyncedAt As Date = Date.MinValue
    Private Const LammaSyncMinutes As Integer = 30

    Private Sub frmMainMenu_WhatsAppLoad(sender As Object, e As EventArgs) Handles MyBase.Load
        WebView2PaintFilter.Install()
        Dim items = CType(اعدادتالواتسابToolStripMenuItem.OwnerItem, ToolStripMenuItem).DropDownItems
        Dim at = items.IndexOf(اعدادتالواتسابToolStripMenuItem)
        items.Insert(at + 1, WhatsAppWebToolStripMenuItem)
        items.Insert(at + 1, WhatsAppProtectionToolStripMenuItem)
        If WhatsAppHelper.IsWebBackgroundLoadEnabled() Then PreloadWhatsAppWeb()
        _whatsAppTimer.Start()
    End Sub

    Private Sub frmMainMenu_WhatsAppClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        _whatsAppTimer.Stop()
    End Sub

    Private Sub اعدادتالواتسابToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles اعدادتالواتسابToolStripMenuItem.Click
        If Not HasScreenPermission("whatsapp_settings", اعدادتالواتسابToolStripMenuItem.Text) Then Return
        Using frm As New frmWhatsAppSetting()
            frm.ShowDialog(Me)
        End Using
    End Sub

    Private Sub WhatsAppProtectionToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles WhatsAppProtectionToolStripMenuItem.Click
        If Not HasScreenPermission("whatsapp_settings", WhatsAppProtectionToolStripMenuItem.Text) Then Return
        Using frm As New frmWhatsAppProtection()
            frm.ShowDialog(Me)
        End Using
    End Sub

    Private Sub WhatsAppWebToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles WhatsAppWebToolStripMenuItem.Click
        If Not HasScreenPermission("whatsapp_settings", WhatsAppWebToolStripMenuItem.Text) Then Return
        ' The window only hides when closed, so the signed-in WhatsApp Web stays loaded for sending.
        ShowScreen(If(Application.OpenForms.OfType(Of frmWhatsApp)().FirstOrDefault(Function(f) Not f.IsDisposed), New frmWhatsApp()))
    End Sub

    Private Sub WhatsAppOrdersToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles WhatsAppOrdersToolStripMenuItem.Click
        If Not HasScreenPermission(WhatsAppOrderInbox.WhatsAppOrdersScreenKey, WhatsAppOrdersToolStripMenuItem.Text) Then Return
        OpenWhatsAppOrders(0)
    End Sub

    ''' <summary>The orders inbox (one window), showing the given order when there is one.</summary>
    Friend Sub OpenWhatsAppOrders(orderId As Integer)
        Dim frm = Application.OpenForms.OfType(Of frmWhatsAppOrders)().FirstOrDefault(Function(f) Not f.IsDisposed)
        If frm Is Nothing Then
            frm = New frmWhatsAppOrders() With {.CurrentUserId = lblUser.Text.Trim()}
            ShowScreen(frm)
        Else
            frm.Activate()
        End If
        If orderId > 0 Then frm.ShowOrder(orderId)
    End Sub

    Private Async Sub PreloadWhatsAppWeb()
        Try
            Await WhatsAppWebBackgroundSender.GetInstance().EnsureBrowserReadyAsync()
        Catch ex As Exception
            OpenPerfTrace.LogLine("Background", "WhatsApp Web preload: " & ex.Message)
        End Try
    End Sub

    Private Async Sub _whatsAppTimer_Tick(sender As Object, e As EventArgs) Handles _whatsAppTimer.Tick
        If _whatsAppBusy Then Return
        _whatsAppBusy = True
        Try
            Await RunWhatsAppBackgroundAsync()
        Catch ex As Exception
            OpenPerfTrace.LogLine("Background", "WhatsApp: " & ex.Message)
        Finally
            _whatsAppBusy = False
        End Try
    End Sub

    Friend Async Function RunWhatsAppBackgroundAsync() As Task
        WhatsAppOrderClaimHelper.MarkDeviceSeen(cs, lblUser.Text.Trim())
        ' Orders open in a sales invoice on this PC stay held by it.
        WhatsAppOrderClaimHelper.RenewClaims(cs, Application.OpenForms.OfType(Of frmPOS)().Where(Function(f) Not f.IsDisposed).Select(Function(f) f.PendingWhatsAppOrderId))
        Await LammaOrderSync.PullAsync(cs)
        Await LammaOrderSync.PushStagesAsync(cs)
        If WhatsAppOrderClaimHelper.ShouldShowAlertsHere(cs) Then
            For Each order In WhatsAppOrderClaimHelper.LoadNewOrdersForAlert(cs, _whatsAppAlertMark)
                Dim orderId As Integer = order.OrderId
                Dim toast As New frmCustomerRequestToast With {.OpenRequests = Sub() OpenWhatsAppOrders(orderId)}
                toast.ShowWhatsAppOrder(order.CustomerName, order.Lines, "افتح الأوردر")
            Next
        End If
        Dim replies = Await CustomerRequestHelper.CheckCustomerRepliesAsync(cs)
        If replies.Confirmations.Count + replies.Questions.Count > 0 Then
            Dim toast As New frmCustomerRequestToast With {.OpenRequests = Sub() CustomerRequestsToolStripMenuItem.PerformClick()}
            toast.ShowReplies(replies)
        End If
        For Each optedOut In Await WhatsAppGuard.ScanLammaOptOutsAsync()
            OpenPerfTrace.LogLine("Background", "WhatsApp opt-out: " & optedOut)
        Next
        WhatsAppGuard.CleanupOldSendLog()
        If Date.Now >= _lammaSyncedAt.AddMinutes(LammaSyncMinutes) Then
            _lammaSyncedAt = Date.Now
            Await LammaCatalogSync.SyncAsync(cs)
        End If
    End Function

End Class
