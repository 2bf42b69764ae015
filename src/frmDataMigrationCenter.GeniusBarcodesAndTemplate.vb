' Two button handlers on the migration form run work against the target database and report
' progress through AppendLog and the status label. The barcode update reads legacy barcodes on a
' worker thread and asks AnalyzeGeniusBarcodes for a summary of counts. It shows those counts for
' confirmation, and only after a Yes calls ApplyGeniusBarcodes with the same source data and
' connection. The template handler resets the current database to receive data, after an optional
' backup and two confirmations, with automatic accounting posting paused. Each handler turns any
' exception into a log line and a message box, and restores the cursor and running state in
' Finally.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO
Imports System.Text

Partial Public Class frmDataMigrationCenter
    Inherits Form

    ''' <summary>Update international barcodes on the product catalog from the legacy
    ''' source system. Junk rows are skipped, and the barcode tables are backed up
    ''' before saving so the change is reversible.</summary>
    Private Async Sub btnUpdateGeniusBarcodes_Click(sender As Object, e As EventArgs) Handles btnUpdateGeniusBarcodes.Click
        ' The update applies only when program 1 is selected, and this check runs before any input
        ' validation or connection work.
        If Not IsProgram1Selected Then
            MessageBox.Show("الزرار ده للبرنامج 1 بس.", "تحديث الباركودات", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        ' A False result from ValidateSourceInputs simply ends the handler.
        If Not ValidateSourceInputs() Then Return

        ' These names and the connection string built from the form's source fields are passed
        ' unchanged to ReadGeniusBarcodesSource.
        Const progName As String = "TorreVel"
        Const sourceConnectionName As String = "TorreVelMigrationSource"
        Dim sourceConnectionString = BuildSourceConnectionString()

        Dim targetConnectionString As String
        ' Resolving the target connection is wrapped on its own so a failure is shown before the
        ' button is disabled or the wait cursor is set.
        Try
            targetConnectionString = GetTargetConnectionString()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "تحديث الباركودات", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End Try

        ' Progress(Of String) captures the UI synchronization context here, so messages reported
        ' from the worker thread reach AppendLog on the UI thread.
        Dim progress As New Progress(Of String)(Sub(message) AppendLog(message, False))
        ' Declared outside Try so Finally can dispose it on every exit path, including the early
        ' Returns and the cancel branch.
        Dim conn As SqlConnection = Nothing
        btnUpdateGeniusBarcodes.Enabled = False
        UseWaitCursor = True
        Try
            AppendLog("تحديث الباركودات الدولية من المصدر (" & txtSourceDatabase.Text.Trim() & ")...", True)
            lblStatusValue.Text = "جاري قراءة الباركودات"

            ' Reading runs in Task.Run so the form stays responsive; the result carries ItemKeys,
            ' valid Entries and a JunkCount of skipped rows.
            Dim source = Await Task.Run(Function() MigrationPackage.GeniusBarcodes.ReadGeniusBarcodesSource(progName, sourceConnectionName, sourceConnectionString, progress))
            AppendLog("أصناف المصدر: " & source.ItemKeys.Count.ToString("N0", CultureInfo.InvariantCulture) &
                      "، باركودات صالحة: " & source.Entries.Count.ToString("N0", CultureInfo.InvariantCulture) &
                      "، اتجاهلت (حروف/رموز/قصيرة): " & source.JunkCount.ToString("N0", CultureInfo.InvariantCulture) & ".", False)

            ' With no item keys or no valid barcodes there is nothing to compare, so the handler
            ' stops before creating the target connection.
            If source.ItemKeys.Count = 0 OrElse source.Entries.Count = 0 Then
                MessageBox.Show("مفيش باركودات في المصدر (Item_Objects) أو مفيش أصناف في Item_Catalog.", "تحديث الباركودات", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If

            lblStatusValue.Text = "جاري حساب التغييرات"
            ' This single connection object is passed to both the analysis and the apply step, and
            ' it is disposed only in Finally.
            conn = New SqlConnection(targetConnectionString)
            ' The summary returned here feeds both the log and the confirmation text built below,
            ' before anything is saved.
            Dim summary = Await Task.Run(Function() MigrationPackage.GeniusBarcodes.AnalyzeGeniusBarcodes(conn, source))
            GeniusBarcodesLogSummary(summary)

            ' ScopeItems counts target products whose codes match the source; a zero stops the
            ' handler here, before any confirmation.
            If summary.ScopeItems = 0 Then
                MessageBox.Show("مفيش ولا صنف في البرنامج الحالي بنفس أكواد المصدر. اتأكد إنك مختار داتابيز العميل الصح.", "تحديث الباركودات", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If

            Dim confirm As New StringBuilder()
            confirm.AppendLine("الأصناف اللي ليها نفس الكود في المصدر: " & summary.ScopeItems.ToString("N0", CultureInfo.InvariantCulture) & " من " & summary.ProductsTotal.ToString("N0", CultureInfo.InvariantCulture))
            confirm.AppendLine("باركودات هتتضاف: " & summary.RowsToAdd.ToString("N0", CultureInfo.InvariantCulture))
            confirm.AppendLine("باركودات غلط أو قديمة هتتشال: " & summary.RowsToDelete.ToString("N0", CultureInfo.InvariantCulture))
            confirm.AppendLine("باركود الكارت هيتغير في: " & summary.CardsToChange.ToString("N0", CultureInfo.InvariantCulture) & " صنف")
            confirm.AppendLine("باركودات ضافها موظفين وهتفضل: " & summary.ManualKept.ToString("N0", CultureInfo.InvariantCulture))
            ' The short-code line is added only when the count is above zero, so a count of 0
            ' leaves it out of the dialog.
            If summary.ShortCodesToClear > 0 Then confirm.AppendLine("أكواد مختصرة هي باركود صنف تاني وهتتمسح: " & summary.ShortCodesToClear.ToString("N0", CultureInfo.InvariantCulture))
            confirm.AppendLine()
            confirm.AppendLine("الأسماء والأسعار والأرصدة مش هتتغير، وهتتاخد نسخة احتياطية من الباركودات قبل التعديل.")
            confirm.Append("نكمل؟")
            ' Any answer other than Yes returns before ApplyGeniusBarcodes is called.
            If MessageBox.Show(confirm.ToString(), "تحديث الباركودات", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
                AppendLog("تم الإلغاء قبل الحفظ. ما اتغيرش أي حاجة.", False)
                lblStatusValue.Text = "تم الإلغاء"
                Return
            End If

            lblStatusValue.Text = "جاري حفظ الباركودات"
            ' The apply step receives the same source object that was analysed, rather than
            ' reading the source again.
            Dim result = Await Task.Run(Function() MigrationPackage.GeniusBarcodes.ApplyGeniusBarcodes(conn, source))

            AppendLog("تم: اتضاف " & result.Added.ToString("N0", CultureInfo.InvariantCulture) &
                      " باركود، اتشال " & result.Deleted.ToString("N0", CultureInfo.InvariantCulture) &
                      "، اتغير باركود الكارت في " & result.CardsChanged.ToString("N0", CultureInfo.InvariantCulture) & " صنف" &
                      If(result.ShortCodesCleared > 0, "، اتمسح " & result.ShortCodesCleared.ToString("N0", CultureInfo.InvariantCulture) & " كود مختصر", "") & ".", False)
            ' The two backup table names come back in the result and are both logged and shown, so
            ' the barcode change can be reversed from them.
            AppendLog("النسخة الاحتياطية: " & result.BackupCardTable & " و " & result.BackupListTable, False)
            lblStatusValue.Text = "تم تحديث الباركودات"
            MessageBox.Show("تم تحديث الباركودات." & Environment.NewLine & Environment.NewLine &
                            "النسخة الاحتياطية في الجدولين:" & Environment.NewLine & result.BackupCardTable & Environment.NewLine & result.BackupListTable,
                            "تحديث الباركودات", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            ' Any exception from reading, analysis or applying lands here, and the log line states
            ' that nothing changed.
            lblStatusValue.Text = "فشل تحديث الباركودات"
            AppendLog("فشل تحديث الباركودات: " & ex.Message & " (ما اتغيرش أي حاجة)", False)
            MessageBox.Show(ex.Message, "تحديث الباركودات", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Finally also runs after every Return inside Try, so the connection is disposed and
            ' the button re-enabled on all paths.
            If conn IsNot Nothing Then conn.Dispose()
            UseWaitCursor = False
            btnUpdateGeniusBarcodes.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Resets the target database to receive migrated data after up to three prompts and an
    ''' optional backup file.
    ''' </summary>
    Private Async Sub btnSaveTemplate_Click(sender As Object, e As EventArgs) Handles btnSaveTemplate.Click
        ' migrating becomes True only after every confirmation, so Finally clears the accounting
        ' pause and running state only once they may have been set.
        Dim migrating = False
        Try
            Dim targetConnectionString = GetTargetConnectionString()

            ' Preparing the receiving database erases its transactions/basics;
            ' offer an optional backup of the CURRENT database first, and require
            ' explicit confirmation before wiping it.
            Dim prepareChoice = MessageBox.Show("سيتم تجهيز قاعدة البرنامج الحالية لاستقبال البيانات." & Environment.NewLine &
                                                "هل تريد أخذ نسخة احتياطية أولاً؟",
                                                "تهيئة قاعدة الاستقبال", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
            ' Cancel on the first prompt exits before the wait cursor is set or anything is
            ' logged.
            If prepareChoice = DialogResult.Cancel Then Return

            UseWaitCursor = True
            AppendLog("بدء تهيئة قاعدة الاستقبال...", True)

            If prepareChoice = DialogResult.Yes Then
                ' Backups go under DatabaseBackups\MigrationPrep beside the executable;
                ' prepBackupFile and prepBackupError are read afterwards for the created path or
                ' the failure text.
                Dim prepBackupFolder = Path.Combine(Application.StartupPath, "DatabaseBackups", "MigrationPrep")
                Dim prepBackupFile As String = ""
                Dim prepBackupError As String = ""
                AppendLog("جاري أخذ نسخة احتياطية...", False)
                If Not Sales_and_Inventory_System.BranchDatabaseProvisionHelper.ExportCurrentDatabaseBackup(targetConnectionString, prepBackupFolder, prepBackupFile, prepBackupError) Then
                    AppendLog("فشل أخذ النسخة الاحتياطية: " & prepBackupError, False)
                    MessageBox.Show("تعذر أخذ النسخة الاحتياطية:" & Environment.NewLine & prepBackupError, "تهيئة قاعدة الاستقبال", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    ' A failed backup aborts the whole reset before anything has been deleted.
                    Return
                End If
                AppendLog("تم إنشاء النسخة الاحتياطية: " & prepBackupFile, False)
            Else
                ' Choosing No on the first prompt still requires a second Yes before going on
                ' without a backup.
                If MessageBox.Show("سيتم التهيئة بدون نسخة احتياطية." & Environment.NewLine &
                                   "هل تريد المتابعة؟", "تأكيد المتابعة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) <> DialogResult.Yes Then Return
            End If

            ' Confirm it as a destructive reset of the live database.
            If MessageBox.Show("سيتم حذف الحركات والبيانات الأساسية الحالية من قاعدة البرنامج الحالية وتجهيزها للاستقبال." & Environment.NewLine &
                                "سيتم حذف الأصناف والعملاء والموردين والمجموعات والمستخدمين ونقاط البيع والمخازن والشيفتات والوحدات، مع الإبقاء على مستخدم أدمن واحد فقط." & Environment.NewLine &
                                "وسيتم مسح طلبات العملاء وطلبات واتساب، ومسح ربط واتساب لمّة من هذه القاعدة." & Environment.NewLine & Environment.NewLine &
                                "هل تريد المتابعة؟",
                                "تأكيد التهيئة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) <> DialogResult.Yes Then
                AppendLog("تم إلغاء التهيئة.", False)
                Return
            End If

            ' Set before SetMigrationRunning so that an exception from the pause or the reset
            ' still restores the running state in Finally.
            migrating = True
            SetMigrationRunning(True)

            AppendLog("إيقاف الترحيل المحاسبي التلقائي أثناء التهيئة...", False)
            ' The pause runs off the UI thread with the argument 120. A False result throws, which
            ' routes that message to the Catch block.
            Dim pauseOk = Await Task.Run(Function() AccountingOperationalPostingHelper.PauseAutomaticAccounting(120))
            If Not pauseOk Then
                Throw New InvalidOperationException("الترحيل المحاسبي التلقائي لسه شغال على القاعدة؛ استنى دقيقة وأعد التهيئة.")
            End If

            ' The reset runs only after the pause has succeeded, so automatic accounting is held
            ' off while data is deleted.
            PrepareTargetDatabaseForMigration(targetConnectionString)
            lblStatusValue.Text = "القاعدة مهيأة"
            MessageBox.Show("تمت تهيئة قاعدة الاستقبال بنجاح، ويمكننا الآن تجربة الاتصال والتحويل.", "تهيئة قاعدة الاستقبال", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            lblStatusValue.Text = "فشل التهيئة"
            AppendLog("فشل تهيئة قاعدة الاستقبال: " & ex.Message, False)
            MessageBox.Show(ex.Message, "تهيئة قاعدة الاستقبال", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If migrating Then
                ' The pause flag is cleared directly here, whether the reset succeeded or failed.
                AccountingOperationalPostingHelper.AutomaticAccountingPaused = False
                SetMigrationRunning(False)
            End If
            ' The wait cursor is cleared on every path, including the Returns that follow the
            ' backup prompts.
            UseWaitCursor = False
        End Try
    End Sub

End Class
