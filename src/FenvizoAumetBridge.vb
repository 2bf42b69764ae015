Imports System.Globalization
Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports System.Text
Imports System.Threading
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Public NotInheritable Class FenvizoAumetBridge

    Public Const Port As Integer = 47815
    Private Const AumetHandOffUrl As String = "https://marketplace.aumet.com/#fenvizo-pos"
    ''' <summary>
    ''' Caps the declared Content-Length; a larger value gets 413 before any body bytes are read.
    ''' </summary>
    Private Const MaxBodyBytes As Integer = 4 * 1024 * 1024

    ''' <summary>
    ''' Guards every shared field below, since the accept thread and the callers of the public
    ''' members both read and write them.
    ''' </summary>
    Private Shared ReadOnly SyncRoot As New Object
    Private Shared listener As TcpListener
    ''' <summary>
    ''' Serialized shortage list served on GET /fenvizo/shortages; while it is empty that route
    ''' serves an object with an empty items array.
    ''' </summary>
    Private Shared payloadJson As String = ""
    ''' <summary>
    ''' Replaced on each Publish and embedded in the payload; requests must echo it in
    ''' X-Fenvizo-Token. While it is empty, no request authenticates.
    ''' </summary>
    Private Shared sessionToken As String = ""
    ''' <summary>
    ''' Holds at most one command, with "{}" meaning none; QueueAddToCart overwrites it, and a
    ''' cart-status post with a matching commandId resets it.
    ''' </summary>
    Private Shared pendingCommandJson As String = "{}"
    ''' <summary>
    ''' Updated by shortage polls and authenticated requests; starting at MinValue keeps
    ''' IsToolConnected false until the first contact.
    ''' </summary>
    Private Shared lastContactUtc As Date = Date.MinValue
    Private Shared latestResults As JObject

    ''' <summary>
    ''' Raised on the background accept thread for posted data, and on the caller's thread for the
    ''' local publish methods, so UI handlers must marshal themselves.
    ''' </summary>
    Public Shared Event ResultsReceived(json As JObject)
    Public Shared Event CartStatusReceived(json As JObject)

    Private Sub New()
    End Sub

    ''' <summary>
    ''' True only if contact came within the last 10 seconds; a poll 7.5 s ago gives True, one 10 s
    ''' ago gives False.
    ''' </summary>
    Public Shared ReadOnly Property IsToolConnected As Boolean
        Get
            SyncLock SyncRoot
                Return (DateTime.UtcNow - lastContactUtc).TotalSeconds < 10
            End SyncLock
        End Get
    End Property

    Public Shared ReadOnly Property LastResults As JObject
        Get
            SyncLock SyncRoot
                Return latestResults
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' Feeds local results through the same store and event as posted ones; the event fires after
    ''' SyncRoot is released, so handlers never run while holding the lock.
    ''' </summary>
    Public Shared Sub PublishLocalResults(json As JObject)
        SyncLock SyncRoot
            latestResults = json
        End SyncLock
        RaiseEvent ResultsReceived(json)
    End Sub

    ''' <summary>
    ''' Only raises the event; unlike a posted cart status, it never clears the pending command.
    ''' </summary>
    Public Shared Sub PublishLocalCartStatus(json As JObject)
        RaiseEvent CartStatusReceived(json)
    End Sub

    Public Shared Sub ClearLocalResults()
        SyncLock SyncRoot
            latestResults = Nothing
        End SyncLock
    End Sub

    ''' <summary>
    ''' Builds a new payload with a new token, resets the command and results, then makes sure the
    ''' listener runs; if loading settings throws, pharmacyId is sent as 0.
    ''' </summary>
    Public Shared Sub Publish(products As List(Of AumetBulkOrderProductInfo))
        Dim pharmacyId As Integer = 0
        Try
            pharmacyId = AumetOnlineOrderService.LoadSettings().PharmacyId
        Catch
            pharmacyId = 0
        End Try

        ' Null text fields become "" and a missing cost becomes JSON null, so each item always
        ' carries all seven keys.
        Dim items As New List(Of Dictionary(Of String, Object))
        For Each p In products
            items.Add(New Dictionary(Of String, Object) From {
                {"code", If(p.ProductCode, "")},
                {"barcode", If(p.Barcode, "")},
                {"nameEn", If(p.ProductNameEn, "")},
                {"nameAr", If(p.ProductNameAr, "")},
                {"qty", p.RequiredQty},
                {"price", p.Price},
                {"cost", If(p.EstimatedUnitCost.HasValue, CType(p.EstimatedUnitCost.Value, Object), Nothing)}
            })
        Next

        ' The tool learns this token only by reading the shortages payload, which is why that
        ' route is served without authentication.
        Dim token = NewToken()
        Dim data As New Dictionary(Of String, Object) From {
            {"source", "TorreVel"},
            {"version", 2},
            {"createdAt", DateTime.UtcNow.ToString("o", CultureInfo.InvariantCulture)},
            {"pharmacyId", pharmacyId},
            {"token", token},
            {"items", items}
        }

        ' All four fields change under one lock, so a request never sees the new token paired with
        ' an old command or old results.
        SyncLock SyncRoot
            sessionToken = token
            payloadJson = JsonConvert.SerializeObject(data)
            pendingCommandJson = "{}"
            latestResults = Nothing
        End SyncLock

        ' The first call starts the listener; later calls find it set and return.
        EnsureListening()
    End Sub

    ''' <summary>
    ''' The returned id lets the caller match a later CartStatusReceived by its commandId; ToList
    ''' enumerates the codes once, at queue time.
    ''' </summary>
    Public Shared Function QueueAddToCart(codes As IEnumerable(Of String)) As String
        Dim id = "cmd-" & DateTime.UtcNow.Ticks.ToString(CultureInfo.InvariantCulture)
        Dim command As New Dictionary(Of String, Object) From {
            {"id", id},
            {"type", "addToCart"},
            {"codes", codes.ToList()}
        }
        SyncLock SyncRoot
            pendingCommandJson = JsonConvert.SerializeObject(command)
        End SyncLock
        Return id
    End Function

    ''' <summary>
    ''' Tries a named browser executable first; if starting it throws, the URL is opened through the
    ''' shell's default handler.
    ''' </summary>
    Public Shared Sub OpenTool()
        Try
            Process.Start(New ProcessStartInfo("msedge.exe", AumetHandOffUrl) With {.UseShellExecute = True})
        Catch
            Process.Start(New ProcessStartInfo(AumetHandOffUrl) With {.UseShellExecute = True})
        End Try
    End Sub

    ''' <summary>
    ''' 24 random bytes encode to exactly 32 Base64 characters with no padding; replacing + and /
    ''' gives a token that is safe in URLs and headers.
    ''' </summary>
    Private Shared Function NewToken() As String
        Dim bytes = New Byte(23) {}
        Using rng As RandomNumberGenerator = RandomNumberGenerator.Create()
            rng.GetBytes(bytes)
        End Using
        Return Convert.ToBase64String(bytes).Replace("+", "-").Replace("/", "_").TrimEnd("="c)
    End Function

    ''' <summary>
    ''' Checking listener under the lock lets only the first successful call start a thread; a bind
    ''' failure leaves listener Nothing, so a later Publish tries again.
    ''' </summary>
    Private Shared Sub EnsureListening()
        SyncLock SyncRoot
            If listener IsNot Nothing Then Return
            Try
                Dim l As New TcpListener(Net.IPAddress.Loopback, Port)
                l.Start()
                listener = l
            Catch ex As SocketException
                Throw New InvalidOperationException("المنفذ " & Port.ToString() & " مستخدم. لو البرنامج مفتوح مرتين اقفل النسخة التانية وحاول تاني.", ex)
            End Try
        End SyncLock

        ' A background thread does not keep the process alive after the UI closes.
        Dim t As New Thread(AddressOf AcceptLoop) With {
            .IsBackground = True,
            .Name = "FenvizoAumetBridge"
        }
        t.Start()
    End Sub

    ''' <summary>
    ''' Serves one connection at a time and closes each in Finally; a disposed listener ends the
    ''' loop, and any other error drops that client and keeps accepting.
    ''' </summary>
    Private Shared Sub AcceptLoop()
        While True
            Dim client As TcpClient = Nothing
            Try
                client = listener.AcceptTcpClient()
                HandleClient(client)
            Catch ex As ObjectDisposedException
                Return
            Catch
            Finally
                If client IsNot Nothing Then client.Close()
            End Try
        End While
    End Sub

    Private Shared Sub HandleClient(client As TcpClient)
        ' The 5-second timeouts stop a stalled client from holding the single accept loop; a
        ' timeout throws and is absorbed in AcceptLoop.
        client.ReceiveTimeout = 5000
        client.SendTimeout = 5000
        Dim stream = client.GetStream()

        Dim buffer As New List(Of Byte)()
        Dim chunk = New Byte(8191) {}
        Dim headerEnd = -1
        ' Reads until the blank line that ends the headers; the request is dropped if the peer
        ' closes first or 64 KiB arrive without that terminator.
        While headerEnd < 0
            Dim read = stream.Read(chunk, 0, chunk.Length)
            If read <= 0 Then Return
            buffer.AddRange(chunk.Take(read))
            headerEnd = IndexOfHeaderEnd(buffer)
            If buffer.Count > 65536 AndAlso headerEnd < 0 Then Return
        End While

        ' headerEnd points at the first CR of CRLFCRLF, so the header text excludes it and the
        ' body starts at headerEnd + 4.
        Dim headerText = Encoding.ASCII.GetString(buffer.ToArray(), 0, headerEnd)
        Dim lines = headerText.Split(New String() {vbCrLf}, StringSplitOptions.None)
        Dim requestLine = lines(0).Split(" "c)
        If requestLine.Length < 2 Then Return

        Dim httpMethod = requestLine(0)
        Dim target = requestLine(1)
        ' The query string is removed before routing, so /fenvizo/commands?x=1 matches
        ' /fenvizo/commands.
        Dim queryAt = target.IndexOf("?"c)
        If queryAt >= 0 Then target = target.Substring(0, queryAt)

        Dim headers As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For i = 1 To lines.Length - 1
            Dim colon = lines(i).IndexOf(":"c)
            If colon > 0 Then
                headers(lines(i).Substring(0, colon).Trim()) = lines(i).Substring(colon + 1).Trim()
            End If
        Next

        Dim host = If(headers.ContainsKey("Host"), headers("Host").ToLowerInvariant(), "")
        If host <> ("127.0.0.1:" & Port.ToString()) AndAlso host <> ("localhost:" & Port.ToString()) Then
            WriteResponse(stream, "403 Forbidden", "{}")
            Return
        End If

        Dim body = ""
        Dim length As Integer = 0
        ' A missing or unparsable Content-Length leaves length at 0, so the body stays "".
        If headers.ContainsKey("Content-Length") Then Integer.TryParse(headers("Content-Length"), length)
        If length > MaxBodyBytes Then
            WriteResponse(stream, "413 Payload Too Large", "{}")
            Return
        End If

        If length > 0 Then
            ' Body bytes already read with the headers are kept, and only the rest is read; if the
            ' peer closes early, the body stays short and will likely fail to parse.
            Dim raw As New List(Of Byte)(buffer.Skip(headerEnd + 4))
            While raw.Count < length
                Dim read = stream.Read(chunk, 0, Math.Min(chunk.Length, length - raw.Count))
                If read <= 0 Then Exit While
                raw.AddRange(chunk.Take(read))
            End While
            body = Encoding.UTF8.GetString(raw.ToArray())
        End If

        Dim authenticated As Boolean
        SyncLock SyncRoot
            ' Exact, case-sensitive match against the current token; a token from before the
            ' latest Publish fails.
            authenticated = sessionToken <> "" AndAlso
                            headers.ContainsKey("X-Fenvizo-Token") AndAlso
                            headers("X-Fenvizo-Token") = sessionToken
        End SyncLock

        ' Handled before the authentication check, and it still counts as contact for
        ' IsToolConnected.
        If httpMethod = "GET" AndAlso target = "/fenvizo/shortages" Then
            Dim shortagesJson As String
            SyncLock SyncRoot
                shortagesJson = If(payloadJson = "", "{""items"":[]}", payloadJson)
                lastContactUtc = DateTime.UtcNow
            End SyncLock
            WriteResponse(stream, "200 OK", shortagesJson)
            Return
        End If

        If Not authenticated Then
            WriteResponse(stream, "401 Unauthorized", "{}")
            Return
        End If

        SyncLock SyncRoot
            lastContactUtc = DateTime.UtcNow
        End SyncLock

        Select Case True
            Case httpMethod = "GET" AndAlso target = "/fenvizo/commands"
                Dim command As String
                SyncLock SyncRoot
                    command = pendingCommandJson
                End SyncLock
                WriteResponse(stream, "200 OK", command)

            Case httpMethod = "POST" AndAlso target = "/fenvizo/results"
                ' The reply is sent before parsing, so the client gets ok even for a body that
                ' does not parse, and such a body is ignored.
                WriteResponse(stream, "200 OK", "{""ok"":true}")
                Dim results = TryParse(body)
                If results IsNot Nothing Then
                    SyncLock SyncRoot
                        latestResults = results
                    End SyncLock
                    RaiseEvent ResultsReceived(results)
                End If

            Case httpMethod = "POST" AndAlso target = "/fenvizo/cart-status"
                WriteResponse(stream, "200 OK", "{""ok"":true}")
                Dim status = TryParse(body)
                If status IsNot Nothing Then
                    SyncLock SyncRoot
                        Dim pending = TryParse(pendingCommandJson)
                        ' Clears the command only when the ids match; with pending id "cmd-5" and
                        ' commandId "cmd-5" it becomes "{}", otherwise the next commands poll sees
                        ' it again.
                        If pending IsNot Nothing AndAlso pending.Value(Of String)("id") = status.Value(Of String)("commandId") Then
                            pendingCommandJson = "{}"
                        End If
                    End SyncLock
                    RaiseEvent CartStatusReceived(status)
                End If

            Case Else
                WriteResponse(stream, "404 Not Found", "{}")
        End Select
    End Sub

    ''' <summary>
    ''' Returns Nothing for any parse failure, including valid JSON that is not an object, such as
    ''' an array.
    ''' </summary>
    Private Shared Function TryParse(json As String) As JObject
        Try
            Return JObject.Parse(json)
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the index of the first CRLFCRLF or -1; the caller rescans the whole buffer after
    ''' each chunk.
    ''' </summary>
    Private Shared Function IndexOfHeaderEnd(data As List(Of Byte)) As Integer
        For i = 0 To data.Count - 4
            If data(i) = 13 AndAlso data(i + 1) = 10 AndAlso data(i + 2) = 13 AndAlso data(i + 3) = 10 Then
                Return i
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Content-Length counts UTF-8 bytes, not characters, so Arabic text in the body is sized
    ''' correctly; Connection: close matches one request per connection.
    ''' </summary>
    Private Shared Sub WriteResponse(stream As NetworkStream, status As String, body As String)
        Dim payload = Encoding.UTF8.GetBytes(body)
        Dim head = "HTTP/1.1 " & status & vbCrLf &
                   "Content-Type: application/json; charset=utf-8" & vbCrLf &
                   "Content-Length: " & payload.Length.ToString() & vbCrLf &
                   "Cache-Control: no-store" & vbCrLf &
                   "Connection: close" & vbCrLf & vbCrLf
        Dim headBytes = Encoding.ASCII.GetBytes(head)
        stream.Write(headBytes, 0, headBytes.Length)
        stream.Write(payload, 0, payload.Length)
        stream.Flush()
    End Sub

End Class
