' Builds the form: the designer creates the controls, an auto-search timer is added to the form's
' component container, and the setup calls then add grid, selection, button, context-menu and
' delivery-status behaviour.
Imports WeifenLuo.WinFormsUI.Docking

Partial Public Class frmSuspendedSalesInvoices
    Inherits DockContent

    Private WithEvents _autoSearchTimer As Timer
    Private _isFilterLoading As Boolean = False
    Private _isLoadingItemRows As Boolean = False
    Private _selectedInvoiceStockApplied As Boolean = False
    Private useInvoiceDateFilter As Boolean = True
    Private appliedInvoiceDefaultPeriod As String = ""

    Public Sub New()
        InitializeComponent()
        ' The timer constructor needs a container, which may still be Nothing here.
        If components Is Nothing Then
            components = New System.ComponentModel.Container()
        End If
        ' The interval is 5000 ms, so each tick fires five seconds apart; the timer is not started
        ' here.
        _autoSearchTimer = New Timer(components) With {.Interval = 5000}

        ConfigureItemsGrid()
        ConfigureInvoiceSelection()
        EnsureFleetButton()
        EnsureSelectAllButton()
        EnsureInvoiceContextMenu()
        EnsureItemsContextMenu()
        EnsureDeliveryStatusUi()
    End Sub
End Class
