' The customers items of the main menu: the customer list, card and statement, the import of
' delivery addresses from Excel, customer requests and SMS. Screens the catalogue does not name sit
' in the customers menu and take the key of the screen they belong to: the delivery areas that of
' the customer card, the incoming calls log and report that of the customer list. The SMS settings
' item the catalogue names (the phone that receives the calls and sends the SMS) sits under the
' WhatsApp settings. While the menu is open, the customer requests' upkeep (expiry, reminders,
' automatic arrival messages) runs every 10 minutes, and a purchase receipt shows which customers'
' requested items arrived.
Partial Public Class frmMainMenu

    Friend WithEvents SMSSettingToolStripMenuItem As New ToolStripMenuItem("إعدادات الرسائل") With {.Name = "SMSSettingToolStripMenuItem"}
    Friend WithEvents ExelToolStripMenuItemعملاء As New ToolStripMenuItem("استيراد عناوين العملاء من Excel") With {.Name = "ExelToolStripMenuItemعملاء"}
    Friend WithEvents DeliveryAreasToolStripMenuItem As New ToolStripMenuItem("إدارة المناطق") With {.Name = "DeliveryAreasToolStripMenuItem"}
    Friend WithEvents IncomingCallLogToolStripMenuItem As New ToolStripMenuItem("سجل المكالمات الواردة") With {.Name = "IncomingCallLogToolStripMenuItem"}
    Friend WithEvents IncomingCallReportToolStripMenuItem As New ToolStripMenuItem("تقرير سجل المكالمات") With {.Name = "IncomingCallReportToolStripMenuItem"}
    Private WithEvents _customerRequestsTimer As New Timer With {.Interval = 600000}
    Private _customerRequestsBusy As Boolean

    Private Sub frmMainMenu_CustomersLoad(sender As Object, e As EventArgs) Handles MyBase.Load
        CustomersToolStripMenuItemGroup.DropDownItems.AddRange(New ToolStripItem() {ExelToolStripMenuItemعملاء, DeliveryAreasToolStripMenuItem, IncomingCallLogToolStripMenuItem, IncomingCallReportToolStripMenuItem})
        Dim items = CType(اعدادتالواتسابToolStripMenuItem.OwnerItem, ToolStripMenuItem).DropDownItems
        items.Insert(items.IndexOf(اعدادتالواتسابToolStripMenuItem) + 1, SMSSettingToolStripMenuItem)
        _customerRequestsTimer.Start()
    End Sub

    Private Sub frmMainMenu_CustomersClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        _customerRequestsTimer.Stop()
    End Sub

    Private Async Sub _customerRequestsTimer_Tick(sender As Object, e As EventArgs) Handles _customerRequestsTimer.Tick
        If _customerRequestsBusy Then Return
        _customerRequestsBusy = True
        Try
            Await CustomerRequestHelper.RunCustomerRequestMaintenanceAsync(cs)
        Catch ex As Exception
            OpenPerfTrace.LogLine("Background", "customer requests: " & ex.Message)
        Finally
            _customerRequestsBusy = False
        End Try
    End Sub

    ''' <summary>
    ''' After a purchase receipt: a notice for each customer whose requested items arrived, when the
    ''' requests' arrival mode shows a message; its button opens the customer requests.
    ''' </summary>
    Friend Sub ShowArrivedCustomerRequests(arrived As CustomerRequestHelper.ArrivedRequestsSummary)
        If arrived.RequestIds.Count = 0 OrElse Not CustomerRequestHelper.ArrivalModeShowsMessage(CustomerRequestHelper.GetCustomerRequestArrivalMode(cs)) Then Return
        Dim items As New List(Of Tuple(Of String, String))
        Using cn As New SqlClient.SqlConnection(cs)
            cn.Open()
            For Each id In arrived.RequestIds
                Using cmd As New SqlClient.SqlCommand("SELECT CustomerName, ProductName, ISNULL(ArrivedBaseQty, RequestedBaseQty) FROM dbo.CustomerRequest WHERE ID=@ID", cn)
                    cmd.Parameters.AddWithValue("@ID", id)
                    Using rd = cmd.ExecuteReader()
                        If rd.Read() Then items.Add(Tuple.Create(rd.GetString(0), rd.GetString(1) & " × " & rd.GetDecimal(2).ToString("0.##")))
                    End Using
                End Using
            Next
        End Using
        For Each customer In items.GroupBy(Function(i) i.Item1)
            Dim toast As New frmCustomerRequestToast With {.OpenRequests = Sub() CustomerRequestsToolStripMenuItem.PerformClick()}
            toast.ShowCustomerReady(customer.Key, customer.Select(Function(i) i.Item2), "افتح الطلبات", Me)
        Next
    End Sub

    Private Sub قائمةالعملاءToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles قائمةالعملاءToolStripMenuItem.Click
        If Not HasScreenPermission("customer_list", قائمةالعملاءToolStripMenuItem.Text) Then Return
        ShowScreen(New frmCustomerRecord1())
    End Sub

    Private Sub اضافةعملاءToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles اضافةعملاءToolStripMenuItem.Click
        If Not HasScreenPermission("customer_entry", اضافةعملاءToolStripMenuItem.Text) Then Return
        Dim card As New frmCustomer()
        card.lblUser.Text = lblUser.Text
        ShowScreen(card)
    End Sub

    Private Sub CustomerLedgerToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CustomerLedgerToolStripMenuItem.Click
        If Not HasScreenPermission("customer_ledger", CustomerLedgerToolStripMenuItem.Text) Then Return
        ShowScreen(New frmCustomerLedger())
    End Sub

    ''' <summary>One requests window; the WhatsApp replies' notice opens it too.</summary>
    Private Sub CustomerRequestsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CustomerRequestsToolStripMenuItem.Click
        If Not HasScreenPermission(CustomerRequestHelper.CustomerRequestsScreenKey, CustomerRequestsToolStripMenuItem.Text) Then Return
        Dim open = Application.OpenForms.OfType(Of frmCustomerRequests)().FirstOrDefault(Function(f) Not f.IsDisposed)
        If open Is Nothing Then
            ShowScreen(New frmCustomerRequests With {.CurrentUserId = lblUser.Text.Trim()})
        Else
            open.Activate()
            open.LoadRequests()
        End If
    End Sub

    Private Sub SendSMSToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SendSMSToolStripMenuItem.Click
        If Not HasScreenPermission("send_sms", SendSMSToolStripMenuItem.Text) Then Return
        Using frm As New frmSendSms()
            frm.ShowDialog(Me)
        End Using
    End Sub

    Private Sub SMSSettingToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SMSSettingToolStripMenuItem.Click
        If Not HasScreenPermission("sms_settings", SMSSettingToolStripMenuItem.Text) Then Return
        Using frm As New frmCallerLinkSettings()
            frm.ShowDialog(Me)
        End Using
    End Sub

    ''' <summary>
    ''' Adds the delivery addresses of a sheet (Excel or CSV: customer code and address columns) to
    ''' the existing customers, after showing what is new, already there or of an unknown code.
    ''' </summary>
    Private Sub ExelToolStripMenuItemعملاء_Click(sender As Object, e As EventArgs) Handles ExelToolStripMenuItemعملاء.Click
        If Not HasScreenPermission("customer_excel", ExelToolStripMenuItemعملاء.Text) Then Return
        Dim path As String
        Using dialog As New OpenFileDialog With {.Filter = "Excel / CSV|*.xlsx;*.xlsm;*.csv|كل الملفات|*.*"}
            If dialog.ShowDialog(Me) <> DialogResult.OK Then Return
            path = dialog.FileName
        End Using
        Dim title As String = ExelToolStripMenuItemعملاء.Text
        Try
            Dim plan = CustomerAddressImport.BuildPlan(cs, path)
            Dim summary As String = "عناوين جديدة: " & plan.NewAddresses & vbCrLf & "موجودة قبل كده: " & plan.AlreadyThere & vbCrLf & "سطور من غير كود أو عنوان: " & plan.EmptyRows &
                                    If(plan.MissingCodes.Count = 0, "", vbCrLf & "أكواد مش موجودة: " & String.Join("، ", plan.MissingCodes))
            If plan.Changed.Count = 0 Then
                MessageBox.Show(Me, summary, title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            ElseIf MessageBox.Show(Me, summary & vbCrLf & vbCrLf & "نضيف العناوين الجديدة؟", title, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                MessageBox.Show(Me, "اتحدثت عناوين " & CustomerAddressImport.ApplyPlan(cs, plan) & " عميل.", title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, title, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub DeliveryAreasToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DeliveryAreasToolStripMenuItem.Click
        If Not HasScreenPermission("customer_entry", DeliveryAreasToolStripMenuItem.Text) Then Return
        Using frm As New frmDeliveryAreas()
            frm.ShowDialog(Me)
        End Using
    End Sub

    Private Sub IncomingCallLogToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles IncomingCallLogToolStripMenuItem.Click
        If Not HasScreenPermission("customer_list", IncomingCallLogToolStripMenuItem.Text) Then Return
        ShowScreen(New frmIncomingCallLog())
    End Sub

    Private Sub IncomingCallReportToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles IncomingCallReportToolStripMenuItem.Click
        If Not HasScreenPermission("customer_list", IncomingCallReportToolStripMenuItem.Text) Then Return
        ShowScreen(New frmIncomingCallReport())
    End Sub

End Class
