' Builds SQL Server databases, scripts and backup files from a head-office database, and resets a
' client database down to its master data. ShouldSeedTable sorts tables into two groups using the
' exclusion sets at the top of the module. Master-data tables are copied or kept; every other
' table is treated as movement data and emptied. The package and reset paths share one pattern:
' back up with COPY_ONLY into a backups folder under the system drive root, restore that as a
' timestamped temporary database, delete movements there, zero opening balances and upgrade it,
' back it up again, and drop the temporary database in a Finally block. Public entry points report
' failure through a Boolean and a ByRef message. Private helpers throw instead.
Imports System.Collections.Specialized
Imports System.Data.SqlClient
Imports System.IO
Imports System.Text
Imports Microsoft.SqlServer.Management.Common
Imports Microsoft.SqlServer.Management.Sdk.Sfc
Imports Microsoft.SqlServer.Management.Smo

Public Module BranchDatabaseProvisionHelper
    ''' <summary>
    ''' PrepareBranchDatabase always creates the branch under this fixed name on the target server.
    ''' EnsureTargetDatabaseDoesNotExist stops provisioning when a database with this name is
    ''' already there.
    ''' </summary>
    Public Const BranchProvisionDatabaseName As String = "INV_DB"
    ''' <summary>
    ''' File name that CreateDefaultClientDatabase writes into the chosen folder. It is overwritten
    ''' on every run, so only the latest default package stays under this name.
    ''' </summary>
    Public Const DefaultClientBackupFileName As String = "INV_DB_default.bak"

    ''' <summary>
    ''' Exact table names, matched case-insensitively, that ShouldSeedTable rejects before it checks
    ''' prefixes and keywords. A table rejected here is never seeded. It is also a deletion
    ''' candidate in DeleteMovementsInPlace, unless a kept list protects it (reset mode) or it is
    ''' SchemaVersionHistory (copy mode).
    ''' </summary>
    Private ReadOnly ExcludedSeedTables As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "Activation",
        "Logs",
        "sysdiagrams",
        "SchemaVersionHistory",
        "SyncOutbox",
        "SyncInbox",
        "SyncDispatchLog",
        "MasterChangeLog",
        "SyncClientProfile",
        "BranchProductBalance",
        "BranchProductBalanceLog",
        "ProductPriceChangeLog"
    }

    ''' <summary>
    ''' Matched with an ordinal StartsWith against the lower-cased table name. For example,
    ''' "RepSalesHeader" becomes "repsalesheader", which starts with "rep", so it is excluded.
    ''' "Registration" starts with "reg", so this list does not exclude it.
    ''' </summary>
    Private ReadOnly ExcludedSeedPrefixes As String() = {
        "rep",
        "branch",
        "payment",
        "cashtransit",
        "cashdifference",
        "customerrequest",
        "salewithoutstock",
        "whatsapp",
        "accountingjournal",
        "accountingtransfer",
        "accountingprovisional",
        "accountingauto",
        "accountingsalesbasis",
        "accountingsalesposting",
        "accountingsalescorrection",
        "accountingsalesreversal",
        "accountingsalefamily",
        "accountingreturn",
        "accountingstockvalue",
        "accountingcutover",
        "accountingopening",
        "accountingcountopening",
        "accountingclientstart",
        "accountingshiftattempt",
        "accountingsourceposting",
        "accountingpurchasetax",
        "cashmovementreview",
        "salesman_commission",
        "salesitemauditlog",
        "deliveryfleet",
        "operatingexpense",
        "onlinepurchaseorder",
        "incomingcalllog",
        "quotation",
        "zkpunch",
        "usertracking",
        "erpcloud",
        "talbat",
        "lammaorder",
        "localsms",
        "sms",
        "mobilelink",
        "gardonline",
        "shefaa"
    }

    ''' <summary>
    ''' Matched anywhere in the lower-cased table name with Contains, after the prefixes. For
    ''' example, "SalesInvoiceDetail" contains "invoice" and "ProductStockLevel" contains "stock",
    ''' so neither is seeded. This means a master table whose name happens to contain one of these
    ''' words is treated as movement data.
    ''' </summary>
    Private ReadOnly ExcludedSeedKeywords As String() = {
        "invoice",
        "stock",
        "salesreturn",
        "purchasereturn",
        "shift",
        "handover",
        "movement",
        "adjustment",
        "transfer",
        "ledger",
        "settlement",
        "notebook",
        "attendance",
        "periodicinventory",
        "voucher",
        "dispatchlog",
        "outbox",
        "inbox",
        "changelog",
        "balancehistory",
        "paymentpart"
    }

    ' جداول الإعدادات اللي بتفضل مكانها لما نصفر الداتا: الربط بالمنصات الخارجية (الواتساب، الموبايل،
    ' الرسايل...) والحضور والبصمة، عشان كل حاجة تشتغل زي ما هي من غير إعادة ضبط.
    Private ReadOnly ResetKeptSettingTables As String() = {
        "WhatsAppConfig",
        "WhatsAppOrderSettings",
        "WhatsAppAlertDevice",
        "WhatsAppOptOut",
        "GardOnlineSettings",
        "ShefaaSettings",
        "MobileLinkDevices",
        "MobileLinkWorkstations",
        "SMSSetting",
        "EmployeeAttendance",
        "ZkAttendancePunch",
        "ZkPunchAudit",
        "ZkPunchCorrection"
    }

    ' جداول نظام مش حركات: ترقيم القاعدة والتفعيل وبروفايل المزامنة.
    Private ReadOnly ResetKeptSystemTables As String() = {
        "SchemaVersionHistory",
        "Activation",
        "sysdiagrams",
        "SyncClientProfile"
    }

    ' جداول بتتمسح في التصفير حتى لو كانت من الأساسيات.
    Private ReadOnly ResetExtraDeletedTables As String() = {
        "AccountingPartyRoleAlias"
    }

    ''' <summary>
    ''' Writes every schema batch from BuildSchemaScripts into one file, each batch followed by GO,
    ''' after a short header batch. An existing file is overwritten (append is False). The method
    ''' returns False with a message when the catalog name is empty, when no batches come back, or
    ''' on any exception.
    ''' </summary>
    Public Function ExportCurrentDatabaseSchemaScript(sourceConnectionString As String,
                                                      outputScriptPath As String,
                                                      ByRef errorMessage As String) As Boolean
        errorMessage = ""

        Try
            Dim normalizedSource = AppRuntimeSettings.NormalizeConnectionStringSetting(sourceConnectionString)
            Dim sourceBuilder As New SqlConnectionStringBuilder(normalizedSource)
            ' If(..., "") keeps Trim from running on a Nothing catalog. A connection string
            ' without Initial Catalog therefore takes the error branch below instead of throwing.
            Dim sourceDbName = (If(sourceBuilder.InitialCatalog, "")).Trim()

            If sourceDbName = "" Then
                errorMessage = "تعذر تحديد اسم قاعدة البيانات المصدر."
                Return False
            End If

            ' BuildSchemaScripts opens its own connection and scripts through SMO. An empty list
            ' means the database has no user tables, views, procedures, functions or types.
            Dim schemaScripts = BuildSchemaScripts(normalizedSource, sourceDbName)
            If schemaScripts.Count = 0 Then
                errorMessage = "تعذر استخراج بنية قاعدة البيانات المصدر."
                Return False
            End If

            ' A bare file name gives an empty directory, so no folder is created and the file
            ' lands relative to the current directory.
            Dim outputFolder = Path.GetDirectoryName(outputScriptPath)
            If Not String.IsNullOrWhiteSpace(outputFolder) Then
                Directory.CreateDirectory(outputFolder)
            End If

            ' UTF8Encoding(True) writes a byte-order mark, so tools that detect the encoding read
            ' the Arabic literals as UTF-8 and not in the system code page.
            Using writer As New StreamWriter(outputScriptPath, False, New UTF8Encoding(True))
                writer.WriteLine("-- Auto-generated schema-only bootstrap script")
                writer.WriteLine("-- Source database: " & sourceDbName)
                writer.WriteLine("SET NOCOUNT ON;")
                ' XACT_ABORT ON makes a run-time error inside a batch abort that batch and roll
                ' back any open transaction, so a failing statement does not leave a half-applied
                ' transaction.
                writer.WriteLine("SET XACT_ABORT ON;")
                writer.WriteLine("GO")
                writer.WriteLine()

                For Each batch In schemaScripts
                    ' NormalizeSchemaBatch strips USE and GO lines and the source database
                    ' qualifier. Each SMO entry becomes its own GO-terminated batch, because
                    ' statements such as CREATE VIEW or CREATE PROCEDURE must open a batch.
                    Dim schemaBatch = NormalizeSchemaBatch(batch, sourceDbName)
                    If String.IsNullOrWhiteSpace(schemaBatch) Then
                        Continue For
                    End If

                    writer.WriteLine(schemaBatch.Trim())
                    writer.WriteLine("GO")
                    writer.WriteLine()
                Next
            End Using

            Return True
        Catch ex As Exception
            errorMessage = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Produces one script that rebuilds the schema and fills master data, in this order: header,
    ''' schema batches, constraints off, one INSERT block per seed table, opening balances zeroed,
    ''' constraints back on. Because the schema batches create every object, the script is meant for
    ''' an empty database.
    ''' </summary>
    Public Function ExportCurrentDatabaseSeedScript(sourceConnectionString As String,
                                                    outputScriptPath As String,
                                                    ByRef errorMessage As String) As Boolean
        errorMessage = ""

        Try
            Dim normalizedSource = AppRuntimeSettings.NormalizeConnectionStringSetting(sourceConnectionString)
            If String.IsNullOrWhiteSpace(normalizedSource) Then
                errorMessage = "تعذر قراءة اتصال قاعدة البيانات الحالية."
                Return False
            End If

            ' The parameter is ByVal, so trimming it here changes only the local copy used below.
            outputScriptPath = (If(outputScriptPath, "")).Trim()
            If outputScriptPath = "" Then
                errorMessage = "تعذر تحديد مسار ملف السكربت."
                Return False
            End If

            ' Unlike the schema-only export, a path with no folder part is rejected here rather
            ' than written relative to the current directory.
            Dim outputFolderForScript = Path.GetDirectoryName(outputScriptPath)
            If String.IsNullOrWhiteSpace(outputFolderForScript) Then
                errorMessage = "تعذر تحديد مجلد حفظ السكربت."
                Return False
            End If
            Directory.CreateDirectory(outputFolderForScript)

            Dim sourceBuilder As New SqlConnectionStringBuilder(normalizedSource)
            Dim sourceDatabaseName = (If(sourceBuilder.InitialCatalog, "")).Trim()
            If sourceDatabaseName = "" Then
                errorMessage = "تعذر تحديد اسم قاعدة البيانات الحالية."
                Return False
            End If

            Dim schemaScripts = BuildSchemaScripts(normalizedSource, sourceDatabaseName)
            If schemaScripts.Count = 0 Then
                errorMessage = "تعذر إنشاء سكربت بنية قاعدة البيانات."
                Return False
            End If

            ' Read before the writer opens, already sorted by GetSeedPriority and then by name, so
            ' the INSERT blocks come out in a fixed order: parent tables such as Category and
            ' Product first, every unlisted table last.
            Dim tablesToSeed = GetTablesToSeed(normalizedSource)

            ' One source connection is shared by every WriteSeedDataForTable call. Each call opens
            ' and fully closes its own reader, so calls never overlap on this connection.
            Using sourceConnection As New SqlConnection(normalizedSource)
                sourceConnection.Open()

                Using writer As New StreamWriter(outputScriptPath, False, New UTF8Encoding(True))
                    writer.WriteLine("-- Auto-generated master database seed script")
                    writer.WriteLine("-- Generated at " & DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"))
                    writer.WriteLine("-- Source database: " & sourceDatabaseName)
                    writer.WriteLine()
                    writer.WriteLine("SET NOCOUNT ON;")
                    writer.WriteLine("SET XACT_ABORT ON;")
                    writer.WriteLine("GO")
                    writer.WriteLine()

                    For Each schemaBatch In schemaScripts
                        Dim normalizedBatch = NormalizeSchemaBatch(schemaBatch, sourceDatabaseName)
                        If String.IsNullOrWhiteSpace(normalizedBatch) Then
                            Continue For
                        End If

                        writer.WriteLine(normalizedBatch.Trim())
                        writer.WriteLine("GO")
                        writer.WriteLine()
                    Next

                    ' Disables foreign-key and check constraints on all dbo tables when the script
                    ' runs, so INSERTs succeed even where the priority order does not match the
                    ' real foreign-key dependencies.
                    WriteConstraintsScript(writer, False)

                    For Each tableName In tablesToSeed
                        WriteSeedDataForTable(sourceConnection, writer, tableName)
                    Next

                    ' Runs after all INSERTs, so copied products, finance accounts, customers and
                    ' suppliers keep their rows but carry zero opening amounts.
                    writer.WriteLine(GetNormalizeSeededMasterDataSql().Trim())
                    writer.WriteLine("GO")
                    writer.WriteLine()

                    ' Re-enables constraints WITH CHECK, which validates every inserted row. A
                    ' seeded row whose parent was excluded from seeding makes this final batch
                    ' fail when the script runs.
                    WriteConstraintsScript(writer, True)
                End Using
            End Using

            Return True
        Catch ex As Exception
            errorMessage = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Provisions a branch database straight on a remote server. The order matters: existence
    ''' check, create, login, schema clone, upgrade, seed, zero balances, sync schemas, client
    ''' profile. Nothing here drops the target database when a later step fails, so a rerun stops at
    ''' the existence check until that database is removed by hand.
    ''' </summary>
    Public Function PrepareBranchDatabase(sourceConnectionString As String,
                                          targetServerAddress As String,
                                          branchWarehouseId As Integer,
                                          branchWarehouseName As String,
                                          ByRef errorMessage As String) As Boolean
        errorMessage = ""

        Try
            Dim normalizedSource = AppRuntimeSettings.NormalizeConnectionStringSetting(sourceConnectionString)
            If String.IsNullOrWhiteSpace(normalizedSource) Then
                errorMessage = "تعذر قراءة اتصال قاعدة البيانات الرئيسية."
                Return False
            End If

            targetServerAddress = (If(targetServerAddress, "")).Trim()
            If targetServerAddress = "" Then
                errorMessage = "اكتب عنوان سيرفر الفرع أولاً."
                Return False
            End If

            ' A warehouse ID of zero or less means the external warehouse has not been saved yet.
            ' The ID is written into the branch's sync profile, so it must be a real row.
            If branchWarehouseId <= 0 Then
                errorMessage = "احفظ المخزن الخارجي أولاً ثم أعد فتحه للتجهيز."
                Return False
            End If

            Dim sourceBuilder As New SqlConnectionStringBuilder(normalizedSource)
            Dim sourceDatabaseName = (If(sourceBuilder.InitialCatalog, "")).Trim()
            If sourceDatabaseName = "" Then
                errorMessage = "تعذر تحديد اسم قاعدة البيانات الرئيسية."
                Return False
            End If

            ' Both target connections reuse the source credentials and options, with only the
            ' server and catalog swapped. The master connection is needed for CREATE DATABASE and
            ' login work.
            Dim targetMasterConnection = BuildRemoteConnectionString(normalizedSource, targetServerAddress, "master")
            Dim targetDatabaseConnection = BuildRemoteConnectionString(normalizedSource, targetServerAddress, BranchProvisionDatabaseName)

            EnsureTargetDatabaseDoesNotExist(targetMasterConnection, BranchProvisionDatabaseName)
            CreateTargetDatabase(targetMasterConnection, BranchProvisionDatabaseName)
            ' Creates or resets the server login first, then maps it as a database user with
            ' db_owner inside the new database. It must follow CreateTargetDatabase because the
            ' user is created through the target connection.
            EnsureRemoteDatabaseLogin(targetMasterConnection, targetDatabaseConnection, "dorlezo", "<branch-db-password>")
            ' The source schema is cloned before the upgrade, so DatabaseUpgradeHelper starts from
            ' the same structure the head office has.
            CloneSourceSchema(normalizedSource, targetDatabaseConnection)

            ' The upgrade runs before seeding. The target then holds every source column plus any
            ' the upgrade adds, and SeedMasterData copies source columns by name, so extra target
            ' columns just take their defaults.
            If Not DatabaseUpgradeHelper.EnsureClientDatabaseUpToDate(targetDatabaseConnection) Then
                errorMessage = "تم إنشاء قاعدة الفرع لكن تعذر استكمال ترقية البنية."
                Return False
            End If

            ' Copies master-data tables with their identity values, then zeroes opening stock and
            ' balances in the copied rows.
            SeedMasterData(normalizedSource, targetDatabaseConnection)
            NormalizeSeededMasterData(targetDatabaseConnection)

            If Not BranchSyncHelper.EnsureBranchSyncSchema(targetDatabaseConnection) Then
                errorMessage = "تم إنشاء قاعدة الفرع لكن تعذر تجهيز جداول المزامنة."
                Return False
            End If

            ' True is passed here, while CreateBranchPackage passes False for the same call on its
            ' package database.
            If Not BranchOperationalSyncHelper.EnsureBranchOperationalSyncSchema(targetDatabaseConnection, True) Then
                errorMessage = "تم إنشاء قاعدة الفرع لكن تعذر تجهيز جداول مزامنة العمليات."
                Return False
            End If

            ' The head-office address saved in the branch profile is the DataSource of the source
            ' connection, so it is the address as this machine sees it, not as the branch sees it.
            BranchSyncHelper.SaveSyncClientProfile(
                targetDatabaseConnection,
                branchWarehouseId,
                branchWarehouseName,
                GetServerAddressFromConnectionString(normalizedSource),
                True
            )

            Return True
        Catch ex As Exception
            errorMessage = ex.Message
            Return False
        End Try
    End Function

    ' عمل فرع جديد من الصفر بأمر واحد: ينسخ داتا الإدارة من غير حركات، يسجل الفرع عند الإدارة،
    ' يجهزه ككيان فرع كامل، ويعمل ملف نسخة احتياطية جاهز نحطه على جهاز الفرع.
    ' لو اتبعت existingBranchId يبقى دي خطوة تجهيز لفرع موجود فعلاً، وبعد التجهيز كامل بنمسح
    ' بياناته القديمة عند الإدارة عشان أي فرق يتستورد من الصفر.
    Public Function CreateBranchPackage(sourceConnectionString As String,
                                        branchName As String,
                                        branchServerAddress As String,
                                        hqAddressFromBranch As String,
                                        outputFolder As String,
                                        ByRef packagePath As String,
                                        ByRef branchWarehouseId As Integer,
                                        ByRef errorMessage As String,
                                        Optional progress As Action(Of String) = Nothing,
                                        Optional existingBranchId As Integer = 0) As Boolean
        ' The ByRef outputs are cleared first, so a caller that gets False never sees a package
        ' path or warehouse ID from an earlier call.
        packagePath = ""
        branchWarehouseId = 0
        errorMessage = ""
        ' Wraps the optional progress callback, so the steps below can report without checking for
        ' Nothing each time.
        Dim report As Action(Of String) = Sub(text As String)
                                              If progress IsNot Nothing Then progress(text)
                                          End Sub
        ' Declared outside Try so the Finally block can still drop the temporary database after
        ' any step fails.
        Dim tempRaw As String = ""
        Dim tempConnection As String = ""
        Dim tempDbName As String = ""

        Try
            branchName = (If(branchName, "")).Trim()
            branchServerAddress = (If(branchServerAddress, "")).Trim()
            hqAddressFromBranch = (If(hqAddressFromBranch, "")).Trim()

            ' When re-provisioning, the branch name is taken from the active external warehouse
            ' with this ID, and any name the caller passed is ignored. No matching row throws,
            ' which ends in the Catch and returns False.
            If existingBranchId > 0 Then
                Using probe As New SqlConnection(sourceConnectionString)
                    probe.Open()
                    Using cmd As New SqlCommand("SELECT WarehouseName FROM dbo.Warehouses WHERE WarehouseID = @ID AND WarehouseScope = @External AND IsActive = 1", probe)
                        cmd.Parameters.AddWithValue("@ID", existingBranchId)
                        cmd.Parameters.AddWithValue("@External", "External")
                        Dim foundName = cmd.ExecuteScalar()
                        If foundName Is Nothing OrElse foundName Is DBNull.Value Then
                            Throw New ApplicationException("الفرع المحدد مش موجود.")
                        End If
                        branchName = Convert.ToString(foundName).Trim()
                    End Using
                End Using
            End If

            If branchName = "" Then Throw New ApplicationException("اكتب اسم الفرع.")
            If hqAddressFromBranch = "" Then Throw New ApplicationException("اكتب عنوان سيرفر الإدارة زي ما الفرع هيشوفه (مثلاً 10.10.0.2\SQLEXPRESS).")
            ' Checked against the raw connection string before normalization. Running this from a
            ' database that is itself a branch is refused.
            If BranchSyncHelper.IsCurrentDatabaseExternalBranch(sourceConnectionString) Then
                Throw New ApplicationException("تجهيز الفروع بيتعمل من سيرفر الإدارة بس.")
            End If

            Dim normalized = AppRuntimeSettings.NormalizeConnectionStringSetting(sourceConnectionString)
            Dim builder As New SqlConnectionStringBuilder(normalized)
            ' The temporary copy is created on the same server as the source database, through a
            ' connection built from this DataSource.
            Dim localSource = builder.DataSource

            ' 1) نسجل الفرع عند الإدارة (كيان مخزن خارجي) عشان يظهر في الشاشات،
            '    ولو ده إعادة تجهيز لفرع موجود نكتفي بتحديث عنوان السيرفر بتاعه.
            report("تسجيل الفرع عند الإدارة...")
            ' The head-office address as the branch sees it is stored before the branch is
            ' registered, whether the branch is new or re-provisioned.
            WarehouseLocationHelper.SetHeadOfficeServerAddress(normalized, hqAddressFromBranch)
            If existingBranchId > 0 Then
                branchWarehouseId = existingBranchId
                ' On re-provisioning, a blank server address keeps the stored one. Only a
                ' non-blank value overwrites it.
                If branchServerAddress <> "" Then
                    SetBranchServerAddress(normalized, existingBranchId, branchServerAddress)
                End If
            Else
                ' A new branch becomes a new external warehouse row. An active warehouse with the
                ' same name already present throws from AddExternalBranchWarehouse.
                branchWarehouseId = AddExternalBranchWarehouse(normalized, branchName, branchServerAddress)
            End If
            WarehouseLocationHelper.EnsureWarehouseLocations(normalized)

            ' 2) نعمل نسخة مؤقتة من قاعدة الإدارة (من غير حركات) ونجهزها ككيان فرع.
            Dim timestamp = DateTime.Now.ToString("yyyyMMdd_HHmmss")
            ' The name holds the branch ID and the yyyyMMdd_HHmmss stamp. For branch 7 it ends in
            ' "_7_" followed by the stamp, so two runs in different seconds never collide.
            tempDbName = "DorlezoBranchPkg_" & branchWarehouseId.ToString() & "_" & timestamp
            ' tempConnection points at master on the local server and is used for backup, shrink
            ' and the final drop. tempRaw points at the temporary database itself.
            tempConnection = BuildRemoteConnectionString(normalized, localSource, "master")
            tempRaw = BuildRemoteConnectionString(normalized, localSource, tempDbName)

            ' CreateMasterDataCopy runs in copy mode: settings and system tables outside the seed
            ' set are emptied too. Only SchemaVersionHistory survives among the excluded tables.
            CreateMasterDataCopy(normalized, tempConnection, tempDbName, tempRaw, report)

            report("ضبط القاعدة كفرع...")
            BranchSyncHelper.EnsureBranchSyncSchema(tempRaw)
            BranchOperationalSyncHelper.EnsureBranchOperationalSyncSchema(tempRaw, False)
            ' Makes the branch warehouse active, its own location and the only default warehouse,
            ' and gives the head office its address inside the package.
            ConfigurePackageAsBranch(tempRaw, branchWarehouseId, hqAddressFromBranch)
            BranchSyncHelper.SaveSyncClientProfile(tempRaw, branchWarehouseId, branchName, hqAddressFromBranch, True)

            ' نضيف أمر ضخ الداتا في قاعدة الفرع.
            MasterDataPumpHelper.EnsureMasterDataPump(tempRaw)

            ' 3) نعمل ملف النسخة الاحتياطية في مكان مضمون على السيرفر ونرجعه، وبعد كده نمسح
            '    بيانات الفرع القديمة عند الإدارة (لو ده إعادة تجهيز) عشان أي فرق يتستورد من الصفر.
            report("عمل ملف النسخة...")
            ' Replaces each character the file system rejects with an underscore. For example, a
            ' branch named "A/B" becomes "A_B" in the file name.
            Dim safeName = branchName
            For Each invalidChar As Char In Path.GetInvalidFileNameChars()
                safeName = safeName.Replace(invalidChar, "_"c)
            Next
            ' For branch 7 named "A/B" this yields "Branch_7_A_B_INV_DB_" followed by the
            ' timestamp and ".bak".
            Dim backupFileName = "Branch_" & branchWarehouseId.ToString() & "_" & safeName & "_INV_DB_" & timestamp & ".bak"
            ' The folder path is built from this process's system drive, but SQL Server writes the
            ' file. File.Exists and File.Copy below read the same path back from this process.
            Dim defaultBackupFolder = Path.Combine(SystemDriveRoot(), "TorreVelDbBackups")
            Dim generatedBackupFile = Path.Combine(defaultBackupFolder, backupFileName)

            ' Drops pooled connections that the earlier helpers left open, so no idle session
            ' keeps using the temporary database during shrink and backup.
            SqlConnection.ClearAllPools()
            Using masterCn As New SqlConnection(tempConnection)
                masterCn.Open()

                ' xp_create_subdir creates the folder on the server side under the SQL Server
                ' service account, the same account that later writes the backup there.
                Using cmdFolder As New SqlCommand("EXEC master.dbo.xp_create_subdir @Folder", masterCn)
                    cmdFolder.Parameters.AddWithValue("@Folder", defaultBackupFolder)
                    cmdFolder.ExecuteNonQuery()
                End Using

                ' Shrinking first keeps the file sizes recorded in the backup small. A restore
                ' recreates the files at those sizes, so the branch allocates less disk.
                Using shrinkCmd As New SqlCommand("DBCC SHRINKDATABASE ([" & tempDbName & "]) WITH NO_INFOMSGS;", masterCn)
                    shrinkCmd.CommandTimeout = 0
                    shrinkCmd.ExecuteNonQuery()
                End Using

                ' COPY_ONLY leaves the database's backup chain untouched. INIT and FORMAT
                ' overwrite any existing media in that file. CHECKSUM plus RESTORE VERIFYONLY make
                ' a corrupt file raise an error, which ends in the Catch.
                Using cmd As New SqlCommand("BACKUP DATABASE [" & tempDbName & "] TO DISK = @Path WITH COPY_ONLY, INIT, FORMAT, CHECKSUM; " &
                                            "RESTORE VERIFYONLY FROM DISK = @Path WITH CHECKSUM;", masterCn)
                    cmd.CommandTimeout = 0
                    cmd.Parameters.AddWithValue("@Path", generatedBackupFile)
                    cmd.ExecuteNonQuery()
                End Using
            End Using

            packagePath = generatedBackupFile

            outputFolder = (If(outputFolder, "")).Trim()
            ' A copy is made only when an output folder is given, the server file is visible, and
            ' the folder differs from the default one. Otherwise the caller gets the server-side
            ' file path.
            If outputFolder <> "" AndAlso File.Exists(generatedBackupFile) AndAlso
               Not String.Equals(Path.GetFullPath(outputFolder).TrimEnd("\"c), defaultBackupFolder.TrimEnd("\"c), StringComparison.OrdinalIgnoreCase) Then
                Directory.CreateDirectory(outputFolder)
                Dim copied = Path.Combine(outputFolder, backupFileName)
                File.Copy(generatedBackupFile, copied, True)
                packagePath = copied
            End If

            ' Old imported branch data at the head office is removed only after the package
            ' exists. A failure in any earlier step leaves that data in place.
            If existingBranchId > 0 Then
                report("مسح بيانات الفرع القديمة عند الإدارة...")
                ResetBranchDataAtHq(normalized, existingBranchId)
            End If

            report("تم.")
            Return True
        Catch ex As Exception
            ' DescribeErrorChain joins the inner exception messages, so SQL errors wrapped by
            ' helpers still reach the user.
            errorMessage = DescribeErrorChain(ex)
            Return False
        Finally
            ' Runs on success and failure alike. Drop errors are swallowed so they never replace
            ' the real result or exception.
            If tempDbName <> "" AndAlso tempConnection <> "" Then
                Try
                    SqlConnection.ClearAllPools()
                    Using cn As New SqlConnection(tempConnection)
                        cn.Open()
                        ' SINGLE_USER WITH ROLLBACK IMMEDIATE disconnects any other session before
                        ' DROP DATABASE. The name is bracketed as-is, which works here because it
                        ' holds only letters, digits and underscores.
                        Using cmd As New SqlCommand("IF DB_ID(@Name) IS NOT NULL BEGIN " &
                                               "ALTER DATABASE [" & tempDbName & "] SET SINGLE_USER WITH ROLLBACK IMMEDIATE; " &
                                               "DROP DATABASE [" & tempDbName & "]; END", cn)
                            cmd.Parameters.AddWithValue("@Name", tempDbName)
                            cmd.CommandTimeout = 0
                            cmd.ExecuteNonQuery()
                        End Using
                    End Using
                Catch
                End Try
            End If
        End Try
    End Function

    ' يعمل النسخة الاحتياطية اللي بتتنصب عند كل عميل جديد من داتا الإدارة من غير حركات، ومن غير
    ' عملاء ولا موردين ولا موظفين ولا فروع: بيمسحها من نسخة مؤقتة ويسيب التعريفات. كمان بيرجع
    ' المخازن الافتراضية.
    Public Function CreateDefaultClientDatabase(sourceConnectionString As String,
                                                outputFolder As String,
                                                ByRef packagePath As String,
                                                ByRef summary As String,
                                                ByRef errorMessage As String,
                                                Optional progress As Action(Of String) = Nothing) As Boolean
        ' Outputs are cleared up front, so a False result leaves no stale path or summary from an
        ' earlier call.
        packagePath = ""
        summary = ""
        errorMessage = ""
        Dim report As Action(Of String) = Sub(text As String)
                                              If progress IsNot Nothing Then progress(text)
                                          End Sub
        Dim tempName As String = ""
        Dim tempConnection As String = ""

        Try
            Dim normalized = AppRuntimeSettings.NormalizeConnectionStringSetting(sourceConnectionString)
            Dim builder As New SqlConnectionStringBuilder(normalized)
            Dim localSource = builder.DataSource

            outputFolder = (If(outputFolder, "")).Trim()
            ' A folder is required because the finished file is always copied out of the server
            ' backups folder under a fixed name.
            If outputFolder = "" Then Throw New ApplicationException("حدد مجلد الحفظ.")

            Dim timestamp = DateTime.Now.ToString("yyyyMMdd_HHmmss")
            ' The timestamp keeps this temporary database apart from any left behind by an earlier
            ' run that stopped before its Finally.
            tempName = "DorlezoDefaultPkg_" & timestamp
            tempConnection = BuildRemoteConnectionString(normalized, localSource, "master")
            Dim tempRaw = BuildRemoteConnectionString(normalized, localSource, tempName)

            ' 1) نسخة من قاعدة الإدارة (من غير حركات) في قاعدة مؤقتة.
            CreateMasterDataCopy(normalized, tempConnection, tempName, tempRaw, report)

            ' 2) نمسح كل بيانات هذا العميل والفروع، ونسيب جداول البرنامج كلها.
            report("مسح بيانات العميل الحالي والفروع...")
            ' One transaction removes branches, non-cash parties, non-admin staff and integration
            ' data. Any failure rolls all of it back and surfaces here as an exception.
            CleanDefaultClientData(tempRaw)

            ' نضيف أمر ضخ الداتا في قاعدة العميل الجديد.
            MasterDataPumpHelper.EnsureMasterDataPump(tempRaw)

            ' 3) يرجع المخازن الافتراضية والبيانات المطلوبة.
            InitialDatabaseSetupHelper.ResetToDefaultWarehouses(tempRaw)
            ' Runs after ResetToDefaultWarehouses, so the required rows are added on top of the
            ' default warehouse set.
            InitialDatabaseSetupHelper.SeedRequiredData(tempRaw)
            ' Runs last, so its updates of the admin login and the company's default customer see
            ' the rows the two preceding calls left.
            FinishDefaultClientData(tempRaw)

            ' تقرير بالجداول اللي فيها داتا.
            summary = DescribeNonEmptyTables(tempRaw)

            ' 4) ملف النسخة.
            report("عمل ملف النسخة...")
            Dim defaultBackupFolder = Path.Combine(SystemDriveRoot(), "TorreVelDbBackups")
            Dim generatedBackupFile = Path.Combine(defaultBackupFolder, "INV_DB_default_" & timestamp & ".bak")

            SqlConnection.ClearAllPools()
            Using masterCn As New SqlConnection(tempConnection)
                masterCn.Open()

                Using cmdFolder As New SqlCommand("EXEC master.dbo.xp_create_subdir @Folder", masterCn)
                    cmdFolder.Parameters.AddWithValue("@Folder", defaultBackupFolder)
                    cmdFolder.ExecuteNonQuery()
                End Using

                ' Simple recovery lets the shrink also release log space before the backup records
                ' the file sizes.
                Using shrinkCmd As New SqlCommand("ALTER DATABASE [" & tempName & "] SET RECOVERY SIMPLE; " &
                                            "DBCC SHRINKDATABASE ([" & tempName & "]) WITH NO_INFOMSGS;", masterCn)
                    shrinkCmd.CommandTimeout = 0
                    shrinkCmd.ExecuteNonQuery()
                End Using

                Using cmd As New SqlCommand("BACKUP DATABASE [" & tempName & "] TO DISK = @Path WITH COPY_ONLY, INIT, FORMAT, CHECKSUM; " &
                                            "RESTORE VERIFYONLY FROM DISK = @Path WITH CHECKSUM;", masterCn)
                    cmd.CommandTimeout = 0
                    cmd.Parameters.AddWithValue("@Path", generatedBackupFile)
                    cmd.ExecuteNonQuery()
                End Using
            End Using

            Directory.CreateDirectory(outputFolder)
            ' The package always takes the fixed default file name in the chosen folder, replacing
            ' any earlier package there.
            packagePath = Path.Combine(outputFolder, DefaultClientBackupFileName)
            File.Copy(generatedBackupFile, packagePath, True)
            Try
                ' The timestamped server copy is no longer needed once copied. A failed delete is
                ' ignored because the package is already in place.
                File.Delete(generatedBackupFile)
            Catch
            End Try

            report("تم.")
            Return True
        Catch ex As Exception
            errorMessage = DescribeErrorChain(ex)
            Return False
        Finally
            If tempName <> "" AndAlso tempConnection <> "" Then
                Try
                    SqlConnection.ClearAllPools()
                    Using cn As New SqlConnection(tempConnection)
                        cn.Open()
                        Using cmd As New SqlCommand("IF DB_ID(@Name) IS NOT NULL BEGIN " &
                                               "ALTER DATABASE [" & tempName & "] SET SINGLE_USER WITH ROLLBACK IMMEDIATE; " &
                                               "DROP DATABASE [" & tempName & "]; END", cn)
                            cmd.Parameters.AddWithValue("@Name", tempName)
                            cmd.CommandTimeout = 0
                            cmd.ExecuteNonQuery()
                        End Using
                    End Using
                Catch
                End Try
            End If
        End Try
    End Function

    ' تصفير حركات الصيدلية: عمل نسخة احتياطية كاملة للداتا الحالية في مجلد مختار، ثم يمسح الحركات
    ' من نسخة مؤقتة (في نفس السيرفر) ويبقي الأساسيات والإعدادات. بعد النجاح بنعمل ملف داتا نظيفة
    ' من النسخة المؤقتة ونستبدل بيه الداتا الحالية. مش بيشتغل على قاعدة فيها فروع.
    Public Function ResetClientMovements(sourceConnectionString As String,
                                          backupFolder As String,
                                          ByRef backupPath As String,
                                          ByRef summary As String,
                                          ByRef errorMessage As String,
                                          Optional progress As Action(Of String) = Nothing) As Boolean
        ' Outputs are cleared first. backupPath is filled as soon as the full backup exists, so a
        ' later failure still tells the caller where the pre-reset backup is.
        backupPath = ""
        summary = ""
        errorMessage = ""
        Dim report As Action(Of String) = Sub(text As String)
                                              If progress IsNot Nothing Then progress(text)
                                          End Sub
        Dim tempName As String = ""
        Dim masterConnection As String = ""
        ' Kept outside Try so the Finally block can delete the clean backup file whichever step
        ' failed.
        Dim cleanBackupFile As String = ""

        Try
            Dim normalized = AppRuntimeSettings.NormalizeConnectionStringSetting(sourceConnectionString)
            Dim builder As New SqlConnectionStringBuilder(normalized)
            Dim localSource = builder.DataSource
            Dim dbName = (If(builder.InitialCatalog, "")).Trim()
            If dbName = "" Then Throw New ApplicationException("تعذر تحديد اسم قاعدة البيانات.")

            ' التصفير ده للصيدلية لوحدها بس، مش لقاعدة فيها فروع.
            backupFolder = (If(backupFolder, "")).Trim()
            If backupFolder = "" Then Throw New ApplicationException("حدد مجلد النسخة الاحتياطية.")
            ' Refused both when this database is a branch and when it has a branch sync warehouse
            ' configured, because replacing the data would break sync with the branches.
            If BranchSyncHelper.IsCurrentDatabaseExternalBranch(normalized) OrElse
               BranchSyncHelper.HasConfiguredBranchSyncWarehouse(normalized) Then
                Throw New ApplicationException("التصفير ده لصيدلية لوحدها بس، والقاعدة دي فيها فروع.")
            End If

            ' The live database is upgraded before it is backed up, so both the full backup and
            ' the restored copy carry the current schema.
            If Not DatabaseUpgradeHelper.EnsureClientDatabaseUpToDate(normalized) Then
                Throw New ApplicationException("تعذر ترقية القاعدة الحالية قبل التصفير.")
            End If

            Dim timestamp = DateTime.Now.ToString("yyyyMMdd_HHmmss")
            masterConnection = BuildRemoteConnectionString(normalized, localSource, "master")
            Dim defaultBackupFolder = Path.Combine(SystemDriveRoot(), "TorreVelDbBackups")

            ' Doubles any closing bracket so the name stays inside [ ]. For example, "My]Db"
            ' becomes "[My]]Db]".
            Dim escapedDb = dbName.Replace("]", "]]")

            ' 1) نسخة احتياطية كاملة من الداتا الحالية (تعريفات + حركات) — دي اللي بترجع لو اتلخبط
            '    عندك، واللي بنفضلها في المجلد اللي المستخدم حدده.
            report("نسخة احتياطية كاملة من الداتا الحالية...")
            ' Named after the database and the timestamp with "_before_reset_", so repeated resets
            ' never overwrite an earlier full backup.
            Dim fullBackupFile = Path.Combine(defaultBackupFolder, dbName & "_before_reset_" & timestamp & ".bak")

            SqlConnection.ClearAllPools()
            Using masterCn As New SqlConnection(masterConnection)
                masterCn.Open()

                Using cmdFolder As New SqlCommand("EXEC master.dbo.xp_create_subdir @Folder", masterCn)
                    cmdFolder.Parameters.AddWithValue("@Folder", defaultBackupFolder)
                    cmdFolder.ExecuteNonQuery()
                End Using

                ' Taken online with COPY_ONLY, so the live database keeps serving users and its
                ' own backup chain is not disturbed.
                Using cmd As New SqlCommand("BACKUP DATABASE [" & escapedDb & "] TO DISK = @Path WITH COPY_ONLY, INIT, FORMAT, CHECKSUM; " &
                                            "RESTORE VERIFYONLY FROM DISK = @Path WITH CHECKSUM;", masterCn)
                    cmd.CommandTimeout = 0
                    cmd.Parameters.AddWithValue("@Path", fullBackupFile)
                    cmd.ExecuteNonQuery()
                End Using
            End Using

            backupPath = fullBackupFile

            ' لو اختار مجلد تاني غير اللي السيرفر بيعمل نسخ فيه، ننسخ الملف هناك كمان.
            Dim copiedBackupFile = ""
            ' If the user picked the server backups folder itself, no copy is made and backupPath
            ' stays on the server file.
            If Not String.Equals(Path.GetFullPath(backupFolder).TrimEnd("\"c), defaultBackupFolder.TrimEnd("\"c), StringComparison.OrdinalIgnoreCase) Then
                Directory.CreateDirectory(backupFolder)
                Dim copiedFullBackup = Path.Combine(backupFolder, Path.GetFileName(fullBackupFile))
                File.Copy(fullBackupFile, copiedFullBackup, True)

                ' Only when the copied file has the same length as the source does backupPath
                ' switch to the user's copy. Otherwise the server file is kept and reported.
                If New FileInfo(copiedFullBackup).Length = New FileInfo(fullBackupFile).Length Then
                    backupPath = copiedFullBackup
                    copiedBackupFile = copiedFullBackup
                End If
            End If

            tempName = "DorlezoResetPkg_" & timestamp
            ' Connection to the temporary database. It exists only after RestoreBackupAs below
            ' succeeds.
            Dim resetConnection = BuildRemoteConnectionString(normalized, localSource, tempName)

            ' 2) استعادة نسخة الداتا الحالية في قاعدة مؤقتة ومسح الحركات منها، عشان الداتا
            '    الحالية اللي شغالة متتمسش خالص.
            report("نسخة مؤقتة من الداتا...")
            Using masterCn As New SqlConnection(masterConnection)
                masterCn.Open()
                ' The restore reads the server-folder file, so that file may be deleted only after
                ' this step, even when a user copy exists.
                RestoreBackupAs(masterCn, fullBackupFile, tempName)
            End Using

            ' لو النسخة الكاملة اتنقلت لمجلد المستخدم، نمسح اللي في مجلد السيرفر.
            If copiedBackupFile <> "" Then
                Try
                    File.Delete(fullBackupFile)
                Catch
                End Try
            End If

            report("مسح الحركات من النسخة المؤقتة...")
            ' Default reset mode: non-seed tables plus the extra deleted tables are emptied, while
            ' the system and setting tables keep their rows.
            DeleteMovementsInPlace(resetConnection)

            ' نصفر الأرصدة الافتتاحية ونرقي النسخة المؤقتة.
            NormalizeSeededMasterData(resetConnection)
            ' Upgraded again after deleting, so any upgrade step that depends on data state runs
            ' against the emptied copy.
            If Not DatabaseUpgradeHelper.EnsureClientDatabaseUpToDate(resetConnection) Then
                Throw New ApplicationException("تعذر ترقية النسخة المؤقتة.")
            End If

            ' النسخة المؤقتة نعيد إليها أمر الضخ والأساسيات اللي يمكن تكون اتمسحت معاها.
            MasterDataPumpHelper.EnsureMasterDataPump(resetConnection)
            ' Puts back required rows that the delete may have removed from non-seed tables.
            InitialDatabaseSetupHelper.SeedRequiredData(resetConnection)

            ' 3) تقرير بالداتا بعد التصفير.
            summary = DescribeNonEmptyTables(resetConnection)

            ' 4) نعمل ملف الداتا النظيفة من النسخة المؤقتة.
            report("عمل ملف الداتا النظيفة...")
            ' Written to the server backups folder under the temporary database's name. The
            ' Finally block always deletes it.
            cleanBackupFile = Path.Combine(defaultBackupFolder, tempName & ".bak")

            SqlConnection.ClearAllPools()
            Using masterCn As New SqlConnection(masterConnection)
                masterCn.Open()

                Using cmdFolder As New SqlCommand("EXEC master.dbo.xp_create_subdir @Folder", masterCn)
                    cmdFolder.Parameters.AddWithValue("@Folder", defaultBackupFolder)
                    cmdFolder.ExecuteNonQuery()
                End Using

                Using cmd As New SqlCommand("BACKUP DATABASE [" & tempName & "] TO DISK = @Path WITH COPY_ONLY, INIT, FORMAT, CHECKSUM; " &
                                            "RESTORE VERIFYONLY FROM DISK = @Path WITH CHECKSUM;", masterCn)
                    cmd.CommandTimeout = 0
                    cmd.Parameters.AddWithValue("@Path", cleanBackupFile)
                    cmd.ExecuteNonQuery()
                End Using
            End Using

            ' 5) نستبدل الداتا الحالية بالداتا النظيفة من النسخة المؤقتة (مسار استبدال كامل بسيط).
            report("استبدال الداتا الحالية بالداتا النظيفة...")
            ' The live database is replaced by restoring the clean backup over it, keeping its
            ' existing physical files.
            Using masterCn As New SqlConnection(masterConnection)
                masterCn.Open()

                Dim dataFile = ""
                Dim logFile = ""
                ' Two result sets: the first data file (type 0) and the first log file (type 1) of
                ' the live database. The restore below moves the clean backup onto these same
                ' paths.
                Using cmdFiles As New SqlCommand("SELECT TOP 1 physical_name FROM sys.master_files WHERE database_id = DB_ID(@Db) AND type = 0 ORDER BY file_id;" & vbCrLf &
                                              "SELECT TOP 1 physical_name FROM sys.master_files WHERE database_id = DB_ID(@Db) AND type = 1 ORDER BY file_id;", masterCn)
                    cmdFiles.Parameters.AddWithValue("@Db", dbName)
                    Using reader = cmdFiles.ExecuteReader()
                        If reader.Read() Then dataFile = reader.GetString(0)
                        If reader.NextResult() AndAlso reader.Read() Then logFile = reader.GetString(0)
                    End Using
                End Using

                ' Both paths are required for the MOVE clauses. A missing one stops the reset
                ' before the live database is touched.
                If dataFile = "" OrElse logFile = "" Then Throw New ApplicationException("تعذر تحديد ملفات القاعدة الحالية.")

                Dim dataName = ""
                Dim logName = ""
                ' The logical file names come from the clean backup. RestoreBackupAs kept them
                ' from the full backup, so they match the live database's own logical names.
                Using cmd As New SqlCommand("RESTORE FILELISTONLY FROM DISK = @Path", masterCn)
                    cmd.CommandTimeout = 0
                    cmd.Parameters.AddWithValue("@Path", cleanBackupFile)
                    Using reader = cmd.ExecuteReader()
                        While reader.Read()
                            ' FILELISTONLY marks data files "D" and log files "L". Only the first
                            ' of each gets a name and a MOVE clause.
                            Dim fileType = Convert.ToString(reader("Type")).Trim().ToUpperInvariant()
                            If fileType = "D" AndAlso dataName = "" Then dataName = Convert.ToString(reader("LogicalName"))
                            If fileType = "L" AndAlso logName = "" Then logName = Convert.ToString(reader("LogicalName"))
                        End While
                    End Using
                End Using

                ' SINGLE_USER WITH ROLLBACK IMMEDIATE disconnects every session and rolls back
                ' open work. REPLACE then overwrites the live database, and RECOVERY brings it
                ' online at once.
                Try
                    Using cmd As New SqlCommand("ALTER DATABASE [" & escapedDb & "] SET SINGLE_USER WITH ROLLBACK IMMEDIATE;" & vbCrLf &
                                                "RESTORE DATABASE [" & escapedDb & "] FROM DISK = @Path WITH REPLACE, RECOVERY, " &
                                                "MOVE @DataLogical TO @DataFile, MOVE @LogLogical TO @LogFile;", masterCn)
                        cmd.CommandTimeout = 0
                        cmd.Parameters.AddWithValue("@Path", cleanBackupFile)
                        cmd.Parameters.AddWithValue("@DataLogical", dataName)
                        cmd.Parameters.AddWithValue("@LogLogical", logName)
                        cmd.Parameters.AddWithValue("@DataFile", dataFile)
                        cmd.Parameters.AddWithValue("@LogFile", logFile)
                        cmd.ExecuteNonQuery()
                    End Using
                Finally
                    ' Multi-user access is switched back on whether or not the restore succeeded.
                    ' The DB_ID guard skips this if the database no longer exists, and any error
                    ' here is ignored.
                    Try
                        Using cmd As New SqlCommand("IF DB_ID(@Db) IS NOT NULL ALTER DATABASE [" & escapedDb & "] SET MULTI_USER;", masterCn)
                            cmd.Parameters.AddWithValue("@Db", dbName)
                            cmd.ExecuteNonQuery()
                        End Using
                    Catch
                    End Try
                End Try
            End Using

            ' Pooled connections to the replaced database were cut by ROLLBACK IMMEDIATE. Clearing
            ' the pools keeps the application from reusing a broken connection.
            SqlConnection.ClearAllPools()
            report("تم.")
            Return True
        Catch ex As Exception
            errorMessage = DescribeErrorChain(ex)
            Return False
        Finally
            ' The temporary database is dropped on success and failure alike, using the same
            ' single-user-then-drop pattern as the package builders.
            If tempName <> "" AndAlso masterConnection <> "" Then
                Try
                    SqlConnection.ClearAllPools()
                    Using cn As New SqlConnection(masterConnection)
                        cn.Open()
                        Using cmd As New SqlCommand("IF DB_ID(@Name) IS NOT NULL BEGIN " &
                                               "ALTER DATABASE [" & tempName & "] SET SINGLE_USER WITH ROLLBACK IMMEDIATE; " &
                                               "DROP DATABASE [" & tempName & "]; END", cn)
                            cmd.Parameters.AddWithValue("@Name", tempName)
                            cmd.CommandTimeout = 0
                            cmd.ExecuteNonQuery()
                        End Using
                    End Using
                Catch
                End Try
            End If
            ' ملف الداتا النظيفة اللي عملناه من النسخة المؤقتة بنشيله بعد الاستبدال عشان ميفضلش زيادة.
            If cleanBackupFile <> "" Then
                Try
                    ' A failed delete is ignored, since the clean file is no longer needed once
                    ' the live database is restored or the reset has failed.
                    File.Delete(cleanBackupFile)
                Catch
                End Try
            End If
        End Try
    End Function

    ''' <summary>
    ''' Restores a backup file as a new database named databaseName. The files go to the instance
    ''' default paths as name.mdf and name_log.ldf, and the database is then switched to simple
    ''' recovery. Without REPLACE, the restore fails if a database with that name already exists,
    ''' which the timestamped names avoid.
    ''' </summary>
    Private Sub RestoreBackupAs(masterCn As SqlConnection, backupFile As String, databaseName As String)
        Dim dataName = ""
        Dim logName = ""
        Using cmd As New SqlCommand("RESTORE FILELISTONLY FROM DISK = @Path", masterCn)
            cmd.CommandTimeout = 0
            cmd.Parameters.AddWithValue("@Path", backupFile)
            Using reader = cmd.ExecuteReader()
                While reader.Read()
                    Dim fileType = Convert.ToString(reader("Type")).Trim().ToUpperInvariant()
                    ' The first data and first log logical names in the backup drive the MOVE
                    ' clauses. A backup with more files would place the others at their original
                    ' paths.
                    If fileType = "D" AndAlso dataName = "" Then dataName = Convert.ToString(reader("LogicalName"))
                    If fileType = "L" AndAlso logName = "" Then logName = Convert.ToString(reader("LogicalName"))
                End While
            End Using
        End Using

        Dim dataPath = ""
        Dim logPath = ""
        ' SERVERPROPERTY returns NULL on instances that do not report default paths, hence the
        ' fallback below.
        Using cmd As New SqlCommand("SELECT CAST(SERVERPROPERTY('InstanceDefaultDataPath') AS NVARCHAR(4000)), CAST(SERVERPROPERTY('InstanceDefaultLogPath') AS NVARCHAR(4000))", masterCn)
            Using reader = cmd.ExecuteReader()
                If reader.Read() Then
                    dataPath = If(reader.IsDBNull(0), "", reader.GetString(0))
                    logPath = If(reader.IsDBNull(1), "", reader.GetString(1))
                End If
            End Using
        End Using
        If dataPath = "" Then
            ' Takes the folder of master's data file. For "D:\Data\master.mdf", REVERSE finds the
            ' last backslash at position 11 from the end, and LEN 18 - 11 + 1 = 8 keeps
            ' "D:\Data\".
            Using cmd As New SqlCommand("SELECT TOP 1 LEFT(physical_name, LEN(physical_name) - CHARINDEX('\', REVERSE(physical_name)) + 1) FROM sys.master_files WHERE database_id = DB_ID('master') AND type = 0", masterCn)
                dataPath = Convert.ToString(cmd.ExecuteScalar())
            End Using
        End If
        ' With no separate log path, the log file goes next to the data file.
        If logPath = "" Then logPath = dataPath

        ' Simple recovery right after the restore keeps the log from growing while the copy is
        ' emptied and upgraded.
        Using cmd As New SqlCommand("RESTORE DATABASE [" & databaseName.Replace("]", "]]") & "] FROM DISK = @Path WITH RECOVERY, " &
                                    "MOVE @DataLogical TO @DataFile, MOVE @LogLogical TO @LogFile;" & vbCrLf &
                                    "ALTER DATABASE [" & databaseName.Replace("]", "]]") & "] SET RECOVERY SIMPLE;", masterCn)
            cmd.CommandTimeout = 0
            cmd.Parameters.AddWithValue("@Path", backupFile)
            cmd.Parameters.AddWithValue("@DataLogical", dataName)
            cmd.Parameters.AddWithValue("@LogLogical", logName)
            ' Path.Combine works whether or not the folder already ends with a separator. For
            ' database "X" it yields ...\X.mdf and ...\X_log.ldf.
            cmd.Parameters.AddWithValue("@DataFile", Path.Combine(dataPath, databaseName & ".mdf"))
            cmd.Parameters.AddWithValue("@LogFile", Path.Combine(logPath, databaseName & "_log.ldf"))
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ' يعمل نسخة مؤقتة من داتا الإدارة كاملة، ويسيب التعريفات والإعدادات زي ما هي، ويمسح
    ' الحركات بس ويصفر الأرصدة الافتتاحية ويرقي البنية.
    Private Sub CreateMasterDataCopy(source As String,
                                     masterConnection As String,
                                     tempName As String,
                                     tempConnection As String,
                                     report As Action(Of String))
        Dim sourceBuilder As New SqlConnectionStringBuilder(source)
        Dim hqDbName = (If(sourceBuilder.InitialCatalog, "")).Trim()
        ' The source catalog name is needed for the BACKUP statement. An empty one throws before
        ' anything is created.
        If hqDbName = "" Then Throw New ApplicationException("تعذر تحديد اسم قاعدة البيانات.")

        Dim tempBackupFolder = Path.Combine(SystemDriveRoot(), "TorreVelDbBackups")
        ' The "_source" suffix keeps this intermediate file apart from the final package backup in
        ' the same folder.
        Dim tempBackupFile = Path.Combine(tempBackupFolder, tempName & "_source.bak")

        Try
            report("نسخة من قاعدة البيانات الحالية...")
            SqlConnection.ClearAllPools()
            Using masterCn As New SqlConnection(masterConnection)
                masterCn.Open()

                Using cmdFolder As New SqlCommand("EXEC master.dbo.xp_create_subdir @Folder", masterCn)
                    cmdFolder.Parameters.AddWithValue("@Folder", tempBackupFolder)
                    cmdFolder.ExecuteNonQuery()
                End Using

                ' No VERIFYONLY here: the file lives only long enough to be restored, and a bad
                ' file would fail the restore itself.
                Using cmd As New SqlCommand("BACKUP DATABASE [" & hqDbName.Replace("]", "]]") & "] TO DISK = @Path WITH COPY_ONLY, INIT, FORMAT, CHECKSUM;", masterCn)
                    cmd.CommandTimeout = 0
                    cmd.Parameters.AddWithValue("@Path", tempBackupFile)
                    cmd.ExecuteNonQuery()
                End Using

                RestoreBackupAs(masterCn, tempBackupFile, tempName)
            End Using
        Finally
            ' The intermediate backup is deleted whether or not the restore worked. A failed
            ' delete is ignored.
            Try
                File.Delete(tempBackupFile)
            Catch
            End Try
        End Try

        report("مسح الحركات من النسخة المؤقتة...")
        ' Copy mode deletes every non-seed table except SchemaVersionHistory. Activation,
        ' SyncClientProfile and tables such as WhatsAppConfig (prefix "whatsapp") are emptied
        ' here, although reset mode keeps them.
        DeleteMovementsInPlace(tempConnection, False)

        ' Opening balances are zeroed before the upgrade, so upgrade steps see zero balances in
        ' the copied master rows.
        NormalizeSeededMasterData(tempConnection)
        If Not DatabaseUpgradeHelper.EnsureClientDatabaseUpToDate(tempConnection) Then
            Throw New ApplicationException("تعذر استكمال ترقية بنية النسخة المؤقتة.")
        End If
    End Sub

    ' يمسح الحركات من قاعدة مفتوحة بالبنية والتعريفات الحالية زي ما هي. لو forReset (الافتراضي)
    ' بيمسح كل الجداول اللي مش من الأساسيات ومعاها الجداول الإضافية، مع ترك جداول النظام
    ' والإعدادات. من غيره بيمسح الحركات بس ويسيب جدول ترقيم القاعدة. القيود والتريجرات بتتوقف
    ' أثناء المسح وترجع بعده.
    Private Sub DeleteMovementsInPlace(connectionString As String, Optional forReset As Boolean = True)
        Using cn As New SqlConnection(connectionString)
            cn.Open()

            ' Lists every user table in dbo. The same list drives disabling and re-enabling, so
            ' constraints and triggers come back on every table, not only the emptied ones.
            Dim tables As New List(Of String)
            Using cmd As New SqlCommand("SELECT t.name FROM sys.tables t JOIN sys.schemas s ON s.schema_id = t.schema_id WHERE s.name = N'dbo' AND t.is_ms_shipped = 0", cn)
                Using reader = cmd.ExecuteReader()
                    While reader.Read()
                        tables.Add(reader.GetString(0))
                    End While
                End Using
            End Using

            Dim toDelete As List(Of String)
            ' Example in reset mode: "AccountingPartyRoleAlias" passes ShouldSeedTable but is in
            ' the extra deleted list, so it is emptied. "WhatsAppConfig" fails ShouldSeedTable but
            ' is kept by the settings list.
            If forReset Then
                ' كل اللي مش من الأساسيات ومعاه الجداول الإضافية، من غير جداول النظام والإعدادات.
                toDelete = tables.Where(Function(t) (Not ShouldSeedTable(t) OrElse ResetExtraDeletedTables.Contains(t, StringComparer.OrdinalIgnoreCase)) AndAlso
                                            Not ResetKeptSystemTables.Contains(t, StringComparer.OrdinalIgnoreCase) AndAlso
                                            Not ResetKeptSettingTables.Contains(t, StringComparer.OrdinalIgnoreCase)).ToList()
            Else
                ' الحركات بس (الجداول اللي مش بتتنسخ كأساسيات)، مع ترك جدول ترقيم القاعدة.
                toDelete = tables.Where(Function(t) Not ShouldSeedTable(t) AndAlso
                           Not String.Equals(t, "SchemaVersionHistory", StringComparison.OrdinalIgnoreCase)).ToList()
            End If

            ' Every statement runs on the one open connection with no timeout, because large
            ' DELETEs can take longer than the default limit.
            Dim runSql As Action(Of String) = Sub(sql As String)
                                                  Using cmd As New SqlCommand(sql, cn)
                                                      cmd.CommandTimeout = 0
                                                      cmd.ExecuteNonQuery()
                                                  End Using
                                              End Sub

            ' Constraints and triggers go off on all tables first, so parent rows can be deleted
            ' while kept child rows still point at them, and delete triggers write nothing.
            For Each tableName In tables
                Dim fullName = "[dbo].[" & tableName.Replace("]", "]]") & "]"
                runSql("ALTER TABLE " & fullName & " NOCHECK CONSTRAINT ALL; DISABLE TRIGGER ALL ON " & fullName & ";")
            Next

            Try
                ' Order between tables does not matter here because every foreign key is disabled.
                For Each tableName In toDelete
                    Dim fullName = "[dbo].[" & tableName.Replace("]", "]]") & "]"
                    runSql("DELETE FROM " & fullName & ";")
                    ' Reseeds only identities that have handed out a value (last_value not null).
                    ' RESEED 0 on such a table makes the next insert get 1 for a seed-1,
                    ' increment-1 identity.
                    runSql("IF EXISTS (SELECT 1 FROM sys.identity_columns WHERE object_id = OBJECT_ID(N'" & fullName.Replace("'", "''") & "') AND last_value IS NOT NULL) " &
                           "DBCC CHECKIDENT ('" & fullName.Replace("'", "''") & "', RESEED, 0) WITH NO_INFOMSGS;")
                Next
            Finally
                ' Runs even when a DELETE failed, so the database is never left with triggers off.
                For Each tableName In tables
                    Dim fullName = "[dbo].[" & tableName.Replace("]", "]]") & "]"
                    runSql("ENABLE TRIGGER ALL ON " & fullName & ";")
                    Try
                        ' WITH CHECK validates existing rows. When kept rows reference deleted
                        ' ones, for example a kept row pointing at a removed invoice, it fails and
                        ' the fallback enables the constraints without validating, leaving them
                        ' untrusted.
                        runSql("ALTER TABLE " & fullName & " WITH CHECK CHECK CONSTRAINT ALL;")
                    Catch
                        runSql("ALTER TABLE " & fullName & " WITH NOCHECK CHECK CONSTRAINT ALL;")
                    End Try
                Next
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' The root of the system drive, for example "C:\". Mono has no system directory (it is
    ''' empty), so there the root of the file system is used.
    ''' </summary>
    Friend Function SystemDriveRoot() As String
        Return Path.GetPathRoot(If(Environment.SystemDirectory = "", Path.DirectorySeparatorChar.ToString(), Environment.SystemDirectory))
    End Function

    ''' <summary>
    ''' Walks the InnerException chain from outer to inner, skips messages already seen, and joins
    ''' the rest with " | ". Example: messages A, then B, then A again give "A | B".
    ''' </summary>
    Public Function DescribeErrorChain(ex As Exception) As String
        Dim texts As New List(Of String)()
        Dim current = ex
        While current IsNot Nothing
            If Not texts.Contains(current.Message) Then texts.Add(current.Message)
            current = current.InnerException
        End While
        Return String.Join(" | ", texts)
    End Function

    Private Function TableExists(cn As SqlConnection, tableName As String) As Boolean
        ' OBJECT_ID with type 'U' returns a value only for a user table in dbo. The name is
        ' appended unquoted after "dbo.".
        Using cmd As New SqlCommand("SELECT CASE WHEN OBJECT_ID(N'dbo.' + @T, N'U') IS NULL THEN 0 ELSE 1 END", cn)
            cmd.Parameters.AddWithValue("@T", tableName)
            Return Convert.ToInt32(cmd.ExecuteScalar()) = 1
        End Using
    End Function

    ' ينضف كل بيانات هذا العميل والفروع من نسخة قاعدة الإدارة المؤقتة: الفروع وحساباتها، العملاء
    ' والموردين غير النقديين وحساباتهم، الموظفين والمستخدمين غير الأدمن، وبيانات الشركة والربط
    ' بالمنصات الخارجية.
    Private Sub CleanDefaultClientData(connectionString As String)
        ' Everything runs as one batch on a single connection with no timeout, because the deletes
        ' touch whole tables in the copied database.
        Using cn As New SqlConnection(connectionString)
            cn.Open()

            ' Inside one transaction with XACT_ABORT, so any error rolls back every step. Finance
            ' accounts owned by external warehouses, plus the two system branch accounts, are
            ' deleted after their AccountingFinanceMap rows, and the remaining accounts lose their
            ' warehouse link. Customers and suppliers survive only when their code is CASH or
            ' their name is one of the cash names. Ledger accounts of removed parties are deleted
            ' only when they have no child account and no other reference.
            Using cmd As New SqlCommand("
SET XACT_ABORT ON;
BEGIN TRAN;

-- Branches (external warehouses) and the money accounts that exist only because of them.
DECLARE @Ext TABLE (ID INT PRIMARY KEY);
INSERT @Ext SELECT WarehouseID FROM dbo.Warehouses WHERE WarehouseScope = N'External';
DECLARE @GoneFinance TABLE (ID INT PRIMARY KEY);
INSERT @GoneFinance SELECT AccountID FROM dbo.FinanceAccount
WHERE OwnerWarehouseID IN (SELECT ID FROM @Ext) OR AccountCode IN (N'SYS-BRANCH-TRANSIT', N'SYS-BRANCH-CURRENT');
IF OBJECT_ID(N'dbo.AccountingFinanceMap', N'U') IS NOT NULL
    DELETE FROM dbo.AccountingFinanceMap WHERE FinanceAccountID IN (SELECT ID FROM @GoneFinance);
DELETE FROM dbo.FinanceAccount WHERE AccountID IN (SELECT ID FROM @GoneFinance);
UPDATE dbo.FinanceAccount SET OwnerWarehouseID = NULL;
DELETE FROM dbo.Warehouses WHERE WarehouseID IN (SELECT ID FROM @Ext);
UPDATE dbo.Warehouses SET ServerAddress = NULL, IsReplicationEnabled = 0, IsLocked = 0, LockPasswordHash = NULL;

-- Customers / suppliers of this client (the cash ones stay) and their ledger sub-accounts.
DELETE FROM dbo.Customer
WHERE NOT (LTRIM(RTRIM(ISNULL(CustomerID, N''))) = N'CASH' OR LTRIM(RTRIM(ISNULL(Name, N''))) IN (N'عميل كاش', N'نقدي'));
IF OBJECT_ID(N'dbo.CustomerAddress', N'U') IS NOT NULL
    DELETE FROM dbo.CustomerAddress WHERE CustomerDbID NOT IN (SELECT ID FROM dbo.Customer);
DELETE FROM dbo.Supplier
WHERE NOT (LTRIM(RTRIM(ISNULL(SupplierID, N''))) = N'CASH' OR LTRIM(RTRIM(ISNULL(Name, N''))) = N'مورد نقدي');
IF OBJECT_ID(N'dbo.AccountingPartyAccount', N'U') IS NOT NULL
BEGIN
    DECLARE @GoneAcc TABLE (ID INT PRIMARY KEY);
    INSERT @GoneAcc SELECT DISTINCT pa.AccountID FROM dbo.AccountingPartyAccount pa
    WHERE (pa.PartyType = 'CUSTOMER' AND NOT EXISTS (SELECT 1 FROM dbo.Customer c WHERE c.ID = pa.PartyID))
       OR (pa.PartyType = 'SUPPLIER' AND NOT EXISTS (SELECT 1 FROM dbo.Supplier s WHERE s.ID = pa.PartyID));
    DELETE FROM dbo.AccountingPartyAccount WHERE AccountID IN (SELECT ID FROM @GoneAcc);
    DELETE a FROM dbo.AccountingAccount a
    WHERE a.AccountID IN (SELECT ID FROM @GoneAcc)
      AND NOT EXISTS (SELECT 1 FROM dbo.AccountingAccount ch WHERE ch.ParentID = a.AccountID)
      AND NOT EXISTS (SELECT 1 FROM dbo.AccountingPartyAccount p WHERE p.AccountID = a.AccountID)
      AND NOT EXISTS (SELECT 1 FROM dbo.AccountingFinanceMap m WHERE m.AccountID = a.AccountID)
      AND NOT EXISTS (SELECT 1 FROM dbo.AccountingSalesMap m WHERE m.AccountID = a.AccountID);
END;

-- Employees and program logins: admin only.
DELETE FROM dbo.Employee WHERE LTRIM(RTRIM(ISNULL(ProgramUserID, N''))) <> N'admin';
DELETE FROM dbo.Registration WHERE LTRIM(RTRIM(UserID)) <> N'admin';
IF OBJECT_ID(N'dbo.EmployeeRelative', N'U') IS NOT NULL DELETE FROM dbo.EmployeeRelative;
IF OBJECT_ID(N'dbo.EmployeeSalaryHistory', N'U') IS NOT NULL DELETE FROM dbo.EmployeeSalaryHistory;

-- Company identity and this client's integrations / platform links.
UPDATE dbo.Company SET CompanyName = N'الشركة الرئيسية', Address = N'-', ContactNo = N'-', EmailID = N'-', Logo = 0x,
    TIN = NULL, STNo = NULL, CIN = NULL, DefaultCustomerID = NULL,
    TalbatFtpUrl = NULL, TalbatFtpUsername = NULL, TalbatFtpPassword = NULL, TalbatLastStatus = NULL, TalbatLastSentAt = NULL,
    TalbatAutoSyncEnabled = 0;
DECLARE @t SYSNAME, @sql NVARCHAR(400);
DECLARE c CURSOR LOCAL FAST_FORWARD FOR
    SELECT name FROM sys.tables WHERE name IN (N'SalesMan', N'csuttes', N'LammaCatalogSyncState', N'LammaCustomerSyncState',
        N'FenvizoSupplierPlatformLink', N'FenvizoCatalogAccess', N'FenvizoJoinRequest', N'FenvizoPlatformReceipt', N'FenvizoAumetOrderItems',
        N'EmailSetting', N'ZkDeviceSettings', N'Activation', N'SyncClientProfile', N'BranchDirectory', N'MasterSyncDirty');
OPEN c; FETCH NEXT FROM c INTO @t;
WHILE @@FETCH_STATUS = 0
BEGIN
    SET @sql = N'DELETE FROM dbo.' + QUOTENAME(@t) + N';'; EXEC (@sql);
    FETCH NEXT FROM c INTO @t;
END;
CLOSE c; DEALLOCATE c;

COMMIT;", cn)
                ' In the batch above, staff rows other than admin go, along with every relative
                ' and salary-history row. The company row gets neutral identity values and empty
                ' integration fields. The cursor deletes from each listed table only if sys.tables
                ' has it, so absent tables are skipped without error.
                cmd.CommandTimeout = 0
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ' التنظيف الأخير: تفعيل حساب الأدمن بالباسورد الافتراضي، ضبط العميل الافتراضي للشركة على
    ' العميل الكاش، ومسح إعدادات الواتساب عشان تتعمل من جديد عند كل عميل.
    Private Sub FinishDefaultClientData(connectionString As String)
        Using cn As New SqlConnection(connectionString)
            cn.Open()

            ' Password gets the encrypted form that ModFunc.Encrypt returns for the literal
            ' "admin", not the plain text. DefaultCustomerID takes the lowest-ID CASH customer, or
            ' NULL when the subquery finds none.
            Using cmd As New SqlCommand("
UPDATE dbo.Registration SET Password = @Pwd, Active = N'Yes' WHERE LTRIM(RTRIM(UserID)) = @Admin;
UPDATE dbo.Company SET DefaultCustomerID = (SELECT TOP 1 ID FROM dbo.Customer WHERE LTRIM(RTRIM(ISNULL(CustomerID, N''))) = N'CASH' ORDER BY ID);
-- Its WorkspaceId (WhatsApp/Lamma) must differ per client: the program re-creates the row with NEWID() on first use.
IF OBJECT_ID(N'dbo.WhatsAppConfig', N'U') IS NOT NULL DELETE FROM dbo.WhatsAppConfig;", cn)
                ' The admin user ID is passed as a parameter and compared after trimming, so
                ' stored values with padding still match.
                cmd.Parameters.AddWithValue("@Pwd", ModFunc.Encrypt("admin"))
                cmd.Parameters.AddWithValue("@Admin", "admin")
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ' بيرجع اسم كل جدول فيه داتا مع عدد صفوفه.
    Private Function DescribeNonEmptyTables(connectionString As String) As String
        Dim sb As New StringBuilder()
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' Sums sys.partitions rows for index_id 0 (heap) or 1 (clustered), so each table is
            ' counted once whatever other indexes it has. The counts are metadata, not COUNT(*),
            ' and cover every schema, not only dbo.
            Using cmd As New SqlCommand("SELECT t.name, SUM(p.rows) FROM sys.tables t JOIN sys.partitions p ON p.object_id = t.object_id AND p.index_id IN (0, 1)
WHERE t.is_ms_shipped = 0 GROUP BY t.name HAVING SUM(p.rows) > 0 ORDER BY t.name", cn)
                Using reader = cmd.ExecuteReader()
                    While reader.Read()
                        ' Each line reads like "Product = 120". Tables with zero rows are left out
                        ' by the HAVING clause.
                        sb.AppendLine(reader.GetString(0) & " = " & Convert.ToInt64(reader.GetValue(1)).ToString())
                    End While
                End Using
            End Using
        End Using
        Return sb.ToString()
    End Function

    Public Function AddExternalBranchWarehouse(connectionString As String,
                                               branchName As String,
                                               branchServerAddress As String) As Integer
        ' Makes sure the warehouse columns used below exist before the duplicate check and the
        ' insert.
        WarehouseHelper.EnsureWarehouseSchema(connectionString)

        Using cn As New SqlConnection(connectionString)
            cn.Open()

            ' A row with a NULL IsActive counts as active, so it also blocks the name. Inactive
            ' warehouses with the same name do not.
            Using countCmd As New SqlCommand("SELECT COUNT(*) FROM dbo.Warehouses WHERE WarehouseName=@Name AND ISNULL(IsActive,1)=1", cn)
                countCmd.Parameters.AddWithValue("@Name", branchName)
                If Convert.ToInt32(countCmd.ExecuteScalar()) > 0 Then
                    Throw New ApplicationException("فيه مخزن أو فرع بنفس الاسم.")
                End If
            End Using

            ' The new branch is an external "Main" warehouse with replication on and no default
            ' role. SCOPE_IDENTITY returns the ID generated by this insert only, not one added by
            ' a trigger.
            Using cmd As New SqlCommand("
SET NOCOUNT ON;
INSERT INTO dbo.Warehouses (WarehouseName, IsActive, WarehouseScope, WarehouseKind, IsReplicationEnabled, ServerAddress, IsDefaultPurchase, IsDefaultSale, IsDefaultTransfer)
VALUES (@Name, 1, @External, @Main, 1, @Server, 0, 0, 0);
SELECT CAST(SCOPE_IDENTITY() AS INT);", cn)
                cmd.Parameters.AddWithValue("@Name", branchName)
                cmd.Parameters.AddWithValue("@External", "External")
                cmd.Parameters.AddWithValue("@Main", "Main")
                ' A blank address is stored as NULL rather than an empty string.
                cmd.Parameters.AddWithValue("@Server", If(String.IsNullOrWhiteSpace(branchServerAddress), CType(DBNull.Value, Object), branchServerAddress.Trim()))
                Dim newId = Convert.ToInt32(cmd.ExecuteScalar())

                ' The location column may be new, so its schema is ensured before the new row is
                ' made its own location.
                WarehouseLocationHelper.EnsureWarehouseLocationSchema(connectionString)
                Using locCmd As New SqlCommand("UPDATE dbo.Warehouses SET LocationWarehouseID = WarehouseID WHERE WarehouseID = @ID", cn)
                    locCmd.Parameters.AddWithValue("@ID", newId)
                    locCmd.ExecuteNonQuery()
                End Using

                ' Cached warehouse lookups elsewhere in the program would not show the new branch
                ' without this.
                WarehouseHelper.InvalidateWarehouseLookupCache()
                Return newId
            End Using
        End Using
    End Function

    ' لما نعيد تجهيز فرع موجود، بنمسح بياناته المستوردة القديمة عند الإدارة (مبيعات/مشتريات/ورديات/
    ' مستندات وأرصدة) ونلغي رسايله المعلقة في الصادر، عشان الداتا الجديدة تتستورد من الصفر.
    Private Sub ResetBranchDataAtHq(connectionString As String, branchId As Integer)
        ' Each table pair is guarded by OBJECT_ID, so head offices without a given table skip that
        ' part. Detail rows are deleted before their headers. The document pair runs through
        ' sp_executesql, because naming a column that a table lacks would make the whole batch
        ' fail to compile. Pending outbox rows to this branch are set to status 2 with a
        ' cancellation message instead of being deleted.
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlCommand("
IF OBJECT_ID(N'dbo.RepSalesHeader', N'U') IS NOT NULL
BEGIN
    DELETE d FROM dbo.RepSalesDetail d JOIN dbo.RepSalesHeader h ON h.RepSalesID = d.RepSalesID WHERE h.SourceWarehouseID = @B;
    DELETE FROM dbo.RepSalesHeader WHERE SourceWarehouseID = @B;
END;
IF OBJECT_ID(N'dbo.RepPurchaseHeader', N'U') IS NOT NULL
BEGIN
    DELETE d FROM dbo.RepPurchaseDetail d JOIN dbo.RepPurchaseHeader h ON h.RepPurchaseID = d.RepPurchaseID WHERE h.SourceWarehouseID = @B;
    DELETE FROM dbo.RepPurchaseHeader WHERE SourceWarehouseID = @B;
END;
IF OBJECT_ID(N'dbo.RepPosShiftHeader', N'U') IS NOT NULL
BEGIN
    DELETE d FROM dbo.RepPosShiftDetail d JOIN dbo.RepPosShiftHeader h ON h.RepPosShiftID = d.RepPosShiftID WHERE h.SourceWarehouseID = @B;
    DELETE FROM dbo.RepPosShiftHeader WHERE SourceWarehouseID = @B;
END;
IF OBJECT_ID(N'dbo.RepBranchDocHeader', N'U') IS NOT NULL AND COL_LENGTH('dbo.RepBranchDocHeader', 'SourceWarehouseID') IS NOT NULL
    EXEC sp_executesql N'DELETE l FROM dbo.RepBranchDocLine l JOIN dbo.RepBranchDocHeader h ON h.RepDocID = l.RepDocID WHERE h.SourceWarehouseID = @B;
                         DELETE FROM dbo.RepBranchDocHeader WHERE SourceWarehouseID = @B;', N'@B INT', @B;
IF OBJECT_ID(N'dbo.BranchProductBalance', N'U') IS NOT NULL DELETE FROM dbo.BranchProductBalance WHERE BranchWarehouseID = @B;
IF OBJECT_ID(N'dbo.BranchFinanceBalance', N'U') IS NOT NULL DELETE FROM dbo.BranchFinanceBalance WHERE BranchWarehouseID = @B;
IF OBJECT_ID(N'dbo.SyncOutbox', N'U') IS NOT NULL
    UPDATE dbo.SyncOutbox SET Status = 2, LastError = N'Cancelled: branch got a new data file', UpdatedAt = GETDATE()
    WHERE TargetWarehouseID = @B AND Status <> 2;", cn)
                cmd.CommandTimeout = 0
                ' The same @B value filters every delete and the outbox update, so only this
                ' branch's rows change.
                cmd.Parameters.AddWithValue("@B", branchId)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Public Function GetExternalBranches(connectionString As String) As DataTable
        WarehouseHelper.EnsureWarehouseSchema(connectionString)

        Dim table As New DataTable()
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' NULL server addresses and replication flags come back as '' and 0, so callers
            ' reading the table never meet DBNull in these columns.
            Using cmd As New SqlCommand("SELECT WarehouseID, WarehouseName, ISNULL(ServerAddress, N'') AS ServerAddress, ISNULL(IsReplicationEnabled, 0) AS IsReplicationEnabled FROM dbo.Warehouses WHERE ISNULL(IsActive,1)=1 AND WarehouseScope=@External ORDER BY WarehouseName", cn)
                cmd.Parameters.AddWithValue("@External", "External")
                Using adp As New SqlDataAdapter(cmd)
                    adp.Fill(table)
                End Using
            End Using
        End Using

        Return table
    End Function

    Public Sub SetBranchServerAddress(connectionString As String,
                                      warehouseId As Integer,
                                      serverAddress As String)
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' Restricted to external warehouses, so an ID belonging to a local warehouse updates
            ' nothing. An unknown ID also updates nothing, without an error.
            Using cmd As New SqlCommand("UPDATE dbo.Warehouses SET ServerAddress=@Server WHERE WarehouseID=@ID AND WarehouseScope=@External", cn)
                cmd.Parameters.AddWithValue("@Server", If(String.IsNullOrWhiteSpace(serverAddress), CType(DBNull.Value, Object), serverAddress.Trim()))
                cmd.Parameters.AddWithValue("@ID", warehouseId)
                cmd.Parameters.AddWithValue("@External", "External")
                cmd.ExecuteNonQuery()
            End Using
        End Using
        ' Runs after the connection closes, so cached warehouse data is refreshed even when no row
        ' changed.
        WarehouseHelper.InvalidateWarehouseLookupCache()
    End Sub

    Private Sub ConfigurePackageAsBranch(branchConnectionString As String,
                                         branchWarehouseId As Integer,
                                         hqAddressFromBranch As String)
        ' The location column must exist before the branch warehouse is made its own location.
        WarehouseLocationHelper.EnsureWarehouseLocationSchema(branchConnectionString)
        Using cn As New SqlConnection(branchConnectionString)
            cn.Open()

            ' Inside the package copy: the branch warehouse is switched on and becomes its own
            ' location and the only default for purchase, sale and transfer. The head office gets
            ' the address the branch uses only where none is stored yet.
            Using cmd As New SqlCommand("
UPDATE dbo.Warehouses SET IsActive = 1, LocationWarehouseID = WarehouseID WHERE WarehouseID = @Branch;
UPDATE dbo.Warehouses SET
    IsDefaultPurchase = CASE WHEN WarehouseID = @Branch THEN 1 ELSE 0 END,
    IsDefaultSale = CASE WHEN WarehouseID = @Branch THEN 1 ELSE 0 END,
    IsDefaultTransfer = CASE WHEN WarehouseID = @Branch THEN 1 ELSE 0 END;
UPDATE dbo.Warehouses SET ServerAddress = @Hq WHERE IsHeadOffice = 1 AND ISNULL(ServerAddress, N'') = N'';", cn)
                cmd.Parameters.AddWithValue("@Branch", branchWarehouseId)
                cmd.Parameters.AddWithValue("@Hq", hqAddressFromBranch)
                cmd.ExecuteNonQuery()
            End Using

            ' Recomputes local warehouse roles on the same open connection, after the defaults
            ' above are set, for the branch warehouse ID.
            WarehouseLocationHelper.RecomputeLocalWarehouseRoles(cn, Nothing, branchWarehouseId, False)
        End Using
    End Sub

    ''' <summary>
    ''' Backs up the current database to the server's default backup folder, then brings the file
    ''' into the chosen folder. Example: a default path "D:\SQLBackup" and folder "E:\Out" give a
    ''' server file under D:\SQLBackup that is copied to E:\Out with the same name.
    ''' </summary>
    Public Function ExportCurrentDatabaseBackup(sourceConnectionString As String,
                                                outputFolder As String,
                                                ByRef backupFilePath As String,
                                                ByRef errorMessage As String) As Boolean
        backupFilePath = ""
        errorMessage = ""

        Try
            Dim normalizedSource = AppRuntimeSettings.NormalizeConnectionStringSetting(sourceConnectionString)
            If String.IsNullOrWhiteSpace(normalizedSource) Then
                errorMessage = "تعذر قراءة اتصال قاعدة البيانات الحالية."
                Return False
            End If

            outputFolder = (If(outputFolder, "")).Trim()
            If outputFolder = "" Then
                errorMessage = "تعذر تحديد مسار حفظ النسخة الاحتياطية."
                Return False
            End If

            Directory.CreateDirectory(outputFolder)

            Dim sourceBuilder As New SqlConnectionStringBuilder(normalizedSource)
            Dim sourceDbName = (If(sourceBuilder.InitialCatalog, "")).Trim()
            If sourceDbName = "" Then
                errorMessage = "تعذر تحديد اسم قاعدة البيانات الحالية."
                Return False
            End If

            ' The "_MASTER_" name carries a seconds-level timestamp, so two exports in different
            ' seconds produce different files.
            Dim backupFileName = sourceDbName & "_MASTER_" & DateTime.Now.ToString("yyyyMMdd_HHmmss") & ".bak"
            Dim defaultBackupPath = ""
            Dim generatedBackupFile = ""
            Dim desiredBackupFile = Path.Combine(outputFolder, backupFileName)

            Using cn As New SqlConnection(normalizedSource)
                cn.Open()

                Using instanceCmd As New SqlCommand("SELECT CAST(SERVERPROPERTY('InstanceDefaultBackupPath') AS NVARCHAR(4000))", cn)
                    Dim instancePathValue = instanceCmd.ExecuteScalar()
                    If instancePathValue IsNot Nothing AndAlso Not instancePathValue Is DBNull.Value Then
                        defaultBackupPath = instancePathValue.ToString().Trim()
                    End If
                End Using

                ' When the instance reports no default backup folder, SQL Server is asked to write
                ' straight into the chosen folder, and no copy is needed.
                If defaultBackupPath = "" Then
                    defaultBackupPath = outputFolder
                End If

                generatedBackupFile = Path.Combine(defaultBackupPath, backupFileName)

                Dim backupSql = "BACKUP DATABASE [" & sourceDbName.Replace("]", "]]") & "] " &
                                "TO DISK = @BackupPath " &
                                "WITH INIT, FORMAT, COPY_ONLY, SKIP, STATS = 10;"

                Using cmd As New SqlCommand(backupSql, cn)
                    cmd.CommandTimeout = 0
                    cmd.Parameters.AddWithValue("@BackupPath", generatedBackupFile)
                    cmd.ExecuteNonQuery()
                End Using
            End Using

            ' Covers the case where the server wrote straight into the chosen folder and this
            ' process can see the file there.
            If File.Exists(desiredBackupFile) Then
                backupFilePath = desiredBackupFile
                Return True
            End If

            ' Same path and file missing means the server wrote to a location this process cannot
            ' see, so there is nothing to copy.
            If String.Equals(generatedBackupFile, desiredBackupFile, StringComparison.OrdinalIgnoreCase) Then
                If File.Exists(generatedBackupFile) Then
                    backupFilePath = generatedBackupFile
                    Return True
                End If

                errorMessage = "تم تنفيذ أمر النسخ الاحتياطي لكن الملف لم يظهر في المسار المتوقع."
                Return False
            End If

            ' The server wrote to its own folder. Without read access from here, the error tells
            ' the user where the file sits on the server.
            If Not File.Exists(generatedBackupFile) Then
                errorMessage = "تم تنفيذ النسخ الاحتياطي على السيرفر لكن تعذر الوصول إلى ملف النسخة لنقله بجوار البرنامج." & vbCrLf &
                               "المسار على السيرفر: " & generatedBackupFile
                Return False
            End If

            File.Copy(generatedBackupFile, desiredBackupFile, True)
            backupFilePath = desiredBackupFile
            Return True
        Catch ex As Exception
            errorMessage = ex.Message
            Return False
        End Try
    End Function

    Private Function BuildRemoteConnectionString(baseConnectionString As String,
                                                 targetServerAddress As String,
                                                 databaseName As String) As String
        ' Keeps the normalized credentials and options and replaces only the server and catalog,
        ' so every derived connection logs in the same way as the source.
        Dim builder As New SqlConnectionStringBuilder(AppRuntimeSettings.NormalizeConnectionStringSetting(baseConnectionString))
        builder.DataSource = targetServerAddress.Trim()
        builder.InitialCatalog = databaseName.Trim()
        ' Multiple active result sets are turned on, and certificate validation is skipped for
        ' encrypted connections. A shorter connect timeout is raised to 15 seconds (5 becomes 15,
        ' 30 stays 30).
        builder.MultipleActiveResultSets = True
        builder.TrustServerCertificate = True
        If builder.ConnectTimeout < 15 Then builder.ConnectTimeout = 15
        Return builder.ConnectionString
    End Function

    Private Sub EnsureTargetDatabaseDoesNotExist(targetMasterConnectionString As String,
                                                 databaseName As String)
        Using cn As New SqlConnection(targetMasterConnectionString)
            cn.Open()

            ' TOP 1 1 returns Nothing when no database has that name, and 1 when it exists, which
            ' aborts before anything is created.
            Using cmd As New SqlCommand("SELECT TOP 1 1 FROM sys.databases WHERE name=@DatabaseName", cn)
                cmd.Parameters.AddWithValue("@DatabaseName", databaseName)
                Dim exists = cmd.ExecuteScalar()
                If exists IsNot Nothing Then
                    Throw New InvalidOperationException("قاعدة بيانات الفرع موجودة بالفعل على السيرفر المحدد. تم إيقاف التجهيز حتى لا يتم الكتابة فوق بيانات قائمة.")
                End If
            End Using
        End Using
    End Sub

    Private Sub CreateTargetDatabase(targetMasterConnectionString As String,
                                     databaseName As String)
        Dim escapedDbName = databaseName.Replace("]", "]]")
        Using cn As New SqlConnection(targetMasterConnectionString)
            cn.Open()

            ' The Arabic_CI_AS collation is set explicitly, so the new database does not take the
            ' target server's default. Scripted columns still carry their own collations because
            ' NoCollation is False.
            Using cmd As New SqlCommand("CREATE DATABASE [" & escapedDbName & "] COLLATE Arabic_CI_AS;", cn)
                cmd.CommandTimeout = 0
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Private Sub EnsureRemoteDatabaseLogin(targetMasterConnectionString As String,
                                          targetDatabaseConnectionString As String,
                                          loginName As String,
                                          loginPassword As String)
        ' A blank login name throws before any SQL runs. The name is then escaped twice: ']'
        ' doubled inside brackets and "'" doubled inside N'' literals.
        loginName = (If(loginName, "")).Trim()
        If loginName = "" Then
            Throw New InvalidOperationException("اسم مستخدم قاعدة البيانات غير صالح.")
        End If

        Dim escapedLogin = loginName.Replace("]", "]]")
        Dim escapedLoginLiteral = loginName.Replace("'", "''")
        Dim safePassword = (If(loginPassword, "")).Replace("'", "''")

        ' Creates the login with policy and expiry checks off if it is missing, otherwise resets
        ' its password and enables it. It then adds the login to sysadmin unless it is already a
        ' member. Running this again is harmless.
        Dim serverSql As String =
            "IF NOT EXISTS (SELECT 1 FROM sys.server_principals WHERE name = N'" & escapedLoginLiteral & "') " &
            "BEGIN " &
            "    CREATE LOGIN [" & escapedLogin & "] WITH PASSWORD = N'" & safePassword & "', CHECK_POLICY = OFF, CHECK_EXPIRATION = OFF; " &
            "END " &
            "ELSE " &
            "BEGIN " &
            "    ALTER LOGIN [" & escapedLogin & "] WITH PASSWORD = N'" & safePassword & "'; " &
            "    ALTER LOGIN [" & escapedLogin & "] ENABLE; " &
            "END; " &
            "IF NOT EXISTS (" &
            "    SELECT 1 " &
            "    FROM sys.server_role_members srm " &
            "    INNER JOIN sys.server_principals roles ON srm.role_principal_id = roles.principal_id " &
            "    INNER JOIN sys.server_principals members ON srm.member_principal_id = members.principal_id " &
            "    WHERE roles.name = N'sysadmin' AND members.name = N'" & escapedLoginLiteral & "') " &
            "BEGIN " &
            "    ALTER SERVER ROLE [sysadmin] ADD MEMBER [" & escapedLogin & "]; " &
            "END;"

        Using cn As New SqlConnection(targetMasterConnectionString)
            cn.Open()
            Using cmd As New SqlCommand(serverSql, cn)
                cmd.CommandTimeout = 0
                cmd.ExecuteNonQuery()
            End Using
        End Using

        ' Runs in the target database: maps the login to a user of the same name if missing, then
        ' adds it to db_owner. The server batch must have created the login first.
        Dim databaseSql As String =
            "IF NOT EXISTS (SELECT 1 FROM sys.database_principals WHERE name = N'" & escapedLoginLiteral & "') " &
            "BEGIN " &
            "    CREATE USER [" & escapedLogin & "] FOR LOGIN [" & escapedLogin & "]; " &
            "END; " &
            "IF NOT EXISTS (" &
            "    SELECT 1 " &
            "    FROM sys.database_role_members drm " &
            "    INNER JOIN sys.database_principals roles ON drm.role_principal_id = roles.principal_id " &
            "    INNER JOIN sys.database_principals members ON drm.member_principal_id = members.principal_id " &
            "    WHERE roles.name = N'db_owner' AND members.name = N'" & escapedLoginLiteral & "') " &
            "BEGIN " &
            "    ALTER ROLE [db_owner] ADD MEMBER [" & escapedLogin & "]; " &
            "END;"

        Using cn As New SqlConnection(targetDatabaseConnectionString)
            cn.Open()
            Using cmd As New SqlCommand(databaseSql, cn)
                cmd.CommandTimeout = 0
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Private Sub CloneSourceSchema(sourceConnectionString As String,
                                  targetDatabaseConnectionString As String)
        Dim sourceBuilder As New SqlConnectionStringBuilder(sourceConnectionString)
        Dim sourceDbName = (If(sourceBuilder.InitialCatalog, "")).Trim()

        If sourceDbName = "" Then
            Throw New InvalidOperationException("تعذر تحديد قاعدة البيانات المصدر لتجهيز الفرع.")
        End If

        ' The same SMO batches as the script exports, here run directly on the target instead of
        ' written to a file.
        Dim schemaScripts = BuildSchemaScripts(sourceConnectionString, sourceDbName)
        If schemaScripts.Count = 0 Then
            Throw New InvalidOperationException("تعذر إنشاء سكربت بنية قاعدة البيانات من الرئيسي.")
        End If

        Using targetConnection As New SqlConnection(targetDatabaseConnectionString)
            targetConnection.Open()

            ' Each batch runs alone, in SMO's dependency order. The first failing batch throws and
            ' leaves the target with only part of the schema.
            For Each schemaBatch In schemaScripts
                Dim normalizedBatch = NormalizeSchemaBatch(schemaBatch, sourceDbName)
                If String.IsNullOrWhiteSpace(normalizedBatch) Then
                    Continue For
                End If

                Using cmd As New SqlCommand(normalizedBatch, targetConnection)
                    cmd.CommandTimeout = 0
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
    End Sub

    Private Function BuildSchemaScripts(sourceConnectionString As String,
                                        sourceDatabaseName As String) As List(Of String)
        Dim schemaScripts As New List(Of String)()

        Using sourceConnection As New SqlConnection(sourceConnectionString)
            sourceConnection.Open()

            ' Wraps the already open connection, so SMO uses its credentials and the Using block
            ' closes it.
            Dim sourceServerConnection As New ServerConnection(sourceConnection)
            Dim sourceServer = New [Microsoft].SqlServer.Management.Smo.Server(sourceServerConnection)
            ' The SMO collection returns Nothing for an unknown name, which the check below turns
            ' into an error.
            Dim sourceDatabase = sourceServer.Databases(sourceDatabaseName)

            If sourceDatabase Is Nothing Then
                Throw New InvalidOperationException("قاعدة البيانات الرئيسية غير متاحة لإنشاء نسخة الفرع.")
            End If

            ' With WithDependencies, SMO orders creation so referenced objects come first. DriAll
            ' brings keys, defaults and constraints. USE statements, headers, permissions and
            ' filegroups are left out, so objects land on the target's default filegroup.
            Dim scripter As New Scripter(sourceServer)
            With scripter.Options
                .ScriptSchema = True
                .ScriptData = False
                .WithDependencies = True
                .DriAll = True
                .Indexes = True
                .Triggers = True
                .FullTextIndexes = True
                .XmlIndexes = True
                .IncludeHeaders = False
                .IncludeDatabaseContext = False
                .Permissions = False
                .SchemaQualify = True
                .SchemaQualifyForeignKeysReferences = True
                .NoFileGroup = True
                .NoCollation = False
                .NoIdentities = False
                .ScriptDrops = False
                ' With no batch terminator, each entry in the returned StringCollection is one
                ' batch without GO, which is what CloneSourceSchema executes one by one.
                .ScriptBatchTerminator = False
                .NoCommandTerminator = False
                .ContinueScriptingOnError = False
            End With

            ' Without any tables, views, procedures, functions or types there is nothing to
            ' script, and the empty list tells callers to stop.
            Dim objectUrns = CollectSchemaObjectUrns(sourceDatabase).ToArray()
            If objectUrns.Length = 0 Then
                Return schemaScripts
            End If

            Dim scriptLines As StringCollection = scripter.Script(objectUrns)
            For Each line As String In scriptLines
                If Not String.IsNullOrWhiteSpace(line) Then
                    schemaScripts.Add(line)
                End If
            Next
        End Using

        Return schemaScripts
    End Function

    Private Function CollectSchemaObjectUrns(sourceDatabase As [Microsoft].SqlServer.Management.Smo.Database) As List(Of [Microsoft].SqlServer.Management.Sdk.Sfc.Urn)
        Dim objectUrns As New List(Of [Microsoft].SqlServer.Management.Sdk.Sfc.Urn)()

        ' Only non-system objects of the four object collections are scripted. User-defined data
        ' types are added without that check.
        For Each item As [Microsoft].SqlServer.Management.Smo.Table In sourceDatabase.Tables
            If item IsNot Nothing AndAlso Not item.IsSystemObject Then
                objectUrns.Add(item.Urn)
            End If
        Next

        For Each item As [Microsoft].SqlServer.Management.Smo.View In sourceDatabase.Views
            If item IsNot Nothing AndAlso Not item.IsSystemObject Then
                objectUrns.Add(item.Urn)
            End If
        Next

        For Each item As [Microsoft].SqlServer.Management.Smo.StoredProcedure In sourceDatabase.StoredProcedures
            If item IsNot Nothing AndAlso Not item.IsSystemObject Then
                objectUrns.Add(item.Urn)
            End If
        Next

        For Each item As [Microsoft].SqlServer.Management.Smo.UserDefinedFunction In sourceDatabase.UserDefinedFunctions
            If item IsNot Nothing AndAlso Not item.IsSystemObject Then
                objectUrns.Add(item.Urn)
            End If
        Next

        For Each item As [Microsoft].SqlServer.Management.Smo.UserDefinedDataType In sourceDatabase.UserDefinedDataTypes
            If item IsNot Nothing Then
                objectUrns.Add(item.Urn)
            End If
        Next

        Return objectUrns
    End Function

    ''' <summary>
    ''' Drops USE lines and GO lines, then removes the "[db]." qualifier everywhere. Example: "USE
    ''' [INV]", "GO", "CREATE TABLE [INV].[dbo].[X] ..." becomes "CREATE TABLE [dbo].[X] ...". The
    ''' removal also applies inside string literals, since it is a plain text replace.
    ''' </summary>
    Private Function NormalizeSchemaBatch(batch As String,
                                          sourceDatabaseName As String) As String
        Dim kept As New List(Of String)()

        For Each rawLine In batch.Replace(vbCrLf, vbLf).Split(ChrW(10))
            Dim trimmed = rawLine.Trim()

            If trimmed.StartsWith("USE [", StringComparison.OrdinalIgnoreCase) Then
                Continue For
            End If

            ' SqlCommand cannot run GO, which is a client-side separator, so stray GO lines are
            ' taken out. File writers add their own GO after each batch.
            If trimmed.Equals("GO", StringComparison.OrdinalIgnoreCase) Then
                Continue For
            End If

            kept.Add(rawLine)
        Next

        Dim normalized = String.Join(vbCrLf, kept).Trim()
        ' A batch that held only USE or GO lines comes back empty, and callers skip it.
        If normalized = "" Then
            Return ""
        End If

        If sourceDatabaseName <> "" Then
            normalized = normalized.Replace("[" & sourceDatabaseName & "].", "")
        End If

        Return normalized
    End Function

    Private Sub SeedMasterData(sourceConnectionString As String,
                               targetConnectionString As String)
        ' Tables and order come from the source database, so the target must already contain each
        ' of them. CopySingleTable fails on a table the target lacks.
        Dim tables = GetTablesToSeed(sourceConnectionString)
        If tables.Count = 0 Then
            Return
        End If

        Using targetSetupConnection As New SqlConnection(targetConnectionString)
            targetSetupConnection.Open()
            ' Constraints are switched off on a short-lived connection before copying, so parent
            ' and child rows can arrive in any order. Triggers are not touched, and SqlBulkCopy
            ' does not fire them unless asked to.
            SetAllConstraintsState(targetSetupConnection, False)
        End Using

        Try
            Using sourceConnection As New SqlConnection(sourceConnectionString)
                sourceConnection.Open()

                Using targetConnection As New SqlConnection(targetConnectionString)
                    targetConnection.Open()

                    For Each tableName In tables
                        CopySingleTable(sourceConnection, targetConnection, tableName)
                    Next
                End Using
            End Using
        Finally
            ' Constraints come back WITH CHECK even when a copy failed. A validation error here is
            ' thrown from the Finally block.
            Using targetResetConnection As New SqlConnection(targetConnectionString)
                targetResetConnection.Open()
                SetAllConstraintsState(targetResetConnection, True)
            End Using
        End Try
    End Sub

    Private Function GetTablesToSeed(sourceConnectionString As String) As List(Of String)
        Dim result As New List(Of String)()

        Using cn As New SqlConnection(sourceConnectionString)
            cn.Open()

            Using cmd As New SqlCommand("SELECT t.name FROM sys.tables t INNER JOIN sys.schemas s ON s.schema_id = t.schema_id WHERE s.name = N'dbo' AND t.is_ms_shipped = 0 ORDER BY t.name", cn)
                Using reader = cmd.ExecuteReader()
                    While reader.Read()
                        Dim tableName = reader.GetString(0).Trim()
                        If ShouldSeedTable(tableName) Then
                            result.Add(tableName)
                        End If
                    End While
                End Using
            End Using
        End Using

        ' Sorted by GetSeedPriority, then by name. For example, Category (10) comes before Product
        ' (60), Warehouses (140) before FinanceAccount (150), and every unlisted table (1000)
        ' comes last in alphabetical order.
        Return result _
            .OrderBy(Function(name) GetSeedPriority(name)) _
            .ThenBy(Function(name) name, StringComparer.OrdinalIgnoreCase) _
            .ToList()
    End Function

    ''' <summary>
    ''' Three checks in order: exact name, prefix, keyword. Examples: "Product" passes all three,
    ''' "BranchSettings" fails on the "branch" prefix, "SalesInvoice" fails on the "invoice"
    ''' keyword, and a blank name is never seeded.
    ''' </summary>
    Private Function ShouldSeedTable(tableName As String) As Boolean
        If String.IsNullOrWhiteSpace(tableName) Then
            Return False
        End If

        If ExcludedSeedTables.Contains(tableName) Then
            Return False
        End If

        ' Lower-cased with invariant rules, so prefixes and keywords, all written in lower case,
        ' match whatever case the table name uses.
        Dim lowerName = tableName.Trim().ToLowerInvariant()

        For Each prefix In ExcludedSeedPrefixes
            If lowerName.StartsWith(prefix, StringComparison.Ordinal) Then
                Return False
            End If
        Next

        For Each keyword In ExcludedSeedKeywords
            If lowerName.Contains(keyword) Then
                Return False
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' Gives known parent tables fixed low numbers so they are copied before their dependants.
    ''' Matching is on the exact lower-cased name, so "Products" would get the default 1000.
    ''' </summary>
    Private Function GetSeedPriority(tableName As String) As Integer
        Dim lowerName = tableName.Trim().ToLowerInvariant()

        Select Case lowerName
            Case "category"
                Return 10
            Case "subcategory"
                Return 20
            Case "unitmaster"
                Return 30
            Case "product_groups"
                Return 40
            Case "product_description"
                Return 50
            Case "product"
                Return 60
            Case "product_join"
                Return 70
            Case "customer"
                Return 80
            Case "supplier"
                Return 90
            Case "registration"
                Return 100
            Case "employee"
                Return 110
            Case "employeerelative"
                Return 120
            Case "employeesalaryhistory"
                Return 130
            Case "warehouses"
                Return 140
            Case "financeaccount"
                Return 150
            Case Else
                Return 1000
        End Select
    End Function

    Private Sub SetAllConstraintsState(targetConnection As SqlConnection,
                                       enableConstraints As Boolean)
        Dim allTables As New List(Of String)()

        ' Covers user tables in every schema, with names already quoted by QUOTENAME, unlike the
        ' dbo-only lists used elsewhere.
        Using cmd As New SqlCommand("SELECT QUOTENAME(s.name) + N'.' + QUOTENAME(t.name) FROM sys.tables t INNER JOIN sys.schemas s ON s.schema_id=t.schema_id WHERE t.is_ms_shipped=0", targetConnection)
            Using reader = cmd.ExecuteReader()
                While reader.Read()
                    allTables.Add(reader.GetString(0))
                End While
            End Using
        End Using

        For Each tableName In allTables
            Dim sql As String
            ' WITH CHECK CHECK validates every existing row and marks the constraint trusted.
            ' NOCHECK only switches enforcement off for new rows.
            If enableConstraints Then
                sql = "ALTER TABLE " & tableName & " WITH CHECK CHECK CONSTRAINT ALL;"
            Else
                sql = "ALTER TABLE " & tableName & " NOCHECK CONSTRAINT ALL;"
            End If

            Using cmd As New SqlCommand(sql, targetConnection)
                cmd.CommandTimeout = 0
                cmd.ExecuteNonQuery()
            End Using
        Next
    End Sub

    Private Sub CopySingleTable(sourceConnection As SqlConnection,
                                targetConnection As SqlConnection,
                                tableName As String)
        ' Columns are read from the source, skipping computed and rowversion columns. A table left
        ' with none is not touched on the target.
        Dim columns = GetCopyableColumns(sourceConnection, tableName)
        If columns.Count = 0 Then
            Return
        End If

        Dim fullTableName = "[dbo].[" & tableName.Replace("]", "]]") & "]"
        Dim columnList = String.Join(", ", columns.Select(Function(name) "[" & name.Replace("]", "]]") & "]"))

        ' Target rows are removed first, including any the upgrade may have inserted, so the copy
        ' never collides with existing keys.
        Using deleteCmd As New SqlCommand("DELETE FROM " & fullTableName, targetConnection)
            deleteCmd.CommandTimeout = 0
            deleteCmd.ExecuteNonQuery()
        End Using

        Dim dt As New DataTable(tableName)

        ' The whole source table is loaded into memory before writing, so memory use grows with
        ' the largest table.
        Using adp As New SqlDataAdapter("SELECT " & columnList & " FROM " & fullTableName, sourceConnection)
            adp.SelectCommand.CommandTimeout = 0
            adp.Fill(dt)
        End Using

        If dt.Rows.Count > 0 Then
            ' KeepIdentity writes the source ID values unchanged, so references between copied
            ' tables stay valid. KeepNulls writes NULL instead of the target column default.
            Using bulk As New SqlBulkCopy(targetConnection, SqlBulkCopyOptions.KeepIdentity Or SqlBulkCopyOptions.KeepNulls, Nothing)
                bulk.DestinationTableName = fullTableName
                bulk.BulkCopyTimeout = 0

                ' Columns are mapped by name. Target columns missing from the source get their
                ' defaults, and source column order does not matter.
                For Each column As String In columns
                    bulk.ColumnMappings.Add(column, column)
                Next

                bulk.WriteToServer(dt)
            End Using
        End If

        ' After an explicit identity copy, the target identity is moved up to the highest copied
        ' value, so the next insert does not collide.
        If dt.Rows.Count > 0 AndAlso TableHasIdentityColumn(targetConnection, tableName) Then
            ReseedIdentity(targetConnection, tableName)
        End If
    End Sub

    Private Function GetCopyableColumns(connection As SqlConnection,
                                        tableName As String) As List(Of String)
        Dim columns As New List(Of String)()

        ' Computed and rowversion columns are excluded because SQL Server rejects explicit values
        ' for them in inserts and bulk copies.
        Dim sql As String = "SELECT c.name
FROM sys.columns c
INNER JOIN sys.tables t ON t.object_id = c.object_id
INNER JOIN sys.schemas s ON s.schema_id = t.schema_id
INNER JOIN sys.types ty ON ty.user_type_id = c.user_type_id
WHERE s.name = N'dbo'
  AND t.name = @TableName
  AND c.is_computed = 0
  AND ty.name NOT IN (N'timestamp', N'rowversion')
ORDER BY c.column_id;"

        Using cmd As New SqlCommand(sql, connection)
            cmd.Parameters.AddWithValue("@TableName", tableName)

            Using reader = cmd.ExecuteReader()
                While reader.Read()
                    columns.Add(reader.GetString(0))
                End While
            End Using
        End Using

        Return columns
    End Function

    Private Function TableHasIdentityColumn(connection As SqlConnection,
                                            tableName As String) As Boolean
        ' Any row means the dbo table has an identity column. ExecuteScalar returns Nothing when
        ' there is none.
        Using cmd As New SqlCommand("SELECT TOP 1 1 FROM sys.identity_columns ic INNER JOIN sys.tables t ON t.object_id = ic.object_id INNER JOIN sys.schemas s ON s.schema_id = t.schema_id WHERE s.name=N'dbo' AND t.name=@TableName", connection)
            cmd.Parameters.AddWithValue("@TableName", tableName)
            Return cmd.ExecuteScalar() IsNot Nothing
        End Using
    End Function

    Private Sub ReseedIdentity(connection As SqlConnection,
                               tableName As String)
        Dim fullTableName = "[dbo].[" & tableName.Replace("]", "]]") & "]"
        Dim nextValue As Decimal = 0D

        ' Finds the identity column name, then reads MAX of it through dynamic SQL, because a
        ' column name cannot be a parameter. A table without an identity yields 0.
        Using cmd As New SqlCommand("
DECLARE @ColumnName SYSNAME;
SELECT TOP 1 @ColumnName = c.name
FROM sys.identity_columns ic
INNER JOIN sys.columns c ON c.object_id = ic.object_id AND c.column_id = ic.column_id
INNER JOIN sys.tables t ON t.object_id = ic.object_id
INNER JOIN sys.schemas s ON s.schema_id = t.schema_id
WHERE s.name=N'dbo' AND t.name=@TableName;

IF @ColumnName IS NULL
BEGIN
    SELECT CAST(0 AS DECIMAL(18,0));
END
ELSE
BEGIN
    DECLARE @Sql NVARCHAR(MAX) = N'SELECT ISNULL(MAX(' + QUOTENAME(@ColumnName) + N'), 0) FROM [dbo].' + QUOTENAME(@TableName);
    EXEC sp_executesql @Sql;
END", connection)
            cmd.Parameters.AddWithValue("@TableName", tableName)
            Dim maxValue = cmd.ExecuteScalar()

            If maxValue IsNot Nothing AndAlso Not maxValue Is DBNull.Value Then
                ' Decimal holds int, bigint and decimal identity values alike. A parse failure
                ' leaves 0.
                Decimal.TryParse(maxValue.ToString(), nextValue)
            End If
        End Using

        ' RESEED to the current maximum makes the next insert get maximum plus increment. For
        ' example, a maximum of 250 gives 251.
        Using reseedCmd As New SqlCommand("DBCC CHECKIDENT ('" & fullTableName & "', RESEED, " & nextValue.ToString(System.Globalization.CultureInfo.InvariantCulture) & ");", connection)
            reseedCmd.CommandTimeout = 0
            reseedCmd.ExecuteNonQuery()
        End Using
    End Sub

    Private Sub NormalizeSeededMasterData(targetConnectionString As String)
        ' Runs the same SQL that ExportCurrentDatabaseSeedScript writes into its script, so both
        ' paths zero the same columns.
        Dim normalizeSql = GetNormalizeSeededMasterDataSql()
        Using cn As New SqlConnection(targetConnectionString)
            cn.Open()
            Using cmd As New SqlCommand(normalizeSql, cn)
                cmd.CommandTimeout = 0
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Private Function GetNormalizeSeededMasterDataSql() As String
        ' Each UPDATE is guarded by OBJECT_ID and COL_LENGTH and wrapped in EXEC, so the batch
        ' still compiles and skips that step when a table or column is missing.
        Return "IF OBJECT_ID(N'dbo.Product', N'U') IS NOT NULL AND COL_LENGTH('dbo.Product', 'OpeningStock') IS NOT NULL
BEGIN
    EXEC(N'UPDATE dbo.Product SET OpeningStock = 0;');
END;

IF OBJECT_ID(N'dbo.FinanceAccount', N'U') IS NOT NULL AND COL_LENGTH('dbo.FinanceAccount', 'CurrentBalance') IS NOT NULL
BEGIN
    EXEC(N'UPDATE dbo.FinanceAccount SET CurrentBalance = 0;');
END;

IF OBJECT_ID(N'dbo.Customer', N'U') IS NOT NULL AND COL_LENGTH('dbo.Customer', 'OpeningBalance') IS NOT NULL
BEGIN
    EXEC(N'UPDATE dbo.Customer SET OpeningBalance = 0;');
END;

IF OBJECT_ID(N'dbo.Supplier', N'U') IS NOT NULL AND COL_LENGTH('dbo.Supplier', 'OpeningBalance') IS NOT NULL
BEGIN
    EXEC(N'UPDATE dbo.Supplier SET OpeningBalance = 0;');
END;"
    End Function

    ''' <summary>
    ''' Writes a batch that builds one ALTER TABLE per dbo table at script run time and runs them
    ''' all through sp_executesql. This covers tables the script itself just created. The CASE
    ''' compares a literal 1 or 0 to pick enable or disable.
    ''' </summary>
    Private Sub WriteConstraintsScript(writer As StreamWriter,
                                       enableConstraints As Boolean)
        writer.WriteLine("DECLARE @constraintSql NVARCHAR(MAX) = N'';")
        writer.WriteLine("SELECT @constraintSql = @constraintSql +")
        writer.WriteLine("    CASE WHEN " & If(enableConstraints, "1", "0") & " = 1")
        writer.WriteLine("         THEN N'ALTER TABLE ' + QUOTENAME(s.name) + N'.' + QUOTENAME(t.name) + N' WITH CHECK CHECK CONSTRAINT ALL;' + CHAR(13) + CHAR(10)")
        writer.WriteLine("         ELSE N'ALTER TABLE ' + QUOTENAME(s.name) + N'.' + QUOTENAME(t.name) + N' NOCHECK CONSTRAINT ALL;' + CHAR(13) + CHAR(10)")
        writer.WriteLine("    END")
        writer.WriteLine("FROM sys.tables t")
        writer.WriteLine("INNER JOIN sys.schemas s ON s.schema_id = t.schema_id")
        writer.WriteLine("WHERE t.is_ms_shipped = 0")
        writer.WriteLine("  AND s.name = N'dbo';")
        writer.WriteLine("EXEC sp_executesql @constraintSql;")
        writer.WriteLine("GO")
        writer.WriteLine()
    End Sub

    Private Sub WriteSeedDataForTable(sourceConnection As SqlConnection,
                                      writer As StreamWriter,
                                      tableName As String)
        ' Uses the same column filter as the live copy, so computed and rowversion values are
        ' never written to the script.
        Dim columns = GetCopyableColumns(sourceConnection, tableName)
        If columns.Count = 0 Then
            Return
        End If

        Dim fullTableName = "[dbo].[" & tableName.Replace("]", "]]") & "]"
        Dim columnList = String.Join(", ", columns.Select(Function(name) "[" & name.Replace("]", "]]") & "]"))
        Dim hasIdentity = TableHasIdentityColumn(sourceConnection, tableName)
        Dim tableHasRows = False

        Using cmd As New SqlCommand("SELECT " & columnList & " FROM " & fullTableName, sourceConnection)
            cmd.CommandTimeout = 0
            Using reader = cmd.ExecuteReader()
                While reader.Read()
                    ' The header and IDENTITY_INSERT ON are written only once the first row
                    ' appears, so an empty table produces no text at all.
                    If Not tableHasRows Then
                        tableHasRows = True
                        writer.WriteLine("-- Seed data: " & fullTableName)
                        If hasIdentity Then
                            writer.WriteLine("SET IDENTITY_INSERT " & fullTableName & " ON;")
                        End If
                    End If

                    Dim values As New List(Of String)()
                    For fieldIndex = 0 To reader.FieldCount - 1
                        values.Add(FormatSqlValue(reader.GetValue(fieldIndex)))
                    Next

                    ' One INSERT per row, with values in the column order of the SELECT. All rows
                    ' of a table share one batch that ends with GO.
                    writer.WriteLine("INSERT INTO " & fullTableName & " (" & columnList & ") VALUES (" & String.Join(", ", values) & ");")
                End While
            End Using
        End Using

        If tableHasRows Then
            If hasIdentity Then
                ' SQL Server allows IDENTITY_INSERT on only one table at a time per session, so it
                ' is switched off before the next table's block.
                writer.WriteLine("SET IDENTITY_INSERT " & fullTableName & " OFF;")
            End If
            writer.WriteLine("GO")
            writer.WriteLine()
        End If
    End Sub

    ''' <summary>
    ''' Turns a reader value into a T-SQL literal. Examples: "O'Neil" becomes N'O''Neil', True
    ''' becomes 1, bytes 0A 0B become 0x0A0B, and 1234.5 prints with a dot whatever the local
    ''' culture.
    ''' </summary>
    Private Function FormatSqlValue(value As Object) As String
        If value Is Nothing OrElse value Is DBNull.Value Then
            Return "NULL"
        End If

        If TypeOf value Is String Then
            Return "N'" & value.ToString().Replace("'", "''") & "'"
        End If

        If TypeOf value Is Char Then
            Return "N'" & value.ToString().Replace("'", "''") & "'"
        End If

        If TypeOf value Is Boolean Then
            Return If(CBool(value), "1", "0")
        End If

        If TypeOf value Is DateTime Then
            Dim dateValue = CDate(value)
            ' Written as an ISO-style text cast to DATETIME with milliseconds, so the literal does
            ' not depend on server language or date format settings.
            Return "CAST(N'" & dateValue.ToString("yyyy-MM-ddTHH:mm:ss.fff", System.Globalization.CultureInfo.InvariantCulture) & "' AS DATETIME)"
        End If

        If TypeOf value Is Guid Then
            Return "CAST('" & value.ToString().Replace("'", "''") & "' AS UNIQUEIDENTIFIER)"
        End If

        If TypeOf value Is Byte() Then
            Dim bytes = DirectCast(value, Byte())
            If bytes.Length = 0 Then
                Return "0x"
            End If

            Return "0x" & BitConverter.ToString(bytes).Replace("-", "")
        End If

        If TypeOf value Is Byte OrElse TypeOf value Is SByte OrElse TypeOf value Is Int16 OrElse TypeOf value Is UInt16 OrElse
           TypeOf value Is Int32 OrElse TypeOf value Is UInt32 OrElse TypeOf value Is Int64 OrElse TypeOf value Is UInt64 OrElse
           TypeOf value Is Decimal OrElse TypeOf value Is Double OrElse TypeOf value Is Single Then
            Return Convert.ToString(value, System.Globalization.CultureInfo.InvariantCulture)
        End If

        ' Any other type, such as TimeSpan or DateTimeOffset, becomes a quoted Unicode string that
        ' SQL Server converts implicitly on insert.
        Return "N'" & value.ToString().Replace("'", "''") & "'"
    End Function

    Private Function GetServerAddressFromConnectionString(connectionString As String) As String
        If String.IsNullOrWhiteSpace(connectionString) Then
            Return ""
        End If

        Dim builder As New SqlConnectionStringBuilder(AppRuntimeSettings.NormalizeConnectionStringSetting(connectionString))
        Return (If(builder.DataSource, "")).Trim()
    End Function

End Module
