Imports WeifenLuo.WinFormsUI.Docking

' The main window. Its menu items carry the names of the screen catalogue in EmployeeHelper.ScreenCatalogue.vb;
' each item's Click handler checks HasScreenPermission with the catalogue's key and opens the
' screen through ShowScreen. Screens of an area are joined in that area's frmMainMenu.<Area>.vb.
Public Class frmMainMenu
    Private ReadOnly _clock As New Timer With {.Interval = 1000}
    Private ReadOnly _branchSyncTimer As New Timer With {.Interval = 15000}
    Private _branchSyncRunning As Boolean

    ''' <summary>
    ''' True when the logged-in user's role grants the screen. Otherwise the user is told and the
    ''' result is False.
    ''' </summary>
    Public Function HasScreenPermission(screenKey As String, Optional screenTitle As String = "") As Boolean
        If EmployeeHelper.GetCurrentUserAllowedScreenKeys(cs, lblUser.Text.Trim(), lblUserType.Text.Trim()).Contains(screenKey) Then Return True
        MessageBox.Show(Me, "ليس لديك صلاحية لفتح شاشة: " & If(String.IsNullOrWhiteSpace(screenTitle), screenKey, screenTitle), "الصلاحيات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Return False
    End Function

    ''' <summary>
    ''' Docks a DockContent screen in DockPanel1 and shows any other screen as its own window.
    ''' </summary>
    Friend Sub ShowScreen(screen As Form)
        Dim content As DockContent = TryCast(screen, DockContent)
        If content IsNot Nothing Then
            DockingHelper.ShowDockContent(content, DockPanel1)
        Else
            screen.Show(Me)
        End If
    End Sub

    ''' <summary>
    ''' A new sales invoice for the customer, e.g. the caller of an incoming call.
    ''' </summary>
    Public Sub OpenSalesInvoiceForCustomer(customerCode As String)
        If Not HasScreenPermission("pos_sales", POSToolStripMenuItem.Text) Then Return
        OpenSalesInvoice().SelectCustomerByCode(customerCode)
    End Sub

    ''' <summary>
    ''' The sales invoice of a WhatsApp order: the open one that holds it, else a new one filled
    ''' from the order.
    ''' </summary>
    Public Sub OpenSalesInvoiceForWhatsAppOrder(orderId As Integer)
        If Not HasScreenPermission("pos_sales", POSToolStripMenuItem.Text) Then Return
        Dim holding As frmPOS = Application.OpenForms.OfType(Of frmPOS)().FirstOrDefault(Function(f) Not f.IsDisposed AndAlso f.PendingWhatsAppOrderId = orderId)
        If holding IsNot Nothing Then
            ShowScreen(holding)
            Return
        End If
        OpenSalesInvoice().LoadWhatsAppOrderDraft(orderId)
    End Sub

    Public Sub OpenFleetManagementScreen()
        ShowScreen(If(Application.OpenForms.OfType(Of frmFleetManagement)().FirstOrDefault(Function(f) Not f.IsDisposed), New frmFleetManagement()))
    End Sub

    Private Sub frmMainMenu_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        AppBranding.Apply(Me)
        lblPosPoint.Text = If(FinanceRuntimeContext.CurrentPosPointName <> "", "نقطة البيع: " & FinanceRuntimeContext.CurrentPosPointName, "")
        AddHandler _clock.Tick, Sub() lblDateTime.Text = Date.Now.ToString("yyyy/MM/dd  hh:mm:ss tt")
        _clock.Start()
        StartBackgroundServices()
    End Sub

    ''' <summary>
    ''' The work that runs for as long as the main menu is open: automatic backup, the stock file
    ''' for Talabat, the ERP cloud link, branch synchronisation, the market price ticker and the
    ''' warning about an old backup; each decides from its own settings whether to act. The caller-ID
    ''' listener waits for the calls and SMS polls of the pharmacy's phone.
    ''' </summary>
    Private Sub StartBackgroundServices()
        Dim connectionString As String = cs
        AutoBackupSchedulerHelper.InitializeAutoBackupScheduler()
        TalbatStockSyncHelper.StartTalbatStockSyncScheduler(connectionString)
        OfflineWebLink.ErpCloudScheduler.Start(connectionString)
        AddHandler _branchSyncTimer.Tick, AddressOf BranchSyncTimer_Tick
        _branchSyncTimer.Start()
        Controls.Add(New MarketPriceTicker With {.Dock = DockStyle.Bottom})
        DockPanel1.BringToFront()
        ShowBackupWarningIfOverdue(connectionString)
        CallerIdIntegration.Start()
    End Sub

    Private Async Sub BranchSyncTimer_Tick(sender As Object, e As EventArgs)
        If _branchSyncRunning Then Return
        _branchSyncRunning = True
        Dim connectionString As String = cs
        Try
            Await Task.Run(Sub() RunBranchSyncCycle(connectionString))
        Catch ex As Exception
            OpenPerfTrace.LogLine("Background", "branch sync: " & ex.Message)
        Finally
            _branchSyncRunning = False
        End Try
    End Sub

    Private Sub ShowBackupWarningIfOverdue(connectionString As String)
        Dim age As BackupAgeHelper.BackupAgeResult = BackupAgeHelper.CheckBackupAge(connectionString)
        If age Is Nothing OrElse Not age.IsOverdue Then Return
        Dim toast As New frmCustomerRequestToast With {.OpenRequests = Sub() نسخاحتياطيToolStripMenuItem.PerformClick()}
        toast.ShowBackupWarning(BackupAgeHelper.BuildWarningText(age), نسخاحتياطيToolStripMenuItem.Text, Me)
    End Sub

    Private Sub frmMainMenu_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        _clock.Stop()
        _branchSyncTimer.Stop()
        CallerIdIntegration.StopListening()
    End Sub

    Private Sub التفعيلToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles التفعيلToolStripMenuItem.Click
        If Not HasScreenPermission("activation", التفعيلToolStripMenuItem.Text) Then Return
        Using activation As New frmActivation()
            activation.ShowDialog(Me)
        End Using
    End Sub

    Private Sub LogoutToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles LogoutToolStripMenuItem.Click
        Close()
    End Sub
End Class
