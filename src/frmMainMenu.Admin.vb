' The administration screens of the main menu: company information, settings, SQL tools, SQL
' Server network setup, backup and restore, data migration and the ERP cloud link. Items the
' catalogue names but the menu lacks are added under «ملف»; the data migration and the cloud link,
' which the catalogue does not name, sit under the settings item and take its key.
Partial Public Class frmMainMenu
    Friend WithEvents SQLServerSettingToolStripMenuItem As New ToolStripMenuItem("إعدادات سيرفر قاعدة البيانات") With {.Name = "SQLServerSettingToolStripMenuItem"}
    Friend WithEvents استرجاعنسخةاحتياطيةToolStripMenuItem As New ToolStripMenuItem("استرجاع نسخة احتياطية") With {.Name = "استرجاعنسخةاحتياطيةToolStripMenuItem"}
    ''' <summary>
    ''' These items are built in code, and Load inserts them into the File menu.
    ''' </summary>
    Friend WithEvents DataMigrationToolStripMenuItem As New ToolStripMenuItem("تحويل البيانات من برنامج آخر") With {.Name = "DataMigrationToolStripMenuItem"}
    Friend WithEvents ErpCloudLinkToolStripMenuItem As New ToolStripMenuItem("الربط بالويب — كودنا ERP") With {.Name = "ErpCloudLinkToolStripMenuItem"}

    Private Sub frmMainMenu_AdminLoad(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim items = FileToolStripMenuItem.DropDownItems
        ' Order matters: the data migration goes right after settings, then the cloud link right
        ' after the migration, so both sit under settings in that order.
        items.Insert(items.IndexOf(ToolStripMenuItemSetting) + 1, DataMigrationToolStripMenuItem)
        items.Insert(items.IndexOf(DataMigrationToolStripMenuItem) + 1, ErpCloudLinkToolStripMenuItem)
        ' No +1 here, so the server settings item lands just before the SQL query item.
        items.Insert(items.IndexOf(تنفيذاستعلامSQLToolStripMenuItem), SQLServerSettingToolStripMenuItem)
        items.Insert(items.IndexOf(نسخاحتياطيToolStripMenuItem) + 1, استرجاعنسخةاحتياطيةToolStripMenuItem)
    End Sub

    Private Sub CompanyInfoToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CompanyInfoToolStripMenuItem.Click
        ' Each click first checks its screen key; a refused check returns before any window is
        ' built.
        If Not HasScreenPermission("company_info", CompanyInfoToolStripMenuItem.Text) Then Return
        Using frm As New frmCompany()
            frm.ShowDialog(Me)
        End Using
    End Sub

    Private Sub ToolStripMenuItemSetting_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemSetting.Click
        If Not HasScreenPermission("settings_screen", ToolStripMenuItemSetting.Text) Then Return
        Using frm As New frmSetting()
            frm.ShowDialog(Me)
        End Using
    End Sub

    Private Sub DataMigrationToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DataMigrationToolStripMenuItem.Click
        ' The migration and the cloud link reuse the settings key, so a user allowed into settings
        ' reaches both.
        If Not HasScreenPermission("settings_screen", DataMigrationToolStripMenuItem.Text) Then Return
        ShowScreen(New frmDataMigrationCenter())
    End Sub

    Private Sub ErpCloudLinkToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ErpCloudLinkToolStripMenuItem.Click
        If Not HasScreenPermission("settings_screen", ErpCloudLinkToolStripMenuItem.Text) Then Return
        ' The cloud link screen gets the working connection string cs.
        ShowScreen(New frmErpCloudLink(cs))
    End Sub

    Private Sub SQLServerSettingToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SQLServerSettingToolStripMenuItem.Click
        If Not HasScreenPermission("sql_server_settings", SQLServerSettingToolStripMenuItem.Text) Then Return
        Using frm As New frmSqlNetworkSetup()
            frm.ShowDialog(Me)
        End Using
    End Sub

    Private Sub تنفيذاستعلامSQLToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles تنفيذاستعلامSQLToolStripMenuItem.Click
        If Not HasScreenPermission("sql_query_runner", تنفيذاستعلامSQLToolStripMenuItem.Text) Then Return
        ShowScreen(New frmSqlQueryRunner())
    End Sub

    Private Sub نسخاحتياطيToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles نسخاحتياطيToolStripMenuItem.Click
        If Not HasScreenPermission("backup", نسخاحتياطيToolStripMenuItem.Text) Then Return
        Using frm As New frmBackup()
            frm.ShowDialog(Me)
        End Using
    End Sub

    ''' <summary>Restores a chosen backup file over the working database, then closes the program.</summary>
    Private Sub استرجاعنسخةاحتياطيةToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles استرجاعنسخةاحتياطيةToolStripMenuItem.Click
        If Not HasScreenPermission("restore_backup", استرجاعنسخةاحتياطيةToolStripMenuItem.Text) Then Return
        Dim backupPath As String
        ' The dialog opens in the automatic backup folder and lists .bak files first.
        Using dialog As New OpenFileDialog() With {.Filter = "نسخ احتياطية (*.bak)|*.bak|كل الملفات (*.*)|*.*", .InitialDirectory = AppRuntimeSettings.GetAutoBackupFolder()}
            ' Cancelling the dialog leaves the database untouched.
            If dialog.ShowDialog(Me) <> DialogResult.OK Then Return
            backupPath = dialog.FileName
        End Using
        ' Button2 makes No the default, so pressing Enter does not start the overwrite.
        If MessageBox.Show(Me, "هيتم استبدال كل بيانات قاعدة البيانات الحالية بالنسخة:" & vbCrLf & backupPath & vbCrLf & vbCrLf & "البرنامج هيتقفل بعد الاسترجاع. نكمل؟",
                           استرجاعنسخةاحتياطيةToolStripMenuItem.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then Return
        Try
            UseWaitCursor = True
            ' Runs on the UI thread, so the window does not respond until the restore returns or
            ' throws.
            frmBackup.RestoreDatabaseFromFile(cs, backupPath)
        Catch ex As Exception
            ' On failure the cursor is reset, the error is shown, and the program keeps running.
            UseWaitCursor = False
            MessageBox.Show(Me, "تعذر الاسترجاع: " & ex.Message, استرجاعنسخةاحتياطيةToolStripMenuItem.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End Try
        MessageBox.Show(Me, "تم الاسترجاع. افتح البرنامج تاني.", استرجاعنسخةاحتياطيةToolStripMenuItem.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
        ' Reached only after a successful restore. The message has just asked the user to open the
        ' program again.
        Application.Exit()
    End Sub

End Class
