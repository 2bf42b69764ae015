' Tracks home-delivery invoices in SQL Server through a fixed set of delivery statuses, with one
' tracking row per invoice and an append-only log of status changes. Schema creation is guarded so
' it can run repeatedly, and most entry points call it first. LoadFleetOrders first syncs: it
' inserts 'new' tracking rows for qualifying invoices that lack one, then promotes those with an
' assigned salesman to 'ready', and then queries invoices joined with customer, employee or
' salesman, and tracking data. UpdateFleetStatus makes sure a tracking row exists, then reads the
' old status, updates it and logs the change inside one transaction. Status strings are normalized
' on every read, so any unknown value becomes "new".
Imports System.Data.SqlClient

Public Module FleetManagementHelper

    ''' <summary>
    ''' These lowercase codes are what the DeliveryStatus, OldStatus and NewStatus columns hold, and
    ''' NormalizeFleetStatus compares against them after lowercasing. "new" is also the column
    ''' default in the tracking table.
    ''' </summary>
    Public Const FleetStatusNew As String = "new"
    Public Const FleetStatusPreparing As String = "preparing"
    Public Const FleetStatusReady As String = "ready"
    Public Const FleetStatusOutForDelivery As String = "out_for_delivery"
    Public Const FleetStatusDelivered As String = "delivered"
    Public Const FleetStatusFailed As String = "failed"

    ''' <summary>
    ''' Normalizes first, so a null, blank or unrecognised code falls to the Case Else branch and
    ''' gets the same Arabic label as "new".
    ''' </summary>
    Public Function GetFleetStatusText(ByVal statusCode As String) As String
        Select Case NormalizeFleetStatus(statusCode)
            Case FleetStatusPreparing
                Return "قيد التجهيز"
            Case FleetStatusReady
                Return "تم التجهيز – مع المندوب"
            Case FleetStatusOutForDelivery
                Return "خرج للتوصيل"
            Case FleetStatusDelivered
                Return "تم التسليم"
            Case FleetStatusFailed
                Return "تعذر التسليم"
            Case Else
                Return "جديد"
        End Select
    End Function

    ''' <summary>
    ''' A null input becomes "", and the input is then trimmed and lowercased. Anything that is not
    ''' one of the five non-new codes returns "new", including "" and "new" itself. For example, "
    ''' Ready " gives "ready" and "shipped" gives "new".
    ''' </summary>
    Public Function NormalizeFleetStatus(ByVal statusCode As String) As String
        Select Case (If(statusCode, "")).Trim().ToLowerInvariant()
            Case FleetStatusPreparing
                Return FleetStatusPreparing
            Case FleetStatusReady
                Return FleetStatusReady
            Case FleetStatusOutForDelivery
                Return FleetStatusOutForDelivery
            Case FleetStatusDelivered
                Return FleetStatusDelivered
            Case FleetStatusFailed
                Return FleetStatusFailed
            Case Else
                Return FleetStatusNew
        End Select
    End Function

    ''' <summary>
    ''' The list always starts with an "all" entry whose ids are 0. LoadFleetOrders applies an
    ''' employee filter only when the id is above 0, so selecting this entry means no filter. Table
    ''' rows whose EmployeeID evaluates to 0 or below are skipped, so only positive ids follow the
    ''' first entry.
    ''' </summary>
    Public Function GetDeliveryEmployeeOptions(ByVal connectionString As String) As List(Of FleetDeliveryEmployeeOption)
        Dim items = New List(Of FleetDeliveryEmployeeOption) From {
            New FleetDeliveryEmployeeOption() With {
                .EmployeeId = 0,
                .LegacySalesmanLinkId = 0,
                .DisplayText = "الكل"
            }
        }

        ' The returned table must provide the EmployeeID, LegacySalesmanLinkID and DisplayText
        ' columns that are read below.
        Dim table = EmployeeHelper.GetDeliveryEmployeeSelectionTable(connectionString, False, True)
        For Each row As DataRow In table.Rows
            Dim employeeId = CInt(Val(row("EmployeeID")))
            If employeeId <= 0 Then
                Continue For
            End If

            items.Add(New FleetDeliveryEmployeeOption() With {
                .EmployeeId = employeeId,
                .LegacySalesmanLinkId = CInt(Val(row("LegacySalesmanLinkID"))),
                .DisplayText = Convert.ToString(row("DisplayText")).Trim()
            })
        Next

        Return items
    End Function

    ''' <summary>
    ''' Returns without doing anything when the connection string is blank. Otherwise it prepares
    ''' the employee schema before the fleet tables. Each DDL block is wrapped in an existence
    ''' check, so repeated calls do nothing after the first. Every load and update path calls this,
    ''' and each call opens its own connection.
    ''' </summary>
    Public Sub EnsureFleetSchema(ByVal connectionString As String)
        If String.IsNullOrWhiteSpace(connectionString) Then
            Return
        End If

        EmployeeHelper.EnsureEmployeeSchema(connectionString)

        Using conn As New SqlConnection(connectionString)
            conn.Open()

            ' The unique index on InvoiceID enforces one tracking row per invoice, so a racing
            ' second insert for the same invoice fails instead of creating a duplicate. The log
            ' index on (InvoiceID, CreatedAt DESC) matches the order that LoadFleetHistory reads
            ' in.
            Using cmd As New SqlCommand("IF OBJECT_ID(N'dbo.DeliveryFleetTracking', N'U') IS NULL
BEGIN
    CREATE TABLE dbo.DeliveryFleetTracking
    (
        FleetTrackingID INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
        InvoiceID INT NOT NULL,
        DeliveryStatus NVARCHAR(40) NOT NULL CONSTRAINT DF_DeliveryFleetTracking_Status DEFAULT (N'new'),
        LastNote NVARCHAR(1000) NULL,
        UpdatedAt DATETIME NOT NULL CONSTRAINT DF_DeliveryFleetTracking_UpdatedAt DEFAULT (GETDATE()),
        ClosedAt DATETIME NULL
    );
END;

IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE object_id = OBJECT_ID(N'dbo.DeliveryFleetTracking') AND name = N'UX_DeliveryFleetTracking_InvoiceID')
BEGIN
    CREATE UNIQUE INDEX UX_DeliveryFleetTracking_InvoiceID ON dbo.DeliveryFleetTracking(InvoiceID);
