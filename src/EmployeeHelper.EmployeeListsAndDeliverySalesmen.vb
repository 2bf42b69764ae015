' Imports users from the older Registration table into dbo.Employee, builds employee list and
' delivery-employee selection tables, and links employees to rows in the older Salesman table. The
' import helpers share one caller-supplied connection and transaction: LoadLegacyRegistrationUsers
' reads the users, and each one goes to LinkRegistrationUserToEmployee, which either updates a
' matching employee or inserts a new one with a unique name. The public functions open their own
' connections from a connection string and call EnsureEmployeeSchema first. A Salesman row is tied
' to an employee by its EmployeeID column or by a marker string stored in Remarks.
Option Strict Off
Imports System.Data.SqlClient

Partial Public Module EmployeeHelper

    ''' <summary>
    ''' Returns one item per Registration row whose trimmed UserID is not blank, in ascending ID
    ''' order. The SQL already turns NULL text into trimmed empty strings, so the IsDBNull checks
    ''' only matter for the ID column. Columns 0 to 7 are read by position and must follow the
    ''' SELECT list order; JoiningDate is read by name.
    ''' </summary>
    Private Function LoadLegacyRegistrationUsers(cn As SqlConnection, tr As SqlTransaction) As List(Of LegacyRegistrationUserInfo)
        Dim rows As New List(Of LegacyRegistrationUserInfo)()
        Using cmd As New SqlCommand("
SELECT ID,
       LTRIM(RTRIM(ISNULL(UserID, N''))) AS UserID,
       LTRIM(RTRIM(ISNULL(UserType, N''))) AS UserType,
       LTRIM(RTRIM(ISNULL(Name, N''))) AS FullName,
       LTRIM(RTRIM(ISNULL(ContactNo, N''))) AS ContactNo,
       LTRIM(RTRIM(ISNULL(EmailID, N''))) AS EmailID,
       JoiningDate,
       LTRIM(RTRIM(ISNULL(Active, N''))) AS ActiveText
FROM dbo.Registration
WHERE LTRIM(RTRIM(ISNULL(UserID, N''))) <> N''
ORDER BY ID", cn, tr)
            Using dr = cmd.ExecuteReader()
                Do While dr.Read()
                    Dim item As New LegacyRegistrationUserInfo() With {
                        .RegistrationID = If(dr.IsDBNull(0), 0, Convert.ToInt32(dr.GetValue(0))),
                        .UserID = If(dr.IsDBNull(1), "", dr.GetString(1).Trim()),
                        .UserType = If(dr.IsDBNull(2), "", dr.GetString(2).Trim()),
                        .FullName = If(dr.IsDBNull(3), "", dr.GetString(3).Trim()),
                        .ContactNo = If(dr.IsDBNull(4), "", dr.GetString(4).Trim()),
                        .EmailID = If(dr.IsDBNull(5), "", dr.GetString(5).Trim()),
                        .JoiningDate = ConvertToNullableDate(dr("JoiningDate")),
                        .IsActive = ParseLegacyActiveFlag(If(dr.IsDBNull(7), "", dr.GetString(7).Trim()))
                    }
                    rows.Add(item)
                Loop
            End Using
        End Using
        Return rows
    End Function

    ''' <summary>
    ''' Matches in a fixed order: first by RegistrationID, then by program user ID, and only if both
    ''' miss does it insert. Running the import again therefore updates the employees it created
    ''' before instead of adding duplicates. Items with no ID or a blank UserID are ignored.
    ''' </summary>
    Private Sub LinkRegistrationUserToEmployee(cn As SqlConnection, tr As SqlTransaction, item As LegacyRegistrationUserInfo)
        If item Is Nothing OrElse item.RegistrationID <= 0 OrElse item.UserID = "" Then Exit Sub

        Dim employeeId As Integer = GetEmployeeIdByRegistrationId(cn, tr, item.RegistrationID)
        If employeeId > 0 Then
            UpdateImportedEmployeeLink(cn, tr, employeeId, item)
            Exit Sub
        End If

        employeeId = GetEmployeeIdByProgramUserId(cn, tr, item.UserID)
        If employeeId > 0 Then
            UpdateImportedEmployeeLink(cn, tr, employeeId, item)
            Exit Sub
        End If

        InsertImportedEmployee(cn, tr, item)
    End Sub

    ''' <summary>
    ''' RegistrationID is always overwritten and IsProgramUser is always set to 1. Every other
    ''' column is filled only when it is currently blank or NULL, so data already entered on the
    ''' employee is kept. UpdatedAt is set to the server time.
    ''' </summary>
    Private Sub UpdateImportedEmployeeLink(cn As SqlConnection, tr As SqlTransaction, employeeId As Integer, item As LegacyRegistrationUserInfo)
        Using cmd As New SqlCommand("
UPDATE dbo.Employee
SET RegistrationID=@RegistrationID,
    IsProgramUser=1,
    ProgramUserID=CASE WHEN LTRIM(RTRIM(ISNULL(ProgramUserID, N'')))=N'' THEN @ProgramUserID ELSE ProgramUserID END,
    ProgramUserType=CASE WHEN LTRIM(RTRIM(ISNULL(ProgramUserType, N'')))=N'' THEN @ProgramUserType ELSE ProgramUserType END,
    FullName=CASE WHEN LTRIM(RTRIM(ISNULL(FullName, N'')))=N'' THEN @FullName ELSE FullName END,
    MobileNo=CASE WHEN LTRIM(RTRIM(ISNULL(MobileNo, N'')))=N'' THEN @MobileNo ELSE MobileNo END,
    EmailAddress=CASE WHEN LTRIM(RTRIM(ISNULL(EmailAddress, N'')))=N'' THEN @EmailAddress ELSE EmailAddress END,
    HireDate=CASE WHEN HireDate IS NULL THEN @HireDate ELSE HireDate END,
    UpdatedAt=GETDATE()
WHERE EmployeeID=@EmployeeID", cn, tr)
            cmd.Parameters.AddWithValue("@RegistrationID", item.RegistrationID)
            cmd.Parameters.AddWithValue("@ProgramUserID", item.UserID)
            cmd.Parameters.AddWithValue("@ProgramUserType", DbValueOrText(item.UserType, 50))
            ' The uniqueness check runs against all employees, including this one. The generated
            ' name is only stored when the existing FullName is blank, because of the CASE in the
            ' SQL.
            cmd.Parameters.AddWithValue("@FullName", EnsureUniqueEmployeeFullName(cn, tr, BuildImportedEmployeeName(cn, tr, item.FullName, item.UserID)))
            cmd.Parameters.AddWithValue("@MobileNo", DbValueOrText(item.ContactNo, 30))
            cmd.Parameters.AddWithValue("@EmailAddress", DbValueOrText(item.EmailID, 150))
            ' A missing joining date is sent as DBNull. Combined with the CASE in the SQL,
            ' HireDate stays NULL only if it was NULL before and no date was supplied.
            cmd.Parameters.AddWithValue("@HireDate", If(item.JoiningDate.HasValue, CType(item.JoiningDate.Value, Object), DBNull.Value))
            cmd.Parameters.AddWithValue("@IsActive", If(item.IsActive, 1, 0))
            cmd.Parameters.AddWithValue("@EmployeeID", employeeId)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' The unique name is worked out before the INSERT is built, so its existence checks run in the
    ''' same transaction. New rows are flagged as program users, not deleted, with a maximum
    ''' discount of 0, and a fixed note marking where they came from.
    ''' </summary>
    Private Sub InsertImportedEmployee(cn As SqlConnection, tr As SqlTransaction, item As LegacyRegistrationUserInfo)
        Dim fullName As String = EnsureUniqueEmployeeFullName(cn, tr, BuildImportedEmployeeName(cn, tr, item.FullName, item.UserID))

        Using cmd As New SqlCommand("
INSERT INTO dbo.Employee
    (RegistrationID, EmployeeCode, FullName, MobileNo, EmailAddress, HireDate, Notes, IsProgramUser, ProgramUserID, ProgramUserType, IsActive, IsDeleted, MaxDiscountPercent, UpdatedAt)
VALUES
    (@RegistrationID, @EmployeeCode, @FullName, @MobileNo, @EmailAddress, @HireDate, @Notes, 1, @ProgramUserID, @ProgramUserType, @IsActive, 0, 0, GETDATE())", cn, tr)
            cmd.Parameters.AddWithValue("@RegistrationID", item.RegistrationID)
            ' The next employee code is read inside the same transaction that inserts the row.
            cmd.Parameters.AddWithValue("@EmployeeCode", GetNextEmployeeCode(cn, tr))
            cmd.Parameters.AddWithValue("@FullName", fullName)
            cmd.Parameters.AddWithValue("@MobileNo", DbValueOrText(item.ContactNo, 30))
            cmd.Parameters.AddWithValue("@EmailAddress", DbValueOrText(item.EmailID, 150))
            cmd.Parameters.AddWithValue("@HireDate", If(item.JoiningDate.HasValue, CType(item.JoiningDate.Value, Object), DBNull.Value))
            cmd.Parameters.AddWithValue("@Notes", DbValueOrText("Imported from Registration", 500))
            cmd.Parameters.AddWithValue("@ProgramUserID", item.UserID)
            cmd.Parameters.AddWithValue("@ProgramUserType", DbValueOrText(item.UserType, 50))
            cmd.Parameters.AddWithValue("@IsActive", If(item.IsActive, 1, 0))
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Returns 0 for a non-positive ID or when no employee matches. ExecuteScalar gives Nothing
    ''' when there are no rows, and the If turns that into 0 before Val parses it.
    ''' </summary>
    Private Function GetEmployeeIdByRegistrationId(cn As SqlConnection, tr As SqlTransaction, registrationId As Integer) As Integer
        If registrationId <= 0 Then Return 0

        Using cmd As New SqlCommand("
SELECT TOP 1 EmployeeID
FROM dbo.Employee
WHERE RegistrationID=@RegistrationID", cn, tr)
            cmd.Parameters.AddWithValue("@RegistrationID", registrationId)
            ' If several employees share the RegistrationID, TOP 1 with no ORDER BY returns just
            ' one of them.
            Return CInt(Val((If(cmd.ExecuteScalar(), CType(0, Object))).ToString()))
        End Using
    End Function

    ''' <summary>
    ''' The input is trimmed, and the stored ProgramUserID is trimmed in SQL, so " admin " matches
    ''' "admin". Blank input returns 0 without running a query.
    ''' </summary>
    Private Function GetEmployeeIdByProgramUserId(cn As SqlConnection, tr As SqlTransaction, programUserId As String) As Integer
        programUserId = If(programUserId, "").Trim()
        If programUserId = "" Then Return 0

        Using cmd As New SqlCommand("
SELECT TOP 1 EmployeeID
FROM dbo.Employee
WHERE LTRIM(RTRIM(ISNULL(ProgramUserID, N'')))=@ProgramUserID", cn, tr)
            cmd.Parameters.AddWithValue("@ProgramUserID", programUserId)
            Return CInt(Val((If(cmd.ExecuteScalar(), CType(0, Object))).ToString()))
        End Using
    End Function

    ''' <summary>
    ''' Chooses the first non-blank value from the trimmed name, the trimmed user ID, or the fixed
    ''' "Imported User". For example, a blank name with user ID "cashier2" gives "cashier2". The
    ''' result is limited to 150 characters.
    ''' </summary>
    Private Function BuildImportedEmployeeName(cn As SqlConnection, tr As SqlTransaction, baseName As String, userId As String) As String
        Dim fullName As String = If(baseName, "").Trim()
        If fullName = "" Then fullName = If(userId, "").Trim()
        If fullName = "" Then fullName = "Imported User"
        Return LimitDbText(fullName, 150)
    End Function

    ''' <summary>
    ''' If the name is free it is returned unchanged. Otherwise the suffixes " (2)", " (3)" and so
    ''' on are tried in order until one is unused. For example, if "Ali" and "Ali (2)" both exist,
    ''' the result is "Ali (3)".
    ''' </summary>
    Private Function EnsureUniqueEmployeeFullName(cn As SqlConnection, tr As SqlTransaction, baseName As String) As String
        Dim uniqueName As String = LimitDbText(baseName, 150)
        If uniqueName = "" Then uniqueName = "Imported User"
        If Not EmployeeFullNameExists(cn, tr, uniqueName) Then Return uniqueName

        Dim suffix As Integer = 2
        Do
            Dim suffixText As String = " (" & suffix.ToString() & ")"
            ' The base name is cut back to make room for the suffix so the candidate still fits in
            ' 150 characters. A 150-character base with " (2)", which is 4 characters, keeps only
            ' 146 characters of the base.
            Dim candidate As String = LimitDbText(baseName, 150 - suffixText.Length) & suffixText
            If Not EmployeeFullNameExists(cn, tr, candidate) Then Return candidate
            suffix += 1
        Loop
    End Function

    ''' <summary>
    ''' The comparison trims both sides, so names that differ only by leading or trailing spaces
    ''' count as the same name.
    ''' </summary>
    Private Function EmployeeFullNameExists(cn As SqlConnection, tr As SqlTransaction, fullName As String) As Boolean
        Using cmd As New SqlCommand("
SELECT COUNT(1)
FROM dbo.Employee
WHERE LTRIM(RTRIM(ISNULL(FullName, N'')))=@FullName", cn, tr)
            cmd.Parameters.AddWithValue("@FullName", If(fullName, "").Trim())
            Return CInt(Val(cmd.ExecuteScalar())) > 0
        End Using
    End Function

    ''' <summary>
    ''' The comparison ignores case and surrounding spaces. Blank means active; "YES", "Y", "TRUE"
    ''' and "1" mean active; any other text, such as "No" or "Active", means inactive.
    ''' </summary>
    Private Function ParseLegacyActiveFlag(rawValue As String) As Boolean
        rawValue = If(rawValue, "").Trim().ToUpperInvariant()
        If rawValue = "" Then Return True
        Return rawValue = "YES" OrElse rawValue = "Y" OrElse rawValue = "TRUE" OrElse rawValue = "1"
    End Function

    ''' <summary>
    ''' The name is always looked up in the dbo schema. OBJECT_ID returns NULL for a missing name,
    ''' which makes the count 0, and type 'U' limits the match to user tables. The transaction is
    ''' attached only when one is given.
    ''' </summary>
    Private Function TableExists(cn As SqlConnection, tr As SqlTransaction, tableName As String) As Boolean
        Using cmd As New SqlCommand("SELECT COUNT(1) FROM sys.objects WHERE object_id = OBJECT_ID(@TableName) AND type = 'U'", cn)
            If tr IsNot Nothing Then cmd.Transaction = tr
            cmd.Parameters.AddWithValue("@TableName", "dbo." & tableName)
            Return CInt(Val(cmd.ExecuteScalar())) > 0
        End Using
    End Function

    ''' <summary>
    ''' Uses the same dbo-qualified OBJECT_ID lookup as TableExists. A missing table or column both
    ''' give a count of 0, so the result is False.
    ''' </summary>
    Private Function TableHasColumn(cn As SqlConnection, tr As SqlTransaction, tableName As String, columnName As String) As Boolean
        Using cmd As New SqlCommand("SELECT COUNT(1) FROM sys.columns WHERE object_id = OBJECT_ID(@TableName) AND name = @ColumnName", cn)
            If tr IsNot Nothing Then cmd.Transaction = tr
            cmd.Parameters.AddWithValue("@TableName", "dbo." & tableName)
            cmd.Parameters.AddWithValue("@ColumnName", columnName)
            Return CInt(Val(cmd.ExecuteScalar())) > 0
        End Using
    End Function

    ''' <summary>
    ''' Runs EnsureEmployeeSchema before querying, so the columns named in the SELECT are expected
    ''' to exist. A null or blank keyword returns every row. Otherwise the keyword is matched as a
    ''' substring of the code, the name or the program user ID.
    ''' </summary>
    Public Function GetEmployeeListTable(connectionString As String, keyword As String, includeDeleted As Boolean, Optional programUsersOnly As Boolean = False) As DataTable
        Dim dt As New DataTable()
        EnsureEmployeeSchema(connectionString)

        Using cn As New SqlConnection(connectionString)
            cn.Open()

            Using cmd As New SqlCommand("
SELECT EmployeeID,
       ISNULL(RegistrationID, 0) AS RegistrationID,
       ISNULL(EmployeeCode, N'') AS EmployeeCode,
       ISNULL(FullName, N'') AS FullName,
       CASE
            WHEN ISNULL(IsProgramUser,0)=1 OR LTRIM(RTRIM(ISNULL(ProgramUserID, N'')))<>N'' THEN N'مستخدم برنامج'
            ELSE N'موظف فقط'
       END AS ProgramUserStatus,
       ISNULL(RoleName, N'') AS RoleName,
       ISNULL(JobTitle, N'') AS JobTitle,
       ISNULL(MobileNo, N'') AS MobileNo,
       ISNULL(ProgramUserID, N'') AS ProgramUserID,
       HireDate,
       ISNULL(ShiftName, N'') AS ShiftName,
       CASE
            WHEN ISNULL(IsDeleted,0)=1 THEN N'محذوف'
            WHEN ISNULL(IsActive,1)=1 THEN N'يعمل'
            ELSE N'موقوف'
       END AS StatusText
FROM dbo.Employee
WHERE (@IncludeDeleted = 1 OR ISNULL(IsDeleted,0)=0)
  AND (@ProgramUsersOnly = 0 OR ISNULL(IsProgramUser,0)=1 OR LTRIM(RTRIM(ISNULL(ProgramUserID, N'')))<>N'')
  AND (
        @Keyword = N''
        OR ISNULL(EmployeeCode, N'') LIKE N'%' + @Keyword + N'%'
        OR ISNULL(FullName, N'') LIKE N'%' + @Keyword + N'%'
        OR ISNULL(ProgramUserID, N'') LIKE N'%' + @Keyword + N'%'
      )
ORDER BY ISNULL(IsDeleted,0), ISNULL(IsActive,1) DESC, ISNULL(FullName, N''), EmployeeID", cn)
                cmd.Parameters.AddWithValue("@IncludeDeleted", If(includeDeleted, 1, 0))
                cmd.Parameters.AddWithValue("@ProgramUsersOnly", If(programUsersOnly, 1, 0))
                cmd.Parameters.AddWithValue("@Keyword", If(keyword, "").Trim())

                Using da As New SqlDataAdapter(cmd)
                    da.Fill(dt)
                End Using
            End Using
        End Using

        If dt.Columns.Contains("RegistrationID") Then
            ' RegistrationID stays in the table for code that reads it, but its column mapping is
            ' set to Hidden.
            dt.Columns("RegistrationID").ColumnMapping = MappingType.Hidden
        End If

        Return dt
    End Function

    ''' <summary>
    ''' The columns are created before filling so that the optional "all" row can be added first,
    ''' with ID 0 and blank code. Only active, non-deleted delivery representatives are listed. The
    ''' extra link column is added only when it is requested and defaults to 0.
    ''' </summary>
    Public Function GetDeliveryEmployeeSelectionTable(connectionString As String, Optional includeAllOption As Boolean = False, Optional includeLegacySalesmanLink As Boolean = False) As DataTable
        Dim dt As New DataTable()
        dt.Columns.Add("EmployeeID", GetType(Integer))
        dt.Columns.Add("EmployeeCode", GetType(String))
        dt.Columns.Add("FullName", GetType(String))
        dt.Columns.Add("DisplayText", GetType(String))
        If includeLegacySalesmanLink Then
            dt.Columns.Add("LegacySalesmanLinkID", GetType(Integer))
            dt.Columns("LegacySalesmanLinkID").DefaultValue = 0
        End If

        If includeAllOption Then dt.Rows.Add(0, "", "الكل", "الكل")

        EnsureEmployeeSchema(connectionString)
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlCommand("
SELECT EmployeeID,
       ISNULL(EmployeeCode, N'') AS EmployeeCode,
       ISNULL(FullName, N'') AS FullName
FROM dbo.Employee
WHERE ISNULL(IsDeleted,0)=0
  AND ISNULL(IsActive,1)=1
  AND ISNULL(IsDeliveryRepresentative,0)=1
ORDER BY ISNULL(FullName, N''), EmployeeID", cn)
                Using dr = cmd.ExecuteReader()
                    Do While dr.Read()
                        Dim employeeId As Integer = CInt(Val(dr("EmployeeID")))
                        If employeeId <= 0 Then Continue Do
                        Dim employeeCode As String = Convert.ToString(dr("EmployeeCode")).Trim()
                        Dim fullName As String = Convert.ToString(dr("FullName")).Trim()
                        ' The display text uses the code and name when both exist, for example
                        ' "E01 - Driver". It is just the code when the name is blank, and just the
                        ' name otherwise.
                        Dim displayText As String = fullName
                        If employeeCode <> "" AndAlso fullName <> "" Then
                            displayText = employeeCode & " - " & fullName
                        ElseIf employeeCode <> "" Then
                            displayText = employeeCode
                        End If
                        If includeLegacySalesmanLink Then
                            ' Each row opens a separate connection through
                            ' GetExistingDeliveryEmployeeSalesmanLink while this reader is still
                            ' open. That lookup only reads and never creates a Salesman row.
                            Dim salesmanLinkId As Integer = GetExistingDeliveryEmployeeSalesmanLink(connectionString, employeeId)
                            dt.Rows.Add(employeeId, employeeCode, fullName, displayText, salesmanLinkId)
                        Else
                            dt.Rows.Add(employeeId, employeeCode, fullName, displayText)
                        End If
                    Loop
                End Using
            End Using
        End Using

        Return dt
    End Function

    ''' <summary>
    ''' Read-only lookup that returns 0 when the Salesman table is missing or the employee is not a
    ''' delivery representative. It searches first by the Remarks marker and then by an exact
    ''' code-and-name match. It does not query the Salesman EmployeeID column, so it works before
    ''' EnsureDeliverySalesmanSchema has added that column.
    ''' </summary>
    Public Function GetExistingDeliveryEmployeeSalesmanLink(connectionString As String, employeeId As Integer) As Integer
        If employeeId <= 0 OrElse String.IsNullOrWhiteSpace(connectionString) Then Return 0

        EnsureEmployeeSchema(connectionString)
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            If Not LegacySalesmanTableExists(cn) Then Return 0

            Dim employee As EmployeeInfo = GetEmployeeById(connectionString, employeeId)
            If employee Is Nothing OrElse employee.EmployeeID <= 0 OrElse Not employee.IsDeliveryRepresentative Then Return 0

            Dim marker As String = BuildDeliverySalesmanMarker(employee.EmployeeID)
            Dim salesmanId As Integer = FindSalesmanIdByMarker(cn, marker)
            Dim preferredCode As String = employee.EmployeeCode.Trim()
            ' A blank employee code falls back to "DLV-EMP-" plus the ID, so employee 7 is matched
            ' as "DLV-EMP-7".
            If preferredCode = "" Then preferredCode = "DLV-EMP-" & employee.EmployeeID.ToString()
            If salesmanId <= 0 Then salesmanId = FindCompatibleDeliverySalesmanId(cn, preferredCode, employee.FullName.Trim())
            Return salesmanId
        End Using
    End Function

    ''' <summary>
    ''' Builds the delivery list without the "all" row or the link column, then calls
    ''' EnsureDeliveryEmployeeSalesmanLink for every employee. Loading this table can therefore
    ''' insert or update Salesman rows. The "all" row is inserted at position 0 only afterwards, so
    ''' it is never linked.
    ''' </summary>
    Public Function GetDeliveryEmployeeSalesmanSelectionTable(connectionString As String, Optional includeAllOption As Boolean = False) As DataTable
        Dim dt As DataTable = GetDeliveryEmployeeSelectionTable(connectionString, False, False)
        If Not dt.Columns.Contains("SalesmanLinkID") Then dt.Columns.Add("SalesmanLinkID", GetType(Integer))

        For Each row As DataRow In dt.Rows
            Dim employeeId As Integer = CInt(Val(row("EmployeeID")))
            If employeeId <= 0 Then
                row("SalesmanLinkID") = 0
                Continue For
            End If
            Dim salesmanId As Integer = EnsureDeliveryEmployeeSalesmanLink(connectionString, employeeId)
            row("SalesmanLinkID") = salesmanId
        Next

        If includeAllOption Then
            Dim allRow As DataRow = dt.NewRow()
            allRow("EmployeeID") = 0
            allRow("EmployeeCode") = ""
            allRow("FullName") = "الكل"
            allRow("DisplayText") = "الكل"
            allRow("SalesmanLinkID") = 0
            dt.Rows.InsertAt(allRow, 0)
        End If

        Return dt
    End Function

    ''' <summary>
    ''' Returns the linked SM_ID, creating the link if needed, or 0. An existing Salesman row found
    ''' by EmployeeID or by marker is refreshed from the employee. A new row is inserted only for
    ''' delivery representatives or sellers. The schema step must run before the lookup and the
    ''' insert because both refer to the added columns.
    ''' </summary>
    Public Function EnsureDeliveryEmployeeSalesmanLink(connectionString As String, employeeId As Integer) As Integer
        If employeeId <= 0 OrElse String.IsNullOrWhiteSpace(connectionString) Then Return 0

        EnsureEmployeeSchema(connectionString)
        Using cn As New SqlConnection(connectionString)
            cn.Open()

            If Not LegacySalesmanTableExists(cn) Then Return 0

            EnsureDeliverySalesmanSchema(cn)

            Dim employee As EmployeeInfo = GetEmployeeById(connectionString, employeeId)
            If employee Is Nothing OrElse employee.EmployeeID <= 0 Then Return 0

            Dim marker As String = BuildDeliverySalesmanMarker(employee.EmployeeID)
            Dim salesmanId As Integer = FindSalesmanIdForEmployee(cn, employee.EmployeeID, marker)
            Dim salesmanCode As String = employee.EmployeeCode.Trim()
            ' A blank employee code falls back to the plain ID, for example "7". This differs from
            ' the "DLV-EMP-7" form used by GetExistingDeliveryEmployeeSalesmanLink.
            If salesmanCode = "" Then salesmanCode = employee.EmployeeID.ToString()

            If salesmanId > 0 Then
                UpdateDeliverySalesmanLink(cn, salesmanId, salesmanCode, employee, marker)
                Return salesmanId
            End If

            If Not employee.IsDeliveryRepresentative AndAlso Not employee.IsSeller Then Return 0

            ' The new SM_ID comes from GetNextLegacySalesmanId. The INSERT runs on its own, with
            ' no transaction around these two steps.
            salesmanId = GetNextLegacySalesmanId(cn)
            Using cmd As New SqlCommand("
INSERT INTO dbo.Salesman
    (SM_ID, Salesman_ID, [Name], CommissionPer, FixedCommission, Address, City, ContactNo, EmailID, Remarks, State, ZipCode, Photo, IsDeliveryRepresentative, EmployeeID)
VALUES
    (@SM_ID, @Salesman_ID, @Name, @CommissionPer, @FixedCommission, @Address, @City, @ContactNo, @EmailID, @Remarks, @State, @ZipCode, @Photo, @IsDeliveryRepresentative, @EmployeeID)", cn)
                cmd.Parameters.AddWithValue("@SM_ID", salesmanId)
                cmd.Parameters.AddWithValue("@Salesman_ID", salesmanCode)
                cmd.Parameters.AddWithValue("@Name", employee.FullName.Trim())
                AddEmployeeCommissionParameters(cmd, employee)
                cmd.Parameters.AddWithValue("@Address", If(employee.AddressLine, "").Trim())
                cmd.Parameters.AddWithValue("@City", "")
                cmd.Parameters.AddWithValue("@ContactNo", If(employee.MobileNo, "").Trim())
                cmd.Parameters.AddWithValue("@EmailID", If(employee.EmailAddress, "").Trim())
                ' Storing the marker in Remarks lets the marker-based lookups find this row later.
                cmd.Parameters.AddWithValue("@Remarks", marker)
                cmd.Parameters.AddWithValue("@State", "")
                cmd.Parameters.AddWithValue("@ZipCode", "")
                ' The type is set explicitly so that the NULL value is sent as an image-typed
                ' parameter for the Photo column.
                Dim pPhoto As New SqlParameter("@Photo", SqlDbType.Image)
                pPhoto.Value = DBNull.Value
                cmd.Parameters.Add(pPhoto)
                cmd.Parameters.AddWithValue("@IsDeliveryRepresentative", If(employee.IsDeliveryRepresentative, 1, 0))
                cmd.Parameters.AddWithValue("@EmployeeID", employee.EmployeeID)
                cmd.ExecuteNonQuery()
            End Using
            Return salesmanId
        End Using
    End Function

    Private Function LegacySalesmanTableExists(cn As SqlConnection) As Boolean
        ' Matches a table named Salesman in any schema, while the other queries in this file
        ' address dbo.Salesman.
        Using cmd As New SqlCommand("SELECT COUNT(1) FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME=N'Salesman'", cn)
            Return CInt(Val(cmd.ExecuteScalar())) > 0
        End Using
    End Function

    ''' <summary>
    ''' Can be run repeatedly: COL_LENGTH returns NULL only when a column is missing, so each column
    ''' is added at most once. The new columns are nullable, so existing rows need no values.
    ''' </summary>
    Private Sub EnsureDeliverySalesmanSchema(cn As SqlConnection)
        Using cmd As New SqlCommand("
IF COL_LENGTH('dbo.Salesman','IsDeliveryRepresentative') IS NULL ALTER TABLE dbo.Salesman ADD IsDeliveryRepresentative BIT NULL;
IF COL_LENGTH('dbo.Salesman','FixedCommission') IS NULL ALTER TABLE dbo.Salesman ADD FixedCommission DECIMAL(18,4) NULL;
IF COL_LENGTH('dbo.Salesman','EmployeeID') IS NULL ALTER TABLE dbo.Salesman ADD EmployeeID INT NULL;", cn)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Percentage and fixed commission are mutually exclusive. A fixed value of 5 sends
    ''' CommissionPer 0 and FixedCommission 5. With no fixed value, 2.34567 percent is rounded to
    ''' 2.3457 and FixedCommission is sent as NULL. Precision 18 and scale 4 match the DECIMAL(18,4)
    ''' column.
    ''' </summary>
    Private Sub AddEmployeeCommissionParameters(cmd As SqlCommand, employee As EmployeeInfo)
        cmd.Parameters.AddWithValue("@CommissionPer", If(employee.SellerFixedCommission.HasValue, 0D, Math.Round(employee.SellerCommissionPer, 4)))
        Dim pFixed As SqlParameter = cmd.Parameters.Add("@FixedCommission", SqlDbType.Decimal)
        pFixed.Precision = 18
        pFixed.Scale = 4
        pFixed.Value = If(employee.SellerFixedCommission.HasValue, CType(employee.SellerFixedCommission.Value, Object), DBNull.Value)
    End Sub

    Private Function FindSalesmanIdForEmployee(cn As SqlConnection, employeeId As Integer, marker As String) As Integer
        ' A row matched by EmployeeID is preferred over a row matched only by the marker. Ties go
        ' to the lowest SM_ID.
        Using cmd As New SqlCommand("SELECT TOP 1 SM_ID FROM dbo.Salesman WHERE EmployeeID = @id OR CHARINDEX(@Marker, ISNULL(Remarks, N'')) > 0 ORDER BY CASE WHEN EmployeeID = @id THEN 0 ELSE 1 END, SM_ID", cn)
            cmd.Parameters.AddWithValue("@id", employeeId)
            cmd.Parameters.AddWithValue("@Marker", marker)
            Return CInt(Val(cmd.ExecuteScalar()))
        End Using
    End Function

    ''' <summary>
    ''' Returns a SQL condition to embed in a caller's WHERE clause. The alias is inserted as
    ''' written, so "s" produces "... = s.EmployeeID ...". The salesman passes only if its employee
    ''' is a seller, is not deleted, and is active, with a NULL IsActive counting as active.
    ''' </summary>
    Public Function ActiveSellerFilterSql(salesmanAlias As String) As String
        Return "EXISTS(SELECT 1 FROM dbo.Employee sellerEmp WHERE sellerEmp.EmployeeID = " & salesmanAlias & ".EmployeeID AND ISNULL(sellerEmp.IsSeller,0) = 1 AND ISNULL(sellerEmp.IsActive,1) = 1 AND ISNULL(sellerEmp.IsDeleted,0) = 0)"
    End Function

    Private Function BuildDeliverySalesmanMarker(employeeId As Integer) As String
        ' The closing "]" stops one ID's marker from matching inside another's. The marker for
        ' employee 1 ends in "1]", which does not occur inside the marker for employee 12, which
        ' ends in "12]".
        Return DeliverySalesmanRemarkMarkerPrefix & employeeId.ToString() & "]"
    End Function

    Private Function FindSalesmanIdByMarker(cn As SqlConnection, marker As String) As Integer
        ' A plain substring search on Remarks, so the marker can appear anywhere alongside other
        ' remark text.
        Using cmd As New SqlCommand("SELECT TOP 1 SM_ID FROM dbo.Salesman WHERE CHARINDEX(@Marker, ISNULL(Remarks, N'')) > 0", cn)
            cmd.Parameters.AddWithValue("@Marker", marker)
            Return CInt(Val(cmd.ExecuteScalar()))
        End Using
    End Function

    ''' <summary>
    ''' Both the trimmed code and the trimmed name must match exactly. If several rows match, the
    ''' lowest SM_ID is returned. Null arguments are treated as empty strings.
    ''' </summary>
    Private Function FindCompatibleDeliverySalesmanId(cn As SqlConnection, preferredCode As String, fullName As String) As Integer
        Using cmd As New SqlCommand("
SELECT TOP 1 SM_ID
FROM dbo.Salesman
WHERE LTRIM(RTRIM(ISNULL(Salesman_ID,N'')))=@Salesman_ID
  AND LTRIM(RTRIM(ISNULL([Name],N'')))=@Name
ORDER BY SM_ID", cn)
            cmd.Parameters.AddWithValue("@Salesman_ID", If(preferredCode, "").Trim())
            cmd.Parameters.AddWithValue("@Name", If(fullName, "").Trim())
            Return CInt(Val(cmd.ExecuteScalar()))
        End Using
    End Function

End Module
