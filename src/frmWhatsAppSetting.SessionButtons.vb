' Holds the click handlers for the session buttons on this settings form. Each handler first
' awaits HandleLammaButtonAsync with its own button and stops if that returns True. It then checks
' the needed text boxes, sets lblStatus, and awaits a helper that creates a session, loads a QR
' image, requests a pairing code or reconnects. Creating a session and getting a pairing code both
' save settings through SaveSettingsToIni. Creating and reconnecting then refresh the session
' info. Each handler catches its own exceptions and shows them in an error box with a failure
' status.
Imports System.Drawing.Imaging
Imports ZXing
Imports System.Net.Http

Partial Public Class frmWhatsAppSetting
    Inherits Form

    Private Async Sub btnNew_Click(sender As Object, e As EventArgs) Handles btnNew.Click
        ' A True result ends the handler before any field is cleared, and every handler below uses
        ' the same guard.
        If Await HandleLammaButtonAsync(btnNew) Then Exit Sub

        ' ✅ مسح البيانات

        txtSessionId.Clear()
        txt_Code.Clear()
        picQr.Image = Nothing

        lblStatus.Text = "Ready"
        UpdateStatusOnForm("Ready", "0", "0", "0", "", "")
    End Sub

    Private Async Sub btnCreateSession_Click(sender As Object, e As EventArgs) Handles btnCreateSession.Click
        If Await HandleLammaButtonAsync(btnCreateSession) Then Exit Sub

        Try
            ' A value counts as missing when it is blank after trimming. The user gets a plain
            ' message and lblStatus is left unchanged.
            If txtApiUrl.Text.Trim = "" Then
                MessageBox.Show("من فضلك أدخل API URL")
                Exit Sub
            End If
            If txtApiKey.Text.Trim = "" Then
                MessageBox.Show("من فضلك أدخل API Key")
                Exit Sub
            End If

            lblStatus.Text = "Creating session..."
            Dim sessionId = Await CreateSessionAsync()
            ' The new id is placed in txtSessionId before SaveSettingsToIni and
            ' RefreshSessionInfoAsync are called.
            txtSessionId.Text = sessionId
            lblStatus.Text = "Session created successfully"
            SaveSettingsToIni()
            Await RefreshSessionInfoAsync()

        Catch ex As Exception
            ' Errors from saving or refreshing also land here. So the status can read failed even
            ' though txtSessionId already holds the new id.
            lblStatus.Text = "Create session failed"
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Async Sub btnGetQr_Click(sender As Object, e As EventArgs) Handles btnGetQr.Click
        If Await HandleLammaButtonAsync(btnGetQr) Then Exit Sub

        Try
            If txtSessionId.Text.Trim = "" Then
                MessageBox.Show("من فضلك أنشئ Session أولاً", "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            lblStatus.Text = "Loading QR..."
            ' The helper receives the trimmed id, the same value that the blank check tested.
            Await LoadQrImageAsync(txtSessionId.Text.Trim)
            lblStatus.Text = "QR loaded successfully"

        Catch ex As Exception
            lblStatus.Text = "Get QR failed"
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Async Sub btnPairingCode_Click(sender As Object, e As EventArgs) Handles btnPairingCode.Click
        If Await HandleLammaButtonAsync(btnPairingCode) Then Exit Sub

        Try
            If txtSessionId.Text.Trim = "" Then
                MessageBox.Show("من فضلك أنشئ Session أولاً", "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            If txtMobileNo.Text.Trim = "" Then
                MessageBox.Show("من فضلك أدخل رقم الموبايل", "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            lblStatus.Text = "Getting pairing code..."
            Dim pairingCode = Await GetPairingCodeAsync(txtSessionId.Text.Trim, txtMobileNo.Text.Trim)
            ' The code is kept in txt_Code before saving. On success, lblStatus still reads
            ' "Getting pairing code..." because no success text is set.
            txt_Code.Text = pairingCode
            SaveSettingsToIni()
            MessageBox.Show("Pairing Code: " & pairingCode, "Pairing Code", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch ex As Exception
            lblStatus.Text = "Pairing code failed"
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Async Sub btnReconnect_Click(sender As Object, e As EventArgs) Handles btnReconnect.Click
        If Await HandleLammaButtonAsync(btnReconnect) Then Exit Sub

        Try
            If txtSessionId.Text.Trim = "" Then
                MessageBox.Show("لا يوجد Session", "Warning")
                Exit Sub
            End If

            lblStatus.Text = "Reconnecting..."
            Await ReconnectSessionAsync(txtSessionId.Text.Trim)
            lblStatus.Text = "Reconnected successfully"
            ' The refresh runs only if the reconnect did not throw. A refresh error is still
            ' reported as "Reconnect failed".
            Await RefreshSessionInfoAsync()

        Catch ex As Exception
            lblStatus.Text = "Reconnect failed"
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
