' Moves cash between head office (node 0) and branch databases in two phases. The sender debits a
' source account into a system transit account, then records a SENT transfer row and an outbox
' message. The receiver either accepts, which credits a chosen account from the system current
' account, or rejects, and queues a reply. ApplyBranchCashTransferPayload is the inbound side: it
' inserts a transfer it has not seen, settles the transit balance on the original sender, and at
' head office relays the payload to the other party. Each money step runs in one Serializable
' transaction with UPDLOCK/HOLDLOCK reads, so balances, the transfer row and the outbox message
' commit or roll back together.
Imports System.Data
Imports System.Data.SqlClient

Public Module BranchCashTransferHelper

    ''' <summary>نوع كيان التحويل في صندوق المزامنة.</summary>
    Public Const BranchCashTransferEntityType As String = "BranchCashTransfer"
    ''' <summary>الحساب الوسيط للفلوس اللي في الطريق على مستوى المورد.</summary>
    Public Const SystemTransitCode As String = "SYS-BRANCH-TRANSIT"
    ''' <summary>جاري الفروع والإدارة.</summary>
    Public Const SystemCurrentCode As String = "SYS-BRANCH-CURRENT"

    ''' <summary>
    ''' Names given to the system accounts only when GetSystemAccount has to create their
    ''' FinanceAccount rows.
    ''' </summary>
    Private Const SystemTransitName As String = "نقدية مرسلة بين الفروع — في الطريق"
    Private Const SystemCurrentName As String = "جاري الفروع والإدارة"

    ''' <summary>
    ''' These values match the table's CHECK constraint. A transfer starts as SENT and leaves it
    ''' once, because every resolving UPDATE filters on Status='SENT'.
    ''' </summary>
    Public Const StatusSent As String = "SENT"
    Public Const StatusReceived As String = "RECEIVED"
    Public Const StatusRejected As String = "REJECTED"

    ''' <summary>
    ''' Indexed by FinanceAccount.AccountType after clamping to 0..3, so type 0 maps to SAFE, 1 to
    ''' POS_POINT, 2 to BANK and 3 to EWALLET. Out-of-range types are clamped: type 7 becomes 3
    ''' (EWALLET) and -1 becomes 0 (SAFE).
    ''' </summary>
    Private ReadOnly _typeKeys As String() = New String() {"SAFE", "POS_POINT", "BANK", "EWALLET"}
    ''' <summary>
    ''' Connection strings whose schema has already been ensured in this process. Strings that
    ''' differ only in letter case share one entry.
    ''' </summary>
    Private ReadOnly _schemaReady As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>حسابات النظام (الجاري والوسيط) مش بنفس مواصفات «خزنة ليها نظير عند الأب». دي بنستثنيها من منطق التحويل والحذف.</summary>
    Public Function IsBranchSystemAccountCode(code As String) As Boolean
        ' A null code becomes empty and the value is trimmed, so " sys-branch-transit " still
        ' matches the transit code.
        Dim value As String = (If(code, ""))
        value = value.Trim()
        Return value.Equals(SystemTransitCode, StringComparison.OrdinalIgnoreCase) _
            OrElse value.Equals(SystemCurrentCode, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' The SQL batch only creates objects that are missing, so repeating it creates nothing new.
    ''' The dependent finance, movement and sync schemas are ensured first because transfers read
    ''' accounts, write movements and queue outbox rows.
    ''' </summary>
    Public Sub EnsureBranchCashTransferSchema(connectionString As String)
        SyncLock _schemaReady
            If _schemaReady.Contains(connectionString) Then Return
        End SyncLock
        FinanceAccountHelper.EnsureFinanceAccountSchema(connectionString)
        FinanceMovementHelper.EnsureFinanceMovementSchema(connectionString)
        BranchSyncHelper.EnsureBranchSyncSchema(connectionString)

        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' BranchDirectory is a local cache of sibling branches that GetTransferDestinations
            ' refills. The status index orders by Status, ToNodeID and SentAt.
            Using cmd As New SqlCommand("
IF OBJECT_ID(N'dbo.BranchCashTransfer', N'U') IS NULL
    CREATE TABLE dbo.BranchCashTransfer
    (
        TransferGuid UNIQUEIDENTIFIER NOT NULL PRIMARY KEY,
        TransferNo NVARCHAR(40) NOT NULL,
        FromNodeID INT NOT NULL,
        FromName NVARCHAR(100) NULL,
        ToNodeID INT NOT NULL,
        ToName NVARCHAR(100) NULL,
        Amount DECIMAL(18,2) NOT NULL CHECK (Amount > 0),
        Notes NVARCHAR(500) NULL,
        Status VARCHAR(10) NOT NULL CHECK (Status IN ('SENT','RECEIVED','REJECTED')),
        SourceAccountID INT NULL,           -- only on the sending node
        SourceAccountName NVARCHAR(150) NULL,
        DestAccountID INT NULL,             -- only on the receiving node
        DestAccountName NVARCHAR(150) NULL,
        SentBy NVARCHAR(100) NULL,
        SentAt DATETIME NOT NULL,
        ResolvedBy NVARCHAR(100) NULL,
        ResolvedAt DATETIME NULL,
        ResolveNote NVARCHAR(500) NULL,
        SendMovementID INT NULL,
        ResolveMovementID INT NULL,
        UpdatedAt DATETIME NOT NULL CONSTRAINT DF_BranchCashTransfer_UpdatedAt DEFAULT(GETDATE())
    );

IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name = N'IX_BranchCashTransfer_Status' AND object_id = OBJECT_ID(N'dbo.BranchCashTransfer'))
    CREATE INDEX IX_BranchCashTransfer_Status ON dbo.BranchCashTransfer(Status, ToNodeID, SentAt);

IF OBJECT_ID(N'dbo.BranchDirectory', N'U') IS NULL
    CREATE TABLE dbo.BranchDirectory
    (
        NodeID INT NOT NULL PRIMARY KEY,
        Name NVARCHAR(100) NOT NULL,
        UpdatedAt DATETIME NOT NULL
    );", cn)
                cmd.ExecuteNonQuery()
            End Using
        End Using

        ' The connection string is cached only after the batch succeeds, so an exception leaves it
        ' uncached and the next call retries.
        SyncLock _schemaReady
            _schemaReady.Add(connectionString)
        End SyncLock
    End Sub

    ''' <summary>رقم الجهة الحالية داخل منظومة التحويل. الفرع = نود مستقل (BranchWarehouseID)، والإدارة = 0.</summary>
    Public Function GetMyNodeId(connectionString As String) As Integer
        ' Head office is always node 0. A branch uses its BranchWarehouseID, and a negative ID or
        ' a missing profile also gives 0.
        If Not BranchSyncHelper.IsCurrentDatabaseExternalBranch(connectionString) Then Return 0
        Dim profile = BranchSyncHelper.GetSyncClientProfile(connectionString)
        Return If(profile Is Nothing, 0, Math.Max(profile.BranchWarehouseID, 0))
    End Function

    Public Function GetMyNodeName(connectionString As String) As String
        ' Falls back to a generic branch label when the profile is missing or its warehouse name
        ' is blank.
        If Not BranchSyncHelper.IsCurrentDatabaseExternalBranch(connectionString) Then Return "الإدارة"
        Dim profile = BranchSyncHelper.GetSyncClientProfile(connectionString)
        If profile IsNot Nothing AndAlso profile.BranchWarehouseName.Trim() <> "" Then Return profile.BranchWarehouseName.Trim()
        Return "فرع"
    End Function

    ''' <summary>قايمة الجهات اللي ممكن تتحول إليها النقدية من الجهة الحالية.</summary>
    Public Function GetTransferDestinations(connectionString As String) As List(Of BranchNodeInfo)
        ' Head office lists every replication target with a positive WarehouseID. A branch lists
        ' head office first, then its siblings from BranchDirectory.
        EnsureBranchCashTransferSchema(connectionString)
        Dim myNode = GetMyNodeId(connectionString)
        Dim list As New List(Of BranchNodeInfo)()

        If myNode = 0 Then
            For Each target In BranchSyncHelper.GetExternalReplicationTargets(connectionString)
                If target IsNot Nothing AndAlso target.WarehouseID > 0 Then
                    list.Add(New BranchNodeInfo() With {.NodeID = target.WarehouseID, .Name = target.WarehouseName})
                End If
            Next
            Return list
        End If

        list.Add(New BranchNodeInfo() With {.NodeID = 0, .Name = "الإدارة"})
        ' Refreshes the sibling list from head office's replication targets. Any failure, such as
        ' head office being unreachable, is swallowed. Because the DELETE and INSERTs share one
        ' transaction, a failed refresh leaves the previously cached rows to be read below.
        Try
            Dim hq = BranchReconcileHelper.GetBranchHqContext(connectionString)
            If hq IsNot Nothing Then
                Dim siblings = BranchSyncHelper.GetExternalReplicationTargets(hq.HqConnectionString)
                Using cn As New SqlConnection(connectionString)
                    cn.Open()
                    Using tr = cn.BeginTransaction()
                        Using cmd As New SqlCommand("DELETE FROM dbo.BranchDirectory", cn, tr)
                            cmd.ExecuteNonQuery()
                        End Using
                        For Each target In siblings
                            If target Is Nothing OrElse target.WarehouseID <= 0 Then Continue For
                            Using cmd As New SqlCommand("INSERT INTO dbo.BranchDirectory (NodeID, Name, UpdatedAt) VALUES (@ID, @Name, GETDATE())", cn, tr)
                                cmd.Parameters.AddWithValue("@ID", target.WarehouseID)
                                cmd.Parameters.AddWithValue("@Name", (If(target.WarehouseName, "")).Trim())
                                cmd.ExecuteNonQuery()
                            End Using
                        Next
                        tr.Commit()
                    End Using
                End Using
            End If
        Catch
        End Try

        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' Excludes the current node. Names get the "فرع: " prefix, which SendCashTransfer
            ' strips again before storing ToName.
            Using cmd As New SqlCommand("SELECT NodeID, Name FROM dbo.BranchDirectory WHERE NodeID <> @Me ORDER BY Name", cn)
                cmd.Parameters.AddWithValue("@Me", myNode)
                Using reader = cmd.ExecuteReader()
                    While reader.Read()
                        list.Add(New BranchNodeInfo() With {.NodeID = reader.GetInt32(0), .Name = "فرع: " + reader.GetString(1)})
                    End While
                End Using
            End Using
        End Using
        Return list
    End Function

    ''' <summary>الحسابات اللي ممكن تدخل أو تخرج منها الفلوس — الخزن والبنوك والمحافظ بس (من غير حسابات النظام ولا النقدية المرسلة).</summary>
    Public Function GetTransferAccounts(connectionString As String) As DataTable
        ' Only active safes, banks and wallets (types 0, 2 and 3) are returned. The three system
        ' codes are excluded, and a NULL balance shows as 0.
        FinanceAccountHelper.EnsureFinanceAccountSchema(connectionString)
        Dim dt As New DataTable()
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlCommand("
SELECT AccountID, AccountType, ISNULL(AccountCode, N'') AS AccountCode, AccountName, ISNULL(CurrentBalance, 0) AS CurrentBalance,
       CASE AccountType WHEN 0 THEN N'خزنة' WHEN 2 THEN N'بنك' WHEN 3 THEN N'محفظة' ELSE N'حساب' END + N' - ' + AccountName AS DisplayText
FROM dbo.FinanceAccount
WHERE ISNULL(IsActive, 1) = 1 AND AccountType IN (0, 2, 3)
  AND ISNULL(AccountCode, N'') NOT IN (N'SYS-CASH-TRANSIT', @Transit, @Current)
ORDER BY AccountType, AccountName", cn)
                cmd.Parameters.AddWithValue("@Transit", SystemTransitCode)
                cmd.Parameters.AddWithValue("@Current", SystemCurrentCode)
                Using adapter As New SqlDataAdapter(cmd)
                    adapter.Fill(dt)
                End Using
            End Using
        End Using
        Return dt
    End Function

    Public Function LoadBranchCashTransfers(connectionString As String) As DataTable
        EnsureBranchCashTransferSchema(connectionString)
        Dim dt As New DataTable()
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' Pending (SENT) transfers come first, then the newest by SentAt within each group.
            Using cmd As New SqlCommand("
SELECT TransferGuid, TransferNo, FromNodeID, FromName, ToNodeID, ToName, Amount, Status, SourceAccountName, DestAccountName,
       SentBy, SentAt, ResolvedBy, ResolvedAt, ResolveNote, Notes
FROM dbo.BranchCashTransfer
ORDER BY CASE WHEN Status = 'SENT' THEN 0 ELSE 1 END, SentAt DESC", cn)
                Using adapter As New SqlDataAdapter(cmd)
                    adapter.Fill(dt)
                End Using
            End Using
        End Using
        Return dt
    End Function

    ''' <summary>بيبعت فلوس من حساب في الجهة الحالية إلى جهة تانية: بيخصمها من الحساب، بيحطها في النقدية المرسلة
    ''' اللي في الطريق، وبيطلع رسالة في صندوق المزامنة لو اتصال حقيقي بالجهة دي.</summary>
    Public Function SendCashTransfer(connectionString As String, sourceAccountId As Integer, toNode As BranchNodeInfo, amount As Decimal, notes As String, user As String) As String
        ' The amount must be positive with at most two decimals. Decimal.Round(10.005, 2) differs
        ' from 10.005, so that amount is rejected, while 10.50 is accepted.
        EnsureBranchCashTransferSchema(connectionString)
        If toNode Is Nothing Then Throw New ApplicationException("اختار الجهة اللي هتستلم.")
        If amount <= 0 OrElse Decimal.Round(amount, 2) <> amount Then Throw New ApplicationException("المبلغ لازم يكون أكبر من صفر وبحد أقصى قرشين (منزلتين عشريتين).")

        Dim myNode = GetMyNodeId(connectionString)
        ' Sending to the current node is refused; for example, a branch cannot pick its own node
        ' ID.
        If toNode.NodeID = myNode Then Throw New ApplicationException("مينفعش تحوّل لنفس الجهة.")
        Dim myName = GetMyNodeName(connectionString)
        Dim auditName As String = PosShiftHelper.GetUserDisplayName(connectionString, user)
        Dim auditEmployee As Object = PosShiftHelper.GetUserEmployeeId(connectionString, user)

        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' Serializable isolation plus the locked source row keeps the balance checked below
            ' equal to the one MoveMoney debits. MoveMoney re-checks the balance in SQL as well.
            Using tr = cn.BeginTransaction(IsolationLevel.Serializable)
                Try
                    Dim sourceRow = LockAccount(cn, tr, sourceAccountId, True)
                    If sourceRow Is Nothing Then Throw New ApplicationException("حساب الصرف غير موجود أو غير نشط.")
                    If IsBranchSystemAccountCode(Convert.ToString(sourceRow("AccountCode"))) Then Throw New ApplicationException("مينفعش التحويل من حساب نظام.")
                    If Convert.ToDecimal(sourceRow("CurrentBalance")) < amount Then Throw New ApplicationException("رصيد الحساب مش كفاية.")

                    ' At head office the message goes straight to the destination branch. On a
                    ' branch, ResolveMessageTarget ignores the node argument and returns head
                    ' office's master target, which relays the message onward.
                    Dim target = ResolveMessageTarget(connectionString, cn, tr, If(myNode = 0, toNode.NodeID, 0))
                    If target Is Nothing Then Throw New ApplicationException("مفيش اتصال متعرّف بالجهة دي (سيرفر الإدارة أو الفرع).")

                    ' The money sits in the transit account until the receiver's RECEIVED or
                    ' REJECTED reply is applied here.
                    Dim transitAccountId = GetSystemAccount(cn, tr, SystemTransitCode, SystemTransitName)
                    Dim transferGuid = Guid.NewGuid()
                    ' Numbers come from counting this node's existing transfers. Node 3 with 11
                    ' earlier transfers gets "CT-3-00012".
                    Dim transferNo = NextTransferNo(cn, tr, myNode)

                    ' allowNegativeSource is False, so MoveMoney throws if the source balance
                    ' dropped below the amount in the meantime.
                    Dim movementId = MoveMoney(connectionString, cn, tr, sourceRow, transitAccountId, SystemTransitCode, SystemTransitName, amount, "تحويل نقدية " & transferNo & " إلى " & toNode.Name, notes, user, auditName, auditEmployee, False, 0)

                    Using cmd As New SqlCommand("
INSERT INTO dbo.BranchCashTransfer (TransferGuid, TransferNo, FromNodeID, FromName, ToNodeID, ToName, Amount, Notes, Status, SourceAccountID, SourceAccountName, SentBy, SentAt, SendMovementID)
VALUES (@G, @No, @From, @FromName, @To, @ToName, @Amount, @Notes, 'SENT', @Src, @SrcName, @By, GETDATE(), @Mov)", cn, tr)
                        cmd.Parameters.AddWithValue("@G", transferGuid)
                        cmd.Parameters.AddWithValue("@No", transferNo)
                        cmd.Parameters.AddWithValue("@From", myNode)
                        cmd.Parameters.AddWithValue("@FromName", myName)
                        cmd.Parameters.AddWithValue("@To", toNode.NodeID)
                        ' ToName is stored without the "فرع: " display prefix.
                        cmd.Parameters.AddWithValue("@ToName", toNode.Name.Replace("فرع: ", ""))
                        cmd.Parameters.AddWithValue("@Amount", amount)
                        cmd.Parameters.AddWithValue("@Notes", Limit(notes, 500))
                        cmd.Parameters.AddWithValue("@Src", sourceAccountId)
                        cmd.Parameters.AddWithValue("@SrcName", Convert.ToString(sourceRow("AccountName")))
                        cmd.Parameters.AddWithValue("@By", auditName)
                        cmd.Parameters.AddWithValue("@Mov", movementId)
                        cmd.ExecuteNonQuery()
                    End Using

                    ' The message is queued after the INSERT and in the same transaction. It
                    ' therefore reads the stored row, and a rollback discards the message as well.
                    QueueTransferMessage(cn, tr, transferGuid, StatusSent, auditName, "", target, myNode, myName)
                    tr.Commit()
                    Return transferNo
                Catch
                    ' Any failure undoes the movement, both balance updates, the transfer row and
                    ' the outbox message before rethrowing.
                    tr.Rollback()
                    Throw
                End Try
            End Using
        End Using
    End Function

    ''' <summary>تأكيد استلام تحويل وارد وتوجيه الفلوس إلى خزنة الاستلام.</summary>
    Public Sub ReceiveCashTransfer(connectionString As String, transferGuid As Guid, destAccountId As Integer, user As String)
        ResolveIncoming(connectionString, transferGuid, True, destAccountId, "", user)
    End Sub

    ''' <summary>رفض استلام تحويل وارد وترجيع الفلوس للجهة اللي بعتت.</summary>
    Public Sub RejectCashTransfer(connectionString As String, transferGuid As Guid, reason As String, user As String)
        ' A rejection needs a non-blank reason. That reason is stored as ResolveNote and sent to
        ' the sender as EventNote.
        If String.IsNullOrWhiteSpace(reason) Then Throw New ApplicationException("اكتب سبب الرفض.")
        ResolveIncoming(connectionString, transferGuid, False, 0, reason, user)
    End Sub

    ''' <summary>
    ''' Runs on the receiving node. Accepting debits the system current account and credits the
    ''' chosen account. Rejecting moves no money here; the sender refunds itself when it applies the
    ''' REJECTED message.
    ''' </summary>
    Private Sub ResolveIncoming(connectionString As String, transferGuid As Guid, accept As Boolean, destAccountId As Integer, reason As String, user As String)
        EnsureBranchCashTransferSchema(connectionString)
        Dim myNode = GetMyNodeId(connectionString)
        Dim myName = GetMyNodeName(connectionString)
        Dim auditName As String = PosShiftHelper.GetUserDisplayName(connectionString, user)
        Dim auditEmployee As Object = PosShiftHelper.GetUserEmployeeId(connectionString, user)

        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using tr = cn.BeginTransaction(IsolationLevel.Serializable)
                Try
                    Dim transfer = LockTransfer(cn, tr, transferGuid)
                    If transfer Is Nothing Then Throw New ApplicationException("التحويل غير موجود.")
                    ' Only a transfer still in SENT can be resolved; any other status means it was
                    ' already handled.
                    If Convert.ToString(transfer("Status")) <> StatusSent Then Throw New ApplicationException("التحويل اتعامل معاه قبل كده؛ حدّث الشاشة.")
                    ' The transfer must be addressed to this node.
                    If Convert.ToInt32(transfer("ToNodeID")) <> myNode Then Throw New ApplicationException("التحويل ده مش رايح للجهة دي.")
                    Dim sendingNode = Convert.ToInt32(transfer("FromNodeID"))
                    ' The reply goes back toward the sender, either directly from head office or
                    ' via head office from a branch.
                    Dim target = ResolveMessageTarget(connectionString, cn, tr, If(myNode = 0, sendingNode, 0))
                    If target Is Nothing Then Throw New ApplicationException("مفيش اتصال متعرّف بالجهة اللي بعتت.")
                    Dim amount = Convert.ToDecimal(transfer("Amount"))

                    Dim movementId As Object = DBNull.Value
                    Dim destName As String = ""
                    If accept Then
                        Dim destRow = LockAccount(cn, tr, destAccountId, True)
                        ' The receiving account must exist, be active and not be a system account.
                        If destRow Is Nothing OrElse IsBranchSystemAccountCode(Convert.ToString(destRow("AccountCode"))) Then Throw New ApplicationException("اختار خزنة الاستلام.")
                        destName = Convert.ToString(destRow("AccountName"))
                        Dim currentAccountId = GetSystemAccount(cn, tr, SystemCurrentCode, SystemCurrentName)
                        ' allowNegativeSource is True, so the current account may go negative.
                        ' Receiving 500 with the current account at 0 leaves it at -500 and the
                        ' destination 500 higher; the sender's current account gains 500 when it
                        ' applies RECEIVED.
                        Dim currentRow = LockAccount(cn, tr, currentAccountId, True)
                        movementId = MoveMoney(connectionString, cn, tr, currentRow, destAccountId, Convert.ToString(destRow("AccountCode")), destName, amount, "استلام تحويل نقدية " & Convert.ToString(transfer("TransferNo")) & " من " & Convert.ToString(transfer("FromName")), "", user, auditName, auditEmployee, True, Convert.ToInt32(destRow("AccountType")))
                    End If

                    ' The Status='SENT' filter plus the row-count check make a second concurrent
                    ' resolution update 0 rows and throw, which rolls back any money it moved.
                    Using cmd As New SqlCommand("
UPDATE dbo.BranchCashTransfer
SET Status=@S, DestAccountID=@Dest, DestAccountName=@DestName, ResolvedBy=@By, ResolvedAt=GETDATE(), ResolveNote=@Note,
    ResolveMovementID=@Mov, UpdatedAt=GETDATE()
WHERE TransferGuid=@G AND Status='SENT'", cn, tr)
                        cmd.Parameters.AddWithValue("@S", If(accept, StatusReceived, StatusRejected))
                        ' On rejection the destination columns become NULL.
                        cmd.Parameters.AddWithValue("@Dest", If(accept, CType(destAccountId, Object), DBNull.Value))
                        cmd.Parameters.AddWithValue("@DestName", If(accept, CType(destName, Object), DBNull.Value))
                        cmd.Parameters.AddWithValue("@By", auditName)
                        ' Limit turns an empty reason into NULL, so accepted transfers store no
                        ' note.
                        cmd.Parameters.AddWithValue("@Note", Limit(reason, 500))
                        cmd.Parameters.AddWithValue("@Mov", movementId)
                        cmd.Parameters.AddWithValue("@G", transferGuid)
                        If cmd.ExecuteNonQuery() <> 1 Then Throw New ApplicationException("التحويل اتعامل معاه من جهاز تاني.")
                    End Using

                    ' The outbox message carries the new status and reason, and is committed
                    ' together with the update.
                    QueueTransferMessage(cn, tr, transferGuid, If(accept, StatusReceived, StatusRejected), auditName, reason, target, myNode, myName)
                    tr.Commit()
                Catch
                    tr.Rollback()
                    Throw
                End Try
            End Using
        End Using
    End Sub

    ''' <summary>تطبيق رسالة تحويل النقدية اللي جت من جهة تانية: بيسجل التحويل لو مش موجود، وبيطبق الاستلام أو الرفض على الجهة اللي بعتت.
    ''' الإدارة بتعيد توجيه الرسالة للجهة المستلمة أو للمرسل.</summary>
    Public Function ApplyBranchCashTransferPayload(connectionString As String, payloadJson As String) As Boolean
        ' An unparsable payload, an empty GUID or a non-positive amount returns False instead of
        ' throwing. Database errors later on roll back and are rethrown.
        Dim message As BranchCashTransferMessage = Nothing
        Try
            message = Newtonsoft.Json.JsonConvert.DeserializeObject(Of BranchCashTransferMessage)(payloadJson)
        Catch
            message = Nothing
        End Try
        If message Is Nothing OrElse message.TransferGuid = Guid.Empty OrElse message.Amount <= 0 Then Return False
        EnsureBranchCashTransferSchema(connectionString)
        Dim myNode = GetMyNodeId(connectionString)

        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using tr = cn.BeginTransaction(IsolationLevel.Serializable)
                Try
                    Dim transfer = LockTransfer(cn, tr, message.TransferGuid)
                    ' The first time a node sees a transfer (the receiver, or head office
                    ' relaying), it is inserted as SENT without SourceAccountID. That missing ID
                    ' keeps the sender-only money logic below from running on those nodes.
                    If transfer Is Nothing Then
                        Using cmd As New SqlCommand("
INSERT INTO dbo.BranchCashTransfer (TransferGuid, TransferNo, FromNodeID, FromName, ToNodeID, ToName, Amount, Notes, Status, SourceAccountName, SentBy, SentAt)
VALUES (@G, @No, @From, @FromName, @To, @ToName, @Amount, @Notes, 'SENT', @SrcName, @By, @At)", cn, tr)
                            cmd.Parameters.AddWithValue("@G", message.TransferGuid)
                            cmd.Parameters.AddWithValue("@No", Limit(message.TransferNo, 40))
                            cmd.Parameters.AddWithValue("@From", message.FromNodeID)
                            cmd.Parameters.AddWithValue("@FromName", Limit(message.FromName, 100))
                            cmd.Parameters.AddWithValue("@To", message.ToNodeID)
                            cmd.Parameters.AddWithValue("@ToName", Limit(message.ToName, 100))
                            cmd.Parameters.AddWithValue("@Amount", message.Amount)
                            cmd.Parameters.AddWithValue("@Notes", Limit(message.Notes, 500))
                            cmd.Parameters.AddWithValue("@SrcName", Limit(message.SourceAccountName, 150))
                            cmd.Parameters.AddWithValue("@By", Limit(message.SentBy, 100))
                            cmd.Parameters.AddWithValue("@At", message.SentAt)
                            cmd.ExecuteNonQuery()
                        End Using
                        ' Re-reads the inserted row so the code below works with it under the same
                        ' lock.
                        transfer = LockTransfer(cn, tr, message.TransferGuid)
                    End If

                    Dim currentStatus = Convert.ToString(transfer("Status"))
                    ' A SENT event on a known row only relays. A resolution applies only while the
                    ' row is still SENT, so repeated RECEIVED or REJECTED deliveries change
                    ' nothing.
                    If message.EventName <> StatusSent AndAlso currentStatus = StatusSent Then
                        ' Any event name other than SENT and RECEIVED is handled as a rejection.
                        Dim accepted = message.EventName = StatusReceived
                        Dim destMovementId As Object = DBNull.Value
                        ' Only the original sender, which holds SourceAccountID, settles the
                        ' transit balance. Acceptance moves the amount from transit to the current
                        ' account. Rejection refunds it from transit to the source account.
                        If message.FromNodeID = myNode AndAlso Not IsDBNull(transfer("SourceAccountID")) Then
                            Dim transitId = GetSystemAccount(cn, tr, SystemTransitCode, SystemTransitName)
                            Dim transitRow = LockAccount(cn, tr, transitId, True)
                            If accepted Then
                                Dim currentId = GetSystemAccount(cn, tr, SystemCurrentCode, SystemCurrentName)
                                ' Transit is allowed to go negative, and the movement is
                                ' attributed to the sync user rather than a person.
                                destMovementId = MoveMoney(connectionString, cn, tr, transitRow, currentId, SystemCurrentCode, SystemCurrentName, message.Amount, "تأكيد استلام تحويل نقدية " & message.TransferNo & " في " & message.ToName, "", "SYNC", "مزامنة الفروع", DBNull.Value, True, 0)
                            Else
                                ' The source account is read without the active filter, so a
                                ' refund still reaches an account deactivated since sending.
                                Dim sourceRow = LockAccount(cn, tr, Convert.ToInt32(transfer("SourceAccountID")), False)
                                destMovementId = MoveMoney(connectionString, cn, tr, transitRow, Convert.ToInt32(transfer("SourceAccountID")), Convert.ToString(sourceRow("AccountCode")), Convert.ToString(sourceRow("AccountName")), message.Amount, "رد تحويل نقدية مرفوض " & message.TransferNo, message.EventNote, "SYNC", "مزامنة الفروع", DBNull.Value, True, Convert.ToInt32(sourceRow("AccountType")))
                            End If
                        End If
                        Using cmd As New SqlCommand("
UPDATE dbo.BranchCashTransfer
SET Status=@S, DestAccountName=@DestName, ResolvedBy=@By, ResolvedAt=@At, ResolveNote=@Note,
    ResolveMovementID=CASE WHEN FromNodeID=@Me THEN @Mov ELSE ResolveMovementID END, UpdatedAt=GETDATE()
WHERE TransferGuid=@G AND Status='SENT'", cn, tr)
                            cmd.Parameters.AddWithValue("@S", If(accepted, StatusReceived, StatusRejected))
                            cmd.Parameters.AddWithValue("@DestName", Limit(message.DestAccountName, 150))
                            cmd.Parameters.AddWithValue("@By", Limit(message.EventBy, 100))
                            ' EventAt is the time stamped by the node that resolved the transfer,
                            ' not the local apply time.
                            cmd.Parameters.AddWithValue("@At", message.EventAt)
                            cmd.Parameters.AddWithValue("@Note", Limit(message.EventNote, 500))
                            cmd.Parameters.AddWithValue("@Me", myNode)
                            cmd.Parameters.AddWithValue("@Mov", destMovementId)
                            cmd.Parameters.AddWithValue("@G", message.TransferGuid)
                            ' No row-count check is made here; if the row is no longer SENT, the
                            ' update simply changes nothing.
                            cmd.ExecuteNonQuery()
                        End Using
                    End If

                    ' Head office relays the unchanged payload: SENT events go to ToNodeID and
                    ' resolutions go back to FromNodeID. A target of 0 is head office itself, so
                    ' nothing is relayed. If no target is found, the relay is skipped and the
                    ' local apply still commits.
                    If myNode = 0 Then
                        Dim targetNode = If(message.EventName = StatusSent, message.ToNodeID, message.FromNodeID)
                        If targetNode > 0 Then
                            Dim target = ResolveMessageTarget(connectionString, cn, tr, targetNode)
                            If target IsNot Nothing Then
                                BranchSyncHelper.QueueSyncOutbox(cn, tr, BranchCashTransferEntityType, message.TransferGuid.ToString() & "|" & message.EventName, "UPSERT", payloadJson, 0, "الإدارة", target.WarehouseID, target.WarehouseName, target.ServerAddress)
                            End If
                        End If
                    End If

                    tr.Commit()
                    Return True
                Catch
                    tr.Rollback()
                    Throw
                End Try
            End Using
        End Using
    End Function

    ''' <summary>
    ''' On a branch this always returns head office's master target, whatever targetNode is. At head
    ''' office it returns the replication target for that node with a non-blank ServerAddress, or
    ''' Nothing.
    ''' </summary>
    Friend Function ResolveMessageTarget(connectionString As String, cn As SqlConnection, tr As SqlTransaction, targetNode As Integer) As ExternalWarehouseSyncTarget
        If BranchSyncHelper.IsCurrentDatabaseExternalBranch(connectionString) Then
            Return BranchProductBalanceHelper.ResolveMasterReplicationTarget(cn, tr)
        End If
        For Each target In BranchSyncHelper.GetExternalReplicationTargets(connectionString)
            If target IsNot Nothing AndAlso target.WarehouseID = targetNode AndAlso target.ServerAddress.Trim() <> "" Then Return target
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Re-reads the transfer so the message carries the stored, trimmed and truncated values,
    ''' including a DestAccountName written just before. The outbox key "guid|event" separates SENT
    ''' from its resolution.
    ''' </summary>
    Private Sub QueueTransferMessage(cn As SqlConnection, tr As SqlTransaction, transferGuid As Guid, eventName As String, eventBy As String, eventNote As String, target As ExternalWarehouseSyncTarget, myNode As Integer, myName As String)
        Dim transfer = LockTransfer(cn, tr, transferGuid)
        Dim message As New BranchCashTransferMessage() With {
            .TransferGuid = transferGuid,
            .TransferNo = Convert.ToString(transfer("TransferNo")),
            .FromNodeID = Convert.ToInt32(transfer("FromNodeID")),
            .FromName = Convert.ToString(transfer("FromName")),
            .ToNodeID = Convert.ToInt32(transfer("ToNodeID")),
            .ToName = Convert.ToString(transfer("ToName")),
            .Amount = Convert.ToDecimal(transfer("Amount")),
            .Notes = If(IsDBNull(transfer("Notes")), "", Convert.ToString(transfer("Notes"))),
            .SourceAccountName = If(IsDBNull(transfer("SourceAccountName")), "", Convert.ToString(transfer("SourceAccountName"))),
            .DestAccountName = If(IsDBNull(transfer("DestAccountName")), "", Convert.ToString(transfer("DestAccountName"))),
            .SentBy = If(IsDBNull(transfer("SentBy")), "", Convert.ToString(transfer("SentBy"))),
            .SentAt = Convert.ToDateTime(transfer("SentAt")),
            .EventName = eventName,
            .EventBy = eventBy,
            .EventAt = DateTime.Now,
            .EventNote = If(eventNote, "")
        }
        BranchSyncHelper.QueueSyncOutbox(cn, tr, BranchCashTransferEntityType, transferGuid.ToString() & "|" & eventName, "UPSERT", Newtonsoft.Json.JsonConvert.SerializeObject(message), myNode, myName, target.WarehouseID, target.WarehouseName, target.ServerAddress)
    End Sub

    ''' <summary>بينفذ قيد نقل نقدية بين حسابين: بيسجل الحركة وبيعدل رصيد المصدر والوجهة معاً.
    ''' allowNegativeSource بيسمح إن رصيد المصدر ينزل تحت الصفر من غير ما العملية تتوقف.</summary>
    Private Function MoveMoney(connectionString As String, cn As SqlConnection, tr As SqlTransaction, fromAccount As DataRow, toAccountId As Integer, toCode As String, toName As String, amount As Decimal, reason As String, notes As String, user As String, auditName As String, auditEmployee As Object, Optional allowNegativeSource As Boolean = False, Optional toType As Integer = 0) As Integer
        ' Records a finance movement and writes its legacy entries under the reference "FM-" plus
        ' the six-digit ID, so movement 42 becomes "FM-000042". It then updates both balances in
        ' one batch and returns the movement ID.
        Dim fromId = Convert.ToInt32(fromAccount("AccountID"))
        Dim request As New FinanceMovementSaveRequest() With {
            .MovementDate = DateTime.Now,
            .OperationName = "تحويل",
            .FromTypeKey = _typeKeys(Math.Max(0, Math.Min(3, Convert.ToInt32(fromAccount("AccountType"))))),
            .FromEntityId = fromId,
            .FromEntityCode = Convert.ToString(fromAccount("AccountCode")),
            .FromEntityName = Convert.ToString(fromAccount("AccountName")),
            .ToTypeKey = _typeKeys(Math.Max(0, Math.Min(3, toType))),
            .ToEntityId = toAccountId,
            .ToEntityCode = If(toCode, ""),
            .ToEntityName = If(toName, ""),
            .Amount = amount,
            .Reason = CStr(Limit(reason, 150)),
            .Notes = If(notes, ""),
            .UserId = If(user, "")
        }
        Dim movementId = FinanceMovementHelper.InsertFinanceMovementRecord(connectionString, cn, tr, request, Nothing, auditName, auditEmployee)
        FinanceMovementHelper.SaveLegacyMovementEntries(cn, tr, request, "FM-" & movementId.ToString("000000"))

        ' In strict mode the debit needs CurrentBalance>=@A; otherwise THROW 50001 aborts the
        ' batch before the credit runs, and the error reaches the caller as a SqlException.
        Using moveCmd As New SqlCommand((If(allowNegativeSource,
            "UPDATE dbo.FinanceAccount SET CurrentBalance=CurrentBalance-@A WHERE AccountID=@From;",
            "UPDATE dbo.FinanceAccount SET CurrentBalance=CurrentBalance-@A WHERE AccountID=@From AND CurrentBalance>=@A; IF @@ROWCOUNT<>1 THROW 50001,N'رصيد الحساب مش كفاية.',1;")) & " UPDATE dbo.FinanceAccount SET CurrentBalance=CurrentBalance+@A WHERE AccountID=@To;", cn, tr)
            moveCmd.Parameters.AddWithValue("@A", amount)
            moveCmd.Parameters.AddWithValue("@From", fromId)
            moveCmd.Parameters.AddWithValue("@To", toAccountId)
            moveCmd.ExecuteNonQuery()
        End Using
        Return movementId
    End Function

    Private Function LockAccount(cn As SqlConnection, tr As SqlTransaction, accountId As Integer, Optional activeOnly As Boolean = True) As DataRow
        ' UPDLOCK, HOLDLOCK keep the row locked until the caller's transaction ends. The function
        ' returns Nothing when the account is missing or, with activeOnly, inactive.
        Using cmd As New SqlCommand("SELECT AccountID, AccountType, ISNULL(AccountCode, N'') AS AccountCode, AccountName, ISNULL(CurrentBalance, 0) AS CurrentBalance FROM dbo.FinanceAccount WITH (UPDLOCK, HOLDLOCK) WHERE AccountID=@ID" & If(activeOnly, " AND ISNULL(IsActive,1)=1", ""), cn, tr)
            cmd.Parameters.AddWithValue("@ID", accountId)
            Dim dt As New DataTable()
            Using adapter As New SqlDataAdapter(cmd)
                adapter.Fill(dt)
            End Using
            Return If(dt.Rows.Count = 1, dt.Rows(0), Nothing)
        End Using
    End Function

    Private Function LockTransfer(cn As SqlConnection, tr As SqlTransaction, transferGuid As Guid) As DataRow
        Using cmd As New SqlCommand("SELECT * FROM dbo.BranchCashTransfer WITH (UPDLOCK, HOLDLOCK) WHERE TransferGuid=@G", cn, tr)
            cmd.Parameters.AddWithValue("@G", transferGuid)
            Dim dt As New DataTable()
            Using adapter As New SqlDataAdapter(cmd)
                adapter.Fill(dt)
            End Using
            Return If(dt.Rows.Count = 1, dt.Rows(0), Nothing)
        End Using
    End Function

    Private Function GetSystemAccount(cn As SqlConnection, tr As SqlTransaction, code As String, name As String) As Integer
        ' Get-or-create inside the caller's transaction. A missing system account is inserted as
        ' type 0 with balance 0, and SCOPE_IDENTITY supplies its new ID.
        Using cmd As New SqlCommand("SELECT AccountID FROM dbo.FinanceAccount WITH (UPDLOCK, HOLDLOCK) WHERE AccountCode=@Code", cn, tr)
            cmd.Parameters.AddWithValue("@Code", code)
            Dim value = cmd.ExecuteScalar()
            If value IsNot Nothing AndAlso value IsNot DBNull.Value Then Return Convert.ToInt32(value)
            cmd.Parameters.AddWithValue("@Name", name)
            cmd.CommandText = "INSERT INTO dbo.FinanceAccount (AccountType, AccountCode, AccountName, CurrentBalance, IsActive, Notes) VALUES (0, @Code, @Name, 0, 1, N'حساب نظام لتحويل النقدية بين الفروع؛ مبيتعدلش يدوي'); SELECT CAST(SCOPE_IDENTITY() AS INT);"
            Return Convert.ToInt32(cmd.ExecuteScalar())
        End Using
    End Function

    Private Function NextTransferNo(cn As SqlConnection, tr As SqlTransaction, myNode As Integer) As String
        ' The count is locked with UPDLOCK, HOLDLOCK within the Serializable transaction. The
        ' number is this node's transfer count plus one, zero-padded to five digits.
        Using cmd As New SqlCommand("SELECT COUNT(*) + 1 FROM dbo.BranchCashTransfer WITH (UPDLOCK, HOLDLOCK) WHERE FromNodeID=@Me", cn, tr)
            cmd.Parameters.AddWithValue("@Me", myNode)
            Return "CT-" & myNode.ToString() & "-" & Convert.ToInt32(cmd.ExecuteScalar()).ToString("00000")
        End Using
    End Function

    ''' <summary>
    ''' Trims the value, turns null or empty into DBNull for SQL parameters, and truncates longer
    ''' text: "  abcd  " with maxLength 2 gives "ab".
    ''' </summary>
    Private Function Limit(value As String, maxLength As Integer) As Object
        Dim text = If(value, "").Trim()
        If text = "" Then Return DBNull.Value
        Return If(text.Length > maxLength, text.Substring(0, maxLength), text)
    End Function

End Module
