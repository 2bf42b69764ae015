Imports WeifenLuo.WinFormsUI.Docking

' The main window. Its menu items carry the names of the screen catalogue in EmployeeHelper.2.vb;
' each item's Click handler checks HasScreenPermission with the catalogue's key and opens the
' screen through ShowScreen. Screens of an area are joined in that area's frmMainMenu.<Area>.vb.
Public Class frmMainMenu
    Private ReadOnly _clock As New Timer With {.Interval = 1000}

    ''' <summary>
    ''' True when the logged-in user's role grants the screen. Otherwise the user is told and the
    ''' result is False.
    ''' </summary>
    Public Function HasScreenPermission(screenKey As String, Optional screenTitle As String = "") As Boolean
        ' Until EmployeeHelper joins the build only the Admin user type holds every screen.
        If lblUserType.Text.Trim().Equals("Admin", StringComparison.OrdinalIgnoreCase) Then Return True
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

    Public Sub OpenSalesInvoiceForCustomer(customerCode As String)
    End Sub

    Public Sub OpenSalesInvoiceForWhatsAppOrder(orderId As Integer)
    End Sub

    Public Sub OpenFleetManagementScreen()
    End Sub

    Private Sub frmMainMenu_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        AppBranding.Apply(Me)
        lblPosPoint.Text = If(FinanceRuntimeContext.CurrentPosPointName <> "", "نقطة البيع: " & FinanceRuntimeContext.CurrentPosPointName, "")
        AddHandler _clock.Tick, Sub() lblDateTime.Text = Date.Now.ToString("yyyy/MM/dd  hh:mm:ss tt")
        _clock.Start()
    End Sub

    Private Sub frmMainMenu_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        _clock.Stop()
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
