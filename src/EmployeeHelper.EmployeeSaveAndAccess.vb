' Loads, numbers, saves and soft-deletes rows of dbo.Employee, and builds and filters the
' warehouse, POS-point and safe access lists kept on each employee. GetEmployeeById reads one row
' and then its relatives and salary history on the same open connection. SaveEmployee runs
' validation, the insert or update, child rows, registration sync and deactivation of a former
' program user inside one transaction, then a best-effort salesman link outside it. The
' restriction getters return Nothing to mean "unrestricted", and the filter and check methods
' treat Nothing as allow-all and any list, even an empty one, as a whitelist.
Imports System.Data.SqlClient

Partial Public Module EmployeeHelper

    ''' <summary>
    ''' Returns Nothing when no row matches. Nullable integer columns become 0 rather than staying
    ''' null, so callers cannot tell a NULL RoleID from a real 0.
    ''' </summary>
    Public Function GetEmployeeById(connectionString As String, employeeId As Integer) As EmployeeInfo
        EnsureEmployeeSchema(connectionString)
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Dim info As EmployeeInfo = Nothing
            ' SELECT * lets the columns come back in any order, but every column read by name in
            ' the initializer must exist, because the indexer throws on an unknown column name.
            Using cmd As New SqlCommand("
SELECT TOP 1 *
FROM dbo.Employee
WHERE EmployeeID=@EmployeeID", cn)
                cmd.Parameters.AddWithValue("@EmployeeID", employeeId)
                Using reader = cmd.ExecuteReader()
                    If reader.Read() Then
                        ' The second argument of ConvertToBoolean is the fallback value, so a NULL
                        ' IsActive loads as True while the other flags load as False.
                        info = New EmployeeInfo() With {
                            .EmployeeID = employeeId,
                            .RegistrationID = If(reader("RegistrationID") Is DBNull.Value, 0, Convert.ToInt32(reader("RegistrationID"))),
                            .EmployeeCode = ConvertToTrimmedString(reader("EmployeeCode")),
                            .FullName = ConvertToTrimmedString(reader("FullName")),
                            .JobTitle = ConvertToTrimmedString(reader("JobTitle")),
                            .Qualification = ConvertToTrimmedString(reader("Qualification")),
                            .NationalId = ConvertToTrimmedString(reader("NationalId")),
                            .BiometricCode = ConvertToTrimmedString(reader("BiometricCode")),
                            .MobileNo = ConvertToTrimmedString(reader("MobileNo")),
                            .PhoneNo = ConvertToTrimmedString(reader("PhoneNo")),
                            .EmailAddress = ConvertToTrimmedString(reader("EmailAddress")),
                            .AddressLine = ConvertToTrimmedString(reader("AddressLine")),
                            .Gender = ConvertToTrimmedString(reader("Gender")),
                            .MaritalStatus = ConvertToTrimmedString(reader("MaritalStatus")),
                            .WorkType = ConvertToTrimmedString(reader("WorkType")),
                            .ShiftName = ConvertToTrimmedString(reader("ShiftName")),
                            .Notes = ConvertToTrimmedString(reader("Notes")),
                            .ProgramUserID = ConvertToTrimmedString(reader("ProgramUserID")),
                            .ProgramUserType = ConvertToTrimmedString(reader("ProgramUserType")),
                            .IsProgramUser = ConvertToBoolean(reader("IsProgramUser"), False),
                            .IsDeliveryRepresentative = ConvertToBoolean(reader("IsDeliveryRepresentative"), False),
                            .IsActive = ConvertToBoolean(reader("IsActive"), True),
                            .IsDeleted = ConvertToBoolean(reader("IsDeleted"), False),
                            .MaxDiscountPercent = ConvertToDecimalValue(reader("MaxDiscountPercent")),
                            .LinkedCustomerID = If(reader("LinkedCustomerID") Is DBNull.Value, 0, Convert.ToInt32(reader("LinkedCustomerID"))),
                            .RoleID = If(reader("RoleID") Is DBNull.Value, 0, Convert.ToInt32(reader("RoleID"))),
                            .RoleName = ConvertToTrimmedString(reader("RoleName"))
                        }
                        ' The seller columns are found by scanning field names, so a table without
                        ' them still loads and those properties keep their defaults.
                        ' SellerFixedCommission stays Nothing on NULL, while SellerCommissionPer
                        ' goes through the same converter as MaxDiscountPercent.
                        For i As Integer = 0 To reader.FieldCount - 1
                            Select Case reader.GetName(i)
                                Case "IsSeller"
                                    info.IsSeller = ConvertToBoolean(reader.GetValue(i), False)
                                Case "SellerCommissionPer"
                                    info.SellerCommissionPer = ConvertToDecimalValue(reader.GetValue(i))
                                Case "SellerFixedCommission"
                                    info.SellerFixedCommission = If(reader.IsDBNull(i), CType(Nothing, Decimal?), Convert.ToDecimal(reader.GetValue(i)))
                            End Select
                        Next
                        info.BirthDate = ConvertToNullableDate(reader("BirthDate"))
                        info.HireDate = ConvertToNullableDate(reader("HireDate"))
                        ' Permission keys and the three access lists are stored as comma-separated
                        ' text and parsed into lists here. The warehouse, POS-point and safe lists
                        ' feed the access tables and restriction getters below.
                        info.PermissionKeys = ParseStringCsv(ConvertToTrimmedString(reader("PermissionKeys")))
                        info.AllowedWarehouseIds = ParseIntegerCsv(ConvertToTrimmedString(reader("AllowedWarehouseIds")))
                        info.AllowedPosPointIds = ParseIntegerCsv(ConvertToTrimmedString(reader("AllowedPosPointIds")))
                        info.AllowedSafeIds = ParseIntegerCsv(ConvertToTrimmedString(reader("AllowedSafeIds")))
                    End If
                End Using
            End Using
            ' Relatives and salary history are read only after the reader is disposed, because a
            ' connection cannot run another command while a data reader is still open on it.
            If info Is Nothing Then Return Nothing
            info.Relatives = GetEmployeeRelatives(cn, employeeId)
            info.SalaryHistory = GetEmployeeSalaryHistory(cn, employeeId)
            Return info
        End Using
    End Function

    ''' <summary>
    ''' Opens its own connection and computes the code without a transaction. SaveEmployee-style
    ''' callers that already hold a transaction use the private overload instead.
    ''' </summary>
    Public Function GetNextEmployeeCode(connectionString As String) As String
        EnsureEmployeeSchema(connectionString)
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Return GetNextEmployeeCode(cn, Nothing)
        End Using
    End Function

    ''' <summary>
    ''' Scans every non-blank code, splits it into prefix and digits, and keeps the highest number.
    ''' The next code is that prefix plus number+1, zero-padded to the same width. For example,
    ''' codes "EMP009" and "E12" give 9 and 12, so the winner is prefix "E" with width 2 and the
    ''' result is "E13".
    ''' </summary>
    Private Function GetNextEmployeeCode(cn As SqlConnection, tr As SqlTransaction) As String
        Dim highestNumber As Integer = 0
        Dim highestPrefix As String = ""
        Dim highestDigitsLength As Integer = 0
        Dim foundMatchingCode As Boolean = False

        Using countCmd As New SqlCommand("SELECT LTRIM(RTRIM(ISNULL(EmployeeCode,N''))) FROM dbo.Employee WHERE LTRIM(RTRIM(ISNULL(EmployeeCode,N'')))<>N''", cn)
            ' A command on a connection with an open transaction must be enlisted in it, so the
            ' transaction is attached whenever one is passed.
            If tr IsNot Nothing Then countCmd.Transaction = tr
            Using reader = countCmd.ExecuteReader()
                While reader.Read()
                    Dim existingCode As String = If(reader.IsDBNull(0), "", reader.GetString(0).Trim())
                    Dim prefix As String = ""
                    Dim digits As String = ""

                    If Not TrySplitEmployeeCode(existingCode, prefix, digits) Then Continue While
                    Dim number As Integer = 0
                    ' Codes that do not split, or whose digit part overflows Integer (more than
                    ' 2147483647), are skipped instead of failing the scan.
                    If Not Integer.TryParse(digits, number) Then Continue While

                    ' The first usable code is always taken. On a tie in value, the longer digit
                    ' string wins, so between "7" and "A007" the prefix "A" and width 3 are kept.
                    If (Not foundMatchingCode) OrElse number > highestNumber OrElse (number = highestNumber AndAlso digits.Length > highestDigitsLength) Then
                        highestNumber = number
                        highestPrefix = prefix
                        highestDigitsLength = digits.Length
                        foundMatchingCode = True
                    End If
                End While
            End Using
        End Using

        If foundMatchingCode Then
            Dim nextValue As Integer = highestNumber + 1
            If highestDigitsLength > 0 Then
                ' The width is a minimum, not a cap. "EMP009" gives "EMP010", while "X999" gives
                ' "X1000" because format "000" still prints all four digits.
                Return highestPrefix & nextValue.ToString(New String("0"c, highestDigitsLength))
            End If
            Return highestPrefix & nextValue.ToString()
        End If

        ' When no existing code parses, the code falls back to MAX(EmployeeID)+1 without padding.
        ' An empty table therefore gives "1", since ISNULL turns the missing maximum into 0.
        Using fallbackCmd As New SqlCommand("SELECT ISNULL(MAX(EmployeeID),0) FROM dbo.Employee", cn)
            If tr IsNot Nothing Then fallbackCmd.Transaction = tr
            Return (CInt(Val(fallbackCmd.ExecuteScalar())) + 1).ToString()
        End Using
    End Function

    ''' <summary>
    ''' Updates when employee.EmployeeID is positive and inserts otherwise, returning the row's ID
    ''' only after commit. The security cache is cleared before anything runs, so it is cleared even
    ''' when the save fails. The new ID is returned but is not written back to employee.EmployeeID.
    ''' </summary>
    Public Function SaveEmployee(connectionString As String, employee As EmployeeInfo, plainPassword As String) As Integer
        EnsureEmployeeSchema(connectionString)
        ClearUserSecurityCache()
        Dim employeeId As Integer = 0
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using tr As SqlTransaction = cn.BeginTransaction()
                Try
                    Dim currentEmployeeId As Integer = employee.EmployeeID
                    Dim previousProgramUserId As String = ""

                    ' The resolved RegistrationID is written into the caller's object, which keeps
                    ' that value even if the transaction later rolls back.
                    If employee.RegistrationID <= 0 Then
                        employee.RegistrationID = ResolveEmployeeRegistrationId(cn, tr, employee)
                    End If

                    ' The old ProgramUserID must be read before the UPDATE overwrites it, because
                    ' DeactivateFormerEmployeeRegistration needs it at the end.
                    If currentEmployeeId > 0 Then
                        previousProgramUserId = GetEmployeeProgramUserId(cn, tr, currentEmployeeId)
                    End If

                    Try
                        ' Uniqueness is checked inside the same transaction and before any write.
                        ' Each stage wraps its failure in an ApplicationException with a
                        ' stage-specific prefix and the inner exception attached, so the outer
                        ' catch can roll back.
                        ValidateEmployeeUniquenessV3(cn, tr, employee)
                    Catch uniqueEx As Exception
                        Throw New ApplicationException("فشل التحقق من تكرار الموظف أو مستخدم البرنامج: " & uniqueEx.Message, uniqueEx)
                    End Try
                    Try
                        If currentEmployeeId > 0 Then
                            Using cmd As New SqlCommand("
UPDATE dbo.Employee
SET RegistrationID=@RegistrationID,
    EmployeeCode=@EmployeeCode,
    FullName=@FullName,
    JobTitle=@JobTitle,
    Qualification=@Qualification,
    NationalId=@NationalId,
    BiometricCode=@BiometricCode,
    MobileNo=@MobileNo,
    PhoneNo=@PhoneNo,
    EmailAddress=@EmailAddress,
    AddressLine=@AddressLine,
    BirthDate=@BirthDate,
    Gender=@Gender,
    MaritalStatus=@MaritalStatus,
    HireDate=@HireDate,
    WorkType=@WorkType,
    ShiftName=@ShiftName,
    Notes=@Notes,
    IsProgramUser=@IsProgramUser,
    ProgramUserID=@ProgramUserID,
    ProgramUserType=@ProgramUserType,
    IsDeliveryRepresentative=@IsDeliveryRepresentative,
    IsSeller=@IsSeller,
    SellerCommissionPer=@SellerCommissionPer,
    SellerFixedCommission=@SellerFixedCommission,
    IsActive=@IsActive,
     IsDeleted=@IsDeleted,
     MaxDiscountPercent=@MaxDiscountPercent,
     LinkedCustomerID=@LinkedCustomerID,
     RoleID=@RoleID,
    RoleName=@RoleName,
    PermissionKeys=@PermissionKeys,
    AllowedWarehouseIds=@AllowedWarehouseIds,
    AllowedPosPointIds=@AllowedPosPointIds,
    AllowedSafeIds=@AllowedSafeIds,
    UpdatedAt=GETDATE()
WHERE EmployeeID=@EmployeeID", cn, tr)
                                ' FillEmployeeCommandParameters supplies every column parameter
                                ' shared with the INSERT. Only @EmployeeID is added separately,
                                ' because the INSERT does not use it.
                                FillEmployeeCommandParameters(cmd, employee)
                                cmd.Parameters.AddWithValue("@EmployeeID", currentEmployeeId)
                                cmd.ExecuteNonQuery()
                            End Using
                        Else
                            ' SCOPE_IDENTITY in the same batch returns the identity created by
                            ' this INSERT, not one created by a trigger. The ID is needed by every
                            ' later stage.
                            Using cmd As New SqlCommand("
INSERT INTO dbo.Employee
    (RegistrationID, EmployeeCode, FullName, JobTitle, Qualification, NationalId, BiometricCode, MobileNo, PhoneNo, EmailAddress, AddressLine, BirthDate, Gender, MaritalStatus, HireDate, WorkType, ShiftName, Notes, IsProgramUser, ProgramUserID, ProgramUserType, IsDeliveryRepresentative, IsSeller, SellerCommissionPer, SellerFixedCommission, IsActive, IsDeleted, MaxDiscountPercent, LinkedCustomerID, RoleID, RoleName, PermissionKeys, AllowedWarehouseIds, AllowedPosPointIds, AllowedSafeIds, UpdatedAt)
VALUES
    (@RegistrationID, @EmployeeCode, @FullName, @JobTitle, @Qualification, @NationalId, @BiometricCode, @MobileNo, @PhoneNo, @EmailAddress, @AddressLine, @BirthDate, @Gender, @MaritalStatus, @HireDate, @WorkType, @ShiftName, @Notes, @IsProgramUser, @ProgramUserID, @ProgramUserType, @IsDeliveryRepresentative, @IsSeller, @SellerCommissionPer, @SellerFixedCommission, @IsActive, @IsDeleted, @MaxDiscountPercent, @LinkedCustomerID, @RoleID, @RoleName, @PermissionKeys, @AllowedWarehouseIds, @AllowedPosPointIds, @AllowedSafeIds, GETDATE());
SELECT CAST(SCOPE_IDENTITY() AS INT);", cn, tr)
                                FillEmployeeCommandParameters(cmd, employee)
                                currentEmployeeId = CInt(cmd.ExecuteScalar())
                            End Using
                        End If
                    Catch saveEx As Exception
                        Throw New ApplicationException("فشل حفظ سجل الموظف: " & saveEx.Message, saveEx)
                    End Try

                    Try
                        ' Child rows are saved under currentEmployeeId, which for a new employee
                        ' exists only after the insert above.
                        SaveEmployeeRelatives(cn, tr, currentEmployeeId, employee.Relatives)
                    Catch relativesEx As Exception
                        Throw New ApplicationException("فشل حفظ بيانات أقارب الموظف: " & relativesEx.Message, relativesEx)
                    End Try
                    Try
                        SaveEmployeeSalaryHistory(cn, tr, currentEmployeeId, employee.SalaryHistory)
                    Catch salaryEx As Exception
                        Throw New ApplicationException("فشل حفظ بيانات المرتبات: " & salaryEx.Message, salaryEx)
                    End Try
                    Try
                        ' The plain password is handed to the registration sync unchanged. This
                        ' step runs after the employee row is written, so the sync sees the saved
                        ' ProgramUserID.
                        SyncRegistrationFromEmployee(cn, tr, employee, currentEmployeeId, plainPassword)
                    Catch registryEx As Exception
                        Throw New ApplicationException("فشل مزامنة مستخدم البرنامج مع جدول المستخدمين: " & registryEx.Message, registryEx)
                    End Try
                    Try
                        ' Runs last, using the ProgramUserID captured before the update together
                        ' with the employee's current values.
                        DeactivateFormerEmployeeRegistration(cn, tr, previousProgramUserId, employee)
                    Catch deactivateEx As Exception
                        Throw New ApplicationException("فشل تحديث حالة المستخدم السابق: " & deactivateEx.Message, deactivateEx)
                    End Try
                    ' employeeId stays 0 until the commit succeeds, so a failed save never reaches
                    ' the code after the Using block with a half-saved ID.
                    tr.Commit()
                    employeeId = currentEmployeeId
                Catch ex As Exception
                    ' Rollback undoes every stage, including the registration changes. Throw then
                    ' re-raises the stage's ApplicationException unchanged.
                    tr.Rollback()
                    Throw
                End Try
            End Using
        End Using
        ' Runs after commit on a fresh connection, and any exception is swallowed. A missing
        ' salesman link therefore never fails a save that has already committed.
        Try
            EnsureDeliveryEmployeeSalesmanLink(connectionString, employeeId)
        Catch
        End Try
        Return employeeId
    End Function

    ''' <summary>
    ''' Keeps the row, setting IsDeleted and clearing IsActive. The program user ID is read before
    ''' the update, and the registration user is deactivated afterwards on the same connection
    ''' without a transaction.
    ''' </summary>
    Public Sub SoftDeleteEmployee(connectionString As String, employeeId As Integer)
        EnsureEmployeeSchema(connectionString)
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Dim programUserId As String = GetEmployeeProgramUserId(cn, Nothing, employeeId)
            Using cmd As New SqlCommand("UPDATE dbo.Employee SET IsDeleted=1, IsActive=0, UpdatedAt=GETDATE() WHERE EmployeeID=@EmployeeID", cn)
                cmd.Parameters.AddWithValue("@EmployeeID", employeeId)
                cmd.ExecuteNonQuery()
            End Using
            DeactivateRegistrationUser(cn, Nothing, programUserId)
        End Using
        ClearUserSecurityCache()
    End Sub

    ''' <summary>
    ''' Returns the EntityID/EntityName/Allowed table shared by the access tables. A Nothing
    ''' selection marks every row not allowed. Only active warehouses are listed, a NULL IsActive
    ''' counts as active, and rows are ordered by ID.
    ''' </summary>
    Public Function GetEmployeeWarehouseAccessTable(connectionString As String, selectedIds As IEnumerable(Of Integer)) As DataTable
        Dim selected = New HashSet(Of Integer)(If(selectedIds, Enumerable.Empty(Of Integer)()))
        Dim table = New DataTable()
        table.Columns.Add("EntityID", GetType(Integer))
        table.Columns.Add("EntityName", GetType(String))
        table.Columns.Add("Allowed", GetType(Boolean))
        WarehouseHelper.EnsureWarehouseSchema(connectionString)

        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlCommand("SELECT WarehouseID, WarehouseName FROM dbo.Warehouses WHERE ISNULL(IsActive,1)=1 ORDER BY WarehouseID", cn)
                Using reader = cmd.ExecuteReader()
                    While reader.Read()
                        Dim row = table.NewRow()
                        row("EntityID") = If(reader.IsDBNull(0), 0, reader.GetInt32(0))
                        row("EntityName") = If(reader.IsDBNull(1), "", reader.GetString(1).Trim())
                        row("Allowed") = selected.Contains(CInt(row("EntityID")))
                        table.Rows.Add(row)
                    End While
                End Using
            End Using
        End Using

        Return table
    End Function

    ''' <summary>
    ''' POS points come from the finance accounts table. An AccountID that does not parse becomes 0,
    ''' which matches only if 0 was among the selected IDs.
    ''' </summary>
    Public Function GetEmployeePosPointAccessTable(connectionString As String, selectedIds As IEnumerable(Of Integer)) As DataTable
        Dim selected = New HashSet(Of Integer)(If(selectedIds, Enumerable.Empty(Of Integer)()))
        Dim posAccounts = FinanceAccountHelper.GetFinanceAccountsTable(connectionString, FinanceAccountType.PosPoint)
        Dim table = New DataTable()
        table.Columns.Add("EntityID", GetType(Integer))
        table.Columns.Add("EntityName", GetType(String))
        table.Columns.Add("Allowed", GetType(Boolean))

        For Each account As DataRow In posAccounts.Rows
            Dim row = table.NewRow()
            Dim entityId As Integer = 0
            Integer.TryParse(account("AccountID").ToString(), entityId)
            row("EntityID") = entityId
            row("EntityName") = account("AccountName").ToString().Trim()
            row("Allowed") = selected.Contains(entityId)
            table.Rows.Add(row)
        Next

        Return table
    End Function

    ''' <summary>
    ''' Merges POS points and safes into one table. POS rows are tagged AccountType 1 and safe rows
    ''' 0, so a consumer can tell the two kinds apart, since their IDs may overlap.
    ''' </summary>
    Public Function GetEmployeeCashAccessTable(connectionString As String, selectedPosPointIds As IEnumerable(Of Integer), selectedSafeIds As IEnumerable(Of Integer)) As DataTable
        Dim table = GetEmployeePosPointAccessTable(connectionString, selectedPosPointIds)
        ' The column is added only if absent, so the method does not throw when it is already
        ' present.
        If Not table.Columns.Contains("AccountType") Then
            table.Columns.Add("AccountType", GetType(Integer))
        End If

        For Each row As DataRow In table.Rows
            row("AccountType") = 1
        Next

        Dim selectedSafes = New HashSet(Of Integer)(If(selectedSafeIds, Enumerable.Empty(Of Integer)()))
        Dim safeAccounts = FinanceAccountHelper.GetFinanceAccountsTable(connectionString, FinanceAccountType.Safe)
        For Each account As DataRow In safeAccounts.Rows
            Dim row = table.NewRow()
            Dim entityId As Integer = 0
            Integer.TryParse(account("AccountID").ToString(), entityId)
            row("EntityID") = entityId
            row("EntityName") = account("AccountName").ToString().Trim()
            row("Allowed") = selectedSafes.Contains(entityId)
            row("AccountType") = 0
            table.Rows.Add(row)
        Next

        Return table
    End Function

    ''' <summary>
    ''' Returns Nothing (unrestricted) for blank inputs, no matching non-deleted employee, or an
    ''' empty column. Otherwise it returns a deduplicated, positive-only, sorted list: if
    ''' ParseIntegerCsv yields 3,0,3,1, the result is 1,3. When several rows share the
    ''' ProgramUserID, program-user rows win, then the latest UpdatedAt, then the highest
    ''' EmployeeID.
    ''' </summary>
    Public Function GetRestrictedPosPointIdsForProgramUser(connectionString As String, programUserId As String) As List(Of Integer)
        If String.IsNullOrWhiteSpace(connectionString) OrElse String.IsNullOrWhiteSpace(programUserId) Then
            Return Nothing
        End If

        EnsureEmployeeSchema(connectionString)
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlCommand("
SELECT TOP 1 LTRIM(RTRIM(ISNULL(AllowedPosPointIds,N'')))
FROM dbo.Employee
WHERE LTRIM(RTRIM(ISNULL(ProgramUserID,N'')))=@ProgramUserID
  AND ISNULL(IsDeleted,0)=0
ORDER BY ISNULL(IsProgramUser,0) DESC,
         ISNULL(UpdatedAt,'19000101') DESC,
         EmployeeID DESC", cn)
                cmd.Parameters.AddWithValue("@ProgramUserID", programUserId.Trim())

                ' Convert.ToString turns Nothing or DBNull into an empty string, so an empty
                ' result and a missing row both fall into the unrestricted branch.
                Dim raw As String = Convert.ToString(cmd.ExecuteScalar()).Trim()
                If raw = "" Then
                    Return Nothing
                End If

                Return ParseIntegerCsv(raw).Distinct().Where(Function(x) x > 0).OrderBy(Function(x) x).ToList()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Unlike the POS-point version, only NULL or no row means unrestricted. An empty or
    ''' whitespace-only column returns an empty list, which the filters treat as "no safe allowed".
    ''' </summary>
    Public Function GetRestrictedSafeIdsForProgramUser(connectionString As String, programUserId As String) As List(Of Integer)
        If String.IsNullOrWhiteSpace(connectionString) OrElse String.IsNullOrWhiteSpace(programUserId) Then
            Return Nothing
        End If

        EnsureEmployeeSchema(connectionString)
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' The column is not trimmed in SQL here, so trimming happens after the read before the
            ' empty check.
            Using cmd As New SqlCommand("SELECT TOP 1 AllowedSafeIds FROM dbo.Employee WHERE LTRIM(RTRIM(ISNULL(ProgramUserID,N'')))=@ProgramUserID AND ISNULL(IsDeleted,0)=0 ORDER BY ISNULL(IsProgramUser,0) DESC, ISNULL(UpdatedAt,'19000101') DESC, EmployeeID DESC", cn)
                cmd.Parameters.AddWithValue("@ProgramUserID", programUserId.Trim())

                Dim raw = cmd.ExecuteScalar()
                If raw Is DBNull.Value OrElse raw Is Nothing Then
                    Return Nothing
                End If

                Dim csv = Convert.ToString(raw).Trim()
                If csv = "" Then
                    Return New List(Of Integer)()
                End If

                Return ParseIntegerCsv(csv).Distinct().Where(Function(x) x > 0).OrderBy(Function(x) x).ToList()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Both lists Nothing, or a table without AccountID or AccountType, returns the same instance
    ''' unfiltered. Otherwise Clone copies only the schema and ImportRow copies each kept row into
    ''' it. Rows of any other type, including an unparseable AccountType that stays -1, are always
    ''' kept.
    ''' </summary>
    Public Function FilterFinanceAccountsByCashAccess(accounts As DataTable, connectionString As String, programUserId As String) As DataTable
        If accounts Is Nothing Then
            Return Nothing
        End If

        Dim allowedPosPointIds = GetRestrictedPosPointIdsForProgramUser(connectionString, programUserId)
        Dim allowedSafeIds = GetRestrictedSafeIdsForProgramUser(connectionString, programUserId)
        If allowedPosPointIds Is Nothing AndAlso allowedSafeIds Is Nothing Then
            Return accounts
        End If

        If Not accounts.Columns.Contains("AccountID") OrElse Not accounts.Columns.Contains("AccountType") Then
            Return accounts
        End If

        Dim filtered = accounts.Clone()
        For Each row As DataRow In accounts.Rows
            Dim accountId As Integer = 0
            Dim accountType As Integer = -1
            Integer.TryParse(row("AccountID").ToString(), accountId)
            Integer.TryParse(row("AccountType").ToString(), accountType)

            Dim isAllowed As Boolean =
                (accountType = FinanceAccountType.PosPoint AndAlso (allowedPosPointIds Is Nothing OrElse allowedPosPointIds.Contains(accountId))) OrElse
                (accountType = FinanceAccountType.Safe AndAlso (allowedSafeIds Is Nothing OrElse allowedSafeIds.Contains(accountId)))
            If accountType <> FinanceAccountType.PosPoint AndAlso accountType <> FinanceAccountType.Safe Then
                isAllowed = True
            End If

            If isAllowed Then
                filtered.ImportRow(row)
            End If
        Next

        Return filtered
    End Function

    ''' <summary>
    ''' typeKey is matched case-insensitively after trimming. Any key other than POS_POINT or SAFE,
    ''' a Nothing list, or a missing EntityID column returns the input table unfiltered.
    ''' </summary>
    Public Function FilterFinanceEntitiesByCashAccess(entities As DataTable, connectionString As String, programUserId As String, typeKey As String) As DataTable
        If entities Is Nothing Then
            Return Nothing
        End If

        Dim normalizedKey = If(typeKey, "").Trim().ToUpperInvariant()
        If normalizedKey <> "POS_POINT" AndAlso normalizedKey <> "SAFE" Then
            Return entities
        End If

        Dim allowedIds = If(normalizedKey = "POS_POINT",
                            GetRestrictedPosPointIdsForProgramUser(connectionString, programUserId),
                            GetRestrictedSafeIdsForProgramUser(connectionString, programUserId))
        If allowedIds Is Nothing OrElse Not entities.Columns.Contains("EntityID") Then
            Return entities
        End If

        Dim filtered = entities.Clone()
        For Each row As DataRow In entities.Rows
            Dim entityId As Integer = 0
            Integer.TryParse(row("EntityID").ToString(), entityId)
            If allowedIds.Contains(entityId) Then
                filtered.ImportRow(row)
            End If
        Next

        Return filtered
    End Function

    ''' <summary>
    ''' A non-positive ID is rejected even for an unrestricted user. Otherwise Nothing from the
    ''' getter means every POS point is allowed.
    ''' </summary>
    Public Function IsPosPointAllowedForProgramUser(connectionString As String, programUserId As String, posPointId As Integer) As Boolean
        If posPointId <= 0 Then
            Return False
        End If

        Dim allowedIds = GetRestrictedPosPointIdsForProgramUser(connectionString, programUserId)
        If allowedIds Is Nothing Then
            Return True
        End If

        Return allowedIds.Contains(posPointId)
    End Function

End Module
