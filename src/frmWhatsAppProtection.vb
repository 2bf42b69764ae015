''' <summary>
''' A settings form for the message guard with three areas: the guard settings, a grid of phone
''' numbers that have opted out of messages, and a send log for a chosen date range. On load it
''' fills them in order: settings first, then the opt-out grid, then the log for the last seven
''' days. Every read and write goes through shared methods of WhatsAppGuard. After each save, add or
''' remove, the form reloads the affected fields or grid, so what is shown matches what was stored.
''' </summary>
Public Class frmWhatsAppProtection

    Private Sub frmWhatsAppProtection_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        LoadSettings()
        LoadOptOuts()
        ' AddDays(-6) together with a To date of today gives a seven-day window, so on the 10th
        ' the log covers the 4th through the 10th.
        dtpLogFrom.Value = Date.Today.AddDays(-6)
        dtpLogTo.Value = Date.Today
        LoadLog()
    End Sub

    '==========================================================================
    ' الإعدادات
    '==========================================================================

    Private Sub LoadSettings()
        Dim s = WhatsAppGuard.LoadGuardSettings()
        chkEnabled.Checked = s.Enabled
        ' Values are clamped to the control's range because setting a NumericUpDown Value outside
        ' Minimum..Maximum throws. For example, a stored limit of 5000 on a control with a maximum
        ' of 1000 is shown as 1000.
        numDailyLimit.Value = Math.Max(numDailyLimit.Minimum, Math.Min(numDailyLimit.Maximum, CDec(s.DailyLimit)))
        numMinDelay.Value = Math.Max(numMinDelay.Minimum, Math.Min(numMinDelay.Maximum, CDec(s.MinDelaySec)))
        numMaxDelay.Value = Math.Max(numMaxDelay.Minimum, Math.Min(numMaxDelay.Maximum, CDec(s.MaxDelaySec)))
        ' Only the time of day is kept, added to today's date. Stored text that fails to parse
        ' falls back to 22:00 for the start of quiet hours and 09:00 for the end.
        dtpQuietFrom.Value = Date.Today.Add(ParseTime(s.QuietFrom, New TimeSpan(22, 0, 0)))
        dtpQuietTo.Value = Date.Today.Add(ParseTime(s.QuietTo, New TimeSpan(9, 0, 0)))
        txtOptOutWords.Text = s.OptOutWords
        ' Shows today's sent count against the daily limit. A quiet-hours note is appended only
        ' when IsQuietNow returns True for these settings.
        lblToday.Text = "اتبعت النهارده: " & WhatsAppGuard.CountSentToday().ToString() & " من " & s.DailyLimit.ToString() &
            If(WhatsAppGuard.IsQuietNow(s, Nothing), "   (دلوقتي ساعات هدوء)", "")
    End Sub

    ''' <summary>
    ''' Returns the fallback for empty, missing or unparseable text. "23:30" parses to 23 hours 30
    ''' minutes.
    ''' </summary>
    Private Shared Function ParseTime(value As String, fallback As TimeSpan) As TimeSpan
        Dim t As TimeSpan
        If TimeSpan.TryParse(value, t) Then Return t
        Return fallback
    End Function

    Private Sub btnSaveSettings_Click(sender As Object, e As EventArgs) Handles btnSaveSettings.Click
        ' Raises the maximum delay to the minimum before saving, so the stored maximum is never
        ' below the minimum. For example, min 20 and max 10 are saved as 20 and 20.
        If numMaxDelay.Value < numMinDelay.Value Then numMaxDelay.Value = numMinDelay.Value
        Try
            ' Times are written in 24-hour "HH:mm" form, which ParseTime can read back on the next
            ' load.
            WhatsAppGuard.SaveGuardSettings(New WhatsAppGuard.GuardSettings() With {
                .Enabled = chkEnabled.Checked,
                .DailyLimit = CInt(numDailyLimit.Value),
                .MinDelaySec = CInt(numMinDelay.Value),
                .MaxDelaySec = CInt(numMaxDelay.Value),
                .QuietFrom = dtpQuietFrom.Value.ToString("HH:mm"),
                .QuietTo = dtpQuietTo.Value.ToString("HH:mm"),
                .OptOutWords = txtOptOutWords.Text
            })
            ' Reloading shows the values as stored and refreshes today's count label.
            LoadSettings()
            MessageBox.Show("تم الحفظ لكل الأجهزة.", "الحماية من الحظر", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "الحماية من الحظر", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    '==========================================================================
    ' قائمة الموقوف عنهم
    '==========================================================================

    Private Sub LoadOptOuts()
        ' The grid is cleared first, so reloading after an add or remove does not duplicate rows.
        dgvOptOut.Rows.Clear()
        Try
            For Each r As DataRow In WhatsAppGuard.LoadOptOuts().Rows
                ' The Source cell gets " — " plus the user only when ByUser is non-empty. PhoneKey
                ' goes in the last column, which the remove button reads through colOptKey.
                dgvOptOut.Rows.Add(
                    r("Phone").ToString(),
                    r("CustomerName").ToString(),
                    Convert.ToDateTime(r("OptedOutAt")).ToString("dd/MM/yyyy hh:mm tt"),
                    r("Source").ToString() & If(r("ByUser").ToString() <> "", " — " & r("ByUser").ToString(), ""),
                    r("MessageText").ToString(),
                    r("PhoneKey").ToString())
            Next
            ' If the load throws partway through, the caption keeps its old count while the grid
            ' holds only the rows added before the failure.
            tabOptOut.Text = "أرقام موقوف عنها الرسائل (" & dgvOptOut.Rows.Count.ToString() & ")"
        Catch ex As Exception
            MessageBox.Show(ex.Message, "الأرقام الموقوفة", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnAddOptOut_Click(sender As Object, e As EventArgs) Handles btnAddOptOut.Click
        ' The length check runs on the normalized key, not the raw text. A key shorter than 8
        ' characters is rejected before anything is stored.
        If WhatsAppGuard.PhoneKey(txtAddPhone.Text).Length < 8 Then
            MessageBox.Show("اكتب رقم موبايل صحيح.", "إيقاف رقم", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        Try
            ' Manual entries have an empty name and message, and record the current Windows user
            ' name as the one who added them.
            WhatsAppGuard.AddOptOut(txtAddPhone.Text.Trim(), "", "يدوي من الإعدادات", "", Environment.UserName)
            txtAddPhone.Clear()
            LoadOptOuts()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "إيقاف رقم", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnRemoveOptOut_Click(sender As Object, e As EventArgs) Handles btnRemoveOptOut.Click
        If dgvOptOut.CurrentRow Is Nothing Then Return
        Dim phone = Convert.ToString(dgvOptOut.CurrentRow.Cells(colOptPhone.Index).Value)
        If MessageBox.Show("ترجّع الرسائل للرقم " & phone & "؟" & vbCrLf &
                           "اعمل كده بس لو العميل نفسه طلب.", "رجوع الرسائل",
                           MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
            Return
        End If
        Try
            ' Removal uses the hidden key column rather than the displayed phone, so it matches
            ' the key the entry was stored under.
            WhatsAppGuard.RemoveOptOut(Convert.ToString(dgvOptOut.CurrentRow.Cells(colOptKey.Index).Value))
            LoadOptOuts()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "رجوع الرسائل", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    '==========================================================================
    ' سجل الإرسال
    '==========================================================================

    Private Sub LoadLog()
        dgvLog.Rows.Clear()
        ' The counters are declared outside the Try, so the summary is still written after a load
        ' error, showing the counts reached before the failure.
        Dim sent As Integer = 0, failed As Integer = 0, deferred As Integer = 0
        Try
            For Each r As DataRow In WhatsAppGuard.LoadSendLog(dtpLogFrom.Value, dtpLogTo.Value).Rows
                Dim result = r("Result").ToString()
                Dim idx = dgvLog.Rows.Add(
                    Convert.ToDateTime(r("SentAt")).ToString("dd/MM hh:mm:ss tt"),
                    r("Phone").ToString(),
                    r("Kind").ToString(),
                    r("Method").ToString(),
                    WhatsAppGuard.ResultText(result),
                    r("Reason").ToString(),
                    r("Preview").ToString(),
                    r("UserName").ToString(),
                    r("DeviceName").ToString())
                ' Any result other than "sent" or "failed" counts as deferred and is coloured
                ' orange. For example, rows with sent, failed and blocked give 1, 1 and 1.
                Select Case result
                    Case "sent"
                        sent += 1
                        dgvLog.Rows(idx).DefaultCellStyle.ForeColor = Color.SeaGreen
                    Case "failed"
                        failed += 1
                        dgvLog.Rows(idx).DefaultCellStyle.ForeColor = Color.Firebrick
                    Case Else
                        deferred += 1
                        dgvLog.Rows(idx).DefaultCellStyle.ForeColor = Color.DarkOrange
                End Select
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message, "سجل الإرسال", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        lblLogSummary.Text = "اتبعت: " & sent.ToString() & "   فشل: " & failed.ToString() & "   اتأجل/اتمنع: " & deferred.ToString()
    End Sub

    ''' <summary>
    ''' Re-reads only the log, using the current date pickers. Settings and opt-outs are not
    ''' reloaded.
    ''' </summary>
    Private Sub btnLoadLog_Click(sender As Object, e As EventArgs) Handles btnLoadLog.Click
        LoadLog()
    End Sub

End Class
