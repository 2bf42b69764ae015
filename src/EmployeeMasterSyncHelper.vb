' Builds JSON snapshots of security roles and employees on the master database, queues one sync
' outbox entry per external branch target, and on a receiving database applies such a snapshot to
' local rows. The queue functions pass three gates (valid input, sync schema present, current
' database is the master node), build a payload with the matching Create function when an UPSERT
' arrives without one, and write a single master change-log entry only when at least one outbox
' entry was queued. The apply functions deserialize the payload and match incoming roles and
' employees to local rows by role name, employee code or program user ID rather than keeping the
' sender's IDs, then delete or save. Employee payloads carry their role and the stored encrypted
' program password, so the receiver can rebuild both the role link and the login.
Imports System.Data
Imports System.Data.SqlClient
Imports Newtonsoft.Json

''' <summary>
''' Wire shape for a role message; Newtonsoft serializes the property under its own name, so
''' renaming Role changes the JSON that both the queuing and the applying side read.
''' </summary>
Public Class SecurityRoleSyncPayload
    Public Property Role As SecurityRoleInfo
End Class

''' <summary>
''' Wire shape for an employee message; Role travels with it so the receiver can save the role first
''' and then point the employee at the local role row.
''' </summary>
Public Class EmployeeMasterSyncPayload
    Public Property Employee As EmployeeInfo
    Public Property Role As SecurityRoleInfo
    ''' <summary>
    ''' Holds the encrypted value read from Registration, or empty; a JSON null still deserializes
    ''' to Nothing, which the apply side guards with If(..., "").
    ''' </summary>
    Public Property ProgramPassword As String = ""
End Class

