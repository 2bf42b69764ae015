''' <summary>
''' Lets the user edit, save and test a ZK device's connection settings: address, port, machine
''' number and communication key. The form fills its controls from ZkAttendanceHelper.LoadZkSettings
''' when it loads. ReadSettings turns the controls into a validated ZkDeviceSettings, and both Save
''' and Test call it. Test reads the device through RunZkInSta without blocking the form. The shared
''' busy flag stops a second test and stops the form from closing until the running test finishes.
''' </summary>
Public Class frmZkDeviceSettings

    ''' <summary>
    ''' True only while a device test is awaited; the Finally block in btnTest_Click resets it.
    ''' </summary>
    Private busy As Boolean

    Private Sub frmZkDeviceSettings_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Dim s = ZkAttendanceHelper.LoadZkSettings(cs)
            txtAddress.Text = s.Address
            numPort.Value = s.Port
            numMachine.Value = s.MachineNumber
            txtCommKey.Text = s.CommKey.ToString()
        Catch ex As Exception
            ' If loading fails, the controls keep their designer values and the status label shows
            ' the error.
            lblStatus.Text = ex.Message
        End Try
    End Sub

    Private Function ReadSettings() As ZkDeviceSettings
        Dim commKey As Integer
        ' A blank key is allowed and leaves commKey at 0, but text such as "12a" fails TryParse
        ' and throws.
        If txtCommKey.Text.Trim() <> "" AndAlso Not Integer.TryParse(txtCommKey.Text.Trim(), commKey) Then
            Throw New ArgumentException("كلمة مرور الاتصال يجب أن تكون رقمًا.")
        End If
        Dim s As New ZkDeviceSettings With {
            .Address = txtAddress.Text.Trim(),
            .Port = Convert.ToInt32(numPort.Value),
            .MachineNumber = Convert.ToInt32(numMachine.Value),
            .CommKey = commKey
        }
        ' Validation errors propagate to the caller's Catch, which shows them in lblStatus.
        ZkAttendanceHelper.ValidateZkSettings(s)
        Return s
    End Function

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Try
            ' Saving does not contact the device, so the message asks the user to test the
            ' connection.
            ZkAttendanceHelper.SaveZkSettings(cs, ReadSettings())
            lblStatus.Text = "تم حفظ الإعدادات. اختبر الاتصال للتأكد من توفر الجهاز."
        Catch ex As Exception
            lblStatus.Text = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Any edit marks the last test result as stale; setting the controls during Load also raises
    ''' these events.
    ''' </summary>
    Private Sub ConnectionValuesChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
        txtAddress.TextChanged, numPort.ValueChanged, numMachine.ValueChanged, txtCommKey.TextChanged
        lblStatus.Text = "لم يتم اختبار إعدادات الاتصال الحالية."
        lblStatus.ForeColor = Drawing.Color.DarkSlateGray
    End Sub

    Private Async Sub btnTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTest.Click
        If busy Then Exit Sub
        Try
            ' Settings are read before busy is set, so invalid input fails without disabling
            ' anything.
            Dim s = ReadSettings()
            busy = True
            btnTest.Enabled = False
            btnSave.Enabled = False
            txtAddress.Enabled = False
            txtCommKey.Enabled = False
            numPort.Enabled = False
            numMachine.Enabled = False
            lblStatus.Text = "جارٍ الاتصال بالجهاز وقراءة رقمه التسلسلي..."

            ' The device read for a today-to-tomorrow range runs through RunZkInSta and is
            ' awaited, so the form stays responsive meanwhile.
            Dim result = Await ZkAttendanceHelper.RunZkInSta(Function()
                Return ZkAttendanceHelper.ReadZkDevice(
                    s, Date.Today, Date.Today.AddDays(1), True)
            End Function)

            lblStatus.Text = "متصل — الرقم التسلسلي: " & result.Serial & " | " & Date.Now.ToString("HH:mm:ss")
            lblStatus.ForeColor = Drawing.Color.DarkGreen
        Catch ex As Exception
            lblStatus.ForeColor = Drawing.Color.Firebrick
            lblStatus.Text = ex.Message
        Finally
            ' Runs on success or failure and re-enables every control that was disabled for the
            ' test.
            busy = False
            btnTest.Enabled = True
            btnSave.Enabled = True
            txtAddress.Enabled = True
            txtCommKey.Enabled = True
            numPort.Enabled = True
            numMachine.Enabled = True
        End Try
    End Sub

    Private Sub frmZkDeviceSettings_FormClosing(ByVal sender As System.Object, ByVal e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' Closing is refused while a test is pending, so the awaited code can still update this
        ' form's controls.
        If busy Then e.Cancel = True
    End Sub

End Class
