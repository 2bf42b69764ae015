' The HTTPS side of the web-service stand-ins (this ERP cloud platform, and the drug catalogue and
' the marketplace, whose projects compile this file too): a self-signed certificate for a host
' name, made at start and written as PEM for the machine to trust, and one request per TLS
' connection, read whole (its head, then its body by Content-Length) and answered with JSON.
Imports System.IO
Imports System.Net.Security
Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Text

Public Module TlsJsonServer
    ''' <summary>A certificate for hostName (CN and SAN), its PEM written to pemPath.</summary>
    Public Function MakeCertificate(hostName As String, pemPath As String) As X509Certificate2
        Using key = RSA.Create(2048)
            Dim request As New CertificateRequest("CN=" & hostName, key, HashAlgorithmName.SHA256, RSASignaturePadding.Pkcs1)
            Dim names As New SubjectAlternativeNameBuilder()
            names.AddDnsName(hostName)
            request.CertificateExtensions.Add(names.Build())
            Using made = request.CreateSelfSigned(DateTimeOffset.Now.AddDays(-1), DateTimeOffset.Now.AddYears(1))
                File.WriteAllText(pemPath, made.ExportCertificatePem())
                Return X509CertificateLoader.LoadPkcs12(made.Export(X509ContentType.Pfx), Nothing)
            End Using
        End Using
    End Function

    ''' <summary>Serves the listener's connections for ever, each on the thread pool. answer takes
    ''' the method, the request target (path and query), the headers and the body, and gives the
    ''' status and the JSON text of the reply.</summary>
    Public Sub Serve(listener As TcpListener, certificate As X509Certificate2, answer As Func(Of String, String, Dictionary(Of String, String), String, Tuple(Of Integer, String)))
        While True
            Dim client = listener.AcceptTcpClient()
            Threading.ThreadPool.QueueUserWorkItem(Sub() ServeOne(client, certificate, answer))
        End While
    End Sub

    Private Sub ServeOne(client As TcpClient, certificate As X509Certificate2, answer As Func(Of String, String, Dictionary(Of String, String), String, Tuple(Of Integer, String)))
        Using client
        Using tls As New SslStream(client.GetStream())
            Try
                tls.AuthenticateAsServer(certificate, False, System.Security.Authentication.SslProtocols.Tls12, False)
                Dim head = ReadHead(tls).Split(vbCrLf)
                Dim parts = head(0).Split(" "c)
                Dim headers As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                For Each line In head.Skip(1)
                    Dim colon = line.IndexOf(":"c)
                    If colon > 0 Then headers(line.Substring(0, colon).Trim()) = line.Substring(colon + 1).Trim()
                Next
                Dim length = If(headers.ContainsKey("Content-Length"), Integer.Parse(headers("Content-Length")), 0)
                Dim body(length - 1) As Byte, read = 0
                While read < length
                    Dim n = tls.Read(body, read, length - read)
                    If n <= 0 Then Exit While
                    read += n
                End While
                Dim reply = answer(parts(0), parts(1), headers, Encoding.UTF8.GetString(body))
                Dim payload = Encoding.UTF8.GetBytes(reply.Item2)
                Dim responseHead = Encoding.ASCII.GetBytes("HTTP/1.1 " & reply.Item1 & " " & If(reply.Item1 = 200, "OK", "Error") & vbCrLf &
                                                   "Content-Type: application/json; charset=utf-8" & vbCrLf & "Content-Length: " & payload.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
                tls.Write(responseHead)
                tls.Write(payload)
                tls.Flush()
            Catch ex As Exception
                Console.Error.WriteLine("request failed: " & ex.Message)
            End Try
        End Using
        End Using
    End Sub

    Private Function ReadHead(stream As Stream) As String
        Dim bytes As New List(Of Byte)
        Do
            Dim b = stream.ReadByte()
            If b < 0 Then Exit Do
            bytes.Add(CByte(b))
        Loop Until bytes.Count >= 4 AndAlso bytes(bytes.Count - 1) = 10 AndAlso bytes(bytes.Count - 2) = 13 AndAlso bytes(bytes.Count - 3) = 10
        Return Encoding.ASCII.GetString(bytes.ToArray()).TrimEnd()
    End Function
End Module
