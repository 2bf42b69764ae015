' Shows the latest 1000 incoming calls in a read-only grid and lets the user open the linked
' customer. The constructor builds all controls in code and wires Load, the refresh button, the
' open button and row double-click to two routines. LoadCalls rebinds the grid and captions its
' columns on every load. OpenSelectedCustomer reads the hidden ID and CustomerCode of the current
' row, hands them to CallerIdIntegration.OpenCustomer, then reloads.
Imports System.Data.SqlClient

Partial Public Class frmIncomingCallLog

    Public Sub New()
        Text = "سجل المكالمات الواردة"
        StartPosition = FormStartPosition.CenterParent
        Size = New Size(950, 570)
        MinimumSize = New Size(760, 430)
        Font = New Font("Tahoma", 10)
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True

        Dim header As New Panel With {.Dock = DockStyle.Top, .Height = 68, .BackColor = Color.FromArgb(20, 44, 68)}
        Dim title As New Label With {.Text = "سجل المكالمات الواردة", .ForeColor = Color.White, .Font = New Font("Tahoma", 16, FontStyle.Bold), .AutoSize = True, .Location = New Point(680, 20)}
        refreshButton.Text = "تحديث"
        refreshButton.Size = New Size(100, 36)
        refreshButton.Location = New Point(18, 16)
        openCustomerButton.Text = "فتح ملف العميل"
        openCustomerButton.Size = New Size(150, 36)
        openCustomerButton.Location = New Point(128, 16)
        header.Controls.AddRange({title, refreshButton, openCustomerButton})
        Controls.Add(header)

        callsGrid.Dock = DockStyle.Fill
        callsGrid.ReadOnly = True
        callsGrid.AllowUserToAddRows = False
        callsGrid.AllowUserToDeleteRows = False
        callsGrid.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        callsGrid.MultiSelect = False
        callsGrid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        callsGrid.BackgroundColor = Color.White
        callsGrid.BorderStyle = BorderStyle.None
        callsGrid.RowHeadersVisible = False
        Controls.Add(callsGrid)
        ' Brought to the front so docking lays it out after the top header, letting Fill take only
        ' the remaining area instead of sliding under the header.
        callsGrid.BringToFront()

        AddHandler Load, Sub() LoadCalls()
        AddHandler refreshButton.Click, Sub() LoadCalls()
        AddHandler openCustomerButton.Click, AddressOf OpenSelectedCustomer
        ' RowIndex is -1 for the column header, so only double-clicks on data rows open a
        ' customer.
        AddHandler callsGrid.CellDoubleClick, Sub(sender As Object, e As DataGridViewCellEventArgs)
                                                  If e.RowIndex >= 0 Then OpenSelectedCustomer(sender, EventArgs.Empty)
                                              End Sub
    End Sub

    Private Sub LoadCalls()
        Try
            Using con As New SqlConnection(ModCS.cs)
                con.Open()
                ' Newest first with a 1000-row cap; missing names get a fallback label, unknown
                ' statuses get a default label, and DurationSeconds becomes hh:mm:ss, so 3725
                ' gives 01:02:05 and NULL gives 00:00:00.
                Dim sql As String =
                    "SELECT TOP 1000 ID, CallerNumber, ISNULL(CustomerName,N'عميل غير مسجل') AS CustomerName, " &
                    "CustomerCode, ReceivedAt, " &
                    "CASE CallStatus " &
                    "WHEN N'Missed' THEN N'فائتة' " &
                    "WHEN N'Ended' THEN N'تم الرد' " &
                    "WHEN N'Answered' THEN N'جارية' " &
                    "WHEN N'Ringing' THEN N'يرن' " &
                    "ELSE N'قديم - غير محدد' END AS CallStatus, " &
                    "RIGHT('0'+CAST(ISNULL(DurationSeconds,0)/3600 AS VARCHAR(2)),2)+':'+" &
                    "RIGHT('0'+CAST((ISNULL(DurationSeconds,0)%3600)/60 AS VARCHAR(2)),2)+':'+" &
                    "RIGHT('0'+CAST(ISNULL(DurationSeconds,0)%60 AS VARCHAR(2)),2) AS CallDuration, " &
                    "ISNULL(EmployeeName,EmployeeUserID) AS EmployeeName, CustomerOpenedAt " &
                    "FROM dbo.IncomingCallLog ORDER BY ReceivedAt DESC"
                Using da As New SqlDataAdapter(sql, con)
                    Dim dt As New DataTable
                    da.Fill(dt)
                    ' The grid's columns are generated from each new table, so the hiding and
                    ' captions below are applied again after every load.
                    callsGrid.DataSource = dt
                End Using
            End Using

            ' ID and CustomerCode are hidden rather than left out of the query because
            ' OpenSelectedCustomer reads them from the current row.
            If callsGrid.Columns.Contains("ID") Then callsGrid.Columns("ID").Visible = False
            If callsGrid.Columns.Contains("CustomerCode") Then callsGrid.Columns("CustomerCode").Visible = False
            If callsGrid.Columns.Contains("CallerNumber") Then callsGrid.Columns("CallerNumber").HeaderText = "رقم المتصل"
            If callsGrid.Columns.Contains("CustomerName") Then callsGrid.Columns("CustomerName").HeaderText = "اسم العميل"
            ' Each step checks Contains first, so a column missing from the result is skipped
            ' instead of raising an error.
            If callsGrid.Columns.Contains("ReceivedAt") Then
                callsGrid.Columns("ReceivedAt").HeaderText = "وقت الاتصال"
                callsGrid.Columns("ReceivedAt").DefaultCellStyle.Format = "yyyy/MM/dd hh:mm tt"
            End If
            If callsGrid.Columns.Contains("CallStatus") Then callsGrid.Columns("CallStatus").HeaderText = "الحالة"
            If callsGrid.Columns.Contains("CallDuration") Then callsGrid.Columns("CallDuration").HeaderText = "المدة"
            If callsGrid.Columns.Contains("EmployeeName") Then callsGrid.Columns("EmployeeName").HeaderText = "الموظف"
            If callsGrid.Columns.Contains("CustomerOpenedAt") Then
                callsGrid.Columns("CustomerOpenedAt").HeaderText = "تم فتح العميل"
                callsGrid.Columns("CustomerOpenedAt").DefaultCellStyle.Format = "yyyy/MM/dd hh:mm tt"
            End If
        Catch ex As Exception
            ' Any connection or query failure is reported in a warning box, and the grid keeps
            ' whatever it showed before.
            MessageBox.Show("تعذر تحميل سجل المكالمات: " & ex.Message, "سجل المكالمات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub OpenSelectedCustomer(sender As Object, e As EventArgs)
        If callsGrid.CurrentRow Is Nothing Then Return
        ' Convert.ToString turns a NULL CustomerCode into an empty string, so a caller not linked
        ' to a customer reaches the message below instead of an error.
        Dim code As String = Convert.ToString(callsGrid.CurrentRow.Cells("CustomerCode").Value).Trim()
        If code = "" Then
            MessageBox.Show("رقم المتصل غير مرتبط بعميل مسجل.", "سجل المكالمات", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        ' The hidden ID column still holds the log row's key, which is passed along with the
        ' customer code.
        Dim logID As Integer = Convert.ToInt32(callsGrid.CurrentRow.Cells("ID").Value)
        CallerIdIntegration.OpenCustomer(code, logID)
        ' Reloads after the open call returns, so the grid shows the table's current state.
        LoadCalls()
    End Sub

End Class
