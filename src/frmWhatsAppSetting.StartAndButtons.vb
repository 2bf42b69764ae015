' Handles the form's startup check for the Lamma wrapper and its Delete, Status, Save and Test
' buttons. Each button handler first awaits HandleLammaButtonAsync and returns at once when it
' yields True, so the Lamma path can take over a click before any session or INI logic runs.
' Otherwise a handler validates the text boxes, warns in Arabic on empty input, and calls the
' session helpers, sending any exception to an error box and lblStatus. The handlers share the
' form's controls and _lammaConfig, which LoadLammaOnStartAsync fills.
Partial Public Class frmWhatsAppSetting
    Inherits System.Windows.Forms.Form

#Region "Lamma Wrapper Integration"

    ''' <summary>
    ''' The combo box switches to LammaModeIndex only when the config loads, is enabled and has a
    ''' key; in every other case the selection and status are left untouched.
    ''' </summary>
    Private Async Function LoadLammaOnStartAsync() As Task
        _lammaConfig = LammaClient.TryLoadConfig()
        If _lammaConfig IsNot Nothing AndAlso _lammaConfig.Enabled AndAlso _lammaConfig.HasKey Then
            cmbSendMethod.SelectedIndex = LammaModeIndex
            Await RefreshLammaStatusAsync(False)
        End If
    End Function

#End Region


    Private Async Sub btnDelete_Click(sender As Object, e As EventArgs) Handles btnDelete.Click

        ' When the Lamma handler takes the click, no SessionId check, confirmation or delete
        ' happens.
        If Await HandleLammaButtonAsync(btnDelete) Then Return

        Try
            If txtSessionId.Text.Trim = "" Then
                MessageBox.Show("من فضلك أدخل SessionId", "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            If MessageBox.Show("هل تريد حذف الـ Session؟", "Confirm", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then Exit Sub

            ' The trimmed SessionId is used, so surrounding spaces typed by the user never reach
            ' the delete call.
            Await DeleteSessionAsync(txtSessionId.Text.Trim())

            ' The fields are cleared only after the delete completes; if DeleteSessionAsync
            ' throws, Catch leaves the SessionId and QR in place.
            txtSessionId.Clear()
            txt_Code.Clear()
            picQr.Image = Nothing
            lblStatus.Text = "Session deleted"
            UpdateStatusOnForm("Deleted", "0", "0", "0", "", "")
            ' Saving after the clear writes the now-empty SessionId to the INI.
            SaveSettingsToIni()

        Catch ex As Exception
            lblStatus.Text = "Delete failed"
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Private Async Sub btnStatus_Click(sender As Object, e As EventArgs) Handles btnStatus.Click

        If Await HandleLammaButtonAsync(btnStatus) Then Return

        Try
            If txtSessionId.Text.Trim = "" Then
                MessageBox.Show("من فضلك أدخل SessionId", "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            ' The warning above fires for a blank or whitespace-only SessionId, so this refresh
            ' always has a non-empty id in the box.
            Await RefreshSessionInfoAsync()

        Catch ex As Exception
            lblStatus.Text = "Status check failed"
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Private Async Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click

        If Await HandleLammaButtonAsync(btnSave) Then Return

        Try
            ' A False answer from ConfirmLeavingLamma cancels the save with nothing written.
            If Not ConfirmLeavingLamma() Then Exit Sub
            SaveSettingsToIni()
            lblStatus.Text = "Settings saved in INI"
            MessageBox.Show("تم حفظ البيانات بنجاح", "Save", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Private Async Sub btn_test_Click(sender As Object, e As EventArgs) Handles btn_test.Click

        If Await HandleLammaButtonAsync(btn_test) Then Return

        Try
            If txtMobileNo.Text.Trim = "" Then
                MessageBox.Show("من فضلك أدخل رقم الموبايل", "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            ' Index 1 selects the direct-link path, which needs only the mobile number, skips the
            ' API URL, key and session checks, and exits after reporting.
            If cmbSendMethod IsNot Nothing AndAlso cmbSendMethod.SelectedIndex = 1 Then
                lblStatus.Text = "Opening WhatsApp..."
                Dim linkSent As Boolean = Await WhatsAppHelper.SendCustomMessageAsync(txtMobileNo.Text.Trim(), "رسالة اختبار من النظام", "اختبار")

                If linkSent Then
                    lblStatus.Text = "WhatsApp link opened"
                    MessageBox.Show("تم فتح واتساب برسالة الاختبار", "Send Test Message", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    lblStatus.Text = "Direct send failed"
                    MessageBox.Show("تعذر فتح واتساب", "Send Test Message", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If

                Exit Sub
            End If

            If txtApiUrl.Text.Trim = "" Then
                MessageBox.Show("من فضلك أدخل API URL", "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            If txtApiKey.Text.Trim = "" Then
                MessageBox.Show("من فضلك أدخل API Key", "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            If txtSessionId.Text.Trim = "" Then
                MessageBox.Show("من فضلك أنشئ Session أولاً", "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            lblStatus.Text = "Checking session..."
            ' If the session cannot be ensured and this throws, no message is sent and Catch
            ' reports "Send test failed".
            Await EnsureSessionConnectedAsync()

            lblStatus.Text = "Sending test message..."
            Dim serverReply As String = Await SendTestMessageAsync()

            ' "PENDING_504" is a sentinel reply meaning the server timed out, so it is shown as
            ' possibly queued rather than as an error.
            If serverReply = "PENDING_504" Then
                lblStatus.Text = "Request timed out, but message may be queued"
                MessageBox.Show("انتهت مهلة الرد من السيرفر (504)، لكن غالبًا الرسالة دخلت قائمة الانتظار. راجع السجل بعد ثواني.", "Pending", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                lblStatus.Text = "Test message sent successfully"
                MessageBox.Show(serverReply, "Send Test Message", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

            ' Both the pending and success cases wait 1.5 seconds before refreshing, giving the
            ' server time to update the session info.
            Await Task.Delay(1500)
            Await RefreshSessionInfoAsync()
        Catch ex As Exception
            lblStatus.Text = "Send test failed"
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

End Class