Public Module EmployeeMasterSyncHelper
    ''' <summary>
    ''' Entity type names stored with every outbox and change-log entry these functions write.
    ''' </summary>
    Public Const SecurityRoleSyncEntityType As String = "SecurityRole"
    Public Const EmployeeMasterSyncEntityType As String = "EmployeeMaster"
    ''' <summary>
    ''' Operations are compared after Trim and ToUpperInvariant; only UPSERT builds a payload
    ''' automatically, and the apply functions treat anything other than DELETE as a save.
    ''' </summary>
    Public Const EmployeeMasterOperationUpsert As String = "UPSERT"
    Public Const EmployeeMasterOperationDelete As String = "DELETE"

    ''' <summary>
    ''' Returns an empty string when the role is missing or has no positive ID, which the queue
    ''' function reads as nothing to send.
    ''' </summary>
    Public Function CreateSecurityRoleSyncPayload(connectionString As String, roleId As Integer) As String
        Dim role As SecurityRoleInfo = EmployeeHelper.GetSecurityRoleById(connectionString, roleId)
        If role Is Nothing OrElse role.RoleID <= 0 Then Return ""

        Dim payload As New SecurityRoleSyncPayload() With {.Role = role}
        Return JsonConvert.SerializeObject(payload)
    End Function

    Public Function QueueSecurityRoleSyncForAllBranches(connectionString As String,
                                                        roleId As Integer,
                                                        operationType As String,
                                                        Optional changedBy As String = "",
                                                        Optional notes As String = "",
                                                        Optional payloadJson As String = "") As Integer
        ' Every early exit returns 0, the same value as "no targets queued", so a caller cannot
        ' tell which gate stopped it.
        If roleId <= 0 OrElse String.IsNullOrWhiteSpace(operationType) Then Return 0
        If Not BranchSyncHelper.EnsureBranchSyncSchema(connectionString) Then Return 0
        ' Only the master node fans changes out; on a branch database this returns 0 without
        ' queuing anything.
        If Not BranchSyncHelper.IsCurrentDatabaseMasterNode(connectionString) Then Return 0

        Dim normalizedOperation As String = operationType.Trim().ToUpperInvariant()
        ' A caller-supplied payload is sent as given; a DELETE with no payload goes out with an
        ' empty payload and only the role ID as the key.
        If payloadJson = "" AndAlso normalizedOperation = EmployeeMasterOperationUpsert Then
            payloadJson = CreateSecurityRoleSyncPayload(connectionString, roleId)
        End If
        ' An UPSERT whose role could not be read is not queued at all.
        If normalizedOperation = EmployeeMasterOperationUpsert AndAlso payloadJson = "" Then
            Return 0
        End If

        Dim queuedCount As Integer = 0
        ' Targets with no positive warehouse ID or a blank server address are skipped, so three
        ' targets with one blank address give at most 2 queued entries.
        For Each target As ExternalWarehouseSyncTarget In BranchSyncHelper.GetExternalReplicationTargets(connectionString)
            If target Is Nothing OrElse target.WarehouseID <= 0 OrElse target.ServerAddress.Trim() = "" Then Continue For

            Dim outboxId As Integer = BranchSyncHelper.QueueSyncOutbox(connectionString,
                                                                       SecurityRoleSyncEntityType,
                                                                       roleId.ToString(),
                                                                       normalizedOperation,
                                                                       payloadJson,
                                                                       0,
                                                                       "MASTER",
                                                                       target.WarehouseID,
                                                                       target.WarehouseName,
                                                                       target.ServerAddress)
            ' Only entries for which a positive outbox ID came back are counted.
            If outboxId > 0 Then queuedCount += 1
        Next

        ' The change log gets one entry per change, not one per target, and none when every target
        ' was skipped or failed.
        If queuedCount > 0 Then
            BranchSyncHelper.AddMasterChangeLog(connectionString,
                                                SecurityRoleSyncEntityType,
                                                roleId.ToString(),
                                                normalizedOperation,
                                                payloadJson,
                                                SecurityRoleSyncEntityType,
                                                changedBy,
                                                notes)
        End If

        Return queuedCount
    End Function

    Public Function CreateEmployeeMasterSyncPayload(connectionString As String, employeeId As Integer) As String
        Dim employee As EmployeeInfo = EmployeeHelper.GetEmployeeById(connectionString, employeeId)
        If employee Is Nothing OrElse employee.EmployeeID <= 0 Then Return ""

        ' The role is looked up by ID first and by trimmed role name only when the ID is not
        ' positive or the ID lookup found nothing; it may stay Nothing and is then serialized as
        ' null.
        Dim role As SecurityRoleInfo = Nothing
        If employee.RoleID > 0 Then
            role = EmployeeHelper.GetSecurityRoleById(connectionString, employee.RoleID)
        End If
        If role Is Nothing AndAlso employee.RoleName.Trim() <> "" Then
            role = EmployeeHelper.GetSecurityRoleByName(connectionString, employee.RoleName.Trim())
        End If

        ' The password is empty for employees who are not program users, see
        ' GetEmployeeProgramPassword.
        Dim payload As New EmployeeMasterSyncPayload() With {
            .Employee = employee,
            .Role = role,
            .ProgramPassword = GetEmployeeProgramPassword(connectionString, employee)
        }
        Return JsonConvert.SerializeObject(payload)
    End Function

    Public Function QueueEmployeeMasterSyncForAllBranches(connectionString As String,
                                                          employeeId As Integer,
                                                          operationType As String,
                                                          Optional changedBy As String = "",
                                                          Optional notes As String = "",
                                                          Optional payloadJson As String = "") As Integer
        ' Same three gates and the same UPSERT payload rule as the role version above.
        If employeeId <= 0 OrElse String.IsNullOrWhiteSpace(operationType) Then Return 0
        If Not BranchSyncHelper.EnsureBranchSyncSchema(connectionString) Then Return 0
        If Not BranchSyncHelper.IsCurrentDatabaseMasterNode(connectionString) Then Return 0

        Dim normalizedOperation As String = operationType.Trim().ToUpperInvariant()
        If payloadJson = "" AndAlso normalizedOperation = EmployeeMasterOperationUpsert Then
            payloadJson = CreateEmployeeMasterSyncPayload(connectionString, employeeId)
        End If
        If normalizedOperation = EmployeeMasterOperationUpsert AndAlso payloadJson = "" Then
            Return 0
        End If

        ' The key starts as the numeric ID and is replaced by the trimmed EmployeeCode when the
        ' payload parses and has one; for example, employee 42 with code " E-7 " is keyed "E-7".
        Dim entityKey As String = employeeId.ToString()
        If payloadJson <> "" Then
            Try
                ' Caller-supplied payloads are parsed here too; a parse failure is swallowed and
                ' the key stays the numeric ID.
                Dim payload As EmployeeMasterSyncPayload = JsonConvert.DeserializeObject(Of EmployeeMasterSyncPayload)(payloadJson)
                If payload IsNot Nothing AndAlso payload.Employee IsNot Nothing AndAlso payload.Employee.EmployeeCode.Trim() <> "" Then
                    entityKey = payload.Employee.EmployeeCode.Trim()
                End If
            Catch
            End Try
        End If

        Dim queuedCount As Integer = 0
        For Each target As ExternalWarehouseSyncTarget In BranchSyncHelper.GetExternalReplicationTargets(connectionString)
            If target Is Nothing OrElse target.WarehouseID <= 0 OrElse target.ServerAddress.Trim() = "" Then Continue For

            Dim outboxId As Integer = BranchSyncHelper.QueueSyncOutbox(connectionString,
                                                                       EmployeeMasterSyncEntityType,
                                                                       entityKey,
                                                                       normalizedOperation,
                                                                       payloadJson,
                                                                       0,
                                                                       "MASTER",
                                                                       target.WarehouseID,
                                                                       target.WarehouseName,
                                                                       target.ServerAddress)
            If outboxId > 0 Then queuedCount += 1
        Next

        If queuedCount > 0 Then
            BranchSyncHelper.AddMasterChangeLog(connectionString,
                                                EmployeeMasterSyncEntityType,
                                                entityKey,
                                                normalizedOperation,
                                                payloadJson,
                                                "Employee",
                                                changedBy,
                                                notes)
        End If

        Return queuedCount
    End Function

    Public Function ApplySecurityRoleSyncPayload(connectionString As String,
                                                 payloadJson As String,
                                                 operationType As String) As Boolean
        If String.IsNullOrWhiteSpace(connectionString) OrElse String.IsNullOrWhiteSpace(operationType) Then Return False
        ' The schema is ensured before any role lookup or save runs against it.
        EmployeeHelper.EnsureEmployeeSchema(connectionString)

        Dim normalizedOperation As String = operationType.Trim().ToUpperInvariant()
        Dim payload As SecurityRoleSyncPayload = Nothing
        ' An empty or malformed payload both leave payload Nothing, so the function returns False
        ' below.
        If payloadJson <> "" Then
            Try
                payload = JsonConvert.DeserializeObject(Of SecurityRoleSyncPayload)(payloadJson)
            Catch
                payload = Nothing
            End Try
        End If

        If payload Is Nothing OrElse payload.Role Is Nothing Then Return False

        ' A DELETE with no local match still returns True, so a role that never reached this
        ' database counts as applied.
        If normalizedOperation = EmployeeMasterOperationDelete Then
            Dim localRoleId As Integer = ResolveLocalRoleId(connectionString, payload.Role)
            If localRoleId > 0 Then
                EmployeeHelper.DeleteSecurityRole(connectionString, localRoleId)
            End If
            Return True
        End If

        ' The sender's RoleID is replaced by the local ID (0 when nothing matches) before saving,
        ' so the sender's number is used only as a lookup fallback.
        payload.Role.RoleID = ResolveLocalRoleId(connectionString, payload.Role)
        EmployeeHelper.SaveSecurityRole(connectionString, payload.Role)
        Return True
    End Function

    Public Function ApplyEmployeeMasterSyncPayload(connectionString As String,
                                                   payloadJson As String,
                                                   operationType As String) As Boolean
        If String.IsNullOrWhiteSpace(connectionString) OrElse String.IsNullOrWhiteSpace(operationType) Then Return False
        EmployeeHelper.EnsureEmployeeSchema(connectionString)

        Dim normalizedOperation As String = operationType.Trim().ToUpperInvariant()
        Dim payload As EmployeeMasterSyncPayload = Nothing
        If payloadJson <> "" Then
            Try
                payload = JsonConvert.DeserializeObject(Of EmployeeMasterSyncPayload)(payloadJson)
            Catch
                payload = Nothing
            End Try
        End If

        If payload Is Nothing OrElse payload.Employee Is Nothing Then Return False

        Dim existingEmployeeId As Integer = 0
        ' DELETE soft-deletes the local employee matched by code or program user ID and returns
        ' True whether or not a match was found.
        If normalizedOperation = EmployeeMasterOperationDelete Then
            existingEmployeeId = ResolveLocalEmployeeId(connectionString, payload.Employee)
            If existingEmployeeId > 0 Then
                EmployeeHelper.SoftDeleteEmployee(connectionString, existingEmployeeId)
            End If
            Return True
        End If

        ' The role is saved before the employee, and the ID returned by SaveSecurityRole becomes
        ' the employee's RoleID, so the employee points at this database's role row.
        If payload.Role IsNot Nothing AndAlso payload.Role.RoleName.Trim() <> "" Then
            payload.Role.RoleID = ResolveLocalRoleId(connectionString, payload.Role)
            Dim localRoleId As Integer = EmployeeHelper.SaveSecurityRole(connectionString, payload.Role)
            payload.Employee.RoleID = localRoleId
            payload.Employee.RoleName = payload.Role.RoleName.Trim()
        End If

        ' A matched employee keeps its local EmployeeID and local RegistrationID; an unmatched one
        ' gets both set to 0, so the sender's values are never kept.
        existingEmployeeId = ResolveLocalEmployeeId(connectionString, payload.Employee)
        If existingEmployeeId > 0 Then
            Dim existingEmployee As EmployeeInfo = EmployeeHelper.GetEmployeeById(connectionString, existingEmployeeId)
            payload.Employee.EmployeeID = existingEmployeeId
            payload.Employee.RegistrationID = If(existingEmployee Is Nothing, 0, existingEmployee.RegistrationID)
        Else
            payload.Employee.EmployeeID = 0
            payload.Employee.RegistrationID = 0
        End If

        ' The password is null-guarded and trimmed, then decrypted to plain text before
        ' SaveEmployee receives it.
        EmployeeHelper.SaveEmployee(connectionString, payload.Employee, ReadProgramPassword(If(payload.ProgramPassword, "").Trim()))
        Return True
    End Function

    ''' <summary>
    ''' If Decrypt throws, the value is passed through unchanged, so a value that is already plain
    ''' text still yields a password.
    ''' </summary>
    Private Function ReadProgramPassword(storedPassword As String) As String
        If storedPassword = "" Then Return ""
        Try
            Return Decrypt(storedPassword)
        Catch
            Return storedPassword
        End Try
    End Function

    ''' <summary>
    ''' Returns the stored encrypted password, not plain text, and only for program users; it looks
    ''' the password up by RegistrationID when that is positive and otherwise by trimmed UserID.
    ''' </summary>
    Private Function GetEmployeeProgramPassword(connectionString As String, employee As EmployeeInfo) As String
        If employee Is Nothing OrElse Not employee.IsProgramUser Then Return ""

        Using conn As New SqlConnection(connectionString)
            conn.Open()
            Dim encryptedPassword As String = ""
            ' The ORDER BY puts an exact ID match ahead of any other row TOP 1 could pick.
            Using cmd As New SqlCommand("
SELECT TOP 1 Password
FROM dbo.Registration
WHERE (@RegistrationID > 0 AND ID=@RegistrationID)
   OR (@RegistrationID <= 0 AND LTRIM(RTRIM(ISNULL(UserID,N'')))=@UserID)
ORDER BY CASE WHEN @RegistrationID > 0 AND ID=@RegistrationID THEN 0 ELSE 1 END", conn)
                cmd.Parameters.AddWithValue("@RegistrationID", employee.RegistrationID)
                cmd.Parameters.AddWithValue("@UserID", employee.ProgramUserID.Trim())
                Dim scalar = cmd.ExecuteScalar()
                If scalar IsNot Nothing AndAlso Not Object.Equals(scalar, DBNull.Value) Then
                    encryptedPassword = scalar.ToString().Trim()
                End If
            End Using

            ' The value is test-decrypted and returned only when decryption succeeds and yields
            ' non-empty text; any failure gives "" so no password travels.
            If encryptedPassword = "" Then Return ""
            Try
                If Decrypt(encryptedPassword) = "" Then Return ""
                Return encryptedPassword
            Catch
                Return ""
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Name wins over ID; for example, incoming role "Cashier" with ID 5, where the local "Cashier"
    ''' is ID 9, resolves to 9, and only when no name matches is local ID 5 used; no match at all
    ''' gives 0.
    ''' </summary>
    Private Function ResolveLocalRoleId(connectionString As String, role As SecurityRoleInfo) As Integer
        If role Is Nothing Then Return 0

        If role.RoleName.Trim() <> "" Then
            Dim roleByName As SecurityRoleInfo = EmployeeHelper.GetSecurityRoleByName(connectionString, role.RoleName.Trim())
            If roleByName IsNot Nothing AndAlso roleByName.RoleID > 0 Then Return roleByName.RoleID
        End If

        If role.RoleID > 0 Then
            Dim roleById As SecurityRoleInfo = EmployeeHelper.GetSecurityRoleById(connectionString, role.RoleID)
            If roleById IsNot Nothing AndAlso roleById.RoleID > 0 Then Return roleById.RoleID
        End If

        Return 0
    End Function

    ''' <summary>
    ''' Matches by trimmed employee code first and trimmed program user ID second; with duplicates
    ''' the lowest EmployeeID wins, and 0 means neither key is set or matches.
    ''' </summary>
    Private Function ResolveLocalEmployeeId(connectionString As String, employee As EmployeeInfo) As Integer
        If employee Is Nothing Then Return 0

        ' Ensures the schema before querying the EmployeeCode and ProgramUserID columns.
        EmployeeHelper.EnsureEmployeeSchema(connectionString)
        Using conn As New SqlConnection(connectionString)
            conn.Open()

            If employee.EmployeeCode.Trim() <> "" Then
                Using cmd As New SqlCommand("
SELECT TOP 1 EmployeeID
FROM dbo.Employee
WHERE LTRIM(RTRIM(ISNULL(EmployeeCode,N'')))=@EmployeeCode
ORDER BY EmployeeID", conn)
                    cmd.Parameters.AddWithValue("@EmployeeCode", employee.EmployeeCode.Trim())
                    Dim scalar = cmd.ExecuteScalar()
                    If scalar IsNot Nothing AndAlso Not Object.Equals(scalar, DBNull.Value) Then
                        ' Val followed by CInt turns the scalar into an integer ID.
                        Return CInt(Val(scalar.ToString()))
                    End If
                End Using
            End If

            If employee.ProgramUserID.Trim() <> "" Then
                Using cmd As New SqlCommand("
SELECT TOP 1 EmployeeID
FROM dbo.Employee
WHERE LTRIM(RTRIM(ISNULL(ProgramUserID,N'')))=@ProgramUserID
ORDER BY EmployeeID", conn)
                    cmd.Parameters.AddWithValue("@ProgramUserID", employee.ProgramUserID.Trim())
                    Dim scalar = cmd.ExecuteScalar()
                    If scalar IsNot Nothing AndAlso Not Object.Equals(scalar, DBNull.Value) Then
                        Return CInt(Val(scalar.ToString()))
                    End If
                End Using
            End If
        End Using

        Return 0
    End Function
End Module
