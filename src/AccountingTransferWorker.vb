' Runs a poster that turns eligible finance movements and closed POS shifts into accounting
' journals. EnsureTransferWorkerSchema creates the single control row, the per-source attempt
' tables and an audit table. SetTransferWorkerEnabled switches the control row and logs the
' change. When enabled, RunTransferWorker refreshes the finance mappings and takes a session app
' lock so only one run proceeds. It then posts up to 50 pending items through
' AccountingTransferHelper.PostAccountingTransfer, recording each outcome in an attempt table and
' a run summary in the control row.
Imports System.Data.SqlClient

Public Module AccountingTransferWorker
    Public Sub EnsureTransferWorkerSchema(cs As String)
        Using con As New SqlConnection(cs)
            con.Open()
            Using tx = con.BeginTransaction()
                ' Every CREATE is guarded by OBJECT_ID, so a rerun creates only what is missing.
                ' CHECK(ID=1) limits AccountingTransferWorker to one row, seeded as disabled.
                ' AccountingJournal must already exist because both attempt tables reference it.
                Using cmd As New SqlCommand("DECLARE @r int; EXEC @r=sp_getapplock @Resource=N'AccountingTransferWorkerSchema',@LockMode='Exclusive',@LockOwner='Transaction',@LockTimeout=3000; IF @r<0 RAISERROR('Schema lock failed',16,1);" & vbLf &
                                           "IF OBJECT_ID('dbo.AccountingTransferWorker','U') IS NULL" & vbLf &
                                           "BEGIN" & vbLf &
                                           "CREATE TABLE dbo.AccountingTransferWorker(ID int PRIMARY KEY CHECK(ID=1),Enabled bit NOT NULL,ChangedBy nvarchar(150) NULL,ChangedAt datetime NULL,LastRun datetime NULL,LastResult nvarchar(1000) NULL);" & vbLf &
                                           "INSERT dbo.AccountingTransferWorker(ID,Enabled) VALUES(1,0);" & vbLf &
                                           "END;" & vbLf &
                                           "IF OBJECT_ID('dbo.AccountingTransferAttempt','U') IS NULL" & vbLf &
                                           "CREATE TABLE dbo.AccountingTransferAttempt(MovementID int PRIMARY KEY,LastAttempt datetime NOT NULL,Result nvarchar(1000) NOT NULL,JournalID int NULL REFERENCES dbo.AccountingJournal(JournalID));" & vbLf &
                                           "IF OBJECT_ID('dbo.AccountingShiftAttempt','U') IS NULL" & vbLf &
                                           "CREATE TABLE dbo.AccountingShiftAttempt(MovementID int PRIMARY KEY,LastAttempt datetime NOT NULL,Result nvarchar(1000) NOT NULL,JournalID int NULL REFERENCES dbo.AccountingJournal(JournalID));" & vbLf &
                                           "IF OBJECT_ID('dbo.AccountingTransferWorkerAudit','U') IS NULL" & vbLf &
                                           "CREATE TABLE dbo.AccountingTransferWorkerAudit(AuditID int IDENTITY PRIMARY KEY,Enabled bit NOT NULL,ChangedBy nvarchar(150) NOT NULL,ChangedAt datetime NOT NULL DEFAULT(GETDATE()));", con, tx)
                    cmd.ExecuteNonQuery()
                End Using
                tx.Commit()
            End Using
        End Using
    End Sub
    Public Sub SetTransferWorkerEnabled(cs As String, enabled As Boolean, user As String)
        Using con As New SqlConnection(cs)
            con.Open()
            Using tx = con.BeginTransaction(IsolationLevel.Serializable)
                Using cmd As New SqlCommand("SELECT COUNT(*) FROM dbo.AccountingCutover WHERE ID=1", con, tx)
                    ' Because of AndAlso, the cutover and map counts are queried only when
                    ' enabling, so disabling never fails these checks.
                    If enabled AndAlso CInt(cmd.ExecuteScalar()) <> 1 Then Throw New ApplicationException("احفظ تاريخ البداية أولًا.")
                    cmd.CommandText = "SELECT COUNT(*) FROM dbo.AccountingFinanceMap"
                    If enabled AndAlso CInt(cmd.ExecuteScalar()) < 2 Then Throw New ApplicationException("اربط حسابين ماليين على الأقل قبل تشغيل الترحيل.")
                    ' The control-row update and the audit insert run in one batch inside the
                    ' transaction, so they commit together.
                    cmd.CommandText = "UPDATE dbo.AccountingTransferWorker SET Enabled=@enabled,ChangedBy=@user,ChangedAt=GETDATE() WHERE ID=1;" & vbLf & "INSERT dbo.AccountingTransferWorkerAudit(Enabled,ChangedBy) VALUES(@enabled,@user);"
                    cmd.Parameters.AddWithValue("@enabled", enabled)
                    cmd.Parameters.AddWithValue("@user", user)
                    cmd.ExecuteNonQuery()
                End Using
                tx.Commit()
            End Using
        End Using
    End Sub
    Public Function RunTransferWorker(cs As String) As Integer
        Dim posted As Integer = 0
        Using con As New SqlConnection(cs)
            con.Open()
            Using setupCmd As New SqlCommand("SELECT OBJECT_ID('dbo.AccountingTransferWorker','U')", con)
                ' OBJECT_ID gives NULL until EnsureTransferWorkerSchema has created the control
                ' table, and the run does nothing until then.
                If IsDBNull(setupCmd.ExecuteScalar()) Then Return 0
                ' Mapping runs on its own connection and transaction before the Enabled check. It
                ' therefore happens on every call, even while posting is off, and its exceptions
                ' escape this method.
                AccountingAutoMapHelper.EnsureAutomaticFinanceMaps(cs)
                setupCmd.CommandText = "SELECT Enabled FROM dbo.AccountingTransferWorker WHERE ID=1"
                If Not Convert.ToBoolean(setupCmd.ExecuteScalar()) Then Return 0
                ' The lock is owned by the session because no transaction spans the run.
                ' @LockTimeout=0 makes a concurrent caller receive a negative code and return 0 at
                ' once. The Finally block releases the lock.
                setupCmd.CommandText = "DECLARE @r int; EXEC @r=sp_getapplock @Resource=N'AccountingTransferWorker',@LockMode='Exclusive',@LockOwner='Session',@LockTimeout=0; SELECT @r;"
                If CInt(setupCmd.ExecuteScalar()) < 0 Then Return 0
                Try
                    setupCmd.CommandText = "SELECT CASE WHEN OBJECT_ID('dbo.PosShift','U') IS NOT NULL AND OBJECT_ID('dbo.AccountingShiftAttempt','U') IS NOT NULL THEN 1 ELSE 0 END"
                    Dim shiftEnabled As Boolean = CInt(setupCmd.ExecuteScalar()) = 1
                    ' SET LOCK_TIMEOUT stays in force for the rest of this session, including the
                    ' attempt writes. Items qualify when they are dated on or after the cutover
                    ' start, have no AccountingSourcePosting row and have no attempt in the last
                    ' five minutes. Without a cutover row ID=1 the CROSS JOIN yields nothing. NULL
                    ' LastAttempt sorts first, so never-tried items come before retries, oldest
                    ' first.
                    setupCmd.CommandText = "SET LOCK_TIMEOUT 3000; SET DEADLOCK_PRIORITY LOW;" & vbLf &
                        "SELECT TOP(50) * FROM (" &
                        "SELECT fm.MovementID,CAST(0 AS bit) AS IsShift,a.LastAttempt FROM dbo.FinanceMovement fm" & vbLf &
                        "CROSS JOIN dbo.AccountingCutover c" & vbLf &
                        "LEFT JOIN dbo.AccountingSourcePosting p ON p.SourceKind='MOVEMENT' AND p.SourceID=fm.MovementID" & vbLf &
                        "LEFT JOIN dbo.AccountingTransferAttempt a ON a.MovementID=fm.MovementID" & vbLf &
                        "WHERE c.ID=1 AND fm.MovementDate>=c.StartDate AND p.SourceID IS NULL" & vbLf &
                        "AND fm.FromTypeKey IN('SAFE','POS_POINT','BANK','EWALLET') AND fm.ToTypeKey IN('SAFE','POS_POINT','BANK','EWALLET')" & vbLf &
                        "AND (a.LastAttempt IS NULL OR a.LastAttempt<DATEADD(MINUTE,-5,GETDATE()))" & vbLf &
                        If(shiftEnabled, " UNION ALL SELECT ps.ShiftID,CAST(1 AS bit),a.LastAttempt FROM dbo.PosShift ps CROSS JOIN dbo.AccountingCutover c" & vbLf &
                        "LEFT JOIN dbo.AccountingSourcePosting p ON p.SourceKind='SHIFT' AND p.SourceID=ps.ShiftID" & vbLf &
                        "LEFT JOIN dbo.AccountingShiftAttempt a ON a.MovementID=ps.ShiftID" & vbLf &
                        "WHERE c.ID=1 AND ps.Status=1 AND ps.ClosedAt>=c.StartDate AND (ps.TransferAmount>0 OR ISNULL(ps.DifferenceAmount,0)<>0) AND p.SourceID IS NULL" & vbLf &
                        "AND (a.LastAttempt IS NULL OR a.LastAttempt<DATEADD(MINUTE,-5,GETDATE()))", "") &
                        ") pending ORDER BY LastAttempt,MovementID,IsShift;"
                    Dim pending As New DataTable()
                    Using ad As New SqlDataAdapter(setupCmd) : ad.Fill(pending) : End Using

                    Dim unresolved As Integer = 0
                    Dim firstAttempt As DateTime = DateTime.UtcNow
                    For Each row As DataRow In pending.Rows
                        ' Caps the loop at about 20 seconds. Items left over wait for a later call
                        ' and are counted neither as posted nor as unresolved.
                        If (DateTime.UtcNow - firstAttempt).TotalSeconds >= 20 Then Exit For
                        setupCmd.CommandText = "SELECT Enabled FROM dbo.AccountingTransferWorker WHERE ID=1"
                        ' Enabled is re-read before each item, so switching the worker off stops
                        ' the loop after the current posting.
                        If Not Convert.ToBoolean(setupCmd.ExecuteScalar()) Then Exit For
                        Dim movementID As Integer = CInt(row("MovementID"))
                        Dim journalID As Integer = 0
                        Dim result As String
                        Try
                            ' Exceptions are caught per item, so one failure does not stop the
                            ' loop, and its message becomes the stored result.
                            journalID = AccountingTransferHelper.PostAccountingTransfer(cs, movementID, "AUTO-ACCOUNTING", CBool(row("IsShift")))
                            posted += 1
                            result = "تم الترحيل"
                        Catch ex As Exception
                            unresolved += 1
                            result = ex.Message
                        End Try
                        setupCmd.Parameters.Clear()
                        setupCmd.Parameters.AddWithValue("@id", movementID)
                        ' Results are cut to 1000 characters to fit the Result column, and a
                        ' journalID of 0 is stored as NULL.
                        setupCmd.Parameters.AddWithValue("@result", If(result.Length > 1000, result.Substring(0, 1000), result))
                        setupCmd.Parameters.AddWithValue("@journal", If(journalID > 0, CType(journalID, Object), DBNull.Value))
                        ' Updating first and inserting only if no row changed keeps one attempt
                        ' row per source ID. Its LastAttempt drives the five-minute retry filter
                        ' in the pending query.
                        setupCmd.CommandText = "UPDATE dbo.AccountingTransferAttempt SET LastAttempt=GETDATE(),Result=@result,JournalID=@journal WHERE MovementID=@id;" & vbLf & "IF @@ROWCOUNT=0 INSERT dbo.AccountingTransferAttempt(MovementID,LastAttempt,Result,JournalID) VALUES(@id,GETDATE(),@result,@journal);"
                        ' Shift outcomes go to AccountingShiftAttempt, whose MovementID column
                        ' holds the ShiftID, matching the join in the shift branch of the query.
                        If CBool(row("IsShift")) Then setupCmd.CommandText = setupCmd.CommandText.Replace("AccountingTransferAttempt", "AccountingShiftAttempt")
                        setupCmd.ExecuteNonQuery()
                    Next
                    setupCmd.Parameters.Clear()
                    setupCmd.Parameters.AddWithValue("@result", "تم ترحيل " & posted.ToString() & "؛ تحتاج معالجة " & unresolved.ToString())
                    setupCmd.CommandText = "UPDATE dbo.AccountingTransferWorker SET LastRun=GETDATE(),LastResult=@result WHERE ID=1"
                    setupCmd.ExecuteNonQuery()
                Catch ex As Exception
                    setupCmd.Parameters.Clear()
                    ' The message is cut to 900 characters so that, with the prefix, it fits
                    ' LastResult's 1000.
                    setupCmd.Parameters.AddWithValue("@result", "تعذر تشغيل المعالجة: " & ex.Message.Substring(0, Math.Min(900, ex.Message.Length)))
                    setupCmd.CommandText = "UPDATE dbo.AccountingTransferWorker SET LastRun=GETDATE(),LastResult=@result WHERE ID=1"
                    setupCmd.ExecuteNonQuery()
                Finally
                    setupCmd.Parameters.Clear()
                    ' Runs even after a failure. Otherwise the lock would stay held by this
                    ' session and later calls would keep returning 0.
                    setupCmd.CommandText = "EXEC sp_releaseapplock @Resource=N'AccountingTransferWorker',@LockOwner='Session'"
                    setupCmd.ExecuteNonQuery()
                End Try
            End Using
        End Using
        Return posted
    End Function
End Module
