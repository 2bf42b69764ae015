' Records employee check-ins and check-outs in dbo.EmployeeAttendance and reports sessions over a
' chosen period, all from one tabbed form. On load it makes sure the employee and attendance
' schema exist, sets default report dates and fills the three grids. In ReportOnly mode the two
' entry tabs are removed and the report starts at the first of the month for all employees.
' Pressing Enter in a code box calls RegisterCheckIn or RegisterCheckOut. These resolve the
' employee through GetEmployeeByCode, look for an open session with GetOpenAttendanceId inside one
' transaction, then insert or close a row and reload the affected grids. Each load method clears
' its grid and refills it from a fresh query, formatting dates through the shared Format helpers.
Imports System.Data.SqlClient

Public Class frmEmployeeAttendance
    ''' <summary>
    ''' Shared palette used by ApplyTheme and the two Configure helpers; the primary color backs the
    ''' action buttons, grid column headers and heading labels.
    ''' </summary>
    Private Shared ReadOnly ThemePrimaryColor As Color = Color.DarkSlateGray
    Private Shared ReadOnly ThemeSurfaceColor As Color = Color.White
    Private Shared ReadOnly ThemeBackgroundColor As Color = Color.WhiteSmoke

    ''' <summary>
    ''' Written to each check-in and check-out row as the acting user and passed to LogFunc; every
    ''' use concatenates it with an empty string and trims it, so Nothing becomes an empty value
    ''' instead of raising an error.
    ''' </summary>
    Public Property CurrentUserId As String = ""
    Public Property CurrentUserType As String = ""
    ''' <summary>
    ''' Read only in the Load handler, so it must be set before the form is shown; changing it later
    ''' leaves the tabs and default dates as they are.
    ''' </summary>
    Public Property ReportOnly As Boolean

    Public Sub New()
        InitializeComponent()
        ' ApplyTheme must follow InitializeComponent because the controls it styles exist only
        ' after that call; Load is wired here because its handler has no Handles clause.
        ApplyTheme()
        AddHandler Me.Load, AddressOf frmEmployeeAttendance_Load
    End Sub

    Private Sub ApplyTheme()
        Me.BackColor = ThemeBackgroundColor

        tabCheckIn.BackColor = ThemeBackgroundColor
        tabCheckOut.BackColor = ThemeBackgroundColor
        tabReport.BackColor = ThemeBackgroundColor

        pnlBottom.BackColor = ThemeSurfaceColor
        pnlCheckInTop.BackColor = ThemeSurfaceColor
        pnlCheckOutTop.BackColor = ThemeSurfaceColor
        pnlReportTop.BackColor = ThemeSurfaceColor
        pnlCheckInBottom.BackColor = ThemeSurfaceColor
        pnlCheckOutBottom.BackColor = ThemeSurfaceColor
        pnlReportBottom.BackColor = ThemeSurfaceColor

        ConfigureActionButton(btnRefreshCheckIn, "تحديث")
        ConfigureActionButton(btnRefreshCheckOut, "تحديث")
        ConfigureActionButton(btnReportSearch, "بحث")
        ConfigureActionButton(btnReportRefresh, "تحديث")
        ConfigureActionButton(btnReportExportExcel, "تصدير إكسل")
        ConfigureActionButton(btnClose, "إغلاق")

        ConfigureGrid(dgvCheckIn)
        ConfigureGrid(dgvCheckOut)
        ConfigureGrid(dgvReport)

        ' Labels' backgrounds
        lblTitle.BackColor = ThemePrimaryColor
        lblCheckInCode.BackColor = ThemePrimaryColor
        lblCheckOutCode.BackColor = ThemePrimaryColor
        lblReportEmployee.BackColor = ThemePrimaryColor
        lblReportTo.BackColor = ThemePrimaryColor
        lblReportFrom.BackColor = ThemePrimaryColor
    End Sub

    ''' <summary>
    ''' BorderSize 0 only has an effect because FlatStyle is set to Flat; each call builds its own
    ''' bold Font for the button.
    ''' </summary>
    Private Sub ConfigureActionButton(target As Button, caption As String)
        target.Text = caption
        target.BackColor = ThemePrimaryColor
        target.ForeColor = Color.White
        target.FlatStyle = FlatStyle.Flat
        target.FlatAppearance.BorderSize = 0
        target.Font = New Font("Tahoma", 9, FontStyle.Bold)
    End Sub

    ''' <summary>
    ''' Makes the grid read-only with single full-row selection. AllowUserToAddRows False matters
    ''' for the count labels: with no placeholder new row, Rows.Count equals the number of loaded
    ''' records. EnableHeadersVisualStyles False is needed for the header back and fore colors to
    ''' show.
    ''' </summary>
    Private Sub ConfigureGrid(target As DataGridView)
        target.AllowUserToAddRows = False
        target.AllowUserToDeleteRows = False
        target.AllowUserToResizeRows = False
        target.MultiSelect = False
        target.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        target.ReadOnly = True
        target.RowHeadersVisible = False
        target.BackgroundColor = Color.White
        target.BorderStyle = BorderStyle.FixedSingle
        target.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
        target.DefaultCellStyle.Font = New Font("Tahoma", 9, FontStyle.Regular)
        target.DefaultCellStyle.SelectionBackColor = Color.LightSteelBlue
        target.DefaultCellStyle.SelectionForeColor = Color.Black
        target.ColumnHeadersDefaultCellStyle.Font = New Font("Tahoma", 9, FontStyle.Bold)
        target.ColumnHeadersDefaultCellStyle.BackColor = ThemePrimaryColor
        target.ColumnHeadersDefaultCellStyle.ForeColor = Color.White
        target.ColumnHeadersHeight = 32
        target.EnableHeadersVisualStyles = False
        target.AlternatingRowsDefaultCellStyle.BackColor = Color.FromArgb(246, 248, 250)
    End Sub

    Private Sub frmEmployeeAttendance_Load(sender As Object, e As EventArgs)
        ' Both schema steps run before any grid is filled, because every later query reads
        ' dbo.EmployeeAttendance and the employee lookup reads dbo.Employee.
        EmployeeHelper.EnsureEmployeeSchema(cs)
        EnsureAttendanceSchema(cs)

        ' The default period runs from today's midnight to its last second, so sessions checked in
        ' after the screen opened are still reported.
        dtpReportFrom.Value = Date.Today
        dtpReportTo.Value = Date.Today.AddDays(1).AddSeconds(-1)
        ' The keyword box starts empty, and the specific-employee option with an empty box applies
        ' no filter, so the first report covers everyone's sessions for today.
        rdoReportSpecificEmployee.Checked = True
        txtCheckInCode.Focus()

        ' Report-only mode removes the entry tabs and widens the default period to the month so
        ' far, from midnight on the 1st to today 23:59:59, for all employees.
        If ReportOnly Then
            Me.Text = "تقرير الحضور والانصراف"
            lblTitle.Text = "تقرير الحضور والانصراف"

            tabMain.TabPages.Remove(tabCheckIn)
            tabMain.TabPages.Remove(tabCheckOut)

            dtpReportFrom.Value = New Date(Date.Today.Year, Date.Today.Month, 1)
            rdoReportAllEmployees.Checked = True
        End If

        ' All three grids are filled even when the entry tabs were removed; each uses its own
        ' connection, so their order does not matter.
        LoadCheckInGrid()
        LoadOpenAttendanceGrid()
        LoadReportGrid()
    End Sub

    Private Sub txtCheckInCode_KeyDown(sender As Object, e As KeyEventArgs) Handles txtCheckInCode.KeyDown
        ' Only Enter submits the code. SuppressKeyPress keeps the key from reaching the text box,
        ' and the trim stops leading or trailing spaces from blocking the match.
        If e.KeyCode <> Keys.Enter Then Exit Sub

        e.SuppressKeyPress = True
        RegisterCheckIn(txtCheckInCode.Text.Trim())
    End Sub

    Private Sub txtCheckOutCode_KeyDown(sender As Object, e As KeyEventArgs) Handles txtCheckOutCode.KeyDown
        If e.KeyCode <> Keys.Enter Then Exit Sub

        e.SuppressKeyPress = True
        RegisterCheckOut(txtCheckOutCode.Text.Trim())
    End Sub

    Private Sub tabMain_SelectedIndexChanged(sender As Object, e As EventArgs) Handles tabMain.SelectedIndexChanged
        ' Switching tabs reloads the grid of the tab now shown so it reflects the table's current
        ' state, then puts the cursor in that tab's code box.
        If tabMain.SelectedTab Is tabCheckIn Then
            LoadCheckInGrid()
            txtCheckInCode.Focus()
        ElseIf tabMain.SelectedTab Is tabCheckOut Then
            LoadOpenAttendanceGrid()
            txtCheckOutCode.Focus()
        End If
    End Sub

    Private Sub btnRefreshCheckIn_Click(sender As Object, e As EventArgs) Handles btnRefreshCheckIn.Click
        LoadCheckInGrid()
        txtCheckInCode.Focus()
    End Sub

    Private Sub btnRefreshCheckOut_Click(sender As Object, e As EventArgs) Handles btnRefreshCheckOut.Click
        LoadOpenAttendanceGrid()
        txtCheckOutCode.Focus()
    End Sub

    Private Sub btnReportSearch_Click(sender As Object, e As EventArgs) Handles btnReportSearch.Click
        LoadReportGrid()
    End Sub

    Private Sub btnReportRefresh_Click(sender As Object, e As EventArgs) Handles btnReportRefresh.Click
        ' Reset restores the daily defaults even in ReportOnly mode; the specific-employee option
        ' with a cleared box means LoadReportGrid applies no employee filter.
        txtReportEmployee.Text = ""
        rdoReportSpecificEmployee.Checked = True
        dtpReportFrom.Value = Date.Today
        dtpReportTo.Value = Date.Today.AddDays(1).AddSeconds(-1)
        LoadReportGrid()
    End Sub

    Private Sub btnReportExportExcel_Click(sender As Object, e As EventArgs) Handles btnReportExportExcel.Click
        ExportExcel(dgvReport)
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Handles both radio buttons, so it runs on every check change. Clearing the box when all
    ''' employees is chosen means switching back to a specific employee starts with an empty
    ''' keyword.
    ''' </summary>
    Private Sub rdoReportAllEmployees_CheckedChanged(sender As Object, e As EventArgs) Handles rdoReportAllEmployees.CheckedChanged, rdoReportSpecificEmployee.CheckedChanged
        txtReportEmployee.Enabled = rdoReportSpecificEmployee.Checked
        If Not txtReportEmployee.Enabled Then
            txtReportEmployee.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Opens a session for an active employee. A second check-in while one session is still open is
    ''' refused, whatever day that session began.
    ''' </summary>
    Private Sub RegisterCheckIn(employeeCode As String)
        If employeeCode = "" Then
            ShowCheckInStatus("اكتب كود الموظف أولًا.", False)
            txtCheckInCode.Focus()
            Exit Sub
        End If

        ' Only an active, non-deleted employee can check in; this lookup runs on its own
        ' connection before the transaction begins.
        Dim employee = GetEmployeeByCode(employeeCode)
        If employee Is Nothing Then
            ShowCheckInStatus("لا يوجد موظف نشط بالكود " & employeeCode & ".", False)
            txtCheckInCode.SelectAll()
            txtCheckInCode.Focus()
            Exit Sub
        End If

        Try
            Using cn As New SqlConnection(cs)
                cn.Open()
                Using tr = cn.BeginTransaction()
                    ' The open-session check and the insert share one transaction.
                    ' GetOpenAttendanceId reads with UPDLOCK and HOLDLOCK, so a concurrent
                    ' check-in for the same employee is blocked on those locks instead of also
                    ' finding no open session. An open session from any earlier day still counts
                    ' here.
                    If GetOpenAttendanceId(cn, tr, employee.EmployeeID, employee.EmployeeCode) > 0 Then
                        tr.Rollback()
                        ShowCheckInStatus("الموظف " & employee.FullName & " مسجل حضوره بالفعل، يجب تسجيل الانصراف أولًا.", False)
                        txtCheckInCode.SelectAll()
                        txtCheckInCode.Focus()
                        Exit Sub
                    End If

                    ' WorkDate and both timestamps come from the server's GETDATE(), so a
                    ' session's day follows the database clock, the same clock LoadCheckInGrid
                    ' compares with. Code, name and title are copied onto the row as they stand at
                    ' check-in.
                    Dim insertQuery As String =
