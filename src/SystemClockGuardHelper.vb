' Compares the machine's local clock with the newest timestamp recorded across the database's
' transaction tables, so that startup can be refused when the clock is far behind and a status
' text can show the latest data time. Both public functions normalize the connection string and
' treat an empty one as success. Both then rely on TryGetLatestAuditDateTime, which runs one SQL
' batch and returns a single latest row, using DateTime.MinValue to mean that nothing was found.
' EnsureSystemClockMatchesLatestAudit probes the connection and prepares the shift and finance
' schemas before that read, and it reports every failure in a message box. TryGetLatestAuditStatus
' only fills the display strings.
Imports System.Data.SqlClient

Public Module SystemClockGuardHelper
    Private Const DeviceClockGuardCaption As String = "تاريخ الجهاز"
    ''' <summary>
    ''' The clock may lag the latest recorded timestamp by up to this many minutes before the grace
    ''' check in IsSmallClockCorrection is consulted.
    ''' </summary>
    Private Const DeviceClockToleranceMinutes As Integer = 2
    ''' <summary>
    ''' A lag of up to this many minutes is still accepted, so startup is refused only when the
    ''' clock is more than two hours behind.
    ''' </summary>
    Private Const DeviceClockCorrectionGraceMinutes As Integer = 120

    ''' <summary>
    ''' The two ByRef outputs start with "not available" text, and they keep it when the connection
    ''' string is empty (returns True) or the query fails (returns False). False therefore means the
    ''' read failed, not that the clock is wrong.
    ''' </summary>
    Public Function TryGetLatestAuditStatus(connectionString As String, ByRef statusText As String, ByRef statusToolTip As String) As Boolean
        statusText = "وقت الداتا: غير متاح"
        statusToolTip = ""

        connectionString = AppRuntimeSettings.NormalizeConnectionStringSetting(connectionString)
        If String.IsNullOrWhiteSpace(connectionString) Then
            Return True
        End If

        Dim latestAuditAt As DateTime = DateTime.MinValue
        Dim latestAuditSource As String = ""
        If Not TryGetLatestAuditDateTime(connectionString, latestAuditAt, latestAuditSource) Then
            Return False
        End If

        ' MinValue is the sentinel that TryGetLatestAuditDateTime leaves when no source table
        ' produced a non-null timestamp.
        If latestAuditAt = DateTime.MinValue Then
            statusText = "وقت الداتا: لا يوجد"
            statusToolTip = "لا توجد حركات رقابية محفوظة بعد."
            Return True
        End If

        ' The short form goes in the label and the seconds-precise form goes in the tooltip. The
        ' "tt" designator comes from the current culture.
        statusText = "وقت الداتا: " & latestAuditAt.ToString("dd/MM/yyyy hh:mm tt")
        statusToolTip = "آخر حركة رقابية: " & latestAuditSource & " | " & latestAuditAt.ToString("dd/MM/yyyy hh:mm:ss tt")
        Return True
    End Function

    ''' <summary>
    ''' Returns True to let the program start and False to stop it. Every False path has already
    ''' shown an error box to the owner window, so callers only need to check the result.
    ''' </summary>
    Public Function EnsureSystemClockMatchesLatestAudit(owner As IWin32Window, connectionString As String) As Boolean
        connectionString = AppRuntimeSettings.NormalizeConnectionStringSetting(connectionString)
        If String.IsNullOrWhiteSpace(connectionString) Then
            Return True
        End If

        Try
            Dim connectionError As String = ""
            ' The connection is probed separately because TryGetLatestAuditDateTime discards
            ' exception details. This probe is the only place where the real connection error text
            ' reaches the user.
            If Not TryOpenAuditConnection(connectionString, connectionError) Then
                MessageBox.Show(owner, "تعذر الاتصال بقاعدة البيانات قبل التحقق من تاريخ الجهاز." & Environment.NewLine & connectionError, DeviceClockGuardCaption, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End If

            ' Both schema helpers must report success before the audit read; either returning
            ' False blocks startup.
            If Not PosShiftHelper.EnsurePosShiftSchema(connectionString) Then
                MessageBox.Show(owner, "تعذر تجهيز بنية التحقق من تاريخ الجهاز.", DeviceClockGuardCaption, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End If

            If Not FinanceMovementHelper.EnsureFinanceMovementSchema(connectionString) Then
                MessageBox.Show(owner, "تعذر تجهيز سجل الحركات المالية المطلوب للتحقق من تاريخ الجهاز.", DeviceClockGuardCaption, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End If

            Dim latestAuditAt As DateTime = DateTime.MinValue
            Dim latestAuditSource As String = ""
            If Not TryGetLatestAuditDateTime(connectionString, latestAuditAt, latestAuditSource) Then
                MessageBox.Show(owner, "تعذر قراءة آخر حركة مسجلة بالنظام للتحقق من تاريخ الجهاز.", DeviceClockGuardCaption, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End If

            ' A database with no timestamped activity cannot contradict the clock, so startup is
            ' allowed.
            If latestAuditAt = DateTime.MinValue Then
                Return True
            End If

            ' DateTime.Now is compared directly with stored values without any time-zone
            ' conversion, so the two are assumed to share the same local time basis.
            Dim localNow As DateTime = DateTime.Now
            ' Example: local 10:00 with latest audit 10:01 passes here. Local 10:00 with latest
            ' audit 11:30 (90 minutes ahead) enters this branch, but the grace check returns True.
            ' Local 10:00 with latest audit 12:30 (150 minutes ahead) reaches the error box.
            If localNow.AddMinutes(DeviceClockToleranceMinutes) < latestAuditAt Then
                If IsSmallClockCorrection(localNow, latestAuditAt) Then
                    Return True
                End If

                Dim errorMessage As String =
                    "تاريخ ووقت الجهاز الحالي غير صحيح." & Environment.NewLine & Environment.NewLine &
                    "وقت الجهاز الحالي: " & localNow.ToString("dd/MM/yyyy hh:mm:ss tt") & Environment.NewLine &
                    "آخر حركة مسجلة بالنظام: " & latestAuditAt.ToString("dd/MM/yyyy hh:mm:ss tt") & Environment.NewLine &
                    "مصدر آخر حركة: " & (If(latestAuditSource, "").Trim()) & Environment.NewLine & Environment.NewLine &
                    "تم إيقاف فتح البرنامج لأن تاريخ الجهاز أقدم من آخر حركة محفوظة في قاعدة البيانات." & Environment.NewLine &
                    "برجاء ضبط تاريخ ووقت ويندوز ثم إعادة تشغيل البرنامج."

                MessageBox.Show(owner, errorMessage, DeviceClockGuardCaption, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End If

            Return True
        Catch ex As Exception
            MessageBox.Show(owner, "تعذر التحقق من تاريخ الجهاز." & Environment.NewLine & ex.Message, DeviceClockGuardCaption, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns True for any positive or negative gap up to the grace limit. Because the caller only
    ''' comes here when the gap exceeds the tolerance, the deciding test is the 120-minute bound.
    ''' </summary>
    Private Function IsSmallClockCorrection(localNow As DateTime, latestAuditAt As DateTime) As Boolean
        Dim totalMinutes As Double = (latestAuditAt - localNow).TotalMinutes
        If totalMinutes <= DeviceClockToleranceMinutes Then
            Return True
        End If
        Return totalMinutes <= DeviceClockCorrectionGraceMinutes
    End Function

    ''' <summary>
    ''' Outputs are reset first, so a True result with MinValue means no data. The function returns
    ''' False only when an exception occurs anywhere in the connect, query or read steps.
    ''' </summary>
    Private Function TryGetLatestAuditDateTime(connectionString As String, ByRef latestAuditAt As DateTime, ByRef latestAuditSource As String) As Boolean
        latestAuditAt = DateTime.MinValue
        latestAuditSource = ""

        ' Each block checks the table with OBJECT_ID type 'U' and checks the timestamp column with
        ' COL_LENGTH, so databases without these objects are skipped instead of failing. Most
        ' sources use ISNULL to fall back from CreatedAt to their date column cast to DATETIME.
        ' MAX over an empty table still inserts a NULL row, which the final WHERE removes. Ties on
        ' AuditAt are ordered by SourceName, so the same source is always reported.
        Dim sql As String =
            "DECLARE @AuditTrail TABLE" & vbLf &
            "(" & vbLf &
            "    SourceName NVARCHAR(100) NOT NULL," & vbLf &
            "    AuditAt DATETIME NULL" & vbLf &
            ");" & vbLf &
            vbLf &
            "IF OBJECT_ID(N'dbo.InvoiceInfo', N'U') IS NOT NULL" & vbLf &
            "BEGIN" & vbLf &
            "    IF COL_LENGTH('dbo.InvoiceInfo', 'FinalizedAt') IS NOT NULL" & vbLf &
            "        INSERT INTO @AuditTrail (SourceName, AuditAt)" & vbLf &
            "        SELECT N'تقفيل فاتورة بيع', MAX(FinalizedAt)" & vbLf &
            "        FROM dbo.InvoiceInfo" & vbLf &
            "        WHERE FinalizedAt IS NOT NULL;" & vbLf &
            vbLf &
            "    IF COL_LENGTH('dbo.InvoiceInfo', 'CreatedAt') IS NOT NULL" & vbLf &
            "        INSERT INTO @AuditTrail (SourceName, AuditAt)" & vbLf &
            "        SELECT N'إنشاء فاتورة بيع', MAX(ISNULL(CreatedAt, CAST(InvoiceDate AS DATETIME)))" & vbLf &
            "        FROM dbo.InvoiceInfo;" & vbLf &
            "END;" & vbLf &
            vbLf &
            "IF OBJECT_ID(N'dbo.Stock', N'U') IS NOT NULL" & vbLf &
            "BEGIN" & vbLf &
            "    IF COL_LENGTH('dbo.Stock', 'CreatedAt') IS NOT NULL" & vbLf &
            "        INSERT INTO @AuditTrail (SourceName, AuditAt)" & vbLf &
            "        SELECT N'فاتورة شراء', MAX(ISNULL(CreatedAt, CAST([Date] AS DATETIME)))" & vbLf &
            "        FROM dbo.Stock;" & vbLf &
            "END;" & vbLf &
            vbLf &
            "IF OBJECT_ID(N'dbo.SalesReturn', N'U') IS NOT NULL" & vbLf &
            "BEGIN" & vbLf &
            "    IF COL_LENGTH('dbo.SalesReturn', 'CreatedAt') IS NOT NULL" & vbLf &
            "        INSERT INTO @AuditTrail (SourceName, AuditAt)" & vbLf &
            "        SELECT N'مرتجع بيع', MAX(ISNULL(CreatedAt, CAST([Date] AS DATETIME)))" & vbLf &
            "        FROM dbo.SalesReturn;" & vbLf &
            "END;" & vbLf &
            vbLf &
            "IF OBJECT_ID(N'dbo.PurchaseReturn', N'U') IS NOT NULL" & vbLf &
            "BEGIN" & vbLf &
            "    IF COL_LENGTH('dbo.PurchaseReturn', 'CreatedAt') IS NOT NULL" & vbLf &
            "        INSERT INTO @AuditTrail (SourceName, AuditAt)" & vbLf &
            "        SELECT N'مرتجع شراء', MAX(ISNULL(CreatedAt, CAST([Date] AS DATETIME)))" & vbLf &
            "        FROM dbo.PurchaseReturn;" & vbLf &
            "END;" & vbLf &
            vbLf &
            "IF OBJECT_ID(N'dbo.PosShift', N'U') IS NOT NULL" & vbLf &
            "BEGIN" & vbLf &
            "    IF COL_LENGTH('dbo.PosShift', 'ClosedAt') IS NOT NULL" & vbLf &
            "        INSERT INTO @AuditTrail (SourceName, AuditAt)" & vbLf &
            "        SELECT N'تقفيل شيفت', MAX(ClosedAt)" & vbLf &
            "        FROM dbo.PosShift" & vbLf &
            "        WHERE ClosedAt IS NOT NULL;" & vbLf &
            vbLf &
            "    IF COL_LENGTH('dbo.PosShift', 'OpenedAt') IS NOT NULL" & vbLf &
            "        INSERT INTO @AuditTrail (SourceName, AuditAt)" & vbLf &
            "        SELECT N'فتح شيفت', MAX(OpenedAt)" & vbLf &
            "        FROM dbo.PosShift" & vbLf &
            "        WHERE OpenedAt IS NOT NULL;" & vbLf &
            "END;" & vbLf &
            vbLf &
            "IF OBJECT_ID(N'dbo.FinanceMovement', N'U') IS NOT NULL" & vbLf &
            "BEGIN" & vbLf &
            "    IF COL_LENGTH('dbo.FinanceMovement', 'CreatedAt') IS NOT NULL" & vbLf &
            "        INSERT INTO @AuditTrail (SourceName, AuditAt)" & vbLf &
            "        SELECT N'حركة مالية', MAX(ISNULL(CreatedAt, MovementDate))" & vbLf &
            "        FROM dbo.FinanceMovement;" & vbLf &
            "END;" & vbLf &
            vbLf &
            "IF OBJECT_ID(N'dbo.Payment', N'U') IS NOT NULL" & vbLf &
            "BEGIN" & vbLf &
            "    IF COL_LENGTH('dbo.Payment', 'CreatedAt') IS NOT NULL" & vbLf &
            "        INSERT INTO @AuditTrail (SourceName, AuditAt)" & vbLf &
            "        SELECT N'سند دفع', MAX(ISNULL(CreatedAt, CAST([Date] AS DATETIME)))" & vbLf &
            "        FROM dbo.Payment;" & vbLf &
            "END;" & vbLf &
            vbLf &
            "IF OBJECT_ID(N'dbo.Payment_2', N'U') IS NOT NULL" & vbLf &
            "BEGIN" & vbLf &
            "    IF COL_LENGTH('dbo.Payment_2', 'CreatedAt') IS NOT NULL" & vbLf &
            "        INSERT INTO @AuditTrail (SourceName, AuditAt)" & vbLf &
            "        SELECT N'سند قبض', MAX(ISNULL(CreatedAt, CAST([Date] AS DATETIME)))" & vbLf &
            "        FROM dbo.Payment_2;" & vbLf &
            "END;" & vbLf &
            vbLf &
            "IF OBJECT_ID(N'dbo.Payment_3', N'U') IS NOT NULL" & vbLf &
            "BEGIN" & vbLf &
            "    IF COL_LENGTH('dbo.Payment_3', 'CreatedAt') IS NOT NULL" & vbLf &
            "        INSERT INTO @AuditTrail (SourceName, AuditAt)" & vbLf &
            "        SELECT N'إشعار خصم', MAX(ISNULL(CreatedAt, CAST([Date] AS DATETIME)))" & vbLf &
            "        FROM dbo.Payment_3;" & vbLf &
            "END;" & vbLf &
            vbLf &
            "IF OBJECT_ID(N'dbo.Voucher', N'U') IS NOT NULL" & vbLf &
            "BEGIN" & vbLf &
            "    IF COL_LENGTH('dbo.Voucher', 'CreatedAt') IS NOT NULL" & vbLf &
            "        INSERT INTO @AuditTrail (SourceName, AuditAt)" & vbLf &
            "        SELECT N'سند صرف', MAX(ISNULL(CreatedAt, CAST([Date] AS DATETIME)))" & vbLf &
            "        FROM dbo.Voucher;" & vbLf &
            "END;" & vbLf &
            vbLf &
            "IF OBJECT_ID(N'dbo.StockMovement', N'U') IS NOT NULL" & vbLf &
            "BEGIN" & vbLf &
            "    IF COL_LENGTH('dbo.StockMovement', 'CreatedAt') IS NOT NULL" & vbLf &
            "        INSERT INTO @AuditTrail (SourceName, AuditAt)" & vbLf &
            "        SELECT N'حركة مخزن', MAX(CreatedAt)" & vbLf &
            "        FROM dbo.StockMovement" & vbLf &
            "        WHERE CreatedAt IS NOT NULL;" & vbLf &
            "END;" & vbLf &
            vbLf &
            "SELECT TOP 1 SourceName, AuditAt" & vbLf &
            "FROM @AuditTrail" & vbLf &
            "WHERE AuditAt IS NOT NULL" & vbLf &
            "ORDER BY AuditAt DESC, SourceName ASC;"

        Try
            Using conn As New SqlConnection(connectionString)
                conn.Open()
                Using cmd As New SqlCommand(sql, conn)
                    ' Thirty seconds covers the whole batch of up to thirteen MAX scans across
                    ' twelve tables.
                    cmd.CommandTimeout = 30
                    Using reader As SqlDataReader = cmd.ExecuteReader()
                        ' No surviving row means no source had a timestamp, which counts as
                        ' success with the reset outputs.
                        If Not reader.Read() Then Return True

                        If Not reader.IsDBNull(1) Then
                            ' Convert.ToDateTime accepts the DATETIME value returned from the
                            ' table variable column. A NULL leaves MinValue in place.
                            latestAuditAt = Convert.ToDateTime(reader.GetValue(1))
                        End If
                        If Not reader.IsDBNull(0) Then
                            latestAuditSource = reader.GetString(0).Trim()
                        End If
                    End Using
                End Using
            End Using
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Opens and immediately disposes a connection only to test reachability. On failure the
    ''' exception message is returned so it can be shown to the user.
    ''' </summary>
    Private Function TryOpenAuditConnection(connectionString As String, ByRef errorMessage As String) As Boolean
        errorMessage = ""
        If String.IsNullOrWhiteSpace(connectionString) Then
            errorMessage = "سلسلة الاتصال بقاعدة البيانات غير موجودة."
            Return False
        End If
        Try
            Using connection As New SqlConnection(connectionString)
                connection.Open()
                ' The state check runs before Using disposes the connection, so it reflects the
                ' successful Open.
                Return connection.State = ConnectionState.Open
            End Using
        Catch ex As Exception
            errorMessage = ex.Message
            Return False
        End Try
    End Function
End Module
