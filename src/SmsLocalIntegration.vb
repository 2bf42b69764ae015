Imports System.Data.SqlClient
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

''' <summary>
''' The SMS outbox that the pharmacy's paired phone sends from. Screens queue a message in
''' dbo.LocalSmsOutbox (Pending); the phone asks the caller-ID listener for the next one
''' (/sms-next, which marks it Processing) and reports the outcome (/sms-result: Sent or Failed).
''' </summary>
Public Module SmsLocalIntegration

    Public Sub EnsureSchema()
        Using con As New SqlConnection(ModCS.cs)
            con.Open()
            Using cmd As New SqlCommand("IF OBJECT_ID(N'dbo.LocalSmsOutbox',N'U') IS NULL CREATE TABLE dbo.LocalSmsOutbox(ID INT IDENTITY(1,1) NOT NULL PRIMARY KEY,RequestedAt DATETIME NOT NULL DEFAULT(GETDATE()),SentAt DATETIME NULL,PhoneNumber NVARCHAR(50) NOT NULL,CustomerName NVARCHAR(200) NULL,CustomerCode NVARCHAR(50) NULL,InvoiceNo NVARCHAR(50) NULL,MessageText NVARCHAR(MAX) NOT NULL,RequestedBy NVARCHAR(100) NULL,Status NVARCHAR(20) NOT NULL DEFAULT(N'Pending'),SimSlot INT NOT NULL DEFAULT(1),ErrorText NVARCHAR(1000) NULL,AttemptCount INT NOT NULL DEFAULT(0),LastAttemptAt DATETIME NULL);", con)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        ' Adds the device tables and LocalSmsOutbox.TargetDeviceId.
        MobileLinkDeviceIntegration.EnsureSchema()
    End Sub

    ''' <summary>
    ''' Queues a message for the phone that sends this computer's SMS (or for the first phone that
    ''' asks, when none is registered) and returns its number.
    ''' </summary>
    Public Function QueueSms(phone As String, message As String, customerCode As String, customerName As String, invoiceNo As String) As Integer
        EnsureSchema()
        Dim deviceId As String = Nothing
        Dim simSlot As Integer = 1
        MobileLinkDeviceIntegration.ResolveSmsRoute(deviceId, simSlot)
        Using con As New SqlConnection(ModCS.cs)
            con.Open()
            Using cmd As New SqlCommand("INSERT INTO dbo.LocalSmsOutbox(PhoneNumber,MessageText,CustomerCode,CustomerName,InvoiceNo,RequestedBy,Status,SimSlot,TargetDeviceId) VALUES(@Phone,@Message,@Code,@Name,@Invoice,@By,N'Pending',@Sim,@Device); SELECT CAST(SCOPE_IDENTITY() AS INT);", con)
                cmd.Parameters.AddWithValue("@Phone", If(phone, "").Trim())
                cmd.Parameters.AddWithValue("@Message", If(message, "").Trim())
                cmd.Parameters.AddWithValue("@Code", If(customerCode, "").Trim())
                cmd.Parameters.AddWithValue("@Name", If(customerName, "").Trim())
                cmd.Parameters.AddWithValue("@Invoice", If(invoiceNo, "").Trim())
                cmd.Parameters.AddWithValue("@By", FinanceRuntimeContext.LoggedInUserId())
                cmd.Parameters.AddWithValue("@Sim", simSlot)
                cmd.Parameters.AddWithValue("@Device", If(deviceId, CObj(DBNull.Value)))
                Return Convert.ToInt32(cmd.ExecuteScalar())
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Hands the asking phone the oldest pending message meant for it or for no phone, marked as
    ''' being sent, as JSON {"ok":true,"id":…,"phone":…,"message":…,"simSlot":…}; id 0 when there is
    ''' none or SMS is turned off in the settings.
    ''' </summary>
    Public Function TakeNextSmsJson(deviceId As String) As String
        Dim none As String = "{""ok"":true,""id"":0}"
        If AppRuntimeSettings.GetIntegerSetting("SMS", "Enabled", 1) <> 1 Then Return none
        EnsureSchema()
        Using con As New SqlConnection(ModCS.cs)
            con.Open()
            ' Another listener may claim the same row first; the update then changes nothing and
            ' the next row is tried.
            Do
                Dim row As New DataTable()
                Using da As New SqlDataAdapter("SELECT TOP 1 ID,PhoneNumber,MessageText,SimSlot FROM dbo.LocalSmsOutbox WHERE Status=N'Pending' AND (TargetDeviceId=@Device OR TargetDeviceId IS NULL) ORDER BY ID", con)
                    da.SelectCommand.Parameters.AddWithValue("@Device", If(deviceId, ""))
                    da.Fill(row)
                End Using
                If row.Rows.Count = 0 Then Return none
                Dim sms As DataRow = row.Rows(0)
                Using cmd As New SqlCommand("UPDATE dbo.LocalSmsOutbox SET Status=N'Processing',AttemptCount=AttemptCount+1,LastAttemptAt=GETDATE(),TargetDeviceId=NULLIF(@Device,N'') WHERE ID=@ID AND Status=N'Pending'", con)
                    cmd.Parameters.AddWithValue("@ID", sms("ID"))
                    cmd.Parameters.AddWithValue("@Device", If(deviceId, ""))
                    If cmd.ExecuteNonQuery() = 1 Then
                        Return New JObject From {{"ok", True}, {"id", CInt(sms("ID"))}, {"phone", CStr(sms("PhoneNumber"))},
                                                 {"message", CStr(sms("MessageText"))}, {"simSlot", CInt(sms("SimSlot"))}}.ToString(Formatting.None)
                    End If
                End Using
            Loop
        End Using
    End Function

    ''' <summary>Records what the phone reported for a message: sent, or failed with its error.</summary>
    Public Sub CompleteSms(smsId As Integer, sent As Boolean, errorText As String)
        Using con As New SqlConnection(ModCS.cs)
            con.Open()
            Using cmd As New SqlCommand("UPDATE dbo.LocalSmsOutbox SET Status=CASE WHEN @Sent=1 THEN N'Sent' ELSE N'Failed' END,SentAt=CASE WHEN @Sent=1 THEN GETDATE() ELSE NULL END,ErrorText=CASE WHEN @Sent=1 THEN NULL ELSE @Error END WHERE ID=@ID", con)
                cmd.Parameters.AddWithValue("@ID", smsId)
                cmd.Parameters.AddWithValue("@Sent", sent)
                cmd.Parameters.AddWithValue("@Error", Left(If(errorText, ""), 1000))
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>Puts a message back in the queue for its phone to send again.</summary>
    Public Sub RetrySms(outboxId As Integer)
        Using con As New SqlConnection(ModCS.cs)
            con.Open()
            Using cmd As New SqlCommand("UPDATE dbo.LocalSmsOutbox SET Status=N'Pending',SentAt=NULL,ErrorText=NULL WHERE ID=@ID", con)
                cmd.Parameters.AddWithValue("@ID", outboxId)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

End Module
