' Lamma messaging service stand-in.
'
' The Lamma WhatsApp service cannot be had on this machine, so this small program answers, on
' loopback, the JSON calls the program's Lamma client (stubs/Lamma/LammaClient.vb) makes: trial
' accounts, channels and their linking (QR or pairing code), sending text, conversations and their
' messages, orders taken on WhatsApp with their confirmation and stages, and the catalogue and
' customer lists pushed by the pharmacy. It keeps everything in memory while it runs, so what was
' sent reads back as a conversation. The phone and the customers are outside it: the /device/...
' calls stand for the pharmacy's phone scanning a link code and for customers writing or ordering.
' It is a test and development aid only, not part of the shipped program.
'
'   dotnet stubs/LammaService/bin/Release/net10.0/LammaService.dll [--port 5077] [--key <apiKey>]
'
' The program's WhatsApp settings (send method Lamma) then take http://127.0.0.1:<port>/api as the
' API URL. --key opens an account with that key, as the service's dashboard would.
Imports System.Net
Imports System.Text
Imports System.Text.Json.Nodes

Module Program

    Private Class Channel
        Public Id, Name, Phone As String
        Public Status As String = "disconnected"
        Public QrToken As String = ""
        Public PairingCode As String = ""
        Public PairingPhone As String = ""
    End Class

    Private Class Message
        Public Id As String
        Public Inbound As Boolean
        Public Text As String
        Public At As Date
    End Class

    Private Class Conversation
        Public Id, ChannelId, Phone As String
        Public Name As String = ""
        Public ReadOnly Messages As New List(Of Message)
    End Class

    Private Class Account
        Public Key, WorkspaceId, Company, Email, Password As String
        Public TrialEndsAt As Date?
        Public ReadOnly Channels As New List(Of Channel)
        Public ReadOnly Conversations As New List(Of Conversation)
        Public ReadOnly Orders As New List(Of JsonObject)
        Public ReadOnly Catalog As New Dictionary(Of String, JsonNode)
        Public ReadOnly Customers As New Dictionary(Of String, JsonNode)
    End Class

    Private Class ServiceError
        Inherits Exception
        Public ReadOnly Status As Integer, Code As String
        Public Sub New(status As Integer, code As String, message As String)
            MyBase.New(message)
            Me.Status = status : Me.Code = code
        End Sub
    End Class

    Private ReadOnly Accounts As New List(Of Account)
    Private ReadOnly Gate As New Object()
    Private ReadOnly Rnd As New Random()
    Private _seq As Integer
    Private ReadOnly JsonOut As New System.Text.Json.JsonSerializerOptions With {.Encoder = System.Text.Encodings.Web.JavaScriptEncoder.UnsafeRelaxedJsonEscaping}

    Function Main(args As String()) As Integer
        Dim port = 5077
        For i = 0 To args.Length - 2
            If args(i) = "--port" Then port = CInt(args(i + 1))
            If args(i) = "--key" Then NewAccount(args(i + 1), "", "Lamma", "", Nothing)
        Next
        Dim listener As New HttpListener()
        listener.Prefixes.Add($"http://127.0.0.1:{port}/")
        listener.Start()
        Console.WriteLine($"Lamma stand-in listening on http://127.0.0.1:{port}/api")
        While True
            Dim ctx = listener.GetContext()
            Threading.ThreadPool.QueueUserWorkItem(Sub() Handle(ctx))
        End While
        Return 0
    End Function

    Private Function NextId(prefix As String) As String
        Return prefix & "-" & Threading.Interlocked.Increment(_seq).ToString()
    End Function

    Private Function Token(length As Integer) As String
        Const chars = "ABCDEFGHJKLMNPQRSTUVWXYZ23456789"
        Dim sb As New StringBuilder()
        SyncLock Rnd
            For i = 1 To length : sb.Append(chars(Rnd.Next(chars.Length))) : Next
        End SyncLock
        Return sb.ToString()
    End Function

    Private Function NewAccount(key As String, workspaceId As String, company As String, email As String, trialEndsAt As Date?) As Account
        Dim acc As New Account With {.Key = key, .WorkspaceId = workspaceId, .Company = company, .Email = email,
                                     .Password = Token(10), .TrialEndsAt = trialEndsAt}
        acc.Channels.Add(New Channel With {.Id = NextId("ch"), .Name = company, .Phone = ""})
        Accounts.Add(acc)
        Return acc
    End Function

    Private Function Digits(s As String) As String
        Return New String(If(s, "").Where(Function(c) Char.IsDigit(c)).ToArray())
    End Function

    Private Function Str(o As JsonNode, key As String) As String
        Dim v = If(o Is Nothing, Nothing, o(key))
        Return If(v Is Nothing, "", v.ToString()).Trim()
    End Function

    Private Function Stamp(d As Date) As String
        Return d.ToString("yyyy-MM-ddTHH:mm:ss.fff")
    End Function

    Private Sub Handle(ctx As HttpListenerContext)
        Dim status = 200
        Dim result As JsonNode
        Try
            Dim body As JsonNode = Nothing
            Using reader As New IO.StreamReader(ctx.Request.InputStream, Encoding.UTF8)
                Dim text = reader.ReadToEnd()
                If text.Trim() <> "" Then body = JsonNode.Parse(text)
            End Using
            Dim path = ctx.Request.Url.AbsolutePath.TrimEnd("/"c)
            If Not path.StartsWith("/api/") Then Throw New ServiceError(404, "NOT_FOUND", "No such call: " & path)
            Dim parts = path.Substring(5).Split("/"c).Select(Function(p) Uri.UnescapeDataString(p)).ToArray()
            Dim limit = If(Integer.TryParse(ctx.Request.QueryString("limit"), Nothing), CInt(ctx.Request.QueryString("limit")), 50)
            SyncLock Gate
                result = Route(ctx.Request.HttpMethod, parts, body, ctx.Request.Headers("X-API-Key"), ctx.Request.QueryString("status"), limit)
            End SyncLock
        Catch ex As ServiceError
            status = ex.Status
            result = New JsonObject From {{"code", ex.Code}, {"message", ex.Message}}
        Catch ex As Exception
            status = 400
            result = New JsonObject From {{"code", "BAD_REQUEST"}, {"message", ex.Message}}
        End Try
        Dim bytes = Encoding.UTF8.GetBytes(If(result Is Nothing, "{}", result.ToJsonString(JsonOut)))
        ctx.Response.StatusCode = status
        ctx.Response.ContentType = "application/json; charset=utf-8"
        ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
        ctx.Response.Close()
    End Sub

    Private Function Route(method As String, p As String(), body As JsonNode, apiKey As String, statusFilter As String, limit As Integer) As JsonNode
        ' Ids in the second segment become "*": "POST channels/ch-1/connect" is "POST channels/*/connect".
        Dim key = method & " " & String.Join("/", p.Select(Function(s, i) If(i = 1 AndAlso p(0) <> "device", "*", s)))
        Select Case key
            Case "POST trial" : Return StartTrial(body)
            Case "POST device/link" : Return LinkDevice(body)
            Case "POST device/inbound" : Return Inbound(body)
            Case "POST device/order" : Return TakeOrder(body)
        End Select

        Dim acc = Accounts.FirstOrDefault(Function(a) a.Key = If(apiKey, "").Trim() AndAlso a.Key <> "")
        If acc Is Nothing Then Throw New ServiceError(401, "UNAUTHORIZED", "مفتاح لمّة غير صحيح")
        If acc.TrialEndsAt.HasValue AndAlso acc.TrialEndsAt.Value < Date.Now Then Throw New ServiceError(402, "TRIAL_EXPIRED", "انتهت تجربة لمّة")
        Select Case key
            Case "GET channels"
                Return New JsonArray(acc.Channels.Select(Function(c) CType(New JsonObject From {
                    {"id", c.Id}, {"name", c.Name}, {"phone", c.Phone}, {"status", c.Status}}, JsonNode)).ToArray())
            Case "POST channels/*/connect" : Return Connect(FindChannel(acc, p(1)), Str(body, "phone"))
            Case "GET channels/*/link"
                Dim c = FindChannel(acc, p(1))
                Return New JsonObject From {{"status", c.Status}, {"qr", c.QrToken}, {"pairingCode", c.PairingCode}}
            Case "POST channels/*/messages"
                Dim c = FindChannel(acc, p(1))
                If c.Status <> "connected" Then Throw New ServiceError(409, "CHANNEL_DISCONNECTED", "رقم الواتساب على لمّة مش متصل")
                Dim phone = Digits(Str(body, "to"))
                If phone.Length < 10 OrElse phone.Length > 15 Then Throw New ServiceError(400, "INVALID_NUMBER", "رقم غير صالح: " & Str(body, "to"))
                Dim conv = Append(acc, c, phone, False, Str(body, "text"))
                Return New JsonObject From {{"id", conv.Messages.Last().Id}, {"conversationId", conv.Id}}
            Case "GET conversations"
                Return New JsonArray(acc.Conversations.OrderByDescending(Function(c) c.Messages.Last().At).Take(limit).
                    Select(Function(c) CType(New JsonObject From {{"id", c.Id}, {"phone", c.Phone}, {"name", c.Name},
                        {"preview", c.Messages.Last().Text}, {"lastMessageAt", Stamp(c.Messages.Last().At)}}, JsonNode)).ToArray())
            Case "GET conversations/*/messages"
                Dim conv = acc.Conversations.FirstOrDefault(Function(c) c.Id = p(1))
                If conv Is Nothing Then Throw New ServiceError(404, "NOT_FOUND", "المحادثة مش موجودة")
                Return New JsonArray(conv.Messages.Skip(Math.Max(0, conv.Messages.Count - limit)).
                    Select(Function(m) CType(New JsonObject From {{"id", m.Id}, {"direction", If(m.Inbound, "in", "out")},
                        {"text", m.Text}, {"timestamp", Stamp(m.At)}}, JsonNode)).ToArray())
            Case "GET orders"
                Return New JsonArray(acc.Orders.Where(Function(o) statusFilter = "" OrElse Str(o, "status") = statusFilter).
                    Select(Function(o) o.DeepClone()).ToArray())
            Case "POST orders/*/received", "POST orders/*/stage"
                Dim order = acc.Orders.FirstOrDefault(Function(o) Str(o, "id") = p(1))
                If order Is Nothing Then Throw New ServiceError(404, "NOT_FOUND", "الأوردر مش موجود")
                order("orderNo") = Str(body, "orderNo")
                If p(2) = "received" Then order("status") = "received" Else order("stage") = Str(body, "stage")
                Return order.DeepClone()
            Case "GET catalog" : Return New JsonArray(acc.Catalog.Values.Select(Function(v) v.DeepClone()).ToArray())
            Case "GET customers" : Return New JsonArray(acc.Customers.Values.Select(Function(v) v.DeepClone()).ToArray())
            Case "POST catalog" : Return Push(acc.Catalog, body)
            Case "POST customers" : Return Push(acc.Customers, body)
            Case "DELETE catalog" : acc.Catalog.Clear() : Return New JsonObject From {{"count", 0}}
            Case "DELETE customers" : acc.Customers.Clear() : Return New JsonObject From {{"count", 0}}
        End Select
        Throw New ServiceError(404, "NOT_FOUND", "No such call: " & method & " " & String.Join("/", p))
    End Function

    Private Function StartTrial(body As JsonNode) As JsonNode
        Dim workspace = Str(body, "workspaceId")
        If workspace = "" OrElse Str(body, "companyName") = "" OrElse Str(body, "phone") = "" Then
            Throw New ServiceError(400, "TRIAL_INCOMPLETE", "بيانات التجربة ناقصة")
        End If
        If Accounts.Any(Function(a) a.WorkspaceId = workspace) Then
            Throw New ServiceError(409, "TRIAL_BUSY", "الصيدلية دي اتعملها تجربة قبل كده")
        End If
        Dim email = Str(body, "email")
        If email = "" Then email = "trial-" & Token(6).ToLowerInvariant() & "@lamma.local"
        Dim acc = NewAccount("lk_" & Token(24), workspace, Str(body, "companyName"), email, Date.Now.AddDays(3))
        Return New JsonObject From {{"apiKey", acc.Key}, {"channelId", acc.Channels(0).Id}, {"dashboardEmail", email},
                                    {"dashboardPassword", acc.Password}, {"trialEndsAt", Stamp(acc.TrialEndsAt.Value)}}
    End Function

    Private Function FindChannel(acc As Account, id As String) As Channel
        Dim c = acc.Channels.FirstOrDefault(Function(x) x.Id = id)
        If c Is Nothing Then Throw New ServiceError(404, "NOT_FOUND", "القناة مش موجودة على الحساب")
        Return c
    End Function

    Private Function Connect(c As Channel, phone As String) As JsonNode
        c.Status = "linking"
        c.PairingPhone = Digits(phone)
        If c.PairingPhone = "" Then
            c.QrToken = "lamma-link:" & c.Id & ":" & Token(16) : c.PairingCode = ""
        Else
            c.PairingCode = Token(4) & "-" & Token(4) : c.QrToken = ""
        End If
        Return New JsonObject From {{"status", c.Status}}
    End Function

    ''' <summary>The phone scans the QR text or types the pairing code.</summary>
    Private Function LinkDevice(body As JsonNode) As JsonNode
        Dim code = Str(body, "code")
        Dim c = Accounts.SelectMany(Function(a) a.Channels).FirstOrDefault(Function(x) x.Status = "linking" AndAlso code <> "" AndAlso (x.QrToken = code OrElse x.PairingCode = code))
        If c Is Nothing Then Throw New ServiceError(404, "NOT_FOUND", "كود الربط غير صحيح أو انتهى")
        c.Phone = If(Digits(Str(body, "phone")) <> "", Digits(Str(body, "phone")), c.PairingPhone)
        c.Status = "connected" : c.QrToken = "" : c.PairingCode = ""
        Return New JsonObject From {{"channelId", c.Id}, {"status", c.Status}}
    End Function

    Private Function OwnerOf(channelId As String, ByRef c As Channel) As Account
        For Each a In Accounts
            c = a.Channels.FirstOrDefault(Function(x) x.Id = channelId)
            If c IsNot Nothing AndAlso c.Status = "connected" Then Return a
        Next
        Throw New ServiceError(404, "NOT_FOUND", "القناة مش موجودة أو مش متصلة")
    End Function

    Private Function Append(acc As Account, c As Channel, phone As String, inbound As Boolean, text As String, Optional name As String = "") As Conversation
        Dim conv = acc.Conversations.FirstOrDefault(Function(x) x.ChannelId = c.Id AndAlso x.Phone = phone)
        If conv Is Nothing Then
            conv = New Conversation With {.Id = NextId("conv"), .ChannelId = c.Id, .Phone = phone}
            acc.Conversations.Add(conv)
        End If
        If name <> "" Then conv.Name = name
        conv.Messages.Add(New Message With {.Id = NextId("msg"), .Inbound = inbound, .Text = text, .At = Date.Now})
        Return conv
    End Function

    ''' <summary>A customer writes to the pharmacy's number.</summary>
    Private Function Inbound(body As JsonNode) As JsonNode
        Dim c As Channel = Nothing
        Dim acc = OwnerOf(Str(body, "channelId"), c)
        Dim conv = Append(acc, c, Digits(Str(body, "phone")), True, Str(body, "text"), Str(body, "name"))
        Return New JsonObject From {{"conversationId", conv.Id}}
    End Function

    ''' <summary>A customer's order, as the assistant took it on WhatsApp.</summary>
    Private Function TakeOrder(body As JsonNode) As JsonNode
        Dim c As Channel = Nothing
        Dim acc = OwnerOf(Str(body, "channelId"), c)
        Dim items = TryCast(body("items"), JsonArray)
        If items Is Nothing OrElse items.Count = 0 Then Throw New ServiceError(400, "EMPTY_ORDER", "الأوردر من غير أصناف")
        Dim order As New JsonObject From {{"id", NextId("ord")}, {"status", "new"}, {"createdAt", Stamp(Date.Now)}, {"stage", ""}, {"orderNo", ""}}
        For Each key In {"phone", "contactName", "customerCode", "fulfillment", "address", "note"}
            order(key) = Str(body, key)
        Next
        order("items") = items.DeepClone()
        acc.Orders.Add(order)
        Return order.DeepClone()
    End Function

    Private Function Push(target As Dictionary(Of String, JsonNode), body As JsonNode) As JsonNode
        For Each item In If(TryCast(body("items"), JsonArray), New JsonArray())
            If Str(item, "id") = "" Then Throw New ServiceError(400, "BAD_ITEM", "عنصر من غير id")
            target(Str(item, "id")) = item.DeepClone()
        Next
        For Each id In If(TryCast(body("remove"), JsonArray), New JsonArray())
            target.Remove(id.ToString())
        Next
        Return New JsonObject From {{"count", target.Count}}
    End Function

End Module