"INSERT INTO dbo.EmployeeAttendance
    (EmployeeID, EmployeeCode, FullName, JobTitle, WorkDate, CheckInTime, CheckInByUserID, DeviceName, CreatedAt)
VALUES
    (@EmployeeID, @EmployeeCode, @FullName, @JobTitle, CAST(GETDATE() AS DATE), GETDATE(), @UserID, @DeviceName, GETDATE());"

                    Using cmd As New SqlCommand(insertQuery, cn, tr)
                        cmd.Parameters.AddWithValue("@EmployeeID", employee.EmployeeID)
                        cmd.Parameters.AddWithValue("@EmployeeCode", employee.EmployeeCode)
                        cmd.Parameters.AddWithValue("@FullName", employee.FullName)
                        cmd.Parameters.AddWithValue("@JobTitle", employee.JobTitle)
                        cmd.Parameters.AddWithValue("@UserID", (CurrentUserId & "").Trim())
                        ' The local machine name is stored so each row shows which computer
                        ' recorded it.
                        cmd.Parameters.AddWithValue("@DeviceName", Environment.MachineName)
                        cmd.ExecuteNonQuery()
                    End Using

                    tr.Commit()
                End Using
            End Using

            ' Logging, the success message and the reloads run only after a commit, since the
            ' early Exit Sub paths skip them. Both the check-in grid and the report are reloaded
            ' because the new session appears in each.
            LogFunc((CurrentUserId & "").Trim(), "تسجيل حضور للموظف " & employee.EmployeeCode & " - " & employee.FullName)
            ShowCheckInStatus("تم تسجيل حضور " & employee.FullName & " بنجاح.", True)
            txtCheckInCode.Text = ""
            LoadCheckInGrid()
            LoadReportGrid()
            txtCheckInCode.Focus()
        Catch ex As Exception
            ShowCheckInStatus(ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Closes the newest open session that matches the employee's ID or trimmed code. Unlike
    ''' check-in, it does not require the employee to be active or even to exist in dbo.Employee.
    ''' </summary>
    Private Sub RegisterCheckOut(employeeCode As String)
        If employeeCode = "" Then
            ShowCheckOutStatus("اكتب كود الموظف أولًا.", False)
            txtCheckOutCode.Focus()
            Exit Sub
        End If

        Dim employee = GetEmployeeByCode(employeeCode)
        ' When the code matches no active employee, an object with EmployeeID 0 and the typed code
        ' as both code and name is used. The open-session lookup then finds a row through its code
        ' match, so a session whose employee was since deactivated can still be closed.
        If employee Is Nothing Then
            employee = New AttendanceEmployeeInfo() With {
                .EmployeeID = 0,
                .EmployeeCode = employeeCode,
                .FullName = employeeCode
            }
        End If

        Try
            Dim updated As Boolean = False

            Using cn As New SqlConnection(cs)
                cn.Open()
                Using tr = cn.BeginTransaction()
                    ' The locking read holds the found row until this transaction ends, so two
                    ' simultaneous check-outs for the same employee cannot both act on it.
                    Dim attendanceId = GetOpenAttendanceId(cn, tr, employee.EmployeeID, employee.EmployeeCode)
                    If attendanceId <= 0 Then
                        tr.Rollback()
                        ShowCheckOutStatus("لا يوجد حضور مفتوح للموظف " & employee.FullName & "، يجب تسجيل الحضور أولًا.", False)
                        txtCheckOutCode.SelectAll()
                        txtCheckOutCode.Focus()
                        Exit Sub
                    End If

                    ' The CheckOutTime IS NULL guard makes the update touch zero rows if the
                    ' session is already closed. That case is rolled back and reported instead of
                    ' overwriting the first check-out time.
                    Dim updateQuery As String =
"UPDATE dbo.EmployeeAttendance
SET CheckOutTime=GETDATE(),
    CheckOutByUserID=@UserID,
    UpdatedAt=GETDATE()
WHERE AttendanceID=@AttendanceID
  AND CheckOutTime IS NULL;"

                    Using cmd As New SqlCommand(updateQuery, cn, tr)
                        cmd.Parameters.AddWithValue("@UserID", (CurrentUserId & "").Trim())
                        cmd.Parameters.AddWithValue("@AttendanceID", attendanceId)
                        updated = cmd.ExecuteNonQuery() > 0
                    End Using

                    If Not updated Then
                        tr.Rollback()
                        ShowCheckOutStatus("تعذر تسجيل الانصراف، حاول التحديث ثم أعد المحاولة.", False)
                        Exit Sub
                    End If

                    tr.Commit()
                End Using
            End Using

            LogFunc((CurrentUserId & "").Trim(), "تسجيل انصراف للموظف " & employee.EmployeeCode & " - " & employee.FullName)
            ShowCheckOutStatus("تم تسجيل انصراف " & employee.FullName & " بنجاح.", True)
            txtCheckOutCode.Text = ""
            ' All three grids are reloaded: the session leaves the open list, joins today's
            ' check-outs and changes status in the report.
            LoadCheckInGrid()
            LoadOpenAttendanceGrid()
            LoadReportGrid()
            txtCheckOutCode.Focus()
        Catch ex As Exception
            ShowCheckOutStatus(ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns Nothing for a blank code or when nothing matches. Codes are compared trimmed on both
    ''' sides; a NULL IsDeleted counts as not deleted and a NULL IsActive counts as active. TOP 1
    ''' has no ORDER BY, so if two active employees share a code, which one comes back is not fixed.
    ''' </summary>
    Private Function GetEmployeeByCode(employeeCode As String) As AttendanceEmployeeInfo
        If employeeCode.Trim() = "" Then Return Nothing

        Using cn As New SqlConnection(cs)
            cn.Open()
            Dim query As String =
"SELECT TOP 1 EmployeeID,
       LTRIM(RTRIM(ISNULL(EmployeeCode,N''))) AS EmployeeCode,
       LTRIM(RTRIM(ISNULL(FullName,N''))) AS FullName,
       LTRIM(RTRIM(ISNULL(JobTitle,N''))) AS JobTitle
FROM dbo.Employee
WHERE LTRIM(RTRIM(ISNULL(EmployeeCode,N'')))=@EmployeeCode
  AND ISNULL(IsDeleted,0)=0
  AND ISNULL(IsActive,1)=1;"

            Using cmd As New SqlCommand(query, cn)
                cmd.Parameters.AddWithValue("@EmployeeCode", employeeCode.Trim())
                Using reader As SqlDataReader = cmd.ExecuteReader()
                    If reader.Read() Then
                        ' The trimmed, NULL-safe columns mean code, name and title are never
                        ' Nothing, so the insert parameters and message concatenation receive at
                        ' least empty strings.
                        Return New AttendanceEmployeeInfo() With {
                            .EmployeeID = Convert.ToInt32(reader("EmployeeID")),
                            .EmployeeCode = reader("EmployeeCode").ToString(),
                            .FullName = reader("FullName").ToString(),
                            .JobTitle = reader("JobTitle").ToString()
                        }
                    End If
                End Using
            End Using
        End Using

        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the AttendanceID of the newest open session matching the ID or the trimmed code, or
    ''' 0 when there is none; callers treat any value above 0 as open. It must use the caller's
    ''' connection and transaction so its UPDLOCK and HOLDLOCK locks last until that transaction
    ''' commits or rolls back.
    ''' </summary>
    Private Function GetOpenAttendanceId(cn As SqlConnection, tr As SqlTransaction, employeeId As Integer, employeeCode As String) As Integer
        Dim query As String =
"SELECT TOP 1 AttendanceID
FROM dbo.EmployeeAttendance WITH (UPDLOCK, HOLDLOCK)
WHERE CheckOutTime IS NULL
  AND (EmployeeID=@EmployeeID OR LTRIM(RTRIM(EmployeeCode))=@EmployeeCode)
ORDER BY CheckInTime DESC;"

        Using cmd As New SqlCommand(query, cn, tr)
            cmd.Parameters.AddWithValue("@EmployeeID", employeeId)
            cmd.Parameters.AddWithValue("@EmployeeCode", (employeeCode & "").Trim())
            Dim scalar = cmd.ExecuteScalar()
            ' ExecuteScalar returns Nothing when no row matches, which maps to 0.
            If scalar Is Nothing OrElse scalar Is DBNull.Value Then Return 0
            Return Convert.ToInt32(scalar)
        End Using
    End Function

    ''' <summary>
    ''' Lists still-open sessions whose WorkDate is the server's current date, newest first. A
    ''' session left open from an earlier day is missing here yet still blocks a new check-in.
    ''' Values passed to Rows.Add must follow the grid's column order.
    ''' </summary>
    Private Sub LoadCheckInGrid()
        dgvCheckIn.Rows.Clear()

        Using cn As New SqlConnection(cs)
            cn.Open()
            Dim query As String =
"SELECT AttendanceID, EmployeeID, EmployeeCode, FullName, JobTitle,
       WorkDate, CheckInTime, ISNULL(CheckInByUserID,N'') AS CheckInByUserID
FROM dbo.EmployeeAttendance
WHERE WorkDate = CAST(GETDATE() AS DATE)
  AND CheckOutTime IS NULL
ORDER BY CheckInTime DESC;"

            Using cmd As New SqlCommand(query, cn)
                Using reader As SqlDataReader = cmd.ExecuteReader()
                    While reader.Read()
                        dgvCheckIn.Rows.Add(
                            Convert.ToInt32(reader("AttendanceID")),
                            Convert.ToInt32(reader("EmployeeID")),
                            reader("EmployeeCode").ToString(),
                            reader("FullName").ToString(),
                            reader("JobTitle").ToString(),
                            FormatDateValue(reader("WorkDate")),
                            FormatDateTimeValue(reader("CheckInTime")),
                            reader("CheckInByUserID").ToString()
                        )
                    End While
                End Using
            End Using
        End Using

        ' The count equals the rows just added, because ConfigureGrid turned off the new-row
        ' placeholder.
        lblCheckInCount.Text = "الحاضرون الآن: " & dgvCheckIn.Rows.Count.ToString()
    End Sub

    ''' <summary>
    ''' Fills the check-out tab with sessions already closed whose CheckOutTime falls on the
    ''' server's current date, most recent check-out first. It is reloaded after each check-out so
    ''' the new entry shows at the top.
    ''' </summary>
    Private Sub LoadOpenAttendanceGrid()
        dgvCheckOut.Rows.Clear()

        Using cn As New SqlConnection(cs)
            cn.Open()
            Dim query As String =
"SELECT AttendanceID, EmployeeID, EmployeeCode, FullName, JobTitle,
       WorkDate, CheckInTime, CheckOutTime
FROM dbo.EmployeeAttendance
WHERE CheckOutTime IS NOT NULL
  AND CAST(CheckOutTime AS DATE) = CAST(GETDATE() AS DATE)
ORDER BY CheckOutTime DESC;"

            Using cmd As New SqlCommand(query, cn)
                Using reader As SqlDataReader = cmd.ExecuteReader()
                    While reader.Read()
                        dgvCheckOut.Rows.Add(
                            Convert.ToInt32(reader("AttendanceID")),
                            Convert.ToInt32(reader("EmployeeID")),
                            reader("EmployeeCode").ToString(),
                            reader("FullName").ToString(),
                            reader("JobTitle").ToString(),
                            FormatDateValue(reader("WorkDate")),
                            FormatDateTimeValue(reader("CheckInTime")),
                            FormatDateTimeValue(reader("CheckOutTime"))
                        )
                    End While
                End Using
            End Using
        End Using

        lblCheckOutCount.Text = "عدد المنصرفين اليوم: " & dgvCheckOut.Rows.Count.ToString()
    End Sub

    ''' <summary>
    ''' Reports check-ins from the From picker to the To picker, inclusive at both ends, optionally
    ''' filtered by employee. It also sums the worked time of closed sessions into the summary
    ''' label.
    ''' </summary>
    Private Sub LoadReportGrid()
        dgvReport.Rows.Clear()

        ' A reversed period leaves the grid empty and shows a message without running the query.
        If dtpReportTo.Value < dtpReportFrom.Value Then
            lblReportSummary.Text = "الفترة غير صحيحة."
            Exit Sub
        End If

        ' Code and job title prefer the values copied onto the attendance row, while full name
        ' prefers the current dbo.Employee row. The LEFT JOIN keeps sessions whose employee row no
        ' longer exists by falling back to the copied values.
        Dim query As String =
"SELECT a.AttendanceID,
       COALESCE(NULLIF(LTRIM(RTRIM(a.EmployeeCode)),N''), LTRIM(RTRIM(e.EmployeeCode)), N'') AS EmployeeCode,
       COALESCE(NULLIF(LTRIM(RTRIM(e.FullName)),N''), LTRIM(RTRIM(a.FullName)), N'') AS FullName,
       COALESCE(NULLIF(LTRIM(RTRIM(a.JobTitle)),N''), LTRIM(RTRIM(e.JobTitle)), N'') AS JobTitle,
       a.WorkDate, a.CheckInTime, a.CheckOutTime
FROM dbo.EmployeeAttendance a
LEFT JOIN dbo.Employee e ON e.EmployeeID = a.EmployeeID
WHERE a.CheckInTime >= @FromDate
  AND a.CheckInTime <= @ToDate"

        ' The filter applies only when the specific-employee option is chosen and the box is not
        ' blank. It matches the exact trimmed code or a substring of either the copied or the
        ' current name, so part of a name finds that employee's sessions.
        Dim useEmployeeFilter As Boolean = rdoReportSpecificEmployee.Checked AndAlso txtReportEmployee.Text.Trim() <> ""
        If useEmployeeFilter Then
            query &= " AND (LTRIM(RTRIM(ISNULL(a.EmployeeCode,N''))) = @KeywordExact OR ISNULL(a.FullName,N'') LIKE N'%' + @KeywordLike + N'%' OR ISNULL(e.FullName,N'') LIKE N'%' + @KeywordLike + N'%')"
        End If

        ' AttendanceID breaks ties between identical check-in times so the row order is stable.
        query &= " ORDER BY a.CheckInTime DESC, a.AttendanceID DESC;"

        Dim totalWorkedTime As TimeSpan = TimeSpan.Zero

        Using cn As New SqlConnection(cs)
            cn.Open()
            Using cmd As New SqlCommand(query, cn)
                ' Picker values are sent with their times. With the default To of today 23:59:59,
                ' every check-in made today falls inside the range.
                cmd.Parameters.AddWithValue("@FromDate", dtpReportFrom.Value)
                cmd.Parameters.AddWithValue("@ToDate", dtpReportTo.Value)
                If useEmployeeFilter Then
                    cmd.Parameters.AddWithValue("@KeywordExact", txtReportEmployee.Text.Trim())
                    cmd.Parameters.AddWithValue("@KeywordLike", txtReportEmployee.Text.Trim())
                End If

                Using reader As SqlDataReader = cmd.ExecuteReader()
                    While reader.Read()
                        Dim checkInValue As DateTime = Convert.ToDateTime(reader("CheckInTime"))
                        Dim checkOutText As String = "-"
                        Dim durationText As String = "مفتوح"
                        Dim statusText As String = "مفتوح"

                        ' Open sessions show a dash and the open status and add nothing to the
                        ' total. For a closed one checked in at 08:00:00 and out at 16:30:15, the
                        ' span is 8 h 30 m 15 s, displayed as 08:30:15 and added to the running
                        ' total.
                        If Not Convert.IsDBNull(reader("CheckOutTime")) Then
                            Dim checkOutValue As DateTime = Convert.ToDateTime(reader("CheckOutTime"))
                            Dim workedSpan As TimeSpan = checkOutValue.Subtract(checkInValue)
                            checkOutText = FormatDateTimeValue(checkOutValue)
                            durationText = FormatDuration(workedSpan)
                            statusText = "مغلق"
                            totalWorkedTime = totalWorkedTime.Add(workedSpan)
                        End If

                        dgvReport.Rows.Add(
                            Convert.ToInt32(reader("AttendanceID")),
                            reader("EmployeeCode").ToString(),
                            reader("FullName").ToString(),
                            reader("JobTitle").ToString(),
                            FormatDateValue(reader("WorkDate")),
                            FormatDateTimeValue(checkInValue),
                            checkOutText,
                            durationText,
                            statusText
                        )
                    End While
                End Using
            End Using
        End Using

        ' The record count includes open sessions, while the hour total covers closed sessions
        ' only.
        lblReportSummary.Text = "عدد السجلات: " & dgvReport.Rows.Count.ToString() & " | إجمالي الساعات المغلقة: " & FormatDuration(totalWorkedTime)
    End Sub

    ''' <summary>
    ''' InvariantCulture keeps the Gregorian calendar and the literal slash whatever the machine's
    ''' culture; NULL or Nothing becomes a dash.
    ''' </summary>
    Private Function FormatDateValue(value As Object) As String
        If value Is Nothing OrElse value Is DBNull.Value Then Return "-"
        Return Convert.ToDateTime(value).ToString("yyyy/MM/dd", Globalization.CultureInfo.InvariantCulture)
    End Function

    Private Function FormatDateTimeValue(value As Object) As String
        If value Is Nothing OrElse value Is DBNull.Value Then Return "-"
        Return Convert.ToDateTime(value).ToString("yyyy/MM/dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Hours come from TotalHours, not the Hours component, so spans over a day keep counting. For
    ''' example, 1 day 3 h 5 m 9 s gives TotalHours 27.08, floored to 27 and shown as 27:05:09. A
    ''' negative span, such as a check-out earlier than its check-in, shows as 00:00:00.
    ''' </summary>
    Private Function FormatDuration(value As TimeSpan) As String
        If value.TotalSeconds < 0 Then
            Return "00:00:00"
        End If

        Dim totalHours As Integer = CInt(Math.Floor(value.TotalHours))
        Return totalHours.ToString("00") & ":" & value.Minutes.ToString("00") & ":" & value.Seconds.ToString("00")
    End Function

    ''' <summary>
    ''' Success shows dark green on a light green background and failure shows maroon on a light red
    ''' one; the check-out label below follows the same rule.
    ''' </summary>
    Private Sub ShowCheckInStatus(message As String, success As Boolean)
        lblCheckInStatus.Text = message
        lblCheckInStatus.BackColor = If(success, Color.Honeydew, Color.MistyRose)
        lblCheckInStatus.ForeColor = If(success, Color.DarkGreen, Color.Maroon)
    End Sub

    Private Sub ShowCheckOutStatus(message As String, success As Boolean)
        lblCheckOutStatus.Text = message
        lblCheckOutStatus.BackColor = If(success, Color.Honeydew, Color.MistyRose)
        lblCheckOutStatus.ForeColor = If(success, Color.DarkGreen, Color.Maroon)
    End Sub

    ''' <summary>
    ''' Creates the attendance table and its indexes when they are missing. Each batch first checks
    ''' whether its object exists, so running this on every load changes nothing once they do. The
    ''' batches run in array order because the index batches need the table from the first.
    ''' </summary>
    Private Sub EnsureAttendanceSchema(connectionString As String)
        ' A blank argument skips all schema work.
        If String.IsNullOrWhiteSpace(connectionString) Then Exit Sub

        Using cn As New SqlConnection(connectionString)
            cn.Open()

            ' The filtered unique index allows only one row with a NULL CheckOutTime per
            ' EmployeeID, enforcing the one-open-session rule in the database. It is created only
            ' when no employee already has two open rows, since building it over such duplicates
            ' would fail. Until then it is retried on each load.
            Dim commands As String() = {
                "IF OBJECT_ID(N'dbo.EmployeeAttendance', N'U') IS NULL" & vbCrLf &
                "BEGIN" & vbCrLf &
                "    CREATE TABLE dbo.EmployeeAttendance" & vbCrLf &
                "    (" & vbCrLf &
                "        AttendanceID INT IDENTITY(1,1) NOT NULL PRIMARY KEY," & vbCrLf &
                "        EmployeeID INT NOT NULL," & vbCrLf &
                "        EmployeeCode NVARCHAR(30) NOT NULL," & vbCrLf &
                "        FullName NVARCHAR(150) NOT NULL," & vbCrLf &
                "        JobTitle NVARCHAR(100) NULL," & vbCrLf &
                "        WorkDate DATE NOT NULL," & vbCrLf &
                "        CheckInTime DATETIME NOT NULL," & vbCrLf &
                "        CheckOutTime DATETIME NULL," & vbCrLf &
                "        CheckInByUserID NVARCHAR(50) NULL," & vbCrLf &
                "        CheckOutByUserID NVARCHAR(50) NULL," & vbCrLf &
                "        DeviceName NVARCHAR(100) NULL," & vbCrLf &
                "        CreatedAt DATETIME NOT NULL CONSTRAINT DF_EmployeeAttendance_CreatedAt DEFAULT(GETDATE())," & vbCrLf &
                "        UpdatedAt DATETIME NULL" & vbCrLf &
                "    );" & vbCrLf &
                "END;",
                "IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name = N'IX_EmployeeAttendance_WorkDate' AND object_id = OBJECT_ID(N'dbo.EmployeeAttendance'))" & vbCrLf &
                "BEGIN" & vbCrLf &
                "    CREATE INDEX IX_EmployeeAttendance_WorkDate ON dbo.EmployeeAttendance(WorkDate, EmployeeCode);" & vbCrLf &
                "END;",
                "IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name = N'UX_EmployeeAttendance_OpenSession' AND object_id = OBJECT_ID(N'dbo.EmployeeAttendance'))" & vbCrLf &
                "   AND NOT EXISTS (SELECT EmployeeID FROM dbo.EmployeeAttendance WHERE CheckOutTime IS NULL GROUP BY EmployeeID HAVING COUNT(1) > 1)" & vbCrLf &
                "BEGIN" & vbCrLf &
                "    CREATE UNIQUE INDEX UX_EmployeeAttendance_OpenSession" & vbCrLf &
                "    ON dbo.EmployeeAttendance(EmployeeID)" & vbCrLf &
                "    WHERE CheckOutTime IS NULL;" & vbCrLf &
                "END;"
            }

            For Each commandText In commands
                Using cmd As New SqlCommand(commandText, cn)
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Carries employee fields from GetEmployeeByCode to the register methods. The string
    ''' properties start empty, so a partly filled instance, such as the check-out fallback, never
    ''' holds Nothing.
    ''' </summary>
    Private Class AttendanceEmployeeInfo
        Public Property EmployeeID As Integer
        Public Property EmployeeCode As String = ""
        Public Property FullName As String = ""
        Public Property JobTitle As String = ""
    End Class
End Class
