' Drives a WhatsApp session HTTP API whose base address is read from txtApiUrl, with trailing
' slashes removed. It fetches a pairing QR image, requests a pairing code, deletes a session,
' checks that a session is connected and sends a test message. Each request uses a new client from
' CreateApiClient. Any non-success status throws an exception that carries the response body, so
' callers must catch these failures. EnsureSessionConnectedAsync reads the status through
' GetSessionStatusAsync and attempts one reconnect.
Imports System.IO
Imports System.Net.Http
Imports System.Text
Imports System.Threading.Tasks
Imports Newtonsoft.Json.Linq

Partial Public Class frmWhatsAppSetting
    Inherits System.Windows.Forms.Form

    Private Async Function LoadQrImageAsync(sessionId As String) As Task
        Using http As HttpClient = CreateApiClient()
            Dim qrUrl As String = txtApiUrl.Text.Trim().TrimEnd("/"c) &
                              "/whatsapp-session/" & sessionId & "/qr?output=image"

            Dim response = Await http.GetAsync(qrUrl)

            If Not response.IsSuccessStatusCode Then
                Dim err = Await response.Content.ReadAsStringAsync()
                Throw New Exception("QR Error: " & err)
            End If

            ' 🔥 لو صورة QR
            Dim imageBytes = Await response.Content.ReadAsByteArrayAsync()

            Using ms As New MemoryStream(imageBytes)
                Using img As Image = Image.FromStream(ms)
                    ' GDI+ needs the source stream for the image's whole life, so the image is
                    ' copied into a new Bitmap before the stream and the temporary image are
                    ' disposed.
                    picQr.Image = New Bitmap(img)
                End Using
            End Using
        End Using
    End Function

    Private Async Function GetPairingCodeAsync(sessionId As String, mobileNo As String) As Task(Of String)
        Using http As HttpClient = CreateApiClient()
            Dim pairingUrl As String = txtApiUrl.Text.Trim().TrimEnd("/"c) &
                                   "/whatsapp-session/" & sessionId & "/pairing-code"

            ' Sends a body of the form {"phoneNumber":"<mobileNo>"} with the number inserted
            ' exactly as given.
            Dim body As String = $"{{""phoneNumber"":""{mobileNo}""}}"

            Dim response = Await http.PostAsync(pairingUrl, New StringContent(body, Encoding.UTF8, "application/json"))
            Dim responseText As String = Await response.Content.ReadAsStringAsync()

            If Not response.IsSuccessStatusCode Then
                Throw New Exception("PairingCode Error: " & responseText)
            End If

            Dim json = JObject.Parse(responseText)

            ' Three response shapes are tried in order: a top-level pairingCode, then
            ' data.pairingCode, then code.
            If json("pairingCode") IsNot Nothing Then
                Return json("pairingCode").ToString()
            ElseIf json("data") IsNot Nothing AndAlso json("data")("pairingCode") IsNot Nothing Then
                Return json("data")("pairingCode").ToString()
            ElseIf json("code") IsNot Nothing Then
                Return json("code").ToString()
            End If

            ' If none of these keys exist, the raw response text is returned as the code.
            Return responseText
        End Using
    End Function


    Private Async Function DeleteSessionAsync(sessionId As String) As Task
        Using http As HttpClient = CreateApiClient()
            Dim deleteUrl As String = txtApiUrl.Text.Trim().TrimEnd("/"c) & "/whatsapp-session/" & sessionId
            Dim response = Await http.DeleteAsync(deleteUrl)
            Dim responseText As String = Await response.Content.ReadAsStringAsync()

            If Not response.IsSuccessStatusCode Then
                Throw New Exception("Delete Error: " & responseText)
            End If
        End Using
    End Function

    Private Async Function EnsureSessionConnectedAsync() As Task
        Dim currentStatus = Await GetSessionStatusAsync(txtSessionId.Text.Trim())
        Dim normalized = currentStatus.ToLower()

        ' Status matching ignores case because the status text is lowercased, and the "reconnect"
        ' check also matches "reconnecting". The Arabic term is matched as it appears.
        If normalized.Contains("disconnect") OrElse normalized.Contains("reconnect") OrElse normalized.Contains("not connected") OrElse normalized.Contains("مفصول") Then
            lblStatus.Text = "Reconnecting..."
            Await ReconnectSessionAsync(txtSessionId.Text.Trim())
            ' Only one reconnect attempt is made, and the status is read again after a fixed 2000
            ' ms wait.
            Await Task.Delay(2000)
            currentStatus = Await GetSessionStatusAsync(txtSessionId.Text.Trim())
            normalized = currentStatus.ToLower()
        End If

        If normalized.Contains("disconnect") OrElse normalized.Contains("reconnect") OrElse normalized.Contains("not connected") OrElse normalized.Contains("مفصول") Then
            ' Still disconnected after the retry, so the Arabic message tells the user to run
            ' GetQr or PairingCode and try again.
            Throw New Exception("السيشن مازالت غير متصلة. اعمل GetQr أو PairingCode ثم جرّب مرة أخرى.")
        End If
    End Function

    Private Async Function SendTestMessageAsync() As Task(Of String)
        Using http As HttpClient = CreateApiClient()
            Dim sendUrl As String = txtApiUrl.Text.Trim().TrimEnd("/"c) & "/messages/send"
            ' The timestamp down to the second gives each test message a different text.
            Dim testMessage As String = "رسالة تجريبية من البرنامج - " & DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss")
            ' Only double quotes in the message are escaped. The mobile number and session ID are
            ' inserted as typed.
            Dim sendBody As String = $"{{""recipients"":""{txtMobileNo.Text.Trim()}"",""message"":""{testMessage.Replace("""", "\""")}"",""contentType"":""string"",""sessionId"":""{txtSessionId.Text.Trim()}"",""no_duplication"":false}}"
            Dim response = Await http.PostAsync(sendUrl, New StringContent(sendBody, Encoding.UTF8, "application/json"))
            Dim responseText As String = Await response.Content.ReadAsStringAsync()

            ' A 504 is checked before the success test, so it returns the marker string
            ' "PENDING_504" instead of throwing.
            If response.StatusCode = Net.HttpStatusCode.GatewayTimeout Then
                Return "PENDING_504"
            End If

            If Not response.IsSuccessStatusCode Then
                Throw New Exception("Send Message Error: " & responseText)
            End If

            ' An empty body is returned unchanged. A "status" of "fail", in any letter case,
            ' throws even on a 2xx response.
            If Not String.IsNullOrWhiteSpace(responseText) Then
                Dim sentResponse = JObject.Parse(responseText)
                If sentResponse("status") IsNot Nothing AndAlso sentResponse("status").ToString().ToLower() = "fail" Then
                    Throw New Exception("Send Message Error: " & responseText)
                End If
            End If

            Return responseText
        End Using
    End Function

End Class
