''' <summary>
''' Keeps attendance punches read from devices unchanged and records reviews on top of them. An edit
''' goes into a one-row-per-punch correction table with a revision counter, and every save appends
''' an audit row. LoadReviewedZkPunches overlays the corrections and returns rows whose column names
''' are used by CalculateZkHours and ExportZkWorkbook. The Revision it returns is what callers pass
''' back as expectedRevision to SaveZkManualChange, which rejects the save if the stored revision
''' has moved on. CalculateZkHours pairs in and out punches per device code into worked hours
''' clipped to the report window.
''' </summary>
Public Module ZkAttendanceReviewHelper
    ''' <summary>
    ''' Creates the two review tables only when missing and never alters existing ones; load and
    ''' save both call it first.
    ''' </summary>
    Public Sub EnsureZkReviewSchema(connectionString As String)
        ZkAttendanceHelper.EnsureZkSchema(connectionString)
        Using cn As New SqlClient.SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlClient.SqlCommand("IF OBJECT_ID(N'dbo.ZkPunchCorrection',N'U') IS NULL CREATE TABLE dbo.ZkPunchCorrection(PunchID BIGINT PRIMARY KEY,CorrectedTime DATETIME2(0) NOT NULL,CorrectedState INT NOT NULL,Revision INT NOT NULL,Reason NVARCHAR(500) NOT NULL,ChangedBy NVARCHAR(100) NOT NULL,ChangedAt DATETIME NOT NULL); IF OBJECT_ID(N'dbo.ZkPunchAudit',N'U') IS NULL CREATE TABLE dbo.ZkPunchAudit(AuditID BIGINT IDENTITY PRIMARY KEY,PunchID BIGINT NOT NULL,OldTime DATETIME2(0) NULL,OldState INT NULL,NewTime DATETIME2(0) NOT NULL,NewState INT NOT NULL,Reason NVARCHAR(500) NOT NULL,ChangedBy NVARCHAR(100) NOT NULL,ChangedAt DATETIME NOT NULL DEFAULT(GETDATE()));", cn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Public Function LoadReviewedZkPunches(connectionString As String, fromDate As Date, toDate As Date, employeeId As Integer) As DataTable
        EnsureZkReviewSchema(connectionString)
        Dim dt As New DataTable()
        Using cn As New SqlClient.SqlConnection(connectionString)
            cn.Open()
            ' The effective time and state are the correction when present, else the original;
            ' filtering and ordering use the effective time, and @To is exclusive. With
            ' @Employee=0 the filter passes punches not linked to any employee. Reason and
            ' ChangedBy fall back to the latest audit row, which is the only place manual
            ' additions keep them. In Source, a MANUAL: serial takes priority over having a
            ' correction.
            Using cmd As New SqlClient.SqlCommand("SELECT p.PunchID,p.DeviceCode,ISNULL(e.FullName,N'غير مربوط بموظف') AS EmployeeName,ISNULL(c.CorrectedTime,p.PunchTime) AS PunchTime,ISNULL(c.CorrectedState,p.PunchState) AS PunchState,p.VerifyMode,p.DeviceSerial,p.ImportedAt,p.PunchTime AS OriginalTime,p.PunchState AS OriginalState,ISNULL(c.Revision,0) AS Revision,ISNULL(c.Reason,a.Reason) AS Reason,ISNULL(c.ChangedBy,a.ChangedBy) AS ChangedBy,CASE WHEN p.DeviceSerial LIKE N'MANUAL:%' THEN N'إضافة يدوية' WHEN c.PunchID IS NOT NULL THEN N'معدلة' ELSE N'الجهاز' END AS Source FROM dbo.ZkAttendancePunch p LEFT JOIN dbo.ZkPunchCorrection c ON c.PunchID=p.PunchID LEFT JOIN dbo.Employee e ON e.BiometricCode=p.DeviceCode OUTER APPLY (SELECT TOP 1 Reason,ChangedBy FROM dbo.ZkPunchAudit WHERE PunchID=p.PunchID ORDER BY AuditID DESC) a WHERE ISNULL(c.CorrectedTime,p.PunchTime)>=@From AND ISNULL(c.CorrectedTime,p.PunchTime)<@To AND (@Employee=0 OR e.EmployeeID=@Employee) ORDER BY ISNULL(c.CorrectedTime,p.PunchTime),p.PunchID", cn)
                cmd.Parameters.AddWithValue("@From", fromDate) : cmd.Parameters.AddWithValue("@To", toDate) : cmd.Parameters.AddWithValue("@Employee", employeeId)
                Using ad As New SqlClient.SqlDataAdapter(cmd) : ad.Fill(dt) : End Using
            End Using
        End Using
        dt.Columns.Add("StateName", GetType(String))
        ' State codes 0 to 5 index the six labels in order; any other code gets the undefined
        ' label.
        For Each row As DataRow In dt.Rows : Dim names = {"حضور", "انصراف", "خروج مؤقت", "عودة", "حضور إضافي", "انصراف إضافي"} : Dim index = CInt(row("PunchState")) : row("StateName") = If(index < 0 OrElse index >= names.Length, "غير محدد", names(Math.Max(0, Math.Min(5, index)))) : Next
        Return dt
    End Function

    ''' <summary>
    ''' Validates the input, then runs everything in one serializable transaction. A positive
    ''' punchId edits that punch after the revision check; otherwise a new punch is added under the
    ''' employee's biometric code. Any other punch of the same code with the same effective time and
    ''' state is rejected. Returns the edited or newly created punch id.
    ''' </summary>
    Public Function SaveZkManualChange(connectionString As String, punchId As Long, expectedRevision As Integer, employeeId As Integer, newTime As Date, newState As Integer, reason As String, changedBy As String) As Long
        If String.IsNullOrWhiteSpace(reason) OrElse reason.Trim().Length > 500 Then Throw New ArgumentException("اكتب سبب التعديل أو إضافة البصمة (حتى 500 حرف).")
        If String.IsNullOrWhiteSpace(changedBy) Then Throw New ArgumentException("تعذر تحديد المستخدم الحالي. أعد فتح الشاشة من القائمة الرئيسية.")
        If newState < 0 OrElse newState > 5 Then Throw New ArgumentException("اختر نوع البصمة.")
        ' Drops sub-second ticks to match DATETIME2(0), so the duplicate check compares at stored
        ' precision; 08:00:00.750 becomes 08:00:00.
        newTime = New Date(newTime.Ticks - (newTime.Ticks Mod TimeSpan.TicksPerSecond))
        If newTime > Date.Now Then Throw New ArgumentException("لا يمكن تسجيل بصمة في المستقبل.")
        EnsureZkReviewSchema(connectionString)
        Using cn As New SqlClient.SqlConnection(connectionString)
            cn.Open()
            ' Serializable isolation plus UPDLOCK/HOLDLOCK keeps the read rows and ranges locked
            ' until commit, so two concurrent saves can't both pass the revision and duplicate
            ' checks.
            Using tran = cn.BeginTransaction(IsolationLevel.Serializable)
                Dim code As String = "", oldTime As Object = DBNull.Value, oldState As Object = DBNull.Value
                If punchId > 0 Then
                    Using cmd As New SqlClient.SqlCommand("SELECT p.DeviceCode,ISNULL(c.CorrectedTime,p.PunchTime),ISNULL(c.CorrectedState,p.PunchState),ISNULL(c.Revision,0) FROM dbo.ZkAttendancePunch p WITH(UPDLOCK,HOLDLOCK) LEFT JOIN dbo.ZkPunchCorrection c WITH(UPDLOCK,HOLDLOCK) ON c.PunchID=p.PunchID WHERE p.PunchID=@ID", cn, tran)
                        cmd.Parameters.AddWithValue("@ID", punchId)
                        Using rd = cmd.ExecuteReader()
                            If Not rd.Read() Then Throw New InvalidOperationException("البصمة لم تعد موجودة.")
                            ' The old values are the effective ones, including any earlier
                            ' correction, so the audit records the change from what the user last
                            ' saw.
                            code = CStr(rd(0)) : oldTime = rd(1) : oldState = rd(2)
                            ' Revision 0 means no correction row yet; any mismatch means another
                            ' save happened since the caller loaded the row.
                            If CInt(rd(3)) <> expectedRevision Then Throw New InvalidOperationException("تم تعديل البصمة من شاشة أخرى. أعد عرض المحفوظ ثم حاول مجددًا.")
                        End Using
                    End Using
                Else
                    Using cmd As New SqlClient.SqlCommand("SELECT BiometricCode FROM dbo.Employee WITH(UPDLOCK,HOLDLOCK) WHERE EmployeeID=@ID AND ISNULL(IsDeleted,0)=0", cn, tran)
                        ' Convert.ToString turns a missing row or a NULL code into an empty
                        ' string, so a deleted employee, an unknown employee or a blank code all
                        ' reach the same error.
                        cmd.Parameters.AddWithValue("@ID", employeeId) : code = Convert.ToString(cmd.ExecuteScalar()).Trim() : If code = "" Then Throw New InvalidOperationException("اختر موظفًا مرتبطًا بكود بصمة أولًا.")
                    End Using
                End If
                ' Excludes the punch being edited, so re-saving it with its own time and state is
                ' not a duplicate.
                Using cmd As New SqlClient.SqlCommand("SELECT COUNT(*) FROM dbo.ZkAttendancePunch p WITH(UPDLOCK,HOLDLOCK) LEFT JOIN dbo.ZkPunchCorrection c WITH(UPDLOCK,HOLDLOCK) ON c.PunchID=p.PunchID WHERE p.DeviceCode=@Code AND p.PunchID<>@ID AND ISNULL(c.CorrectedTime,p.PunchTime)=@Time AND ISNULL(c.CorrectedState,p.PunchState)=@State", cn, tran)
                    cmd.Parameters.AddWithValue("@Code", code) : cmd.Parameters.AddWithValue("@ID", punchId) : cmd.Parameters.AddWithValue("@Time", newTime) : cmd.Parameters.AddWithValue("@State", newState)
                    If CInt(cmd.ExecuteScalar()) > 0 Then Throw New InvalidOperationException("توجد بصمة بنفس الوقت والنوع لهذا الموظف بالفعل.")
                End Using
                If punchId = 0 Then
                    ' A manual punch stores the entered time directly with VerifyMode -1 and a
                    ' unique MANUAL: serial, so it gets no correction row and its revision reads
                    ' as 0.
                    Using cmd As New SqlClient.SqlCommand("INSERT INTO dbo.ZkAttendancePunch(DeviceSerial,DeviceCode,PunchTime,PunchState,VerifyMode,WorkCode) VALUES(@Serial,@Code,@Time,@State,-1,0); SELECT CAST(SCOPE_IDENTITY() AS BIGINT);", cn, tran)
                        cmd.Parameters.AddWithValue("@Serial", "MANUAL:" & Guid.NewGuid().ToString("N")) : cmd.Parameters.AddWithValue("@Code", code) : cmd.Parameters.AddWithValue("@Time", newTime) : cmd.Parameters.AddWithValue("@State", newState) : punchId = CLng(cmd.ExecuteScalar())
                    End Using
                Else
                    ' Upsert: an existing correction gets its revision bumped; otherwise one is
                    ' inserted at revision 1.
                    Using cmd As New SqlClient.SqlCommand("UPDATE dbo.ZkPunchCorrection SET CorrectedTime=@Time,CorrectedState=@State,Revision=Revision+1,Reason=@Reason,ChangedBy=@User,ChangedAt=GETDATE() WHERE PunchID=@ID; IF @@ROWCOUNT=0 INSERT INTO dbo.ZkPunchCorrection(PunchID,CorrectedTime,CorrectedState,Revision,Reason,ChangedBy,ChangedAt) VALUES(@ID,@Time,@State,1,@Reason,@User,GETDATE());", cn, tran)
                        AddZkChangeParameters(cmd, punchId, newTime, newState, reason, changedBy) : cmd.ExecuteNonQuery()
                    End Using
                End If
                ' Written for both paths; for additions OldTime and OldState stay DBNull.
                Using cmd As New SqlClient.SqlCommand("INSERT INTO dbo.ZkPunchAudit(PunchID,OldTime,OldState,NewTime,NewState,Reason,ChangedBy) VALUES(@ID,@OldTime,@OldState,@Time,@State,@Reason,@User)", cn, tran)
                    AddZkChangeParameters(cmd, punchId, newTime, newState, reason, changedBy) : cmd.Parameters.AddWithValue("@OldTime", oldTime) : cmd.Parameters.AddWithValue("@OldState", oldState) : cmd.ExecuteNonQuery()
                End Using
                tran.Commit()
            End Using
        End Using
        Return punchId
    End Function

    Private Sub AddZkChangeParameters(cmd As SqlClient.SqlCommand, id As Long, stamp As Date, state As Integer, reason As String, user As String)
        ' Stores the reason and user trimmed, matching the trimmed length check in
        ' SaveZkManualChange.
        cmd.Parameters.AddWithValue("@ID", id) : cmd.Parameters.AddWithValue("@Time", stamp) : cmd.Parameters.AddWithValue("@State", state) : cmd.Parameters.AddWithValue("@Reason", reason.Trim()) : cmd.Parameters.AddWithValue("@User", user.Trim())
    End Sub

    ''' <summary>
    ''' Groups rows by DeviceCode and sorts them by time, then state. Each in-state (0, 3, 4) is
    ''' paired with the next out-state (1, 2, 5), and only the part of the pair inside [fromDate,
    ''' toDate) counts. Example: in at 22:00 on the day before fromDate and out at 06:00 on fromDate
    ''' is an 8-hour pair that contributes 6 hours. Rows outside the window can still close pairs
    ''' that cross its edges.
    ''' </summary>
    Public Function CalculateZkHours(punches As DataTable, fromDate As Date, toDate As Date) As DataTable
        Dim result As New DataTable()
        result.Columns.Add("كود البصمة", GetType(String)) : result.Columns.Add("الموظف", GetType(String)) : result.Columns.Add("الساعات (س:د:ث)", GetType(String)) : result.Columns.Add("الساعات العشرية", GetType(Decimal)) : result.Columns.Add("حركات تحتاج مراجعة", GetType(Integer))
        For Each group In punches.AsEnumerable().GroupBy(Function(row) CStr(row("DeviceCode")))
            Dim inTime As Date? = Nothing : Dim total As TimeSpan = TimeSpan.Zero : Dim issues As Integer = 0 : Dim usedTicks As New HashSet(Of String) : Dim overlapsReport = False
            For Each punch In group.OrderBy(Function(item) CDate(item("PunchTime"))).ThenBy(Function(item) CInt(item("PunchState")))
                Dim time = CDate(punch("PunchTime")) : Dim state = CInt(punch("PunchState")) : Dim inReport = time >= fromDate AndAlso time < toDate : If inReport Then overlapsReport = True
                ' Skips repeated punches with the same tick and state, so a duplicate row neither
                ' pairs nor counts as an issue.
                If Not usedTicks.Add(time.Ticks.ToString() & ":" & state.ToString()) Then Continue For
                Select Case state
                    Case 0, 3, 4
                        ' An in followed by another in drops the first; this counts as an issue
                        ' only when the dropped in could affect the window.
                        If inTime.HasValue AndAlso inTime.Value < toDate AndAlso time >= fromDate Then issues += 1
                        inTime = time
                    Case 1, 2, 5
                        If Not inTime.HasValue Then
                            If inReport Then issues += 1
                        Else
                            Dim worked = time - inTime.Value
                            ' Pairs that are zero or negative, or longer than 24 hours, add no
                            ' time and are counted as issues if either end lies in the window.
                            If worked > TimeSpan.Zero AndAlso worked <= TimeSpan.FromHours(24) Then
                                Dim startCut = If(inTime.Value < fromDate, fromDate, inTime.Value) : Dim endCut = If(time > toDate, toDate, time)
                                If endCut > startCut Then
                                    overlapsReport = True : total = total.Add(endCut - startCut)
                                End If
                            ElseIf inReport OrElse (inTime.Value >= fromDate AndAlso inTime.Value < toDate) Then
                                issues += 1
                            End If
                            ' Any out clears the pending in, even when the pair was rejected.
                            inTime = Nothing
                        End If
                    Case Else : If inReport Then issues += 1
                End Select
            Next
            ' An in left unmatched at the end of the group is an issue only when it falls inside
            ' the window.
            If inTime.HasValue AndAlso inTime.Value >= fromDate AndAlso inTime.Value < toDate Then issues += 1
            ' A device code gets a result row only if a punch or a clipped pair touched the
            ' window; the name comes from its first row.
            If overlapsReport Then result.Rows.Add(group.Key, CStr(group.First()("EmployeeName")), FormatZkHours(total), CDec(total.TotalHours), issues)
        Next
        Return result
    End Function

    Public Function FormatZkHours(duration As TimeSpan) As String
        ' Hours are not wrapped at 24, so 27.5 hours formats as "27:30:00".
        Return CInt(Math.Floor(duration.TotalHours)).ToString("00") & ":" & duration.Minutes.ToString("00") & ":" & duration.Seconds.ToString("00")
    End Function

    ''' <summary>
    ''' Copies the listed columns under display headers, keeping their data types, then writes one
    ''' right-to-left sheet for punches and one for the summary. The period line shows toDate minus
    ''' one day because toDate is exclusive.
    ''' </summary>
    Public Sub ExportZkWorkbook(path As String, punches As DataTable, summary As DataTable, fromDate As Date, toDate As Date)
        Dim exportPunches As New DataTable()
        Dim fields = {"DeviceCode", "EmployeeName", "PunchTime", "StateName", "Source", "OriginalTime", "OriginalState", "Reason", "ChangedBy", "DeviceSerial"}
        Dim headers = {"كود البصمة", "الموظف", "وقت البصمة", "الحركة", "المصدر", "الوقت الأصلي", "كود الحركة الأصلي", "سبب التعديل", "المستخدم", "رقم الجهاز"}
        ' punches must contain every listed column, as returned by LoadReviewedZkPunches.
        For i = 0 To fields.Length - 1 : exportPunches.Columns.Add(headers(i), punches.Columns(fields(i)).DataType) : Next
        For Each row As DataRow In punches.Rows : exportPunches.Rows.Add(fields.Select(Function(field) row(field)).ToArray()) : Next

        Using workbook As New ClosedXML.Excel.XLWorkbook()
            For Each entry In {New KeyValuePair(Of String, DataTable)("سجلات البصمة", exportPunches), New KeyValuePair(Of String, DataTable)("ملخص الساعات", summary)}
                Dim sheet = workbook.Worksheets.Add(entry.Key) : sheet.RightToLeft = True
                sheet.Cell(1, 1).Value = "الفترة: " & fromDate.ToString("yyyy/MM/dd") & " إلى " & toDate.AddDays(-1).ToString("yyyy/MM/dd")
                sheet.Cell(2, 1).Value = "الساعات للأزواج المكتملة فقط، بحد أقصى 24 ساعة للوردية. راجع الحركات الناقصة."
                ' The table starts at row 4 under the two note rows, and freezing four rows keeps
                ' the notes and headers visible.
                sheet.Cell(4, 1).InsertTable(entry.Value) : sheet.SheetView.FreezeRows(4) : sheet.Columns().AdjustToContents(10, 45)
                For column = 0 To entry.Value.Columns.Count - 1
                    ' Sheet columns are 1-based and the table starts at column 1, so DataTable
                    ' column i maps to sheet column i+1.
                    If entry.Value.Columns(column).DataType Is GetType(DateTime) Then sheet.Column(column + 1).Style.DateFormat.Format = "yyyy/mm/dd hh:mm:ss"
                    If entry.Value.Columns(column).DataType Is GetType(Decimal) Then sheet.Column(column + 1).Style.NumberFormat.Format = "0.00"
                Next
            Next
            workbook.SaveAs(path)
        End Using
    End Sub
End Module
