' Runs SQL Server database backups, either from a one-minute polling timer or on demand, and
' prunes older backup files afterwards. The timer only checks whether the stored next-run time has
' passed. AppRuntimeSettings holds the enabled flag, next-run time, target folder, keep count and
' last-run results, and each run writes them back. Because BACKUP DATABASE executes on the server,
' the file goes first to a folder the server can reach, tried from a list of candidates, and is
' copied to the chosen folder when the server is this machine. The _isBackupInProgress flag,
' guarded by _syncRoot, lets only one run proceed at a time.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Text.RegularExpressions

Public Module AutoBackupSchedulerHelper

    ''' <summary>
    ''' Created lazily by whichever of InitializeAutoBackupScheduler or RefreshAutoBackupScheduler
    ''' runs first, and only once, because both check for Nothing under _syncRoot.
    ''' </summary>
    Private _timer As Timer
    ''' <summary>
    ''' True while a manual or scheduled backup is running; it is read and written only inside
    ''' SyncLock _syncRoot, so an overlapping tick or manual run sees it.
    ''' </summary>
    Private _isBackupInProgress As Boolean
    Private ReadOnly _syncRoot As New Object()

    ''' <summary>
    ''' Creates the timer and wires its Tick handler, then applies the current settings through
    ''' RefreshAutoBackupScheduler.
    ''' </summary>
    Public Sub InitializeAutoBackupScheduler()
        SyncLock _syncRoot
            If _timer Is Nothing Then
                _timer = New Timer With {.Interval = 60000}
                AddHandler _timer.Tick, AddressOf AutoBackupTimer_Tick
            End If
        End SyncLock

        RefreshAutoBackupScheduler()
    End Sub

    ''' <summary>
    ''' Starts or stops the polling timer to match the enabled setting. When backups are disabled,
    ''' the stored next-run time is cleared, so enabling them later computes a fresh time from now
    ''' instead of acting on an old past time.
    ''' </summary>
    Public Sub RefreshAutoBackupScheduler()
        SyncLock _syncRoot
            If _timer Is Nothing Then
                _timer = New Timer With {.Interval = 60000}
                AddHandler _timer.Tick, AddressOf AutoBackupTimer_Tick
            End If
        End SyncLock

        If Not AppRuntimeSettings.GetAutoBackupEnabled() Then
            AppRuntimeSettings.SetAutoBackupNextRunAt(Nothing)
            _timer.Stop()
            Return
        End If

        ' An existing schedule is kept; only a missing next-run time is filled in, counted from
        ' now.
        If Not AppRuntimeSettings.GetAutoBackupNextRunAt().HasValue Then
            AppRuntimeSettings.SetAutoBackupNextRunAt(AppRuntimeSettings.CalculateAutoBackupNextRun(DateTime.Now))
        End If

        _timer.Start()
    End Sub

    ''' <summary>
    ''' Manual entry point: it skips the due-time check and the 10-minute rescheduling on failure,
    ''' and returns the produced file path and any error text through the ByRef arguments.
    ''' </summary>
    Public Function RunAutoBackupNow(ByRef backupFilePath As String, ByRef errorMessage As String) As Boolean
        Return ExecuteBackupCore(True, backupFilePath, errorMessage)
    End Function

    ''' <summary>
    ''' Fires every minute; the run itself decides whether a backup is due, and the outputs are
    ''' discarded because the outcome is persisted through AppRuntimeSettings.
    ''' </summary>
    Private Sub AutoBackupTimer_Tick(sender As Object, e As EventArgs)
        Dim ignoredPath As String = ""
        Dim ignoredError As String = ""
        ExecuteBackupCore(False, ignoredPath, ignoredError)
    End Sub

    ''' <summary>
    ''' Shared body of manual and scheduled runs; it returns True only after a usable backup file
    ''' exists and the last-run time, last path and next-run time have been saved. A scheduled run
    ''' that fails is pushed 10 minutes ahead, so a failing setup retries every 10 minutes rather
    ''' than on every one-minute tick.
    ''' </summary>
    Private Function ExecuteBackupCore(isManualRun As Boolean, ByRef backupFilePath As String, ByRef errorMessage As String) As Boolean
        backupFilePath = ""
        errorMessage = ""

        ' The check and the set happen in one locked block, so two callers cannot both see False.
        ' Returning here skips the Finally below, which leaves the flag to the run already in
        ' progress.
        SyncLock _syncRoot
            If _isBackupInProgress Then
                errorMessage = "يوجد نسخ احتياطي قيد التنفيذ بالفعل."
                Return False
            End If
            _isBackupInProgress = True
        End SyncLock

        Try
            ' When backups are disabled or not yet due, a scheduled run exits quietly with no
            ' error text; most ticks end here.
            If Not isManualRun Then
                If Not AppRuntimeSettings.GetAutoBackupEnabled() Then
                    Return False
                End If

                Dim nextRunAt = AppRuntimeSettings.GetAutoBackupNextRunAt()
                If Not nextRunAt.HasValue Then
                    nextRunAt = AppRuntimeSettings.CalculateAutoBackupNextRun(DateTime.Now)
                    AppRuntimeSettings.SetAutoBackupNextRunAt(nextRunAt)
                End If

                ' This also covers CalculateAutoBackupNextRun returning no value, in which case
                ' nothing runs. Example: with the next run at 02:00, a tick at 01:59 returns
                ' False, and a tick at 02:00 or later proceeds.
                If Not nextRunAt.HasValue OrElse DateTime.Now < nextRunAt.Value Then
                    Return False
                End If
            End If

            Dim outputFolder = AppRuntimeSettings.GetAutoBackupFolder()
            If String.IsNullOrWhiteSpace(outputFolder) Then
                errorMessage = "الرجاء تحديد مكان حفظ النسخ الاحتياطي."
                If Not isManualRun Then
                    AppRuntimeSettings.SetAutoBackupNextRunAt(DateTime.Now.AddMinutes(10))
                End If
                Return False
            End If

            Dim serverBackupPath As String = ""
            ' serverBackupPath receives the path where the server actually wrote the backup, which
            ' can lie outside outputFolder.
            If Not ExecuteSafeAutoBackup(AppRuntimeSettings.GetConnectionStringSetting(), outputFolder, backupFilePath, errorMessage, serverBackupPath) Then
                If Not isManualRun Then
                    AppRuntimeSettings.SetAutoBackupNextRunAt(DateTime.Now.AddMinutes(10))
                End If
                Return False
            End If

            Dim keepCount = AppRuntimeSettings.GetAutoBackupKeepCount()
            ' A keep count of zero or less turns pruning off.
            If keepCount > 0 Then
                DeleteOldBackups(backupFilePath, keepCount)
                ' The server-side folder is pruned as well when it differs from the folder of the
                ' returned file. For a remote server, or a backup written straight into
                ' outputFolder, both paths share one folder, so pruning it once is enough.
                If serverBackupPath <> "" AndAlso Not String.Equals(Path.GetDirectoryName(serverBackupPath), Path.GetDirectoryName(backupFilePath), StringComparison.OrdinalIgnoreCase) Then
                    DeleteOldBackups(serverBackupPath, keepCount)
                End If
            End If

            Dim completedAt = DateTime.Now
            AppRuntimeSettings.SetAutoBackupLastRunAt(completedAt)
            AppRuntimeSettings.SetAutoBackupLastFilePath(backupFilePath)

            ' The enabled flag is read again because it may have been switched off during a long
            ' backup. The next run is counted from the completion time, not from the due time.
            If AppRuntimeSettings.GetAutoBackupEnabled() Then
                AppRuntimeSettings.SetAutoBackupNextRunAt(AppRuntimeSettings.CalculateAutoBackupNextRun(completedAt))
            Else
                AppRuntimeSettings.SetAutoBackupNextRunAt(Nothing)
            End If

            Return True
        Catch ex As Exception
            errorMessage = ex.Message
            If Not isManualRun Then
                AppRuntimeSettings.SetAutoBackupNextRunAt(DateTime.Now.AddMinutes(10))
            End If
            Return False
        Finally
            SyncLock _syncRoot
                _isBackupInProgress = False
            End SyncLock
        End Try
    End Function

    ''' <summary>
    ''' Runs BACKUP DATABASE on the server for the database named in the connection string, then
    ''' tries to make the file available in outputFolder. backupFilePath is set once a usable file
    ''' path is known, and serverBackupPathOut reports where the server wrote the file so the caller
    ''' can prune that folder too.
    ''' </summary>
    Private Function ExecuteSafeAutoBackup(connectionString As String, outputFolder As String,
                                           ByRef backupFilePath As String, ByRef errorMessage As String,
                                           ByRef serverBackupPathOut As String) As Boolean
        backupFilePath = ""
        errorMessage = ""
        serverBackupPathOut = ""

        Try
            Dim normalizedConnectionString = AppRuntimeSettings.NormalizeConnectionStringSetting(connectionString)
            If String.IsNullOrWhiteSpace(normalizedConnectionString) Then
                errorMessage = "تعذر قراءة اتصال قاعدة البيانات الحالية."
                Return False
            End If

            ' The folder is created here on this machine; folders on the server are created per
            ' candidate through xp_create_subdir.
            outputFolder = (If(outputFolder, "")).Trim()
            If outputFolder = "" Then
                errorMessage = "الرجاء تحديد مكان حفظ النسخ الاحتياطي."
                Return False
            End If

            Directory.CreateDirectory(outputFolder)

            Dim builder As New SqlConnectionStringBuilder(normalizedConnectionString)
            Dim databaseName = (If(builder.InitialCatalog, "")).Trim()
            If databaseName = "" Then
                errorMessage = "تعذر تحديد اسم قاعدة البيانات الحالية."
                Return False
            End If

            ' The _MASTER_ marker and the fixed-width yyyyMMdd_HHmmss stamp form the name pattern
            ' that DeleteOldBackups relies on; a database named Shop gives Shop_MASTER_ followed
            ' by the stamp and .bak. Two runs within the same second produce the same name.
            Dim backupFileName = databaseName & "_MASTER_" & DateTime.Now.ToString("yyyyMMdd_HHmmss") & ".bak"
            Dim finalBackupPath = Path.Combine(outputFolder, backupFileName)
            Dim serverBackupPath As String = ""
            Dim backupCreated As Boolean = False
            Dim lastServerBackupError As Exception = Nothing
            ' Decided from the server name in the connection string, before any connection is
            ' opened.
            Dim remoteDataSource = IsRemoteSqlServerConnection(builder.DataSource)

            Using cn As New SqlConnection(normalizedConnectionString)
                cn.Open()

                ' Candidates are tried in order and the first folder where BACKUP succeeds wins;
                ' each failure only records its exception, so the next folder is tried.
                For Each candidateFolder In GetServerBackupFolderCandidates(cn, outputFolder)
                    serverBackupPath = Path.Combine(candidateFolder, backupFileName)

                    Try
                        EnsureServerDirectoryExists(cn, candidateFolder)

                        ' The database name cannot be passed as a parameter, so it is
                        ' bracket-quoted with any ] doubled (a]b becomes [a]]b]), while the path
                        ' goes through @BackupPath. COPY_ONLY keeps this backup out of the regular
                        ' backup sequence, and INIT with FORMAT overwrite any existing file of
                        ' that name.
                        Using cmd As New SqlCommand(
                            "BACKUP DATABASE [" & databaseName.Replace("]", "]]") & "] TO DISK = @BackupPath WITH INIT, FORMAT, COPY_ONLY, SKIP, STATS = 10;",
                            cn)
                            ' Zero means no command timeout, so a large database is not cut off by
                            ' the default limit.
                            cmd.CommandTimeout = 0
                            cmd.Parameters.AddWithValue("@BackupPath", serverBackupPath)
                            cmd.ExecuteNonQuery()
                        End Using

                        backupCreated = True
                        Exit For
                    Catch ex As Exception
                        lastServerBackupError = ex
                    End Try
                Next
            End Using

            ' If there were no candidates at all, lastServerBackupError stays Nothing and the
            ' fixed message is used.
            If Not backupCreated Then
                If lastServerBackupError IsNot Nothing Then
                    errorMessage = lastServerBackupError.Message
                Else
                    errorMessage = "تعذر تنفيذ النسخة الاحتياطية على أي مسار متاح في السيرفر."
                End If
                Return False
            End If

            serverBackupPathOut = serverBackupPath

            ' A remote server wrote the file to its own disk, so no local copy is attempted and
            ' the server path is returned as it is.
            If remoteDataSource Then
                backupFilePath = serverBackupPath
                Return True
            End If

            ' For a local server the first candidate is outputFolder, so the server has usually
            ' already written the file where it is wanted.
            If File.Exists(finalBackupPath) Then
                backupFilePath = finalBackupPath
                Return True
            End If

            ' If the two paths are the same and the file is still missing, the server wrote
            ' somewhere this process cannot see, and there is nothing to copy.
            If String.Equals(serverBackupPath, finalBackupPath, StringComparison.OrdinalIgnoreCase) Then
                If File.Exists(serverBackupPath) Then
                    backupFilePath = serverBackupPath
                    Return True
                End If

                errorMessage = "تم تنفيذ أمر النسخ الاحتياطي لكن الملف لم يظهر في المسار المتوقع."
                Return False
            End If

            ' The backup landed in another candidate folder; it is copied into outputFolder,
            ' overwriting any file of the same name.
            If Not File.Exists(serverBackupPath) Then
                errorMessage = "تم إنشاء النسخة الاحتياطية على السيرفر لكن تعذر الوصول إلى ملف النسخة لنقله إلى المسار المطلوب." & vbCrLf &
                               "مسار السيرفر: " & serverBackupPath
                Return False
            End If

            Try
                File.Copy(serverBackupPath, finalBackupPath, True)
                backupFilePath = finalBackupPath
                Return True
            Catch ex As Exception
                ' When the copy fails, the server path is still handed back, but the result is
                ' False, so the caller neither prunes nor records the run.
                backupFilePath = serverBackupPath
                errorMessage = "تم إنشاء النسخة الاحتياطية على السيرفر لكن تعذر نسخها إلى المسار المحدد." & vbCrLf &
                               "مسار السيرفر: " & serverBackupPath & vbCrLf &
                               "المسار المطلوب: " & finalBackupPath & vbCrLf &
                               ex.Message
                Return False
            End Try
        Catch ex As Exception
            errorMessage = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Keeps the keepCount newest backups that share the database prefix of newestBackup and
    ''' deletes the rest from the same folder. Names are sorted descending as text, which matches
    ''' time order because the stamp has a fixed width. Example: five matching files with keepCount
    ''' 3 leave the three latest names and delete the two earliest. All errors are swallowed, so
    ''' pruning never turns a finished backup into a failure.
    ''' </summary>
    Private Sub DeleteOldBackups(newestBackup As String, keepCount As Integer)
        Try
            If keepCount < 1 OrElse String.IsNullOrWhiteSpace(newestBackup) Then Exit Sub

            Dim folderPath = Path.GetDirectoryName(newestBackup)
            Dim backupFileName = Path.GetFileName(newestBackup)
            Dim markerIndex = backupFileName.LastIndexOf("_MASTER_", StringComparison.OrdinalIgnoreCase)
            ' markerIndex of -1 means the name does not follow the naming scheme; 0 means it
            ' starts with _MASTER_, an empty prefix that would match too broadly.
            If markerIndex <= 0 OrElse Not Directory.Exists(folderPath) Then Exit Sub

            Dim prefix = backupFileName.Substring(0, markerIndex + "_MASTER_".Length)
            ' The wildcard search only narrows the list; the regex keeps only names whose
            ' remainder is exactly an 8-digit and 6-digit stamp, so other files starting with the
            ' prefix are never deleted.
            Dim pattern As New Regex("^" & Regex.Escape(prefix) & "\d{8}_\d{6}\.bak$", RegexOptions.IgnoreCase)
            Dim oldBackups = Directory.GetFiles(folderPath, prefix & "*.bak").
                Where(Function(f) pattern.IsMatch(Path.GetFileName(f))).
                OrderByDescending(Function(f) Path.GetFileName(f), StringComparer.OrdinalIgnoreCase).
                ToList()

            For Each backupFile In oldBackups.Skip(keepCount)
                ' The file just produced is never deleted, even if it sorts past keepCount.
                If String.Equals(backupFile, newestBackup, StringComparison.OrdinalIgnoreCase) Then Continue For
                Try
                    File.Delete(backupFile)
                Catch
                End Try
            Next
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Builds the ordered, de-duplicated list of folders to try for BACKUP. The requested output
    ''' folder comes first, then the instance default backup path, then the default data path with
    ''' and without a Backups subfolder, then the folder of the master database's first file with
    ''' and without Backups. Queries that fail or return nothing add no entry.
    ''' </summary>
    Private Function GetServerBackupFolderCandidates(cn As SqlConnection, outputFolder As String) As List(Of String)
        Dim candidates As New List(Of String)()

        AddFolderCandidate(candidates, outputFolder)
        AddFolderCandidate(candidates, GetSqlServerPathValue(cn, "SELECT CAST(SERVERPROPERTY('InstanceDefaultBackupPath') AS NVARCHAR(4000))"))

        Dim defaultDataPath = GetSqlServerPathValue(cn, "SELECT CAST(SERVERPROPERTY('InstanceDefaultDataPath') AS NVARCHAR(4000))")
        If defaultDataPath <> "" Then
            AddFolderCandidate(candidates, Path.Combine(defaultDataPath, "Backups"))
            AddFolderCandidate(candidates, defaultDataPath)
        End If

        ' database_id 1 is master, and its lowest file_id is its primary data file.
        Dim masterPath = GetSqlServerPathValue(cn, "SELECT TOP 1 physical_name FROM master.sys.master_files WHERE database_id = 1 ORDER BY file_id")
        If masterPath <> "" Then
            Dim masterDirectory As String = ""
            Try
                masterDirectory = Path.GetDirectoryName(masterPath)
            Catch
            End Try

            If masterDirectory <> "" Then
                AddFolderCandidate(candidates, Path.Combine(masterDirectory, "Backups"))
                AddFolderCandidate(candidates, masterDirectory)
            End If
        End If

        Return candidates
    End Function

    ''' <summary>
    ''' Returns the single result trimmed of spaces and double quotes, or an empty string on
    ''' Nothing, DBNull or any error, so a missing server property just skips that candidate.
    ''' </summary>
    Private Function GetSqlServerPathValue(cn As SqlConnection, sql As String) As String
        Try
            Using cmd As New SqlCommand(sql, cn)
                Dim result = cmd.ExecuteScalar()
                If result Is Nothing OrElse result Is DBNull.Value Then Return ""
                Return result.ToString().Trim().Trim(""""c)
            End Using
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Blank paths and paths already listed are ignored, compared case-insensitively after trimming
    ''' spaces and quotes.
    ''' </summary>
    Private Sub AddFolderCandidate(candidates As List(Of String), folderPath As String)
        Dim normalizedFolder = (If(folderPath, "")).Trim().Trim(""""c)
        If normalizedFolder = "" Then Exit Sub

        If candidates.Any(Function(existing) String.Equals(existing, normalizedFolder, StringComparison.OrdinalIgnoreCase)) Then
            Exit Sub
        End If

        candidates.Add(normalizedFolder)
    End Sub

    ''' <summary>
    ''' Asks the server to create the folder on its own file system. Failures are ignored because
    ''' the BACKUP that follows reports any real problem, and the loop then moves on to the next
    ''' candidate.
    ''' </summary>
    Private Sub EnsureServerDirectoryExists(cn As SqlConnection, folderPath As String)
        Dim normalizedFolder = (If(folderPath, "")).Trim()
        If normalizedFolder = "" Then Exit Sub

        Try
            Using cmd As New SqlCommand("EXEC master.dbo.xp_create_subdir @FolderPath", cn)
                cmd.CommandTimeout = 30
                cmd.Parameters.AddWithValue("@FolderPath", normalizedFolder)
                cmd.ExecuteNonQuery()
            End Using
        Catch
        End Try
    End Sub

    Private Function IsRemoteSqlServerConnection(dataSource As String) As Boolean
        Dim normalized = (If(dataSource, "")).Trim()
        If normalized = "" Then Return False

        Dim serverPart = normalized
        Dim backslashIndex = serverPart.IndexOf("\"c)
        If backslashIndex >= 0 Then
            serverPart = serverPart.Substring(0, backslashIndex)
        End If

        Dim portIndex = serverPart.IndexOf(","c)
        If portIndex >= 0 Then
            serverPart = serverPart.Substring(0, portIndex)
        End If

        serverPart = serverPart.Trim().ToLowerInvariant()
        If serverPart = "" Then Return False

        If serverPart = "." OrElse serverPart = "(local)" OrElse serverPart = "localhost" OrElse serverPart = "127.0.0.1" OrElse serverPart = "::1" Then
            Return False
        End If

        ' Any other name, including an IP address of this machine, counts as remote.
        Dim machineName = Environment.MachineName.Trim().ToLowerInvariant()
        Return Not String.Equals(serverPart, machineName, StringComparison.OrdinalIgnoreCase)
    End Function

End Module
