' Validation and parameter helpers for saving employees, run against SQL Server on a
' caller-supplied connection and, where given, transaction. The uniqueness validators each run a
' chain of COUNT queries and stop at the first conflict with an ApplicationException. The three
' versions differ in how much they check: the first only the code, the second adds name and
' program-user checks, the third adds the biometric code and excludes the employee's own
' Registration row. The registration helpers resolve and deactivate dbo.Registration rows tied to
' an employee's program user id. FillEmployeeCommandParameters and FillSecurityRoleParameters turn
' the info objects into named command parameters. FilterFinanceAccountsByPosPointAccess and
' GetEmployeeRelatives are standalone readers.
Imports System.Data.SqlClient

Partial Public Module EmployeeHelper
    ''' <summary>
    ''' Returns a table holding every non-POS account plus only those POS-point accounts whose id
    ''' the user may use. Accounts that are Nothing give Nothing. The same table instance comes back
    ''' untouched when the allowed set is Nothing or empty, or when either key column is missing.
    ''' Example: allowed {3,7}, so a POS row with AccountID 5 is dropped, a POS row with AccountID 7
    ''' is kept, and any other account type is kept.
    ''' </summary>
    Public Function FilterFinanceAccountsByPosPointAccess(ByVal accounts As DataTable, ByVal connectionString As String, ByVal programUserId As String) As DataTable
        If accounts Is Nothing Then Return Nothing

        Dim allowedPosPointAccountIds = GetRestrictedPosPointIdsForProgramUser(connectionString, programUserId)
        If allowedPosPointAccountIds Is Nothing OrElse allowedPosPointAccountIds.Count = 0 Then Return accounts
        If Not accounts.Columns.Contains("AccountID") OrElse Not accounts.Columns.Contains("AccountType") Then Return accounts

        ' Clone copies only the schema, so the loop decides row by row what is copied in through
        ' ImportRow.
        Dim filtered As DataTable = accounts.Clone()
        For Each row As DataRow In accounts.Rows
            Dim accountId As Integer = 0
            Dim accountType As Integer = -1
            ' A value that fails to parse leaves the default. An unreadable AccountID becomes 0,
            ' and an unreadable AccountType stays -1, which is kept as non-POS unless it equals
            ' FinanceAccountType.PosPoint.
            Integer.TryParse(row("AccountID").ToString(), accountId)
            Integer.TryParse(row("AccountType").ToString(), accountType)
            If accountType <> FinanceAccountType.PosPoint OrElse allowedPosPointAccountIds.Contains(accountId) Then filtered.ImportRow(row)
        Next
        Return filtered
    End Function

    ''' <summary>
    ''' Compares the trimmed input code with the stored EmployeeCode exactly as stored, without
    ''' trimming the column. Any other row with that code raises an error. Excluding the employee's
    ''' own id lets an update keep its current code.
    ''' </summary>
    Private Sub ValidateEmployeeUniqueness(ByVal cn As SqlConnection, ByVal tr As SqlTransaction, ByVal employee As EmployeeInfo)
        Using cmd As New SqlCommand(
            "
SELECT COUNT(1)
FROM dbo.Employee
WHERE EmployeeCode=@EmployeeCode
  AND EmployeeID<>@EmployeeID", cn, tr)
            cmd.Parameters.AddWithValue("@EmployeeCode", employee.EmployeeCode.Trim())
            cmd.Parameters.AddWithValue("@EmployeeID", employee.EmployeeID)

            ' Val turns the scalar into a number, so a count of 1 or more means another employee
            ' already holds the code.
            If CInt(Val(cmd.ExecuteScalar())) > 0 Then
                Throw New ApplicationException("كود الموظف موجود مسبقاً.")
            End If
        End Using

    End Sub

    ''' <summary>
    ''' Trims and null-coalesces the stored columns before comparing, so a stored " E01 " clashes
    ''' with input "E01". The code check runs first, then the full name, then the program-user
    ''' checks. EmployeeCode and FullName are trimmed directly, so they must not be Nothing.
    ''' </summary>
    Private Sub ValidateEmployeeUniquenessV2(ByVal cn As SqlConnection, ByVal tr As SqlTransaction, ByVal employee As EmployeeInfo)
        Using cmd As New SqlCommand(
            "
SELECT COUNT(1)
FROM dbo.Employee
WHERE LTRIM(RTRIM(ISNULL(EmployeeCode,N'')))=@EmployeeCode
  AND EmployeeID<>@EmployeeID", cn, tr)
            cmd.Parameters.AddWithValue("@EmployeeCode", employee.EmployeeCode.Trim())
            cmd.Parameters.AddWithValue("@EmployeeID", employee.EmployeeID)
            If CInt(Val(cmd.ExecuteScalar())) > 0 Then
                Throw New ApplicationException("كود الموظف موجود مسبقاً.")
            End If
        End Using

        Using cmd As New SqlCommand(
            "
SELECT COUNT(1)
FROM dbo.Employee
WHERE LTRIM(RTRIM(ISNULL(FullName,N'')))=@FullName
  AND EmployeeID<>@EmployeeID", cn, tr)
            cmd.Parameters.AddWithValue("@FullName", employee.FullName.Trim())
            cmd.Parameters.AddWithValue("@EmployeeID", employee.EmployeeID)
            If CInt(Val(cmd.ExecuteScalar())) > 0 Then
                Throw New ApplicationException("اسم الموظف موجود مسبقاً.")
            End If
        End Using

        ' Username checks apply only to program users with a non-blank id. The id is checked first
        ' against other employees and then against dbo.Registration.
        If employee.IsProgramUser AndAlso employee.ProgramUserID.Trim() <> "" Then
            Using cmd As New SqlCommand(
                "
SELECT COUNT(1)
FROM dbo.Employee
WHERE LTRIM(RTRIM(ISNULL(ProgramUserID,N'')))=@ProgramUserID
  AND EmployeeID<>@EmployeeID", cn, tr)
                cmd.Parameters.AddWithValue("@ProgramUserID", employee.ProgramUserID.Trim())
                cmd.Parameters.AddWithValue("@EmployeeID", employee.EmployeeID)
                If CInt(Val(cmd.ExecuteScalar())) > 0 Then
                    Throw New ApplicationException("اسم مستخدم البرنامج موجود مسبقاً.")
                End If
            End Using

            ' Keep own registration row when user chooses to keep existing username.
            Dim existingProgramUserId As String = ""
            ' Only an existing employee (id > 0) can have a stored username. For a new employee
            ' existingProgramUserId stays "", so any Registration match is a conflict.
            If employee.EmployeeID > 0 Then
                Using cmd As New SqlCommand(
                    "
SELECT TOP 1 LTRIM(RTRIM(ISNULL(ProgramUserID,N'')))
FROM dbo.Employee
WHERE EmployeeID=@EmployeeID", cn, tr)
                    cmd.Parameters.AddWithValue("@EmployeeID", employee.EmployeeID)
                    Dim obj = cmd.ExecuteScalar()
                    If obj IsNot Nothing AndAlso obj IsNot DBNull.Value Then
                        existingProgramUserId = obj.ToString().Trim()
                    End If
                End Using
            End If

            Using cmd As New SqlCommand(
                "
SELECT COUNT(1)
FROM dbo.Registration
WHERE LTRIM(RTRIM(ISNULL(UserID,N'')))=@ProgramUserID", cn, tr)
                cmd.Parameters.AddWithValue("@ProgramUserID", employee.ProgramUserID.Trim())
                ' A Registration match is tolerated only when it is the employee's own unchanged
                ' username, compared ignoring case. Example: stored "ahmed" and input "Ahmed"
                ' pass; stored "ahmed" and input "omar" fail if a user "omar" exists.
                If CInt(Val(cmd.ExecuteScalar())) > 0 AndAlso Not String.Equals(existingProgramUserId, employee.ProgramUserID.Trim(), StringComparison.OrdinalIgnoreCase) Then
                    Throw New ApplicationException("اسم مستخدم البرنامج موجود مسبقاً.")
                End If
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Normalizes and checks the biometric code, then the code and name among employees. For
    ''' program users it then checks the username and display name against dbo.Registration,
    ''' ignoring the employee's own registration row. The trimmed BiometricCode is written back onto
    ''' the passed object, so callers see the normalized value afterwards.
    ''' </summary>
    Private Sub ValidateEmployeeUniquenessV3(ByVal cn As SqlConnection, ByVal tr As SqlTransaction, ByVal employee As EmployeeInfo)
        employee.BiometricCode = If(employee.BiometricCode, "").Trim()
        ' The 24-character cap matches the length that FillEmployeeCommandParameters passes for
        ' @BiometricCode.
        If employee.BiometricCode.Length > 24 Then
            Throw New ApplicationException("كود الموظف في البصمة لا يتجاوز 24 حرفًا.")
        End If
        If employee.BiometricCode <> "" Then
            ' UPDLOCK with HOLDLOCK keeps the matched key range locked until the transaction ends.
            ' Another transaction therefore cannot insert the same biometric code between this
            ' check and the save. An empty code is never checked, so many employees may have none.
            Using cmd As New SqlCommand("SELECT COUNT(*) FROM dbo.Employee WITH (UPDLOCK,HOLDLOCK) WHERE BiometricCode=@Code AND EmployeeID<>@ID", cn, tr)
                cmd.Parameters.AddWithValue("@Code", employee.BiometricCode)
                cmd.Parameters.AddWithValue("@ID", employee.EmployeeID)
                If CInt(cmd.ExecuteScalar()) > 0 Then
                    Throw New ApplicationException("كود البصمة مرتبط بموظف آخر بالفعل.")
                End If
            End Using
        End If
        ' A RegistrationID of 0 or less means the employee has no registration row yet. The
        ' Registration queries below then count every matching row instead of excluding one.
        Dim currentRegistrationId As Integer = employee.RegistrationID

        Using cmd As New SqlCommand(
            "
SELECT COUNT(1)
FROM dbo.Employee
WHERE LTRIM(RTRIM(ISNULL(EmployeeCode,N'')))=@EmployeeCode
  AND EmployeeID<>@EmployeeID", cn, tr)
            cmd.Parameters.AddWithValue("@EmployeeCode", employee.EmployeeCode.Trim())
            cmd.Parameters.AddWithValue("@EmployeeID", employee.EmployeeID)
            If CInt(Val(cmd.ExecuteScalar())) > 0 Then
                Throw New ApplicationException("كود الموظف موجود مسبقاً.")
            End If
        End Using

        Using cmd As New SqlCommand(
            "
SELECT COUNT(1)
FROM dbo.Employee
WHERE LTRIM(RTRIM(ISNULL(FullName,N'')))=@FullName
  AND EmployeeID<>@EmployeeID", cn, tr)
            cmd.Parameters.AddWithValue("@FullName", employee.FullName.Trim())
            cmd.Parameters.AddWithValue("@EmployeeID", employee.EmployeeID)
            If CInt(Val(cmd.ExecuteScalar())) > 0 Then
                Throw New ApplicationException("اسم الموظف موجود مسبقاً.")
            End If
        End Using

        If employee.IsProgramUser AndAlso employee.ProgramUserID.Trim() <> "" Then
            Using cmd As New SqlCommand(
                "
SELECT COUNT(1)
FROM dbo.Employee
WHERE LTRIM(RTRIM(ISNULL(ProgramUserID,N'')))=@ProgramUserID
  AND EmployeeID<>@EmployeeID", cn, tr)
                cmd.Parameters.AddWithValue("@ProgramUserID", employee.ProgramUserID.Trim())
                cmd.Parameters.AddWithValue("@EmployeeID", employee.EmployeeID)
                If CInt(Val(cmd.ExecuteScalar())) > 0 Then
                    Throw New ApplicationException("اسم مستخدم البرنامج موجود مسبقاً.")
                End If
            End Using

            Using cmd As New SqlCommand(
                "
SELECT COUNT(1)
FROM dbo.Registration
WHERE LTRIM(RTRIM(ISNULL(UserID,N'')))=@ProgramUserID
  AND (@RegistrationID<=0 OR ISNULL(ID,0)<>@RegistrationID)", cn, tr)
                cmd.Parameters.AddWithValue("@ProgramUserID", employee.ProgramUserID.Trim())
                cmd.Parameters.AddWithValue("@RegistrationID", currentRegistrationId)
                If CInt(Val(cmd.ExecuteScalar())) > 0 Then
                    Throw New ApplicationException("اسم مستخدم البرنامج موجود مسبقاً في المستخدمين.")
                End If
            End Using

            ' Registration.Name is also kept unique against the employee's full name, but only for
            ' program users, since this block sits inside that condition.
            Using cmd As New SqlCommand(
                "
SELECT COUNT(1)
FROM dbo.Registration
WHERE LTRIM(RTRIM(ISNULL(Name,N'')))=@FullName
  AND (@RegistrationID<=0 OR ISNULL(ID,0)<>@RegistrationID)", cn, tr)
                cmd.Parameters.AddWithValue("@FullName", employee.FullName.Trim())
                cmd.Parameters.AddWithValue("@RegistrationID", currentRegistrationId)
                If CInt(Val(cmd.ExecuteScalar())) > 0 Then
                    Throw New ApplicationException("اسم المستخدم موجود مسبقاً في المستخدمين.")
                End If
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Splits a code into a prefix and its trailing run of digits by scanning backwards from the
    ''' end. "EMP0042" gives "EMP" and "0042" and returns True. "123" gives "" and "123". "ABC", or
    ''' a blank or Nothing input, returns False with both outputs "".
    ''' </summary>
    Private Function TrySplitEmployeeCode(ByVal rawCode As String, ByRef prefix As String, ByRef numericPart As String) As Boolean
        prefix = ""
        numericPart = ""
        rawCode = If(rawCode, "").Trim()
        If rawCode = "" Then Return False

        Dim splitIndex As Integer = rawCode.Length
        While splitIndex > 0 AndAlso Char.IsDigit(rawCode(splitIndex - 1))
            splitIndex -= 1
        End While
        ' No trailing digit was found, so the code has no numeric part to split off.
        If splitIndex = rawCode.Length Then Return False

        prefix = rawCode.Substring(0, splitIndex)
        numericPart = rawCode.Substring(splitIndex)
        Return numericPart <> ""
    End Function

    ''' <summary>
    ''' Reads the employee's stored program user id, trimmed. A non-positive id, a missing row or
    ''' NULL all give "". The transaction is attached only when one is supplied, so the helper also
    ''' works outside a transaction.
    ''' </summary>
    Private Function GetEmployeeProgramUserId(ByVal cn As SqlConnection, ByVal tr As SqlTransaction, ByVal employeeId As Integer) As String
        If Not (employeeId > 0) Then Return ""

        Using cmd As New SqlCommand(
            "
SELECT TOP 1 LTRIM(RTRIM(ISNULL(ProgramUserID,N'')))
FROM dbo.Employee
WHERE EmployeeID=@EmployeeID", cn)
            If tr IsNot Nothing Then cmd.Transaction = tr
            cmd.Parameters.AddWithValue("@EmployeeID", employeeId)
            Dim obj = cmd.ExecuteScalar()
            If obj Is Nothing OrElse obj Is DBNull.Value Then Return ""
            Return obj.ToString().Trim()
        End Using
    End Function

    ''' <summary>
    ''' EnsureLegacyRegistrationIds runs before the lookup. A missing row or a NULL RegistrationID
    ''' yields 0: the If handles the Nothing scalar, and ISNULL handles NULL.
    ''' </summary>
    Private Function GetEmployeeRegistrationId(ByVal cn As SqlConnection, ByVal tr As SqlTransaction, ByVal employeeId As Integer) As Integer
        If Not (employeeId > 0) Then Return 0

        EnsureLegacyRegistrationIds(cn, tr)
        Using cmd As New SqlCommand(
            "
SELECT TOP 1 ISNULL(RegistrationID,0)
FROM dbo.Employee
WHERE EmployeeID=@EmployeeID", cn)
            If tr IsNot Nothing Then cmd.Transaction = tr
            cmd.Parameters.AddWithValue("@EmployeeID", employeeId)
            Return CInt(Val(If(cmd.ExecuteScalar(), 0).ToString()))
        End Using
    End Function

    ''' <summary>
    ''' Resolves the registration id by precedence: first the id already on the object, then the one
    ''' stored on the Employee row, then a Registration row whose trimmed UserID equals the trimmed
    ''' program user id. It returns 0 when none applies. ProgramUserID is trimmed directly, so it
    ''' must not be Nothing when the earlier steps find nothing.
    ''' </summary>
    Private Function ResolveEmployeeRegistrationId(ByVal cn As SqlConnection, ByVal tr As SqlTransaction, ByVal employee As EmployeeInfo) As Integer
        If employee Is Nothing Then Return 0

        EnsureLegacyRegistrationIds(cn, tr)
        If employee.RegistrationID > 0 Then Return employee.RegistrationID

        If employee.EmployeeID > 0 Then
            Dim registrationId As Integer = GetEmployeeRegistrationId(cn, tr, employee.EmployeeID)
            If registrationId > 0 Then Return registrationId
        End If

        If employee.ProgramUserID.Trim() = "" Then Return 0

        Using cmd As New SqlCommand(
            "
SELECT TOP 1 ISNULL(ID,0)
FROM dbo.Registration
WHERE LTRIM(RTRIM(ISNULL(UserID,N'')))=@UserID", cn)
            If tr IsNot Nothing Then cmd.Transaction = tr
            cmd.Parameters.AddWithValue("@UserID", employee.ProgramUserID.Trim())
            Return CInt(Val(If(cmd.ExecuteScalar(), 0).ToString()))
        End Using
    End Function

    ''' <summary>
    ''' Deactivates the previous username's registration when the employee is gone (Nothing), is no
    ''' longer a program user, is deleted, or now uses a different username compared ignoring case.
    ''' Example: previous "sara" and current "sara2" deactivates "sara". Previous "sara" and current
    ''' "SARA" on an active program user changes nothing. A blank previous id never deactivates
    ''' anything.
    ''' </summary>
    Private Sub DeactivateFormerEmployeeRegistration(ByVal cn As SqlConnection, ByVal tr As SqlTransaction, ByVal previousProgramUserId As String, ByVal employee As EmployeeInfo)
        Dim currentProgramUserId As String = If(employee Is Nothing, "", If(employee.ProgramUserID, "").Trim())
        If String.IsNullOrWhiteSpace(previousProgramUserId) Then Return

        If employee Is Nothing Then
            DeactivateRegistrationUser(cn, tr, previousProgramUserId)
        ElseIf Not (employee.IsProgramUser AndAlso Not employee.IsDeleted) OrElse Not String.Equals(previousProgramUserId.Trim(), currentProgramUserId, StringComparison.OrdinalIgnoreCase) Then
            DeactivateRegistrationUser(cn, tr, previousProgramUserId)
        End If
    End Sub

    ''' <summary>
    ''' Sets Active to 'No' on every Registration row whose trimmed UserID matches, so duplicates
    ''' are all deactivated. A blank or Nothing id is a no-op.
    ''' </summary>
    Private Sub DeactivateRegistrationUser(ByVal cn As SqlConnection, ByVal tr As SqlTransaction, ByVal programUserId As String)
        programUserId = If(programUserId, "").Trim()
        If programUserId = "" Then Return

        Using cmd As New SqlCommand(
            "
UPDATE dbo.Registration
SET Active='No'
WHERE LTRIM(RTRIM(ISNULL(UserID,'')))=@UserID", cn)
            If tr IsNot Nothing Then cmd.Transaction = tr
            cmd.Parameters.AddWithValue("@UserID", programUserId)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Adds one named parameter per employee column. Non-positive ids and empty nullable dates
    ''' become DBNull, and booleans become 1 or 0. The second argument to DbValueOrText is a
    ''' per-column length, with -1 used for the comma-joined lists. EmployeeCode and FullName must
    ''' not be Nothing.
    ''' </summary>
    Private Sub FillEmployeeCommandParameters(ByVal cmd As SqlCommand, ByVal employee As EmployeeInfo)
        cmd.Parameters.AddWithValue("@RegistrationID", If(employee.RegistrationID > 0, CObj(employee.RegistrationID), DBNull.Value))
        cmd.Parameters.AddWithValue("@EmployeeCode", employee.EmployeeCode.Trim())
        cmd.Parameters.AddWithValue("@FullName", employee.FullName.Trim())
        cmd.Parameters.AddWithValue("@JobTitle", DbValueOrText(employee.JobTitle, 100))
        cmd.Parameters.AddWithValue("@Qualification", DbValueOrText(employee.Qualification, 100))
        cmd.Parameters.AddWithValue("@BiometricCode", DbValueOrText(employee.BiometricCode, 24))
        cmd.Parameters.AddWithValue("@NationalId", DbValueOrText(employee.NationalId, 30))
        cmd.Parameters.AddWithValue("@MobileNo", DbValueOrText(employee.MobileNo, 30))
        cmd.Parameters.AddWithValue("@PhoneNo", DbValueOrText(employee.PhoneNo, 30))
        cmd.Parameters.AddWithValue("@EmailAddress", DbValueOrText(employee.EmailAddress, 150))
        cmd.Parameters.AddWithValue("@AddressLine", DbValueOrText(employee.AddressLine, 250))
        cmd.Parameters.AddWithValue("@BirthDate", If(employee.BirthDate.HasValue, CObj(employee.BirthDate.Value), DBNull.Value))
        cmd.Parameters.AddWithValue("@Gender", DbValueOrText(employee.Gender, 20))
        cmd.Parameters.AddWithValue("@MaritalStatus", DbValueOrText(employee.MaritalStatus, 30))
        cmd.Parameters.AddWithValue("@HireDate", If(employee.HireDate.HasValue, CObj(employee.HireDate.Value), DBNull.Value))
        cmd.Parameters.AddWithValue("@WorkType", DbValueOrText(employee.WorkType, 50))
        cmd.Parameters.AddWithValue("@ShiftName", DbValueOrText(employee.ShiftName, 100))
        cmd.Parameters.AddWithValue("@Notes", DbValueOrText(employee.Notes, 500))
        cmd.Parameters.AddWithValue("@IsProgramUser", If(employee.IsProgramUser, 1, 0))
        cmd.Parameters.AddWithValue("@ProgramUserID", DbValueOrText(employee.ProgramUserID, 50))
        cmd.Parameters.AddWithValue("@ProgramUserType", DbValueOrText(employee.ProgramUserType, 50))
        cmd.Parameters.AddWithValue("@IsDeliveryRepresentative", If(employee.IsDeliveryRepresentative, 1, 0))
        cmd.Parameters.AddWithValue("@IsSeller", If(employee.IsSeller, 1, 0))
        ' Percentages are rounded to 4 decimal places, e.g. 12.34567 becomes 12.3457.
        cmd.Parameters.AddWithValue("@SellerCommissionPer", Math.Round(employee.SellerCommissionPer, 4))

        ' The decimal parameter is declared with fixed precision 18 and scale 4 instead of letting
        ' AddWithValue infer them from the value. A null commission is sent as DBNull.
        Dim sellerFixedCommissionParam As SqlParameter = cmd.Parameters.Add("@SellerFixedCommission", SqlDbType.Decimal)
        sellerFixedCommissionParam.Precision = 18
        sellerFixedCommissionParam.Scale = 4
        sellerFixedCommissionParam.Value = If(employee.SellerFixedCommission.HasValue, CObj(Math.Round(employee.SellerFixedCommission.Value, 4)), DBNull.Value)

        cmd.Parameters.AddWithValue("@IsActive", If(employee.IsActive, 1, 0))
        cmd.Parameters.AddWithValue("@IsDeleted", If(employee.IsDeleted, 1, 0))
        cmd.Parameters.AddWithValue("@MaxDiscountPercent", Math.Round(employee.MaxDiscountPercent, 4))
        cmd.Parameters.AddWithValue("@LinkedCustomerID", If(employee.LinkedCustomerID > 0, CObj(employee.LinkedCustomerID), DBNull.Value))
        cmd.Parameters.AddWithValue("@RoleID", If(employee.RoleID > 0, CObj(employee.RoleID), DBNull.Value))
        cmd.Parameters.AddWithValue("@RoleName", DbValueOrText(employee.RoleName, 100))
        ' Duplicates are removed and the ids ordered before joining, so the same set always
        ' produces the same string regardless of input order, e.g. {5,2,5} gives "2,5".
        cmd.Parameters.AddWithValue("@PermissionKeys", DbValueOrText(String.Join(",", employee.PermissionKeys.Distinct().OrderBy(Function(x) x)), -1))
        cmd.Parameters.AddWithValue("@AllowedWarehouseIds", DbValueOrText(String.Join(",", employee.AllowedWarehouseIds.Distinct().OrderBy(Function(x) x)), -1))
        cmd.Parameters.AddWithValue("@AllowedPosPointIds", DbValueOrText(String.Join(",", employee.AllowedPosPointIds.Distinct().OrderBy(Function(x) x)), -1))
        cmd.Parameters.AddWithValue("@AllowedSafeIds", String.Join(",", employee.AllowedSafeIds.Distinct().OrderBy(Function(x) x)))
    End Sub

    Private Sub FillSecurityRoleParameters(ByVal cmd As SqlCommand, ByVal role As SecurityRoleInfo)
        ' A Nothing role name is sent as "" rather than NULL.
        cmd.Parameters.AddWithValue("@RoleName", If(role.RoleName, "").Trim())
        cmd.Parameters.AddWithValue("@Notes", DbValueOrText(role.Notes, 500))
        cmd.Parameters.AddWithValue("@IsActive", If(role.IsActive, 1, 0))
        ' Blank keys are dropped and the rest trimmed, then de-duplicated and sorted ignoring
        ' case. The first spelling of each key wins. Example: {" Sales", "sales", "", "Stock"}
        ' gives "Sales,Stock".
        cmd.Parameters.AddWithValue("@AllowedScreenKeys", DbValueOrText(String.Join(",", role.AllowedScreenKeys.Where(Function(x) Not String.IsNullOrWhiteSpace(x)).Select(Function(x) x.Trim()).Distinct(StringComparer.OrdinalIgnoreCase).OrderBy(Function(x) x, StringComparer.OrdinalIgnoreCase)), -1))
    End Sub

    ''' <summary>
    ''' Loads the employee's relatives in RelativeID order. It returns an empty list when there are
    ''' none, and the EmployeeID on each item is filled from the argument.
    ''' </summary>
    Private Function GetEmployeeRelatives(ByVal cn As SqlConnection, ByVal employeeId As Integer) As List(Of EmployeeRelativeInfo)
        Dim relatives As New List(Of EmployeeRelativeInfo)()
        Using cmd As New SqlCommand(
            "
SELECT RelativeID, RelativeName, Relationship, Gender, BirthDate, IsWorking
FROM dbo.EmployeeRelative
WHERE EmployeeID=@EmployeeID
ORDER BY RelativeID", cn)
            cmd.Parameters.AddWithValue("@EmployeeID", employeeId)
            Using reader As SqlDataReader = cmd.ExecuteReader()
                While reader.Read()
                    ' A NULL RelativeID reads as 0. IsWorking is given False as the fallback
                    ' passed to ConvertToBoolean.
                    relatives.Add(New EmployeeRelativeInfo With {
                        .RelativeID = If(reader.IsDBNull(0), 0, reader.GetInt32(0)),
                        .EmployeeID = employeeId,
                        .RelativeName = ConvertToTrimmedString(reader("RelativeName")),
                        .Relationship = ConvertToTrimmedString(reader("Relationship")),
                        .Gender = ConvertToTrimmedString(reader("Gender")),
                        .BirthDate = ConvertToNullableDate(reader("BirthDate")),
                        .IsWorking = ConvertToBoolean(reader("IsWorking"), False)
                    })
                End While
            End Using
        End Using
        Return relatives
    End Function

End Module
