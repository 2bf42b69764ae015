Imports System.Data.SqlClient
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

''' <summary>
''' Receives phone-call and SMS-relay events over a small HTTP listener, records incoming calls in a
''' SQL Server table, and shows a popup for new calls. Start sets up the schema in the background,
''' starts a 1.2-second UI timer that polls the table for calls logged elsewhere, and opens the TCP
''' listener, whose accept loop hands each connection to a one-request handler. The handler sends
''' call events to NotifyIncomingCall, MarkCallAnswered or MarkCallEnded, and sends SMS and device
''' paths to the SMS and device modules. Calls are matched to customers and to each other through
''' ComparablePhone. _seenCallIds and _lastPolledCallId keep a call from popping up twice, and a
''' conditional update in TryClaimCall lets only one user claim a call.
''' </summary>
Public Module CallerIdIntegration

    ''' <summary>
    ''' Fallback passed to the CallerID/Port setting lookup; ListeningPort reads the setting again
    ''' on every access.
    ''' </summary>
    Private Const DefaultListenerPort As Integer = 17891
    ''' <summary>
    ''' Non-Nothing only between a successful listener start and StopListening; IsListening reports
    ''' exactly this, and AcceptLoopAsync reads it on each accept.
    ''' </summary>
    Private _listener As TcpListener
    ''' <summary>
    ''' Cancelled by StopListening so AcceptLoopAsync leaves its loop once the pending accept fails.
    ''' </summary>
    Private _cancel As CancellationTokenSource
    ''' <summary>
    ''' Created once by StartCallPolling; a Windows Forms timer ticks on the thread that created it,
    ''' so that thread must run a message loop for polling to happen.
    ''' </summary>
    Private _callPollTimer As System.Windows.Forms.Timer
    ''' <summary>
    ''' 0 when idle, 1 while a poll's query and its UI update are in flight; changed only through
    ''' Interlocked so ticks never overlap.
    ''' </summary>
    Private _callPollBusy As Integer
    ''' <summary>
    ''' Highest IncomingCallLog ID already returned by a poll; only rows above it are queried next
    ''' time, starting from 0.
    ''' </summary>
    Private _lastPolledCallId As Integer
    Private _lastStartError As String = ""
    ''' <summary>
    ''' IDs whose popup this process has already shown, whether logged locally by NotifyIncomingCall
    ''' or returned by a poll; HashSet.Add returning False is what suppresses a second popup.
    ''' </summary>
    Private ReadOnly _seenCallIds As New HashSet(Of Integer)()
    ''' <summary>
    ''' Captured when the module is first used, three seconds early; polls ignore any call whose
    ''' ReceivedAt is before it, so calls from before this run never pop up.
    ''' </summary>
    Private ReadOnly _sessionStartedAt As Date = Date.Now.AddSeconds(-3)
    ''' <summary>
    ''' Random per-process identifier written to HandledSession when this process claims a call.
    ''' </summary>
    Private ReadOnly _sessionId As String = Guid.NewGuid().ToString("N")

    Public ReadOnly Property IsListening As Boolean
        Get
            Return _listener IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Message of the exception from the last failed listener start; reset to empty at the start of
    ''' each attempt.
    ''' </summary>
    Public ReadOnly Property LastStartError As String
        Get
            Return _lastStartError
        End Get
    End Property

    Public ReadOnly Property ListeningPort As Integer
        Get
            Return AppRuntimeSettings.GetIntegerSetting("CallerID", "Port", DefaultListenerPort)
        End Get
    End Property

    ''' <summary>
    ''' Can be called more than once: the poll timer and the listener are each created only once,
    ''' though the background schema task runs on every call. It must be called on a UI thread so
    ''' the poll timer receives ticks.
    ''' </summary>
    Public Sub Start()
        ' Schema and workstation registration run on the thread pool so startup does not wait on
        ' the database; EnsureSchema failures are swallowed here, while EnsureIncomingCallLogTable
        ' logs its own.
        Task.Run(Sub()
                     Using OpenPerfTrace.StepTimer("Background", "caller id: tables + workstation")
                         MobileLinkDeviceIntegration.RegisterCurrentWorkstation()
                         EnsureIncomingCallLogTable()
                         Try
                             SmsLocalIntegration.EnsureSchema()
                         Catch
                         End Try
                     End Using
                 End Sub)
        ' Polling starts even if the listener below fails to bind, so calls logged by other
        ' workstations still pop up. A tick that runs before the table exists fails inside the
        ' poll's Try and shows nothing.
        StartCallPolling()

        If _listener IsNot Nothing Then
            Return
        End If

        Try
            _lastStartError = ""
            _cancel = New CancellationTokenSource()
            ' Binds all network interfaces; if the port is taken, Start throws, and the Catch
            ' records the message and calls StopListening so IsListening reports False.
            _listener = New TcpListener(IPAddress.Any, ListeningPort)
            _listener.Start()

            ' The accept loop runs unawaited on the thread pool.
            Task.Run(Function() AcceptLoopAsync(_cancel.Token))
        Catch ex As Exception
            _lastStartError = ex.Message
            StopListening()
        End Try
    End Sub

    ''' <summary>
    ''' Cancels before stopping so the accept loop sees the token set when its pending accept fails.
    ''' The fields are cleared in Finally even if Stop throws, so a later Start can bind again.
    ''' </summary>
    Public Sub StopListening()
        Try
            If _cancel IsNot Nothing Then _cancel.Cancel()
            If _listener IsNot Nothing Then _listener.Stop()
        Catch
        Finally
            _listener = Nothing
            _cancel = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Goes through the same path as a real call with no device id and SIM slot 0, so the device
    ''' check, logging and popup all apply.
    ''' </summary>
    Public Sub ShowTestCall(ByVal phoneNumber As String)
        NotifyIncomingCall(phoneNumber)
    End Sub

    ''' <summary>
    ''' Entry point for a ringing call, usually reached from a listener thread. Blank numbers, and
    ''' numbers from devices that CanReceiveCalls rejects, are dropped before any UI work.
    ''' </summary>
    Public Sub NotifyIncomingCall(ByVal phoneNumber As String, Optional ByVal deviceId As String = "", Optional ByVal simSlot As Integer = 0)
        Dim number As String = If(phoneNumber, "").Trim()
        If number = "" Then Return
        If Not MobileLinkDeviceIntegration.CanReceiveCalls(deviceId) Then Return

        ' A form is needed only to marshal onto the UI thread. The visible main menu is preferred,
        ' else the first open form; with no open form, or a disposed one, the call is neither
        ' logged nor shown.
        Dim ui As Form = Nothing
        For Each open As Form In Application.OpenForms
            If open.Visible AndAlso open.Name = "frmMainMenu" Then
                ui = open
                Exit For
            End If
        Next
        If ui Is Nothing AndAlso Application.OpenForms.Count > 0 Then
            ui = Application.OpenForms(0)
        End If
        If ui Is Nothing OrElse ui.IsDisposed Then Return

        ' Customer lookup, insert and popup run together on the UI thread. The new ID goes into
        ' _seenCallIds before the popup so the next poll, which also returns this row, does not
        ' show it again. If the insert fails, logId is 0 and the popup still appears, just without
        ' a log row.
        Dim lookupAndShow As New MethodInvoker(Sub()
                                                   Dim customerInfo As CallerCustomerInfo = CallerIdIntegration.FindCustomer(number)
                                                   Dim logId As Integer = CallerIdIntegration.SaveIncomingCall(number, customerInfo, deviceId, simSlot)
                                                   If logId > 0 Then CallerIdIntegration._seenCallIds.Add(logId)
                                                   IncomingCallPopup.ShowCall(number, customerInfo, logId)
                                               End Sub)
        ' BeginInvoke queues the work without waiting, so the listener thread can answer the HTTP
        ' request at once; errors from a closing form are swallowed.
        Try
            If ui.InvokeRequired Then
                ui.BeginInvoke(lookupAndShow)
            Else
                lookupAndShow.Invoke()
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Returns the second space-separated token of an HTTP request line, e.g. "GET
    ''' /sms-next?deviceId=7 HTTP/1.1" gives "/sms-next?deviceId=7"; blank or single-token lines
    ''' give "".
    ''' </summary>
    Private Function GetRequestTarget(ByVal requestLine As String) As String
        If String.IsNullOrWhiteSpace(requestLine) Then Return ""

        Dim parts = requestLine.Split(" "c)
        Return If(parts.Length >= 2, parts(1), "")
    End Function

    ''' <summary>
    ''' Returns the first query parameter whose unescaped name matches keyName, ignoring case, with
    ''' '+' read as a space; e.g. target "/x?Name=a+b%21" with keyName "name" gives "a b!". Items
    ''' without '=' or with an empty name are skipped, and a missing query or key returns "", never
    ''' Nothing.
    ''' </summary>
    Private Function GetQueryValue(ByVal target As String, ByVal keyName As String) As String
        Dim queryStart As Integer = target.IndexOf("?"c)
        If queryStart < 0 Then Return ""

        Dim query As String = target.Substring(queryStart + 1)
        For Each item In query.Split("&"c)
            Dim equal As Integer = item.IndexOf("="c)
            If equal <= 0 Then Continue For

            Dim key As String = Uri.UnescapeDataString(item.Substring(0, equal))
            If key.Equals(keyName, StringComparison.OrdinalIgnoreCase) Then
                Return Uri.UnescapeDataString(item.Substring(equal + 1).Replace("+", " "))
            End If
        Next

        Return ""
    End Function

    ''' <summary>
    ''' Recognises call events only for GET requests. /incoming-call and /call map to "incoming",
    ''' /call-active and /call-answered to "active", and /call-ended to "ended", with paths compared
    ''' ignoring case. Returns Nothing for other methods or paths, a missing query string, or no
    ''' phone or number parameter.
    ''' </summary>
    Private Function GetCallRequest(ByVal requestLine As String) As CallerHttpRequest
        If String.IsNullOrWhiteSpace(requestLine) Then Return Nothing

        Dim parts = requestLine.Split(" "c)
        If parts.Length < 2 OrElse Not parts(0).Equals("GET", StringComparison.OrdinalIgnoreCase) Then Return Nothing

        Dim target As String = parts(1)
        Dim queryStart As Integer = target.IndexOf("?"c)
        Dim pathOnly As String = If(queryStart >= 0, target.Substring(0, queryStart), target)
        Dim eventName As String = ""
        If pathOnly.Equals("/incoming-call", StringComparison.OrdinalIgnoreCase) OrElse _
           pathOnly.Equals("/call", StringComparison.OrdinalIgnoreCase) Then
            eventName = "incoming"
        ElseIf pathOnly.Equals("/call-active", StringComparison.OrdinalIgnoreCase) OrElse _
               pathOnly.Equals("/call-answered", StringComparison.OrdinalIgnoreCase) Then
            eventName = "active"
        ElseIf pathOnly.Equals("/call-ended", StringComparison.OrdinalIgnoreCase) Then
            eventName = "ended"
        Else
            Return Nothing
        End If

        ' The number travels only in the query string, so a recognised path without one is not a
        ' usable event.
        If queryStart < 0 Then Return Nothing

        Dim query As String = target.Substring(queryStart + 1)
        For Each item In query.Split("&"c)
            Dim equal As Integer = item.IndexOf("="c)
            If equal <= 0 Then Continue For

            Dim key As String = Uri.UnescapeDataString(item.Substring(0, equal))
            ' The first phone or number parameter wins. '+' becomes "%2B" before unescaping so a
            ' leading plus survives: "phone=+2010" yields "+2010", where GetQueryValue would give
            ' " 2010". An empty value still returns a request, and its empty PhoneNumber later
            ' produces a 400.
            If key.Equals("phone", StringComparison.OrdinalIgnoreCase) OrElse _
               key.Equals("number", StringComparison.OrdinalIgnoreCase) Then
                Return New CallerHttpRequest With {
                    .EventName = eventName,
                    .PhoneNumber = Uri.UnescapeDataString(item.Substring(equal + 1).Replace("+", "%2B"))
                }
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Keeps only characters Char.IsDigit accepts, which includes Unicode decimal digits beyond
    ''' 0-9, kept as they are; Nothing yields "".
    ''' </summary>
    Private Function DigitsOnly(ByVal value As String) As String
        Dim result As New System.Text.StringBuilder()
        For Each ch As Char In If(value, "")
            If Char.IsDigit(ch) Then result.Append(ch)
        Next
        Return result.ToString()
    End Function

    ''' <summary>
    ''' Builds the key used both to match customers and to fill NormalizedNumber, so stored and
    ''' incoming forms compare equal. The steps run in order: "0020" is always stripped, "20" and
    ''' "0" are stripped only while more than ten digits remain, and anything still longer keeps its
    ''' last ten digits. Example: "+20 100 123 4567" gives "201001234567" (12 digits), then
    ''' "1001234567"; "01001234567" (11 digits) loses its "0" and gives the same key. Ten digits or
    ''' fewer pass through unchanged.
    ''' </summary>
    Private Function ComparablePhone(ByVal value As String) As String
        Dim digits As String = DigitsOnly(value)
        If digits.StartsWith("0020") Then digits = digits.Substring(4)
        If digits.StartsWith("20") AndAlso digits.Length > 10 Then digits = digits.Substring(2)
        If digits.StartsWith("0") AndAlso digits.Length > 10 Then digits = digits.Substring(1)
        If digits.Length > 10 Then digits = digits.Substring(digits.Length - 10)
        Return digits
    End Function

    ''' <summary>
    ''' Reads every customer with a non-empty ContactNo and compares keys in memory, since the key
    ''' comes from ComparablePhone, which the query cannot apply. Returns the first match in reader
    ''' order; with no ORDER BY, duplicate numbers give no fixed winner. On no match, blank input or
    ''' any database error, it returns an info object whose fields are left unset.
    ''' </summary>
    Private Function FindCustomer(ByVal phoneNumber As String) As CallerCustomerInfo
        Dim result As New CallerCustomerInfo()
        Dim target As String = ComparablePhone(phoneNumber)
        If target = "" Then Return result

        Try
            Using con As New SqlConnection(cs)
                con.Open()
                Using cmd As New SqlCommand("SELECT CustomerID, [Name], ContactNo FROM Customer WHERE ISNULL(ContactNo,N'') <> N''", con)
                    Using dr As SqlDataReader = cmd.ExecuteReader()
                        While dr.Read()
                            Dim customerPhone As String = Convert.ToString(dr("ContactNo"))
                            If ComparablePhone(customerPhone) = target Then
                                result.CustomerCode = Convert.ToString(dr("CustomerID")).Trim()
                                result.CustomerName = Convert.ToString(dr("Name")).Trim()
                                Return result
                            End If
                        End While
                    End Using
                End Using
            End Using
        Catch
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Schema setup that can be repeated: it creates the table and its indexes only when missing,
    ''' then adds each column only if COL_LENGTH reports it absent, so an existing table without
    ''' them gains them. It runs at Start and again before every insert and state update, costing
    ''' one round trip per statement each time.
    ''' </summary>
    Public Sub EnsureIncomingCallLogTable()
        Try
            Using con As New SqlConnection(cs)
                con.Open()
                Dim sqlText As String =
                    "IF OBJECT_ID(N'dbo.IncomingCallLog', N'U') IS NULL " &
                    "BEGIN " &
                    "CREATE TABLE dbo.IncomingCallLog(" &
                    "ID INT IDENTITY(1,1) NOT NULL PRIMARY KEY," &
                    "CallerNumber NVARCHAR(50) NOT NULL," &
                    "NormalizedNumber NVARCHAR(30) NULL," &
                    "CustomerCode NVARCHAR(50) NULL," &
                    "CustomerName NVARCHAR(200) NULL," &
                    "ReceivedAt DATETIME NOT NULL CONSTRAINT DF_IncomingCallLog_ReceivedAt DEFAULT(GETDATE())," &
                    "CustomerOpenedAt DATETIME NULL," &
                    "AnsweredAt DATETIME NULL," &
                    "EndedAt DATETIME NULL," &
                    "DurationSeconds INT NULL," &
                    "CallStatus NVARCHAR(20) NOT NULL CONSTRAINT DF_IncomingCallLog_CallStatus DEFAULT(N'Ringing')," &
                    "EmployeeUserID NVARCHAR(100) NULL," &
                    "EmployeeName NVARCHAR(200) NULL); " &
                    "CREATE INDEX IX_IncomingCallLog_ReceivedAt ON dbo.IncomingCallLog(ReceivedAt DESC); " &
                    "CREATE INDEX IX_IncomingCallLog_NormalizedNumber ON dbo.IncomingCallLog(NormalizedNumber); " &
                    "END;"
                Using cmd As New SqlCommand(sqlText, con)
                    cmd.ExecuteNonQuery()
                End Using

                ' CallStatus is added as nullable here because SQL Server rejects adding a NOT
                ' NULL column without a default to a table that has rows; the UPDATE below fills
                ' those rows.
                Dim addColumns() As String = {
                    "IF COL_LENGTH('dbo.IncomingCallLog','NormalizedNumber') IS NULL ALTER TABLE dbo.IncomingCallLog ADD NormalizedNumber NVARCHAR(30) NULL",
                    "IF COL_LENGTH('dbo.IncomingCallLog','CustomerCode') IS NULL ALTER TABLE dbo.IncomingCallLog ADD CustomerCode NVARCHAR(50) NULL",
                    "IF COL_LENGTH('dbo.IncomingCallLog','CustomerName') IS NULL ALTER TABLE dbo.IncomingCallLog ADD CustomerName NVARCHAR(200) NULL",
                    "IF COL_LENGTH('dbo.IncomingCallLog','CustomerOpenedAt') IS NULL ALTER TABLE dbo.IncomingCallLog ADD CustomerOpenedAt DATETIME NULL",
                    "IF COL_LENGTH('dbo.IncomingCallLog','AnsweredAt') IS NULL ALTER TABLE dbo.IncomingCallLog ADD AnsweredAt DATETIME NULL",
                    "IF COL_LENGTH('dbo.IncomingCallLog','EndedAt') IS NULL ALTER TABLE dbo.IncomingCallLog ADD EndedAt DATETIME NULL",
                    "IF COL_LENGTH('dbo.IncomingCallLog','DurationSeconds') IS NULL ALTER TABLE dbo.IncomingCallLog ADD DurationSeconds INT NULL",
                    "IF COL_LENGTH('dbo.IncomingCallLog','CallStatus') IS NULL ALTER TABLE dbo.IncomingCallLog ADD CallStatus NVARCHAR(20) NULL",
                    "IF COL_LENGTH('dbo.IncomingCallLog','EmployeeUserID') IS NULL ALTER TABLE dbo.IncomingCallLog ADD EmployeeUserID NVARCHAR(100) NULL",
                    "IF COL_LENGTH('dbo.IncomingCallLog','EmployeeName') IS NULL ALTER TABLE dbo.IncomingCallLog ADD EmployeeName NVARCHAR(200) NULL",
                    "IF COL_LENGTH('dbo.IncomingCallLog','SourceDeviceId') IS NULL ALTER TABLE dbo.IncomingCallLog ADD SourceDeviceId NVARCHAR(80) NULL",
                    "IF COL_LENGTH('dbo.IncomingCallLog','IncomingSimSlot') IS NULL ALTER TABLE dbo.IncomingCallLog ADD IncomingSimSlot INT NULL",
                    "IF COL_LENGTH('dbo.IncomingCallLog','HandledAt') IS NULL ALTER TABLE dbo.IncomingCallLog ADD HandledAt DATETIME NULL",
                    "IF COL_LENGTH('dbo.IncomingCallLog','HandledByUser') IS NULL ALTER TABLE dbo.IncomingCallLog ADD HandledByUser NVARCHAR(100) NULL",
                    "IF COL_LENGTH('dbo.IncomingCallLog','HandledByName') IS NULL ALTER TABLE dbo.IncomingCallLog ADD HandledByName NVARCHAR(200) NULL",
                    "IF COL_LENGTH('dbo.IncomingCallLog','HandledMachine') IS NULL ALTER TABLE dbo.IncomingCallLog ADD HandledMachine NVARCHAR(150) NULL",
                    "IF COL_LENGTH('dbo.IncomingCallLog','HandledSession') IS NULL ALTER TABLE dbo.IncomingCallLog ADD HandledSession NVARCHAR(80) NULL",
                    "IF COL_LENGTH('dbo.IncomingCallLog','HandlingAction') IS NULL ALTER TABLE dbo.IncomingCallLog ADD HandlingAction NVARCHAR(50) NULL"
                }

                For Each addColumn In addColumns
                    Using cmd As New SqlCommand(addColumn, con)
                        cmd.ExecuteNonQuery()
                    End Using
                Next
                ' Only rows with a NULL CallStatus change, so repeated runs leave rows inserted as
                ' Ringing untouched.
                Using cmd As New SqlCommand("UPDATE dbo.IncomingCallLog SET CallStatus=N'Legacy' WHERE CallStatus IS NULL", con)
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            ' Failures are appended with a timestamp to CallerIdMigrationErrors.log in the
            ' application folder instead of being thrown, so callers carry on; a failure to write
            ' the log is ignored too.
            Try
                IO.File.AppendAllText(IO.Path.Combine(Application.StartupPath, "CallerIdMigrationErrors.log"), Date.Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & ex.ToString() & Environment.NewLine)
            Catch
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Inserts a Ringing row stamped with server time, the logged-in employee, the source device
    ''' and the SIM slot, and returns the new ID from SCOPE_IDENTITY in the same batch. Empty
    ''' customer fields, blank device ids and slots of 0 or less (e.g. a missing simSlot parameter)
    ''' are stored as NULL. Returns 0 on any failure, which callers treat as no log row.
    ''' </summary>
    Private Function SaveIncomingCall(ByVal phoneNumber As String,
                                      ByVal customer As CallerCustomerInfo,
                                      ByVal deviceId As String,
                                      ByVal simSlot As Integer) As Integer
        Try
            EnsureIncomingCallLogTable()
            Using con As New SqlConnection(cs)
                con.Open()
                Dim userId As String = ""
                Dim employeeName As String = ""
                GetLoggedInEmployee(userId, employeeName)
                Dim sqlText As String = "INSERT INTO dbo.IncomingCallLog(CallerNumber,NormalizedNumber,CustomerCode,CustomerName,ReceivedAt,CallStatus,EmployeeUserID,EmployeeName,SourceDeviceId,IncomingSimSlot) VALUES(@CallerNumber,@NormalizedNumber,@CustomerCode,@CustomerName,GETDATE(),N'Ringing',@EmployeeUserID,@EmployeeName,@SourceDeviceId,@IncomingSimSlot); SELECT CAST(SCOPE_IDENTITY() AS INT);"
                Using cmd As New SqlCommand(sqlText, con)
                    cmd.Parameters.AddWithValue("@CallerNumber", phoneNumber)
                    cmd.Parameters.AddWithValue("@NormalizedNumber", ComparablePhone(phoneNumber))
                    cmd.Parameters.AddWithValue("@CustomerCode", If(customer.CustomerCode <> "", customer.CustomerCode, CType(DBNull.Value, Object)))
                    cmd.Parameters.AddWithValue("@CustomerName", If(customer.CustomerName <> "", customer.CustomerName, CType(DBNull.Value, Object)))
                    cmd.Parameters.AddWithValue("@EmployeeUserID", If(userId <> "", userId, CType(DBNull.Value, Object)))
                    cmd.Parameters.AddWithValue("@EmployeeName", If(employeeName <> "", employeeName, CType(DBNull.Value, Object)))
                    cmd.Parameters.AddWithValue("@SourceDeviceId", If(Not String.IsNullOrWhiteSpace(deviceId), deviceId, CType(DBNull.Value, Object)))
                    cmd.Parameters.AddWithValue("@IncomingSimSlot", If(simSlot <= 0, DirectCast(DBNull.Value, Object), CType(simSlot, Object)))
                    Return Convert.ToInt32(cmd.ExecuteScalar())
                End Using
            End Using
        Catch
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Reads the signed-in user from labels on the first form named frmMainMenu; both outputs stay
    ''' "" if no such form is open or reading fails. A name of "0" counts as no name.
    ''' </summary>
    Private Sub GetLoggedInEmployee(ByRef userId As String, ByRef employeeName As String)
        userId = ""
        employeeName = ""
        Try
            For Each open As Form In Application.OpenForms
                If open.Name = "frmMainMenu" Then
                    Dim main As frmMainMenu = CType(open, frmMainMenu)
                    userId = If(main.lblUser.Text, "").Trim()
                    employeeName = If(main.lblUserName.Text, "").Trim()
                    If employeeName = "0" Then employeeName = ""
                    Exit For
                End If
            Next
        Catch
        End Try
    End Sub

    Public Sub MarkCallAnswered(ByVal phoneNumber As String)
        UpdateLatestCallState(phoneNumber, True)
    End Sub

    Public Sub MarkCallEnded(ByVal phoneNumber As String)
        UpdateLatestCallState(phoneNumber, False)
    End Sub

    ''' <summary>
    ''' Updates only the newest row for the normalized number that is still open (EndedAt NULL),
    ''' found through a TOP 1 CTE ordered by ReceivedAt. A repeated answer event keeps the first
    ''' AnsweredAt. An end event sets Missed with 0 seconds if the call was never answered, else
    ''' Ended with seconds since AnsweredAt; e.g. answered 150 seconds before the end event gives
    ''' DurationSeconds 150. Events for numbers with no open row change nothing, and errors are
    ''' swallowed.
    ''' </summary>
    Private Sub UpdateLatestCallState(ByVal phoneNumber As String, ByVal answered As Boolean)
        Dim normalized As String = ComparablePhone(phoneNumber)
        If normalized = "" Then Return
        Try
            EnsureIncomingCallLogTable()
            Using con As New SqlConnection(cs)
                con.Open()
                Dim sqlText As String
                If answered Then
                    ' The leading semicolon ends any previous statement, which a WITH clause
                    ' requires in T-SQL batches.
                    sqlText = ";WITH Latest AS (SELECT TOP 1 * FROM dbo.IncomingCallLog WHERE NormalizedNumber=@Number AND EndedAt IS NULL ORDER BY ReceivedAt DESC) UPDATE Latest SET AnsweredAt=ISNULL(AnsweredAt,GETDATE()),CallStatus=N'Answered';"
                Else
                    sqlText = ";WITH Latest AS (SELECT TOP 1 * FROM dbo.IncomingCallLog WHERE NormalizedNumber=@Number AND EndedAt IS NULL ORDER BY ReceivedAt DESC) UPDATE Latest SET EndedAt=GETDATE(),DurationSeconds=CASE WHEN AnsweredAt IS NULL THEN 0 ELSE DATEDIFF(SECOND,AnsweredAt,GETDATE()) END,CallStatus=CASE WHEN AnsweredAt IS NULL THEN N'Missed' ELSE N'Ended' END;"
                End If
                Using cmd As New SqlCommand(sqlText, con)
                    cmd.Parameters.AddWithValue("@Number", normalized)
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Stamps CustomerOpenedAt each time, overwriting any earlier value; IDs of 0 or less, as from
    ''' a failed insert, are ignored.
    ''' </summary>
    Public Sub MarkCustomerOpened(ByVal logId As Integer)
        If logId <= 0 Then Return
        Try
            Using con As New SqlConnection(cs)
                con.Open()
                Using cmd As New SqlCommand("UPDATE dbo.IncomingCallLog SET CustomerOpenedAt=GETDATE() WHERE ID=@ID", con)
                    cmd.Parameters.AddWithValue("@ID", logId)
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Stamps the call row, then shows the customer editor modally for the trimmed code; blank
    ''' codes do nothing. The main menu's user label is copied to the editor when found, and a
    ''' failure copying it is ignored.
    ''' </summary>
    Public Sub OpenCustomer(ByVal customerCode As String, Optional ByVal logId As Integer = 0)
        customerCode = If(customerCode, "").Trim()
        If customerCode = "" Then Return

        MarkCustomerOpened(logId)
        Using f As New frmCustomer()
            For Each open As Form In Application.OpenForms
                If open.Name = "frmMainMenu" Then
                    Try
                        f.lblUser.Text = CType(open, frmMainMenu).lblUser.Text
                    Catch
                    End Try
                    Exit For
                End If
            Next
            f.LoadCustomerForEdit(customerCode)
            f.ShowDialog()
        End Using
    End Sub

    ''' <summary>
    ''' When a logId is given, claims the call before opening the invoice so only one user acts on
    ''' it; if someone else already claimed it, an information box including their name is shown and
    ''' nothing opens. The invoice opens through the first live main menu form, which is shown and
    ''' raised first; without one, an information message is shown instead.
    ''' </summary>
    Public Sub OpenSalesInvoice(ByVal customerCode As String, Optional ByVal logId As Integer = 0)
        customerCode = If(customerCode, "").Trim()
        If customerCode = "" Then Return
        Dim handledBy As String = ""
        If logId > 0 AndAlso Not TryClaimCall(logId, "SalesInvoice", handledBy) Then
            MessageBox.Show("تم التعامل مع المكالمة بواسطة: " & handledBy, "المكالمة", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        For Each f As Form In Application.OpenForms
            If f.Name = "frmMainMenu" AndAlso Not f.IsDisposed Then
                Dim main As frmMainMenu = CType(f, frmMainMenu)
                main.Show()
                main.BringToFront()
                main.OpenSalesInvoiceForCustomer(customerCode)
                Return
            End If
        Next
        MessageBox.Show("سجّل الدخول إلى البرنامج أولاً لفتح فاتورة البيع.", "فاتورة البيع", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ''' <summary>
    ''' The UPDATE's HandledAt IS NULL condition makes claiming first-wins: only the first update to
    ''' reach the row matches it, and that caller gets a row count of 1 and True. Any later caller
    ''' reads back who holds the call into handledBy and gets False. The employee name falls back to
    ''' the user id, and the claim also stamps CustomerOpenedAt. Any exception returns True, so the
    ''' caller proceeds as if it had claimed.
    ''' </summary>
    Private Function TryClaimCall(ByVal logId As Integer, ByVal actionName As String, ByRef handledBy As String) As Boolean
        Try
            Dim userId As String = ""
            Dim employeeName As String = ""
            GetLoggedInEmployee(userId, employeeName)
            If employeeName = "" Then employeeName = userId
            Using con As New SqlConnection(cs)
                con.Open()
                Using cmd As New SqlCommand("UPDATE dbo.IncomingCallLog SET HandledAt=GETDATE(),HandledByUser=@User,HandledByName=@Name,HandledMachine=@Machine,HandledSession=@Session,HandlingAction=@Action,CustomerOpenedAt=GETDATE() WHERE ID=@ID AND HandledAt IS NULL", con)
                    cmd.Parameters.AddWithValue("@ID", logId)
                    cmd.Parameters.AddWithValue("@User", userId)
                    cmd.Parameters.AddWithValue("@Name", employeeName)
                    cmd.Parameters.AddWithValue("@Machine", Environment.MachineName)
                    cmd.Parameters.AddWithValue("@Session", _sessionId)
                    cmd.Parameters.AddWithValue("@Action", actionName)
                    If cmd.ExecuteNonQuery() = 1 Then Return True
                End Using
                ' ISNULL prefers the claimer's name and falls back to their user id.
                Using cmd As New SqlCommand("SELECT ISNULL(HandledByName,HandledByUser) FROM dbo.IncomingCallLog WHERE ID=@ID", con)
                    cmd.Parameters.AddWithValue("@ID", logId)
                    handledBy = Convert.ToString(cmd.ExecuteScalar())
                End Using
            End Using
        Catch
            Return True
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Creates the timer once, with later calls returning at once; each tick runs PollIncomingCalls
    ''' every 1200 ms.
    ''' </summary>
    Private Sub StartCallPolling()
        If _callPollTimer IsNot Nothing Then Return
        Try
            _callPollTimer = New System.Windows.Forms.Timer() With {.Interval = 1200}
            AddHandler _callPollTimer.Tick, AddressOf PollIncomingCalls
            _callPollTimer.Start()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Runs on each timer tick on the UI thread. The busy flag turns a tick into a no-op while the
    ''' previous poll is in flight, so slow queries never stack. The popup's current ID, cs and the
    ''' UI SynchronizationContext are captured here before the database work moves to the thread
    ''' pool.
    ''' </summary>
    Private Sub PollIncomingCalls(ByVal sender As Object, ByVal e As EventArgs)
        If Interlocked.CompareExchange(_callPollBusy, 1, 0) <> 0 Then Return
        Dim uiContext As SynchronizationContext = SynchronizationContext.Current
        Dim currentLogId As Integer = IncomingCallPopup.CurrentLogId
        Dim connectionString As String = cs
        Task.Run(Sub()
                     Dim result As CallPollResult = Nothing
                     Try
                         ' A query failure leaves result Nothing, which skips the UI update but
                         ' still clears the busy flag below.
                         result = QueryIncomingCalls(connectionString, currentLogId)
                     Catch
                     End Try
                     ' Without a context nothing can reach the UI thread, so the result is
                     ' discarded and only the flag is cleared.
                     If uiContext Is Nothing Then
                         Interlocked.Exchange(_callPollBusy, 0)
                     Else
                         ' Post runs the update on the UI thread; Finally clears the flag even if
                         ' applying throws, since otherwise every later tick would return early
                         ' and polling would stop.
                         uiContext.Post(Sub(state)
                                            Try
                                                If result IsNot Nothing Then ApplyIncomingCallPoll(result)
                                            Catch
                                            Finally
                                                Interlocked.Exchange(_callPollBusy, 0)
                                            End Try
                                        End Sub, Nothing)
                     End If
                 End Sub)
    End Sub

    ''' <summary>
    ''' Carries one poll's data from the pool thread to the UI thread: the state of the call the
    ''' popup showed when the poll began, and up to ten new unclaimed calls as (ID, caller number,
    ''' customer) tuples.
    ''' </summary>
    Private Class CallPollResult
        Public CurrentLogId As Integer
        Public CurrentFound As Boolean
        Public CurrentHandledBy As String
        Public CurrentHandled As Boolean
        Public CurrentStatus As String = ""
        Public ReadOnly NewCalls As New List(Of Tuple(Of Integer, String, CallerCustomerInfo))()
    End Class

    ''' <summary>
    ''' Runs two queries on one connection with 10-second timeouts. The first runs only when a popup
    ''' shows a call, and reads whether that call was claimed and its status, with a NULL status
    ''' reported as Ringing. The second fetches up to ten unclaimed calls received since
    ''' _sessionStartedAt with IDs above _lastPolledCallId, in ID order, so a burst of more than ten
    ''' drains over several ticks. Exceptions propagate to PollIncomingCalls.
    ''' </summary>
    Private Function QueryIncomingCalls(ByVal connectionString As String, ByVal currentLogId As Integer) As CallPollResult
        Dim result As New CallPollResult() With {.CurrentLogId = currentLogId}
        Using con As New SqlConnection(connectionString)
            con.Open()
            If currentLogId > 0 Then
                Using cmd As New SqlCommand("SELECT HandledAt,ISNULL(HandledByName,HandledByUser),ISNULL(CallStatus,N'Ringing') FROM dbo.IncomingCallLog WHERE ID=@ID", con)
                    cmd.CommandTimeout = 10
                    cmd.Parameters.AddWithValue("@ID", currentLogId)
                    Using dr As SqlDataReader = cmd.ExecuteReader()
                        If dr.Read() Then
                            result.CurrentFound = True
                            result.CurrentHandled = Not dr.IsDBNull(0)
                            result.CurrentHandledBy = Convert.ToString(dr(1))
                            result.CurrentStatus = Convert.ToString(dr(2))
                        End If
                    End Using
                End Using
            End If

            Using cmd As New SqlCommand("SELECT TOP 10 ID,CallerNumber,ISNULL(CustomerCode,N''),ISNULL(CustomerName,N'') FROM dbo.IncomingCallLog WHERE ReceivedAt>=@Started AND HandledAt IS NULL AND ID>@LastID ORDER BY ID", con)
                cmd.CommandTimeout = 10
                cmd.Parameters.AddWithValue("@Started", _sessionStartedAt)
                cmd.Parameters.AddWithValue("@LastID", _lastPolledCallId)
                Using dr As SqlDataReader = cmd.ExecuteReader()
                    While dr.Read()
                        ' The ISNULL wrappers let GetString read the customer columns even when
                        ' they are NULL; CallerNumber is declared NOT NULL.
                        result.NewCalls.Add(Tuple.Create(dr.GetInt32(0), dr.GetString(1), New CallerCustomerInfo() With {.CustomerCode = dr.GetString(2), .CustomerName = dr.GetString(3)}))
                    End While
                End Using
            End Using
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Runs on the UI thread. The popup is closed only if it still shows the call the poll asked
    ''' about, so a newer popup that opened meanwhile is left alone. A claim closes it with the
    ''' claimer's name; Answered, Ended or Missed close it for that phone state; Ringing or Legacy
    ''' leave it open.
    ''' </summary>
    Private Sub ApplyIncomingCallPoll(ByVal result As CallPollResult)
        If result.CurrentFound AndAlso result.CurrentLogId = IncomingCallPopup.CurrentLogId Then
            If result.CurrentHandled Then
                IncomingCallPopup.CloseHandled(result.CurrentHandledBy)
            ElseIf result.CurrentStatus.Equals("Answered", StringComparison.OrdinalIgnoreCase) OrElse _
                   result.CurrentStatus.Equals("Ended", StringComparison.OrdinalIgnoreCase) OrElse _
                   result.CurrentStatus.Equals("Missed", StringComparison.OrdinalIgnoreCase) Then
                IncomingCallPopup.CloseForPhoneState(result.CurrentStatus)
            End If
        End If
        ' The watermark moves past every returned row, but a popup opens only for IDs new to
        ' _seenCallIds. Example: with _lastPolledCallId 40 and rows 41 and 42, where 41 was logged
        ' by this process, the watermark becomes 42 and only 42 pops up.
        For Each item In result.NewCalls
            If item.Item1 > _lastPolledCallId Then _lastPolledCallId = item.Item1
            If _seenCallIds.Add(item.Item1) Then IncomingCallPopup.ShowCall(item.Item2, item.Item3, item.Item1)
        Next
    End Sub

    ''' <summary>
    ''' Accepts connections until cancelled and starts each handler on the thread pool without
    ''' awaiting it, so one slow client does not hold up the rest. Stopping the listener makes the
    ''' pending accept throw: ObjectDisposedException ends the loop, a SocketException ends it once
    ''' the token is cancelled, and any other error just loops again.
    ''' </summary>
    Private Async Function AcceptLoopAsync(ByVal token As CancellationToken) As Task
        While Not token.IsCancellationRequested
            Try
                Dim client As TcpClient = Await _listener.AcceptTcpClientAsync()
                Dim handlerTask As Task = Task.Run(Function() HandleClientAsync(client))
            Catch ex As ObjectDisposedException
                Return
            Catch ex As SocketException
                If token.IsCancellationRequested Then
                    Return
                End If
            Catch
            End Try
        End While
    End Function

    ''' <summary>
    ''' Handles one minimal HTTP exchange: only the request line is read, headers and body are
    ''' ignored, and one JSON response is written before the connection closes. Four-second send and
    ''' receive timeouts bound a stalled client. Requests are classified by target prefix as ping,
    ''' SMS or device paths, or as a call event through GetCallRequest; recognised requests get 200,
    ''' and anything else gets 400.
    ''' </summary>
    Private Async Function HandleClientAsync(ByVal client As TcpClient) As Task
        Using client
            client.ReceiveTimeout = 4000
            client.SendTimeout = 4000
            Try
                Using stream As NetworkStream = client.GetStream()
                    Using reader As New StreamReader(stream, System.Text.Encoding.UTF8, False, 2048, True)
                        Dim requestLine As String = Await reader.ReadLineAsync()
                        Dim callRequest As CallerHttpRequest = GetCallRequest(requestLine)
                        ' Ping matches " /ping" anywhere in the line, e.g. "GET /ping HTTP/1.1";
                        ' it gets a plain ok and triggers nothing else.
                        Dim isPing As Boolean = Not String.IsNullOrWhiteSpace(requestLine) AndAlso requestLine.IndexOf(" /ping", StringComparison.OrdinalIgnoreCase) >= 0
                        Dim target As String = GetRequestTarget(requestLine)
                        Dim isSmsNext As Boolean = target.StartsWith("/sms-next", StringComparison.OrdinalIgnoreCase)
                        Dim isSmsResult As Boolean = target.StartsWith("/sms-result", StringComparison.OrdinalIgnoreCase)
                        Dim isSmsTest As Boolean = target.StartsWith("/sms-test", StringComparison.OrdinalIgnoreCase)
                        Dim isDeviceRegister As Boolean = target.StartsWith("/device-register", StringComparison.OrdinalIgnoreCase)
                        ' A call path counts as success only with a non-empty number, so whenever
                        ' isSuccess holds and none of the other flags do, callRequest below is
                        ' never Nothing.
                        Dim isSuccess As Boolean = isPing OrElse isSmsNext OrElse isSmsResult OrElse isSmsTest OrElse isDeviceRegister OrElse
                                                   (callRequest IsNot Nothing AndAlso callRequest.PhoneNumber <> "")
                        Dim responseBody As String = ""

                        ' /sms-next also serves as a device heartbeat, and its body is whatever
                        ' JSON TakeNextSmsJson returns for that device.
                        If isSmsNext Then
                            Dim deviceId As String = GetQueryValue(target, "deviceId")
                            MobileLinkDeviceIntegration.RegisterHeartbeat(deviceId, GetQueryValue(target, "deviceName"), GetQueryValue(target, "sim1"), GetQueryValue(target, "sim2"))
                            responseBody = SmsLocalIntegration.TakeNextSmsJson(deviceId)
                        ElseIf isDeviceRegister Then
                            MobileLinkDeviceIntegration.RegisterHeartbeat(GetQueryValue(target, "deviceId"), GetQueryValue(target, "deviceName"), GetQueryValue(target, "sim1"), GetQueryValue(target, "sim2"))
                            responseBody = "{""ok"":true}"
                        ElseIf isSmsResult Then
                            ' Val reads a leading number and gives 0 for "" or "abc", so a bad id
                            ' becomes 0, while a value too large for Integer makes CInt throw and
                            ' the connection closes without a reply. A status of "sent", in any
                            ' case, means success.
                            Dim smsId As Integer = CInt(Val(GetQueryValue(target, "id")))
                            Dim status As String = GetQueryValue(target, "status")
                            SmsLocalIntegration.CompleteSms(smsId, status.Equals("sent", StringComparison.OrdinalIgnoreCase), GetQueryValue(target, "error"))
                            responseBody = "{""ok"":true}"
                        ElseIf isSmsTest Then
                            Dim phone As String = GetQueryValue(target, "phone")
                            Dim message As String = GetQueryValue(target, "message")
                            ' Phones shorter than seven characters after trimming get a 400 with a
                            ' JSON error. Otherwise a blank message is replaced by a fixed test
                            ' text, and the queued SMS id is returned.
                            If phone.Trim().Length < 7 Then
                                isSuccess = False
                                responseBody = "{""ok"":false,""message"":""phone is required""}"
                            Else
                                If String.IsNullOrWhiteSpace(message) Then message = "رسالة اختبار من تطبيق TorreVel Caller Link"
                                Dim id As Integer = SmsLocalIntegration.QueueSms(phone, message, "", "", "")
                                responseBody = "{""ok"":true,""id"":" & id.ToString() & "}"
                            End If
                        End If

                        ' Call events are handled after the SMS branches: active marks the newest
                        ' open row answered, ended closes it, and anything else (incoming) goes
                        ' through NotifyIncomingCall with deviceId and simSlot from the query,
                        ' simSlot being 0 when absent.
                        If isSuccess AndAlso Not isPing Then
                            If Not isSmsNext AndAlso Not isSmsResult AndAlso Not isSmsTest AndAlso Not isDeviceRegister Then
                                Dim eventName As String = callRequest.EventName
                                Select Case eventName
                                    Case "active"
                                        MarkCallAnswered(callRequest.PhoneNumber)
                                    Case "ended"
                                        MarkCallEnded(callRequest.PhoneNumber)
                                    Case Else
                                        NotifyIncomingCall(callRequest.PhoneNumber, GetQueryValue(target, "deviceId"), CInt(Val(GetQueryValue(target, "simSlot"))))
                                End Select
                            End If
                        End If

                        ' A failed request without its own body gets the phone-required message,
                        ' even for unknown paths.
                        If responseBody = "" Then
                            responseBody = If(isSuccess, "{""ok"":true}", "{""ok"":false,""message"":""phone is required""}")
                        End If
                        ' Content-Length counts UTF-8 bytes rather than characters, because bodies
                        ' may hold non-ASCII text; e.g. {"ok":true} is 11 bytes. The wildcard
                        ' Access-Control-Allow-Origin header lets browser pages on any origin read
                        ' the reply.
                        Dim statusText As String = If(isSuccess, "200 OK", "400 Bad Request")
                        Dim response As String = "HTTP/1.1 " & statusText & vbCrLf &
                                                 "Content-Type: application/json; charset=utf-8" & vbCrLf &
                                                 "Access-Control-Allow-Origin: *" & vbCrLf &
                                                 "Content-Length: " & System.Text.Encoding.UTF8.GetByteCount(responseBody).ToString() & vbCrLf &
                                                 "Connection: close" & vbCrLf & vbCrLf &
                                                 responseBody
                        Dim bytes() As Byte = System.Text.Encoding.UTF8.GetBytes(response)
                        Await stream.WriteAsync(bytes, 0, bytes.Length)
                    End Using
                End Using
            Catch
            End Try
        End Using
    End Function

End Module
