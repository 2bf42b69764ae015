''' <summary>
''' Windows form that lists the SQL Server instances found on the machine and configures one of them
''' for TCP access on a chosen port, either by copying the generated commands to the clipboard or by
''' running them elevated. LoadInstances fills _instances from the helper and stores each instance
''' object in its grid row's Tag, which SelectedInstance later reads back through the current row.
''' Both action buttons pass through ValidateSelection, which rejects a missing selection or a port
''' already used by another loaded instance. After an elevated run the list is reloaded and the
''' result is verified against the refreshed data, while UpdateHint rebuilds the client connection
''' hint from local addresses and the port.
''' </summary>
Public Class frmSqlNetworkSetup

    ''' <summary>
    ''' Shared state, replaced on every load; grid row tags, port conflict checks and post-apply
    ''' verification all read from it.
    ''' </summary>
    Private _instances As New List(Of SqlNetworkSetupHelper.SqlInstanceInfo)

    Private Sub frmSqlNetworkSetup_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        LoadInstances()
    End Sub

    ''' <summary>
    ''' When selectId is blank the instance named in the app connection string is preselected
    ''' instead.
    ''' </summary>
    Private Sub LoadInstances(Optional selectId As String = "")
        dgvInstances.Rows.Clear()
        Try
            _instances = SqlNetworkSetupHelper.GetInstalledInstances()
        Catch ex As Exception
            ' A failed registry read falls back to an empty list, so the count check below
            ' disables the actions instead of the form failing to open.
            _instances = New List(Of SqlNetworkSetupHelper.SqlInstanceInfo)()
            txtLog.Text = "تعذر قراية SQL Server من الريجستري: " & ex.Message
        End Try

        If _instances.Count = 0 Then
            lblInstances.Text = "مفيش SQL Server متثبت على الجهاز ده — الشاشة دي بتتشغل على جهاز السيرفر بس."
            btnApply.Enabled = False
            btnCopy.Enabled = False
            UpdateHint()
            Return
        End If

        btnApply.Enabled = True
        btnCopy.Enabled = True

        For Each inst In _instances
            Dim rowIndex = dgvInstances.Rows.Add(
                inst.InstanceName,
                inst.InstanceId,
                If(inst.TcpEnabled, "شغال", "مقفول"),
                If(inst.TcpPort = "", "—", inst.TcpPort),
                If(inst.DynamicPorts = "", "—", inst.DynamicPorts),
                inst.ServiceStatus)
            ' The row keeps its instance object so the selection maps back without relying on row
            ' order matching _instances.
            dgvInstances.Rows(rowIndex).Tag = inst
            dgvInstances.Rows(rowIndex).Cells(colTcp.Index).Style.ForeColor =
                If(inst.TcpEnabled, Color.SeaGreen, Color.Firebrick)
        Next

        ' اختار نفس الـ instance اللي البرنامج بيسكتله، أو اللي اتمرر
        Dim targetId = If(selectId <> "", selectId, GuessCurrentInstanceId())
        For Each row As DataGridViewRow In dgvInstances.Rows
            ' DirectCast is safe here because every row was given a Tag in the loop above.
            If String.Equals(DirectCast(row.Tag, SqlNetworkSetupHelper.SqlInstanceInfo).InstanceId, targetId, StringComparison.OrdinalIgnoreCase) Then
                row.Selected = True
                ' CurrentCell must be set too, since SelectedInstance reads CurrentRow rather than
                ' the Selected flag.
                dgvInstances.CurrentCell = row.Cells(0)
                Exit For
            End If
        Next

        UpdateHint()
    End Sub

    ''' <summary>
    ''' Takes the instance name from the connection string's data source, e.g.
    ''' "SERVER\SQLEXPRESS,1433" becomes "SQLEXPRESS" after cutting at the backslash and then the
    ''' comma; a source without a backslash maps to the default instance MSSQLSERVER. Any parse
    ''' error is swallowed and the first instance's id, or "" when none exist, is used.
    ''' </summary>
    Private Function GuessCurrentInstanceId() As String
        Try
            Dim csb As New Data.SqlClient.SqlConnectionStringBuilder(ModCS.cs)
            Dim src = (If(csb.DataSource, "")).Trim()
            Dim instName = If(src.Contains("\"), src.Substring(src.IndexOf("\"c) + 1), "MSSQLSERVER")
            If instName.Contains(",") Then instName = instName.Substring(0, instName.IndexOf(","c))
            Dim match = _instances.FirstOrDefault(Function(i) String.Equals(i.InstanceName, instName.Trim(), StringComparison.OrdinalIgnoreCase))
            If match IsNot Nothing Then Return match.InstanceId
        Catch
        End Try
        Return If(_instances.Count > 0, _instances(0).InstanceId, "")
    End Function

    Private Function SelectedInstance() As SqlNetworkSetupHelper.SqlInstanceInfo
        If dgvInstances.CurrentRow Is Nothing Then Return Nothing
        Return TryCast(dgvInstances.CurrentRow.Tag, SqlNetworkSetupHelper.SqlInstanceInfo)
    End Function

    Private Function CurrentOptions() As SqlNetworkSetupHelper.SqlNetworkOptions
        Return New SqlNetworkSetupHelper.SqlNetworkOptions() With {
            .Port = Convert.ToInt32(numPort.Value),
            .OpenFirewall = chkFirewall.Checked,
            .EnableBrowser = chkBrowser.Checked,
            .RestartService = chkRestart.Checked
        }
    End Function

    ''' <summary>
    ''' Shows the "ip,port" server name clients should type, using the first local IPv4 address or a
    ''' placeholder when there is none, and lists all addresses when there are several.
    ''' </summary>
    Private Sub UpdateHint()
        Dim ips = SqlNetworkSetupHelper.GetLocalIPv4Addresses()
        Dim firstIp = If(ips.Count = 0, "IP-السيرفر", ips(0))
        lblClientHint.Text = "على أجهزة الكاشير: اسم السيرفر في شاشة الاتصال = " & firstIp & "," & numPort.Value.ToString() &
            If(ips.Count > 1, "   (عناوين الجهاز ده: " & String.Join(" / ", ips) & ")", "")
    End Sub

    Private Sub numPort_ValueChanged(sender As Object, e As EventArgs) Handles numPort.ValueChanged
        UpdateHint()
    End Sub

    ''' <summary>
    ''' Returns the chosen instance through ByRef so callers reuse it without reading the grid
    ''' again.
    ''' </summary>
    Private Function ValidateSelection(ByRef instance As SqlNetworkSetupHelper.SqlInstanceInfo) As Boolean
        instance = SelectedInstance()
        If instance Is Nothing Then
            MessageBox.Show("اختار الـ SQL Server من الجدول الأول.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If
        ' The port is checked against every loaded instance, so two instances cannot be set to the
        ' same port.
        Dim conflict = SqlNetworkSetupHelper.FindPortConflict(_instances, instance, Convert.ToInt32(numPort.Value))
        If conflict IsNot Nothing Then
            MessageBox.Show("البورت " & numPort.Value.ToString() & " مستخدم بالفعل في " & conflict.InstanceName &
                            " (" & conflict.InstanceId & ")." & vbCrLf &
                            "اختار بورت تاني، علشان اتنين SQL ما ينفعش يشتغلوا على نفس البورت.",
                            Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
        Return True
    End Function

    Private Sub btnCopy_Click(sender As Object, e As EventArgs) Handles btnCopy.Click
        Dim instance As SqlNetworkSetupHelper.SqlInstanceInfo = Nothing
        If Not ValidateSelection(instance) Then Return
        Dim commands = String.Join(vbCrLf, SqlNetworkSetupHelper.BuildCommands(instance, CurrentOptions()))
        ' The same CRLF-joined commands are also shown in the log for reference.
        Clipboard.SetText(commands)
        txtLog.Text = commands
        MessageBox.Show("الأوامر اتنسخت. شغّلها في CMD كـ Administrator على جهاز السيرفر.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Private Sub btnApply_Click(sender As Object, e As EventArgs) Handles btnApply.Click
        Dim instance As SqlNetworkSetupHelper.SqlInstanceInfo = Nothing
        If Not ValidateSelection(instance) Then Return
        Dim options = CurrentOptions()

        Dim summary = "هيتعمل على " & instance.InstanceName & " (" & instance.InstanceId & "):" & vbCrLf &
                      "• تشغيل TCP/IP على البورت " & options.Port.ToString() & vbCrLf &
                      If(options.OpenFirewall, "• فتح البورت في الفايروول" & vbCrLf, "") &
                      If(options.EnableBrowser, "• تشغيل SQL Browser" & vbCrLf, "") &
                      If(options.RestartService, "• إعادة تشغيل خدمة SQL (الأجهزة المتصلة هتفصل ثواني)" & vbCrLf, "") &
                      vbCrLf & "ويندوز هيطلب موافقة صلاحية المدير. تكمل؟"
        ' Any answer other than Yes cancels with nothing changed.
        If MessageBox.Show(summary, Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return

        Me.Cursor = Cursors.WaitCursor
        btnApply.Enabled = False
        txtLog.Text = "جاري التطبيق..."
        ' Forces a repaint of the progress text before the blocking elevated call runs on the UI
        ' thread.
        txtLog.Refresh()

        Try
            Dim output = SqlNetworkSetupHelper.RunElevated(SqlNetworkSetupHelper.BuildCommands(instance, options))
            txtLog.Text = output
            ' Reloading with this id reselects the same row and replaces _instances with fresh
            ' registry data for the check below.
            LoadInstances(instance.InstanceId)

            Dim refreshed = _instances.FirstOrDefault(Function(i) i.InstanceId = instance.InstanceId)
            ' TcpPort is a string, so the port is compared as text, e.g. 1433 must read back as
            ' "1433".
            Dim verified = refreshed IsNot Nothing AndAlso refreshed.TcpEnabled AndAlso refreshed.TcpPort = options.Port.ToString()
            MessageBox.Show(
                If(verified, "تم. SQL بقى مفتوح على البورت " & options.Port.ToString() & "." & vbCrLf & lblClientHint.Text,
                   "اتنفّذت الأوامر بس الإعداد مش ظاهر لسه — راجع الناتج تحت."),
                Me.Text, MessageBoxButtons.OK, If(verified, MessageBoxIcon.Information, MessageBoxIcon.Warning))
        Catch ex As OperationCanceledException
            ' A cancellation shows only its own message, without the failure prefix.
            txtLog.Text = ex.Message
        Catch ex As Exception
            txtLog.Text = "تعذر التطبيق: " & ex.Message
        Finally
            Me.Cursor = Cursors.Default
            ' The button is enabled again only if the reload found instances.
            btnApply.Enabled = _instances.Count > 0
        End Try
    End Sub

    Private Sub btnRefresh_Click(sender As Object, e As EventArgs) Handles btnRefresh.Click
        ' Passing the current id keeps the same instance selected after the list is rebuilt.
        Dim selected = SelectedInstance()
        LoadInstances(If(selected Is Nothing, "", selected.InstanceId))
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub
End Class
