' Stores the connection settings for a ZKTeco fingerprint attendance device in SQL Server, reads
' punch logs from the device through the zkemkeeper COM SDK, and saves and lists those punches.
' Each database entry point first calls EnsureZkSchema so the tables exist before use.
' ReadZkDevice produces a ZkDownloadResult, which SaveZkPunches consumes and then updates with
' Added and Duplicates counts. The device password is kept encrypted with machine-scoped DPAPI, so
' only the computer that saved it can read it back.
Imports System.Data.SqlClient
Imports System.Net
Imports System.Net.Sockets
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Text
Imports System.Threading

''' <summary>
''' Carries one download: the device serial, the punches kept from the log, and the insert and
''' duplicate counts that SaveZkPunches sets.
''' </summary>
Public Class ZkDownloadResult
    Public Property Serial As String
    Public Property Records As New List(Of ZkPunchRecord)
    Public Property Added As Integer
    Public Property Duplicates As Integer
End Class

Public Module ZkAttendanceHelper

    ''' <summary>
    ''' Each CREATE TABLE runs only when OBJECT_ID finds no such table, so callers can invoke this
    ''' before every query. CHECK(ID=1) allows at most one settings row. UQ_ZkPunch makes the full
    ''' punch tuple unique, matching the duplicate test in SaveZkPunches.
    ''' </summary>
    Public Sub EnsureZkSchema(connectionString As String)
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using command As New SqlCommand("IF OBJECT_ID(N'dbo.ZkDeviceSettings',N'U') IS NULL CREATE TABLE dbo.ZkDeviceSettings(ID INT NOT NULL PRIMARY KEY CHECK(ID=1),Address NVARCHAR(100) NOT NULL,Port INT NOT NULL,MachineNumber INT NOT NULL,CommKey VARBINARY(MAX) NULL,UpdatedAt DATETIME NOT NULL); IF OBJECT_ID(N'dbo.ZkAttendancePunch',N'U') IS NULL CREATE TABLE dbo.ZkAttendancePunch(PunchID BIGINT IDENTITY PRIMARY KEY,DeviceSerial NVARCHAR(100) NOT NULL,DeviceCode NVARCHAR(24) NOT NULL,PunchTime DATETIME2(0) NOT NULL,PunchState INT NOT NULL,VerifyMode INT NOT NULL,WorkCode INT NOT NULL,ImportedAt DATETIME NOT NULL DEFAULT(GETDATE()),CONSTRAINT UQ_ZkPunch UNIQUE(DeviceSerial,DeviceCode,PunchTime,PunchState,VerifyMode,WorkCode));", connection)
                command.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Rejects bad input before any device or database use. Only an IPv4 address passes, so an IPv6
    ''' address or a host name fails. The port must fit 1–65535, the machine number must be positive
    ''' and the password non-negative.
    ''' </summary>
    Public Sub ValidateZkSettings(settings As ZkDeviceSettings)
        Dim address As IPAddress = Nothing
        If Not IPAddress.TryParse(settings.Address.Trim(), address) OrElse
                address.AddressFamily <> AddressFamily.InterNetwork Then
            Throw New ArgumentException("اكتب عنوان IP صحيحًا للجهاز.")
        End If
        If settings.Port < 1 OrElse settings.Port > 65535 Then
            Throw New ArgumentException("البورت يجب أن يكون بين 1 و65535.")
        End If
        If settings.MachineNumber < 1 OrElse settings.CommKey < 0 Then
            Throw New ArgumentException("رقم الجهاز أو كلمة مرور الاتصال غير صالحة.")
        End If
    End Sub

    ''' <summary>
    ''' When no row with ID 1 exists yet, this returns a fresh ZkDeviceSettings left at its
    ''' defaults. A NULL CommKey likewise leaves the password at its default.
    ''' </summary>
    Public Function LoadZkSettings(connectionString As String) As ZkDeviceSettings
        EnsureZkSchema(connectionString)
        Dim settings As New ZkDeviceSettings()
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using command As New SqlCommand("SELECT Address,Port,MachineNumber,CommKey FROM dbo.ZkDeviceSettings WHERE ID=1", connection)
                Using reader As SqlDataReader = command.ExecuteReader()
                    If reader.Read() Then
                        settings.Address = CStr(reader(0))
                        settings.Port = CInt(reader(1))
                        settings.MachineNumber = CInt(reader(2))
                        If Not reader.IsDBNull(3) Then
                            Try
                                ' The stored bytes are DPAPI ciphertext of the password's decimal
                                ' text, so decrypting and parsing reverses SaveZkSettings. On a
                                ' different computer, decryption fails with
                                ' CryptographicException.
                                settings.CommKey = Integer.Parse(Encoding.UTF8.GetString(ProtectedData.Unprotect(DirectCast(reader(3), Byte()), Nothing, DataProtectionScope.LocalMachine)))
                            Catch ex As CryptographicException
                                Throw New InvalidOperationException("إعدادات الاتصال محفوظة من جهاز كمبيوتر آخر. أعد حفظ كلمة مرور الاتصال هنا.", ex)
                            End Try
                        End If
                    End If
                End Using
            End Using
        End Using
        Return settings
    End Function

    Public Sub SaveZkSettings(connectionString As String, settings As ZkDeviceSettings)
        ValidateZkSettings(settings)
        EnsureZkSchema(connectionString)
        ' Encrypts the password's decimal text with LocalMachine scope; for example, 1234 is
        ' protected as the UTF-8 bytes of "1234". LoadZkSettings can therefore decrypt it only on
        ' the same computer.
        Dim encryptedKey As Byte() = ProtectedData.Protect(Encoding.UTF8.GetBytes(settings.CommKey.ToString()), Nothing, DataProtectionScope.LocalMachine)
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            ' Works as an update-then-insert upsert. The serializable transaction with
            ' UPDLOCK,HOLDLOCK keeps the key locked, so two concurrent saves cannot both see zero
            ' rows and both try to insert ID 1, which the primary key would reject.
            Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                Using command As New SqlCommand("UPDATE dbo.ZkDeviceSettings WITH (UPDLOCK,HOLDLOCK) SET Address=@Address,Port=@Port,MachineNumber=@Machine,CommKey=@Key,UpdatedAt=GETDATE() WHERE ID=1; IF @@ROWCOUNT=0 INSERT INTO dbo.ZkDeviceSettings VALUES(1,@Address,@Port,@Machine,@Key,GETDATE());", connection, transaction)
                    command.Parameters.AddWithValue("@Address", settings.Address.Trim())
                    command.Parameters.AddWithValue("@Port", settings.Port)
                    command.Parameters.AddWithValue("@Machine", settings.MachineNumber)
                    ' Size -1 maps to VARBINARY(MAX), matching the CommKey column.
                    command.Parameters.Add("@Key", SqlDbType.VarBinary, -1).Value = encryptedKey
                    command.ExecuteNonQuery()
                End Using
                transaction.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Runs work on a new single-threaded-apartment thread and exposes its outcome as a task.
    ''' Exceptions from work fault the task instead of escaping the thread. Any COM object created
    ''' inside work lives on that thread. Because it is a background thread, it does not keep the
    ''' process alive on exit.
    ''' </summary>
    Public Function RunZkInSta(Of T)(work As Func(Of T)) As Task(Of T)
        Dim completion As New TaskCompletionSource(Of T)()
        Dim thread As New Thread(Sub()
                                     Try
                                         completion.SetResult(work())
                                     Catch ex As Exception
                                         completion.SetException(ex)
                                     End Try
                                 End Sub)
        thread.IsBackground = True
        thread.SetApartmentState(ApartmentState.STA)
        thread.Start()
        Return completion.Task
    End Function

    ''' <summary>
    ''' With testOnly, the date range is not checked and only the serial is read, which confirms
    ''' connectivity. Otherwise the whole device log is read and a punch is kept when fromDate &lt;=
    ''' time &lt; toDateExclusive, so a range from one midnight to the next covers exactly one day.
    ''' Any failure throws, so callers never receive a partial record list.
    ''' </summary>
    Public Function ReadZkDevice(settings As ZkDeviceSettings, fromDate As Date, toDateExclusive As Date, testOnly As Boolean) As ZkDownloadResult
        ValidateZkSettings(settings)
        If Not testOnly AndAlso fromDate >= toDateExclusive Then
            Throw New ArgumentException("فترة السحب غير صحيحة.")
        End If

        Dim comType As Type = Nothing
        Try
            ' When the SDK's ProgID is not registered, this returns Nothing instead of throwing,
            ' and the check below turns that into an error.
            comType = Type.GetTypeFromProgID("zkemkeeper.ZKEM.1", throwOnError:=False)
        Catch ex As NotImplementedException
            ' A runtime without COM activation (Mono) has no registered SDK either.
        End Try
        If comType Is Nothing Then
            Throw New InvalidOperationException("مكتبة ZKTeco Standalone SDK ذات 32 بت غير مثبتة. ثبّتها على الكمبيوتر أولًا ثم اختبر الاتصال.")
        End If

        ' Calls on device are late-bound, so method names and argument order must match the SDK
        ' exactly; a mistake shows up only at run time.
        Dim device As Object = Activator.CreateInstance(comType)
        Try
            ' A password of 0 skips SetCommPassword, so the device is contacted without one.
            If settings.CommKey <> 0 AndAlso Not CBool(device.SetCommPassword(settings.CommKey)) Then
                Throw New InvalidOperationException("تعذر ضبط كلمة مرور اتصال الجهاز.")
            End If
            If Not CBool(device.Connect_Net(settings.Address.Trim(), settings.Port)) Then
                Throw New InvalidOperationException("تعذر الاتصال بجهاز ZK. راجع IP والبورت وكلمة مرور الاتصال والشبكة.")
            End If

            Dim serial As String = ""
            ' serial is passed by reference and filled by the call. An empty serial counts as
            ' failure even when the call returns True.
            Dim sdkConnected As Boolean = CBool(device.GetSerialNumber(settings.MachineNumber, serial))
            If Not sdkConnected OrElse String.IsNullOrWhiteSpace(serial) Then
                Throw New InvalidOperationException("تم فتح الاتصال لكن تعذر قراءة هوية جهاز البصمة. راجع رقم الجهاز وتوافق الموديل.")
            End If

            Dim result As New ZkDownloadResult() With {.Serial = serial.Trim()}
            If testOnly Then
                Return result
            End If

            ' Loads the device log for reading. The loop below then pulls one record per call
            ' until a call returns False.
            If Not CBool(device.ReadGeneralLogData(settings.MachineNumber)) Then
                Throw New InvalidOperationException("الجهاز متصل لكن تعذر قراءة سجلات الحضور. لم تُحفظ سجلات جزئية.")
            End If

            Dim employeeCode As String = ""
            Dim verifyMode As Integer
            Dim punchState As Integer
            Dim year As Integer
            Dim month As Integer
            Dim day As Integer
            Dim hour As Integer
            Dim minute As Integer
            Dim second As Integer
            Dim workCode As Integer
            ' Each call overwrites the ten variables above with the next record's fields.
            While CBool(device.SSR_GetGeneralLogData(settings.MachineNumber, employeeCode, verifyMode, punchState, year, month, day, hour, minute, second, workCode))
                ' A record with impossible date parts makes this constructor throw, which aborts
                ' the whole download.
                Dim punchTime As New Date(year, month, day, hour, minute, second)
                If punchTime >= fromDate AndAlso punchTime < toDateExclusive Then
                    ' Only in-range records are validated. The 24-character limit matches the
                    ' DeviceCode NVARCHAR(24) column.
                    If String.IsNullOrWhiteSpace(employeeCode) OrElse employeeCode.Trim().Length > 24 Then
                        Throw New InvalidOperationException("الجهاز أعاد كود موظف غير صالح.")
                    End If
                    result.Records.Add(New ZkPunchRecord() With {.DeviceSerial = result.Serial, .DeviceCode = employeeCode.Trim(), .PunchTime = punchTime, .PunchState = punchState, .VerifyMode = verifyMode, .WorkCode = workCode})
                End If
            End While
            Return result
        Finally
            ' Runs on success and on failure alike. Errors from Disconnect are swallowed so they
            ' cannot hide the original exception, and the inner Finally still releases the COM
            ' object.
            Try
                device.Disconnect()
            Catch
            Finally
                If Marshal.IsComObject(device) Then Marshal.FinalReleaseComObject(device)
            End Try
        End Try
    End Function

    ''' <summary>
    ''' Inserts all records in one serializable transaction, so either every new punch is saved or
    ''' none are. Each row returns 1 when inserted and 0 when an identical punch already exists; for
    ''' 10 records with 3 already stored, Added is 7 and Duplicates is 3. Repeats within the same
    ''' result also count as duplicates, because earlier inserts are visible to later checks in the
    ''' same transaction.
    ''' </summary>
    Public Sub SaveZkPunches(connectionString As String, result As ZkDownloadResult)
        EnsureZkSchema(connectionString)
        Dim added = 0
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                For Each punch As ZkPunchRecord In result.Records
                    ' UPDLOCK,HOLDLOCK keep the checked key range locked until commit, so a
                    ' concurrent save cannot insert the same punch between the check and the
                    ' insert.
                    Using command As New SqlCommand("IF NOT EXISTS(SELECT 1 FROM dbo.ZkAttendancePunch WITH (UPDLOCK,HOLDLOCK) WHERE DeviceSerial=@Serial AND DeviceCode=@Code AND PunchTime=@Time AND PunchState=@State AND VerifyMode=@Verify AND WorkCode=@Work) BEGIN INSERT INTO dbo.ZkAttendancePunch(DeviceSerial,DeviceCode,PunchTime,PunchState,VerifyMode,WorkCode) VALUES(@Serial,@Code,@Time,@State,@Verify,@Work); SELECT 1; END ELSE SELECT 0;", connection, transaction)
                        command.Parameters.AddWithValue("@Serial", punch.DeviceSerial)
                        command.Parameters.AddWithValue("@Code", punch.DeviceCode)
                        command.Parameters.AddWithValue("@Time", punch.PunchTime)
                        command.Parameters.AddWithValue("@State", punch.PunchState)
                        command.Parameters.AddWithValue("@Verify", punch.VerifyMode)
                        command.Parameters.AddWithValue("@Work", punch.WorkCode)
                        added += CInt(command.ExecuteScalar())
                    End Using
                Next
                transaction.Commit()
            End Using
        End Using
        ' The counts are set only after commit. If any insert throws, the uncommitted transaction
        ' is rolled back on dispose and result keeps its earlier counts.
        result.Added = added
        result.Duplicates = result.Records.Count - added
    End Sub

    ''' <summary>
    ''' An employeeId of 0 returns all punches in the half-open range. Any other value keeps only
    ''' punches whose DeviceCode matches that employee's BiometricCode, so unmatched punches drop
    ''' out. EnsureZkSchema does not create dbo.Employee, so that table must already exist.
    ''' </summary>
    Public Function LoadZkPunches(connectionString As String, fromDate As Date, toDateExclusive As Date, employeeId As Integer) As DataTable
        EnsureZkSchema(connectionString)
        Dim table As New DataTable()
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            ' The LEFT JOIN keeps punches with no matching employee under a placeholder name.
            ' PunchState values 0–5 map to labels, and any other value maps to a fallback.
            ' Ordering by PunchID after PunchTime keeps ties in insertion order.
            Using command As New SqlCommand("SELECT p.DeviceCode,ISNULL(e.FullName,N'غير مربوط بموظف') AS EmployeeName,p.PunchTime,CASE p.PunchState WHEN 0 THEN N'حضور' WHEN 1 THEN N'انصراف' WHEN 2 THEN N'خروج مؤقت' WHEN 3 THEN N'عودة' WHEN 4 THEN N'حضور إضافي' WHEN 5 THEN N'انصراف إضافي' ELSE N'غير محدد' END AS StateName,p.PunchState,p.VerifyMode,p.DeviceSerial,p.ImportedAt FROM dbo.ZkAttendancePunch p LEFT JOIN dbo.Employee e ON e.BiometricCode=p.DeviceCode WHERE p.PunchTime>=@FromDate AND p.PunchTime<@ToDate AND (@Employee=0 OR e.EmployeeID=@Employee) ORDER BY p.PunchTime,p.PunchID", connection)
                command.Parameters.AddWithValue("@FromDate", fromDate)
                command.Parameters.AddWithValue("@ToDate", toDateExclusive)
                command.Parameters.AddWithValue("@Employee", employeeId)
                Using adapter As New SqlDataAdapter(command)
                    adapter.Fill(table)
                End Using
            End Using
        End Using
        Return table
    End Function

End Module
