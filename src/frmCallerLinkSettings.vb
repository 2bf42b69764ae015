' Lets the user configure how a phone pairs with this computer for caller ID and SMS, and shows
' the settings as a QR code for the phone to scan. The stored host, port and pharmacy name are
' combined with the device fields into a pairing link, and RefreshQr draws that link as a QR
' image. Device records are read from and written to MobileLinkDeviceIntegration and shown in the
' grid. Choosing a grid row copies its columns back into the edit fields. Ringtone controls read
' and write CallerRingtone separately.
Imports System.Drawing.Imaging
Imports System.Net
Imports System.Net.Sockets
Imports System.Runtime.InteropServices
Imports ZXing
Imports ZXing.Common
Imports ZXing.QrCode

Public Class frmCallerLinkSettings

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub StyleActionButton(button As Button, colorValue As Color)
        button.BackColor = colorValue
        button.ForeColor = Color.White
        button.FlatStyle = FlatStyle.Flat
        button.UseVisualStyleBackColor = False
    End Sub

    Private Sub frmCallerLinkSettings_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        txtPharmacyName.Text = AppRuntimeSettings.GetSettingValue("CallerID", "PharmacyName", "الصيدلية")
        txtIp.Text = AppRuntimeSettings.GetSettingValue("CallerID", "Host", DetectLocalIp())
        ' NumericUpDown.Value throws if given a value outside Minimum..Maximum, so the stored port
        ' is clamped first; a stored value above Maximum becomes Maximum.
        numPort.Value = Math.Max(numPort.Minimum, Math.Min(numPort.Maximum, AppRuntimeSettings.GetIntegerSetting("CallerID", "Port", 17891)))
        ' Workstations must be bound before NewDevice, which selects the "*" value that only
        ' exists once LoadWorkstations has inserted it.
        LoadWorkstations()
        cmbOutboundSim.SelectedIndex = 0
        ' NewDevice runs before LoadDevices fills the grid, so its numbered default name counts
        ' the grid rows as they stand at that moment.
        NewDevice()
        LoadDevices()
        LoadRingSettings()
        RefreshQr()
    End Sub

    ''' <summary>
    ''' Keeps only non-loopback IPv4 addresses that start with the listed prefixes. A 192.168.0.x or
    ''' 192.168.1.x address wins; otherwise the first candidate is used. The fixed fallback is
    ''' returned when nothing matches or when the DNS lookup throws.
    ''' </summary>
    Private Function DetectLocalIp() As String
        Try
            Dim candidates As New List(Of String)()
            For Each address In Dns.GetHostAddresses(Dns.GetHostName())
                If address.AddressFamily <> AddressFamily.InterNetwork Then Continue For
                If IPAddress.IsLoopback(address) Then Continue For
                Dim value = address.ToString()
                If value.StartsWith("192.168.") OrElse value.StartsWith("10.") OrElse value.StartsWith("172.") Then
                    candidates.Add(value)
                End If
            Next

            Dim preferred = candidates.FirstOrDefault(Function(value) value.StartsWith("192.168.0.") OrElse value.StartsWith("192.168.1."))
            If Not String.IsNullOrWhiteSpace(preferred) Then Return preferred
            If candidates.Count > 0 Then Return candidates(0)
        Catch
        End Try
        Return "192.168.0.103"
    End Function

    Private Function PairingLink() As String
        ' Each free-text value goes through EscapeDataString so spaces or an ampersand cannot
        ' split the query string; a name of "A&B" becomes "A%26B". The port is an integer and
        ' needs no escaping.
        Return "torrevel://pair?" &
               "host=" & Uri.EscapeDataString(txtIp.Text.Trim()) &
               "&port=" & CInt(numPort.Value).ToString() &
               "&name=" & Uri.EscapeDataString(txtPharmacyName.Text.Trim()) &
               "&deviceId=" & Uri.EscapeDataString(txtDeviceId.Text.Trim()) &
               "&deviceName=" & Uri.EscapeDataString(txtDeviceName.Text.Trim()) &
               "&sim1=" & Uri.EscapeDataString(txtSim1.Text.Trim()) &
               "&sim2=" & Uri.EscapeDataString(txtSim2.Text.Trim())
    End Function

    Private Sub RefreshQr()
        Try
            Dim writer As New BarcodeWriterPixelData With {
                .Format = BarcodeFormat.QR_CODE,
                .Options = New QrCodeEncodingOptions With {
                    .Width = 290,
                    .Height = 290,
                    .Margin = 1,
                    .CharacterSet = "UTF-8"
                }
            }
            Dim pixels = writer.Write(PairingLink())
            ' BarcodeWriterPixelData yields 4 bytes per pixel, which matches Format32bppRgb. The
            ' row stride is therefore width*4, and one Marshal.Copy can fill the whole locked
            ' buffer.
            Dim bitmap As New Bitmap(pixels.Width, pixels.Height, PixelFormat.Format32bppRgb)
            Dim data = bitmap.LockBits(New Rectangle(0, 0, bitmap.Width, bitmap.Height), ImageLockMode.WriteOnly, PixelFormat.Format32bppRgb)
            Try
                Marshal.Copy(pixels.Pixels, 0, data.Scan0, pixels.Pixels.Length)
            Finally
                ' UnlockBits is in a Finally so the bitmap is released even if the copy throws.
                bitmap.UnlockBits(data)
            End Try
            ' The previous image is disposed before being replaced so each refresh does not leave
            ' a GDI bitmap behind.
            If picQr.Image IsNot Nothing Then picQr.Image.Dispose()
            picQr.Image = bitmap
            lblStatus.Text = "جاهز للمسح: " & txtIp.Text.Trim() & ":" & CStr(CInt(numPort.Value))
        Catch ex As Exception
            lblStatus.Text = "تعذر إنشاء QR: " & ex.Message
        End Try
    End Sub

    Private Sub btnDetectIp_Click(sender As Object, e As EventArgs) Handles btnDetectIp.Click
        txtIp.Text = DetectLocalIp()
        RefreshQr()
    End Sub

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        Dim parsedIp As IPAddress = Nothing
        ' The host is saved only if it parses as an IP address; a host name is rejected.
        If Not IPAddress.TryParse(txtIp.Text.Trim(), parsedIp) Then
            MessageBox.Show("عنوان الكمبيوتر غير صحيح.", "ربط الموبايل", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        AppRuntimeSettings.SetSettingValue("CallerID", "PharmacyName", txtPharmacyName.Text.Trim())
        AppRuntimeSettings.SetSettingValue("CallerID", "Host", txtIp.Text.Trim())
        AppRuntimeSettings.SetIntegerSetting("CallerID", "Port", CInt(numPort.Value))

        ' The listener is restarted so the newly saved host and port take effect. The QR is
        ' redrawn only when the restart succeeds, so a failed start leaves the previous image in
        ' place.
        CallerIdIntegration.StopListening()
        CallerIdIntegration.Start()
        If Not CallerIdIntegration.IsListening Then
            lblStatus.Text = "فشل تشغيل خدمة الاتصال: " & CallerIdIntegration.LastStartError
            MessageBox.Show(lblStatus.Text, "ربط الموبايل", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            RefreshQr()
            MessageBox.Show("تم حفظ الإعدادات وتحديث QR.", "ربط الموبايل", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        CallerRingtone.StopSound()
        Close()
    End Sub

    Private Sub LoadRingSettings()
        txtRingFile.Text = CallerRingtone.SoundFile()
        trkRingVolume.Value = CallerRingtone.Volume()
        chkRingMuted.Checked = CallerRingtone.IsMuted()
        lblRingVolume.Text = trkRingVolume.Value.ToString() & "%"
    End Sub

    ''' <summary>
    ''' CallerRingtone.Play takes no arguments, so the ring settings are saved before testing; this
    ''' makes the test use the file, volume and mute values currently on screen.
    ''' </summary>
    Private Sub SaveRingSettings()
        CallerRingtone.Save(txtRingFile.Text, trkRingVolume.Value, chkRingMuted.Checked)
    End Sub

    Private Sub trkRingVolume_Scroll(sender As Object, e As EventArgs) Handles trkRingVolume.Scroll
        lblRingVolume.Text = trkRingVolume.Value.ToString() & "%"
    End Sub

    Private Sub btnChooseRing_Click(sender As Object, e As EventArgs) Handles btnChooseRing.Click
        Using dialog As New OpenFileDialog()
            dialog.Filter = "ملفات الصوت|*.wav;*.mp3;*.wma|كل الملفات|*.*"
            If dialog.ShowDialog(Me) = DialogResult.OK Then
                txtRingFile.Text = dialog.FileName
            End If
        End Using
    End Sub

    Private Sub btnTestRing_Click(sender As Object, e As EventArgs) Handles btnTestRing.Click
        SaveRingSettings()
        CallerRingtone.Play()
    End Sub

    Private Sub btnStopRing_Click(sender As Object, e As EventArgs) Handles btnStopRing.Click
        CallerRingtone.StopSound()
    End Sub

    Private Sub btnSaveRing_Click(sender As Object, e As EventArgs) Handles btnSaveRing.Click
        SaveRingSettings()
        CallerRingtone.StopSound()
        MessageBox.Show("تم حفظ إعدادات الجرس لهذا الكمبيوتر.", "جرس المكالمات", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ''' <summary>
    ''' Resets the edit fields for a new device, using a fresh 32-hex-digit GUID as its id, then
    ''' redraws the QR with that id.
    ''' </summary>
    Private Sub NewDevice()
        txtDeviceId.Text = Guid.NewGuid().ToString("N")
        txtDeviceName.Text = "موبايل " & (dgvDevices.Rows.Count + 1).ToString()
        txtSim1.Clear()
        txtSim2.Clear()
        cmbAssignedComputer.SelectedValue = "*"
        cmbOutboundSim.SelectedIndex = 0
        chkDeviceCalls.Checked = True
        chkDeviceSms.Checked = True
        chkDeviceActive.Checked = True
        RefreshQr()
    End Sub

    Private Sub LoadWorkstations()
        Dim table = MobileLinkDeviceIntegration.GetWorkstations()
        ' A synthetic "*" row is inserted at index 0 so "all computers" can be chosen alongside
        ' the real workstations.
        Dim allRow = table.NewRow()
        allRow("ComputerName") = "*"
        allRow("DisplayName") = "كل الأجهزة"
        allRow("LastSeenAt") = DateTime.Now
        table.Rows.InsertAt(allRow, 0)
        cmbAssignedComputer.DisplayMember = "DisplayName"
        cmbAssignedComputer.ValueMember = "ComputerName"
        cmbAssignedComputer.DataSource = table
    End Sub

    Private Sub LoadDevices()
        Try
            dgvDevices.DataSource = MobileLinkDeviceIntegration.GetDevices()
            ' The column with this name is hidden when present; the rows still carry its values
            ' for code that reads cells by index.
            If dgvDevices.Columns.Contains("كود الموبايل") Then dgvDevices.Columns("كود الموبايل").Visible = False
        Catch ex As Exception
            lblStatus.Text = "تعذر تحميل الموبايلات: " & ex.Message
        End Try
    End Sub

    Private Sub btnNewDevice_Click(sender As Object, e As EventArgs) Handles btnNewDevice.Click
        NewDevice()
    End Sub

    Private Sub btnSaveDevice_Click(sender As Object, e As EventArgs) Handles btnSaveDevice.Click
        If txtDeviceName.Text.Trim() = "" Then
            MessageBox.Show("اكتب اسم الموبايل.", "ربط الموبايل", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        ' A SIM 1 number of at least 7 characters is required whenever calls or SMS are enabled.
        ' SIM 2 is checked only when SMS goes out through it (index 1).
        If (chkDeviceCalls.Checked OrElse chkDeviceSms.Checked) AndAlso txtSim1.Text.Trim().Length < 7 Then
            MessageBox.Show("اكتب رقم موبايل SIM 1 كاملاً.", "ربط الموبايل", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtSim1.Focus()
            Exit Sub
        End If
        If chkDeviceSms.Checked AndAlso cmbOutboundSim.SelectedIndex = 1 AndAlso txtSim2.Text.Trim().Length < 7 Then
            MessageBox.Show("اخترت الإرسال من SIM 2؛ اكتب رقم الشريحة الثانية كاملاً.", "ربط الموبايل", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtSim2.Focus()
            Exit Sub
        End If

        Dim selectedComputer As String = Convert.ToString(cmbAssignedComputer.SelectedValue)
        ' Convert.ToString returns "" for Nothing, so having no selection falls back to "*".
        If selectedComputer = "" Then selectedComputer = "*"
        MobileLinkDeviceIntegration.SaveDevice(
            txtDeviceId.Text.Trim(),
            txtDeviceName.Text.Trim(),
            txtSim1.Text.Trim(),
            txtSim2.Text.Trim(),
            selectedComputer,
            cmbOutboundSim.SelectedIndex + 1,
            chkDeviceCalls.Checked,
            chkDeviceSms.Checked,
            chkDeviceActive.Checked)
        ' The id is captured before LoadDevices because rebinding the grid can raise
        ' SelectionChanged, which overwrites txtDeviceId from whichever row becomes current.
        Dim savedDeviceId = txtDeviceId.Text.Trim()
        LoadDevices()
        For Each gridRow As DataGridViewRow In dgvDevices.Rows
            If gridRow.Cells.Count > 1 AndAlso Convert.ToString(gridRow.Cells(0).Value) = savedDeviceId Then
                ' The saved device is selected again by matching cell 0. The current cell is set
                ' to cell 1 rather than cell 0, which holds the id.
                dgvDevices.CurrentCell = gridRow.Cells(1)
                Exit For
            End If
        Next
        RefreshQr()
        MessageBox.Show("تم حفظ الموبايل في قاعدة البيانات. امسح QR بهذا الموبايل.", "ربط الموبايل", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Private Sub dgvDevices_SelectionChanged(sender As Object, e As EventArgs) Handles dgvDevices.SelectionChanged
        ' Rows are read by position and need at least 9 cells, in the order id, name, SIM 1, SIM
        ' 2, computer, outbound SIM, calls, SMS, active. Shorter rows are ignored.
        If dgvDevices.CurrentRow Is Nothing OrElse dgvDevices.CurrentRow.Cells.Count < 9 Then Exit Sub
        Dim row = dgvDevices.CurrentRow
        txtDeviceId.Text = Convert.ToString(row.Cells(0).Value)
        txtDeviceName.Text = Convert.ToString(row.Cells(1).Value)
        txtSim1.Text = Convert.ToString(row.Cells(2).Value)
        txtSim2.Text = Convert.ToString(row.Cells(3).Value)
        Dim computerName = Convert.ToString(row.Cells(4).Value)
        ' The grid shows the all-computers display text rather than "*", so that text is mapped
        ' back to "*" to match the combo's value.
        cmbAssignedComputer.SelectedValue = If(computerName = "كل الأجهزة", "*", computerName)
        ' The stored SIM number is converted back to a combo index and clamped to 0..1. For
        ' example, "2" gives 1, while an empty value gives Val 0, then -1, which is clamped to 0.
        cmbOutboundSim.SelectedIndex = Math.Max(0, Math.Min(1, CInt(Val(Convert.ToString(row.Cells(5).Value))) - 1))
        chkDeviceCalls.Checked = Convert.ToBoolean(row.Cells(6).Value)
        chkDeviceSms.Checked = Convert.ToBoolean(row.Cells(7).Value)
        chkDeviceActive.Checked = Convert.ToBoolean(row.Cells(8).Value)
        RefreshQr()
    End Sub

End Class
