' Restricts licensing HTTP traffic to one HTTPS origin and decides whether to trust its server
' certificate. LicenseHttpHandler refuses requests to any other scheme, host or port, turns off
' redirects, and sends each server certificate to LicenseTlsValidation.Validate. Validate accepts
' a handshake with no errors. If the only error is a name mismatch, it still accepts when the
' chain is clean, the chain's leaf is the presented certificate, the validity period is current,
' and the certificate's single subject-alternative-name extension lists the expected IP address.
' MatchesIpAddress walks that extension's DER bytes, with ReadLength decoding each length. The
' handler writes each callback's outcome to a shared diagnostic string and clears it before every
' send.
Imports System.Security.Cryptography.X509Certificates

Friend NotInheritable Class LicenseTrust
    Friend Const PublicKeyXml As String = "<RSAKeyValue><Modulus>oRgMAQsLrdINvqubcJJdlYTg3jHlCUMEYPfYevHZHDeQAQgS9eP39EFhLp6XvK153R1Cg3eIxuTGrPhliZOWck+/KmtA4xtKaV7MRGlPiHqoc7G7KzLY+DDX8P8e/3bN5eEjLcTWvk+Cu9DFsvZ4n8GYyJuEHpiI/PPDUpvMk3mw7tZQk1FJMABUDJFDfjBO9+pySrhAP/ge8H8vSsiB2RtJ9sJbdaDMcjK5g7K6B5rUNaABECI+WEPo6gq5Oyr+ceGCim+NOK3QQzu/rgnCF1n46EiCppqnHcf7NmJvGaI0CwgQ3wsYpxaqfHtFunm5lubikR0vGoaNQO6nXvh42/PqxnlGnn+VtOZGHgsj9OD44e3oFkUD8xH8Xb4nSdw3dsXaynNor/N/BAm8RUHE+xIapquVVBy9Y4+j+4ORT8tpRaaO8rFAmhdP54nSKNVHUD6I2+MmBsIe8jqlXlAXIMFWRkbJQlb9J1pfnbbPLFmwrzwNufE0tzsop0BLg2N9</Modulus><Exponent>AQAB</Exponent></RSAKeyValue>"
    Friend Const ServerUrl As String = "https://203.0.113.10"
End Class

Public NotInheritable Class LicenseTlsValidation
    Public Shared Function Validate(certificate As X509Certificate, chain As X509Chain,
                                    errors As Net.Security.SslPolicyErrors,
                                    expectedHost As String) As Boolean
        If certificate Is Nothing Then Return False
        If errors = Net.Security.SslPolicyErrors.None Then Return True
        ' Only the single RemoteCertificateNameMismatch flag is tolerated; a combined value such
        ' as NameMismatch Or ChainErrors is not equal to it and is rejected.
        If errors <> Net.Security.SslPolicyErrors.RemoteCertificateNameMismatch OrElse chain Is Nothing Then Return False
        ' Any status flag other than NoError rejects, so the fallback still needs a chain the
        ' platform built without problems.
        For Each status As X509ChainStatus In chain.ChainStatus
            If status.Status <> X509ChainStatusFlags.NoError Then Return False
        Next

        Try
            Using presented As New X509Certificate2(certificate)
                ' Element 0 is the leaf, and matching its thumbprint ties the evaluated chain to
                ' the certificate actually presented.
                If chain.ChainElements.Count = 0 OrElse
                        Not String.Equals(chain.ChainElements(0).Certificate.Thumbprint, presented.Thumbprint, StringComparison.OrdinalIgnoreCase) Then
                    Return False
                End If
                If DateTime.UtcNow < presented.NotBefore.ToUniversalTime() OrElse
                        DateTime.UtcNow > presented.NotAfter.ToUniversalTime() Then
                    Return False
                End If

                ' Bind the validated certificate to the exact configured
                ' address, without accepting DNS names as a fallback.
                Dim sanExtensions As Integer = 0
                Dim sanExtension As X509Extension = Nothing
                For Each extension As X509Extension In presented.Extensions
                    ' This OID is subjectAltName, and counting the matches makes a certificate
                    ' carrying two such extensions fail below.
                    If extension.Oid.Value = "2.5.29.17" Then
                        sanExtensions += 1
                        sanExtension = extension
                    End If
                Next
                If sanExtensions <> 1 OrElse sanExtension Is Nothing Then Return False
                Return MatchesIpAddress(sanExtension.RawData, expectedHost)
            End Using
        Catch ex As System.Security.Cryptography.CryptographicException
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns true only when some iPAddress entry equals the parsed expected host, so a DNS-name
    ''' host always yields false.
    ''' </summary>
    Public Shared Function MatchesIpAddress(data As Byte(), expectedHost As String) As Boolean
        Dim expected As Net.IPAddress = Nothing
        If data Is Nothing OrElse Not Net.IPAddress.TryParse(expectedHost, expected) Then Return False
        Dim expectedBytes As Byte() = expected.GetAddressBytes()
        Dim offset As Integer = 0
        Dim size As Integer = 0
        ' The outer SEQUENCE (0x30) must cover exactly the remaining bytes, so trailing data
        ' rejects the whole extension.
        If data.Length < 2 OrElse data(offset) <> &H30 Then Return False
        offset += 1
        If Not ReadLength(data, offset, data.Length, size) OrElse size <> data.Length - offset Then Return False

        Dim found As Boolean = False
        While offset < data.Length
            Dim tag As Integer = data(offset) : offset += 1
            If Not ReadLength(data, offset, data.Length, size) Then Return False
            ' Tag 0x87 is context-specific [7], iPAddress; any other name type is skipped by its
            ' length. For 30 06 87 04 plus four bytes, the outer size 6 equals 8 minus 2, and
            ' those four bytes are compared with the expected address.
            If tag = &H87 Then
                If size <> 4 AndAlso size <> 16 Then Return False
                ' An IPv4 entry is never compared with an IPv6 expected address, because their
                ' lengths differ.
                If size = expectedBytes.Length Then
                    Dim sameAddress As Boolean = True
                    For i As Integer = 0 To size - 1
                        If data(offset + i) <> expectedBytes(i) Then sameAddress = False
                    Next
                    If sameAddress Then found = True
                End If
            End If
            ' ReadLength has already checked that size fits before data.Length, so offset cannot
            ' run past the end.
            offset += size
        End While
        Return found
    End Function

    Private Shared Function ReadLength(data As Byte(), ByRef offset As Integer,
                                       limit As Integer, ByRef size As Integer) As Boolean
        If offset >= limit Then Return False
        size = data(offset) : offset += 1
        ' In long form the low seven bits count the length octets; zero (indefinite), more than
        ' four, or a leading zero octet is rejected.
        If (size And &H80) <> 0 Then
            Dim octets As Integer = size And &H7F
            If octets = 0 OrElse octets > 4 OrElse octets > limit - offset OrElse data(offset) = 0 Then Return False
            Dim value As Long = 0
            For i As Integer = 1 To octets
                value = value * 256 + data(offset) : offset += 1
            Next
            ' A value under 128 belongs in short form, so 81 80 (128) passes and 81 7F fails.
            If value < 128 OrElse value > Int32.MaxValue Then Return False
            size = CInt(value)
        End If
        Return size <= limit - offset
    End Function
