' Stand-in for the ERP cloud platform the cloud link (OfflineWebLink) sends a branch's data to, an
' online service that can't be had here. It answers, over HTTPS on loopback, the three calls of
' ErpCloudTransport: GET /api/v1/sync/status (who the branch key belongs to), POST
' /api/v1/sync/batches (stores each record when its version is newer than the stored one) and POST
' /api/v1/sync/heartbeat. Branch keys come from the JSON data file, and what arrives is kept there.
'
'   dotnet ErpCloudStandIn.dll --data erpcloud.json [--port 8443] [--cert-out erpcloud.pem]
'
' Its certificate (CN and SAN localhost) is made at start and written to --cert-out; the program's
' address is then https://localhost:<port>.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text.Json.Nodes

Module Program
    Private dataFile As String
    Private data As JsonObject
    Private ReadOnly gate As New Object

    Sub Main(args As String())
        Dim port = 8443
        Dim certOut = "erpcloud.pem"
        For i = 0 To args.Length - 2
            Select Case args(i)
                Case "--data" : dataFile = args(i + 1)
                Case "--port" : port = Integer.Parse(args(i + 1))
                Case "--cert-out" : certOut = args(i + 1)
            End Select
        Next
        If dataFile Is Nothing Then
            Console.Error.WriteLine("usage: ErpCloudStandIn --data erpcloud.json [--port 8443] [--cert-out erpcloud.pem]")
            Environment.Exit(2)
        End If
        data = JsonNode.Parse(File.ReadAllText(dataFile)).AsObject()
        If data("received") Is Nothing Then data("received") = New JsonObject()
        Dim certificate = TlsJsonServer.MakeCertificate("localhost", certOut)
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("ERP cloud stand-in listening on https://localhost:" & CType(listener.LocalEndpoint, IPEndPoint).Port & ", certificate in " & Path.GetFullPath(certOut))
        TlsJsonServer.Serve(listener, certificate,
              Function(method, target, headers, body)
                  Dim token = If(headers.ContainsKey("Authorization") AndAlso headers("Authorization").StartsWith("Bearer "), headers("Authorization").Substring(7).Trim(), "")
                  SyncLock gate
                      Dim answer = Reply(method, target, token, body)
                      Return Tuple.Create(answer.Item1, answer.Item2.ToJsonString())
                  End SyncLock
              End Function)
    End Sub

    ''' <summary>The reply to one call: 401 for an unknown key, 404 for an unknown path, 422 for a bad batch.</summary>
    Private Function Reply(method As String, path As String, token As String, body As String) As Tuple(Of Integer, JsonObject)
        Dim branch = data("branches").AsArray().OfType(Of JsonObject)().FirstOrDefault(Function(b) CStr(b("token")) = token)
        If branch Is Nothing Then Return Tuple.Create(401, New JsonObject From {{"ok", False}, {"error", "unknown branch key"}})
        Dim source = CStr(branch("source_identity"))
        Dim received = data("received").AsObject()
        If received(source) Is Nothing Then received(source) = New JsonObject From {{"records", New JsonObject()}}
        Dim store = received(source).AsObject()
        Select Case method & " " & path
            Case "GET /api/v1/sync/status"
                Return Tuple.Create(200, New JsonObject From {
                    {"ok", True}, {"protocol_version", 2}, {"source_identity", source},
                    {"pharmacy_name", CStr(branch("pharmacy_name"))}, {"branch_name", CStr(branch("branch_name"))},
                    {"purchase_orders_version", 2}, {"analytics_version", 2}, {"returns_version", 1}, {"reorder_version", 1}, {"item_sales_version", 1}})
            Case "POST /api/v1/sync/batches"
                Dim batch As JsonObject
                Try
                    batch = JsonNode.Parse(body).AsObject()
                Catch
                    Return Tuple.Create(422, New JsonObject From {{"ok", False}, {"error", "body is not JSON"}})
                End Try
                If batch("batch_id") Is Nothing OrElse batch("records") Is Nothing Then Return Tuple.Create(422, New JsonObject From {{"ok", False}, {"error", "batch_id and records are required"}})
                Dim applied = 0, ignored = 0
                Dim records = store("records").AsObject()
                For Each record In batch("records").AsArray().OfType(Of JsonObject)()
                    Dim key = CStr(record("entity")) & ":" & CStr(record("id"))
                    Dim version = CLng(record("version"))
                    If records(key) IsNot Nothing AndAlso CLng(records(key)("version")) >= version Then
                        ignored += 1
                        Continue For
                    End If
                    records(key) = record.DeepClone()
                    applied += 1
                Next
                Save()
                Return Tuple.Create(200, New JsonObject From {{"ok", True}, {"batch_id", CStr(batch("batch_id"))}, {"applied", applied}, {"ignored", ignored}})
            Case "POST /api/v1/sync/heartbeat"
                store("last_heartbeat_utc") = DateTime.UtcNow.ToString("o")
                Save()
                Return Tuple.Create(200, New JsonObject From {{"ok", True}})
        End Select
        Return Tuple.Create(404, New JsonObject From {{"ok", False}, {"error", "unknown path"}})
    End Function

    Private Sub Save()
        File.WriteAllText(dataFile, data.ToJsonString(New System.Text.Json.JsonSerializerOptions With {.WriteIndented = True, .Encoder = System.Text.Encodings.Web.JavaScriptEncoder.UnsafeRelaxedJsonEscaping}))
    End Sub
End Module
