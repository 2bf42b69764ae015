''' <summary>
''' حماية البيانات الأساسية في سيرفر الفرع — عرض فقط (الإضافة والتعديل من الإدارة).
''' </summary>
Public Module BranchReadOnlyHelper

    Public Const BranchReadOnlyTitleSuffix As String = "  (عرض فقط - التعديل من الإدارة)"
    Public Const BranchReadOnlyMessage As String =
        "البيانات الأساسية في الفرع للعرض فقط." & vbCrLf &
        "الإضافة والتعديل من سيرفر الإدارة."

    ''' <summary>
    ''' These four fields cache one answer for one connection string; every read and write of them
    ''' goes through _cacheLock, so callers on other threads never see a connection string paired
    ''' with another one's result or timestamp.
    ''' </summary>
    Private _cachedIsBranch As Boolean
    Private _cachedConnection As String = ""
    Private _cachedAt As Date = Date.MinValue
    Private ReadOnly _cacheLock As New Object

    ''' <summary>
    ''' Returns True when the database behind the connection string is an external branch, where
    ''' master data must stay view-only; a blank connection string always counts as editable and is
    ''' never cached.
    ''' </summary>
    Public Function IsBranchMasterDataReadOnly(connectionString As String) As Boolean
        If String.IsNullOrWhiteSpace(connectionString) Then Return False

        SyncLock _cacheLock
            ' A cache hit needs the identical connection string (ordinal comparison) and an entry
            ' younger than 60 seconds; cached at 10:00:00, a call at 10:00:59 reuses it while one
            ' at 10:01:00 asks the database again.
            If String.Equals(_cachedConnection, connectionString, StringComparison.Ordinal) AndAlso
               (Date.Now - _cachedAt).TotalSeconds < 60 Then
                Return _cachedIsBranch
            End If
        End SyncLock

        ' The branch check runs outside the lock, so a slow database call does not make other
        ' callers wait on _cacheLock.
        Dim isBranch As Boolean = False
        Try
            isBranch = BranchSyncHelper.IsCurrentDatabaseExternalBranch(connectionString)
        Catch
            ' Treat an unanswered check as read-only and leave the cache untouched.
            Return True
        End Try

        SyncLock _cacheLock
            _cachedConnection = connectionString
            _cachedIsBranch = isBranch
            _cachedAt = Date.Now
        End SyncLock
        Return isBranch
    End Function

    ''' <summary>
    ''' Disables edit controls on a form in a branch server.
    ''' </summary>
    Public Function ApplyBranchMasterDataReadOnly(form As Form, connectionString As String, ParamArray buttons() As Control) As Boolean
        If form Is Nothing OrElse Not IsBranchMasterDataReadOnly(connectionString) Then Return False

        For Each btn In buttons
            If btn Is Nothing Then Continue For
            btn.Enabled = False
            ' The handler turns the control off again whenever any later code enables it, so form
            ' logic that re-enables buttons after loading cannot undo the lock.
            AddHandler btn.EnabledChanged,
                Sub(sender, e)
                    Dim ctl = TryCast(sender, Control)
                    If ctl IsNot Nothing AndAlso ctl.Enabled Then
                        ctl.Enabled = False
                    End If
                End Sub
        Next

        ' The suffix check keeps repeated calls on the same form from appending the title suffix
        ' more than once.
        If Not form.Text.EndsWith(BranchReadOnlyTitleSuffix, StringComparison.Ordinal) Then
            form.Text &= BranchReadOnlyTitleSuffix
        End If

        Return True
    End Function

    ''' <summary>
    ''' Returns True if save/delete was blocked (user stays on read-only branch server).
    ''' </summary>
    Public Function BlockBranchMasterDataEdit(connectionString As String, Optional what As String = "") As Boolean
        ' Meant to run before a save or delete: True means the user was told and the caller must
        ' abort, False means the edit may go ahead.
        If Not IsBranchMasterDataReadOnly(connectionString) Then Return False
        Dim msg = If(String.IsNullOrWhiteSpace(what),
            BranchReadOnlyMessage,
            what.Trim() & " من الفرع غير مسموح." & vbCrLf & "الإضافة والتعديل من سيرفر الإدارة.")
        MessageBox.Show(msg, "فرع", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Return True
    End Function

    ''' <summary>
    ''' Same test as BlockBranchMasterDataEdit, but it stops the caller by throwing
    ''' InvalidOperationException instead of showing a message box.
    ''' </summary>
    Public Sub EnsureMasterDataEditableHere(connectionString As String, Optional what As String = "")
        If IsBranchMasterDataReadOnly(connectionString) Then
            Throw New InvalidOperationException(
                If(String.IsNullOrWhiteSpace(what),
                   BranchReadOnlyMessage,
                   what.Trim() & " من الفرع غير مسموح. الإضافة والتعديل من سيرفر الإدارة."))
        End If
    End Sub

End Module
