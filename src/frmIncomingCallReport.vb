' A report form for incoming calls and outgoing SMS messages, each shown on its own grid tab. On
' load it fills the customer and employee combo boxes, each headed by an empty-key row that turns
' its filter off, and leaves both grids empty. The Show button runs LoadReport and then
' LoadSmsReport with the same date, customer and employee filters, keeping each result in a field.
' RefreshSummary and the SMS counters read the hidden raw status and duration columns of those
' tables, not the translated grid text. Export and resend act on whichever tab is selected.
Imports ClosedXML.Excel
Imports System.Data.SqlClient

Public Class frmIncomingCallReport
    ''' <summary>
    ''' Last call-log result, or Nothing before Show or after Reset; RefreshSummary and the Excel
    ''' export read it.
    ''' </summary>
    Private _reportData As DataTable
    ''' <summary>
    ''' Last SMS result, with the same Nothing rule; the export and the SMS counters read it.
    ''' </summary>
    Private _smsReportData As DataTable

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' UseVisualStyleBackColor is turned off because otherwise the visual style would paint over
    ''' the custom BackColor.
    ''' </summary>
    Private Sub StyleButton(button As Button, colorValue As Color)
        button.BackColor = colorValue
        button.FlatStyle = FlatStyle.Flat
        button.ForeColor = Color.White
        button.UseVisualStyleBackColor = False
    End Sub

    ''' <summary>
    ''' Places a bold summary label at a fixed top of 16 and height of 25, so only the horizontal
    ''' position and width vary between labels.
    ''' </summary>
    Private Sub StyleSummary(labelValue As Label, x As Integer, width As Integer, textValue As String, colorValue As Color)
        labelValue.Font = New Font("Tahoma", 10.0!, FontStyle.Bold)
        labelValue.ForeColor = colorValue
        labelValue.SetBounds(x, 16, width, 25)
        labelValue.Text = textValue
    End Sub

    ''' <summary>
    ''' The two Ensure calls run before LoadCustomers and the report queries, which read
    ''' dbo.IncomingCallLog and the SMS tables; the grids then start unbound, so nothing is queried
    ''' until Show is pressed.
    ''' </summary>
    Private Sub frmIncomingCallReport_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        CallerIdIntegration.EnsureIncomingCallLogTable()
        SmsLocalIntegration.EnsureSchema()
        LoadCustomers()
        LoadEmployees()
        ResetFilters()
        _reportData = Nothing
        _smsReportData = Nothing
        dgw.DataSource = Nothing
        dgwSms.DataSource = Nothing
        RefreshSummary()
    End Sub

    Private Sub LoadCustomers()
        Dim dt As New DataTable()
        dt.Columns.Add("CustomerCode", GetType(String))
        dt.Columns.Add("DisplayName", GetType(String))
        dt.Rows.Add("", "الكل")

        Using cn As New SqlConnection(cs)
            cn.Open()
            ' Blank codes are excluded so the empty value stays unique to the placeholder;
            ' grouping by the trimmed code gives one entry per customer, and MAX picks a single
            ' name and number when the log holds several for that code.
            Using da As New SqlDataAdapter("SELECT RTRIM(CustomerCode) AS CustomerCode,MAX(RTRIM(ISNULL(CustomerName,N'')))+N' - '+MAX(RTRIM(ISNULL(CallerNumber,N''))) AS DisplayName FROM dbo.IncomingCallLog WHERE ISNULL(CustomerCode,N'')<>N'' GROUP BY RTRIM(CustomerCode) ORDER BY DisplayName", cn)
                da.Fill(dt)
            End Using
        End Using

        cmbCustomer.DisplayMember = "DisplayName"
        cmbCustomer.ValueMember = "CustomerCode"
        cmbCustomer.DataSource = dt
    End Sub

    ''' <summary>
    ''' Same placeholder scheme as LoadCustomers: the empty UserID row at index 0 means no employee
    ''' filter.
    ''' </summary>
    Private Sub LoadEmployees()
        Dim dt As New DataTable()
        dt.Columns.Add("UserID", GetType(String))
        dt.Columns.Add("DisplayName", GetType(String))
        dt.Rows.Add("", "الكل")

        Using cn As New SqlConnection(cs)
            cn.Open()
            Using da As New SqlDataAdapter("SELECT RTRIM(ISNULL(UserID,N'')) AS UserID,RTRIM(ISNULL(Name,N''))+N' ('+RTRIM(ISNULL(UserID,N''))+N')' AS DisplayName FROM dbo.Registration WHERE ISNULL(UserID,N'')<>N'' ORDER BY [Name]", cn)
                da.Fill(dt)
            End Using
        End Using

        cmbEmployee.DisplayMember = "DisplayName"
        cmbEmployee.ValueMember = "UserID"
        cmbEmployee.DataSource = dt
    End Sub

    Private Sub ResetFilters()
        dtpFrom.Value = Today
        dtpTo.Value = Today
        If cmbCustomer.Items.Count > 0 Then cmbCustomer.SelectedIndex = 0
        If cmbEmployee.Items.Count > 0 Then cmbEmployee.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Returns an empty string when nothing is selected, which the queries treat the same as the
    ''' placeholder row.
    ''' </summary>
    Private Function SelectedValue(combo As ComboBox) As String
        If combo.SelectedValue Is Nothing Then Return ""
        Return Convert.ToString(combo.SelectedValue).Trim()
    End Function

    Private Sub LoadReport()
        ' Only the date parts are compared, so the same day with different times is accepted.
        If dtpFrom.Value.Date > dtpTo.Value.Date Then
            MessageBox.Show("تاريخ من يجب ألا يكون أكبر من تاريخ إلى.", "تقرير سجل المكالمات", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If

        ' The To bound is exclusive of the next day: with both pickers on one day, rows run from
        ' that midnight up to but not including the next midnight. DurationSeconds is split into
        ' zero-padded hours, minutes and seconds, so 3725 gives 1, 2 and 5 and shows as 01:02:05.
        ' CallStatus is translated for display but also returned raw for RefreshSummary. The
        ' employee filter matches HandledByUser.
        Dim sql As String =
            "SELECT " &
            "ID AS [م]," &
            "ReceivedAt AS [وقت الرنين]," &
            "AnsweredAt AS [وقت الرد]," &
            "EndedAt AS [وقت الانتهاء]," &
            "CallerNumber AS [رقم المتصل]," &
            "ISNULL(CustomerName,N'عميل غير مسجل') AS [اسم العميل]," &
            "ISNULL(HandledByName,HandledByUser) AS [الموظف الذي تعامل]," &
            "HandledAt AS HandledAtDisplay," &
            "ISNULL(HandledMachine,N'') AS HandledMachineDisplay," &
            "ISNULL(HandlingAction,N'') AS HandlingActionDisplay," &
            "CASE CallStatus WHEN N'Missed' THEN N'فائتة' WHEN N'Ended' THEN N'تم الرد' WHEN N'Answered' THEN N'جارية' WHEN N'Ringing' THEN N'يرن' ELSE N'قديم - غير محدد' END AS [الحالة]," &
            "RIGHT('0'+CAST(ISNULL(DurationSeconds,0)/3600 AS VARCHAR(2)),2)+':'+RIGHT('0'+CAST((ISNULL(DurationSeconds,0)%3600)/60 AS VARCHAR(2)),2)+':'+RIGHT('0'+CAST(ISNULL(DurationSeconds,0)%60 AS VARCHAR(2)),2) AS [المدة]," &
            "ISNULL(DurationSeconds,0) DurationSeconds,CustomerCode,EmployeeUserID,CallStatus " &
            "FROM dbo.IncomingCallLog " &
            "WHERE ReceivedAt>=@From AND ReceivedAt<DATEADD(DAY,1,@To) AND (@CustomerCode=N'' OR CustomerCode=@CustomerCode) AND (@EmployeeUserID=N'' OR HandledByUser=@EmployeeUserID) " &
            "ORDER BY ReceivedAt DESC"

        Using cn As New SqlConnection(cs)
            cn.Open()
            Using cmd As New SqlCommand(sql, cn)
                cmd.Parameters.AddWithValue("@From", dtpFrom.Value.Date)
                cmd.Parameters.AddWithValue("@To", dtpTo.Value.Date)
                cmd.Parameters.AddWithValue("@CustomerCode", SelectedValue(cmbCustomer))
                cmd.Parameters.AddWithValue("@EmployeeUserID", SelectedValue(cmbEmployee))

                Using da As New SqlDataAdapter(cmd)
                    _reportData = New DataTable()
                    da.Fill(_reportData)
                End Using
            End Using
        End Using

        ' Binding auto-generates the grid columns, so header texts, visibility and formats can
        ' only be set after this line; each Contains check skips a column that was not generated.
        dgw.DataSource = _reportData

        If dgw.Columns.Contains("HandledAtDisplay") Then dgw.Columns("HandledAtDisplay").HeaderText = "وقت التعامل"
        If dgw.Columns.Contains("HandledMachineDisplay") Then dgw.Columns("HandledMachineDisplay").HeaderText = "جهاز الموظف"
        If dgw.Columns.Contains("HandlingActionDisplay") Then dgw.Columns("HandlingActionDisplay").HeaderText = "الإجراء"

        ' These raw columns stay in the DataTable because RefreshSummary reads CallStatus and
        ' DurationSeconds from it; they are only hidden on screen.
        For Each columnName In {"DurationSeconds", "CustomerCode", "EmployeeUserID", "CallStatus"}
            If dgw.Columns.Contains(columnName) Then dgw.Columns(columnName).Visible = False
        Next

        For Each c In {"وقت الرنين", "وقت الرد", "وقت الانتهاء"}
            If dgw.Columns.Contains(c) Then dgw.Columns(c).DefaultCellStyle.Format = "yyyy/MM/dd hh:mm:ss tt"
        Next
        If dgw.Columns.Contains("HandledAtDisplay") Then dgw.Columns("HandledAtDisplay").DefaultCellStyle.Format = "yyyy/MM/dd hh:mm:ss tt"

        RefreshSummary()
    End Sub


    ''' <summary>
    ''' With no data loaded, every count is zero and the duration shows 00:00:00.
    ''' </summary>
    Private Sub RefreshSummary()
        Dim answeredCalls As Integer
        Dim missedCalls As Integer
        Dim totalSeconds As Long

        If _reportData IsNot Nothing Then
            For Each row As DataRow In _reportData.Rows
                Dim statusText = Convert.ToString(row("CallStatus"))
                If statusText = "Missed" Then missedCalls += 1
                ' Ended and Answered both count as answered; Ringing and any other value count
                ' only toward the total.
                If statusText = "Ended" OrElse statusText = "Answered" Then answeredCalls += 1
                totalSeconds += CLng(Val(row("DurationSeconds")))
            Next
        End If

        lblTotalCalls.Text = "إجمالي المكالمات: " & If(_reportData Is Nothing, 0, _reportData.Rows.Count)
        lblAnswered.Text = "تم الرد عليها: " & answeredCalls
        lblMissed.Text = "مكالمات فائتة: " & missedCalls

        Dim ts = TimeSpan.FromSeconds(totalSeconds)
        ' Hours come from floored TotalHours rather than TimeSpan.Hours, so totals past a day do
        ' not wrap: 90000 seconds shows 25:00:00.
        lblTotalDuration.Text = "إجمالي مدة المكالمات: " & CInt(Math.Floor(ts.TotalHours)).ToString("00") & ":" & ts.Minutes.ToString("00") & ":" & ts.Seconds.ToString("00")
    End Sub


    Private Sub LoadSmsReport()
        ' The employee shown falls back from the registered name to the raw RequestedBy text when
        ' the LEFT JOIN finds no row or a blank name. A null SimSlot counts as slot 1, and any
        ' value other than 1 is labelled SIM 2 and takes PhoneSim2 as the sender number. Unknown
        ' statuses are shown as stored. Dates are not checked here, so when From is after To the
        ' range is empty and no rows come back.
        Dim sql As String =
            "SELECT " &
            "o.ID AS [رقم العملية]," &
            "o.RequestedAt AS [وقت الطلب]," &
            "o.SentAt AS [وقت الإرسال]," &
            "o.PhoneNumber AS [رقم الموبايل]," &
            "ISNULL(o.CustomerName,N'') AS [اسم العميل]," &
            "ISNULL(o.CustomerCode,N'') AS [كود العميل]," &
            "ISNULL(o.InvoiceNo,N'') AS [رقم الفاتورة]," &
            "o.MessageText AS [نص الرسالة]," &
            "COALESCE(NULLIF(RTRIM(r.Name),N''),o.RequestedBy,N'') AS [الموظف]," &
            "CASE o.Status WHEN N'Pending' THEN N'في الانتظار' WHEN N'Processing' THEN N'جاري الإرسال' WHEN N'Sent' THEN N'تم الإرسال' WHEN N'Failed' THEN N'فشل' WHEN N'Cancelled' THEN N'ملغاة' ELSE o.Status END AS [الحالة]," &
            "CASE ISNULL(o.SimSlot,1) WHEN 1 THEN N'SIM 1' ELSE N'SIM 2' END AS [الشريحة]," &
            "ISNULL(o.ErrorText,N'') AS [تفاصيل الخطأ]," &
            "ISNULL(o.AttemptCount,0) AS SmsAttemptCount," &
            "o.LastAttemptAt AS SmsLastAttemptAt," &
            "ISNULL(d.DeviceName,N'') AS SmsDeviceName," &
            "CASE ISNULL(o.SimSlot,1) WHEN 1 THEN ISNULL(d.PhoneSim1,N'') ELSE ISNULL(d.PhoneSim2,N'') END AS SmsSenderNumber," &
            "o.Status,o.CustomerCode,o.RequestedBy " &
            "FROM dbo.LocalSmsOutbox o " &
            "LEFT JOIN dbo.MobileLinkDevices d ON d.DeviceId=o.TargetDeviceId " &
            "LEFT JOIN dbo.Registration r ON RTRIM(r.UserID)=RTRIM(o.RequestedBy) " &
            "WHERE o.RequestedAt>=@From AND o.RequestedAt<DATEADD(DAY,1,@To) AND (@CustomerCode=N'' OR o.CustomerCode=@CustomerCode) AND (@Employee=N'' OR RTRIM(o.RequestedBy)=RTRIM(@Employee)) " &
            "ORDER BY o.RequestedAt DESC"

        Using cn As New SqlConnection(cs)
            cn.Open()
            Using cmd As New SqlCommand(sql, cn)
                cmd.Parameters.AddWithValue("@From", dtpFrom.Value.Date)
                cmd.Parameters.AddWithValue("@To", dtpTo.Value.Date)
                cmd.Parameters.AddWithValue("@CustomerCode", SelectedValue(cmbCustomer))
                cmd.Parameters.AddWithValue("@Employee", SelectedValue(cmbEmployee))
                Using da As New SqlDataAdapter(cmd)
                    _smsReportData = New DataTable()
                    da.Fill(_smsReportData)
                End Using
            End Using
        End Using

        ' As in LoadReport, headers, hidden columns and formats are set only after binding has
        ' created the columns.
        dgwSms.DataSource = _smsReportData

        If dgwSms.Columns.Contains("SmsAttemptCount") Then dgwSms.Columns("SmsAttemptCount").HeaderText = "عدد مرات الإرسال"
        If dgwSms.Columns.Contains("SmsLastAttemptAt") Then dgwSms.Columns("SmsLastAttemptAt").HeaderText = "آخر محاولة إرسال"
        If dgwSms.Columns.Contains("SmsDeviceName") Then dgwSms.Columns("SmsDeviceName").HeaderText = "موبايل الإرسال"
        If dgwSms.Columns.Contains("SmsSenderNumber") Then dgwSms.Columns("SmsSenderNumber").HeaderText = "رقم الإرسال"
        For Each columnName In {"Status", "CustomerCode", "RequestedBy"}
            If dgwSms.Columns.Contains(columnName) Then dgwSms.Columns(columnName).Visible = False
        Next

        For Each c In {"وقت الطلب", "وقت الإرسال"}
            If dgwSms.Columns.Contains(c) Then dgwSms.Columns(c).DefaultCellStyle.Format = "yyyy/MM/dd hh:mm:ss tt"
        Next
        If dgwSms.Columns.Contains("SmsLastAttemptAt") Then dgwSms.Columns("SmsLastAttemptAt").DefaultCellStyle.Format = "yyyy/MM/dd hh:mm:ss tt"

        ' The counts use the hidden raw Status column, so they stay correct whatever label the
        ' CASE shows.
        Dim sentCount As Integer = _smsReportData.AsEnumerable().Count(Function(row) Convert.ToString(row("Status")) = "Sent")
        Dim failedCount As Integer = _smsReportData.AsEnumerable().Count(Function(row) Convert.ToString(row("Status")) = "Failed")
        lblSmsTotal.Text = "إجمالي الرسائل: " & _smsReportData.Rows.Count
        lblSmsSent.Text = "تم إرسالها: " & sentCount
        lblSmsFailed.Text = "رسائل فاشلة: " & failedCount
    End Sub

    Private Sub btnShow_Click(sender As Object, e As EventArgs) Handles btnShow.Click
        LoadReport()
        LoadSmsReport()
    End Sub


    ''' <summary>
    ''' Clears both results and labels to the same state as after load; the SMS labels are set by
    ''' hand because RefreshSummary only covers calls.
    ''' </summary>
    Private Sub btnReset_Click(sender As Object, e As EventArgs) Handles btnReset.Click
        ResetFilters()
        _reportData = Nothing
        _smsReportData = Nothing
        dgw.DataSource = Nothing
        dgwSms.DataSource = Nothing
        RefreshSummary()
        lblSmsTotal.Text = "إجمالي الرسائل: " & 0
        lblSmsSent.Text = "تم إرسالها: " & 0
        lblSmsFailed.Text = "رسائل فاشلة: " & 0
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Close()
    End Sub

    Private Sub btnResendSms_Click(sender As Object, e As EventArgs) Handles btnResendSms.Click
        ' Resend needs the SMS tab in front and a current row, since the ID is read from the SMS
        ' grid.
        If tabReports.SelectedTab IsNot tabSms OrElse dgwSms.CurrentRow Is Nothing Then
            MessageBox.Show("اختر رسالة من تبويب الرسائل أولاً.", "إعادة الإرسال", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        ' A missing setting defaults to 1, so resend is allowed unless the setting is explicitly
        ' something else.
        If AppRuntimeSettings.GetIntegerSetting("SMS", "Enabled", 1) <> 1 Then
            MessageBox.Show("نظام SMS متوقف من الإعدادات. فعّله أولاً حتى لا تتراكم رسائل جديدة.", "إعادة الإرسال", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If

        ' Cell 0 is the first selected column, o.ID, so this depends on the SELECT column order in
        ' LoadSmsReport. Val returns 0 for text that does not parse, and the next line then
        ' returns silently.
        Dim outboxId As Integer = CInt(Val(Convert.ToString(dgwSms.CurrentRow.Cells(0).Value)))
        If outboxId <= 0 Then Return
        If MessageBox.Show("هل تريد إعادة إرسال الرسالة المحددة؟", "إعادة الإرسال", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return
        SmsLocalIntegration.RetrySms(outboxId)
        ' Reloading shows the new status and attempt details of the retried message.
        LoadSmsReport()
        MessageBox.Show("تم وضع الرسالة في قائمة الإرسال مرة أخرى.", "إعادة الإرسال", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Private Sub btnExportExcel_Click(sender As Object, e As EventArgs) Handles btnExportExcel.Click
        ' The table comes from the selected tab, so the calls tab exports _reportData even if only
        ' SMS was loaded.
        Dim sourceTable As DataTable = If(tabReports.SelectedTab Is tabSms, _smsReportData, _reportData)
        If sourceTable Is Nothing OrElse sourceTable.Rows.Count = 0 Then
            MessageBox.Show("لا توجد بيانات لتصديرها.", "تصدير Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        Using dlg As New SaveFileDialog()
            dlg.Filter = "Excel Workbook (*.xlsx)|*.xlsx"
            dlg.FileName = "سجل المكالمات_" & Date.Now.ToString("yyyyMMdd_HHmm") & ".xlsx"
            If tabReports.SelectedTab Is tabSms Then dlg.FileName = "سجل الرسائل_" & Date.Now.ToString("yyyyMMdd_HHmm") & ".xlsx"
            If dlg.ShowDialog(Me) <> DialogResult.OK Then Return

            Using wb As New XLWorkbook()
                Dim ws = wb.Worksheets.Add("سجل المكالمات")
                If tabReports.SelectedTab Is tabSms Then ws.Name = "سجل الرسائل"
                ' One name list covers the hidden columns of both tables; any name absent from the
                ' current table has no effect. Headers are written from DataTable column names, so
                ' the three call-log Display columns and the four Sms* columns keep their SQL
                ' names instead of the grid header texts.
                Dim visibleColumns = sourceTable.Columns.Cast(Of DataColumn)().
                    Where(Function(col) Not {"DurationSeconds", "CustomerCode", "EmployeeUserID", "CallStatus", "Status", "RequestedBy"}.Contains(col.ColumnName)).
                    ToList()
                For i = 0 To visibleColumns.Count - 1
                    ws.Cell(1, i + 1).Value = visibleColumns(i).ColumnName
                Next

                For r = 0 To sourceTable.Rows.Count - 1
                    For c = 0 To visibleColumns.Count - 1
                        Dim value = sourceTable.Rows(r)(visibleColumns(c))
                        ' Every cell is written as text through Convert.ToString, so dates and
                        ' numbers follow the current culture, and database nulls become empty
                        ' cells.
                        ws.Cell(r + 2, c + 1).Value = If(value Is DBNull.Value, "", Convert.ToString(value))
                    Next
                Next

                ' The header range spans exactly the exported columns.
                Dim header = ws.Range(1, 1, 1, visibleColumns.Count)
                header.Style.Font.Bold = True
                header.Style.Fill.BackgroundColor = XLColor.FromHtml("#142C44")
                header.Style.Font.FontColor = XLColor.White
                ' Right-to-left layout matches the Arabic headers, and freezing row 1 keeps them
                ' visible while scrolling.
                ws.RightToLeft = True
                ws.SheetView.FreezeRows(1)
                ws.Columns().AdjustToContents()
                ' The workbook is saved inside the Using block, so the file is complete before the
                ' success message appears.
                wb.SaveAs(dlg.FileName)
            End Using

            MessageBox.Show("تم تصدير التقرير بنجاح.", "تصدير Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Using
    End Sub


End Class
