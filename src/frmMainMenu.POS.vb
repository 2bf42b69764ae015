' The sales screens of the main menu: sales invoice, sales return, quotation and its list, service
' billing. Each item checks its catalogue key (EmployeeHelper.ScreenCatalogue.vb) first.
Partial Public Class frmMainMenu
    ''' <summary>The catalogue's «قائمة عروض الأسعار» item, placed under the quotation item.</summary>
    Friend WithEvents QuotationToolStripMenuItem1 As New ToolStripMenuItem("قائمة عروض الأسعار") With {.Name = "QuotationToolStripMenuItem1"}

    Private Sub frmMainMenu_POS_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim menu = QuotationToolStripMenuItem.Owner
        If menu IsNot Nothing AndAlso Not menu.Items.Contains(QuotationToolStripMenuItem1) Then menu.Items.Insert(menu.Items.IndexOf(QuotationToolStripMenuItem) + 1, QuotationToolStripMenuItem1)
    End Sub

    ''' <summary>
    ''' Opens a new sales invoice tab for the logged-in user. The employee serial is the one the
    ''' login left on the default sales screen, which the other sales screens read too.
    ''' </summary>
    Friend Function OpenSalesInvoice() As frmPOS
        Dim sale As New frmPOS()
        sale.lblUser.Text = lblUser.Text
        sale.lblUserType.Text = lblUserType.Text
        sale.lblUser1.Text = frmPOS.lblUser1.Text
        ShowScreen(sale)
        Return sale
    End Function

    ''' <summary>Brings up a screen kept as its default instance, which other screens send work to.</summary>
    Private Sub ShowDefaultScreen(screen As Form)
        If screen.Visible Then
            screen.Activate()
        Else
            ShowScreen(screen)
        End If
    End Sub

    Private Sub POSToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles POSToolStripMenuItem.Click
        If Not HasScreenPermission("pos_sales", POSToolStripMenuItem.Text) Then Return
        OpenSalesInvoice()
    End Sub

    Private Sub SalesReturnToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SalesReturnToolStripMenuItem.Click
        If Not HasScreenPermission("sales_return", SalesReturnToolStripMenuItem.Text) Then Return
        frmSalesReturn.lblUser.Text = lblUser.Text
        ShowDefaultScreen(frmSalesReturn)
    End Sub

    Private Sub QuotationToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles QuotationToolStripMenuItem.Click
        If Not HasScreenPermission("quotation_entry", QuotationToolStripMenuItem.Text) Then Return
        ShowScreen(New frmQuotation())
    End Sub

    Private Sub QuotationToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles QuotationToolStripMenuItem1.Click
        If Not HasScreenPermission("quotation_list", QuotationToolStripMenuItem1.Text) Then Return
        Dim quotations As New frmQuotation()
        ShowScreen(quotations)
        quotations.ShowList()
    End Sub

    Private Sub ServiceBillingToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles ServiceBillingToolStripMenuItem1.Click
        If Not HasScreenPermission("service_billing", ServiceBillingToolStripMenuItem1.Text) Then Return
        ShowDefaultScreen(frmServiceBilling)
    End Sub
End Class
