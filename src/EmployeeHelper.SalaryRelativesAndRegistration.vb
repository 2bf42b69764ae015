' Reads and rewrites an employee's salary history and relatives, and keeps a login row in
' dbo.Registration in step with an employee marked as a program user. It also supplies small
' conversion, text-limiting and CSV helpers. The save routines take the caller's connection and
' transaction and replace child rows: they first delete every row for the employee, then insert
' the supplied ones. If an insert fails, the earlier delete is undone only when the caller rolls
' back that transaction. SyncRegistrationFromEmployee first numbers legacy Registration rows that
' have no ID, then finds the employee's row and updates it, or inserts a new one and links it back
' to dbo.Employee.
Imports System.Data.SqlClient

Partial Public Module EmployeeHelper

    ''' <summary>
    ''' Runs on the caller's open connection with no transaction. Rows come back newest first, and
    ''' ties fall back to SalaryID descending. A row with a NULL ApplyDate sorts as if dated now, so
    ''' it comes ahead of any row dated in the past.
    ''' </summary>
    Private Function GetEmployeeSalaryHistory(cn As SqlConnection, employeeId As Integer) As List(Of EmployeeSalaryInfo)
        Dim list As New List(Of EmployeeSalaryInfo)
        Using cm As New SqlCommand("
SELECT SalaryID, ApplyDate, SalaryType, BasicSalary, VariableSalary, TaxExemption, EmployeeInsuranceBasic, CompanyInsuranceBasic, EmployeeInsuranceVariable, CompanyInsuranceVariable, OvertimeRate, TaxAmount, InsuranceDeduction, Notes
FROM dbo.EmployeeSalaryHistory
WHERE EmployeeID=@EmployeeID
ORDER BY ISNULL(ApplyDate, GETDATE()) DESC, SalaryID DESC", cn)
            cm.Parameters.AddWithValue("@EmployeeID", employeeId)
            Using dr As SqlDataReader = cm.ExecuteReader()
                Do While dr.Read()
                    ' EmployeeID comes from the argument rather than the reader. A NULL SalaryID
                    ' becomes 0, NULL amounts become 0 rounded to 4 places, and NULL text becomes
                    ' an empty trimmed string.
                    list.Add(New EmployeeSalaryInfo With {
                        .SalaryID = If(dr.IsDBNull(0), 0, dr.GetInt32(0)),
                        .EmployeeID = employeeId,
                        .ApplyDate = ConvertToNullableDate(dr("ApplyDate")),
                        .SalaryType = ConvertToTrimmedString(dr("SalaryType")),
                        .BasicSalary = ConvertToDecimalValue(dr("BasicSalary")),
                        .VariableSalary = ConvertToDecimalValue(dr("VariableSalary")),
                        .TaxExemption = ConvertToDecimalValue(dr("TaxExemption")),
                        .EmployeeInsuranceBasic = ConvertToDecimalValue(dr("EmployeeInsuranceBasic")),
                        .CompanyInsuranceBasic = ConvertToDecimalValue(dr("CompanyInsuranceBasic")),
                        .EmployeeInsuranceVariable = ConvertToDecimalValue(dr("EmployeeInsuranceVariable")),
                        .CompanyInsuranceVariable = ConvertToDecimalValue(dr("CompanyInsuranceVariable")),
                        .OvertimeRate = ConvertToDecimalValue(dr("OvertimeRate")),
                        .TaxAmount = ConvertToDecimalValue(dr("TaxAmount")),
                        .InsuranceDeduction = ConvertToDecimalValue(dr("InsuranceDeduction")),
                        .Notes = ConvertToTrimmedString(dr("Notes"))
                    })
                Loop
            End Using
        End Using
        Return list
    End Function

    ''' <summary>
    ''' Replaces all relatives of one employee inside the caller's transaction, so a caller that
    ''' sends back only the changed rows will lose the others.
    ''' </summary>
    Private Sub SaveEmployeeRelatives(cn As SqlConnection, tr As SqlTransaction, employeeId As Integer, relatives As IEnumerable(Of EmployeeRelativeInfo))
        Using cm As New SqlCommand("DELETE FROM dbo.EmployeeRelative WHERE EmployeeID=@EmployeeID", cn, tr)
            cm.Parameters.AddWithValue("@EmployeeID", employeeId)
            cm.ExecuteNonQuery()
        End Using

        ' The delete has already run, so passing Nothing clears every relative of the employee.
        If relatives Is Nothing Then Exit Sub

        For Each rel In relatives
            ' Entries with a blank name are dropped silently rather than saved as nameless rows.
            If rel Is Nothing OrElse rel.RelativeName.Trim() = "" Then Continue For
            Using cm As New SqlCommand("
INSERT INTO dbo.EmployeeRelative(EmployeeID, RelativeName, Relationship, Gender, BirthDate, IsWorking)
VALUES(@EmployeeID, @RelativeName, @Relationship, @Gender, @BirthDate, @IsWorking)", cn, tr)
                cm.Parameters.AddWithValue("@EmployeeID", employeeId)
                cm.Parameters.AddWithValue("@RelativeName", rel.RelativeName.Trim())
                ' Relationship is trimmed and cut to 50 characters, and Gender to 20. Blank values
                ' are stored as NULL rather than as empty strings.
                cm.Parameters.AddWithValue("@Relationship", DbValueOrText(rel.Relationship, 50))
                cm.Parameters.AddWithValue("@Gender", DbValueOrText(rel.Gender, 20))
                cm.Parameters.AddWithValue("@BirthDate", If(rel.BirthDate.HasValue, CType(rel.BirthDate.Value, Object), DBNull.Value))
                ' The Boolean is written as 1 or 0.
                cm.Parameters.AddWithValue("@IsWorking", If(rel.IsWorking, 1, 0))
                cm.ExecuteNonQuery()
            End Using
        Next
    End Sub

    ''' <summary>
    ''' Uses the same delete-then-insert replacement as SaveEmployeeRelatives. SalaryID is not part
    ''' of the insert, so any SalaryID carried on the objects is ignored.
    ''' </summary>
    Private Sub SaveEmployeeSalaryHistory(cn As SqlConnection, tr As SqlTransaction, employeeId As Integer, salaryHistory As IEnumerable(Of EmployeeSalaryInfo))
        Using cm As New SqlCommand("DELETE FROM dbo.EmployeeSalaryHistory WHERE EmployeeID=@EmployeeID", cn, tr)
            cm.Parameters.AddWithValue("@EmployeeID", employeeId)
            cm.ExecuteNonQuery()
        End Using

        ' As with relatives, Nothing leaves the employee with no salary history at all.
        If salaryHistory Is Nothing Then Exit Sub

        For Each salary In salaryHistory
            ' Only Nothing entries are skipped; an entry with all amounts at zero is still
            ' inserted.
            If salary Is Nothing Then Continue For
            Using cm As New SqlCommand("
INSERT INTO dbo.EmployeeSalaryHistory(EmployeeID, ApplyDate, SalaryType, BasicSalary, VariableSalary, TaxExemption, EmployeeInsuranceBasic, CompanyInsuranceBasic, EmployeeInsuranceVariable, CompanyInsuranceVariable, OvertimeRate, TaxAmount, InsuranceDeduction, Notes)
VALUES(@EmployeeID, @ApplyDate, @SalaryType, @BasicSalary, @VariableSalary, @TaxExemption, @EmployeeInsuranceBasic, @CompanyInsuranceBasic, @EmployeeInsuranceVariable, @CompanyInsuranceVariable, @OvertimeRate, @TaxAmount, @InsuranceDeduction, @Notes)", cn, tr)
                cm.Parameters.AddWithValue("@EmployeeID", employeeId)
                cm.Parameters.AddWithValue("@ApplyDate", If(salary.ApplyDate.HasValue, CType(salary.ApplyDate.Value, Object), DBNull.Value))
                cm.Parameters.AddWithValue("@SalaryType", DbValueOrText(salary.SalaryType, 30))
                ' Amounts are rounded to 4 places, matching what ConvertToDecimalValue produces on
                ' read; for example, 1234.56789 is stored as 1234.5679.
                cm.Parameters.AddWithValue("@BasicSalary", Math.Round(salary.BasicSalary, 4))
                cm.Parameters.AddWithValue("@VariableSalary", Math.Round(salary.VariableSalary, 4))
                cm.Parameters.AddWithValue("@TaxExemption", Math.Round(salary.TaxExemption, 4))
                cm.Parameters.AddWithValue("@EmployeeInsuranceBasic", Math.Round(salary.EmployeeInsuranceBasic, 4))
                cm.Parameters.AddWithValue("@CompanyInsuranceBasic", Math.Round(salary.CompanyInsuranceBasic, 4))
                cm.Parameters.AddWithValue("@EmployeeInsuranceVariable", Math.Round(salary.EmployeeInsuranceVariable, 4))
                cm.Parameters.AddWithValue("@CompanyInsuranceVariable", Math.Round(salary.CompanyInsuranceVariable, 4))
                cm.Parameters.AddWithValue("@OvertimeRate", Math.Round(salary.OvertimeRate, 4))
                cm.Parameters.AddWithValue("@TaxAmount", Math.Round(salary.TaxAmount, 4))
                cm.Parameters.AddWithValue("@InsuranceDeduction", Math.Round(salary.InsuranceDeduction, 4))
                cm.Parameters.AddWithValue("@Notes", DbValueOrText(salary.Notes, 500))
                cm.ExecuteNonQuery()
            End Using
        Next
    End Sub

    ''' <summary>
    ''' Does nothing unless the employee is a program user with a non-blank user ID and user type.
    ''' In those early-exit cases an existing Registration row is left as it was and is not
    ''' deactivated.
    ''' </summary>
    Private Sub SyncRegistrationFromEmployee(cn As SqlConnection, tr As SqlTransaction, employee As EmployeeInfo, employeeId As Integer, plainPassword As String)
        If employee Is Nothing OrElse Not employee.IsProgramUser Then Exit Sub
        If employee.ProgramUserID.Trim() = "" OrElse employee.ProgramUserType.Trim() = "" Then Exit Sub

        ' Legacy rows are numbered first so that the ID-based lookups below can find them.
        EnsureLegacyRegistrationIds(cn, tr)

        Dim registrationId As Integer = employee.RegistrationID
        Dim existingPassword As String = ""
        ' Checked once, before any insert, to pick between the identity insert and the explicit-ID
        ' insert.
        Dim hasIdentityRegistrationId = RegistrationIdIsIdentity(cn, tr)

        ' The row is looked up in order of precedence: the RegistrationID already on the employee,
        ' then GetEmployeeRegistrationId by employee ID, then the trimmed user ID.
        If registrationId <= 0 AndAlso employeeId > 0 Then
            registrationId = GetEmployeeRegistrationId(cn, tr, employeeId)
        End If
        If registrationId <= 0 Then
            registrationId = GetRegistrationIdByUserId(cn, tr, employee.ProgramUserID.Trim())
        End If

        ' The stored password is fetched so that saving without typing a new password keeps the
        ' old one.
        If registrationId > 0 Then
            Using cm As New SqlCommand("SELECT TOP 1 Password FROM dbo.Registration WHERE ID=@RegistrationID", cn, tr)
                cm.Parameters.AddWithValue("@RegistrationID", registrationId)
                Dim value = cm.ExecuteScalar()
                If value IsNot Nothing AndAlso value IsNot DBNull.Value Then
                    existingPassword = value.ToString()
                End If
            End Using
        Else
            ' GetRegistrationIdByUserId returns 0 for a match whose ID is NULL, so this second
            ' lookup can still recover the password from such a row.
            Using cm As New SqlCommand("SELECT TOP 1 Password FROM dbo.Registration WHERE LTRIM(RTRIM(ISNULL(UserID,'')))=@UserID", cn, tr)
                cm.Parameters.AddWithValue("@UserID", employee.ProgramUserID.Trim())
                Dim value = cm.ExecuteScalar()
                If value IsNot Nothing AndAlso value IsNot DBNull.Value Then
                    existingPassword = value.ToString()
                End If
            End Using
        End If

        ' A non-blank new password replaces the stored one and is stored in the form returned by
        ' ModFunc.Encrypt. A blank entry keeps the old value.
        If plainPassword.Trim() <> "" Then
            existingPassword = ModFunc.Encrypt(plainPassword.Trim())
        End If

        ' With no password either stored or supplied, no row is created. An existing row only has
        ' its Active flag refreshed.
        If existingPassword.Trim() = "" Then
            If registrationId > 0 Then
                Using cm As New SqlCommand("UPDATE dbo.Registration " &
                                          "SET Active=@Active " &
                                          "WHERE ID=@ID", cn, tr)
                    ' Active is "Yes" only when the employee is active and not deleted; otherwise
                    ' it is "No".
                    cm.Parameters.AddWithValue("@Active", If(employee.IsActive AndAlso Not employee.IsDeleted, "Yes", "No"))
                    cm.Parameters.AddWithValue("@ID", registrationId)
                    cm.ExecuteNonQuery()
                End Using
            End If
            Exit Sub
        End If

        ' Text is trimmed and cut to the column sizes. Unlike DbValueOrText, blank values are
        ' stored as empty strings, not NULL.
        Dim fullName = TrimTextToLength(employee.FullName, 150)
        Dim mobile = TrimTextToLength(employee.MobileNo, 30)
        Dim email = TrimTextToLength(employee.EmailAddress, 150)

        ' The update overwrites the login fields, including UserID, but leaves JoiningDate as it
        ' was.
        If registrationId > 0 Then
            Using cm As New SqlCommand("
UPDATE dbo.Registration
SET UserID=@UserID,
    UserType=@UserType,
    Password=@Password,
    Name=@Name,
    ContactNo=@ContactNo,
    EmailID=@EmailID,
    Active=@Active
WHERE ID=@RegistrationID", cn, tr)
                cm.Parameters.AddWithValue("@RegistrationID", registrationId)
                cm.Parameters.AddWithValue("@UserID", employee.ProgramUserID.Trim())
                cm.Parameters.AddWithValue("@UserType", employee.ProgramUserType.Trim())
                cm.Parameters.AddWithValue("@Password", existingPassword)
                cm.Parameters.AddWithValue("@Name", fullName)
                cm.Parameters.AddWithValue("@ContactNo", mobile)
                cm.Parameters.AddWithValue("@EmailID", email)
                cm.Parameters.AddWithValue("@Active", If(employee.IsActive AndAlso Not employee.IsDeleted, "Yes", "No"))
                cm.ExecuteNonQuery()
            End Using
        Else
            ' When ID is an identity column, SCOPE_IDENTITY returns the new ID from the same
            ' batch.
            If hasIdentityRegistrationId Then
                Using cm As New SqlCommand("
INSERT INTO dbo.Registration(UserID, UserType, Password, Name, ContactNo, EmailID, JoiningDate, Active)
VALUES(@UserID, @UserType, @Password, @Name, @ContactNo, @EmailID, @JoiningDate, @Active);
SELECT CAST(SCOPE_IDENTITY() AS INT);", cn, tr)
                    cm.Parameters.AddWithValue("@UserID", employee.ProgramUserID.Trim())
                    cm.Parameters.AddWithValue("@UserType", employee.ProgramUserType.Trim())
                    cm.Parameters.AddWithValue("@Password", existingPassword)
                    cm.Parameters.AddWithValue("@Name", fullName)
                    cm.Parameters.AddWithValue("@ContactNo", mobile)
                    cm.Parameters.AddWithValue("@EmailID", email)
                    ' JoiningDate is the hire date when one is set; otherwise it is the current
                    ' local time.
                    cm.Parameters.AddWithValue("@JoiningDate", If(employee.HireDate.HasValue, CType(employee.HireDate.Value, Object), CType(Date.Now, Object)))
                    cm.Parameters.AddWithValue("@Active", If(employee.IsActive AndAlso Not employee.IsDeleted, "Yes", "No"))
                    Dim obj = cm.ExecuteScalar()
                    If obj IsNot Nothing AndAlso obj IsNot DBNull.Value Then
                        ' If nothing usable comes back, registrationId stays at or below 0, and
                        ' the employee is not linked below.
                        registrationId = CInt(Val(obj.ToString()))
                    End If
                End Using
            Else
                ' The next ID is MAX+1, read under UPDLOCK and HOLDLOCK, which keeps the range
                ' locked until the transaction ends. Another caller doing the same read therefore
                ' waits instead of taking the same number.
                registrationId = GetNextRegistrationId(cn, tr)
                Using cm As New SqlCommand("
INSERT INTO dbo.Registration(ID, UserID, UserType, Password, Name, ContactNo, EmailID, JoiningDate, Active)
VALUES(@ID, @UserID, @UserType, @Password, @Name, @ContactNo, @EmailID, @JoiningDate, @Active);", cn, tr)
                    cm.Parameters.AddWithValue("@ID", registrationId)
                    cm.Parameters.AddWithValue("@UserID", employee.ProgramUserID.Trim())
                    cm.Parameters.AddWithValue("@UserType", employee.ProgramUserType.Trim())
                    cm.Parameters.AddWithValue("@Password", existingPassword)
                    cm.Parameters.AddWithValue("@Name", fullName)
                    cm.Parameters.AddWithValue("@ContactNo", mobile)
                    cm.Parameters.AddWithValue("@EmailID", email)
                    cm.Parameters.AddWithValue("@JoiningDate", If(employee.HireDate.HasValue, CType(employee.HireDate.Value, Object), CType(Date.Now, Object)))
                    cm.Parameters.AddWithValue("@Active", If(employee.IsActive AndAlso Not employee.IsDeleted, "Yes", "No"))
                    cm.ExecuteNonQuery()
                End Using
            End If

            ' Only a newly inserted row is linked back to dbo.Employee. The update branch assumes
            ' the link already exists or was not needed.
            If registrationId > 0 Then
                Using cm As New SqlCommand("UPDATE dbo.Employee SET RegistrationID=@RegistrationID, UpdatedAt=GETDATE() WHERE EmployeeID=@EmployeeID", cn, tr)
                    cm.Parameters.AddWithValue("@RegistrationID", registrationId)
                    cm.Parameters.AddWithValue("@EmployeeID", employeeId)
                    cm.ExecuteNonQuery()
                End Using
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reports whether dbo.Registration.ID is an identity column by reading sys.columns. A missing
    ''' table or column yields no row, which returns False.
    ''' </summary>
    Private Function RegistrationIdIsIdentity(cn As SqlConnection, tr As SqlTransaction) As Boolean
        Using cm As New SqlCommand("
SELECT TOP 1 ISNULL(c.is_identity, 0)
FROM sys.columns c
WHERE c.object_id = OBJECT_ID(N'dbo.Registration')
  AND c.name = N'ID'", cn)
            ' SqlClient requires a command on a connection with a pending local transaction to
            ' carry that transaction, so it is attached whenever one is given.
            If tr IsNot Nothing Then cm.Transaction = tr
            Dim obj = cm.ExecuteScalar()
            If obj Is Nothing OrElse obj Is DBNull.Value Then Return False
            ' is_identity is a bit column and normally arrives as a Boolean. The integer and text
            ' parses cover other representations.
            If TypeOf obj Is Boolean Then
                Return CBool(obj)
            End If

            Dim intValue As Integer
            If Integer.TryParse(obj.ToString(), intValue) Then
                Return intValue > 0
            End If

            Dim boolValue As Boolean
            If Boolean.TryParse(obj.ToString(), boolValue) Then
                Return boolValue
            End If

            Return False
        End Using
    End Function
    ''' <summary>
    ''' Returns MAX(ID)+1, which is 1 on an empty table; for example, a largest ID of 41 gives 42. A
    ''' NULL or non-numeric result parses through Val to 0.
    ''' </summary>
    Private Function GetNextRegistrationId(cn As SqlConnection, tr As SqlTransaction) As Integer
        Using cm As New SqlCommand("SELECT ISNULL(MAX(ID),0) + 1 FROM dbo.Registration WITH (UPDLOCK, HOLDLOCK)", cn)
            If tr IsNot Nothing Then cm.Transaction = tr
            Dim obj = cm.ExecuteScalar()
            Return CInt(Val((If(obj, CType(0, Object))).ToString()))
        End Using
    End Function

    ''' <summary>
    ''' Matches on the trimmed user ID on both sides. Rows with a real ID come first, lowest ID
    ''' first; for example, IDs 7 and 3 for " bob " give 3. A match whose ID is NULL returns 0, the
    ''' same as no match.
    ''' </summary>
    Private Function GetRegistrationIdByUserId(cn As SqlConnection, tr As SqlTransaction, programUserId As String) As Integer
        programUserId = If(programUserId, "").Trim()
        If programUserId = "" Then Return 0

        Using cm As New SqlCommand("
SELECT TOP 1 ISNULL(ID,0)
FROM dbo.Registration
WHERE LTRIM(RTRIM(ISNULL(UserID,N'')))=@UserID
ORDER BY CASE WHEN ID IS NULL THEN 1 ELSE 0 END, ID", cn)
            If tr IsNot Nothing Then cm.Transaction = tr
            cm.Parameters.AddWithValue("@UserID", programUserId)
            Dim obj = cm.ExecuteScalar()
            Return CInt(Val((If(obj, CType(0, Object))).ToString()))
        End Using
    End Function

    ''' <summary>
    ''' Only runs when ID is not an identity column, because an identity column cannot hold NULL.
    ''' </summary>
    Private Sub EnsureLegacyRegistrationIds(cn As SqlConnection, tr As SqlTransaction)
        If RegistrationIdIsIdentity(cn, tr) Then Exit Sub

        ' Each pass numbers every NULL-ID row sharing one trimmed user ID with the same new ID.
        ' Blank user IDs sort last, so the loop ends when no NULL-ID row is left or only rows with
        ' a blank user ID remain.
        Do
            Dim pendingUserId As String = ""
            Using cm As New SqlCommand("
SELECT TOP 1 LTRIM(RTRIM(ISNULL(UserID,N'')))
FROM dbo.Registration
WHERE ID IS NULL
ORDER BY CASE WHEN LTRIM(RTRIM(ISNULL(UserID,N'')))=N'' THEN 1 ELSE 0 END, UserID", cn)
                If tr IsNot Nothing Then cm.Transaction = tr
                Dim obj = cm.ExecuteScalar()
                If obj Is Nothing OrElse obj Is DBNull.Value Then Exit Do
                pendingUserId = obj.ToString().Trim()
            End Using

            If pendingUserId = "" Then Exit Sub

            ' Each pass takes a fresh MAX+1. If the largest ID is 10 and two NULL rows share
            ' "ann", both get 11, and the next group, say "bob", gets 12.
            Dim nextId = GetNextRegistrationId(cn, tr)
            Using cm As New SqlCommand("
UPDATE dbo.Registration
SET ID=@ID
WHERE ID IS NULL
  AND LTRIM(RTRIM(ISNULL(UserID,N'')))=@UserID", cn)
                If tr IsNot Nothing Then cm.Transaction = tr
                cm.Parameters.AddWithValue("@ID", nextId)
                cm.Parameters.AddWithValue("@UserID", pendingUserId)
                cm.ExecuteNonQuery()
            End Using
        Loop
    End Sub

    ''' <summary>
    ''' Splits on commas, trims, drops blanks and removes duplicates ignoring case; for example, "A,
    ''' b ,,a" gives "A" and "b".
    ''' </summary>
    Private Function ParseStringCsv(rawValue As String) As List(Of String)
        Dim tokens = rawValue.Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries) _
                   .Select(Function(item) item.Trim()) _
                   .Where(Function(item) item <> "") _
                   .Distinct(StringComparer.OrdinalIgnoreCase) _
                   .ToList()
        Return tokens
    End Function

    ''' <summary>
    ''' Keeps only tokens that parse as integers greater than 0, then removes duplicates; for
    ''' example, "3, x, -1, 3,7" gives 3 and 7.
    ''' </summary>
    Private Function ParseIntegerCsv(rawValue As String) As List(Of Integer)
        Dim result As New List(Of Integer)
        Dim tokens = rawValue.Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)

        For Each token In tokens
            Dim value As Integer = 0
            If Integer.TryParse(token.Trim(), value) AndAlso value > 0 Then
                result.Add(value)
            End If
        Next

        Return result.Distinct().ToList()
    End Function

    ''' <summary>
    ''' Nothing becomes "". The value is trimmed before cutting, and a maxLength of 0 or less means
    ''' no limit.
    ''' </summary>
    Private Function TrimTextToLength(value As String, maxLength As Integer) As String
        Dim trimmed = If(value, "").Trim()
        If maxLength > 0 AndAlso trimmed.Length > maxLength Then
            trimmed = trimmed.Substring(0, maxLength)
        End If
        Return trimmed
    End Function

    Private Function ConvertToNullableDate(value As Object) As Date?
        If value Is Nothing OrElse value Is DBNull.Value Then
            Return Nothing
        End If

        ' Any non-NULL value is handed to Convert.ToDateTime, so a value it cannot convert raises
        ' an exception instead of returning Nothing.
        Return Convert.ToDateTime(value)
    End Function

    Private Function ConvertToDecimalValue(value As Object) As Decimal
        If value Is Nothing OrElse value Is DBNull.Value Then
            Return 0D
        End If

        ' Rounded to 4 places so that read values match the precision SaveEmployeeSalaryHistory
        ' writes.
        Return Math.Round(Convert.ToDecimal(value), 4)
    End Function

    Private Function ConvertToBoolean(value As Object, Optional ByVal defaultValue As Boolean = False) As Boolean
        If value Is Nothing OrElse value Is DBNull.Value Then
            ' NULL falls back to the caller's default, which is False unless given.
            Return defaultValue
        End If

        Return Convert.ToBoolean(value)
    End Function

    Private Function ConvertToTrimmedString(value As Object) As String
        If value Is Nothing OrElse value Is DBNull.Value Then
            Return ""
        End If

        Return value.ToString().Trim()
    End Function

    ''' <summary>
    ''' Behaves exactly like TrimTextToLength.
    ''' </summary>
    Private Function LimitDbText(value As String, maxLength As Integer) As String
        Dim trimmed = If(value, "").Trim()
        If maxLength > 0 AndAlso trimmed.Length > maxLength Then
            trimmed = trimmed.Substring(0, maxLength)
        End If
        Return trimmed
    End Function

    ''' <summary>
    ''' Returns DBNull for blank or Nothing input so the column is stored as NULL; otherwise it
    ''' returns the trimmed text cut to maxLength.
    ''' </summary>
    Private Function DbValueOrText(value As String, maxLength As Integer) As Object
        Dim trimmed = If(value, "").Trim()
        If trimmed = "" Then Return DBNull.Value
        If maxLength > 0 AndAlso trimmed.Length > maxLength Then
            trimmed = trimmed.Substring(0, maxLength)
        End If
        Return trimmed
    End Function

    ''' <summary>
    ''' Holds fields for one Registration row. Text defaults to empty strings, JoiningDate to
    ''' Nothing and IsActive to True.
    ''' </summary>
    Private Class LegacyRegistrationUserInfo
        Public Property RegistrationID As Integer
        Public Property UserID As String = ""
        Public Property UserType As String = ""
        Public Property FullName As String = ""
        Public Property ContactNo As String = ""
        Public Property EmailID As String = ""
        Public Property JoiningDate As Date?
        Public Property IsActive As Boolean = True
    End Class

    ''' <summary>
    ''' PermissionKeys starts as an empty set that compares keys ignoring case, while
    ''' AllowedScreenKeys starts as Nothing and has to be assigned before use.
    ''' </summary>
    Public NotInheritable Class UserSecurityInfo
        Public Property EmployeeExists As Boolean
        Public Property PermissionKeys As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Public Property MaxDiscountPercent As Decimal
        Public Property AllowedScreenKeys As HashSet(Of String)
    End Class

End Module
