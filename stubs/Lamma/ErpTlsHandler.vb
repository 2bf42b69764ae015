' Stand-in for ErpTlsHandler of the outside Codna.ErpTls library, which is not served. Its one
' caller (OfflineWebLink/ErpCloudTransport) hands it the ERP platform's HTTPS origin and uses it as
' the HttpMessageHandler of its client: TLS through the framework, no redirects, and no request to
' any other origin. Compiled into the program with the Lamma stand-in (stubs/Lamma).
Imports System.Net.Http
Imports System.Threading

Namespace Global.Codna.ErpTls

    Public Class ErpTlsHandler
        Inherits HttpClientHandler

        Private ReadOnly _origin As Uri

        Public Sub New(baseUrl As String)
            _origin = New Uri(baseUrl)
            AllowAutoRedirect = False
        End Sub

        Protected Overrides Function SendAsync(request As HttpRequestMessage, cancellationToken As CancellationToken) As Task(Of HttpResponseMessage)
            If Uri.Compare(request.RequestUri, _origin, UriComponents.SchemeAndServer, UriFormat.Unescaped, StringComparison.OrdinalIgnoreCase) <> 0 Then
                Throw New HttpRequestException("ERP request outside " & _origin.GetLeftPart(UriPartial.Authority))
            End If
            Return MyBase.SendAsync(request, cancellationToken)
        End Function
    End Class

End Namespace
