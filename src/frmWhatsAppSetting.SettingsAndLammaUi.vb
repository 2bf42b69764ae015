' Adds a send-method selector (API, WhatsApp Desktop, Lamma) to the WhatsApp settings form.
' Switching modes relabels and re-enables the same controls instead of building a second layout.
' API and Desktop settings are kept in WhatsAppSettings.ini next to the executable and are read
' and written one key at a time. Lamma values come from LammaClient configuration, held in the
' shared _lammaConfig field. The combo's SelectedIndexChanged event drives UpdateSendMethodUi, and
' the first switch to Lamma records the original control texts so they can be restored when
' leaving. Session JSON is parsed by FillSessionDetails into the status labels through
' UpdateStatusOnForm.
Imports System.Data.SqlClient
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Net.Http
Imports System.Text
Imports System.IO

Partial Public Class frmWhatsAppSetting
    Inherits System.Windows.Forms.Form

    'at the start 
    Private ReadOnly iniPath As String = Path.Combine(Application.StartupPath, "WhatsAppSettings.ini")
    ''' <summary>
    ''' Position of the Lamma entry in cmbSendMethod. It must match the order the items are added in
    ''' InitializeSendMethodControls (0 API, 1 Desktop, 2 Lamma), because IsLammaMode and
    ''' LoadSettingsFromIni both rely on it.
    ''' </summary>
    Private Const LammaModeIndex As Integer = 2

    Public Sub New()
        InitializeComponent()
        ' Must run after InitializeComponent, because it moves designer-created labels and picQr
        ' and reads their positions.
        InitializeSendMethodControls()
    End Sub

    Private Sub InitializeSendMethodControls()
        ' The flag makes a repeated call do nothing, so the status rows are not shifted twice and
        ' the combo is not added twice.
        If _sendMethodControlsInitialized Then
            Return
        End If
        _sendMethodControlsInitialized = True

        lblSendMethod = New Label() With {
            .AutoSize = True,
            .Font = New Font("Segoe UI Semibold", 9.0!, FontStyle.Bold),
            .Location = New Point(8, 230),
            .Name = "lblSendMethod",
            .Size = New Size(96, 20),
            .Text = "طريقة الإرسال :"
        }

        cmbSendMethod = New ComboBox() With {
            .DropDownStyle = ComboBoxStyle.DropDownList,
            .Font = New Font("Segoe UI Semibold", 8.25!, FontStyle.Bold),
            .Location = New Point(96, 228),
            .Name = "cmbSendMethod",
            .Size = New Size(416, 27)
        }
        ' The order of these items fixes the indices used everywhere else: 0 is API, 1 is WhatsApp
        ' Desktop, 2 is Lamma.
        cmbSendMethod.Items.Add("API")
        cmbSendMethod.Items.Add("WhatsApp Desktop")
        cmbSendMethod.Items.Add("لمّة (Lamma)")
        ' The index is set before the handler is attached, so this first selection does not raise
        ' UpdateSendMethodUi. The explicit call at the end of this method covers it.
        cmbSendMethod.SelectedIndex = 0
        AddHandler cmbSendMethod.SelectedIndexChanged, AddressOf cmbSendMethod_SelectedIndexChanged

        Me.Controls.Add(lblSendMethod)
        Me.Controls.Add(cmbSendMethod)
        lblSendMethod.BringToFront()
        cmbSendMethod.BringToFront()

        'Init Stattus 
        Dim rowShift As Integer = 34
        ' Moves the existing status labels and the QR picture down by rowShift (34 px) to make
        ' room for the new row. The client height grows by the same 34 px so the bottom row is not
        ' clipped.
        lblConnStatus.Top += rowShift
        lblReadyStatus.Top += rowShift
        lblLastSend.Top += rowShift
        lblCreatedAt.Top += rowShift
        lblTotal.Top += rowShift
        lblSuccess.Top += rowShift
        lblFailed.Top += rowShift
        picQr.Top += rowShift
        Me.ClientSize = New Size(Me.ClientSize.Width, Me.ClientSize.Height + rowShift)

        UpdateSendMethodUi()
    End Sub


    'Reposition the Send-Method Row Next to API Url 
    Private Sub LayoutSendMethodRow()
        ' Called from the Shown event, once the designer layout has its final sizes. The combo
        ' then takes the URL box's font, left edge and width.
        If cmbSendMethod Is Nothing Then Return

        cmbSendMethod.Font = txtApiUrl.Font
        cmbSendMethod.FlatStyle = FlatStyle.System
        cmbSendMethod.IntegralHeight = False
        cmbSendMethod.DropDownHeight = 120

        cmbSendMethod.Left = txtApiUrl.Left
        cmbSendMethod.Width = txtApiUrl.Width
        cmbSendMethod.DropDownWidth = txtApiUrl.Width

        Dim gap = txtApiKey.Top - txtApiUrl.Bottom
        ' Places the combo below txt_Code by twice the URL-to-key spacing, with a 6 px minimum.
        ' For example, a 4 px gap gives Max(4, 6) * 2 = 12 px below txt_Code.
        cmbSendMethod.Top = txt_Code.Bottom + (Math.Max(gap, 6) * 2)
        lblSendMethod.Font = Label2.Font
        lblSendMethod.Left = Label2.Left
        ' Centres the label vertically on the combo using integer division.
        lblSendMethod.Top = cmbSendMethod.Top + (cmbSendMethod.Height - lblSendMethod.Height) \ 2

        Dim labelGap As Integer = lblSendMethod.Right + 4
        ' If the label reaches past the combo's left edge, the combo starts 4 px after the label.
        ' It is also narrowed so its right edge still lines up with txtApiUrl.Right.
        If cmbSendMethod.Left < labelGap Then
            cmbSendMethod.Left = labelGap
            cmbSendMethod.Width = txtApiUrl.Right - labelGap
        End If
    End Sub

    Private Sub frmWhatsAppSetting_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        LayoutSendMethodRow()
    End Sub

    Private Sub cmbSendMethod_SelectedIndexChanged(sender As Object, e As EventArgs)
        UpdateSendMethodUi()
    End Sub

    Private Sub UpdateSendMethodUi()
        If cmbSendMethod Is Nothing Then Return
        ' Lamma mode is handled entirely by ApplyLammaUi. Everything below applies only to the API
        ' and Desktop modes.
        If IsLammaMode() Then
            ApplyLammaUi()
            Return
        End If

        ' This undoes the Lamma-only changes (texts, ReadOnly code box, password mask, hidden
        ' counters, Lamma field values) before the API/Desktop enable state is applied.
        Dim wasLamma As Boolean = txtApiKey.UseSystemPasswordChar
        ' The password mask is switched on only by ApplyLammaUi, so it shows that the boxes still
        ' hold Lamma values. It must be read before RestoreOriginalTexts clears it.
        RestoreOriginalTexts()
        If wasLamma Then
            ' The INI values are reloaded only when leaving Lamma. Switching between API and
            ' Desktop therefore keeps any unsaved edits in the boxes.
            txtApiUrl.Text = ReadIniValue("WhatsApp", "ApiUrl", "")
            txtApiKey.Text = ReadIniValue("WhatsApp", "ApiKey", "")
            txtSessionId.Text = ReadIniValue("WhatsApp", "SessionId", "")
            txtMobileNo.Text = ReadIniValue("WhatsApp", "MobileNo", "")
            txt_Code.Text = ReadIniValue("WhatsApp", "Code", "")
        End If
        txtSessionId.Enabled = True
        txt_Code.ReadOnly = False

        ' A SelectedIndex of -1 (nothing selected) counts as API, the same as 0. Index 1 (Desktop)
        ' is the only value that reaches here with the API controls disabled.
        Dim apiEnabled As Boolean = cmbSendMethod.SelectedIndex <= 0
        txtApiUrl.Enabled = apiEnabled
        txtApiKey.Enabled = apiEnabled
        txtSessionId.Enabled = apiEnabled
        txt_Code.Enabled = apiEnabled
        btnCreateSession.Enabled = apiEnabled
        btnGetQr.Enabled = apiEnabled
        btnPairingCode.Enabled = apiEnabled
        btnReconnect.Enabled = apiEnabled
        btnDelete.Enabled = apiEnabled
        btnStatus.Enabled = apiEnabled
        picQr.Visible = apiEnabled

        If apiEnabled Then
            lblStatus.Text = "وضع الإرسال الحالي: API"
        Else
            ' Desktop mode has no session to query, so the connection labels get fixed texts.
            lblStatus.Text = "وضع الإرسال الحالي: WhatsApp Desktop"
            lblConnStatus.Text = "إرسال مباشر"
            lblReadyStatus.Text = "جاهز"
        End If
    End Sub

    Private Sub EnsureIniFileExists()
        ' Creates the file with a [WhatsApp] section listing every key empty and SendMethod=Api,
        ' so the read and write helpers can rely on the file existing. An existing file is left
        ' untouched.
        If Not File.Exists(iniPath) Then
            Dim content As String =
            "[WhatsApp]" & Environment.NewLine &
             "ApiUrl=" & Environment.NewLine &
             "ApiKey=" & Environment.NewLine &
             "SessionId=" & Environment.NewLine &
             "MobileNo=" & Environment.NewLine &
             "Code=" & Environment.NewLine &
             "SendMethod=Api" & Environment.NewLine
            File.WriteAllText(iniPath, content, Encoding.UTF8)
        End If
    End Sub
    'Helper function to read one value
    Private Function ReadIniValue(section As String, key As String, Optional defaultValue As String = "") As String
        EnsureIniFileExists()

        ' The whole file is read on every lookup. Within the named section the first matching key
        ' wins, and keys that appear before any header belong to section "" and are never matched.
        Dim lines = File.ReadAllLines(iniPath, Encoding.UTF8)
        Dim currentSection As String = ""

        For Each line In lines
            Dim trimmed = line.Trim()

            If trimmed = "" Then Continue For
            ' Blank lines and lines starting with ';' are skipped as comments.
            If trimmed.StartsWith(";") Then Continue For

            If trimmed.StartsWith("[") AndAlso trimmed.EndsWith("]") Then
                ' A header such as "[ WhatsApp ]" becomes "WhatsApp" after the inner Trim. Section
                ' and key names are compared ignoring case.
                currentSection = trimmed.Substring(1, trimmed.Length - 2).Trim()
            Else
                'inside a section
                If String.Equals(currentSection, section, StringComparison.OrdinalIgnoreCase) Then
                    Dim idx = trimmed.IndexOf("="c)
                    If idx > -1 Then
                        Dim k = trimmed.Substring(0, idx).Trim()
                        ' The value is everything after the first '=', trimmed. For example, "Code
                        ' = a=b" returns "a=b".
                        Dim v = trimmed.Substring(idx + 1).Trim()
                        If String.Equals(k, key, StringComparison.OrdinalIgnoreCase) Then
                            Return v
                        End If
                    End If
                End If
            End If
        Next

        ' Returned only when the section or key is missing. A key that is present with an empty
        ' value returns "" instead.
        Return defaultValue
    End Function
    'Helper function to Write one values
    Private Sub WriteIniValue(section As String, key As String, value As String)
        EnsureIniFileExists()

        Dim lines As New List(Of String)(File.ReadAllLines(iniPath, Encoding.UTF8))

        Dim sectionFound As Boolean = False
        Dim keyWritten As Boolean = False

        Dim currentSection As String = ""

        ' Looks for the key inside the target section. If another header is reached while still in
        ' the target section and the key has not been found, the new line is inserted just before
        ' that header so it stays inside its own section.
        For i As Integer = 0 To lines.Count - 1
            Dim line = lines(i).Trim()

            If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                If sectionFound AndAlso Not keyWritten Then
                    ' The loop exits right after Insert, so the shifted list indices are never
                    ' used.
                    lines.Insert(i, key & "=" & value)
                    keyWritten = True
                    Exit For
                End If

                currentSection = line.Substring(1, line.Length - 2).Trim()
                If String.Equals(currentSection, section, StringComparison.OrdinalIgnoreCase) Then
                    sectionFound = True
                Else
                    sectionFound = False
                End If
            Else
                If sectionFound Then
                    Dim idx = line.IndexOf("="c)
                    If idx > -1 Then
                        Dim k = line.Substring(0, idx).Trim()
                        If String.Equals(k, key, StringComparison.OrdinalIgnoreCase) Then
                            ' The rewritten line uses the caller's spelling of the key. A
                            ' case-insensitive match such as "apiurl=x" becomes "ApiUrl=value".
                            lines(i) = key & "=" & value
                            keyWritten = True
                            Exit For
                        End If
                    End If
                End If
            End If
        Next

        ' At this point sectionFound is False only if the section never appeared, and a new
        ' section is then appended after a blank line. If it is True with no key written, the
        ' target section was the last one in the file, so appending at the end keeps the key
        ' inside it.
        If Not sectionFound Then
            lines.Add("")
            lines.Add("[" & section & "]")
            lines.Add(key & "=" & value)
        ElseIf sectionFound AndAlso Not keyWritten Then
            lines.Add(key & "=" & value)
        End If

        ' The whole list is written back, so every call rewrites the entire file.
        File.WriteAllLines(iniPath, lines, Encoding.UTF8)
    End Sub

    Private Sub SaveSettingsToIni()
        ' In Lamma mode the text boxes hold Lamma values, and saving them would overwrite the API
        ' settings in the INI, so nothing is written.
        If IsLammaMode() Then
            Return
        End If

        EnsureIniFileExists()

        WriteIniValue("WhatsApp", "ApiUrl", txtApiUrl.Text.Trim())
        WriteIniValue("WhatsApp", "ApiKey", txtApiKey.Text.Trim())
        WriteIniValue("WhatsApp", "SessionId", txtSessionId.Text.Trim())
        WriteIniValue("WhatsApp", "MobileNo", txtMobileNo.Text.Trim())
        WriteIniValue("WhatsApp", "Code", txt_Code.Text.Trim())
        ' Only index 1 is saved as "Desktop", and anything else as "Api". "lamma" is never written
        ' here because of the early return above.
        Dim sendMethodValue As String = "Api"
        If cmbSendMethod IsNot Nothing AndAlso cmbSendMethod.SelectedIndex = 1 Then
            sendMethodValue = "Desktop"
        End If
        WriteIniValue("WhatsApp", "SendMethod", sendMethodValue)


    End Sub

    Private Sub LoadSettingsFromIni()
        EnsureIniFileExists()

        txtApiUrl.Text = ReadIniValue("WhatsApp", "ApiUrl", "")
        txtApiKey.Text = ReadIniValue("WhatsApp", "ApiKey", "")
        txtSessionId.Text = ReadIniValue("WhatsApp", "SessionId", "")
        txtMobileNo.Text = ReadIniValue("WhatsApp", "MobileNo", "")
        txt_Code.Text = ReadIniValue("WhatsApp", "Code", "")

        ' Trimming and lowercasing let " Desktop " and "desktop" match the same way.
        Dim sendMethodValue As String = ReadIniValue("WhatsApp", "SendMethod", "Api").Trim().ToLowerInvariant()
        If cmbSendMethod IsNot Nothing Then
            ' "lamma" selects index 2. The listed aliases (link, direct, url, directlink, desktop,
            ' whatsappdesktop) select Desktop, and any other or missing value falls back to API.
            ' Selecting Lamma makes ApplyLammaUi replace the INI values that were just put in the
            ' boxes.
            If sendMethodValue = "lamma" Then
                cmbSendMethod.SelectedIndex = LammaModeIndex
            Else
                cmbSendMethod.SelectedIndex = If(
                    sendMethodValue = "link" OrElse sendMethodValue = "direct" OrElse sendMethodValue = "url" OrElse sendMethodValue = "directlink" OrElse sendMethodValue = "desktop" OrElse sendMethodValue = "whatsappdesktop", 1, 0)
            End If
            ' Changing SelectedIndex already raises the handler. This call also refreshes the UI
            ' when the loaded index equals the current one, since no change event fires then.
            UpdateSendMethodUi()
        End If

    End Sub

    Private Function CreateApiClient() As HttpClient
        ' A new client is built on every call, carrying the current key box value as the X-API-Key
        ' header and asking for JSON. Disposing it is left to the caller.
        Dim client As New HttpClient()
        client.DefaultRequestHeaders.Clear()
        client.DefaultRequestHeaders.Add("X-API-Key", txtApiKey.Text.Trim())
        client.DefaultRequestHeaders.Accept.Add(New Net.Http.Headers.MediaTypeWithQualityHeaderValue("application/json"))
        Return client
    End Function

    'update INI based on status or even update formStatus
    Private Sub UpdateStatusOnForm(statusText As String,
                               Optional totalCount As String = "0",
                               Optional successCount As String = "0",
                               Optional failedCount As String = "0",
                               Optional lastSendText As String = "",
                               Optional CaretAtText As String = "")

        '----------------- Start Update Status Text  -----------------
        Dim lower = statusText.ToLower().Trim()

        ' Matching works on substrings, and "connected" counts only when "disconnect" is absent
        ' because "disconnected" contains it. For example, "Disconnected" fails this test and
        ' falls into the red branch; the Arabic words are checked the same way.
        If (lower.Contains("connected") AndAlso Not lower.Contains("disconnect")) OrElse lower.Contains("متصل") Then
            'Connected
            lblConnStatus.Text = "● متصل"
            lblConnStatus.ForeColor = Color.Green
            lblReadyStatus.Text = "● جاهز للإرسال"
            lblReadyStatus.ForeColor = Color.Green

        ElseIf lower.Contains("disconnect") OrElse lower.Contains("مفصول") Then
            'Disconnected
            lblConnStatus.Text = "● مفصول"
            lblConnStatus.ForeColor = Color.Red
            lblReadyStatus.Text = "● غير جاهز"
            lblReadyStatus.ForeColor = Color.Red

        Else
            'Else or other status like create session...etc
            lblConnStatus.Text = statusText
            ' Any other status, such as a session-creation step, is shown word for word in neutral
            ' colours, with readiness left unknown.
            lblConnStatus.ForeColor = Color.Black
            lblReadyStatus.Text = "-"
            lblReadyStatus.ForeColor = Color.Gray
        End If
        '----------------- End Update Status Text  -----------------

        lblTotal.Text = If(totalCount = "", "0", totalCount)
        ' Empty counts are shown as "0" rather than left blank, matching the optional parameters'
        ' defaults.
        lblSuccess.Text = If(successCount = "", "0", successCount)
        lblFailed.Text = If(failedCount = "", "0", failedCount)

        If lastSendText <> "" Then
            lblLastSend.Text = "آخر إرسال: " & lastSendText
        Else
            lblLastSend.Text = "لا يوجد إرسال"
        End If


        ' With no creation text, the label shows only its caption, without a date.
        If CaretAtText <> "" Then
            lblCreatedAt.Text = "تاريخ الأنشاء: " & CaretAtText
        Else
            lblCreatedAt.Text = "تاريخ الانشاء"
        End If

    End Sub

    Public Function LoadCustomerDataFromDb(
        customerCode As String,
        ByRef custId As String,
        ByRef mobile As String,
        ByRef custName As String) As Boolean

        ' Looks up a single customer by CustomerID with a parameterised query and returns the
        ' fields through the ByRef arguments. When no row matches, it returns False and leaves
        ' those arguments unchanged.
        Using con As New SqlConnection(OfflineWebLink.SqlAppLogin.WithAppLogin(My.Settings.DBConnectionString))
            con.Open()
            Dim query As String =
            "SELECT CustomerID, [Name], ContactNo " &
            "FROM Customer WHERE CustomerID=@cid"
            Using cmd As SqlCommand = New SqlCommand(query, con)
                cmd.Parameters.AddWithValue("@cid", customerCode)
                Using dr As SqlDataReader = cmd.ExecuteReader()
                    If dr.Read() Then
                        custId = If(dr("CustomerID"), "").ToString()
                        custName = If(dr("Name"), "").ToString()
                        mobile = If(dr("ContactNo"), "").ToString()
                        Return True
                    End If
                End Using
            End Using
        End Using

        Return False
    End Function

    Private Function GetJsonValue(root As JToken, ParamArray keys() As String) As String
        ' Keys are tried in the order given, so callers list fallback names by priority. The first
        ' token that exists and is not JSON null wins, and "" is returned when none match.
        For Each key In keys
            Dim token As JToken = Nothing
            ' A key containing '.' is treated as a path through SelectToken, so "data.status"
            ' reads the status property inside data. Plain keys index the root object directly.
            If key.Contains(".") Then
                token = root.SelectToken(key)
            Else
                token = root(key)
            End If
            If token IsNot Nothing AndAlso token.Type <> JTokenType.Null Then
                Return token.ToString()
            End If
        Next
        Return ""
    End Function

    'The Responce will Update The status of COnnectd
    Private Sub FillSessionDetails(detailsJson As String)
        ' JObject.Parse throws on malformed JSON. Nothing here catches it, so the exception
        ' reaches the caller.
        Dim json As JObject = JObject.Parse(detailsJson)

        Dim data As JToken = json("data")

        ' A response without "data" shows "Unknown", which takes the neutral branch of
        ' UpdateStatusOnForm with every counter at 0.
        If data Is Nothing Then
            UpdateStatusOnForm("Unknown")
            Exit Sub
        End If

        Dim status As String = ""
        Dim totalMessages As String = "0"
        Dim successMessages As String = "0"
        Dim failedMessages As String = "0"
        Dim lastSendFormatted As String = ""
        Dim sessionCreatedAtFormatted As String = ""

        ' Timestamps are displayed in this Windows time zone, looked up by its system id.
        Dim cairoTZ As TimeZoneInfo = TimeZoneInfo.FindSystemTimeZoneById("Egypt Standard Time")

        ' --- Session Info ---
        If data("status") IsNot Nothing Then
            status = data("status").ToString()
        End If

        If data("phone_number") IsNot Nothing Then
            ' The server-reported phone number replaces the mobile box, so a later save stores
            ' that number.
            txtMobileNo.Text = data("phone_number").ToString()
        End If

        ' -- Message Stats --
        If data("stats") IsNot Nothing AndAlso data("stats")("messages") IsNot Nothing Then
            Dim msgStats As JToken = data("stats")("messages")
            If msgStats("total") IsNot Nothing Then
                totalMessages = msgStats("total").ToString()
            End If
            If msgStats("success") IsNot Nothing Then
                successMessages = msgStats("success").ToString()
            End If
            If msgStats("failed") IsNot Nothing Then
                failedMessages = msgStats("failed").ToString()
            End If
        End If

        If data("last_send") IsNot Nothing Then
            Dim lastSendDate As DateTime
            If DateTime.TryParse(data("last_send").ToString(), lastSendDate) Then
                ' The parsed time goes through ToUniversalTime, which treats an unspecified kind
                ' as local time, and is then converted into the Egypt zone and shown in 12-hour
                ' format. Text that cannot be parsed is shown exactly as received.
                lastSendFormatted = TimeZoneInfo.ConvertTimeFromUtc(lastSendDate.ToUniversalTime(), cairoTZ).ToString("yyyy-MM-dd hh:mm tt")
            Else
                lastSendFormatted = data("last_send").ToString()
            End If
        End If

        If data("created_at") IsNot Nothing Then
            Dim sessionCreated As DateTime
            If DateTime.TryParse(data("created_at").ToString(), sessionCreated) Then
                sessionCreatedAtFormatted = TimeZoneInfo.ConvertTimeFromUtc(sessionCreated.ToUniversalTime(), cairoTZ).ToString("yyyy-MM-dd hh:mm tt")
            Else
                sessionCreatedAtFormatted = data("created_at").ToString()
            End If
        End If

        ' An empty status string lands in the neutral branch of UpdateStatusOnForm.
        UpdateStatusOnForm(status, totalMessages, successMessages, failedMessages, lastSendFormatted, sessionCreatedAtFormatted)

    End Sub

    ' -- Lamma (LammaClient) ---
    Private WithEvents _linkTimer As Timer

    Private Function IsLammaMode() As Boolean
        Return cmbSendMethod IsNot Nothing AndAlso cmbSendMethod.SelectedIndex = LammaModeIndex
    End Function

    Private Sub RememberOriginalTexts()
        ' Runs at most once, so a later switch to Lamma cannot record the Lamma texts as
        ' originals. Until it has run, RestoreOriginalTexts does nothing.
        If _originalTexts IsNot Nothing Then Return
        _originalTexts = New Dictionary(Of Control, String)
        For Each c As Control In New Control() {Label2, Label5, Label6, Label7, Label3,
                                                btnNew, btnCreateSession, btnGetQr, btnPairingCode,
                                                btnReconnect, btnDelete, btnStatus, btn_test, btnSave}
            _originalTexts(c) = c.Text
        Next
    End Sub

    Private Sub RestoreOriginalTexts()
        If _originalTexts Is Nothing Then Return
        For Each item In _originalTexts
            item.Key.Text = item.Value
        Next
        ' These settings are changed by ApplyLammaUi but are not stored in the dictionary, so they
        ' are reset here directly.
        Panel3.RightToLeft = RightToLeft.No
        txtApiKey.UseSystemPasswordChar = False
        For Each lbl As Label In {lblTotal, lblSuccess, lblFailed}
            lbl.Visible = True
        Next
    End Sub

    'The Reason tht we will change only the lable and the button name to avoid making two copy of UI 
    Private Sub ApplyLammaUi()
        ' Must come before any relabelling, or the Lamma texts would be recorded as the originals.
        RememberOriginalTexts()

        Label2.Text = "رابط لمّة :"
        Label5.Text = "مفتاح لمّة :"
        Label6.Text = "رقم القناة :"
        Label7.Text = "الموبايل :"
        Label3.Text = "كود الربط :"
        Panel3.RightToLeft = RightToLeft.Yes

        btnNew.Text = "تجربة مجانية 3 أيام"
        btnCreateSession.Text = "فتح لوحة لمّة"
        btnGetQr.Text = "ربط الرقم (QR)"
        btnPairingCode.Text = "ربط برقم الموبايل (كود)"
        btnReconnect.Text = "إعادة الاتصال"
        btnDelete.Text = "فصل لمّة عن القاعدة"
        btnStatus.Text = "تحديث الحالة"
        btn_test.Text = "إرسال رسالة اختبار"
        btnSave.Text = "حفظ"

        'to make sure that all the button is enabled and ready to use 
        For Each btn As Button In {btnNew, btnCreateSession, btnGetQr, btnPairingCode,
                                   btnReconnect, btnDelete, btnStatus}
            btn.Enabled = True
        Next

        txtApiUrl.Enabled = True
        txtApiKey.Enabled = True
        txtApiKey.UseSystemPasswordChar = True   'secret
        ' The channel id is shown but cannot be edited, and the code box is read-only.
        txtSessionId.Enabled = False
        txt_Code.Enabled = True
        txt_Code.ReadOnly = True   'is assigned automatically
        picQr.Visible = True

        For Each lbl As Label In {lblTotal, lblSuccess, lblFailed}
            lbl.Visible = False
        Next

        FillLammaFields()
    End Sub

    Private Sub FillLammaFields()
        ' Once loaded, the config is cached in _lammaConfig. If loading fails, the boxes keep
        ' their current contents, the error is shown in lblStatus, and the load is tried again on
        ' the next call.
        If _lammaConfig Is Nothing Then _lammaConfig = LammaClient.TryLoadConfig()
        If _lammaConfig Is Nothing Then
            lblStatus.Text = "تعذر قراءة إعدادات لمّة من قاعدة البيانات"
            Return
        End If

        txtApiUrl.Text = _lammaConfig.BaseUrl
        txtApiKey.Text = _lammaConfig.ApiKey
        txtSessionId.Text = _lammaConfig.ChannelId
        ' The phone number is only overwritten when the config actually has one.
        If _lammaConfig.ChannelPhone <> "" Then txtMobileNo.Text = _lammaConfig.ChannelPhone
        ' The free-trial button is available only while no key is stored.
        btnNew.Enabled = Not _lammaConfig.HasKey

        ShowTrialInfo()

        If Not _lammaConfig.HasKey Then
            SetLammaStatus("غير مربوط", Color.Gray)
            lblLastSend.Text = ""
            lblStatus.Text = "اطلب تجربة 3 أيام، أو حط مفتاح لمّة (من لوحة لمّة ← المطورين) واضغط حفظ"
        End If
    End Sub

    Private Sub ShowTrialInfo()
        If _lammaConfig IsNot Nothing AndAlso _lammaConfig.TrialEndsAt.HasValue Then
            ' Remaining trial time is measured against the local clock, and days are rounded up.
            ' For example, 1.2 days left shows 2, and any positive remainder shows at least 1.
            Dim remaining = _lammaConfig.TrialEndsAt.Value - DateTime.Now
            If remaining.TotalSeconds > 0 Then
                lblReadyStatus.Text = "تجربة — باقي " & Math.Ceiling(remaining.TotalDays).ToString() & " يوم"
                lblReadyStatus.ForeColor = Color.DarkOrange
            Else
                lblReadyStatus.Text = "انتهت التجربة"
                lblReadyStatus.ForeColor = Color.Red
            End If
        Else
            ' Without a trial end date, the label only shows whether a key exists.
            lblReadyStatus.Text = If(_lammaConfig IsNot Nothing AndAlso _lammaConfig.HasKey, "حساب لمّة", "-")
            lblReadyStatus.ForeColor = Color.DarkSlateGray
        End If
        ' The created-at label is reused to show the dashboard login email, and is cleared when
        ' there is none.
        lblCreatedAt.Text = If(_lammaConfig IsNot Nothing AndAlso _lammaConfig.DashboardEmail <> "",
                               "دخول اللوحة: " & _lammaConfig.DashboardEmail, "")
    End Sub

    Private Sub SetLammaStatus(statusText As String, statusColor As Color)
        lblConnStatus.Text = "● " & statusText
        lblConnStatus.ForeColor = statusColor
    End Sub

    'the most important function to avoid making duplicate and divergence in all function because of Lamma 
    Private Function CurrentLammaConfig() As LammaClient.LammaConfig
        ' Unlike FillLammaFields, this uses LoadConfig. It then copies the on-screen URL (or a
        ' fixed fallback when blank) and key onto the shared cached object, so each Lamma action
        ' uses what is typed even if unsaved.
        If _lammaConfig Is Nothing Then _lammaConfig = LammaClient.LoadConfig()
        _lammaConfig.BaseUrl = If(txtApiUrl.Text.Trim() = "", "https://messaging.example/api", txtApiUrl.Text.Trim())
        _lammaConfig.ApiKey = txtApiKey.Text.Trim()
        Return _lammaConfig
    End Function

    Private Function RequireLammaKey() As Boolean
        ' Only checks that the key box is not blank; the key itself is not checked.
        If txtApiKey.Text.Trim() <> "" Then Return True
        MessageBox.Show("مفيش مفتاح لمّة. اطلب تجربة 3 أيام أو حط المفتاح من لوحة لمّة (المطورين).",
                        "لمّة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Return False
    End Function

    Private Sub ShowLammaError(ex As Exception, title As String)
        lblStatus.Text = title & ": فشل"
        Dim boxIcon = MessageBoxIcon.Error
        Dim lex = TryCast(ex, LammaClient.LammaException)
        ' "Not available yet" and TRIAL_BUSY failures are shown with an information icon, and
        ' every other exception with an error icon. The message text is always ex.Message.
        If lex IsNot Nothing AndAlso (lex.IsNotAvailableYet OrElse lex.Code = "TRIAL_BUSY") Then
            boxIcon = MessageBoxIcon.Information
        End If
        MessageBox.Show(ex.Message, title, MessageBoxButtons.OK, boxIcon)
    End Sub

    Private Function ConfirmLeavingLamma() As Boolean
        Dim cfg = LammaClient.TryLoadConfig()
        ' Returns True to allow leaving when no Lamma config exists or Lamma is already disabled.
        If cfg Is Nothing OrElse Not cfg.Enabled Then Return True

        Dim r = MessageBox.Show("لمّة شغالة للصيدلية كلها، وبتغلب على طريقة الجهاز." & vbCrLf &
                                "إيقاف لمّة هيخلّي كل الأجهزة على القاعدة دي ترجع لطريقة الإرسال بتاعة كل جهاز." & vbCrLf & vbCrLf &
                                "توقف لمّة؟ (المفتاح بيفضل محفوظ وتقدر ترجعها تاني)",
                                "إيقاف لمّة", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
        ' Cancel blocks leaving. No allows leaving but keeps Lamma enabled. Yes disables Lamma,
        ' saves it under the current Windows user name and updates the cache.
        If r = DialogResult.Cancel Then Return False
        If r = DialogResult.Yes Then
            cfg.Enabled = False
            LammaClient.SaveConfig(cfg, Environment.UserName)
            _lammaConfig = cfg
        End If
        Return True
    End Function

    Private Sub DisconnectLamma()
        If MessageBox.Show("فصل لمّة عن القاعدة دي؟" & vbCrLf &
                           "المفتاح هيتمسح من القاعدة وكل الأجهزة هترجع لطريقتها القديمة. حساب لمّة نفسه مش هيتمسح.",
                           "فصل لمّة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) <> DialogResult.Yes Then
            Return
        End If

        ' The link timer is stopped first so it does not keep firing while the link is being
        ' cleared.
        If _linkTimer IsNot Nothing Then _linkTimer.Stop()
        LammaClient.ClearLammaLink()
        ' The config is reloaded after clearing instead of editing the cached copy, so the
        ' refilled fields show the stored state.
        _lammaConfig = LammaClient.LoadConfig()
        ' Resets the INI send method so this machine falls back to API.
        WriteIniValue("WhatsApp", "SendMethod", "Api")
        picQr.Image = Nothing
        txt_Code.Text = ""
        lblLastSend.Text = ""
        FillLammaFields()
        lblStatus.Text = "تم فصل لمّة عن القاعدة"
    End Sub

    Private Sub OpenLammaDashboard()
        Try
            ' UseShellExecute lets the operating system open the dashboard address with its
            ' default handler. Any failure is reported in a message box.
            Process.Start(New ProcessStartInfo(LammaDashboardUrl) With {.UseShellExecute = True})
        Catch ex As Exception
            MessageBox.Show(ex.Message, "لمّة", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


    Private Sub frmWhatsAppSetting_FormClosed(sender As Object, e As FormClosedEventArgs) _
        Handles Me.FormClosed
        ' The timer may never have been created, so it is checked for Nothing before being stopped
        ' and disposed.
        If _linkTimer IsNot Nothing Then
            _linkTimer.Stop()
            _linkTimer.Dispose()
        End If
    End Sub

End Class
