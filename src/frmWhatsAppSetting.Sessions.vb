' Loads the saved settings when the form opens, then either skips session handling, shows a
' direct-send status, or asks a remote WhatsApp session API for the session's status and details.
' The API helpers build their URLs from txtApiUrl with trailing slashes removed and get a fresh
' client from CreateApiClient for each call. Each helper throws with the response body when the
' HTTP status is not a success, so callers decide how errors are shown.
Imports System.Net.Http
Imports System.Runtime.InteropServices
Imports System.Windows.Forms.VisualStyles.VisualStyleElement

Partial Public Class frmWhatsAppSetting
    Inherits Form

    ''' <summary>
    ''' Settings are read from the INI file before the checks below, because those checks read the
    ''' values the settings put into the controls. Any exception, including one from an awaited
    ''' call, ends in the catch below and is shown in a message box.
    ''' </summary>
    Private Async Sub frmWhatsAppSetting_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        LayoutSendMethodRow()
        Try
            LoadSettingsFromIni()
            Await LoadLammaOnStartAsync()

            ' When IsLammaMode is true, loading stops here and no session request is made.
            If IsLammaMode() Then Return

            ' ✅ في وضع الإرسال المباشر — الجلسة مش مطلوبة
            If cmbSendMethod IsNot Nothing AndAlso cmbSendMethod.SelectedIndex = 1 Then
                lblStatus.Text = "Ready"
                ' Zero counts and empty strings are passed so the status area shows no session
                ' data.
                UpdateStatusOnForm("إرسال مباشر", "0", "0", "0", "", "")
                Return
            End If

            ' The session is refreshed only when all three fields are non-blank after trimming.
            ' Otherwise the form just shows Ready.
            If txtSessionId.Text.Trim() <> "" AndAlso txtApiUrl.Text.Trim() <> "" AndAlso txtApiKey.Text.Trim() <> "" Then
                Await RefreshSessionInfoAsync()
            Else
                lblStatus.Text = "Ready"
                UpdateStatusOnForm("Ready", "0", "0", "0", "", "")
            End If

        Catch ex As Exception
            lblStatus.Text = "Load failed"
            MessageBox.Show(ex.Message, "Load Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Async Function RefreshSessionInfoAsync() As Task
        Dim sessionStatus As String
        Dim sessionDetails As String

        If txtSessionId.Text.Trim() = "" Then Return

        ' A failed status request is not caught here. It reaches the load handler's catch, which
        ' shows "Load failed".
        sessionStatus = Await GetSessionStatusAsync(txtSessionId.Text.Trim())
        lblStatus.Text = "Status: " & sessionStatus

        ' If the details request or parsing fails, the status already fetched is still shown, with
        ' zero counts.
        Try
            sessionDetails = Await GetSessionDetailsAsync(txtSessionId.Text.Trim())
            FillSessionDetails(sessionDetails)
        Catch
            UpdateStatusOnForm(sessionStatus, "0", "0", "0", "", "")
        End Try
    End Function

    Private Async Function CreateSessionAsync() As Task(Of String)
        Using client = CreateApiClient()
            Dim apiUrl As String = txtApiUrl.Text.Trim().TrimEnd("/"c) & "/whatsapp-session/create"
            Dim requestBody As New StringContent("{}", System.Text.Encoding.UTF8, "application/json")
            Dim response = Await client.PostAsync(apiUrl, requestBody)
            Dim responseText As String = Await response.Content.ReadAsStringAsync()

            If Not response.IsSuccessStatusCode Then
                Throw New Exception("CreateSession Error: " & responseText)
            End If

            ' Three response shapes are accepted and tried in order: top-level sessionId, then
            ' data.sessionId, then data.id. For example, {"data":{"id":"abc"}} returns "abc".
            Dim json = Newtonsoft.Json.Linq.JObject.Parse(responseText)
            If json("sessionId") IsNot Nothing Then Return json("sessionId").ToString()
            If json("data") IsNot Nothing AndAlso json("data")("sessionId") IsNot Nothing Then Return json("data")("sessionId").ToString()
            If json("data") IsNot Nothing AndAlso json("data")("id") IsNot Nothing Then Return json("data")("id").ToString()
            Throw New Exception("sessionId not found in API response: " & responseText)
        End Using
    End Function

    Private Async Function GetSessionStatusAsync(sessionId As String) As Task(Of String)
        Using client = CreateApiClient()
            Dim apiUrl As String = txtApiUrl.Text.Trim().TrimEnd("/"c) & "/whatsapp-session/" & sessionId & "/status"
            Dim response = Await client.GetAsync(apiUrl)
            Dim responseText As String = Await response.Content.ReadAsStringAsync()

            If Not response.IsSuccessStatusCode Then
                Throw New Exception("Status Error: " & responseText)
            End If

            Dim statusJson = Newtonsoft.Json.Linq.JObject.Parse(responseText)
            If statusJson("status") IsNot Nothing Then Return statusJson("status").ToString()
            If statusJson("data") IsNot Nothing AndAlso statusJson("data")("status") IsNot Nothing Then Return statusJson("data")("status").ToString()
            ' With no recognised status field, the whole response body is returned, so the status
            ' label shows the raw JSON.
            Return responseText
        End Using
    End Function

    Private Async Function GetSessionDetailsAsync(sessionId As String) As Task(Of String)
        Using client = CreateApiClient()
            Dim apiUrl As String = txtApiUrl.Text.Trim().TrimEnd("/"c) & "/whatsapp-session/" & sessionId & "/details"
            Dim response = Await client.GetAsync(apiUrl)
            Dim responseText As String = Await response.Content.ReadAsStringAsync()

            If Not response.IsSuccessStatusCode Then
                Throw New Exception("Details Error: " & responseText)
            End If
            ' The raw JSON is returned unparsed, and FillSessionDetails reads it.
            Return responseText
        End Using
    End Function

    Private Async Function ReconnectSessionAsync(sessionId As String) As Task
        Using client = CreateApiClient()
            Dim apiUrl As String = txtApiUrl.Text.Trim().TrimEnd("/"c) & "/whatsapp-session/" & sessionId & "/reconnect"
            ' The reconnect request is a POST with no body, and a successful response body is
            ' ignored.
            Dim response = Await client.PostAsync(apiUrl, Nothing)
            Dim responseText As String = Await response.Content.ReadAsStringAsync()

            If Not response.IsSuccessStatusCode Then
                Throw New Exception("Reconnect Error: " & responseText)
            End If
        End Using
    End Function


End Class
