' Holds the per-user state and permission check for a docked periodic inventory window, along with
' helpers that build its captions. The fields track loading, unsaved changes, read-only mode,
' barcode scanner input, the initial date and notes values, and lookup caches. SetUserContext
' stores the trimmed user name and type. CanChangeProductBarcode checks that user's permission
' keys in the Employee table. It can run on a caller's connection and transaction or on its own.
Imports System.IO.Compression
Imports System.Data.SqlClient
Imports ClosedXML.Excel

Partial Public Class frmPeriodicInventory
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    Private _isLoadingForm As Boolean = False
    Private ReadOnly _categoryValues As New List(Of String)
    Private _currentUserName As String = ""
    Private _currentUserType As String = ""
    Private _lastWarehouseName As String = ""
    Private _isDirty As Boolean = False
    Private _isReadOnlyMode As Boolean = False
    Private _loadedStatus As PeriodicAuditStatus = PeriodicAuditStatus.Incomplete
    Private _scannerBuffer As String = ""
    Private _scannerLastInputAt As DateTime = DateTime.MinValue
    Private _scannerDetected As Boolean = False
    Private _scannerQtySelectionActive As Boolean = False
    Private _isUpdatingBarcodeCell As Boolean = False
    Private _isChangingAuditUnit As Boolean = False
    Private _initialAuditDateValue As DateTime = Today
    Private _initialNotesValue As String = ""
    Private ReadOnly _recentAuditHighlightCache As New Dictionary(Of String, Boolean)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly _recentAuditHighlightTooltipCache As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly _unitExtraCache As New Dictionary(Of String, Decimal)
    Private _reviewAuditId As Integer = 0
    Private _reviewApplied As Boolean = False
    Private _resetBeforeShow As Boolean = False

    Public Sub New()
        InitializeComponent()
        ' The barcode column starts out locked for every new window.
        dgwAudit.Columns("colBarcode").ReadOnly = True
        InitializeAuditGridContextMenu()
    End Sub


    Public Sub SetUserContext(userName As String, userType As String)
        _currentUserName = If(userName, "").Trim()
        _currentUserType = If(userType, "").Trim()
        ' Reapplies the current read-only mode so it reflects the new user; this is skipped until
        ' the window handle exists.
        If IsHandleCreated Then
            SetReadOnlyMode(_isReadOnlyMode)
        End If
    End Sub

    ''' <summary>
    ''' Returns False in read-only mode, when no user is known, when the key is missing, or on any
    ''' exception. It opens and disposes its own connection only when none is passed in.
    ''' </summary>
    Private Function CanChangeProductBarcode(Optional connection As SqlConnection = Nothing, Optional transaction As SqlTransaction = Nothing) As Boolean
        If _isReadOnlyMode Then Return False

        Dim userId As String = (If(_currentUserName, "")).Trim()
        ' Falls back to the user saved in application settings.
        If userId = "" Then userId = (If(My.Settings.user, "")).Trim()
        If userId = "" Then Return False

        Dim ownsConnection As Boolean = (connection Is Nothing)
        Dim cn As SqlConnection = connection

        Try
            If ownsConnection Then
                cn = New SqlConnection(cs)
                cn.Open()
            End If

            ' If several active employee rows share the user ID, the most recently updated one
            ' wins, with the higher EmployeeID as the tie-break.
            Using cmd As New SqlCommand("SELECT TOP 1 ISNULL(PermissionKeys,N'') FROM dbo.Employee WHERE LTRIM(RTRIM(ISNULL(ProgramUserID,N'')))=@UserID AND ISNULL(IsDeleted,0)=0 AND IsActive=1 AND IsProgramUser=1 ORDER BY ISNULL(UpdatedAt,'19000101') DESC, EmployeeID DESC", cn, transaction)
                cmd.Parameters.AddWithValue("@UserID", userId)
                ' When no row is found, this gives an empty string, so the loop below finds no
                ' match.
                Dim permissions As String = Convert.ToString(cmd.ExecuteScalar())
                ' For example, "view, Periodic_Inventory_Edit_Barcode" matches after trimming,
                ' because the comparison ignores case.
                For Each item In permissions.Split(","c)
                    If item.Trim().Equals("periodic_inventory_edit_barcode", StringComparison.OrdinalIgnoreCase) Then Return True
                Next
            End Using
        Catch
            Return False
        Finally
            If ownsConnection AndAlso cn IsNot Nothing Then cn.Dispose()
        End Try

        Return False
    End Function
    Public Shared Function CreateNewAuditDocumentCaption() As String
        ' The counter is shared by all instances, so the first call gives suffix 1 and the next
        ' gives 2.
        _auditDocumentCounter += 1
        Return "الجرد الدوري " & _auditDocumentCounter.ToString()
    End Function

    Public Sub RefreshRecentAuditAlertCaption()
        Dim alertDays As Integer = AppRuntimeSettings.GetPeriodicInventoryRecentAuditAlertDays()
        lblRecentAuditAlert.Text = "تنبيه: الأصناف التي تم جردها خلال فترة " & alertDays.ToString() & " يوم"
    End Sub

End Class
