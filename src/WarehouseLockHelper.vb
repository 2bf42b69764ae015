''' <summary>
''' Guards warehouses that carry a password lock. Each row of dbo.Warehouses stores a lock flag and
''' a salted PBKDF2 hash, and the password is asked for before a form may use a locked warehouse.
''' Successful unlocks are kept per form in an in-memory map, shared under one sync object, until
''' that form closes. Every lock save made here clears that warehouse from all forms, so the next
''' use prompts again. Callers use the map to hide locked warehouses, as id lists or as SQL NOT IN
''' fragments. AttachWarehouseLockGuard makes combo boxes prompt on selection and revert on failure.
''' </summary>
Public Module WarehouseLockHelper
    Public Const WarehouseLockManagePermissionKey As String = "warehouse_lock_manage"
    Public Const WarehouseLockResetPasswordPermissionKey As String = "warehouse_lock_reset_password"

    ''' <summary>
    ''' Written as the first $-separated field of every hash, and VerifyWarehousePassword rejects a
    ''' stored value whose first field differs.
    ''' </summary>
    Private Const HashPrefix As String = "pbkdf2"
    ''' <summary>
    ''' The count is written into each hash, so changing it affects only new hashes; existing ones
    ''' still verify with their recorded count.
    ''' </summary>
    Private Const HashIterations As Integer = 20000
    Private Const MaxPasswordAttempts As Integer = 3
    ''' <summary>
    ''' Guards both dictionaries below, which event handlers and helper calls read and write.
    ''' </summary>
    Private ReadOnly _unlockSyncRoot As New Object()
    ''' <summary>
    ''' Form to the set of warehouse ids unlocked in it; an entry is created on the first unlock and
    ''' removed when the form raises FormClosed.
    ''' </summary>
    Private ReadOnly _unlockedByForm As New Dictionary(Of Form, HashSet(Of Integer))()
    ''' <summary>
    ''' The last warehouse id seen selected in each guarded combo while it was visible to the form;
    ''' a failed unlock reverts the combo to it.
    ''' </summary>
    Private ReadOnly _lastAcceptedByCombo As New Dictionary(Of ComboBox, Integer)()

    ''' <summary>
    ''' Only positive ids the form may already see are recorded, so a locked selection that was
    ''' never unlocked is not kept as a revert target.
    ''' </summary>
    Private Sub RememberAcceptedWarehouseIfVisible(form As Form, combo As ComboBox)
        Dim selected = GetSelectedWarehouseId(combo)
        If Not selected.HasValue OrElse selected.Value <= 0 Then Return
        If Not IsWarehouseBalanceVisible(form, selected) Then Return

        SyncLock _unlockSyncRoot
            _lastAcceptedByCombo(combo) = selected.Value
        End SyncLock
    End Sub

    ''' <summary>
    ''' Returns Nothing when the combo never had an accepted selection, and the caller then leaves
    ''' the combo as it is.
    ''' </summary>
    Private Function GetLastAcceptedWarehouse(combo As ComboBox) As Integer?
        SyncLock _unlockSyncRoot
            Dim warehouseId As Integer
            If _lastAcceptedByCombo.TryGetValue(combo, warehouseId) Then
                Return warehouseId
            End If
        End SyncLock
        Return Nothing
    End Function

    ''' <summary>
    ''' Each statement adds its column only when COL_LENGTH reports it missing, so running them
    ''' again changes nothing; existing rows get IsLocked 0. A hash from HashWarehousePassword is 82
    ''' characters (13 for "pbkdf2$20000$", 24 for the salt, 1 separator, 44 for the key), well
    ''' within NVARCHAR(300).
    ''' </summary>
    Friend Function GetWarehouseLockSchemaSql() As String()
        Return New String() {
            "IF COL_LENGTH('dbo.Warehouses', 'IsLocked') IS NULL ALTER TABLE dbo.Warehouses ADD IsLocked BIT NOT NULL CONSTRAINT DF_Warehouses_IsLocked DEFAULT(0);",
            "IF COL_LENGTH('dbo.Warehouses', 'LockPasswordHash') IS NULL ALTER TABLE dbo.Warehouses ADD LockPasswordHash NVARCHAR(300) NULL;"
        }
    End Function

    ''' <summary>
    ''' One row of dbo.Warehouses as read by GetWarehouseLockInfo; PasswordHash is trimmed and empty
    ''' when no hash is stored.
    ''' </summary>
    Public Class WarehouseLockInfo
        Public Property WarehouseId As Integer
        Public Property WarehouseName As String = ""
        Public Property IsLocked As Boolean
        Public Property PasswordHash As String = ""
    End Class

    ''' <summary>
    ''' Returns Nothing for a non-positive id, a blank connection string, a failed schema check or a
    ''' missing row; connection and query errors propagate to the caller.
    ''' </summary>
    Public Function GetWarehouseLockInfo(connectionString As String, warehouseId As Integer) As WarehouseLockInfo
        If warehouseId <= 0 OrElse String.IsNullOrWhiteSpace(connectionString) Then Return Nothing
        If Not EnsureWarehouseSchema(connectionString) Then Return Nothing

        Using conn As New SqlClient.SqlConnection(connectionString)
            conn.Open()
            Using cmd As New SqlClient.SqlCommand("SELECT TOP 1 WarehouseID, WarehouseName, ISNULL(IsLocked,0) AS IsLocked, ISNULL(LockPasswordHash,N'') AS LockPasswordHash FROM dbo.Warehouses WHERE WarehouseID=@WarehouseID", conn)
                cmd.Parameters.Add("@WarehouseID", SqlDbType.Int).Value = warehouseId
                Using reader = cmd.ExecuteReader()
                    If Not reader.Read() Then Return Nothing
                    ' A row counts as locked only when its flag is set and a non-empty hash
                    ' exists, the same rule as the SQL in GetLockedWarehouseIds, so a flagged row
                    ' without a hash is treated as open.
                    Dim hash = reader("LockPasswordHash").ToString().Trim()
                    Return New WarehouseLockInfo() With {
                        .WarehouseId = CInt(reader("WarehouseID")),
                        .WarehouseName = reader("WarehouseName").ToString().Trim(),
                        .IsLocked = Convert.ToBoolean(reader("IsLocked")) AndAlso hash <> "",
                        .PasswordHash = hash
                    }
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Returns an empty set instead of throwing for a blank connection string or a failed schema
    ''' check; database errors still propagate.
    ''' </summary>
    Public Function GetLockedWarehouseIds(connectionString As String) As HashSet(Of Integer)
        Dim result As New HashSet(Of Integer)
        If String.IsNullOrWhiteSpace(connectionString) Then Return result
        If Not EnsureWarehouseSchema(connectionString) Then Return result

        Using conn As New SqlClient.SqlConnection(connectionString)
            conn.Open()
            Using cmd As New SqlClient.SqlCommand("SELECT WarehouseID FROM dbo.Warehouses WHERE ISNULL(IsLocked,0)=1 AND LTRIM(RTRIM(ISNULL(LockPasswordHash,N'')))<>N''", conn)
                Using reader = cmd.ExecuteReader()
                    Do While reader.Read()
                        result.Add(CInt(reader(0)))
                    Loop
                End Using
            End Using
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Each call hashes with a fresh random salt, so locking twice with the same password stores
    ''' two different strings.
    ''' </summary>
    Public Sub LockWarehouseWithPassword(connectionString As String, warehouseId As Integer, newPassword As String)
        ValidateNewPassword(newPassword)
        SaveWarehouseLockState(connectionString, warehouseId, True, HashWarehousePassword(newPassword))
    End Sub

    ''' <summary>
    ''' Same steps as LockWarehouseWithPassword; the flag is written as locked again together with
    ''' the new hash.
    ''' </summary>
    Public Sub ChangeWarehousePassword(connectionString As String, warehouseId As Integer, newPassword As String)
        ValidateNewPassword(newPassword)
        SaveWarehouseLockState(connectionString, warehouseId, True, HashWarehousePassword(newPassword))
    End Sub

    ''' <summary>
    ''' Passing Nothing as the hash makes SaveWarehouseLockState store NULL in LockPasswordHash.
    ''' </summary>
    Public Sub RemoveWarehouseLock(connectionString As String, warehouseId As Integer)
        SaveWarehouseLockState(connectionString, warehouseId, False, Nothing)
    End Sub

    ''' <summary>
    ''' Throws ArgumentException for a non-positive id and InvalidOperationException when the schema
    ''' step fails or no row matches.
    ''' </summary>
    Private Sub SaveWarehouseLockState(connectionString As String, warehouseId As Integer, isLocked As Boolean, passwordHash As String)
        If warehouseId <= 0 Then Throw New ArgumentException("اختر المخزن أولًا.")
        If Not EnsureWarehouseSchema(connectionString) Then Throw New InvalidOperationException("تعذر تجهيز جدول المخازن.")

        Using conn As New SqlClient.SqlConnection(connectionString)
            conn.Open()
            Using cmd As New SqlClient.SqlCommand("UPDATE dbo.Warehouses SET IsLocked=@IsLocked, LockPasswordHash=@Hash WHERE WarehouseID=@WarehouseID", conn)
                cmd.Parameters.Add("@IsLocked", SqlDbType.Bit).Value = isLocked
                ' An empty or missing hash is written as DBNull so the column holds NULL rather
                ' than an empty string.
                cmd.Parameters.Add("@Hash", SqlDbType.NVarChar, 300).Value =
                    If(String.IsNullOrEmpty(passwordHash), CType(DBNull.Value, Object), passwordHash)
                cmd.Parameters.Add("@WarehouseID", SqlDbType.Int).Value = warehouseId
                ' Zero affected rows means the id is not in the table; the exception also skips
                ' clearing cached unlocks.
                If cmd.ExecuteNonQuery() = 0 Then Throw New InvalidOperationException("المخزن غير موجود.")
            End Using
        End Using
        ' Runs only after the update succeeded, so every open form must enter the new password, or
        ' sees the warehouse open, on its next check.
        ForgetWarehouseUnlockEverywhere(warehouseId)
    End Sub

    Private Sub ValidateNewPassword(newPassword As String)
        ' Only the length check trims; the password is hashed untrimmed. "  ab " fails (2
        ' characters after trimming), while " abcd" passes and is hashed with its leading space.
        If String.IsNullOrEmpty(newPassword) OrElse newPassword.Trim().Length < 4 Then
            Throw New ArgumentException("باسورد المخزن يجب ألا يقل عن 4 حروف/أرقام.")
        End If
    End Sub

    Public Function HashWarehousePassword(password As String) As String
        ' VB array bounds are inclusive, so salt(15) is a 16-byte salt.
        Dim salt(15) As Byte
        Using rng As New Security.Cryptography.RNGCryptoServiceProvider()
            rng.GetBytes(salt)
        End Using

        Using derive As New Security.Cryptography.Rfc2898DeriveBytes(password, salt, HashIterations)
            Dim hash = derive.GetBytes(32)
            ' Stored layout is prefix$iterations$salt$key, with salt and key in base64;
            ' VerifyWarehousePassword parses exactly these four fields.
            Return HashPrefix & "$" & HashIterations.ToString() & "$" &
                   Convert.ToBase64String(salt) & "$" & Convert.ToBase64String(hash)
        End Using
    End Function

    ''' <summary>
    ''' Returns False instead of throwing for an empty password, a blank hash, a wrong prefix or
    ''' field count, a non-positive count or invalid base64.
    ''' </summary>
    Public Function VerifyWarehousePassword(password As String, storedHash As String) As Boolean
        If String.IsNullOrEmpty(password) OrElse String.IsNullOrWhiteSpace(storedHash) Then Return False
        ' The base64 alphabet has no '$', so a well-formed hash splits into exactly four parts.
        Dim parts = storedHash.Trim().Split("$"c)
        If parts.Length <> 4 OrElse parts(0) <> HashPrefix Then Return False

        Dim iterations As Integer
        If Not Integer.TryParse(parts(1), iterations) OrElse iterations <= 0 Then Return False

        Try
            Dim salt = Convert.FromBase64String(parts(2))
            Dim expected = Convert.FromBase64String(parts(3))
            Using derive As New Security.Cryptography.Rfc2898DeriveBytes(password, salt, iterations)
                ' Derives as many bytes as were stored, so the comparison follows the stored key
                ' length rather than a fixed 32.
                Dim actual = derive.GetBytes(expected.Length)
                Dim diff As Integer = 0
                ' Differences are OR-ed over every byte instead of returning at the first
                ' mismatch, so the loop runs the full length whatever the input.
                For i = 0 To expected.Length - 1
                    diff = diff Or (expected(i) Xor actual(i))
                Next
                Return diff = 0
            End Using
        Catch
            ' Reached when a base64 field cannot be decoded.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Checks only the in-memory map; no database access and no prompt.
    ''' </summary>
    Public Function IsWarehouseUnlockedInForm(form As Form, warehouseId As Integer) As Boolean
        If form Is Nothing OrElse warehouseId <= 0 Then Return False
        SyncLock _unlockSyncRoot
            Dim warehouses As HashSet(Of Integer) = Nothing
            Return _unlockedByForm.TryGetValue(form, warehouses) AndAlso warehouses.Contains(warehouseId)
        End SyncLock
    End Function

    Private Sub RememberWarehouseUnlock(form As Form, warehouseId As Integer)
        If form Is Nothing OrElse warehouseId <= 0 Then Return

        ' Set only when the form gets its first set, so FormClosed is hooked once per form;
        ' AddHandler runs after the lock is released.
        Dim hookClosed As Boolean = False
        SyncLock _unlockSyncRoot
            Dim warehouses As HashSet(Of Integer) = Nothing
            If Not _unlockedByForm.TryGetValue(form, warehouses) Then
                warehouses = New HashSet(Of Integer)()
                _unlockedByForm(form) = warehouses
                hookClosed = True
            End If
            warehouses.Add(warehouseId)
        End SyncLock

        If hookClosed Then
            AddHandler form.FormClosed, AddressOf OnUnlockedFormClosed
        End If
    End Sub

    ''' <summary>
    ''' Unhooks itself and drops the form's entry, so the map holds no reference to a closed form
    ''' and a new form instance starts with nothing unlocked.
    ''' </summary>
    Private Sub OnUnlockedFormClosed(sender As Object, e As FormClosedEventArgs)
        Dim form = TryCast(sender, Form)
        If form Is Nothing Then Return
        RemoveHandler form.FormClosed, AddressOf OnUnlockedFormClosed
        SyncLock _unlockSyncRoot
            _unlockedByForm.Remove(form)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Clears the id from every form's set but keeps the sets, so each form's FormClosed hook stays
    ''' valid.
    ''' </summary>
    Private Sub ForgetWarehouseUnlockEverywhere(warehouseId As Integer)
        SyncLock _unlockSyncRoot
            For Each warehouses In _unlockedByForm.Values
                warehouses.Remove(warehouseId)
            Next
        End SyncLock
    End Sub

    ''' <summary>
    ''' If the locked ids cannot be read, the set is empty and nothing is hidden. A warehouse
    ''' unlocked in form or in trustedForm is left out; the result is sorted ascending.
    ''' </summary>
    Public Function GetLockedWarehouseIdsHiddenFromForm(connectionString As String, form As Form, Optional trustedForm As Form = Nothing) As List(Of Integer)
        Dim result As New List(Of Integer)
        Dim lockedIds As HashSet(Of Integer)
        Try
            lockedIds = GetLockedWarehouseIds(connectionString)
        Catch
            lockedIds = New HashSet(Of Integer)()
        End Try

        For Each warehouseId In lockedIds
            If IsWarehouseUnlockedInForm(form, warehouseId) Then Continue For
            If trustedForm IsNot Nothing AndAlso IsWarehouseUnlockedInForm(trustedForm, warehouseId) Then Continue For
            result.Add(warehouseId)
        Next
        result.Sort()
        Return result
    End Function

    ''' <summary>
    ''' Skips disposed forms, whose entries may still be in the map when FormClosed never ran.
    ''' </summary>
    Private Function IsWarehouseUnlockedInAnyOpenForm(warehouseId As Integer) As Boolean
        SyncLock _unlockSyncRoot
            For Each item In _unlockedByForm
                If item.Value.Contains(warehouseId) AndAlso Not item.Key.IsDisposed Then
                    Return True
                End If
            Next
        End SyncLock
        Return False
    End Function

    ''' <summary>
    ''' Used for lookups that have no owning form: a warehouse unlocked in any open form stays
    ''' visible. Locked ids {7,3} with none unlocked give " AND ISNULL(col,0) NOT IN (3,7) ", and
    ''' ISNULL keeps NULL rows from dropping out of the NOT IN test.
    ''' </summary>
    Public Function GetLookupHiddenWarehouseFilterSql(columnExpression As String) As String
        Dim lockedIds As HashSet(Of Integer)
        Try
            ' On a read failure no filter is returned, so every row stays visible.
            lockedIds = GetLockedWarehouseIds(cs)
        Catch
            Return ""
        End Try

        Dim hidden As New List(Of Integer)
        For Each warehouseId In lockedIds
            If Not IsWarehouseUnlockedInAnyOpenForm(warehouseId) Then hidden.Add(warehouseId)
        Next
        If hidden.Count = 0 Then Return ""
        hidden.Sort()
        Return " AND ISNULL(" & columnExpression & ",0) NOT IN (" & String.Join(",", hidden) & ") "
    End Function

    ''' <summary>
    ''' Same fragment as GetLookupHiddenWarehouseFilterSql, but visibility depends only on form and
    ''' trustedForm, not on other open forms.
    ''' </summary>
    Public Function GetHiddenWarehouseFilterSql(form As Form, columnExpression As String, Optional trustedForm As Form = Nothing) As String
        Dim hidden = GetLockedWarehouseIdsHiddenFromForm(cs, form, trustedForm)
        If hidden.Count = 0 Then Return ""
        Return " AND ISNULL(" & columnExpression & ",0) NOT IN (" & String.Join(",", hidden) & ") "
    End Function

    ''' <summary>
    ''' A missing or non-positive id counts as visible. Unlike the filter methods, a database error
    ''' here makes the warehouse not visible.
    ''' </summary>
    Public Function IsWarehouseBalanceVisible(form As Form, warehouseId As Integer?, Optional trustedForm As Form = Nothing) As Boolean
        If Not warehouseId.HasValue OrElse warehouseId.Value <= 0 Then Return True
        If IsWarehouseUnlockedInForm(form, warehouseId.Value) Then Return True
        If trustedForm IsNot Nothing AndAlso IsWarehouseUnlockedInForm(trustedForm, warehouseId.Value) Then Return True

        Try
            Dim info = GetWarehouseLockInfo(cs, warehouseId.Value)
            Return info Is Nothing OrElse Not info.IsLocked
        Catch
            Return False
        End Try
    End Function

    Public Function EnsureWarehouseUnlocked(owner As Form, combo As ComboBox, Optional trustedForm As Form = Nothing) As Boolean
        Return EnsureWarehouseUnlocked(owner, GetSelectedWarehouseId(combo), trustedForm)
    End Function

    ''' <summary>
    ''' Returns True without a prompt when there is no id, when owner already unlocked it, or when
    ''' the warehouse is not locked. An unlock held by trustedForm is copied to owner. Otherwise it
    ''' gives up to MaxPasswordAttempts prompts.
    ''' </summary>
    Public Function EnsureWarehouseUnlocked(owner As Form, warehouseId As Integer?, Optional trustedForm As Form = Nothing) As Boolean
        If Not warehouseId.HasValue OrElse warehouseId.Value <= 0 Then Return True
        Dim warehouseIdValue = warehouseId.Value

        If IsWarehouseUnlockedInForm(owner, warehouseIdValue) Then Return True
        If trustedForm IsNot Nothing AndAlso IsWarehouseUnlockedInForm(trustedForm, warehouseIdValue) Then
            RememberWarehouseUnlock(owner, warehouseIdValue)
            Return True
        End If

        Dim info As WarehouseLockInfo
        Try
            info = GetWarehouseLockInfo(cs, warehouseIdValue)
        Catch ex As Exception
            ' A hidden or missing owner is not used as the message parent.
            MessageBox.Show(If(owner IsNot Nothing AndAlso owner.Visible, owner, Nothing),
                            "تعذر التحقق من قفل المخزن." & vbCrLf & ex.Message,
                            "المخازن", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

        ' A warehouse row that no longer exists is treated as unlocked.
        If info Is Nothing OrElse Not info.IsLocked Then Return True

        Dim dialogOwner As System.Windows.Forms.IWin32Window =
            If(owner IsNot Nothing AndAlso owner.Visible, owner, Nothing)

        For attempt = 1 To MaxPasswordAttempts
            Dim password As String
            ' The second argument is True from the second attempt on. Cancelling any prompt
            ' returns False at once without the wrong-password message.
            Using dlg As New WarehousePasswordPromptDialog(info.WarehouseName, attempt > 1)
                If dlg.ShowDialog(dialogOwner) <> DialogResult.OK Then Return False
                password = dlg.Password
            End Using

            If VerifyWarehousePassword(password, info.PasswordHash) Then
                ' Only a correct password records the unlock, and it is recorded on owner, not on
                ' trustedForm.
                RememberWarehouseUnlock(owner, warehouseIdValue)
                Return True
            End If
        Next

        ' Reached only after every attempt had a wrong password.
        MessageBox.Show(dialogOwner, "باسورد المخزن غير صحيح.", "المخزن مقفول", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Return False
    End Function

    Private Function GetStoredDocumentWarehouseId(sql As String, documentId As Integer) As Integer?
        If documentId <= 0 Then Return Nothing

        Using conn As New SqlClient.SqlConnection(cs)
            conn.Open()
            Using cmd As New SqlClient.SqlCommand(sql, conn)
                cmd.Parameters.Add("@ID", SqlDbType.Int).Value = documentId
                Using reader As SqlClient.SqlDataReader = cmd.ExecuteReader()
                    If Not reader.Read Then Return Nothing
                    Dim warehouseId = If(reader.IsDBNull(0), 0, Convert.ToInt32(reader.GetValue(0)))
                    Dim storeName = If(reader.IsDBNull(1), "", reader.GetString(1).Trim)
                    ' The reader is closed before the name lookup reuses conn, since a connection
                    ' cannot run another command while a reader is still open on it.
                    reader.Close()

                    If warehouseId > 0 Then Return warehouseId
                    Return GetWarehouseIdByName(storeName, conn, Nothing)
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' A non-positive invoice id or an invoice with no resolvable warehouse passes. Read errors
    ''' show a message and return False.
    ''' </summary>
    Public Function EnsureSalesInvoiceWarehouseUnlocked(owner As Form, invoiceId As Integer, Optional trustedForm As Form = Nothing) As Boolean
        If invoiceId <= 0 Then Return True

        Dim warehouseId As Integer?
        Try
            If Not EnsureWarehouseSchema(cs) Then Return False
            warehouseId = GetStoredDocumentWarehouseId(
                "SELECT TOP 1 ISNULL(StoreID,0), ISNULL(StoreName,N'') FROM dbo.InvoiceInfo WHERE Inv_ID=@ID",
                invoiceId)
        Catch ex As Exception
            MessageBox.Show("تعذر التحقق من مخزن الفاتورة." & vbCrLf & ex.Message, "المخازن",
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

        Return EnsureWarehouseUnlocked(owner, warehouseId, trustedForm)
    End Function

    ''' <summary>
    ''' Same flow as EnsureSalesInvoiceWarehouseUnlocked, with no trustedForm, so only an unlock
    ''' held by owner avoids the prompt.
    ''' </summary>
    Public Function EnsurePurchaseInvoiceWarehouseUnlocked(owner As Form, purchaseId As Integer) As Boolean
        If purchaseId <= 0 Then Return True

        Dim warehouseId As Integer?
        Try
            If Not EnsureWarehouseSchema(cs) Then Return False
            warehouseId = GetStoredDocumentWarehouseId(
                "SELECT TOP 1 ISNULL(StoreID,0), ISNULL(StoreName,N'') FROM dbo.Stock WHERE ST_ID=@ID",
                purchaseId)
        Catch ex As Exception
            MessageBox.Show("تعذر التحقق من مخزن الفاتورة." & vbCrLf & ex.Message, "المخازن",
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

        Return EnsureWarehouseUnlocked(owner, warehouseId)
    End Function

    ''' <summary>
    ''' For each combo this records the starting accepted selection and keeps it current on index
    ''' changes. When the user commits a selection it prompts, and on failure restores the last
    ''' accepted id. After the form is first shown, each combo is checked once.
    ''' </summary>
    Public Sub AttachWarehouseLockGuard(form As Form, ParamArray combos() As ComboBox)
        If form Is Nothing OrElse combos Is Nothing Then Return
        For Each combo In combos
            If combo Is Nothing Then Continue For
            ' Copies for this iteration, so each combo's handlers capture their own combo and
            ' their own revert flag.
            Dim guardingCombo = combo
            Dim updatingAcceptedSelection = False
            RememberAcceptedWarehouseIfVisible(form, guardingCombo)
            AddHandler guardingCombo.SelectedIndexChanged,
                Sub(sender, e)
                    ' The flag stops the revert below from being recorded again by this handler.
                    If updatingAcceptedSelection OrElse form.IsDisposed Then Return
                    RememberAcceptedWarehouseIfVisible(form, guardingCombo)
                End Sub
            AddHandler guardingCombo.SelectionChangeCommitted,
                Sub(sender, e)
                    If form.IsDisposed Then Return
                    ' BeginInvoke runs the check after the selection event finishes, so the prompt
                    ' and any revert do not run inside the combo's own change handling.
                    form.BeginInvoke(New MethodInvoker(
                        Sub()
                            If form.IsDisposed Then Return
                            If EnsureWarehouseUnlocked(form, guardingCombo) Then
                                RememberAcceptedWarehouseIfVisible(form, guardingCombo)
                                Return
                            End If
                            Dim lastAccepted = GetLastAcceptedWarehouse(guardingCombo)
                            Dim current = GetSelectedWarehouseId(guardingCombo)
                            ' Reverts only when an accepted id exists and differs from the current
                            ' one; with no accepted id the combo keeps the locked selection.
                            If lastAccepted.HasValue AndAlso (Not current.HasValue OrElse current.Value <> lastAccepted.Value) Then
                                updatingAcceptedSelection = True
                                Try
                                    SelectWarehouseInCombo(guardingCombo, lastAccepted, "")
                                Finally
                                    updatingAcceptedSelection = False
                                End Try
                            End If
                        End Sub))
                End Sub
            ' Drops the combo's entry so the dictionary holds no reference to a disposed control.
            AddHandler guardingCombo.Disposed,
                Sub(sender, e)
                    SyncLock _unlockSyncRoot
                        _lastAcceptedByCombo.Remove(guardingCombo)
                    End SyncLock
                End Sub
        Next
        ' Do not prompt while WinForms is still constructing child controls.
        ' Prompt once after the form is visible; combo edit events handle
        ' later warehouse changes immediately.
        Dim shownHandler As EventHandler = Nothing
        ' The handler is declared first so the lambda can remove itself, which limits the check to
        ' the first Shown event.
        shownHandler =
            Sub(sender, e)
                RemoveHandler form.Shown, shownHandler
                form.BeginInvoke(New MethodInvoker(
                    Sub()
                        If form.IsDisposed OrElse Not form.Visible Then Return
                        For Each combo In combos
                            If combo Is Nothing Then Continue For
                            ' Stops at the first combo that is cancelled or fails, so the user is
                            ' not prompted again for each remaining combo.
                            If Not EnsureWarehouseUnlocked(form, combo) Then Exit For
                            RememberAcceptedWarehouseIfVisible(form, combo)
                        Next
                    End Sub))
            End Sub
        AddHandler form.Shown, shownHandler
    End Sub

    ''' <summary>
    ''' Both values stay empty when no frmMainMenu is open; only the first one found is read.
    ''' </summary>
    Private Sub GetCurrentProgramUser(ByRef userId As String, ByRef userType As String)
        userId = ""
        userType = ""
        For Each frm As Form In Application.OpenForms
            Dim main = TryCast(frm, frmMainMenu)
            If main Is Nothing Then Continue For
            If main.lblUser IsNot Nothing Then userId = If(main.lblUser.Text, "").Trim()
            If main.lblUserType IsNot Nothing Then userType = If(main.lblUserType.Text, "").Trim()
            Exit For
        Next
    End Sub

    ''' <summary>
    ''' A user type of "Admin", in any letter case, passes every key. A blank user id, or any error
    ''' while loading security, returns False.
    ''' </summary>
    Private Function CurrentUserHasPermissionKey(permissionKey As String) As Boolean
        Dim userId As String = ""
        Dim userType As String = ""
        GetCurrentProgramUser(userId, userType)
        If userType.Equals("Admin", StringComparison.OrdinalIgnoreCase) Then Return True
        If userId = "" Then Return False

        Try
            Return GetUserSecurity(cs, userId).PermissionKeys.Contains(permissionKey)
        Catch
            Return False
        End Try
    End Function

    Public Function CurrentUserCanManageWarehouseLock() As Boolean
        Return CurrentUserHasPermissionKey(WarehouseLockManagePermissionKey)
    End Function

    Public Function CurrentUserCanResetWarehousePassword() As Boolean
        Return CurrentUserHasPermissionKey(WarehouseLockResetPasswordPermissionKey)
    End Function

End Module
