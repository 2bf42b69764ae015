' Stand-in for the Lamma WhatsApp messaging client of the outside Codna.ErpTls library, which is
' not served. Written from its callers in this program, with only the members they use: the
' pharmacy's Lamma link (key, channel, trial) is kept in dbo.WhatsAppConfig (row ID=1), and every
' other member is a JSON call to the configured BaseUrl (header X-API-Key). Compiled into the
' program through a Compile Include in src/SalesandInventorySystem.vbproj.
Imports System.Data.SqlClient
Imports System.Net.Http
Imports System.Text
Imports Newtonsoft.Json.Linq
Imports ZXing
Imports ZXing.QrCode

Namespace Global.Codna.ErpTls.Lamma

    Public Class LammaClient

        Public Const DefaultBaseUrl As String = "https://messaging.example/api"

        Private Shared ReadOnly Http As New HttpClient() With {.Timeout = TimeSpan.FromSeconds(40)}

        Public Class LammaConfig
            Public Property Enabled As Boolean
            Public Property BaseUrl As String = DefaultBaseUrl
            Public Property ApiKey As String = ""
            Public Property ChannelId As String = ""
            Public Property ChannelPhone As String = ""
            Public Property DashboardEmail As String = ""
            Public Property TrialEndsAt As Date?
            Public Property WorkspaceId As String = ""

            Public ReadOnly Property HasKey As Boolean
                Get
                    Return If(ApiKey, "").Trim() <> ""
                End Get
            End Property
        End Class

        Public Class LammaChannel
            Public Property Id As String = ""
            Public Property Name As String = ""
            Public Property Phone As String = ""
            Public Property Status As String = ""

            Public ReadOnly Property IsConnected As Boolean
                Get
                    Return String.Equals(Status, "connected", StringComparison.OrdinalIgnoreCase)
                End Get
            End Property
        End Class

        Public Class LammaMessage
            Public Property Inbound As Boolean
            Public Property Text As String = ""
            Public Property Timestamp As Date
        End Class

        Public Class LammaConversation
            Public Property Id As String = ""
            Public Property Phone As String = ""
            Public Property Name As String = ""
            Public Property Preview As String = ""
            Public Property LastMessageAt As Date
        End Class

        Public Class LammaLinkInfo
            Public Property Status As String = ""
            Public Property QrImage As Image
            Public Property PairingCode As String = ""
        End Class

        Public Class CompanyTrialData
            Public Property CompanyName As String = ""
            Public Property Phone As String = ""
            Public Property Email As String = ""
            Public Property Address As String = ""
        End Class

        Public Class LammaTrialResult
            Public Property DashboardEmail As String = ""
            Public Property DashboardPassword As String = ""
        End Class

        Public Class LammaException
            Inherits Exception

            Public ReadOnly Property Code As String
            Public ReadOnly Property StatusCode As Integer

            Public Sub New(message As String, code As String, statusCode As Integer)
                MyBase.New(message)
                Me.Code = If(code, "")
                Me.StatusCode = statusCode
            End Sub

            ''' <summary>The service has no such call (yet) or the account has no access to it.</summary>
            Public ReadOnly Property IsNotAvailableYet As Boolean
                Get
                    Return StatusCode = 404 OrElse StatusCode = 501 OrElse Code = "NOT_AVAILABLE_YET"
                End Get
            End Property
        End Class

#Region "Configuration (dbo.WhatsAppConfig)"

        Private Shared Function OpenConnection() As SqlConnection
            Dim cn As New SqlConnection(Sales_and_Inventory_System.OfflineWebLink.SqlAppLogin.WithAppLogin(Sales_and_Inventory_System.My.Settings.DBConnectionString))
            cn.Open()
            EnsureWhatsAppConfigTable(cn)
            Return cn
        End Function

        ''' <summary>Creates dbo.WhatsAppConfig and its single row (ID=1) with a new workspace id.</summary>
        Public Shared Sub EnsureWhatsAppConfigTable(cn As SqlConnection)
            Using cmd As New SqlCommand("
IF OBJECT_ID('dbo.WhatsAppConfig','U') IS NULL
CREATE TABLE dbo.WhatsAppConfig (
    ID INT NOT NULL PRIMARY KEY,
    WorkspaceId UNIQUEIDENTIFIER NOT NULL CONSTRAINT DF_WhatsAppConfig_WorkspaceId DEFAULT(NEWID()),
    Enabled BIT NOT NULL CONSTRAINT DF_WhatsAppConfig_Enabled DEFAULT(0),
    BaseUrl NVARCHAR(300) NULL,
    ApiKey NVARCHAR(200) NULL,
    ChannelId NVARCHAR(100) NULL,
    ChannelPhone NVARCHAR(30) NULL,
    DashboardEmail NVARCHAR(200) NULL,
    TrialEndsAt DATETIME NULL,
    UpdatedBy NVARCHAR(100) NULL,
    UpdatedAt DATETIME NULL);
IF NOT EXISTS (SELECT 1 FROM dbo.WhatsAppConfig WHERE ID = 1)
    INSERT dbo.WhatsAppConfig (ID) VALUES (1);", cn)
                cmd.ExecuteNonQuery()
            End Using
        End Sub

        Public Shared Function LoadConfig() As LammaConfig
            Using cn = OpenConnection()
                Using cmd As New SqlCommand("SELECT Enabled, ISNULL(BaseUrl,N''), ISNULL(ApiKey,N''), ISNULL(ChannelId,N''), ISNULL(ChannelPhone,N''), ISNULL(DashboardEmail,N''), TrialEndsAt, CAST(WorkspaceId AS NVARCHAR(40)) FROM dbo.WhatsAppConfig WHERE ID = 1", cn)
                    Using r = cmd.ExecuteReader()
                        Dim cfg As New LammaConfig()
                        If r.Read() Then
                            cfg.Enabled = Convert.ToBoolean(r(0))
                            If r.GetString(1).Trim() <> "" Then cfg.BaseUrl = r.GetString(1).Trim()
                            cfg.ApiKey = r.GetString(2)
                            cfg.ChannelId = r.GetString(3)
                            cfg.ChannelPhone = r.GetString(4)
                            cfg.DashboardEmail = r.GetString(5)
                            If Not r.IsDBNull(6) Then cfg.TrialEndsAt = Convert.ToDateTime(r(6))
                            cfg.WorkspaceId = Convert.ToString(r(7))
                        End If
                        Return cfg
                    End Using
                End Using
            End Using
        End Function

        ''' <summary>Nothing when the database cannot be read.</summary>
        Public Shared Function TryLoadConfig() As LammaConfig
            Try
                Return LoadConfig()
            Catch
                Return Nothing
            End Try
        End Function

        Public Shared Sub SaveConfig(cfg As LammaConfig, userName As String)
            Using cn = OpenConnection()
                Using cmd As New SqlCommand("UPDATE dbo.WhatsAppConfig SET Enabled=@E, BaseUrl=@U, ApiKey=@K, ChannelId=@C, ChannelPhone=@P, DashboardEmail=@M, TrialEndsAt=@T, UpdatedBy=@By, UpdatedAt=GETDATE() WHERE ID = 1", cn)
                    cmd.Parameters.AddWithValue("@E", cfg.Enabled)
                    cmd.Parameters.AddWithValue("@U", If(cfg.BaseUrl, "").Trim())
                    cmd.Parameters.AddWithValue("@K", If(cfg.ApiKey, "").Trim())
                    cmd.Parameters.AddWithValue("@C", If(cfg.ChannelId, ""))
                    cmd.Parameters.AddWithValue("@P", If(cfg.ChannelPhone, ""))
                    cmd.Parameters.AddWithValue("@M", If(cfg.DashboardEmail, ""))
                    cmd.Parameters.Add("@T", SqlDbType.DateTime).Value = If(cfg.TrialEndsAt.HasValue, CObj(cfg.TrialEndsAt.Value), DBNull.Value)
                    cmd.Parameters.AddWithValue("@By", If(userName, ""))
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        End Sub

        Private Const ClearLinkSql As String = "UPDATE dbo.WhatsAppConfig SET Enabled=0, ApiKey=NULL, ChannelId=NULL, ChannelPhone=NULL, DashboardEmail=NULL, TrialEndsAt=NULL, UpdatedAt=GETDATE() WHERE ID = 1"

        ''' <summary>Removes the key and channel from this database; the Lamma account itself stays.</summary>
        Public Shared Sub ClearLammaLink()
            Using cn = OpenConnection()
                Using cmd As New SqlCommand(ClearLinkSql, cn)
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        End Sub

        ''' <summary>Clears the link and gives the database a new workspace identity. True when a key was stored.</summary>
        Public Shared Function ResetForNewPharmacy(cn As SqlConnection) As Boolean
            EnsureWhatsAppConfigTable(cn)
            Dim hadKey As Boolean
            Using cmd As New SqlCommand("SELECT COUNT(1) FROM dbo.WhatsAppConfig WHERE ID = 1 AND LEN(ISNULL(ApiKey,N'')) > 0", cn)
                hadKey = Convert.ToInt32(cmd.ExecuteScalar()) > 0
            End Using
            Using cmd As New SqlCommand(ClearLinkSql & "; UPDATE dbo.WhatsAppConfig SET WorkspaceId = NEWID() WHERE ID = 1", cn)
                cmd.ExecuteNonQuery()
            End Using
            Return hadKey
        End Function

        Public Shared Function LoadCompanyTrialData() As CompanyTrialData
            Dim data As New CompanyTrialData()
            Using cn = OpenConnection()
                Using cmd As New SqlCommand("SELECT TOP 1 RTRIM(ISNULL(CompanyName,N'')), RTRIM(ISNULL(ContactNo,N'')), RTRIM(ISNULL(EmailID,N'')), RTRIM(ISNULL(Address,N'')) FROM dbo.Company ORDER BY ID", cn)
                    Using r = cmd.ExecuteReader()
                        If r.Read() Then
                            data.CompanyName = r.GetString(0).Trim()
                            data.Phone = r.GetString(1).Trim()
                            data.Email = r.GetString(2).Trim()
                            data.Address = r.GetString(3).Trim()
                        End If
                    End Using
                End Using
            End Using
            Return data
        End Function

#End Region

#Region "Service calls"

        Private Shared Async Function CallAsync(baseUrl As String, apiKey As String, method As HttpMethod, path As String, Optional body As JToken = Nothing) As Task(Of JToken)
            Dim url As String = If(baseUrl, "").Trim().TrimEnd("/"c) & path
            Using req As New HttpRequestMessage(method, url)
                req.Headers.Add("X-API-Key", If(apiKey, "").Trim())
                If body IsNot Nothing Then req.Content = New StringContent(body.ToString(Newtonsoft.Json.Formatting.None), Encoding.UTF8, "application/json")
                Dim text As String
                Dim status As Integer
                Try
                    Using resp = Await Http.SendAsync(req).ConfigureAwait(False)
                        text = Await resp.Content.ReadAsStringAsync().ConfigureAwait(False)
                        status = CInt(resp.StatusCode)
                    End Using
                Catch ex As Exception When TypeOf ex Is HttpRequestException OrElse TypeOf ex Is TaskCanceledException
                    Throw New LammaException("تعذر الاتصال بلمّة (" & url & "): " & ex.Message, "NETWORK", 0)
                End Try
                Dim json As JToken = Nothing
                If Not String.IsNullOrWhiteSpace(text) Then
                    Try
                        json = JToken.Parse(text)
                    Catch
                        json = Nothing
                    End Try
                End If
                If status < 200 OrElse status > 299 Then
                    Dim err = TryCast(json, JObject)
                    Dim code As String = If(err Is Nothing, "", CStr(err("code")))
                    Dim msg As String = If(err Is Nothing, "", CStr(err("message")))
                    If String.IsNullOrWhiteSpace(msg) Then msg = "لمّة ردت بخطأ " & status.ToString() & If(text <> "" AndAlso json Is Nothing, ": " & text, "")
                    Throw New LammaException(msg, code, status)
                End If
                Return json
            End Using
        End Function

        Private Shared Function ChannelPath(cfg As LammaConfig) As String
            If If(cfg.ChannelId, "").Trim() = "" Then Throw New LammaException("مفيش رقم (قناة) مربوط على لمّة.", "NO_CHANNEL", 0)
            Return "/channels/" & Uri.EscapeDataString(cfg.ChannelId.Trim())
        End Function

        Public Shared Async Function GetChannelsAsync(baseUrl As String, apiKey As String) As Task(Of List(Of LammaChannel))
            Dim arr = TryCast(Await CallAsync(baseUrl, apiKey, HttpMethod.Get, "/channels"), JArray)
            Dim list As New List(Of LammaChannel)()
            If arr Is Nothing Then Return list
            For Each c As JObject In arr.OfType(Of JObject)()
                list.Add(New LammaChannel With {.Id = CStr(c("id")), .Name = If(CStr(c("name")), ""),
                                                .Phone = If(CStr(c("phone")), ""), .Status = If(CStr(c("status")), "")})
            Next
            Return list
        End Function

        ''' <summary>The stored channel when the account still has it, else the first connected one, else the first.</summary>
        Public Shared Function PickChannel(list As List(Of LammaChannel), channelId As String) As LammaChannel
            If list Is Nothing OrElse list.Count = 0 Then Return Nothing
            Dim id As String = If(channelId, "").Trim()
            Return If(list.FirstOrDefault(Function(c) id <> "" AndAlso c.Id = id),
                   If(list.FirstOrDefault(Function(c) c.IsConnected), list(0)))
        End Function

        ''' <summary>Starts linking the channel: a QR code, or a pairing code for the given phone.</summary>
        Public Shared Async Function ConnectAsync(cfg As LammaConfig, pairingPhone As String) As Task
            Await CallAsync(cfg.BaseUrl, cfg.ApiKey, HttpMethod.Post, ChannelPath(cfg) & "/connect",
                            New JObject From {{"phone", If(pairingPhone, "").Trim()}})
        End Function

        Public Shared Async Function GetLinkAsync(cfg As LammaConfig) As Task(Of LammaLinkInfo)
            Dim o = TryCast(Await CallAsync(cfg.BaseUrl, cfg.ApiKey, HttpMethod.Get, ChannelPath(cfg) & "/link"), JObject)
            Dim info As New LammaLinkInfo()
            If o Is Nothing Then Return info
            info.Status = If(CStr(o("status")), "")
            info.PairingCode = If(CStr(o("pairingCode")), "")
            Dim qr As String = If(CStr(o("qr")), "")
            If qr <> "" Then
                Dim writer As New BarcodeWriter With {.Format = BarcodeFormat.QR_CODE,
                    .Options = New QrCodeEncodingOptions With {.Width = 260, .Height = 260, .Margin = 1}}
                info.QrImage = writer.Write(qr)
            End If
            Return info
        End Function

        Public Shared Async Function RequestTrialAsync(comp As CompanyTrialData, userName As String) As Task(Of LammaTrialResult)
            Dim cfg = LoadConfig()
            Dim o = TryCast(Await CallAsync(cfg.BaseUrl, "", HttpMethod.Post, "/trial", New JObject From {
                {"workspaceId", cfg.WorkspaceId}, {"companyName", comp.CompanyName}, {"phone", comp.Phone},
                {"email", comp.Email}, {"address", comp.Address}, {"requestedBy", If(userName, "")}}), JObject)
            If o Is Nothing OrElse CStr(o("apiKey")) = "" Then Throw New LammaException("لمّة ما رجعتش مفتاح للتجربة.", "TRIAL_FAILED", 0)
            cfg.ApiKey = CStr(o("apiKey"))
            cfg.ChannelId = If(CStr(o("channelId")), "")
            cfg.ChannelPhone = ""
            cfg.DashboardEmail = If(CStr(o("dashboardEmail")), "")
            cfg.TrialEndsAt = o.Value(Of Date?)("trialEndsAt")
            cfg.Enabled = True
            SaveConfig(cfg, userName)
            Return New LammaTrialResult With {.DashboardEmail = cfg.DashboardEmail, .DashboardPassword = If(CStr(o("dashboardPassword")), "")}
        End Function

        Public Shared Async Function SendTextAsync(cfg As LammaConfig, recipient As String, message As String) As Task(Of Boolean)
            Await SendTextGetConversationAsync(cfg, recipient, message)
            Return True
        End Function

        ''' <summary>Sends through the stored channel and returns the conversation the message went into.</summary>
        Public Shared Async Function SendTextGetConversationAsync(cfg As LammaConfig, recipient As String, message As String) As Task(Of String)
            Dim o = TryCast(Await CallAsync(cfg.BaseUrl, cfg.ApiKey, HttpMethod.Post, ChannelPath(cfg) & "/messages",
                                            New JObject From {{"to", If(recipient, "")}, {"text", If(message, "")}}), JObject)
            Return If(o Is Nothing, "", If(CStr(o("conversationId")), ""))
        End Function

        Public Shared Async Function GetConversationsAsync(cfg As LammaConfig, limit As Integer) As Task(Of List(Of LammaConversation))
            Dim arr = TryCast(Await CallAsync(cfg.BaseUrl, cfg.ApiKey, HttpMethod.Get, "/conversations?limit=" & limit.ToString()), JArray)
            Dim list As New List(Of LammaConversation)()
            If arr Is Nothing Then Return list
            For Each c As JObject In arr.OfType(Of JObject)()
                list.Add(New LammaConversation With {.Id = CStr(c("id")), .Phone = If(CStr(c("phone")), ""), .Name = If(CStr(c("name")), ""),
                                                     .Preview = If(CStr(c("preview")), ""), .LastMessageAt = c.Value(Of Date)("lastMessageAt")})
            Next
            Return list
        End Function

        ''' <summary>The last messages of a conversation, oldest first.</summary>
        Public Shared Async Function GetConversationMessagesAsync(cfg As LammaConfig, conversationId As String, limit As Integer) As Task(Of List(Of LammaMessage))
            Dim arr = TryCast(Await CallAsync(cfg.BaseUrl, cfg.ApiKey, HttpMethod.Get,
                                              "/conversations/" & Uri.EscapeDataString(If(conversationId, "")) & "/messages?limit=" & limit.ToString()), JArray)
            Dim list As New List(Of LammaMessage)()
            If arr Is Nothing Then Return list
            For Each m As JObject In arr.OfType(Of JObject)()
                list.Add(New LammaMessage With {.Inbound = String.Equals(CStr(m("direction")), "in", StringComparison.OrdinalIgnoreCase),
                                                .Text = If(CStr(m("text")), ""), .Timestamp = m.Value(Of Date)("timestamp")})
            Next
            Return list
        End Function

        ''' <summary>Orders taken on WhatsApp that this pharmacy has not confirmed yet.</summary>
        Public Shared Async Function GetNewOrdersAsync(cfg As LammaConfig) As Task(Of JArray)
            Return If(TryCast(Await CallAsync(cfg.BaseUrl, cfg.ApiKey, HttpMethod.Get, "/orders?status=new"), JArray), New JArray())
        End Function

        Public Shared Async Function MarkOrderReceivedAsync(cfg As LammaConfig, lammaOrderId As String, orderNo As String) As Task
            Await CallAsync(cfg.BaseUrl, cfg.ApiKey, HttpMethod.Post, "/orders/" & Uri.EscapeDataString(lammaOrderId) & "/received",
                            New JObject From {{"orderNo", orderNo}})
        End Function

        Public Shared Async Function PushStageAsync(cfg As LammaConfig, lammaOrderId As String, stage As String, orderNo As String) As Task
            Await CallAsync(cfg.BaseUrl, cfg.ApiKey, HttpMethod.Post, "/orders/" & Uri.EscapeDataString(lammaOrderId) & "/stage",
                            New JObject From {{"stage", stage}, {"orderNo", orderNo}})
        End Function

        ''' <summary>Adds or replaces items and removes the listed ids; either list may be Nothing.</summary>
        Public Shared Async Function PushCatalogAsync(cfg As LammaConfig, items As JArray, removeIds As JArray) As Task
            Await CallAsync(cfg.BaseUrl, cfg.ApiKey, HttpMethod.Post, "/catalog",
                            New JObject From {{"items", If(items, New JArray())}, {"remove", If(removeIds, New JArray())}})
        End Function

        Public Shared Async Function ClearCatalogAsync(cfg As LammaConfig) As Task
            Await CallAsync(cfg.BaseUrl, cfg.ApiKey, HttpMethod.Delete, "/catalog")
        End Function

        Public Shared Async Function PushCustomersAsync(cfg As LammaConfig, items As JArray, removeIds As JArray) As Task
            Await CallAsync(cfg.BaseUrl, cfg.ApiKey, HttpMethod.Post, "/customers",
                            New JObject From {{"items", If(items, New JArray())}, {"remove", If(removeIds, New JArray())}})
        End Function

        Public Shared Async Function ClearCustomersAsync(cfg As LammaConfig) As Task
            Await CallAsync(cfg.BaseUrl, cfg.ApiKey, HttpMethod.Delete, "/customers")
        End Function

#End Region

    End Class

End Namespace
