Imports System.Data.SqlClient

''' <summary>
''' Backup screen (menu «نسخ احتياطي»): the automatic backup schedule kept in AppSettings.ini
''' [AutoBackup], a backup now, and the restore of a backup file over the working database.
''' </summary>
Public Class frmBackup
    Inherits Form

    ''' <summary>
    ''' The folder typed here is written to the settings both by Save and by the backup-now button,
    ''' so a backup can run to a folder that has not yet been saved with the rest of the schedule.
    ''' </summary>
    Private ReadOnly txtFolder As New TextBox()
    Private ReadOnly chkEnabled As New CheckBox() With {.Text = "نسخ احتياطي تلقائي", .AutoSize = True}
    Private ReadOnly cmbMode As New ComboBox() With {.DropDownStyle = ComboBoxStyle.DropDownList}
    ''' <summary>
    ''' Load assigns the stored interval straight to Value, so the stored value must lie within 1 to
    ''' 720; NumericUpDown rejects any value outside its Minimum and Maximum.
    ''' </summary>
    Private ReadOnly numIntervalHours As New NumericUpDown() With {.Minimum = 1, .Maximum = 720}
    ''' <summary>
    ''' Only hours and minutes are shown and edited; Load puts the stored time of day onto today's
    ''' date, so the date part carries no meaning.
    ''' </summary>
    Private ReadOnly dtpDailyTime As New DateTimePicker() With {.Format = DateTimePickerFormat.Custom, .CustomFormat = "HH:mm", .ShowUpDown = True}
    Private ReadOnly numKeepCount As New NumericUpDown() With {.Minimum = 0, .Maximum = 999}
    ''' <summary>
    ''' A maximum width of 560 with height 0 makes the label wrap long text, such as a backup file
    ''' path, and grow downward instead of widening the form.
    ''' </summary>
    Private ReadOnly lblStatus As New Label() With {.AutoSize = True, .MaximumSize = New Size(560, 0)}
    Private WithEvents btnBrowse As New Button() With {.Text = "...", .Width = 40}
    Private WithEvents btnSave As New Button() With {.Text = "حفظ الإعدادات", .AutoSize = True, .Height = 38}
    Private WithEvents btnBackupNow As New Button() With {.Text = "نسخ احتياطي الآن", .AutoSize = True, .Height = 38, .BackColor = Color.ForestGreen, .ForeColor = Color.White}

    ''' <summary>
    ''' The order of the two mode items matters: Load and Save convert between SelectedIndex and
    ''' AutoBackupScheduleMode by number, so item 0 and item 1 must match the enum's integer values.
    ''' </summary>
    Public Sub New()
        Text = "نسخ احتياطي"
        Size = New Size(640, 470)
        StartPosition = FormStartPosition.CenterParent
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        Font = New Font("Tahoma", 10.0F)
        cmbMode.Items.AddRange(New Object() {"كل عدد ساعات", "يوميًا في ساعة محددة"})

        ' Controls are added without cell positions, so they fill cells in pairs row by row: every
        ' caption is followed by its field, and blank labels keep the pairs aligned.
        Dim panel As New TableLayoutPanel() With {.Dock = DockStyle.Fill, .ColumnCount = 2, .Padding = New Padding(16)}
        panel.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 190))
        panel.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        ' The text box takes the remaining width and the browse button keeps its own width in an
        ' auto-sized column.
        Dim folderRow As New TableLayoutPanel() With {.ColumnCount = 2, .Dock = DockStyle.Fill, .Height = 32}
        folderRow.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        folderRow.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        txtFolder.Dock = DockStyle.Fill
        folderRow.Controls.Add(txtFolder, 0, 0)
        folderRow.Controls.Add(btnBrowse, 1, 0)
        Dim rows As New List(Of Tuple(Of String, Control)) From {
            Tuple.Create("مكان حفظ النسخ", CType(folderRow, Control)),
            Tuple.Create("", CType(chkEnabled, Control)),
            Tuple.Create("المواعيد", CType(cmbMode, Control)),
            Tuple.Create("كل (ساعة)", CType(numIntervalHours, Control)),
            Tuple.Create("الساعة", CType(dtpDailyTime, Control)),
            Tuple.Create("عدد النسخ المحفوظة (0 = الكل)", CType(numKeepCount, Control))}
        For Each row In rows
            panel.Controls.Add(New Label() With {.Text = row.Item1, .AutoSize = True, .Margin = New Padding(3, 8, 3, 3)})
            panel.Controls.Add(row.Item2)
        Next
        Dim buttons As New FlowLayoutPanel() With {.AutoSize = True}
        buttons.Controls.AddRange(New Control() {btnSave, btnBackupNow})
        ' These blank labels sit in the caption column so that the buttons and the status label
        ' land in the field column.
        panel.Controls.Add(New Label())
        panel.Controls.Add(buttons)
        panel.Controls.Add(New Label())
        panel.Controls.Add(lblStatus)
        Controls.Add(panel)
    End Sub

    Private Sub frmBackup_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        txtFolder.Text = AppRuntimeSettings.GetAutoBackupFolder()
        chkEnabled.Checked = AppRuntimeSettings.GetAutoBackupEnabled()
        ' The stored mode is used directly as the index, so it must be 0 or 1; any other value
        ' makes the SelectedIndex assignment throw.
        cmbMode.SelectedIndex = CInt(AppRuntimeSettings.GetAutoBackupScheduleMode())
        numIntervalHours.Value = AppRuntimeSettings.GetAutoBackupIntervalHours()
        ' For example, a stored time of 02:30 becomes today at 02:30, and the picker shows 02:30.
        dtpDailyTime.Value = Date.Today.Add(AppRuntimeSettings.GetAutoBackupDailyTime())
        numKeepCount.Value = AppRuntimeSettings.GetAutoBackupKeepCount()
        ShowStatus()
    End Sub

    ''' <summary>
    ''' The last-run line shows the time and file path of the last backup, or a fixed word when none
    ''' is recorded; the next-run line shows a fixed word when no run is scheduled.
    ''' </summary>
    Private Sub ShowStatus()
        Dim lastRun = AppRuntimeSettings.GetAutoBackupLastRunAt()
        Dim nextRun = AppRuntimeSettings.GetAutoBackupNextRunAt()
        lblStatus.Text = "آخر نسخة: " & If(lastRun.HasValue, lastRun.Value.ToString("yyyy/MM/dd HH:mm") & " — " & AppRuntimeSettings.GetAutoBackupLastFilePath(), "لا توجد") & vbCrLf &
                         "النسخة التلقائية الجاية: " & If(nextRun.HasValue, nextRun.Value.ToString("yyyy/MM/dd HH:mm"), "متوقفة")
    End Sub

    Private Sub btnBrowse_Click(sender As Object, e As EventArgs) Handles btnBrowse.Click
        Using dialog As New FolderBrowserDialog() With {.SelectedPath = txtFolder.Text}
            If dialog.ShowDialog(Me) = DialogResult.OK Then txtFolder.Text = dialog.SelectedPath
        End Using
    End Sub

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        AppRuntimeSettings.SetAutoBackupFolder(txtFolder.Text.Trim())
        ' A mode list with no selection gives -1, which Math.Max turns into mode 0.
        AppRuntimeSettings.SetAutoBackupScheduleMode(CType(Math.Max(0, cmbMode.SelectedIndex), AutoBackupScheduleMode))
        AppRuntimeSettings.SetAutoBackupIntervalHours(CInt(numIntervalHours.Value))
        AppRuntimeSettings.SetAutoBackupDailyTime(dtpDailyTime.Value)
        AppRuntimeSettings.SetAutoBackupKeepCount(CInt(numKeepCount.Value))
        AppRuntimeSettings.SetAutoBackupEnabled(chkEnabled.Checked)
        ' The next run is counted from the new schedule.
        AppRuntimeSettings.SetAutoBackupNextRunAt(Nothing)
        AutoBackupSchedulerHelper.RefreshAutoBackupScheduler()
        ShowStatus()
        MessageBox.Show("تم حفظ إعدادات النسخ الاحتياطي.", Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ''' <summary>
    ''' Only the folder is saved before the run; the other fields on screen are not saved here. The
    ''' button stays disabled until the run ends, so it cannot start a second backup at the same
    ''' time.
    ''' </summary>
    Private Async Sub btnBackupNow_Click(sender As Object, e As EventArgs) Handles btnBackupNow.Click
        AppRuntimeSettings.SetAutoBackupFolder(txtFolder.Text.Trim())
        btnBackupNow.Enabled = False
        UseWaitCursor = True
        Try
            ' The backup runs on a worker thread so the form stays responsive. The success flag,
            ' path and error text are packed into one tuple because the lambda can return only a
            ' single value.
            Dim outcome = Await Task.Run(Function()
                                             Dim backupPath As String = ""
                                             Dim errorMessage As String = ""
                                             Dim ok As Boolean = AutoBackupSchedulerHelper.RunAutoBackupNow(backupPath, errorMessage)
                                             Return Tuple.Create(ok, backupPath, errorMessage)
                                         End Function)
            ' The form may have been closed while the backup ran; returning here avoids touching
            ' disposed controls, and the Finally block checks this again.
            If IsDisposed Then Return
            ShowStatus()
            If outcome.Item1 Then
                MessageBox.Show("تم النسخ الاحتياطي:" & vbCrLf & outcome.Item2, Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                MessageBox.Show("تعذر النسخ الاحتياطي:" & vbCrLf & outcome.Item3, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Finally
            If Not IsDisposed Then
                btnBackupNow.Enabled = True
                UseWaitCursor = False
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the database of the connection with the backup file (a path the database server
    ''' can read). Other sessions are cut off first; the database is left open to all again.
    ''' </summary>
    Public Shared Sub RestoreDatabaseFromFile(connectionString As String, backupPath As String)
        ' The restore connects to master because a database cannot be restored while the restoring
        ' connection is using it. Pooling is off so this connection is closed for real when
        ' disposed.
        Dim builder As New SqlConnectionStringBuilder(connectionString)
        Dim databaseName As String = builder.InitialCatalog.Trim()
        ' A connection string without an Initial Catalog gives no database to restore, so the
        ' method stops before making any change.
        If databaseName = "" Then Throw New InvalidOperationException("تعذر تحديد اسم قاعدة البيانات الحالية.")
        builder.InitialCatalog = "master"
        builder.Pooling = False
        ' Clearing the pools first closes this process's idle pooled connections to the target
        ' database, so they do not linger as sessions during the switch to single-user mode.
        SqlConnection.ClearAllPools()
        ' The database name cannot be a parameter in ALTER or RESTORE statements, so it is
        ' bracket-quoted, with any ] doubled; for example, a]b becomes [a]]b]. The file path is
        ' passed as a parameter instead.
        Dim quoted As String = "[" & databaseName.Replace("]", "]]") & "]"
        Using cn As New SqlConnection(builder.ConnectionString)
            cn.Open()
            ' ROLLBACK IMMEDIATE rolls back the open transactions of other sessions and
            ' disconnects those sessions, so the restore does not wait for them.
            Using cmd As New SqlCommand("ALTER DATABASE " & quoted & " SET SINGLE_USER WITH ROLLBACK IMMEDIATE;", cn)
                cmd.ExecuteNonQuery()
            End Using
            Try
                Using cmd As New SqlCommand("RESTORE DATABASE " & quoted & " FROM DISK = @Path WITH REPLACE, RECOVERY;", cn)
                    ' A timeout of 0 removes the time limit, because restoring a large backup can
                    ' take far longer than the default command timeout.
                    cmd.CommandTimeout = 0
                    cmd.Parameters.AddWithValue("@Path", backupPath)
                    cmd.ExecuteNonQuery()
                End Using
            Finally
                ' This runs even when the restore fails, so the database is not left limited to a
                ' single user. If the single-user step itself fails, this block is never reached.
                Using cmd As New SqlCommand("ALTER DATABASE " & quoted & " SET MULTI_USER;", cn)
                    cmd.ExecuteNonQuery()
                End Using
            End Try
        End Using
        ' Pooled connections opened before the restore belong to the replaced database and are
        ' discarded so that later opens start fresh.
        SqlConnection.ClearAllPools()
    End Sub

End Class
