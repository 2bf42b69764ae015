''' <summary>
''' Keeps a SQL Server register of phones that relay calls and SMS, and of the computers that may
''' use them. Every public routine first runs EnsureSchema, so the tables exist before any read or
''' write and callers need no setup order. SaveDevice writes device settings and RegisterHeartbeat
''' refreshes last-seen data, while ResolveSmsRoute and CanReceiveCalls read those rows to route
''' work for this machine. The value "*" in AssignedComputer marks a device shared by all computers
''' and is applied the same way when saving, listing and routing.
''' </summary>
Public Module MobileLinkDeviceIntegration

    Public Sub EnsureSchema()
        Using con As New SqlClient.SqlConnection(ModCS.cs)
            con.Open()
            ' Each statement is guarded by an existence check, so the batch can run on every call;
            ' it creates missing tables and adds TargetDeviceId to LocalSmsOutbox once, leaving
            ' existing data untouched.
            Dim sql As String = "IF OBJECT_ID(N'dbo.MobileLinkDevices',N'U') IS NULL CREATE TABLE dbo.MobileLinkDevices(DeviceId NVARCHAR(80) NOT NULL PRIMARY KEY,DeviceName NVARCHAR(150) NOT NULL,PhoneSim1 NVARCHAR(50) NULL,PhoneSim2 NVARCHAR(50) NULL,AssignedComputer NVARCHAR(150) NOT NULL DEFAULT(N'*'),OutboundSim INT NOT NULL DEFAULT(1),CallsEnabled BIT NOT NULL DEFAULT(1),SmsEnabled BIT NOT NULL DEFAULT(1),IsActive BIT NOT NULL DEFAULT(1),LastSeenAt DATETIME NULL,CreatedAt DATETIME NOT NULL DEFAULT(GETDATE())); IF OBJECT_ID(N'dbo.MobileLinkWorkstations',N'U') IS NULL CREATE TABLE dbo.MobileLinkWorkstations(ComputerName NVARCHAR(150) NOT NULL PRIMARY KEY,DisplayName NVARCHAR(200) NOT NULL,DeviceType NVARCHAR(20) NULL,LastSeenAt DATETIME NOT NULL DEFAULT(GETDATE())); IF COL_LENGTH(N'dbo.LocalSmsOutbox',N'TargetDeviceId') IS NULL ALTER TABLE dbo.LocalSmsOutbox ADD TargetDeviceId NVARCHAR(80) NULL;"
            Using cmd As New SqlClient.SqlCommand(sql, con)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Public Sub RegisterCurrentWorkstation()
        ' All exceptions are swallowed, so a failed registration does not stop the caller and
        ' GetWorkstations can still list the stored rows.
        Try
            EnsureSchema()
            ' A machine reporting no system battery is labelled "PC" and anything else "Laptop"; a
            ' notebook named OFFICE1 is stored as "OFFICE1 (Laptop)".
            Dim type = If(SystemInformation.PowerStatus.BatteryChargeStatus = BatteryChargeStatus.NoSystemBattery, "PC", "Laptop")
            Dim display = Environment.MachineName & " (" & type & ")"
            Using con As New SqlClient.SqlConnection(ModCS.cs)
                con.Open()
                ' Upsert in one batch: the UPDATE refreshes the row and LastSeenAt, and a new row
                ' is inserted only when the UPDATE touched zero rows.
                Using cmd As New SqlClient.SqlCommand("UPDATE dbo.MobileLinkWorkstations SET DisplayName=@Display,DeviceType=@Type,LastSeenAt=GETDATE() WHERE ComputerName=@Name; IF @@ROWCOUNT=0 INSERT INTO dbo.MobileLinkWorkstations(ComputerName,DisplayName,DeviceType) VALUES(@Name,@Display,@Type);", con)
                    cmd.Parameters.AddWithValue("@Name", Environment.MachineName)
                    cmd.Parameters.AddWithValue("@Display", display)
                    cmd.Parameters.AddWithValue("@Type", type)
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch
        End Try
    End Sub

    Public Function GetWorkstations() As DataTable
        ' Registers this computer first, so it normally appears in the returned list with a fresh
        ' LastSeenAt.
        RegisterCurrentWorkstation()
        Dim dt As New DataTable
        Using con As New SqlClient.SqlConnection(ModCS.cs)
            Using da As New SqlClient.SqlDataAdapter("SELECT ComputerName,DisplayName,LastSeenAt FROM dbo.MobileLinkWorkstations ORDER BY DisplayName", con)
                da.Fill(dt)
            End Using
        End Using
        Return dt
    End Function

    Public Function GetDevices() As DataTable
        EnsureSchema()
        Dim dt As New DataTable
        Using con As New SqlClient.SqlConnection(ModCS.cs)
            ' Columns are aliased to Arabic captions for direct grid display, and the shared
            ' marker "*" is shown as a label instead of the raw asterisk.
            Using da As New SqlClient.SqlDataAdapter("SELECT DeviceId AS [كود الموبايل],DeviceName AS [اسم الموبايل],PhoneSim1 AS [رقم SIM 1],PhoneSim2 AS [رقم SIM 2],CASE AssignedComputer WHEN N'*' THEN N'كل الأجهزة' ELSE AssignedComputer END AS [جهاز الكمبيوتر],OutboundSim AS [شريحة الإرسال],CallsEnabled AS [مكالمات],SmsEnabled AS [رسائل],IsActive AS [نشط],LastSeenAt AS [آخر اتصال] FROM dbo.MobileLinkDevices ORDER BY DeviceName", con)
                da.Fill(dt)
            End Using
        End Using
        Return dt
    End Function

    Public Sub SaveDevice(id As String, name As String, sim1 As String, sim2 As String, computer As String, outboundSim As Integer, callsEnabled As Boolean, smsEnabled As Boolean, active As Boolean)
        EnsureSchema()
        Using con As New SqlClient.SqlConnection(ModCS.cs)
            con.Open()
            ' Saving an active SMS-enabled device first turns SMS off for every other device with
            ' the same assignment, inactive ones included, so saves leave one SMS device per
            ' computer or per shared "*" group.
            If smsEnabled AndAlso active Then
                Using moveSms As New SqlClient.SqlCommand("UPDATE dbo.MobileLinkDevices SET SmsEnabled=0 WHERE AssignedComputer=@Computer AND DeviceId<>@Id", con)
                    ' A blank computer becomes "*" here exactly as in the save below, so both
                    ' statements match the same assignment.
                    moveSms.Parameters.AddWithValue("@Computer", If(String.IsNullOrWhiteSpace(computer), "*", computer.Trim()))
                    moveSms.Parameters.AddWithValue("@Id", id)
                    moveSms.ExecuteNonQuery()
                End Using
            End If
            ' Upsert keyed by DeviceId; CreatedAt is set only on insert, so edits do not change
            ' the order ResolveSmsRoute uses.
            Dim sql As String = "UPDATE dbo.MobileLinkDevices SET DeviceName=@Name,PhoneSim1=@Sim1,PhoneSim2=@Sim2,AssignedComputer=@Computer,OutboundSim=@Slot,CallsEnabled=@Calls,SmsEnabled=@Sms,IsActive=@Active WHERE DeviceId=@Id; IF @@ROWCOUNT=0 INSERT INTO dbo.MobileLinkDevices(DeviceId,DeviceName,PhoneSim1,PhoneSim2,AssignedComputer,OutboundSim,CallsEnabled,SmsEnabled,IsActive) VALUES(@Id,@Name,@Sim1,@Sim2,@Computer,@Slot,@Calls,@Sms,@Active);"
            Using cmd As New SqlClient.SqlCommand(sql, con)
                cmd.Parameters.AddWithValue("@Id", id)
                cmd.Parameters.AddWithValue("@Name", name)
                cmd.Parameters.AddWithValue("@Sim1", If(String.IsNullOrWhiteSpace(sim1), DBNull.Value, CObj(sim1.Trim())))
                cmd.Parameters.AddWithValue("@Sim2", If(String.IsNullOrWhiteSpace(sim2), DBNull.Value, CObj(sim2.Trim())))
                cmd.Parameters.AddWithValue("@Computer", If(String.IsNullOrWhiteSpace(computer), "*", computer.Trim()))
                ' Clamps the slot to 1 or 2: zero or a negative value becomes 1, and 3 or more
                ' becomes 2.
                cmd.Parameters.AddWithValue("@Slot", Math.Max(1, Math.Min(2, outboundSim)))
                cmd.Parameters.AddWithValue("@Calls", callsEnabled)
                cmd.Parameters.AddWithValue("@Sms", smsEnabled)
                cmd.Parameters.AddWithValue("@Active", active)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Public Sub RegisterHeartbeat(id As String, name As String, sim1 As String, sim2 As String)
        ' A blank id can match no device, so it returns before touching the database.
        If String.IsNullOrWhiteSpace(id) Then Return
        EnsureSchema()
        Using con As New SqlClient.SqlConnection(ModCS.cs)
            con.Open()
            ' Only updates existing rows, so an unknown DeviceId changes nothing and no device is
            ' created here; an empty incoming value, including Nothing mapped to "", keeps the
            ' stored name or number.
            Using cmd As New SqlClient.SqlCommand("UPDATE dbo.MobileLinkDevices SET LastSeenAt=GETDATE(),DeviceName=CASE WHEN @Name=N'' THEN DeviceName ELSE @Name END,PhoneSim1=CASE WHEN @Sim1=N'' THEN PhoneSim1 ELSE @Sim1 END,PhoneSim2=CASE WHEN @Sim2=N'' THEN PhoneSim2 ELSE @Sim2 END WHERE DeviceId=@Id", con)
                cmd.Parameters.AddWithValue("@Id", id)
                cmd.Parameters.AddWithValue("@Name", If(name, ""))
                cmd.Parameters.AddWithValue("@Sim1", If(sim1, ""))
                cmd.Parameters.AddWithValue("@Sim2", If(sim2, ""))
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' يختار جهازاً مناسباً للرسائل: يفضل الجهاز المخصص لهذا الكمبيوتر، ثم الجهاز المتاح لكل الأجهزة.
    ''' </summary>
    Public Function ResolveSmsRoute(ByRef deviceId As String, ByRef simSlot As Integer) As Boolean
        EnsureSchema()
        Using con As New SqlClient.SqlConnection(ModCS.cs)
            con.Open()
            ' Picks one active SMS device assigned to this machine or shared via "*", preferring
            ' an exact machine match and then the oldest CreatedAt; a shared phone added first
            ' still loses to a phone assigned to this computer.
            Using cmd As New SqlClient.SqlCommand("SELECT TOP 1 DeviceId,OutboundSim FROM dbo.MobileLinkDevices WHERE IsActive=1 AND SmsEnabled=1 AND AssignedComputer IN (@Machine,N'*') ORDER BY CASE WHEN AssignedComputer=@Machine THEN 0 ELSE 1 END,CreatedAt", con)
                cmd.Parameters.AddWithValue("@Machine", Environment.MachineName)
                Using rd = cmd.ExecuteReader()
                    ' When nothing matches, both ByRef arguments keep the values the caller
                    ' passed.
                    If Not rd.Read() Then Return False
                    deviceId = rd.GetString(0)
                    ' The stored slot is clamped again to 1..2, so an out-of-range value in the
                    ' table still yields a usable slot.
                    simSlot = Math.Max(1, Math.Min(2, Convert.ToInt32(rd(1))))
                    Return True
                End Using
            End Using
        End Using
    End Function

    Public Function HasRegisteredDevices() As Boolean
        EnsureSchema()
        Using con As New SqlClient.SqlConnection(ModCS.cs)
            con.Open()
            ' Counts any device row, whatever its IsActive or SmsEnabled flags.
            Using cmd As New SqlClient.SqlCommand("SELECT CASE WHEN EXISTS(SELECT 1 FROM dbo.MobileLinkDevices) THEN 1 ELSE 0 END", con)
                Return Convert.ToInt32(cmd.ExecuteScalar()) = 1
            End Using
        End Using
    End Function

    Public Function CanReceiveCalls(deviceId As String) As Boolean
        ' Calls are allowed by default: a blank id, an unknown or inactive device, or a NULL value
        ' all return True, and only an active row with CallsEnabled = 0 returns False.
        If String.IsNullOrWhiteSpace(deviceId) Then Return True
        EnsureSchema()
        Using con As New SqlClient.SqlConnection(ModCS.cs)
            con.Open()
            Using cmd As New SqlClient.SqlCommand("SELECT CallsEnabled FROM dbo.MobileLinkDevices WHERE DeviceId=@Id AND IsActive=1", con)
                cmd.Parameters.AddWithValue("@Id", deviceId)
                Dim value = cmd.ExecuteScalar()
                Return value Is Nothing OrElse value Is DBNull.Value OrElse Convert.ToBoolean(value)
            End Using
        End Using
    End Function

End Module
