' Manages the security roles in dbo.SecurityRole and works out which screens and permission keys a
' program user has, with a few helpers that keep dbo.Salesman rows tied to employees. Role reads
' and writes each open their own connection after EnsureEmployeeSchema. Saves and deletes run
' inside a transaction, also update dbo.Employee's copy of the role, and clear the shared per-user
' cache afterwards. User lookups go through GetUserSecurity, which fills _userSecurityCache from
' the user's preferred Employee row. GetCurrentUserAllowedScreenKeys builds on that: legacy Admin
' users get every screen, and other users get the keys of their active role.
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports ClosedXML.Excel
Imports Newtonsoft.Json

Partial Public Module EmployeeHelper

    ''' <summary>
    ''' Picks a Salesman_ID code that no dbo.Salesman row uses yet, trying three tiers in order: the
    ''' trimmed preferred code (or DLV-EMP-{id} when that is blank), then DLV-EMP-{id}, then
    ''' DLV-EMP-{id}-1, -2 and so on. Example: for employee 42 with "S1" and "DLV-EMP-42" both
    ''' taken, the result is "DLV-EMP-42-1" if that code is free. Each probe is one query on the
    ''' caller's open connection.
    ''' </summary>
    Private Function ResolveUniqueDeliverySalesmanCode(cn As SqlConnection, preferredCode As String, employeeId As Integer) As String
        Dim preferred = (If(preferredCode, "")).Trim()
        If preferred = "" Then preferred = "DLV-EMP-" & employeeId.ToString()
        If Not LegacySalesmanCodeExists(cn, preferred) Then Return preferred

        ' Resets to the employee-based code so that the numbered suffixes hang off it rather than
        ' off the caller's code.
        preferred = "DLV-EMP-" & employeeId.ToString()
        If Not LegacySalesmanCodeExists(cn, preferred) Then Return preferred

        ' Suffixes count up from 1, and the loop exits only by returning a free candidate.
        Dim suffix = 1
        Do
            Dim candidate = preferred & "-" & suffix.ToString()
            If Not LegacySalesmanCodeExists(cn, candidate) Then Return candidate
            suffix += 1
        Loop
    End Function

    Private Function LegacySalesmanCodeExists(cn As SqlConnection, salesmanCode As String) As Boolean
        ' The stored Salesman_ID is trimmed and a NULL is treated as empty, so a stored " ABC "
        ' matches "ABC". Val followed by CInt turns the scalar count into an integer.
        Using cmd As New SqlCommand("SELECT COUNT(1) FROM dbo.Salesman WHERE LTRIM(RTRIM(ISNULL(Salesman_ID,N'')))=@Salesman_ID", cn)
            cmd.Parameters.AddWithValue("@Salesman_ID", If(salesmanCode, "").Trim())
            Return CInt(Val(cmd.ExecuteScalar())) > 0
        End Using
    End Function

    Private Function GetNextLegacySalesmanId(cn As SqlConnection) As Integer
        ' ISNULL turns the NULL MAX of an empty table into 0, so the first id is 1.
        Using cmd As New SqlCommand("SELECT ISNULL(MAX(SM_ID),0) + 1 FROM dbo.Salesman", cn)
            Return CInt(Val(cmd.ExecuteScalar()))
        End Using
    End Function

    ''' <summary>
    ''' Overwrites every linked field of the Salesman row chosen by SM_ID with the employee's
    ''' current data. Commission values come from AddEmployeeCommissionParameters, Remarks receives
    ''' the caller's marker, and the delivery flag is written as 1 or 0. Null text fields become
    ''' empty strings. If no row matches SM_ID, nothing changes and no error is raised.
    ''' </summary>
    Private Sub UpdateDeliverySalesmanLink(cn As SqlConnection, salesmanId As Integer, salesmanCode As String, employee As EmployeeInfo, marker As String)
        Using cmd As New SqlCommand("
UPDATE dbo.Salesman
SET Salesman_ID=@Salesman_ID,
    [Name]=@Name,
    CommissionPer=@CommissionPer,
    FixedCommission=@FixedCommission,
    Address=@Address,
    ContactNo=@ContactNo,
    EmailID=@EmailID,
    Remarks=@Remarks,
    IsDeliveryRepresentative=@IsDeliveryRepresentative,
    EmployeeID=@EmployeeID
WHERE SM_ID=@SM_ID", cn)
            cmd.Parameters.AddWithValue("@SM_ID", salesmanId)
            cmd.Parameters.AddWithValue("@Salesman_ID", If(salesmanCode, "").Trim())
            AddEmployeeCommissionParameters(cmd, employee)
            cmd.Parameters.AddWithValue("@IsDeliveryRepresentative", If(employee.IsDeliveryRepresentative, 1, 0))
            cmd.Parameters.AddWithValue("@EmployeeID", employee.EmployeeID)
            cmd.Parameters.AddWithValue("@Name", If(employee.FullName, "").Trim())
            cmd.Parameters.AddWithValue("@Address", If(employee.AddressLine, "").Trim())
            cmd.Parameters.AddWithValue("@ContactNo", If(employee.MobileNo, "").Trim())
            cmd.Parameters.AddWithValue("@EmailID", If(employee.EmailAddress, "").Trim())
            cmd.Parameters.AddWithValue("@Remarks", marker)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Returns every role for display. NULL names and notes come back as empty strings and a NULL
    ''' IsActive as 1, and rows are ordered by name, then id. AllowedScreenKeys is not selected
    ''' here.
    ''' </summary>
    Public Function GetSecurityRolesTable(connectionString As String) As DataTable
        Dim dt As New DataTable()
        EnsureEmployeeSchema(connectionString)
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlCommand("
SELECT RoleID,
       ISNULL(RoleName, N'') AS RoleName,
       ISNULL(Notes, N'') AS Notes,
       ISNULL(IsActive, 1) AS IsActive
FROM dbo.SecurityRole
ORDER BY RoleName, RoleID", cn)
                Using da As New SqlDataAdapter(cmd)
                    da.Fill(dt)
                End Using
            End Using
        End Using
        Return dt
    End Function

    Public Function GetSecurityRoleById(connectionString As String, roleId As Integer) As SecurityRoleInfo
        ' A non-positive id returns Nothing without touching the schema or the database.
        If roleId <= 0 Then Return Nothing
        EnsureEmployeeSchema(connectionString)
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlCommand("
SELECT TOP 1 RoleID, RoleName, Notes, IsActive, AllowedScreenKeys
FROM dbo.SecurityRole
WHERE RoleID=@RoleID", cn)
                cmd.Parameters.AddWithValue("@RoleID", roleId)
                Using dr = cmd.ExecuteReader()
                    If dr.Read() Then
                        ' A NULL IsActive counts as active through ConvertToBoolean's default of
                        ' True. The stored AllowedScreenKeys text is turned into a list by
                        ' ParseStringCsv.
                        Return New SecurityRoleInfo With {
                            .RoleID = If(dr.IsDBNull(0), 0, dr.GetInt32(0)),
                            .RoleName = ConvertToTrimmedString(dr("RoleName")),
                            .Notes = ConvertToTrimmedString(dr("Notes")),
                            .IsActive = ConvertToBoolean(dr("IsActive"), True),
                            .AllowedScreenKeys = ParseStringCsv(ConvertToTrimmedString(dr("AllowedScreenKeys")))
                        }
                    End If
                End Using
            End Using
        End Using
        ' Reached only when no row has this id.
        Return Nothing
    End Function

    ''' <summary>
    ''' Matches the trimmed stored name with SQL equality, so case sensitivity follows the column
    ''' collation. TOP 1 returns a single row when several rows share the name.
    ''' </summary>
    Public Function GetSecurityRoleByName(connectionString As String, roleName As String) As SecurityRoleInfo
        roleName = (If(roleName, "")).Trim()
        If roleName = "" Then Return Nothing

        EnsureEmployeeSchema(connectionString)
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlCommand("
SELECT TOP 1 RoleID, RoleName, Notes, IsActive, AllowedScreenKeys
FROM dbo.SecurityRole
WHERE LTRIM(RTRIM(ISNULL(RoleName,N'')))=@RoleName", cn)
                cmd.Parameters.AddWithValue("@RoleName", roleName)
                Using dr = cmd.ExecuteReader()
                    If dr.Read() Then
                        Return New SecurityRoleInfo With {
                            .RoleID = If(dr.IsDBNull(0), 0, dr.GetInt32(0)),
                            .RoleName = ConvertToTrimmedString(dr("RoleName")),
                            .Notes = ConvertToTrimmedString(dr("Notes")),
                            .IsActive = ConvertToBoolean(dr("IsActive"), True),
                            .AllowedScreenKeys = ParseStringCsv(ConvertToTrimmedString(dr("AllowedScreenKeys")))
                        }
                    End If
                End Using
            End Using
        End Using
        Return Nothing
    End Function

    ''' <summary>
    ''' Seeds the role catalog only when dbo.SecurityRole is completely empty. It uses four fixed
    ''' names plus every distinct non-blank UserType from a Registration table, when that table and
    ''' column exist. Names are deduplicated case-insensitively, so a Registration value "admin"
    ''' does not add a second Admin.
    ''' </summary>
    Public Sub EnsureDefaultSecurityRolesCatalog(connectionString As String)
        EnsureEmployeeSchema(connectionString)

        Dim defaultNames As New List(Of String) From {
            "Admin",
            "Sales Person",
            "Inventory Manager",
            "accountant"
        }

        Using cn As New SqlConnection(connectionString)
            cn.Open()

            Using cmd As New SqlCommand("SELECT COUNT(1) FROM dbo.SecurityRole", cn)
                ' If(..., 0) covers a Nothing scalar before ToString is called, and Val then CInt
                ' turn it into a count.
                Dim existing = CInt(Val((If(cmd.ExecuteScalar(), 0)).ToString()))
                If existing > 0 Then Return
            End Using

            ' The Registration source is optional. Without the table or column, only the four
            ' defaults are created.
            If TableExists(cn, Nothing, "Registration") AndAlso TableHasColumn(cn, Nothing, "Registration", "UserType") Then
                Using cmd As New SqlCommand("
SELECT DISTINCT LTRIM(RTRIM(ISNULL(UserType, N''))) AS RoleName
FROM dbo.Registration
WHERE LTRIM(RTRIM(ISNULL(UserType, N''))) <> N''", cn)
                    Using dr = cmd.ExecuteReader()
                        While dr.Read()
                            Dim roleName = ConvertToTrimmedString(dr("RoleName"))
                            If roleName <> "" AndAlso Not defaultNames.Any(Function(x) StringComparer.OrdinalIgnoreCase.Equals(x, roleName)) Then
                                defaultNames.Add(roleName)
                            End If
                        End While
                    End Using
                End Using
            End If
        End Using

        ' The connection is closed by this point, and each SaveSecurityRole call opens its own
        ' connection and transaction. A failure partway therefore keeps the roles already saved,
        ' and a later run skips seeding because the table is no longer empty.
        For Each roleName In defaultNames
            SaveSecurityRole(connectionString, New SecurityRoleInfo With {
                .RoleName = roleName,
                .IsActive = True
            })
        Next
    End Sub

    ''' <summary>
    ''' Updates the role when RoleID is positive and inserts it otherwise, then returns the role's
    ''' id. The caller's object is normalised in place first: name and notes are trimmed, and screen
    ''' keys are stripped of blanks, trimmed, deduplicated and sorted case-insensitively.
    ''' AllowedScreenKeys must not be Nothing because it is enumerated here.
    ''' </summary>
    Public Function SaveSecurityRole(connectionString As String, role As SecurityRoleInfo) As Integer
        EnsureEmployeeSchema(connectionString)
        If role Is Nothing Then Throw New ApplicationException("بيانات الدور غير صالحة.")

        role.RoleName = (If(role.RoleName, "")).Trim()
        role.Notes = (If(role.Notes, "")).Trim()
        ' Example: {" sales", "Sales", "", "inv"} becomes {"inv", "sales"}. The blank is dropped,
        ' both sales entries trim to the same key and Distinct keeps the first, and sorting puts
        ' "inv" first.
        role.AllowedScreenKeys = role.AllowedScreenKeys.
            Where(Function(x) Not String.IsNullOrWhiteSpace(x)).
            Select(Function(x) x.Trim()).
            Distinct(StringComparer.OrdinalIgnoreCase).
            OrderBy(Function(x) x, StringComparer.OrdinalIgnoreCase).
            ToList()

        If role.RoleName = "" Then Throw New ApplicationException("الرجاء إدخال اسم الدور.")

        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using tx = cn.BeginTransaction()
                Try
                    ' The duplicate-name check excludes the role's own id, so saving a role under
                    ' its current name passes. A new role has an id of 0 or less, so it is
                    ' compared against every row.
                    Using cmd As New SqlCommand("
SELECT COUNT(1)
FROM dbo.SecurityRole
WHERE LTRIM(RTRIM(ISNULL(RoleName,N'')))=@RoleName
  AND RoleID<>@RoleID", cn, tx)
                        cmd.Parameters.AddWithValue("@RoleName", role.RoleName)
                        cmd.Parameters.AddWithValue("@RoleID", role.RoleID)
                        If CInt(Val(cmd.ExecuteScalar())) > 0 Then
                            Throw New ApplicationException("اسم الدور موجود مسبقاً.")
                        End If
                    End Using

                    Dim roleId = role.RoleID
                    If roleId > 0 Then
                        Using cmd As New SqlCommand("
UPDATE dbo.SecurityRole
SET RoleName=@RoleName,
    Notes=@Notes,
    IsActive=@IsActive,
    AllowedScreenKeys=@AllowedScreenKeys,
    UpdatedAt=GETDATE()
WHERE RoleID=@RoleID", cn, tx)
                            FillSecurityRoleParameters(cmd, role)
                            cmd.Parameters.AddWithValue("@RoleID", roleId)
                            cmd.ExecuteNonQuery()
                        End Using
                    Else
                        ' SCOPE_IDENTITY returns the identity created by this INSERT in this
                        ' scope, which becomes the new RoleID.
                        Using cmd As New SqlCommand("
INSERT INTO dbo.SecurityRole(RoleName, Notes, IsActive, AllowedScreenKeys, UpdatedAt)
VALUES(@RoleName, @Notes, @IsActive, @AllowedScreenKeys, GETDATE());
SELECT CAST(SCOPE_IDENTITY() AS INT);", cn, tx)
                            FillSecurityRoleParameters(cmd, role)
                            roleId = CInt(cmd.ExecuteScalar())
                        End Using
                    End If

                    ' Employees keep their own copy of the role name, and this statement keeps it
                    ' in step after a rename.
                    Using cmd As New SqlCommand("
UPDATE dbo.Employee
SET RoleName = @RoleName
WHERE RoleID = @RoleID", cn, tx)
                        cmd.Parameters.AddWithValue("@RoleID", roleId)
                        cmd.Parameters.AddWithValue("@RoleName", role.RoleName)
                        cmd.ExecuteNonQuery()
                    End Using

                    ' The cache is cleared only after the commit, so cached user security is
                    ' rebuilt from committed data. On any exception the transaction is rolled back
                    ' and the original error is rethrown.
                    tx.Commit()
                    ClearUserSecurityCache()
                    Return roleId
                Catch
                    tx.Rollback()
                    Throw
                End Try
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Detaches employees first, clearing both RoleID and the copied RoleName, then deletes the
    ''' role. Both steps run in one transaction, so neither survives without the other. Non-positive
    ''' ids are ignored.
    ''' </summary>
    Public Sub DeleteSecurityRole(connectionString As String, roleId As Integer)
        If roleId <= 0 Then Return
        EnsureEmployeeSchema(connectionString)
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using tx = cn.BeginTransaction()
                Try
                    Using cmd As New SqlCommand("UPDATE dbo.Employee SET RoleID=NULL, RoleName=NULL WHERE RoleID=@RoleID", cn, tx)
                        cmd.Parameters.AddWithValue("@RoleID", roleId)
                        cmd.ExecuteNonQuery()
                    End Using
                    Using cmd As New SqlCommand("DELETE FROM dbo.SecurityRole WHERE RoleID=@RoleID", cn, tx)
                        cmd.Parameters.AddWithValue("@RoleID", roleId)
                        cmd.ExecuteNonQuery()
                    End Using
                    tx.Commit()
                    ClearUserSecurityCache()
                Catch
                    tx.Rollback()
                    Throw
                End Try
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' A legacy user type of "Admin", trimmed and in any case, gets every key from
    ''' GetApplicationScreenDefinitions without any database work. For other users the keys come
    ''' from the user's cached security entry. They are computed by ReadAllowedScreenKeys on first
    ''' use and stored on that entry, so later calls skip the role lookups. The result is a fresh
    ''' case-insensitive set, so callers can change it without touching the cache.
    ''' </summary>
    Public Function GetCurrentUserAllowedScreenKeys(connectionString As String, programUserId As String, legacyUserType As String) As HashSet(Of String)
        Dim result As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

        If legacyUserType.Trim().Equals("Admin", StringComparison.OrdinalIgnoreCase) Then
            For Each screen In GetApplicationScreenDefinitions()
                result.Add(screen.ScreenKey)
            Next
            Return result
        End If

        If String.IsNullOrWhiteSpace(programUserId) Then Return result

        Dim security = GetUserSecurity(connectionString, programUserId)
        Dim scopedScreens = security.AllowedScreenKeys
        ' Nothing marks keys that have not yet been resolved for this entry, while an empty set is
        ' a resolved result. ClearUserSecurityCache discards these along with the entry.
        If scopedScreens Is Nothing Then
            scopedScreens = ReadAllowedScreenKeys(connectionString, programUserId)
            security.AllowedScreenKeys = scopedScreens
        End If

        result.UnionWith(scopedScreens)

        Return result
    End Function

    ''' <summary>
    ''' Finds the user's preferred Employee row, then looks up a role in priority order: by
    ''' ProgramUserType name, then by RoleID, then by RoleName. It moves to the next source only
    ''' when the previous one found nothing or found an inactive role, and only an active role
    ''' contributes keys.
    ''' </summary>
    Private Function ReadAllowedScreenKeys(connectionString As String, programUserId As String) As HashSet(Of String)
        Dim result As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Dim hasEmployeeRecord = False

        EnsureEmployeeSchema(connectionString)

        Using cn As New SqlConnection(connectionString)
            cn.Open()

            ' Non-deleted rows only. Rows flagged IsProgramUser come first, then the most recently
            ' updated (a NULL date sorts as 1900), then the highest EmployeeID.
            Using cmd As New SqlCommand("
SELECT TOP 1
       ISNULL(RoleID,0) AS RoleID,
       LTRIM(RTRIM(ISNULL(RoleName,N''))) AS RoleName,
       LTRIM(RTRIM(ISNULL(ProgramUserType,N''))) AS ProgramUserType
FROM dbo.Employee
WHERE LTRIM(RTRIM(ISNULL(ProgramUserID,N'')))=@ProgramUserID
  AND ISNULL(IsDeleted,0)=0
ORDER BY ISNULL(IsProgramUser,0) DESC,
         ISNULL(UpdatedAt,'19000101') DESC,
         EmployeeID DESC", cn)
                cmd.Parameters.AddWithValue("@ProgramUserID", programUserId.Trim())
                Using dr = cmd.ExecuteReader()
                    If dr.Read() Then
                        hasEmployeeRecord = True
                        Dim roleId = If(dr.IsDBNull(0), 0, Convert.ToInt32(dr.GetValue(0)))
                        Dim roleName = ConvertToTrimmedString(dr("RoleName"))
                        Dim programUserType = ConvertToTrimmedString(dr("ProgramUserType"))
                        Dim securityRole As SecurityRoleInfo = Nothing

                        ' Example: a ProgramUserType naming an inactive role, plus RoleID 5
                        ' pointing to an active role, yields role 5's keys. Each lookup opens its
                        ' own connection while this reader is still open on cn.
                        If programUserType <> "" Then securityRole = GetSecurityRoleByName(connectionString, programUserType)
                        If (securityRole Is Nothing OrElse Not securityRole.IsActive) AndAlso roleId > 0 Then securityRole = GetSecurityRoleById(connectionString, roleId)
                        If (securityRole Is Nothing OrElse Not securityRole.IsActive) AndAlso roleName <> "" Then securityRole = GetSecurityRoleByName(connectionString, roleName)

                        If securityRole IsNot Nothing AndAlso securityRole.IsActive Then
                            For Each screenKey In securityRole.AllowedScreenKeys
                                result.Add(screenKey)
                            Next
                        End If
                    End If
                End Using
            End Using
        End Using

        ' A user with no Employee row gets every screen. An employee whose role is missing,
        ' inactive or has no keys gets an empty set. The two cases are told apart by
        ' hasEmployeeRecord, not by the result count alone.
        If result.Count = 0 AndAlso Not hasEmployeeRecord Then
            For Each screen In GetApplicationScreenDefinitions()
                result.Add(screen.ScreenKey)
            Next
        End If

        Return result
    End Function

    ' Per-user cache of security info (permission keys + max discount %) read from the Employee table.
    ' Keyed by server|database|programUserId so entries from different databases stay apart.
    ' Cleared wholesale via ClearUserSecurityCache.
    Private Function UserSecurityKey(server As String, database As String, programUserId As String) As String
        ' Example: server " srv ", database "Shop" and user "u1" give "srv|Shop|u1". Null parts
        ' become empty segments.
        Return (If(server, "")).Trim() & "|" & (If(database, "")).Trim() & "|" & (If(programUserId, "")).Trim()
    End Function

    Private Function UserSecurityKey(connectionString As String, programUserId As String) As String
        ' Only the builder's DataSource and InitialCatalog go into the key, so other options in
        ' the string, such as timeouts or pooling, do not split the cache.
        Dim csb As New SqlConnectionStringBuilder(connectionString)
        Return UserSecurityKey(csb.DataSource, csb.InitialCatalog, programUserId)
    End Function

    Public Sub ClearUserSecurityCache()
        ' Called after operations that may have changed security data. A full clear is used
        ' rather than per-key invalidation.
        SyncLock _userSecurityCache
            ' The dictionary itself is the lock object for every cache access in this file.
            _userSecurityCache.Clear()
        End SyncLock
    End Sub

    ' Warms the per-user security cache for the given user so later GetUserSecurity and
    ' UserHasPermissionKey calls resolve from memory instead of the database.
    Public Sub PreloadUserSecurity(connectionString As String, programUserId As String)
        If String.IsNullOrWhiteSpace(connectionString) OrElse String.IsNullOrWhiteSpace(programUserId) Then Return
        ' Clearing first also discards every other user's cached entry, and the following read
        ' always goes to the database.
        ClearUserSecurityCache()
        GetUserSecurity(connectionString, programUserId)
    End Sub

    Public Function GetUserSecurity(connectionString As String, programUserId As String) As UserSecurityInfo
        Dim uid = (If(programUserId, "")).Trim()
        ' A blank id or connection string gets a fresh, empty UserSecurityInfo that is never
        ' cached.
        If uid = "" OrElse String.IsNullOrWhiteSpace(connectionString) Then Return New UserSecurityInfo()

        Dim key = UserSecurityKey(connectionString, uid)
        Dim cached As UserSecurityInfo = Nothing
        SyncLock _userSecurityCache
            ' Returns the cached instance itself. Changes a caller makes to it, such as
            ' GetCurrentUserAllowedScreenKeys storing screen keys, are seen by every later hit for
            ' the same key.
            If _userSecurityCache.TryGetValue(key, cached) Then Return cached
        End SyncLock

        ' Cache miss: read on its own connection outside the lock, then store it. Two concurrent
        ' misses may both read; the last write wins with the same result.
        EnsureEmployeeSchema(connectionString)
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            cached = ReadUserSecurity(cn, Nothing, uid)
        End Using
        SyncLock _userSecurityCache
            _userSecurityCache(key) = cached
        End SyncLock
        Return cached
    End Function

    ''' <summary>
    ''' For callers that already hold a connection and possibly a transaction: the row is read
    ''' through them and the result is cached under a key built from the connection's DataSource and
    ''' Database. Unlike the connection-string overload, this one does not call
    ''' EnsureEmployeeSchema.
    ''' </summary>
    Public Function GetUserSecurity(connection As SqlConnection, transaction As SqlTransaction, programUserId As String) As UserSecurityInfo
        Dim uid = (If(programUserId, "")).Trim()
        If uid = "" OrElse connection Is Nothing Then Return New UserSecurityInfo()

        Dim key = UserSecurityKey(connection.DataSource, connection.Database, uid)
        Dim cached As UserSecurityInfo = Nothing
        SyncLock _userSecurityCache
            If _userSecurityCache.TryGetValue(key, cached) Then Return cached
        End SyncLock

        cached = ReadUserSecurity(connection, transaction, uid)
        SyncLock _userSecurityCache
            _userSecurityCache(key) = cached
        End SyncLock
        Return cached
    End Function

    ' Reads the Employee row for a user id and returns its permission keys and configured discount cap.
    ' The row ordering (IsProgramUser DESC, UpdatedAt DESC, EmployeeID DESC) matches ReadAllowedScreenKeys.
    Private Function ReadUserSecurity(connection As SqlConnection, transaction As SqlTransaction, userId As String) As UserSecurityInfo
        ' With no matching row, EmployeeExists stays False, there are no keys and the discount cap
        ' stays at its default.
        Dim info As New UserSecurityInfo()
        Using cmd As New SqlCommand("
SELECT TOP 1 LTRIM(RTRIM(ISNULL(PermissionKeys,N''))), ISNULL(MaxDiscountPercent,0)
FROM dbo.Employee
WHERE LTRIM(RTRIM(ISNULL(ProgramUserID,N'')))=@ProgramUserID
  AND ISNULL(IsDeleted,0)=0
ORDER BY ISNULL(IsProgramUser,0) DESC, ISNULL(UpdatedAt,'19000101') DESC, EmployeeID DESC", connection, transaction)
            cmd.Parameters.AddWithValue("@ProgramUserID", userId)
            Using dr = cmd.ExecuteReader()
                If dr.Read() Then
                    info.EmployeeExists = True
                    ' PermissionKeys is split on commas and blank entries are dropped, so "SALE,
                    ' ,RET " yields SALE and RET.
                    For Each key In Convert.ToString(dr.GetValue(0)).Split(","c)
                        If key.Trim() <> "" Then info.PermissionKeys.Add(key.Trim())
                    Next
                    ' ISNULL in the query makes a NULL MaxDiscountPercent read as 0.
                    info.MaxDiscountPercent = Convert.ToDecimal(dr.GetValue(1))
                End If
            End Using
        End Using
        Return info
    End Function

    ''' <summary>
    ''' Checks one named permission key against the user's cached security entry.
    ''' </summary>
    Public Function UserCanSellWithoutStock(connection As SqlConnection, transaction As SqlTransaction, programUserId As String) As Boolean
        Return UserHasEmployeePermissionKey(connection, transaction, programUserId, SaleWithoutStockPermissionKey)
    End Function

    ''' <summary>
    ''' Checks one named permission key against the user's cached security entry.
    ''' </summary>
    Public Function UserCanReturnSaleWithoutStock(connection As SqlConnection, transaction As SqlTransaction, programUserId As String) As Boolean
        Return UserHasEmployeePermissionKey(connection, transaction, programUserId, SaleWithoutStockReturnPermissionKey)
    End Function

    Private Function UserHasEmployeePermissionKey(connection As SqlConnection, transaction As SqlTransaction, programUserId As String, permissionKey As String) As Boolean
        Dim uid = (If(programUserId, "")).Trim()
        If uid = "" OrElse connection Is Nothing Then Return False

        ' The key is trimmed and a null key becomes empty before the lookup in the cached
        ' PermissionKeys.
        Return GetUserSecurity(connection, transaction, uid).PermissionKeys.Contains((If(permissionKey, "")).Trim())
    End Function

    ''' <summary>
    ''' Any failure while opening the connection or reading is swallowed and reported as False, so
    ''' an error denies rather than grants.
    ''' </summary>
    Public Function UserHasPermissionKey(connectionString As String, programUserId As String, permissionKey As String) As Boolean
        If String.IsNullOrWhiteSpace(connectionString) OrElse String.IsNullOrWhiteSpace(programUserId) Then Return False

        Try
            Using cn As New SqlConnection(connectionString)
                cn.Open()
                Return UserHasEmployeePermissionKey(cn, Nothing, programUserId, permissionKey)
            End Using
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Ensures the schema, opens its own connection and maps any exception to False.
    ''' </summary>
    Public Function UserCanReturnSaleWithoutStock(connectionString As String, programUserId As String) As Boolean
        If String.IsNullOrWhiteSpace(connectionString) OrElse String.IsNullOrWhiteSpace(programUserId) Then Return False

        Try
            EnsureEmployeeSchema(connectionString)
            Using cn As New SqlConnection(connectionString)
                cn.Open()
                Return UserCanReturnSaleWithoutStock(cn, Nothing, programUserId)
            End Using
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Ensures the schema, opens its own connection and maps any exception to False.
    ''' </summary>
    Public Function UserCanSellWithoutStock(connectionString As String, programUserId As String) As Boolean
        If String.IsNullOrWhiteSpace(connectionString) OrElse String.IsNullOrWhiteSpace(programUserId) Then Return False

        Try
            EnsureEmployeeSchema(connectionString)
            Using cn As New SqlConnection(connectionString)
                cn.Open()
                Return UserCanSellWithoutStock(cn, Nothing, programUserId)
            End Using
        Catch
            Return False
        End Try
    End Function

    Public Function CurrentUserUsesEmployeeSecurity(connectionString As String, programUserId As String) As Boolean
        If String.IsNullOrWhiteSpace(connectionString) OrElse String.IsNullOrWhiteSpace(programUserId) Then Return False
        ' EmployeeExists is set by ReadUserSecurity only when a non-deleted Employee row matches
        ' the user.
        Return GetUserSecurity(connectionString, programUserId).EmployeeExists
    End Function

    Public Function CurrentUserHasAssignedRole(connectionString As String, programUserId As String) As Boolean
        If String.IsNullOrWhiteSpace(connectionString) OrElse String.IsNullOrWhiteSpace(programUserId) Then Return False
        ' Passes an empty legacy type so the Admin shortcut never applies. The result is True when
        ' any screen key results, which includes users with no Employee row because they fall back
        ' to every screen.
        Return GetCurrentUserAllowedScreenKeys(connectionString, programUserId, "").Count > 0
    End Function

End Module
