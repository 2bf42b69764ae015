Imports System.IO
Imports System.Net
Imports System.Net.Security
Imports System.Net.Sockets
Imports System.Security.Cryptography.X509Certificates
Imports System.Text

''' <summary>
''' Test-only stand-in for a service whose address the program fixes in its code: a loopback HTTP
''' proxy that takes the client's CONNECT, ends TLS with a throwaway certificate (trusted in the
''' test run's own HOME), records each request and lets the test answer it. While it lives it is
''' the process's https proxy.
''' </summary>
Friend NotInheritable Class HttpsInterceptor
    Implements IDisposable

    Friend Class Captured
        Public Host As String = ""
        Public Method As String = ""
        Public PathAndQuery As String = ""
        Public Headers As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Public Body As String = ""
    End Class

    Public ReadOnly Requests As New List(Of Captured)
    Private ReadOnly respond As Func(Of Captured, Tuple(Of Integer, String))
    Private ReadOnly listener As New TcpListener(IPAddress.Loopback, 0)
    Private ReadOnly certificate As X509Certificate2

    Public Sub New(respond As Func(Of Captured, Tuple(Of Integer, String)))
        Me.respond = respond
        certificate = MakeCertificate()
        listener.Start()
        Dim t As New Threading.Thread(AddressOf Serve) With {.IsBackground = True}
        t.Start()
        Environment.SetEnvironmentVariable("https_proxy", "http://127.0.0.1:" & CType(listener.LocalEndpoint, IPEndPoint).Port)
    End Sub

    Private Shared Function MakeCertificate() As X509Certificate2
        Dim folder = Path.Combine(Path.GetTempPath(), "interceptor-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Dim run = Sub(args As String)
                      Using p = Process.Start(New ProcessStartInfo("openssl", args) With {.WorkingDirectory = folder, .UseShellExecute = False, .RedirectStandardError = True})
                          p.StandardError.ReadToEnd()
                          p.WaitForExit()
                      End Using
                  End Sub
        run("req -x509 -newkey rsa:2048 -nodes -keyout k.pem -out c.pem -days 1 -subj /CN=interceptor -addext subjectAltName=DNS:drugs.catalog.example,DNS:marketplace.aumet.com,DNS:erp.cloud.example")
        ' The test run has its own HOME, so trusting the certificate there touches nothing else.
        Dim trust = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), ".mono", "new-certs", "Trust")
        Directory.CreateDirectory(trust)
        run("x509 -hash -noout -in c.pem -out hash.txt")
        File.Copy(Path.Combine(folder, "c.pem"), Path.Combine(trust, File.ReadAllText(Path.Combine(folder, "hash.txt")).Trim() & ".0"), True)
        run("pkcs12 -export -inkey k.pem -in c.pem -out c.pfx -passout pass:x -certpbe PBE-SHA1-3DES -keypbe PBE-SHA1-3DES -macalg sha1")
        Return New X509Certificate2(File.ReadAllBytes(Path.Combine(folder, "c.pfx")), "x")
    End Function

    Private Sub Serve()
        While True
            Dim client As TcpClient
            Try
                client = listener.AcceptTcpClient()
            Catch
                Return
            End Try
            Threading.ThreadPool.QueueUserWorkItem(Sub() Handle(client))
        End While
    End Sub

    Private Sub Handle(client As TcpClient)
        Using client
            Try
                Dim raw = client.GetStream()
                Dim connect = ReadHead(raw)
                Dim host = connect.Split(" "c)(1)
                Dim hello = Encoding.ASCII.GetBytes("HTTP/1.1 200 Connection established" & vbCrLf & vbCrLf)
                raw.Write(hello, 0, hello.Length)
                Using tls As New SslStream(raw)
                    tls.AuthenticateAsServer(certificate, False, System.Security.Authentication.SslProtocols.Tls12, False)
                    Dim head = ReadHead(tls).Split({vbCrLf}, StringSplitOptions.None)
                    Dim request As New Captured With {.Host = host, .Method = head(0).Split(" "c)(0), .PathAndQuery = head(0).Split(" "c)(1)}
                    For Each line In head.Skip(1)
                        Dim colon = line.IndexOf(":"c)
                        If colon > 0 Then request.Headers(line.Substring(0, colon).Trim()) = line.Substring(colon + 1).Trim()
                    Next
                    Dim length = If(request.Headers.ContainsKey("Content-Length"), CInt(request.Headers("Content-Length")), 0)
                    Dim body(length - 1) As Byte, read = 0
                    While read < length
                        read += tls.Read(body, read, length - read)
                    End While
                    request.Body = Encoding.UTF8.GetString(body)
                    SyncLock Requests
                        Requests.Add(request)
                    End SyncLock
                    Dim answer = respond(request)
                    Dim payload = Encoding.UTF8.GetBytes(answer.Item2)
                    Dim reply = Encoding.ASCII.GetBytes("HTTP/1.1 " & answer.Item1 & " X" & vbCrLf & "Content-Type: application/json; charset=utf-8" & vbCrLf &
                                                       "Content-Length: " & payload.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
                    tls.Write(reply, 0, reply.Length)
                    tls.Write(payload, 0, payload.Length)
                    tls.Flush()
                End Using
            Catch
            End Try
        End Using
    End Sub

    ''' <summary>Reads up to the blank line that ends an HTTP head, one byte at a time.</summary>
    Private Shared Function ReadHead(stream As Stream) As String
        Dim bytes As New List(Of Byte)
        Do
            Dim b = stream.ReadByte()
            If b < 0 Then Exit Do
            bytes.Add(CByte(b))
        Loop Until bytes.Count >= 4 AndAlso bytes(bytes.Count - 1) = 10 AndAlso bytes(bytes.Count - 2) = 13 AndAlso bytes(bytes.Count - 3) = 10
        Return Encoding.ASCII.GetString(bytes.ToArray()).TrimEnd()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        listener.Stop()
        Environment.SetEnvironmentVariable("https_proxy", Nothing)
    End Sub
End Class
