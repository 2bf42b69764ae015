' Makes compressed SQL Server backups of a branch database on the server machine and copies them
' to a head-office shared folder. RunBranchBackupCycle is the entry point. It checks that the
' database is an external branch, that a share is configured and that SQL Server runs on this PC,
' and it takes a SQL application lock. Next, DecideBackupKind picks a full, differential or no
' backup and TakeBackup writes and gzips it. UploadPendingBackups then copies every unuploaded
' file and prunes old files at head office. dbo.BranchBackupLog is the shared state: rows are
' inserted when a backup is made and stamped with UploadedAt once copied.
Imports System.Data.SqlClient
Imports System.IO
Imports System.IO.Compression

Public Module BranchBackupHelper

    ''' <summary>
    ''' Snapshot for display. The last-upload times come from UploadedAt, not CreatedAt, so a backup
    ''' made but not yet copied does not count here.
    ''' </summary>
    Public Class BranchBackupStatus
        Public Property HqShare As String = ""
        Public Property LastFullUploadedAt As Date?
        Public Property LastDiffUploadedAt As Date?
        Public Property PendingUploads As Integer
        Public Property LastError As String = ""
        Public Property RunsOnThisPc As Boolean
    End Class

    ' متى نعمل نسخة كاملة جديدة ومتى يكفي الفرق (Differential)
    Private Const FullEveryHours As Integer = 20
    ''' <summary>
    ''' These hour thresholds are compared against CreatedAt of logged backups in DecideBackupKind.
    ''' </summary>
    Private Const DiffEveryHours As Integer = 2
    ''' <summary>
    ''' Retention counts applied only to full backups in the head-office folder; differentials are
    ''' pruned by timestamp instead.
    ''' </summary>
    Private Const KeepDailyFulls As Integer = 7
    Private Const KeepWeeklyFulls As Integer = 4

    ''' <summary>
    ''' Guards against overlapping cycles within this process; the SQL application lock covers other
    ''' processes.
    ''' </summary>
    Private _running As Boolean
    Private ReadOnly _runLock As New Object()

    ' ==========================================================
    ' تجهيز الجداول على مخزن الفرع
    ' ==========================================================
    Public Function EnsureBranchBackupSchema(ByVal connectionString As String) As Boolean
        ' The branch sync schema must exist first, because the added column lives on
        ' dbo.SyncClientProfile.
        If Not BranchSyncHelper.EnsureBranchSyncSchema(connectionString) Then Return False
        Try
            Using cn As New SqlConnection(connectionString)
                cn.Open()
                ' Both statements are guarded by existence checks, so running this on every call
                ' is harmless once the schema exists.
                Using cmd As New SqlCommand("
IF COL_LENGTH('dbo.SyncClientProfile', 'HqBackupShare') IS NULL
    ALTER TABLE dbo.SyncClientProfile ADD HqBackupShare NVARCHAR(400) NULL;

IF OBJECT_ID(N'dbo.BranchBackupLog', N'U') IS NULL
    CREATE TABLE dbo.BranchBackupLog
    (
        BackupID INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
        Kind CHAR(1) NOT NULL,              -- F = full, D = differential
        LocalPath NVARCHAR(400) NOT NULL,
        SizeBytes BIGINT NOT NULL CONSTRAINT DF_BranchBackupLog_Size DEFAULT(0),
        CreatedAt DATETIME NOT NULL CONSTRAINT DF_BranchBackupLog_CreatedAt DEFAULT(GETDATE()),
        UploadedAt DATETIME NULL,
        HqPath NVARCHAR(400) NULL,
        LastError NVARCHAR(1000) NULL
    );", cn)
                    cmd.ExecuteNonQuery()
                End Using
            End Using
            Return True
        Catch
            ' Any failure, including a connection error, is reported as False rather than thrown;
            ' callers treat False as "do nothing".
            Return False
        End Try
    End Function

    Public Function GetHqBackupShare(ByVal connectionString As String) As String
        If Not EnsureBranchBackupSchema(connectionString) Then Return ""
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' ISNULL around the subquery yields an empty string both when the column is NULL and
            ' when profile row 1 does not exist.
            Using cmd As New SqlCommand("SELECT ISNULL((SELECT HqBackupShare FROM dbo.SyncClientProfile WHERE ProfileID = 1), N'')", cn)
                Return Convert.ToString(cmd.ExecuteScalar()).Trim()
            End Using
        End Using
    End Function

    Public Sub SetHqBackupShare(ByVal connectionString As String, ByVal share As String)
        If Not EnsureBranchBackupSchema(connectionString) Then
            Throw New InvalidOperationException("تعذر تجهيز جداول النسخ الاحتياطي.")
        End If
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' Only profile row 1 is updated; if that row is absent nothing is stored and no error
            ' is raised.
            Using cmd As New SqlCommand("UPDATE dbo.SyncClientProfile SET HqBackupShare = @Share, UpdatedAt = GETDATE() WHERE ProfileID = 1", cn)
                ' A blank or whitespace share is stored as NULL, which GetHqBackupShare reads back
                ' as "" and the cycle treats as "no share".
                cmd.Parameters.AddWithValue("@Share", If(String.IsNullOrWhiteSpace(share), DirectCast(DBNull.Value, Object), share.Trim()))
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>يتأكد إن الفولدر المشترك مكتوب ومفتوح. يرجّع رسالة الخطأ أو فاضي.</summary>
    Public Function TestHqBackupShare(ByVal share As String) As String
        Try
            If String.IsNullOrWhiteSpace(share) Then Return "اكتب مسار الفولدر المشترك عند الإدارة."
            ' Creates the folder if needed, then writes and deletes a uniquely named probe file,
            ' so success proves create, write and delete rights.
            Directory.CreateDirectory(share)
            Dim probe As String = Path.Combine(share, "torrevel_test_" & Guid.NewGuid().ToString("N") & ".tmp")
            File.WriteAllText(probe, "ok")
            File.Delete(probe)
            Return ""
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    Public Function GetBranchBackupStatus(ByVal connectionString As String) As BranchBackupStatus
        Dim st As New BranchBackupStatus()
        ' On schema failure the caller gets a default status: empty share, no dates, zero pending.
        If Not EnsureBranchBackupSchema(connectionString) Then Return st
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            st.RunsOnThisPc = IsSqlServerOnThisPc(cn)
            Using cmd As New SqlCommand("
SELECT
    ISNULL((SELECT HqBackupShare FROM dbo.SyncClientProfile WHERE ProfileID = 1), N'') AS HqShare,
    (SELECT MAX(UploadedAt) FROM dbo.BranchBackupLog WHERE Kind = 'F') AS LastFull,
    (SELECT MAX(UploadedAt) FROM dbo.BranchBackupLog WHERE Kind = 'D') AS LastDiff,
    (SELECT COUNT(*) FROM dbo.BranchBackupLog WHERE UploadedAt IS NULL) AS Pending,
    (SELECT TOP 1 LastError FROM dbo.BranchBackupLog WHERE UploadedAt IS NULL AND LastError IS NOT NULL ORDER BY BackupID DESC) AS LastError", cn)
                Using r = cmd.ExecuteReader()
                    If r.Read() Then
                        st.HqShare = Convert.ToString(r("HqShare")).Trim()
                        If Not r("LastFull") Is DBNull.Value Then st.LastFullUploadedAt = Convert.ToDateTime(r("LastFull"))
                        If Not r("LastDiff") Is DBNull.Value Then st.LastDiffUploadedAt = Convert.ToDateTime(r("LastDiff"))
                        st.PendingUploads = Convert.ToInt32(r("Pending"))
                        st.LastError = If(r("LastError") Is DBNull.Value, "", r("LastError").ToString())
                    End If
                End Using
            End Using
        End Using
        Return st
    End Function

    ' ==========================================================
    ' الدورة اللي السيرفر بينفذها
    ' ==========================================================
    Public Sub RunBranchBackupCycle(ByVal connectionString As String)
        SyncLock _runLock
            ' A second caller that arrives while a cycle runs returns at once without touching
            ' _running, so the running cycle still owns the reset in the Finally.
            If _running Then Return
            _running = True
        End SyncLock
        Try
            If Not BranchSyncHelper.IsCurrentDatabaseExternalBranch(connectionString) Then Return
            If Not EnsureBranchBackupSchema(connectionString) Then Return
            Dim hqShare = GetHqBackupShare(connectionString)
            If hqShare = "" Then Return ' مفيش فولدر عند الإدارة للفرع ده، نسكت

            Using cn As New SqlConnection(connectionString)
                cn.Open()

                ' النسخة بتتعمل على ديسك السيرفر؛ لازم الجهاز ده يبقى هو اللي فيه مخزن الفرع
                If Not IsSqlServerOnThisPc(cn) Then Return

                ' قفل من عند SQL Server (اتوماتيك لما السيشن تموت) يمنع تشغيلين بالتوازي
                Using lockCmd As New SqlCommand("DECLARE @r INT; EXEC @r = sp_getapplock @Resource=N'TorreVelBranchBackup', @LockMode=N'Exclusive', @LockOwner=N'Session', @LockTimeout=0; SELECT @r;", cn)
                    Dim lockResult As Integer = Convert.ToInt32(lockCmd.ExecuteScalar())
                    ' sp_getapplock returns a negative code when the lock is not granted. With a
                    ' zero timeout, another session holding it makes this cycle quit immediately.
                    ' The session-owned lock is freed when the connection is disposed.
                    If lockResult < 0 Then Return
                End Using

                Dim kind As Char = DecideBackupKind(cn)
                Try
                    If kind <> Chr(0) Then TakeBackup(cn, kind)
                Finally
                    ' Runs even if TakeBackup throws, so earlier pending files are still retried.
                    ' The backup exception then continues to propagate after the upload.
                    UploadPendingBackups(cn, hqShare, GetBranchFolderName(connectionString))
                End Try
            End Using
        Finally
            SyncLock _runLock
                _running = False
            End SyncLock
        End Try
    End Sub

    ''' <summary>لازم نؤكد إن نفس الـ Connection String شغال على مكينة السيرفر نفسه عشان نعمل BACKUP محلي ونقرأه.</summary>
    Private Function IsSqlServerOnThisPc(ByVal cn As SqlConnection) As Boolean
        Using cmd As New SqlCommand("SELECT CAST(SERVERPROPERTY('MachineName') AS NVARCHAR(256))", cn)
            Dim serverMachine As String = Convert.ToString(cmd.ExecuteScalar()).Trim()
            ' Compares the SQL Server host name with this process's machine, case-insensitively.
            ' BACKUP writes to the server's disk while compression and copying read it locally, so
            ' both must be the same machine.
            Return String.Equals(serverMachine, Environment.MachineName, StringComparison.OrdinalIgnoreCase)
        End Using
    End Function

    Private Function DecideBackupKind(ByVal cn As SqlConnection) As Char
        Dim lastFull As Date? = Nothing
        Dim lastAny As Date? = Nothing
        Using cmd As New SqlCommand("SELECT (SELECT MAX(CreatedAt) FROM dbo.BranchBackupLog WHERE Kind = 'F'), (SELECT MAX(CreatedAt) FROM dbo.BranchBackupLog)", cn)
            Using r = cmd.ExecuteReader()
                If r.Read() Then
                    If Not r(0) Is DBNull.Value Then lastFull = Convert.ToDateTime(r(0))
                    If Not r(1) Is DBNull.Value Then lastAny = Convert.ToDateTime(r(1))
                End If
            End Using
        End Using
        ' Full wins first. With the last full 21 hours old, "F" is returned; if it is 10 hours old
        ' but the newest backup of any kind is 3 hours old, "D" follows. If anything was made 1
        ' hour ago, Chr(0) means skip. A fresh full also resets the differential timer, because
        ' lastAny includes fulls.
        If Not lastFull.HasValue OrElse (Date.Now - lastFull.Value).TotalHours >= FullEveryHours Then Return "F"c
        If Not lastAny.HasValue OrElse (Date.Now - lastAny.Value).TotalHours >= DiffEveryHours Then Return "D"c
        Return Chr(0)
    End Function

    Private Function GetLocalBackupFolder() As String
        Return Path.Combine(BranchDatabaseProvisionHelper.SystemDriveRoot(), "TorreVelBranchBackup")
    End Function

    Private Sub TakeBackup(ByVal cn As SqlConnection, ByVal kind As Char)
        Dim dbName As String = cn.Database
        Dim folder = GetLocalBackupFolder()
        Dim stamp As String = Date.Now.ToString("yyyyMMdd_HHmmss")
        ' The name follows {db}_{F|D}_{yyyyMMdd_HHmmss}.bak, which ExtractStamp and the retention
        ' file patterns rely on.
        Dim bakPath As String = Path.Combine(folder, dbName & "_" & kind & "_" & stamp & ".bak")
        Using mkdir As New SqlCommand("EXEC master.dbo.xp_create_subdir @Folder", cn)
            mkdir.Parameters.AddWithValue("@Folder", folder)
            Try
                mkdir.ExecuteNonQuery()
            Catch
                ' Falls back to creating the folder from .NET, which reaches the same disk because
                ' the machine check already passed.
                Directory.CreateDirectory(folder)
            End Try
        End Using

        ' INIT, FORMAT and SKIP make each file a fresh single backup, overwriting any same-named
        ' file instead of appending to it.
        Dim withClause As String = If(kind = "D"c, "WITH DIFFERENTIAL, INIT, FORMAT, SKIP", "WITH INIT, FORMAT, SKIP")
        ' The database name cannot be a parameter, so it is bracket-quoted with any "]" doubled.
        Using bak As New SqlCommand("BACKUP DATABASE [" & dbName.Replace("]", "]]") & "] TO DISK = @Path " & withClause & ";", cn)
            ' Zero removes the command timeout, since large backups can exceed the default.
            bak.CommandTimeout = 0
            bak.Parameters.AddWithValue("@Path", bakPath)
            bak.ExecuteNonQuery()
        End Using

        Dim gzPath As String = bakPath & ".gz"
        Using src As FileStream = File.OpenRead(bakPath), dst As FileStream = File.Create(gzPath)
            Using gz As New GZipStream(dst, CompressionLevel.Optimal)
                src.CopyTo(gz)
            End Using
        End Using
        ' The uncompressed .bak is removed once the .gz is fully written and closed.
        File.Delete(bakPath)

        ' The log row is written only after compression succeeds, so a failed backup leaves no
        ' pending entry.
        Using ins As New SqlCommand("INSERT INTO dbo.BranchBackupLog (Kind, LocalPath, SizeBytes) VALUES (@Kind, @Path, @Size)", cn)
            ins.Parameters.AddWithValue("@Kind", kind.ToString())
            ins.Parameters.AddWithValue("@Path", gzPath)
            ins.Parameters.AddWithValue("@Size", New FileInfo(gzPath).Length)
            ins.ExecuteNonQuery()
        End Using
    End Sub

    Private Sub UploadPendingBackups(ByVal cn As SqlConnection, ByVal share As String, ByVal branchFolderName As String)
        Dim pending As New List(Of Tuple(Of Integer, String))()
        ' Processed oldest first by BackupID, so head office receives fulls before the
        ' differentials that depend on them.
        Using sel As New SqlCommand("SELECT BackupID, LocalPath FROM dbo.BranchBackupLog WHERE UploadedAt IS NULL ORDER BY BackupID", cn)
            Using r = sel.ExecuteReader()
                While r.Read()
                    pending.Add(Tuple.Create(Convert.ToInt32(r(0)), Convert.ToString(r(1))))
                End While
            End Using
        End Using
        If pending.Count = 0 Then Exit Sub

        Dim targetFolder As String = Path.Combine(share, branchFolderName)
        Dim uploadedAny As Boolean = False
        For Each item In pending
            Dim backupId As Integer = item.Item1
            Dim localPath As String = item.Item2
            Try
                ' A missing local file gets an error recorded and is skipped. Its row stays
                ' pending, and the loop moves on to later files.
                If Not File.Exists(localPath) Then
                    SetBackupError(cn, backupId, "الملف المحلي غير موجود.")
                    Continue For
                End If
                Directory.CreateDirectory(targetFolder)
                Dim destPath As String = Path.Combine(targetFolder, Path.GetFileName(localPath))
                Dim tempDest As String = destPath & ".part"
                ' Copying to a .part name and then renaming means the final name at head office
                ' only ever appears for a complete file.
                File.Copy(localPath, tempDest, True)
                If File.Exists(destPath) Then File.Delete(destPath)
                File.Move(tempDest, destPath)

                Using upd As New SqlCommand("UPDATE dbo.BranchBackupLog SET UploadedAt = GETDATE(), HqPath = @HqPath, LastError = NULL WHERE BackupID = @ID", cn)
                    upd.Parameters.AddWithValue("@HqPath", destPath)
                    upd.Parameters.AddWithValue("@ID", backupId)
                    upd.ExecuteNonQuery()
                End Using
                ' The local copy is deleted only after the log row records the upload.
                File.Delete(localPath)
                uploadedAny = True
            Catch ex As Exception
                SetBackupError(cn, backupId, ex.Message)
                ' The first copy failure stops the loop, leaving this and later rows pending in
                ' order for the next cycle.
                Exit For
            End Try
        Next

        If uploadedAny Then ApplyHqRetention(targetFolder)
    End Sub

    Private Sub SetBackupError(ByVal cn As SqlConnection, ByVal backupId As Integer, ByVal message As String)
        Using cmd As New SqlCommand("UPDATE dbo.BranchBackupLog SET LastError = @Error WHERE BackupID = @ID", cn)
            ' Null becomes "" and the text is cut to 1000 characters to fit the LastError column.
            cmd.Parameters.AddWithValue("@Error", If(message, "").Substring(0, Math.Min(If(message, "").Length, 1000)))
            cmd.Parameters.AddWithValue("@ID", backupId)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>نمسح القديم من فولدر الإدارة عشان المساحة متبقاش لا نهائية.</summary>
    Private Sub ApplyHqRetention(ByVal targetFolder As String)
        Try
            ' Sorting by name descending is newest first when files share the same database
            ' prefix, because the stamp is fixed-width digits.
            Dim fulls = New DirectoryInfo(targetFolder).GetFiles("*_F_*.bak.gz").OrderByDescending(Function(f) f.Name).ToList()
            Dim diffs = New DirectoryInfo(targetFolder).GetFiles("*_D_*.bak.gz").ToList()
            ' With no full backups present nothing is pruned, so differentials are kept too.
            If fulls.Count = 0 Then Exit Sub

            Dim keep As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

            ' آخر 7 كاملة
            For Each f In fulls.Take(KeepDailyFulls)
                keep.Add(f.Name)
            Next

            ' آخر كاملة من كل أسبوع لحد 4 أسابيع
            Dim weeks As New HashSet(Of String)()
            For Each f In fulls
                ' Weeks start on Saturday and are keyed by that Saturday's date from LastWriteTime. Iterating
                ' newest first makes the first file seen per week that week's newest.
                Dim key As String = f.LastWriteTime.Date.AddDays(-((CInt(f.LastWriteTime.DayOfWeek) + 1) Mod 7)).ToString("yyyyMMdd")
                ' Only the first KeepWeeklyFulls distinct weeks contribute. HashSet.Add returns
                ' False for a week already seen, so each week keeps only its newest full.
                If weeks.Count < KeepWeeklyFulls AndAlso weeks.Add(key) Then keep.Add(f.Name)
            Next

            For Each f In fulls
                ' A full is deleted only if it is in neither the newest-seven set nor the weekly
                ' set.
                If Not keep.Contains(f.Name) Then f.Delete()
            Next

            ' نمسح أي Differential اسمها أقدم من أحدث Full
            Dim newestFull As String = fulls(0).Name
            Dim cutoff As String = ExtractStamp(newestFull)
            For Each d In diffs
                ' Ordinal comparison of fixed-width stamps orders them by time. A differential
                ' older than the newest full is not needed to restore from that full.
                If String.CompareOrdinal(ExtractStamp(d.Name), cutoff) < 0 Then d.Delete()
            Next
        Catch
        End Try
    End Sub

    Private Function ExtractStamp(ByVal fileName As String) As String
        ' الاسم الشكل: {DB}_{F|D}_{yyyyMMdd_HHmmss}.bak.gz
        Dim core As String = fileName.Replace(".bak.gz", "")
        If core.Length < 15 Then Return ""
        ' The stamp yyyyMMdd_HHmmss is exactly 15 characters, so the last 15 characters of
        ' "{db}_F_{stamp}" are the stamp itself. Shorter names yield "".
        Return core.Substring(core.Length - 15)
    End Function

    Private Function GetBranchFolderName(ByVal connectionString As String) As String
        Dim profile = BranchSyncHelper.GetSyncClientProfile(connectionString)
        Dim name As String = If(profile?.BranchWarehouseName, "").Trim()
        Dim invalid As Char() = Path.GetInvalidFileNameChars()
        For Each ch In invalid
            name = name.Replace(ch, "_"c)
        Next
        ' For example, ID 3 with name "North/East" gives "Branch_3_North_East". With no profile,
        ' the folder is "Branch_0".
        Return "Branch_" & If(profile Is Nothing, 0, profile.BranchWarehouseID).ToString() & If(name = "", "", "_" & name)
    End Function

End Module
