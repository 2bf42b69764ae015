' Tracks which workstation has a WhatsApp order open in an unsaved invoice by stamping the order
' row with the machine name and a heartbeat time, and decides which machines show new-order
' alerts. Most database methods first call EnsureClaimSchema, which adds the claim columns and the
' settings and device tables once per connection string per process. TryClaimOrder takes an order
' with one conditional update, RenewClaims keeps its heartbeat fresh, CheckClaimBeforeSave
' confirms ownership before saving, and ReleaseClaim or ClearClaim drop it. A claim whose
' heartbeat is older than the configured minutes counts as abandoned and can be taken by another
' machine. LoadNewOrdersForAlert advances a caller-held ID mark to return pending orders in
' batches.
Imports System.Data.SqlClient

Public Module WhatsAppOrderClaimHelper
    ''' <summary>
    ''' Returned by GetClaimMinutes when the settings row is missing or its value is NULL; it equals
    ''' the value the schema script seeds into row 1.
    ''' </summary>
    Public Const DefaultClaimMinutes As Integer = 5

    ''' <summary>
    ''' Connection strings whose schema script has already run successfully in this process,
    ''' compared case-insensitively and always accessed under SyncLock.
    ''' </summary>
    Private ReadOnly _schemaReady As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' The machine name is the claim owner written to OpenedOnPC and the key of this machine's
    ''' alert device row, so two machines with the same name would share claims.
    ''' </summary>
    Public ReadOnly Property ThisPc As String
        Get
            Return Environment.MachineName
        End Get
    End Property

    ''' <summary>
    ''' One row of dbo.WhatsAppAlertDevice as read by LoadAlertDevices, with a NULL LastUser read as
    ''' an empty string.
    ''' </summary>
    Public Class AlertDevice
        Public Property PCName As String = ""
        Public Property ShowAlerts As Boolean
        Public Property LastSeenAt As Date
        Public Property LastUser As String = ""
    End Class

    ''' <summary>
    ''' Cuts text to fit the NVARCHAR(100) columns, e.g. a 130-character name keeps its first 100
    ''' characters; value must not be Nothing, so callers pass If(x, "").
    ''' </summary>
    Private Function Left(value As String, length As Integer) As String
        Return If(value.Length > length, value.Substring(0, length), value)
    End Function

    Public Sub EnsureClaimSchema(connectionString As String)
        ' The cache check and the later Add use separate locks, so two threads can both run the
        ' script; every statement in it is guarded by an existence check so a rerun adds nothing
        ' already present.
        SyncLock _schemaReady
            If _schemaReady.Contains(connectionString) Then Return
        End SyncLock
        Using conn As New SqlConnection(connectionString)
            conn.Open()
            ' Adds the two claim columns only when dbo.WhatsAppOrder exists and lacks them,
            ' creates the single-row settings table seeded with 5 minutes, and creates the device
            ' table with ShowAlerts defaulting to 0 and LastSeenAt to the current time.
            Using cmd As New SqlCommand("
IF OBJECT_ID('dbo.WhatsAppOrder','U') IS NOT NULL AND COL_LENGTH('dbo.WhatsAppOrder','OpenedOnPC') IS NULL
    ALTER TABLE dbo.WhatsAppOrder ADD OpenedOnPC NVARCHAR(128) NULL, OpenedHeartbeatAt DATETIME NULL;
IF OBJECT_ID('dbo.WhatsAppOrderSettings','U') IS NULL
    CREATE TABLE dbo.WhatsAppOrderSettings (ID INT NOT NULL PRIMARY KEY, ClaimMinutes INT NOT NULL);
IF NOT EXISTS (SELECT 1 FROM dbo.WhatsAppOrderSettings WHERE ID = 1)
    INSERT dbo.WhatsAppOrderSettings (ID, ClaimMinutes) VALUES (1, 5);
IF OBJECT_ID('dbo.WhatsAppAlertDevice','U') IS NULL
    CREATE TABLE dbo.WhatsAppAlertDevice (
        PCName NVARCHAR(128) NOT NULL PRIMARY KEY,
        ShowAlerts BIT NOT NULL CONSTRAINT DF_WhatsAppAlertDevice_Show DEFAULT(0),
        LastSeenAt DATETIME NOT NULL CONSTRAINT DF_WhatsAppAlertDevice_Seen DEFAULT(GETDATE()),
        LastUser NVARCHAR(100) NULL);", conn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        ' Recorded only after the script succeeds, so a failed run is retried on the next call.
        SyncLock _schemaReady
            _schemaReady.Add(connectionString)
        End SyncLock
    End Sub

    Public Function GetClaimMinutes(connectionString As String) As Integer
        EnsureClaimSchema(connectionString)
        Using conn As New SqlConnection(connectionString)
            conn.Open()
            Using cmd As New SqlCommand("SELECT ClaimMinutes FROM dbo.WhatsAppOrderSettings WHERE ID = 1", conn)
                Dim value = cmd.ExecuteScalar()
                If value Is Nothing OrElse IsDBNull(value) Then Return DefaultClaimMinutes
                ' Clamps the stored value to 2..120: 1 becomes 2, 500 becomes 120, 30 stays 30.
                Return Math.Max(2, Math.Min(120, Convert.ToInt32(value)))
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Returns every registered device sorted by name, including machines that never opted in to
    ''' alerts.
    ''' </summary>
    Public Function LoadAlertDevices(connectionString As String) As List(Of AlertDevice)
        EnsureClaimSchema(connectionString)
        Dim list As New List(Of AlertDevice)
        Using conn As New SqlConnection(connectionString)
            conn.Open()
            Using cmd As New SqlCommand("SELECT PCName, ShowAlerts, LastSeenAt, ISNULL(LastUser, N'') FROM dbo.WhatsAppAlertDevice ORDER BY PCName", conn)
                Using reader = cmd.ExecuteReader()
                    While reader.Read()
                        list.Add(New AlertDevice With {.PCName = reader.GetString(0), .ShowAlerts = reader.GetBoolean(1), .LastSeenAt = reader.GetDateTime(2), .LastUser = reader.GetString(3)})
                    End While
                End Using
            End Using
        End Using
        Return list
    End Function

    ''' <summary>
    ''' Replaces the whole alert set in one transaction: every device is switched off, then each
    ''' listed machine is switched on or inserted. Passing an empty list leaves all devices off,
    ''' which makes ShouldShowAlertsHere return True on every machine.
    ''' </summary>
    Public Sub SaveOrderSettings(connectionString As String, claimMinutes As Integer, alertPcs As IEnumerable(Of String))
        EnsureClaimSchema(connectionString)
        ' Names differing only in letter case collapse to one entry before the loop.
        Dim alerts = New HashSet(Of String)(alertPcs, StringComparer.OrdinalIgnoreCase)
        Using conn As New SqlConnection(connectionString)
            conn.Open()
            Using tx = conn.BeginTransaction()
                Using cmd As New SqlCommand("UPDATE dbo.WhatsAppOrderSettings SET ClaimMinutes = @M WHERE ID = 1; UPDATE dbo.WhatsAppAlertDevice SET ShowAlerts = 0;", conn, tx)
                    ' Uses the same 2..120 clamp as GetClaimMinutes, so a saved value always reads
                    ' back unchanged.
                    cmd.Parameters.AddWithValue("@M", Math.Max(2, Math.Min(120, claimMinutes)))
                    cmd.ExecuteNonQuery()
                End Using
                For Each pc In alerts
                    ' Update-then-insert upsert: @@ROWCOUNT is 0 only for a machine with no row
                    ' yet.
                    Using cmd As New SqlCommand("UPDATE dbo.WhatsAppAlertDevice SET ShowAlerts = 1 WHERE PCName = @PC; IF @@ROWCOUNT = 0 INSERT dbo.WhatsAppAlertDevice (PCName, ShowAlerts) VALUES (@PC, 1);", conn, tx)
                        cmd.Parameters.AddWithValue("@PC", pc)
                        cmd.ExecuteNonQuery()
                    End Using
                Next
                ' If any statement throws before this, disposing the uncommitted transaction rolls
                ' it back, so the devices are not left all switched off.
                tx.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Refreshes this machine's last-seen time and user; a first call inserts the row with
    ''' ShowAlerts 0, so the machine shows up in LoadAlertDevices without joining the alert set.
    ''' </summary>
    Public Sub MarkDeviceSeen(connectionString As String, user As String)
        EnsureClaimSchema(connectionString)
        Using conn As New SqlConnection(connectionString)
            conn.Open()
            Using cmd As New SqlCommand("UPDATE dbo.WhatsAppAlertDevice SET LastSeenAt = GETDATE(), LastUser = @U WHERE PCName = @PC; IF @@ROWCOUNT = 0 INSERT dbo.WhatsAppAlertDevice (PCName, ShowAlerts, LastUser) VALUES (@PC, 0, @U);", conn)
                cmd.Parameters.AddWithValue("@PC", ThisPc)
                cmd.Parameters.AddWithValue("@U", Left(If(user, ""), 100))
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Public Function ShouldShowAlertsHere(connectionString As String) As Boolean
        EnsureClaimSchema(connectionString)
        Using conn As New SqlConnection(connectionString)
            conn.Open()
            ' True when no device has opted in, or when this machine has. With A opted in and B
            ' not, only A gets True; with neither opted in, both get True.
            Using cmd As New SqlCommand("SELECT CASE WHEN NOT EXISTS (SELECT 1 FROM dbo.WhatsAppAlertDevice WHERE ShowAlerts = 1) THEN 1 WHEN EXISTS (SELECT 1 FROM dbo.WhatsAppAlertDevice WHERE ShowAlerts = 1 AND PCName = @PC) THEN 1 ELSE 0 END", conn)
                cmd.Parameters.AddWithValue("@PC", ThisPc)
                Return Convert.ToInt32(cmd.ExecuteScalar()) = 1
            End Using
        End Using
    End Function

    ''' <summary>
    ''' يمسك الأوردر عشان الجهاز ده يقدر يقفله، لو الأوردر واقف ومش محجوز على جهاز تاني.
    ''' </summary>
    Public Function TryClaimOrder(connectionString As String, orderId As Integer, actor As String, ByRef message As String) As Boolean
        message = ""
        EnsureClaimSchema(connectionString)
        ' The claim length is read before the update and serves as the staleness threshold in the
        ' WHERE clause.
        Dim minutes = GetClaimMinutes(connectionString)
        Using conn As New SqlConnection(connectionString)
            conn.Open()
            ' The update matches only when status is 0, 1 or 2 and there is no live claim: no
            ' owner, no heartbeat, or a heartbeat older than @M minutes. With @M = 5, a heartbeat
            ' 6 minutes old is taken over and one 3 minutes old blocks, even when it belongs to
            ' this same machine. Status 0 becomes 1, and HandledBy and HandledAt are overwritten.
            Using cmd As New SqlCommand("
UPDATE dbo.WhatsAppOrder
SET OpenedOnPC = @PC, OpenedHeartbeatAt = GETDATE(), HandledBy = @By, HandledAt = GETDATE(),
    Status = CASE WHEN Status = 0 THEN 1 ELSE Status END
WHERE ID = @ID AND Status IN (0, 1, 2)
  AND (OpenedOnPC IS NULL OR OpenedHeartbeatAt IS NULL OR OpenedHeartbeatAt < DATEADD(minute, -@M, GETDATE()));", conn)
                cmd.Parameters.AddWithValue("@PC", ThisPc)
                cmd.Parameters.AddWithValue("@By", Left(If(actor, ""), 100))
                cmd.Parameters.AddWithValue("@ID", orderId)
                cmd.Parameters.AddWithValue("@M", minutes)
                ' Any other row count falls through to the diagnostic query below, which builds
                ' the message.
                If cmd.ExecuteNonQuery() = 1 Then Return True
            End Using
            ' فشل الحجز — نجيب السبب كويس.
            Using cmd As New SqlCommand("SELECT Status, ISNULL(HandledBy, N''), ISNULL(OpenedOnPC, N''), OpenedHeartbeatAt, HandledAt, ISNULL(InvoiceNo, N'') FROM dbo.WhatsAppOrder WHERE ID = @ID", conn)
                cmd.Parameters.AddWithValue("@ID", orderId)
                Using reader = cmd.ExecuteReader()
                    If Not reader.Read() Then
                        message = "الأوردر مش موجود."
                        Return False
                    End If
                    Dim orderNo = WhatsAppOrderInbox.FormatOrderNo(orderId)
                    Dim statusValue = reader.GetInt32(0)
                    ' Any status that is neither delivered nor cancelled, including a live claim
                    ' or a status outside 0..2, ends up in the final Else.
                    If statusValue = WhatsAppOrderInbox.StatusDelivered Then
                        message = "الأوردر " & orderNo & " اتسلّم قبل كده" &
                            If(reader.GetString(5) <> "", " بالفاتورة " & reader.GetString(5), "") & "."
                    ElseIf statusValue = WhatsAppOrderInbox.StatusCancelled Then
                        message = "الأوردر " & orderNo & " اتلغى."
                    Else
                        ' Minutes since HandledAt, not since the last heartbeat, compared against
                        ' the local clock and floored at 0; a value of 7.8 minutes shows as 8.
                        Dim mins = If(reader.IsDBNull(4), 0, CInt(Math.Max(0, (Date.Now - reader.GetDateTime(4)).TotalMinutes)))
                        message = "الأوردر " & orderNo & " مفتوح في فاتورة لسه ما اتحفظتش" & vbCrLf &
                            "عند: " & reader.GetString(1) & "   على جهاز: " & reader.GetString(2) & "   من " & mins.ToString() & " دقيقة." & vbCrLf & vbCrLf &
                            "لو الجهاز ده قفل الفاتورة من غير حفظ، الأوردر بيرجع على طول. ولو البرنامج اتقفل عليه، بيرجع لوحده بعد " & minutes.ToString() & " دقايق."
                    End If
                    Return False
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Pushes the heartbeat forward only for the listed orders still owned by this machine, so a
    ''' claim already taken by another machine stays with it. Calls must come more often than the
    ''' claim minutes, or the claim becomes takeable.
    ''' </summary>
    Public Sub RenewClaims(connectionString As String, orderIds As IEnumerable(Of Integer))
        ' Non-positive and repeated IDs are dropped; an empty result returns without opening a
        ' connection. The IDs are integers, so the IN list built below holds only digits and
        ' commas.
        Dim ids = orderIds.Where(Function(i) i > 0).Distinct().ToList()
        If ids.Count = 0 Then Return
        EnsureClaimSchema(connectionString)
        Using conn As New SqlConnection(connectionString)
            conn.Open()
            Using cmd As New SqlCommand("UPDATE dbo.WhatsAppOrder SET OpenedHeartbeatAt = GETDATE() WHERE OpenedOnPC = @PC AND ID IN (" & String.Join(",", ids) & ")", conn)
                cmd.Parameters.AddWithValue("@PC", ThisPc)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Drops this machine's claim on an order with status below 3 and returns status 1 to 0; orders
    ''' owned by another machine are left alone. Every error is swallowed, so this call never
    ''' throws.
    ''' </summary>
    Public Sub ReleaseClaim(connectionString As String, orderId As Integer)
        If orderId <= 0 Then Return
        Try
            EnsureClaimSchema(connectionString)
            Using conn As New SqlConnection(connectionString)
                conn.Open()
                Using cmd As New SqlCommand("UPDATE dbo.WhatsAppOrder SET OpenedOnPC = NULL, OpenedHeartbeatAt = NULL, Status = CASE WHEN Status = 1 THEN 0 ELSE Status END WHERE ID = @ID AND OpenedOnPC = @PC AND Status < 3", conn)
                    cmd.Parameters.AddWithValue("@ID", orderId)
                    cmd.Parameters.AddWithValue("@PC", ThisPc)
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Unlike ReleaseClaim, clears the claim columns without changing the status, and also runs
    ''' when no machine owns the order; errors are swallowed.
    ''' </summary>
    Public Sub ClearClaim(connectionString As String, orderId As Integer)
        If orderId <= 0 Then Return
        Try
            EnsureClaimSchema(connectionString)
            Using conn As New SqlConnection(connectionString)
                conn.Open()
                Using cmd As New SqlCommand("UPDATE dbo.WhatsAppOrder SET OpenedOnPC = NULL, OpenedHeartbeatAt = NULL WHERE ID = @ID AND (OpenedOnPC = @PC OR OpenedOnPC IS NULL)", conn)
                    cmd.Parameters.AddWithValue("@ID", orderId)
                    cmd.Parameters.AddWithValue("@PC", ThisPc)
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' يتأكد قبل حفظ الفاتورة إن الحجز لسه تبع الجهاز ده — عشان ما يحفظش على أوردر
    ''' اتحجز على جهاز تاني بعد ما الحجز بتاع الجهاز ده خلص (التايمر قفّله أو حجزوه).
    ''' يرجع رسالة الصد، أو فاضي لو الحفظ مسموح.
    ''' </summary>
    Public Function CheckClaimBeforeSave(connectionString As String, orderId As Integer) As String
        ' An empty string means saving is allowed; this is returned for a non-positive ID, a
        ' missing order and any database error, so a failed check never blocks a save.
        If orderId <= 0 Then Return ""
        Try
            EnsureClaimSchema(connectionString)
            Using conn As New SqlConnection(connectionString)
                conn.Open()
                Using cmd As New SqlCommand("SELECT Status, ISNULL(OpenedOnPC, N''), ISNULL(HandledBy, N''), ISNULL(InvoiceNo, N'') FROM dbo.WhatsAppOrder WHERE ID = @ID", conn)
                    cmd.Parameters.AddWithValue("@ID", orderId)
                    Using reader = cmd.ExecuteReader()
                        If Not reader.Read() Then Return ""
                        Dim orderNo = WhatsAppOrderInbox.FormatOrderNo(orderId)
                        If reader.GetInt32(0) = 3 Then
                            Return "الأوردر " & orderNo & " اتسلّم بالفعل" &
                                If(reader.GetString(3) <> "", " بالفاتورة " & reader.GetString(3), "") & "."
                        End If
                        If reader.GetInt32(0) = 4 Then Return "الأوردر " & orderNo & " اتلغى."
                        Dim openedOn = reader.GetString(1)
                        ' An empty owner, from a cleared or never-set claim, allows the save; only
                        ' a different machine name, compared case-insensitively, blocks it.
                        If openedOn <> "" AndAlso Not String.Equals(openedOn, ThisPc, StringComparison.OrdinalIgnoreCase) Then
                            Return "الأوردر " & orderNo & " اتفتح في فاتورة على جهاز تاني (" & openedOn & " — " & reader.GetString(2) & ") بعد ما الحجز بتاع الجهاز ده انتهى."
                        End If
                        Return ""
                    End Using
                End Using
            End Using
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Returns a message only while some machine holds a live claim, meaning a heartbeat within the
    ''' claim minutes; the query does not filter out this machine. A stale claim, a NULL heartbeat,
    ''' a missing order or any error all give an empty string.
    ''' </summary>
    Public Function HeldElsewhereMessage(connectionString As String, orderId As Integer) As String
        Try
            EnsureClaimSchema(connectionString)
            Dim minutes = GetClaimMinutes(connectionString)
            Using conn As New SqlConnection(connectionString)
                conn.Open()
                Using cmd As New SqlCommand("SELECT ISNULL(OpenedOnPC, N''), ISNULL(HandledBy, N'') FROM dbo.WhatsAppOrder WHERE ID = @ID AND OpenedOnPC IS NOT NULL AND OpenedHeartbeatAt >= DATEADD(minute, -@M, GETDATE())", conn)
                    cmd.Parameters.AddWithValue("@ID", orderId)
                    cmd.Parameters.AddWithValue("@M", minutes)
                    Using reader = cmd.ExecuteReader()
                        If Not reader.Read() Then Return ""
                        Return "الأوردر مفتوح دلوقتي في فاتورة لسه ما اتحفظتش عند " & reader.GetString(1) & " على جهاز " & reader.GetString(0) & ". استنى لما تتحفظ أو تتقفل."
                    End Using
                End Using
            End Using
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' يجيب أوردرات جديدة لسه ما اتحطّتش في فاتورة (Pending) عشان التنبيه.
    ''' <paramref name="lastSeenId"/>: لو سالب بيضبطها تلقائي على آخر أوردر موجود (من أكتر من نص ساعة
    ''' عشان ما ينطش تنبيهات للأوردرات اللي فاتت في أول تشغيل).
    ''' </summary>
    Public Function LoadNewOrdersForAlert(connectionString As String, ByRef lastSeenId As Integer) As List(Of LammaOrderSync.PulledOrder)
        Dim orders As New List(Of LammaOrderSync.PulledOrder)
        Using conn As New SqlConnection(connectionString)
            conn.Open()
            ' When the inbox is not ready, returns an empty list and leaves lastSeenId unchanged.
            If Not WhatsAppOrderInbox.IsInboxReady(conn) Then Return orders
            If lastSeenId < 0 Then
                ' If no order is older than 30 minutes, the mark becomes 0 and every existing
                ' order is considered.
                Using cmd As New SqlCommand("SELECT ISNULL(MAX(ID), 0) FROM dbo.WhatsAppOrder WHERE ReceivedAt < DATEADD(minute, -30, GETDATE())", conn)
                    lastSeenId = Convert.ToInt32(cmd.ExecuteScalar())
                End Using
            End If
            Dim ids As New DataTable()
            Dim maxId As Integer
            ' أقصى ID سُحب خلاص — pending أو لأ — ده اللي التنبيه ينطلق من بعده مرة تانية.
            Using cmd As New SqlCommand("SELECT ISNULL(MAX(ID), @Last) FROM dbo.WhatsAppOrder WHERE ID > @Last", conn)
                cmd.Parameters.AddWithValue("@Last", lastSeenId)
                maxId = Convert.ToInt32(cmd.ExecuteScalar())
            End Using
            ' The upper bound @Max fixes the window at the moment of the query, so orders arriving
            ' during this call are left for the next one.
            Using cmd As New SqlCommand("SELECT TOP 20 ID, ISNULL(ContactName, N''), ISNULL(Fulfillment, N''), ISNULL(Address, N'') FROM dbo.WhatsAppOrder WHERE ID > @Last AND ID <= @Max AND Status = 0 ORDER BY ID", conn)
                cmd.Parameters.AddWithValue("@Last", lastSeenId)
                cmd.Parameters.AddWithValue("@Max", maxId)
                Using adapter As New SqlDataAdapter(cmd)
                    adapter.Fill(ids)
                End Using
            End Using
            ' When the 20-row cap is reached, the mark stops at the last returned order so the rest come on the next call.
            lastSeenId = If(ids.Rows.Count = 20, Convert.ToInt32(ids.Rows(19)(0)), maxId)
            For Each r As DataRow In ids.Rows
                Dim orderId = Convert.ToInt32(r(0))
                ' Only the fulfillment text "delivery", in any letter case, counts as delivery;
                ' any other value, including empty, does not.
                Dim delivery = String.Equals(Convert.ToString(r(2)), "delivery", StringComparison.OrdinalIgnoreCase)
                Dim o As New LammaOrderSync.PulledOrder With {
                    .OrderId = orderId, .OrderNo = orderId, .CustomerName = Convert.ToString(r(1)), .Delivery = delivery
                }
                ' Runs one line query per returned order, at most 20 per call, and counts lines as
                ' available or missing from AvailableAtReceive.
                Using cmd As New SqlCommand("SELECT ProductName, Qty, ISNULL(UnitName, N''), AvailableAtReceive FROM dbo.WhatsAppOrderLine WHERE OrderID = @O ORDER BY ID", conn)
                    cmd.Parameters.AddWithValue("@O", orderId)
                    Using reader = cmd.ExecuteReader()
                        While reader.Read()
                            Dim avail = reader.GetBoolean(3)
                            If avail Then o.AvailableCount += 1 Else o.MissingCount += 1
                            ' The "0.##" format drops trailing zeros, so 2.50 shows as 2.5 and
                            ' 3.00 as 3.
                            o.Lines.Add("• " & reader.GetString(0) & " × " & reader.GetDecimal(1).ToString("0.##") & If(reader.GetString(2) <> "", " " & reader.GetString(2), "") & If(avail, "  (متوفر)", "  (ناقص)"))
                        End While
                    End Using
                End Using
                ' The address line is appended only for delivery orders with a non-empty address.
                If delivery AndAlso Convert.ToString(r(3)) <> "" Then o.Lines.Add("🛵 توصيل: " & Convert.ToString(r(3)))
                orders.Add(o)
            Next
        End Using
        Return orders
    End Function
End Module