End Class

Public NotInheritable Class LicenseHttpHandler
    Inherits Net.Http.WebRequestHandler

    Private ReadOnly expected As Uri
    Public Shared LastTlsDiagnostic As String = "TLS callback not reached"

    Public Sub New(serverUrl As String)
        expected = New Uri(serverUrl)
        ' Credentials embedded in the URL are refused as well as non-HTTPS schemes.
        If expected.Scheme <> Uri.UriSchemeHttps OrElse expected.UserInfo <> "" Then
            Throw New ArgumentException("HTTPS origin required")
        End If
        ' With redirects off, a redirect cannot carry the request to a host that SendAsync has not
        ' checked.
        AllowAutoRedirect = False
        ServerCertificateValidationCallback = Function(sender, certificate, chain, errors)
                                                   Dim accepted As Boolean = LicenseTlsValidation.Validate(
                                                       certificate, chain, errors, expected.Host)
                                                   Dim senderType As String = If(sender Is Nothing, "null", sender.GetType().FullName)
                                                   ' The field is shared by every handler instance, so
                                                   ' it holds only the outcome of the most recent
                                                   ' callback.
                                                   LastTlsDiagnostic = "W7-3; TLS=" & errors.ToString() &
                                                       "; accepted=" & accepted.ToString() & "; sender=" & senderType
                                                   Return accepted
                                               End Function
    End Sub

    Protected Overrides Function SendAsync(request As Net.Http.HttpRequestMessage,
                                           cancellationToken As Threading.CancellationToken) As Threading.Tasks.Task(Of Net.Http.HttpResponseMessage)
        Dim target As Uri = If(request Is Nothing, Nothing, request.RequestUri)
        If target Is Nothing OrElse Not target.IsAbsoluteUri OrElse
                target.Scheme <> Uri.UriSchemeHttps OrElse target.UserInfo <> "" OrElse
                Not String.Equals(target.Host, expected.Host, StringComparison.OrdinalIgnoreCase) OrElse
                      target.Port <> expected.Port Then
            Throw New InvalidOperationException("Untrusted licensing destination")
        End If
        ' Clearing the diagnostic before sending keeps an earlier request's result from being read
        ' as this one's when the callback does not run.
        LastTlsDiagnostic = "W7-3; TLS callback not reached"
        Return MyBase.SendAsync(request, cancellationToken)
    End Function
End Class
