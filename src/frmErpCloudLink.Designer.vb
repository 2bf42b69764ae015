Partial Class frmErpCloudLink

    Private ReadOnly address As New TextBox()
    Private ReadOnly token As New TextBox() With {.UseSystemPasswordChar = True}
    Private ReadOnly history As New DateTimePicker() With {.Format = DateTimePickerFormat.Short}
    Private ReadOnly interval As New NumericUpDown() With {.Minimum = 2, .Maximum = 1440, .Value = 5}
    Private ReadOnly enabledSync As New CheckBox() With {.Text = "تشغيل المزامنة التلقائية أثناء فتح البرنامج", .AutoSize = True}
    Private ReadOnly branchOnly As New CheckBox() With {.Text = "هذه قاعدة بيانات الفرع المحدد فقط، وليست تجميع بيانات عدة فروع", .AutoSize = True}
    Private ReadOnly target As New Label() With {.AutoSize = True, .ForeColor = Color.DarkCyan}
    Private ReadOnly statusText As New TextBox() With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Vertical, .Dock = DockStyle.Fill}
    Private ReadOnly actions As New FlowLayoutPanel() With {.AutoSize = True, .Dock = DockStyle.Fill}
    Private ReadOnly syncBar As New ProgressBar() With {.Dock = DockStyle.Fill, .Height = 20}
    Private ReadOnly syncLabel As New Label() With {.AutoSize = True, .ForeColor = Color.DarkCyan}
    Private ReadOnly elapsedLabel As New Label() With {.AutoSize = True}
    Private ReadOnly syncClock As New Timer() With {.Interval = 1000}

End Class
