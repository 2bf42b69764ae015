' Connects to an ERP sync web service. The constructor checks the base URL and a 64-character hex
' token once, then builds a single HttpClient that sends the token as a bearer header.
' StatusAsync, SendAsync and HeartbeatAsync each call one endpoint and pass the reply through
' ReadResponse. ReadResponse turns HTTP failures into InvalidOperationException and accepts only a
' JSON object whose "ok" is true. DescribeFailure turns any exception chain into a user message,
' and Dispose releases the shared client.
Imports System.Net
Imports System.Net.Http
Imports System.Text
Imports System.Net.Http.Headers
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports System.Text.RegularExpressions
Imports Codna.ErpTls
Imports Newtonsoft.Json.Linq

Namespace OfflineWebLink

    Public Class ErpCloudTransport
        Implements IDisposable

        ''' <summary>
        ''' Created once in the constructor and shared by all three request methods, so the bearer
        ''' header applies to every request; Dispose is its only release.
        ''' </summary>
        Private ReadOnly client As HttpClient
        ''' <summary>
        ''' Holds only the scheme, host and port with no trailing slash, so each endpoint path such
        ''' as "/api/v1/sync/status" can be appended directly.
        ''' </summary>
        Public ReadOnly BaseUrl As String

        Public Sub New(settings As ErpCloudSettings, Optional allowLocalTest As Boolean = False)
            Dim parsed As Uri = Nothing
            ' The URL must be absolute and use https; plain http is allowed only for a loopback
            ' host when allowLocalTest is set. It must also have a bare root path and no query,
            ' fragment or user info.
            If Not Uri.TryCreate(settings.BaseUrl.Trim(), UriKind.Absolute, parsed) _
               OrElse (parsed.Scheme <> "https" AndAlso Not (allowLocalTest AndAlso parsed.IsLoopback AndAlso parsed.Scheme = "http")) _
               OrElse parsed.AbsolutePath <> "/" OrElse parsed.Query <> "" OrElse parsed.Fragment <> "" _
               OrElse parsed.UserInfo <> "" Then
                Throw New InvalidOperationException("اكتب عنوان HTTPS للمنصة فقط، بدون مسار إضافي.")
            End If
            ' \A and \z anchor the whole string, so a trailing newline fails, unlike $. Uppercase
            ' hex is rejected.
            If Not Regex.IsMatch(settings.Token, "\A[a-f0-9]{64}\z") Then
                Throw New InvalidOperationException("مفتاح الفرع يجب أن يكون 64 حرفًا كما يظهر في إدارة الويب.")
            End If
            ' A valid input ending in "/" comes out without it, because only the authority part is
            ' kept.
            BaseUrl = parsed.GetLeftPart(UriPartial.Authority).TrimEnd("/"c)
            ' This is a process-wide setting, so it affects every ServicePointManager connection
            ' in the application, not only this client.
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
            Dim handler As HttpMessageHandler
            ' Https goes through ErpTlsHandler, built from BaseUrl. Plain http, reachable only in
            ' the loopback test case, uses the standard handler with redirects turned off.
            If parsed.Scheme = "https" Then
                handler = New ErpTlsHandler(BaseUrl)
            Else
                handler = New HttpClientHandler With {.AllowAutoRedirect = False}
            End If
            ' When the 45-second timeout runs out, HttpClient raises a TaskCanceledException,
            ' which DescribeFailure reports as a timeout or cancel.
            client = New HttpClient(handler) With {
                .Timeout = TimeSpan.FromSeconds(45)
            }
            client.DefaultRequestHeaders.Authorization = New AuthenticationHeaderValue("Bearer", settings.Token)
        End Sub

        ''' <summary>
        ''' Walks the exception and then each inner exception, outermost first; the first recognised
        ''' type decides the message. If none matches, the outer exception's own message is used
        ''' when it is an InvalidOperationException, which is how ReadResponse messages reach the
        ''' user. Otherwise the type names are joined, for example "HttpRequestException &gt;
        ''' IOException".
        ''' </summary>
        Public Shared Function DescribeFailure(ex As Exception) As String
            Dim current = ex
            Dim chain As New List(Of String)
            While current IsNot Nothing
                chain.Add(current.GetType().Name)
                Dim socketFailure = TryCast(current, System.Net.Sockets.SocketException)
                If socketFailure IsNot Nothing Then
                    Return "تعذر اتصال ERP بالشبكة. [ERP-TLS2: " & socketFailure.SocketErrorCode.ToString() & "]"
                End If
                Dim failure = TryCast(current, WebException)
                If failure IsNot Nothing Then
                    Select Case failure.Status
                        Case WebExceptionStatus.TrustFailure
                            Return "تعذر التحقق من شهادة منصة ERP. راجع تاريخ الجهاز وشهادات الثقة بويندوز. [ERP-W7: TrustFailure]"
                        Case WebExceptionStatus.SecureChannelFailure
                            Return "تعذر إنشاء اتصال TLS 1.2 بمنصة ERP. راجع تحديثات ويندوز وإعدادات الاتصال. [ERP-W7: SecureChannelFailure]"
                        Case WebExceptionStatus.NameResolutionFailure, WebExceptionStatus.ProxyNameResolutionFailure
                            Return "تعذر العثور على عنوان منصة ERP أو البروكسي. راجع الإنترنت وDNS. [ERP-W7: " & failure.Status.ToString() & "]"
                        Case Else
                            Return "تعذر الاتصال بمنصة ERP. [ERP-W7: " & failure.Status.ToString() & "]"
                    End Select
                End If
                ' Messages starting with "ERP certificate" are shown word for word; any other
                ' authentication failure gets the generic certificate or domain text.
                If TypeOf current Is System.Security.Authentication.AuthenticationException Then
                    If current.Message.StartsWith("ERP certificate", StringComparison.Ordinal) Then
                        Return "فشل التحقق من شهادة ERP: " & current.Message & " [ERP-TLS2]"
                    End If
                    Return "فشل التحقق من شهادة منصة ERP أو اسم النطاق. [ERP-W7: AuthenticationException]"
                End If
                ' TaskCanceledException derives from OperationCanceledException, so client
                ' timeouts land here as well as explicit cancellation.
                If TypeOf current Is OperationCanceledException Then Return "انتهت مهلة اتصال ERP أو أُلغيت العملية. [ERP-W7: Canceled]"
                Dim missingFile = TryCast(current, IO.FileNotFoundException)
                If missingFile IsNot Nothing Then
                    Return "ملف ناقص بجوار البرنامج: " & MissingFileName(missingFile.FileName, missingFile.Message) & ". انسخ Codna.ErpTls.dll و BouncyCastle.Cryptography.dll من نسخة البرنامج المحدثة إلى فولدر البرنامج على هذا الجهاز ثم أعد التشغيل. [ERP-TLS2: FileNotFound]"
                End If
                Dim loadFailure = TryCast(current, IO.FileLoadException)
                If loadFailure IsNot Nothing Then
                    Return "إصدار ملف غير مطابق بجوار البرنامج: " & MissingFileName(loadFailure.FileName, loadFailure.Message) & ". انسخ ملفات DLL من نفس نسخة البرنامج. [ERP-TLS2: FileLoad]"
                End If
                current = current.InnerException
            End While
            ' Only the outermost exception is checked here; an InvalidOperationException nested
            ' deeper falls through to the generic message.
            If TypeOf ex Is InvalidOperationException Then Return ex.Message
            Return "تعذر إكمال العملية. [ERP-TLS2: " & String.Join(" > ", chain) & "]"
        End Function

        ''' <summary>
        ''' Assembly load failures often carry a display name like "Name, Version=..., Culture=...",
        ''' and only the text before the first comma is kept. The message is used when FileName is
        ''' empty. A comma at index 0 leaves the string whole.
        ''' </summary>
        Private Shared Function MissingFileName(fileName As String, message As String) As String
            Dim name = If(fileName, "").Trim()
            If name = "" Then name = If(message, "").Trim()
            Dim comma = name.IndexOf(","c)
            If comma > 0 Then name = name.Substring(0, comma)
            Return name
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            client.Dispose()
        End Sub

        ''' <summary>
        ''' For a failed status, only 413 and 422 read the body; every failure throws. For a
        ''' successful status, the body must be at most 65536 characters of JSON with "ok" true.
        ''' </summary>
        Private Async Function ReadResponse(response As HttpResponseMessage) As Task(Of JObject)
            If Not response.IsSuccessStatusCode Then
                Dim status = CInt(response.StatusCode)
                Select Case status
                    Case 401, 403
                        Throw New InvalidOperationException("مفتاح الربط موقوف أو غير صحيح، أو الصيدلية غير مفعلة. التحديثات محفوظة محليًا.")
                    Case 409
                        Throw New InvalidOperationException("تعارض إصدار أو دفعة على الويب. لا تمسح قائمة الانتظار؛ راجع مسؤول النظام.")
                    Case 429
                        Throw New InvalidOperationException("الخدمة طلبت تقليل معدل الإرسال. ستُعاد المحاولة في الدورة القادمة.")
                    Case 413, 422
                        Dim reason As String = ""
                        Try
                            Dim rawReason = Await response.Content.ReadAsStringAsync().ConfigureAwait(False)
                            ' A body over 65536 characters is skipped. The reason comes only from
                            ' a string "error" property, trimmed and cut to 1000 characters.
                            If rawReason.Length <= 65536 Then
                                Dim parsedReason As JToken = JObject.Parse(rawReason)("error")
                                If parsedReason IsNot Nothing AndAlso parsedReason.Type = JTokenType.String Then
                                    reason = parsedReason.Value(Of String)().Trim()
                                    If reason.Length > 1000 Then reason = reason.Substring(0, 1000)
                                End If
                            End If
                        Catch
                            ' The user still gets the HTTP status; the batch remains queued either way.
                        End Try
                        Throw New InvalidOperationException("رفض الويب صيغة أو حجم الدفعة (" & CStr(status) & "). التحديثات محفوظة للمراجعة." & If(reason = "", "", vbCrLf & "سبب الرفض من الويب: " & reason))
                    Case Else
                        Throw New InvalidOperationException("تعذر الاتصال بخدمة الويب. HTTP " & CStr(status) & ". التحديثات محفوظة محليًا.")
                End Select
            End If
            Dim body = Await response.Content.ReadAsStringAsync().ConfigureAwait(False)
            ' The limit counts UTF-16 characters after the whole body is read, so it bounds
            ' parsing, not downloading.
            If body.Length > 65536 Then Throw New InvalidOperationException("استجابة غير متوقعة من الخدمة.")
            Dim value As JObject
            Try
                value = JObject.Parse(body)
            Catch
                Throw New InvalidOperationException("استجابة الخدمة ليست JSON. تحقق من عنوان المنصة.")
            End Try
            ' A missing "ok" reads as False, so a reply without it counts as a failure.
            If Not value.Value(Of Boolean)("ok") Then Throw New InvalidOperationException("الخدمة لم تؤكد نجاح العملية.")
            Return value
        End Function

        Public Async Function StatusAsync(cancel As Threading.CancellationToken) As Task(Of JObject)
            Dim value As JObject
            Using response = Await client.GetAsync(BaseUrl & "/api/v1/sync/status", cancel).ConfigureAwait(False)
                value = Await ReadResponse(response).ConfigureAwait(False)
                ' A missing protocol_version reads as 0, so older services, or those without
                ' source_identity, are rejected before any batch is sent.
                If value.Value(Of Integer)("protocol_version") < 2 OrElse String.IsNullOrEmpty(value.Value(Of String)("source_identity")) Then
                    Throw New InvalidOperationException("ارفع تحديث خدمة الويب 1.1 أولًا حتى يمكن التحقق من الصيدلية والفرع.")
                End If
            End Using
            Return value
        End Function

        Public Async Function SendAsync(body As String, batchId As String, count As Integer,
                                        cancel As Threading.CancellationToken) As Task
            Using content As New StringContent(body, Encoding.UTF8, "application/json")
                Using response = Await client.PostAsync(BaseUrl & "/api/v1/sync/batches", content, cancel).ConfigureAwait(False)
                    Dim ack = Await ReadResponse(response).ConfigureAwait(False)
                    ' The reply must echo batchId, and applied plus ignored must equal count. For
                    ' example, with count 50, 48 applied and 2 ignored passes, but 48 and 1 fails
                    ' and the batch stays queued.
                    If ack.Value(Of String)("batch_id") <> batchId OrElse
                       ack.Value(Of Integer)("applied") + ack.Value(Of Integer)("ignored") <> count Then
                        Throw New InvalidOperationException("إقرار الاستلام لا يطابق الدفعة. لم يتم حذفها من الانتظار.")
                    End If
                End Using
            End Using
        End Function

        Public Async Function HeartbeatAsync(cancel As Threading.CancellationToken) As Task
            ' The body is an empty JSON object; only success is checked and the parsed reply is
            ' discarded.
            Using content As New StringContent("{}", Encoding.UTF8, "application/json")
                Using response = Await client.PostAsync(BaseUrl & "/api/v1/sync/heartbeat", content, cancel).ConfigureAwait(False)
                    Await ReadResponse(response).ConfigureAwait(False)
                End Using
            End Using
        End Function
    End Class
End Namespace