END;

IF OBJECT_ID(N'dbo.DeliveryFleetLog', N'U') IS NULL
BEGIN
    CREATE TABLE dbo.DeliveryFleetLog
    (
        FleetLogID INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
        InvoiceID INT NOT NULL,
        OldStatus NVARCHAR(40) NULL,
        NewStatus NVARCHAR(40) NOT NULL,
        NoteText NVARCHAR(1000) NULL,
        ActorName NVARCHAR(120) NULL,
        CreatedAt DATETIME NOT NULL CONSTRAINT DF_DeliveryFleetLog_CreatedAt DEFAULT (GETDATE())
    );
END;

IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE object_id = OBJECT_ID(N'dbo.DeliveryFleetLog') AND name = N'IX_DeliveryFleetLog_InvoiceID')
BEGIN
    CREATE INDEX IX_DeliveryFleetLog_InvoiceID ON dbo.DeliveryFleetLog(InvoiceID, CreatedAt DESC);
END;", conn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Inserts a 'new' tracking row for every invoice with IsDeliverySuspended = 1, an
    ''' InvoiceStatus other than 2, and no tracking row yet. The LEFT JOIN combined with the IS NULL
    ''' test keeps only untracked invoices. No log row is written for these inserts, unlike
    ''' EnsureFleetInvoiceTracking.
    ''' </summary>
    Public Sub SyncOpenHomeDeliveryInvoices(ByVal connectionString As String)
        EnsureFleetSchema(connectionString)

        Using conn As New SqlConnection(connectionString)
            conn.Open()
            ' ISNULL(InvoiceStatus, 1) in the SQL means an invoice with a NULL status is treated
            ' as not having status 2 and is included.
            Dim invoiceStatusDeleted As Integer = 2

            Using cmd As New SqlCommand("INSERT INTO dbo.DeliveryFleetTracking (InvoiceID, DeliveryStatus, LastNote, UpdatedAt)
SELECT ii.Inv_ID, N'new', NULL, GETDATE()
FROM dbo.InvoiceInfo ii
LEFT OUTER JOIN dbo.DeliveryFleetTracking ft ON ft.InvoiceID = ii.Inv_ID
WHERE ISNULL(ii.IsDeliverySuspended, 0) = 1
  AND ISNULL(ii.InvoiceStatus, 1) <> @DeletedStatus
  AND ft.InvoiceID IS NULL;", conn)
                cmd.Parameters.AddWithValue("@DeletedStatus", invoiceStatusDeleted)
                cmd.ExecuteNonQuery()
            End Using
        End Using

        ' Runs after the insert, so a newly tracked invoice that already has a salesman reaches
        ' 'ready' within the same sync call.
        PromoteAssignedFleetOrders(connectionString)
    End Sub

    ''' <summary>
    ''' The UPDATE's OUTPUT clause copies each changed row's InvoiceID and pre-update status into
    ''' the table variable. The INSERT then writes exactly one log row per changed invoice, with a
    ''' fixed Arabic actor label. Only rows still at 'new' match, so a row is promoted and logged
    ''' once. Promotion also clears ClosedAt. Here the excluded InvoiceStatus 2 is written directly
    ''' in the SQL rather than passed as a parameter.
    ''' </summary>
    Public Sub PromoteAssignedFleetOrders(ByVal connectionString As String)
        If String.IsNullOrWhiteSpace(connectionString) Then
            Return
        End If
        Using conn As New SqlConnection(connectionString)
            conn.Open()
            ' Orders with a delivery agent assigned move from new to ready.
            Using cmd As New SqlCommand("DECLARE @t TABLE (InvoiceID INT, OldStatus NVARCHAR(40));
UPDATE ft
SET DeliveryStatus = N'ready', LastNote = N'تم التجهيز — اتحدد مندوب التوصيل', UpdatedAt = GETDATE(), ClosedAt = NULL
OUTPUT inserted.InvoiceID, deleted.DeliveryStatus INTO @t
FROM dbo.DeliveryFleetTracking ft
INNER JOIN dbo.InvoiceInfo ii ON ii.Inv_ID = ft.InvoiceID
WHERE ft.DeliveryStatus = N'new'
  AND ISNULL(ii.SalesmanID, 0) <> 0
  AND ISNULL(ii.IsDeliverySuspended, 0) = 1
  AND ISNULL(ii.InvoiceStatus, 1) <> 2;
INSERT INTO dbo.DeliveryFleetLog (InvoiceID, OldStatus, NewStatus, NoteText, ActorName, CreatedAt)
SELECT InvoiceID, OldStatus, N'ready', N'تم التجهيز — اتحدد مندوب التوصيل', N'النظام', GETDATE() FROM @t;", conn)
                cmd.CommandTimeout = 30
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Does nothing for ids at or below 0. Otherwise it inserts a 'new' tracking row only if the
    ''' invoice has none, and logs the creation only when that insert actually happened. A blank
    ''' note leaves LastNote NULL on the tracking row, but the log row gets a default Arabic
    ''' creation text. A blank actor is stored as NULL.
    ''' </summary>
    Public Sub EnsureFleetInvoiceTracking(ByVal connectionString As String,
                                          ByVal invoiceId As Integer,
                                          Optional ByVal actorName As String = "",
                                          Optional ByVal noteText As String = "")
        If invoiceId <= 0 Then
            Return
        End If

        EnsureFleetSchema(connectionString)

        Using conn As New SqlConnection(connectionString)
            conn.Open()

            Dim inserted As Boolean = False
            Using cmd As New SqlCommand("IF NOT EXISTS (SELECT 1 FROM dbo.DeliveryFleetTracking WHERE InvoiceID=@InvoiceID)
BEGIN
    INSERT INTO dbo.DeliveryFleetTracking (InvoiceID, DeliveryStatus, LastNote, UpdatedAt)
    VALUES (@InvoiceID, @DeliveryStatus, @LastNote, GETDATE());
END;", conn)
                cmd.Parameters.AddWithValue("@InvoiceID", invoiceId)
                cmd.Parameters.AddWithValue("@DeliveryStatus", FleetStatusNew)
                If String.IsNullOrWhiteSpace(noteText) Then
                    cmd.Parameters.AddWithValue("@LastNote", DBNull.Value)
                Else
                    cmd.Parameters.AddWithValue("@LastNote", noteText.Trim())
                End If
                ' When the IF NOT EXISTS branch is skipped, the batch changes no rows and
                ' ExecuteNonQuery returns a value at or below 0. So inserted is True only when the
                ' row was just created, which prevents a duplicate creation log entry.
                inserted = cmd.ExecuteNonQuery() > 0
            End Using

            If inserted Then
                Using cmd As New SqlCommand("INSERT INTO dbo.DeliveryFleetLog (InvoiceID, OldStatus, NewStatus, NoteText, ActorName, CreatedAt)
VALUES (@InvoiceID, NULL, @NewStatus, @NoteText, @ActorName, GETDATE());", conn)
                    cmd.Parameters.AddWithValue("@InvoiceID", invoiceId)
                    cmd.Parameters.AddWithValue("@NewStatus", FleetStatusNew)
                    If String.IsNullOrWhiteSpace(noteText) Then
                        cmd.Parameters.AddWithValue("@NoteText", "إنشاء طلب توصيل منزلي جديد")
                    Else
                        cmd.Parameters.AddWithValue("@NoteText", noteText.Trim())
                    End If
                    If String.IsNullOrWhiteSpace(actorName) Then
                        cmd.Parameters.AddWithValue("@ActorName", DBNull.Value)
                    Else
                        cmd.Parameters.AddWithValue("@ActorName", actorName.Trim())
                    End If
                    cmd.ExecuteNonQuery()
                End Using
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Syncs tracking rows first, so newly qualifying invoices appear with their tracking data. The
    ''' date range covers whole days from dateFrom through dateTo inclusive. The time part is
    ''' dropped and the upper bound is exclusive at dateTo + 1 day, so passing the same day D for
    ''' both gives D 00:00 up to, but not including, D+1 00:00.
    ''' </summary>
    Public Function LoadFleetOrders(ByVal connectionString As String,
                                    ByVal dateFrom As Date,
                                    ByVal dateTo As Date,
                                    ByVal statusFilter As String,
                                    ByVal deliveryEmployeeId As Integer?,
                                    Optional ByVal legacySalesmanLinkId As Integer? = Nothing) As List(Of FleetOrderInfo)
        SyncOpenHomeDeliveryInvoices(connectionString)

        Dim result = New List(Of FleetOrderInfo)()
        ' An empty or unknown filter normalizes to "new", which the check below separates from a
        ' literal "new".
        Dim effectiveStatus = NormalizeFleetStatus(statusFilter)

        Using conn As New SqlConnection(connectionString)
            conn.Open()

            ' SalesmanID carries a sign convention. A negative value refers to Employee.EmployeeID
            ' = ABS(value), a positive value refers to Salesman.SM_ID, and the name is chosen to
            ' match. The address is city and address joined by " - " only when both are non-empty.
            ' An invoice without a tracking row reports status 'new' and uses its InvoiceDate as
            ' UpdatedAt.
            Dim sql As String = "SELECT
    ii.Inv_ID,
    RTRIM(ISNULL(ii.InvoiceNo, N'')) AS InvoiceNo,
    ii.InvoiceDate,
    RTRIM(ISNULL(c.Name, N'')) AS CustomerName,
    RTRIM(ISNULL(c.ContactNo, N'')) AS ContactNo,
    RTRIM(
        LTRIM(RTRIM(ISNULL(c.Address, N''))) +
        CASE
            WHEN LTRIM(RTRIM(ISNULL(c.Address, N''))) <> N'' AND LTRIM(RTRIM(ISNULL(c.City, N''))) <> N'' THEN N' - '
            ELSE N''
        END +
        LTRIM(RTRIM(ISNULL(c.City, N'')))
    ) AS AddressText,
    RTRIM(ISNULL(ii.Remarks, N'')) AS DeliveryRemarks,
    ISNULL(ii.SalesmanID, 0) AS DeliveryEmployeeId,
    CASE
        WHEN ISNULL(ii.SalesmanID, 0) < 0 THEN RTRIM(ISNULL(emp.FullName, N''))
        ELSE RTRIM(ISNULL(sm.Name, N''))
    END AS DeliveryEmployeeName,
    ISNULL(ii.GrandTotal, 0) AS GrandTotal,
    ISNULL(ii.TotalPaid, 0) AS TotalPaid,
    ISNULL(ii.Balance, 0) AS Balance,
    RTRIM(ISNULL(ft.DeliveryStatus, N'new')) AS DeliveryStatus,
    RTRIM(ISNULL(ft.LastNote, N'')) AS LastNote,
    ISNULL(ft.UpdatedAt, ii.InvoiceDate) AS UpdatedAt,
    ft.ClosedAt
FROM dbo.InvoiceInfo ii
LEFT OUTER JOIN dbo.Customer c ON c.ID = ii.CustomerID
LEFT OUTER JOIN dbo.Employee emp ON ii.SalesmanID < 0 AND emp.EmployeeID = ABS(ii.SalesmanID)
LEFT OUTER JOIN dbo.Salesman sm ON ii.SalesmanID > 0 AND sm.SM_ID = ii.SalesmanID
LEFT OUTER JOIN dbo.DeliveryFleetTracking ft ON ft.InvoiceID = ii.Inv_ID
WHERE ISNULL(ii.IsDeliverySuspended, 0) = 1
  AND ISNULL(ii.InvoiceStatus, 1) <> 2
  AND ii.InvoiceDate >= @DateFrom
  AND ii.InvoiceDate < @DateTo"

            ' The status condition is added when the filter maps to a non-new status, or when the
            ' caller passed "new" itself (case-insensitive but not trimmed). A null, blank or
            ' unknown filter adds no condition and returns every status. For example, " new " with
            ' spaces returns all statuses, while "NEW" returns only new ones.
            If effectiveStatus <> FleetStatusNew OrElse String.Equals(statusFilter, FleetStatusNew, StringComparison.OrdinalIgnoreCase) Then
                sql &= " AND RTRIM(ISNULL(ft.DeliveryStatus, N'new')) = @DeliveryStatus"
            End If
            ' Matches invoices whose SalesmanID equals the negated employee id, or the legacy link
            ' id when that is positive. For example, employee 7 with legacy link 3 gives
            ' SalesmanID = -7 OR SalesmanID = 3, and with no legacy link only -7 matches.
            If deliveryEmployeeId.HasValue AndAlso deliveryEmployeeId.Value > 0 Then
                sql &= " AND (ISNULL(ii.SalesmanID, 0) = @DeliveryEmployeeNegativeId"
                If legacySalesmanLinkId.HasValue AndAlso legacySalesmanLinkId.Value > 0 Then
                    sql &= " OR ISNULL(ii.SalesmanID, 0) = @LegacySalesmanLinkId"
                End If
                sql &= ")"
            End If
            sql &= " ORDER BY ii.InvoiceDate DESC, ii.Inv_ID DESC"

            Using cmd As New SqlCommand(sql, conn)
                ' The parameter conditions below repeat the SQL-building conditions exactly. If
                ' one set changes without the other, the query will either reference an undeclared
                ' parameter or carry an unused one.
                cmd.Parameters.AddWithValue("@DateFrom", dateFrom.Date)
                cmd.Parameters.AddWithValue("@DateTo", dateTo.Date.AddDays(1))
                If effectiveStatus <> FleetStatusNew OrElse String.Equals(statusFilter, FleetStatusNew, StringComparison.OrdinalIgnoreCase) Then
                    cmd.Parameters.AddWithValue("@DeliveryStatus", effectiveStatus)
                End If
                If deliveryEmployeeId.HasValue AndAlso deliveryEmployeeId.Value > 0 Then
                    cmd.Parameters.AddWithValue("@DeliveryEmployeeNegativeId", -deliveryEmployeeId.Value)
                    If legacySalesmanLinkId.HasValue AndAlso legacySalesmanLinkId.Value > 0 Then
                        cmd.Parameters.AddWithValue("@LegacySalesmanLinkId", legacySalesmanLinkId.Value)
                    End If
                End If

                ' Amounts are rounded to 2 decimals. The status is normalized again, so a
                ' non-standard value stored in the database shows as "new" here.
                Using reader = cmd.ExecuteReader()
                    While reader.Read()
                        Dim item = New FleetOrderInfo() With {
                            .InvoiceId = CInt(Val(reader("Inv_ID"))),
                            .InvoiceNo = Convert.ToString(reader("InvoiceNo")).Trim(),
                            .InvoiceDate = Convert.ToDateTime(reader("InvoiceDate")),
                            .CustomerName = Convert.ToString(reader("CustomerName")).Trim(),
                            .ContactNo = Convert.ToString(reader("ContactNo")).Trim(),
                            .AddressText = Convert.ToString(reader("AddressText")).Trim(),
                            .DeliveryRemarks = Convert.ToString(reader("DeliveryRemarks")).Trim(),
                            .DeliveryEmployeeId = CInt(Val(reader("DeliveryEmployeeId"))),
                            .DeliveryEmployeeName = Convert.ToString(reader("DeliveryEmployeeName")).Trim(),
                            .GrandTotal = Math.Round(CDec(Val(reader("GrandTotal"))), 2),
                            .TotalPaid = Math.Round(CDec(Val(reader("TotalPaid"))), 2),
                            .Balance = Math.Round(CDec(Val(reader("Balance"))), 2),
                            .DeliveryStatus = NormalizeFleetStatus(Convert.ToString(reader("DeliveryStatus"))),
                            .LastNote = Convert.ToString(reader("LastNote")).Trim(),
                            .UpdatedAt = Convert.ToDateTime(reader("UpdatedAt"))
                        }

                        ' ClosedAt stays Nothing for open orders and for invoices that have no
                        ' tracking row.
                        If Not Convert.IsDBNull(reader("ClosedAt")) Then
                            item.ClosedAt = Convert.ToDateTime(reader("ClosedAt"))
                        End If

                        item.DeliveryStatusText = GetFleetStatusText(item.DeliveryStatus)
                        result.Add(item)
                    End While
                End Using
            End Using
        End Using

        Return result
    End Function

    ''' <summary>
    ''' A null sequence returns all zeros, and null items are skipped. Each remaining item adds to
    ''' TotalCount and to exactly one bucket, with unknown statuses counted as new, so the six
    ''' buckets always add up to TotalCount.
    ''' </summary>
    Public Function BuildFleetSummary(ByVal items As IEnumerable(Of FleetOrderInfo)) As FleetSummaryInfo
        Dim summary = New FleetSummaryInfo()
        If items Is Nothing Then
            Return summary
        End If

        For Each item In items
            If item Is Nothing Then
                Continue For
            End If

            summary.TotalCount += 1
            Select Case NormalizeFleetStatus(item.DeliveryStatus)
                Case FleetStatusPreparing
                    summary.PreparingCount += 1
                Case FleetStatusReady
                    summary.ReadyCount += 1
                Case FleetStatusOutForDelivery
                    summary.OutForDeliveryCount += 1
                Case FleetStatusDelivered
                    summary.DeliveredCount += 1
                Case FleetStatusFailed
                    summary.FailedCount += 1
                Case Else
                    summary.NewCount += 1
            End Select
        Next

        Return summary
    End Function

    ''' <summary>
    ''' Returns an empty list for ids at or below 0. Entries come newest first, with FleetLogID
    ''' breaking ties on equal timestamps. A creation entry has a NULL OldStatus, which reads as ""
    ''' and normalizes to "new", so it shows as a change from new to new.
    ''' </summary>
    Public Function LoadFleetHistory(ByVal connectionString As String, ByVal invoiceId As Integer) As List(Of FleetStatusLogInfo)
        Dim items = New List(Of FleetStatusLogInfo)()
        If invoiceId <= 0 Then
            Return items
        End If

        EnsureFleetSchema(connectionString)

        Using conn As New SqlConnection(connectionString)
            conn.Open()
            Using cmd As New SqlCommand("SELECT FleetLogID, RTRIM(ISNULL(OldStatus, N'')) AS OldStatus, RTRIM(ISNULL(NewStatus, N'')) AS NewStatus,
        RTRIM(ISNULL(NoteText, N'')) AS NoteText, RTRIM(ISNULL(ActorName, N'')) AS ActorName, CreatedAt
FROM dbo.DeliveryFleetLog
WHERE InvoiceID = @InvoiceID
ORDER BY CreatedAt DESC, FleetLogID DESC;", conn)
                cmd.Parameters.AddWithValue("@InvoiceID", invoiceId)
                Using reader = cmd.ExecuteReader()
                    While reader.Read()
                        Dim item = New FleetStatusLogInfo() With {
                            .LogId = CInt(Val(reader("FleetLogID"))),
                            .OldStatus = NormalizeFleetStatus(Convert.ToString(reader("OldStatus"))),
                            .NewStatus = NormalizeFleetStatus(Convert.ToString(reader("NewStatus"))),
                            .NoteText = Convert.ToString(reader("NoteText")).Trim(),
                            .ActorName = Convert.ToString(reader("ActorName")).Trim(),
                            .CreatedAt = Convert.ToDateTime(reader("CreatedAt"))
                        }
                        ' StatusText describes only the status the entry moved to, not the one it
                        ' came from.
                        item.StatusText = GetFleetStatusText(item.NewStatus)
                        items.Add(item)
                    End While
                End Using
            End Using
        End Using

        Return items
    End Function

    ''' <summary>
    ''' Ensures the tracking row exists outside the transaction, on a separate connection. The
    ''' old-status read, the update and the log insert then run in one transaction, which is rolled
    ''' back and the exception rethrown on any failure. An unknown newStatus is stored as "new".
    ''' Setting the same status again still writes a log entry.
    ''' </summary>
    Public Sub UpdateFleetStatus(ByVal connectionString As String,
                                 ByVal invoiceId As Integer,
                                 ByVal newStatus As String,
                                 ByVal noteText As String,
                                 ByVal actorName As String)
        If invoiceId <= 0 Then
            Return
        End If

        ' An empty note here makes any creation log use the default creation text, keeping it
        ' separate from this update's note.
        EnsureFleetInvoiceTracking(connectionString, invoiceId, actorName, "")
        Dim normalizedStatus = NormalizeFleetStatus(newStatus)
        Dim cleanNote = If(noteText, "").Trim()

        Using conn As New SqlConnection(connectionString)
            conn.Open()
            Using transaction = conn.BeginTransaction()
                Try
                    ' If no row is found, ExecuteScalar yields Nothing, which converts to "" and
                    ' normalizes to "new".
                    Dim oldStatus As String = FleetStatusNew
                    Using readCmd As New SqlCommand("SELECT TOP 1 RTRIM(ISNULL(DeliveryStatus, N'new')) FROM dbo.DeliveryFleetTracking WHERE InvoiceID=@InvoiceID", conn, transaction)
                        readCmd.Parameters.AddWithValue("@InvoiceID", invoiceId)
                        oldStatus = NormalizeFleetStatus(Convert.ToString(readCmd.ExecuteScalar()))
                    End Using

                    ' ClosedAt is stamped when the new status is delivered or failed, and cleared
                    ' for any other status, so reopening a closed order removes its close time. A
                    ' blank note overwrites the previous LastNote with NULL.
                    Using updateCmd As New SqlCommand("UPDATE dbo.DeliveryFleetTracking
SET DeliveryStatus=@DeliveryStatus,
    LastNote=@LastNote,
    UpdatedAt=GETDATE(),
    ClosedAt=CASE WHEN @DeliveryStatus IN (N'delivered', N'failed') THEN GETDATE() ELSE NULL END
WHERE InvoiceID=@InvoiceID;", conn, transaction)
                        updateCmd.Parameters.AddWithValue("@InvoiceID", invoiceId)
                        updateCmd.Parameters.AddWithValue("@DeliveryStatus", normalizedStatus)
                        If cleanNote = "" Then
                            updateCmd.Parameters.AddWithValue("@LastNote", DBNull.Value)
                        Else
                            updateCmd.Parameters.AddWithValue("@LastNote", cleanNote)
                        End If
                        updateCmd.ExecuteNonQuery()
                    End Using

                    Using logCmd As New SqlCommand("INSERT INTO dbo.DeliveryFleetLog (InvoiceID, OldStatus, NewStatus, NoteText, ActorName, CreatedAt)
VALUES (@InvoiceID, @OldStatus, @NewStatus, @NoteText, @ActorName, GETDATE());", conn, transaction)
                        logCmd.Parameters.AddWithValue("@InvoiceID", invoiceId)
                        logCmd.Parameters.AddWithValue("@OldStatus", oldStatus)
                        logCmd.Parameters.AddWithValue("@NewStatus", normalizedStatus)
                        If cleanNote = "" Then
                            logCmd.Parameters.AddWithValue("@NoteText", DBNull.Value)
                        Else
                            logCmd.Parameters.AddWithValue("@NoteText", cleanNote)
                        End If
                        If String.IsNullOrWhiteSpace(actorName) Then
                            logCmd.Parameters.AddWithValue("@ActorName", DBNull.Value)
                        Else
                            logCmd.Parameters.AddWithValue("@ActorName", actorName.Trim())
                        End If
                        logCmd.ExecuteNonQuery()
                    End Using

                    transaction.Commit()
                Catch ex As Exception
                    transaction.Rollback()
                    Throw
                End Try
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' ToString returns DisplayText so that list controls without a display member show the
    ''' employee text.
    ''' </summary>
    Public Class FleetDeliveryEmployeeOption
        Public Property EmployeeId As Integer
        Public Property LegacySalesmanLinkId As Integer
        Public Property DisplayText As String = ""

        Public Overrides Function ToString() As String
            Return DisplayText
        End Function
    End Class

    ''' <summary>
    ''' One row from LoadFleetOrders. DeliveryEmployeeId keeps the raw signed SalesmanID, where a
    ''' negative value is an employee and a positive one a salesman, and 0 when none is set.
    ''' DeliveryStatusText is filled from DeliveryStatus after the row is read.
    ''' </summary>
    Public Class FleetOrderInfo
        Public Property InvoiceId As Integer
        Public Property InvoiceNo As String = ""
        Public Property InvoiceDate As Date
        Public Property CustomerName As String = ""
        Public Property ContactNo As String = ""
        Public Property AddressText As String = ""
        Public Property DeliveryRemarks As String = ""
        Public Property DeliveryEmployeeId As Integer
        Public Property DeliveryEmployeeName As String = ""
        Public Property GrandTotal As Decimal
        Public Property TotalPaid As Decimal
        Public Property Balance As Decimal
        Public Property DeliveryStatus As String = FleetStatusNew
        Public Property DeliveryStatusText As String = ""
        Public Property LastNote As String = ""
        Public Property UpdatedAt As Date
        Public Property ClosedAt As Date?
    End Class

    ''' <summary>
    ''' One log entry from LoadFleetHistory. OldStatus and NewStatus are already normalized, so a
    ''' creation entry shows OldStatus as "new".
    ''' </summary>
    Public Class FleetStatusLogInfo
        Public Property LogId As Integer
        Public Property OldStatus As String = ""
        Public Property NewStatus As String = ""
        Public Property StatusText As String = ""
        Public Property NoteText As String = ""
        Public Property ActorName As String = ""
        Public Property CreatedAt As Date
    End Class

    ''' <summary>
    ''' Counts filled by BuildFleetSummary, where TotalCount equals the sum of the six status
    ''' counts.
    ''' </summary>
    Public Class FleetSummaryInfo
        Public Property TotalCount As Integer
        Public Property NewCount As Integer
        Public Property PreparingCount As Integer
        Public Property ReadyCount As Integer
        Public Property OutForDeliveryCount As Integer
        Public Property DeliveredCount As Integer
        Public Property FailedCount As Integer
    End Class

End Module
