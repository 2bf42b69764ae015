Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports System.IO
Imports System.Text

''' <summary>
''' Company information screen: the Company row that reports print (name, address, phones, e-mail,
''' tax numbers, logo) and the print settings that CompanySettingsHelper reads — the sales and
''' electronic-receipt modes in the Company row, and the [PrintSettings] section of
''' WhatsAppSettings.ini (modes, printers, barcode label layout, receipt ending text).
''' </summary>
Partial Public Class frmCompany
    Inherits Form

    ''' <summary>
    ''' This is the name of the ini section that SavePrintSettings replaces; headers are matched
    ''' against it ignoring case and surrounding spaces.
    ''' </summary>
    Private Const PrintSettingsSection As String = "PrintSettings"
    ''' <summary>
    ''' The index of each entry is the stored mode number, from 0 to 2. All four mode combos share
    ''' this list, so an index means the same mode in each.
    ''' </summary>
    Private Shared ReadOnly PrintModes As String() = {"بدون طباعة", "معاينة قبل الطباعة", "طباعة مباشرة"}

    Private ReadOnly txtCompanyName As New TextBox() With {.MaxLength = 200}
    Private ReadOnly txtAddress As New TextBox() With {.MaxLength = 250}
    Private ReadOnly txtContactNo As New TextBox() With {.MaxLength = 150}
    Private ReadOnly txtEmailID As New TextBox() With {.MaxLength = 150}
    Private ReadOnly txtTIN As New TextBox() With {.MaxLength = 150}
    Private ReadOnly txtSTNo As New TextBox() With {.MaxLength = 150}
    Private ReadOnly txtCIN As New TextBox() With {.MaxLength = 150}
    Private ReadOnly picLogo As New PictureBox() With {.Height = 90, .SizeMode = PictureBoxSizeMode.Zoom, .BorderStyle = BorderStyle.FixedSingle}
    Private ReadOnly cmbSalesPrintMode As New ComboBox() With {.DropDownStyle = ComboBoxStyle.DropDownList}
    Private ReadOnly cmbReportPrintMode As New ComboBox() With {.DropDownStyle = ComboBoxStyle.DropDownList}
    Private ReadOnly cmbBarcodePrintMode As New ComboBox() With {.DropDownStyle = ComboBoxStyle.DropDownList}
    Private ReadOnly cmbElectronicReceiptMode As New ComboBox() With {.DropDownStyle = ComboBoxStyle.DropDownList}
    ''' <summary>
    ''' The printer combos are left editable, so a name that is not in the installed list, for
    ''' example when printer enumeration fails, can still be typed and saved as text.
    ''' </summary>
    Private ReadOnly cmbSalesPrinter As New ComboBox()
    Private ReadOnly cmbBarcodePrinter As New ComboBox()
    Private ReadOnly cmbReportPrinter As New ComboBox()
    Private ReadOnly cmbEtaxPrinter As New ComboBox()
    Private ReadOnly cmbShiftClosePrinter As New ComboBox()
    Private ReadOnly cmbBarcodeLayout As New ComboBox() With {.DropDownStyle = ComboBoxStyle.DropDownList}
    Private ReadOnly txtReceiptEnding As New TextBox()
    Private ReadOnly chkReceiptCustomerCode As New CheckBox() With {.Text = "طباعة كود العميل قبل اسمه في الإيصال", .AutoSize = True}
    Private WithEvents btnBrowseLogo As New Button() With {.Text = "اختيار الشعار", .AutoSize = True}
    Private WithEvents btnClearLogo As New Button() With {.Text = "حذف الشعار", .AutoSize = True}
    Private WithEvents btnSave As New Button() With {.Text = "حفظ", .Width = 140, .Height = 40, .BackColor = Color.ForestGreen, .ForeColor = Color.White}
    Private WithEvents btnClose As New Button() With {.Text = "إغلاق", .Width = 140, .Height = 40}
    Private ReadOnly txtTalbatUrl As New TextBox()
    Private ReadOnly txtTalbatUser As New TextBox()
    ''' <summary>
    ''' The password is masked on screen and, unlike the other Talabat text fields, is saved without
    ''' trimming, so leading or trailing spaces stay part of it.
    ''' </summary>
    Private ReadOnly txtTalbatPassword As New TextBox() With {.UseSystemPasswordChar = True}
    ''' <summary>
    ''' The stored Talabat numbers are clamped into these ranges by ShowTalbatSettings before
    ''' display, so an out-of-range stored value shows as the nearest limit.
    ''' </summary>
    Private ReadOnly numTalbatPort As New NumericUpDown() With {.Minimum = 1, .Maximum = 65535}
    Private ReadOnly txtTalbatActiveFile As New TextBox()
    Private ReadOnly txtTalbatDeactiveFile As New TextBox()
    Private ReadOnly numTalbatMinQty As New NumericUpDown() With {.Minimum = 0, .Maximum = 100000, .DecimalPlaces = 2}
    Private ReadOnly numTalbatInterval As New NumericUpDown() With {.Minimum = 1, .Maximum = 10080}
    Private ReadOnly numTalbatDelay As New NumericUpDown() With {.Minimum = 0, .Maximum = 3600}
    Private ReadOnly chkTalbatIncludeBarcode As New CheckBox() With {.Text = "إرسال الباركود في الملف", .AutoSize = True}
    Private ReadOnly chkTalbatAutoSync As New CheckBox() With {.Text = "إرسال تلقائي أثناء فتح البرنامج", .AutoSize = True}
    Private ReadOnly lblTalbatStatus As New Label() With {.AutoSize = True, .MaximumSize = New Size(440, 0)}
    Private WithEvents btnTalbatSave As New Button() With {.Text = "حفظ إعدادات طلبات", .AutoSize = True, .Height = 36}
    Private WithEvents btnTalbatSend As New Button() With {.Text = "إرسال الملف الآن", .AutoSize = True, .Height = 36}
    ''' <summary>
    ''' These are the raw logo bytes written to the Logo column. An empty array means no logo. A
    ''' stored value that cannot be decoded is still kept here and written back unchanged.
    ''' </summary>
    Private _logo As Byte() = New Byte() {}
    ''' <summary>
    ''' This is the Talabat settings object last loaded; the Talabat save edits it in place. It is
    ''' Nothing before loading, and a CompanyId of 0 or less means no company row was known when it
    ''' was read.
    ''' </summary>
    Private _talbat As TalbatStockSyncSettings

    Public Sub New()
        Text = "بيانات الشركة / المؤسسة"
        Size = New Size(760, 820)
        StartPosition = FormStartPosition.CenterParent
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        Font = New Font("Tahoma", 10.0F)

        ' The three tabs are added to Controls before the bottom button bar; WinForms docks the
        ' last-added control first, so the bar takes its strip and the tabs fill the rest.
        Dim tabs As New TabControl() With {.Dock = DockStyle.Fill, .RightToLeftLayout = True}
        Dim panel As TableLayoutPanel = AddTab(tabs, "بيانات الشركة")
        AddRow(panel, "اسم الشركة / الصيدلية", txtCompanyName)
        AddRow(panel, "العنوان", txtAddress)
        AddRow(panel, "التليفون", txtContactNo)
        AddRow(panel, "البريد الإلكتروني", txtEmailID)
        AddRow(panel, "رقم التسجيل الضريبي", txtTIN)
        AddRow(panel, "رقم البطاقة الضريبية", txtSTNo)
        AddRow(panel, "رقم السجل التجاري", txtCIN)
        AddRow(panel, "الشعار", picLogo)
        AddRow(panel, "", Buttons(btnBrowseLogo, btnClearLogo))
        ' The same three print modes are offered for sales, reports, barcodes and electronic
        ' receipts.
        For Each combo In {cmbSalesPrintMode, cmbReportPrintMode, cmbBarcodePrintMode, cmbElectronicReceiptMode}
            combo.Items.AddRange(PrintModes)
        Next
        ' The index of the chosen layout is what SavePrintSettings writes as
        ' BarcodeLabelLayoutMode.
        cmbBarcodeLayout.Items.AddRange(New Object() {"ملصق واحد لكل صنف", "صنفين في الملصق"})
        panel = AddTab(tabs, "الطباعة")
        AddRow(panel, "طباعة فاتورة البيع", cmbSalesPrintMode)
        AddRow(panel, "طباعة التقارير", cmbReportPrintMode)
        AddRow(panel, "طباعة الباركود", cmbBarcodePrintMode)
        AddRow(panel, "الإيصال الإلكتروني", cmbElectronicReceiptMode)
        AddRow(panel, "طابعة فواتير البيع", cmbSalesPrinter)
        AddRow(panel, "طابعة الباركود", cmbBarcodePrinter)
        AddRow(panel, "طابعة التقارير", cmbReportPrinter)
        AddRow(panel, "طابعة الإيصال الإلكتروني", cmbEtaxPrinter)
        AddRow(panel, "طابعة تقفيل الشيفت", cmbShiftClosePrinter)
        AddRow(panel, "شكل ملصق الباركود", cmbBarcodeLayout)
        AddRow(panel, "نص آخر الإيصال", txtReceiptEnding)
        AddRow(panel, "", chkReceiptCustomerCode)
        panel = AddTab(tabs, "ملف المخزون لطلبات")
        AddRow(panel, "عنوان السيرفر (sftp:// أو ftp://)", txtTalbatUrl)
        AddRow(panel, "اسم المستخدم", txtTalbatUser)
        AddRow(panel, "كلمة المرور", txtTalbatPassword)
        AddRow(panel, "المنفذ", numTalbatPort)
        AddRow(panel, "اسم ملف الأصناف المتاحة", txtTalbatActiveFile)
        AddRow(panel, "اسم ملف الأصناف غير المتاحة", txtTalbatDeactiveFile)
        AddRow(panel, "أقل كمية للإتاحة", numTalbatMinQty)
        AddRow(panel, "الإرسال كل (دقيقة)", numTalbatInterval)
        AddRow(panel, "انتظار بين الملفين (ثانية)", numTalbatDelay)
        AddRow(panel, "", chkTalbatIncludeBarcode)
        AddRow(panel, "", chkTalbatAutoSync)
        AddRow(panel, "", Buttons(btnTalbatSave, btnTalbatSend))
        AddRow(panel, "آخر إرسال", lblTalbatStatus)
        Controls.Add(tabs)
        Controls.Add(Buttons(btnSave, btnClose))
        ' The last control in the collection is the button bar added on the line above.
        Controls(Controls.Count - 1).Dock = DockStyle.Bottom
        ' Enter triggers Save and Escape triggers Close.
        AcceptButton = btnSave
        CancelButton = btnClose
    End Sub

    ''' <summary>
    ''' Each tab holds a two-column table: captions sit in a fixed 230-pixel column and fields take
    ''' the rest. AutoScroll lets long tabs scroll.
    ''' </summary>
    Private Shared Function AddTab(tabs As TabControl, caption As String) As TableLayoutPanel
        Dim page As New TabPage(caption)
        Dim panel As New TableLayoutPanel() With {.Dock = DockStyle.Fill, .ColumnCount = 2, .Padding = New Padding(12), .AutoScroll = True}
        panel.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 230))
        panel.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        page.Controls.Add(panel)
        tabs.TabPages.Add(page)
        Return panel
    End Function

    Private Shared Function Buttons(ParamArray items As Button()) As FlowLayoutPanel
        Dim flow As New FlowLayoutPanel() With {.AutoSize = True}
        flow.Controls.AddRange(items)
        Return flow
    End Function

    ''' <summary>
    ''' Each call appends one auto-sized row at the current RowCount and places the caption and
    ''' field at explicit cells. Button groups, check boxes and labels keep their natural size;
    ''' every other field is stretched to fill its cell.
    ''' </summary>
    Private Shared Sub AddRow(panel As TableLayoutPanel, caption As String, field As Control)
        Dim row As Integer = panel.RowCount
        panel.RowCount += 1
        panel.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        panel.Controls.Add(New Label() With {.Text = caption, .AutoSize = True, .Margin = New Padding(3, 8, 3, 3)}, 0, row)
        If Not TypeOf field Is FlowLayoutPanel AndAlso Not TypeOf field Is CheckBox AndAlso Not TypeOf field Is Label Then field.Dock = DockStyle.Fill
        panel.Controls.Add(field, 1, row)
    End Sub

    ''' <summary>
    ''' Installed printers fill every printer combo. Name, address, phone, e-mail and logo are read
    ''' directly from the Company row, and the remaining fields come from the settings snapshot. Any
    ''' failure after printer listing, including a stored index out of range for a combo, ends the
    ''' load with one error message.
    ''' </summary>
    Private Sub frmCompany_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Dim printers As New List(Of String)()
            ' This inner Try lets printer enumeration fail without stopping the load; the combos
            ' are then left empty but still editable.
            Try
                For Each printerName As String In PrinterSettings.InstalledPrinters
                    printers.Add(printerName)
                Next
            Catch
                ' No printing system on this machine: printer names can still be typed.
            End Try
            For Each combo In {cmbSalesPrinter, cmbBarcodePrinter, cmbReportPrinter, cmbEtaxPrinter, cmbShiftClosePrinter}
                combo.Items.AddRange(printers.ToArray())
            Next

            Dim settings As CompanySettingsSnapshot = CompanySettingsHelper.GetCompanySettings(cs)
            Using cn As New SqlConnection(cs)
                cn.Open()
                ' TOP 1 ORDER BY ID reads the row with the lowest ID, the same row SaveCompany
                ' updates. ISNULL turns NULL columns into empty strings so GetString does not
                ' fail, and RTRIM removes trailing padding.
                Using cmd As New SqlCommand("SELECT TOP 1 RTRIM(ISNULL(CompanyName,N'')), ISNULL(Address,N''), RTRIM(ISNULL(ContactNo,N'')), RTRIM(ISNULL(EmailID,N'')), Logo FROM dbo.Company ORDER BY ID", cn)
                    Using reader As SqlDataReader = cmd.ExecuteReader()
                        ' With no Company row the fields stay empty, and the next save inserts the
                        ' row.
                        If reader.Read() Then
                            txtCompanyName.Text = reader.GetString(0)
                            txtAddress.Text = reader.GetString(1).Trim()
                            txtContactNo.Text = reader.GetString(2)
                            txtEmailID.Text = reader.GetString(3)
                            SetLogo(If(reader.IsDBNull(4), New Byte() {}, CType(reader.GetValue(4), Byte())))
                        End If
                    End Using
                End Using
            End Using
            txtTIN.Text = settings.TIN
            txtSTNo.Text = settings.STNo
            txtCIN.Text = settings.CIN
            ' Each stored mode must be 0 to 2 and the layout 0 or 1; any other value makes the
            ' SelectedIndex assignment throw, which the outer Catch reports as a load failure.
            cmbSalesPrintMode.SelectedIndex = settings.SalesPrintMode
            cmbReportPrintMode.SelectedIndex = settings.ReportPrintMode
            ' The barcode mode is read from its persisted setting with a default of 1, then passed
            ' through the same normalisation used for the sales mode before becoming an index.
            cmbBarcodePrintMode.SelectedIndex = CompanySettingsHelper.NormalizeSalesPrintMode(CompanySettingsHelper.GetPersistedBarcodePrintMode(1))
            cmbElectronicReceiptMode.SelectedIndex = settings.ElectronicReceiptMode
            cmbSalesPrinter.Text = settings.SalesPrinterName
            cmbBarcodePrinter.Text = settings.BarcodePrinterName
            cmbReportPrinter.Text = settings.ReportPrinterName
            cmbEtaxPrinter.Text = settings.EtaxPrinterName
            cmbShiftClosePrinter.Text = settings.ShiftClosePrinterName
            cmbBarcodeLayout.SelectedIndex = settings.BarcodeLabelLayoutModeValue
            txtReceiptEnding.Text = CompanySettingsHelper.GetPersistedReceiptEndingText("")
            chkReceiptCustomerCode.Checked = CompanySettingsHelper.GetPersistedReceiptPrintCustomerCode()
            ' The Talabat settings are loaded for the company id taken from the snapshot.
            ShowTalbatSettings(TalbatStockSyncHelper.GetTalbatStockSyncSettings(cs, settings.CompanyId))
        Catch ex As Exception
            MessageBox.Show("تعذر تحميل بيانات الشركة: " & ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' The bytes are stored before decoding is tried, so _logo always matches what will be saved
    ''' even when nothing can be shown. The previous image is disposed to release its GDI+
    ''' resources.
    ''' </summary>
    Private Sub SetLogo(bytes As Byte())
        _logo = bytes
        If picLogo.Image IsNot Nothing Then picLogo.Image.Dispose()
        picLogo.Image = Nothing
        If bytes.Length = 0 Then Return
        Try
            Using stream As New MemoryStream(bytes)
                ' Image.FromStream needs its stream open for the image's whole life, so the image
                ' is copied into a new Bitmap and the stream can be closed.
                picLogo.Image = New Bitmap(Image.FromStream(stream))
            End Using
        Catch
            ' A stored logo that is not a picture is kept as it is and not shown.
        End Try
    End Sub

    Private Sub btnBrowseLogo_Click(sender As Object, e As EventArgs) Handles btnBrowseLogo.Click
        Using dialog As New OpenFileDialog() With {.Filter = "صور (*.png;*.jpg;*.jpeg;*.bmp;*.gif)|*.png;*.jpg;*.jpeg;*.bmp;*.gif"}
            If dialog.ShowDialog(Me) <> DialogResult.OK Then Return
            Try
                SetLogo(File.ReadAllBytes(dialog.FileName))
                ' A file that reads but does not decode leaves the picture empty; throwing here
                ' sends it to the Catch, which clears _logo so the non-image bytes are not saved.
                If picLogo.Image Is Nothing Then Throw New InvalidDataException("الملف ليس صورة.")
            Catch ex As Exception
                SetLogo(New Byte() {})
                MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End Using
    End Sub

    Private Sub btnClearLogo_Click(sender As Object, e As EventArgs) Handles btnClearLogo.Click
        ' An empty array is saved as a zero-length logo rather than NULL.
        SetLogo(New Byte() {})
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Close()
    End Sub

    ''' <summary>
    ''' The company name is required. The Company row is written before the ini file; the two are
    ''' separate writes, so a failure while writing the ini is reported after the row is already
    ''' saved.
    ''' </summary>
    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        If txtCompanyName.Text.Trim() = "" Then
            MessageBox.Show("اكتب اسم الشركة.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtCompanyName.Focus()
            Return
        End If
        Try
            SaveCompany(cs)
            SavePrintSettings()
            ' When no company id was known, the Talabat settings are read again after the row is
            ' written, through the overload without a company id, so the Talabat tab can be saved
            ' without reopening the form.
            If _talbat Is Nothing OrElse _talbat.CompanyId <= 0 Then ShowTalbatSettings(TalbatStockSyncHelper.GetTalbatStockSyncSettings(cs))
            MessageBox.Show("تم حفظ بيانات الشركة.", Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show("تعذر حفظ بيانات الشركة: " & ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' The object is kept in _talbat so the Talabat save can edit it in place. Each number is
    ''' clamped to its control's range; for example, a stored port of 0 shows as 1. The status label
    ''' shows the last send time followed by the status, or the status alone when no time is
    ''' recorded.
    ''' </summary>
    Private Sub ShowTalbatSettings(settings As TalbatStockSyncSettings)
        _talbat = settings
        txtTalbatUrl.Text = settings.FtpUrl
        txtTalbatUser.Text = settings.FtpUsername
        txtTalbatPassword.Text = settings.FtpPassword
        numTalbatPort.Value = Math.Max(numTalbatPort.Minimum, Math.Min(numTalbatPort.Maximum, settings.Port))
        txtTalbatActiveFile.Text = settings.ActiveFileName
        txtTalbatDeactiveFile.Text = settings.DeactiveFileName
        numTalbatMinQty.Value = Math.Max(numTalbatMinQty.Minimum, Math.Min(numTalbatMinQty.Maximum, settings.MinQty))
        numTalbatInterval.Value = Math.Max(numTalbatInterval.Minimum, Math.Min(numTalbatInterval.Maximum, settings.IntervalMinutes))
        numTalbatDelay.Value = Math.Max(numTalbatDelay.Minimum, Math.Min(numTalbatDelay.Maximum, settings.UploadDelaySeconds))
        chkTalbatIncludeBarcode.Checked = settings.IncludeBarcode
        chkTalbatAutoSync.Checked = settings.AutoSyncEnabled
        lblTalbatStatus.Text = If(settings.LastSentAt.HasValue, settings.LastSentAt.Value.ToString("yyyy/MM/dd HH:mm") & " — ", "") & settings.LastStatus
    End Sub

    ''' <summary>Saves the Talabat fields of this tab; the settings it does not show keep their stored values.</summary>
    Private Sub btnTalbatSave_Click(sender As Object, e As EventArgs) Handles btnTalbatSave.Click
        Try
            ' Settings are saved per company, so saving is refused until a Company row with an id
            ' exists.
            If _talbat Is Nothing OrElse _talbat.CompanyId <= 0 Then Throw New InvalidOperationException("احفظ بيانات الشركة أولًا.")
            _talbat.FtpUrl = txtTalbatUrl.Text.Trim()
            _talbat.FtpUsername = txtTalbatUser.Text.Trim()
            _talbat.FtpPassword = txtTalbatPassword.Text
            _talbat.Port = CInt(numTalbatPort.Value)
            _talbat.ActiveFileName = txtTalbatActiveFile.Text.Trim()
            _talbat.DeactiveFileName = txtTalbatDeactiveFile.Text.Trim()
            _talbat.MinQty = numTalbatMinQty.Value
            _talbat.IntervalMinutes = CInt(numTalbatInterval.Value)
            _talbat.UploadDelaySeconds = CInt(numTalbatDelay.Value)
            _talbat.IncludeBarcode = chkTalbatIncludeBarcode.Checked
            _talbat.AutoSyncEnabled = chkTalbatAutoSync.Checked
            TalbatStockSyncHelper.SaveTalbatStockSyncSettings(cs, _talbat.CompanyId, _talbat)
            MessageBox.Show("تم حفظ إعدادات طلبات.", Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Async Sub btnTalbatSend_Click(sender As Object, e As EventArgs) Handles btnTalbatSend.Click
        ' The connection string is copied to a local before the worker thread starts, so the send
        ' uses the value in effect at the click.
        Dim connectionString As String = cs
        btnTalbatSend.Enabled = False
        UseWaitCursor = True
        Try
            ' The file is sent on a worker thread; any exception it throws is re-raised by Await
            ' and handled by the Catch below.
            Dim result = Await Task.Run(Function() TalbatStockSyncHelper.SendTalbatStockFileNow(connectionString))
            If IsDisposed Then Return
            ' The settings are read again after the send so the last-send label reflects what the
            ' send stored.
            ShowTalbatSettings(TalbatStockSyncHelper.GetTalbatStockSyncSettings(connectionString, _talbat.CompanyId))
            MessageBox.Show(result.Message, Text, MessageBoxButtons.OK, If(result.Success, MessageBoxIcon.Information, MessageBoxIcon.Error))
        Catch ex As Exception
            MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If Not IsDisposed Then
                btnTalbatSend.Enabled = True
                UseWaitCursor = False
            End If
        End Try
    End Sub

    ''' <summary>Updates the first Company row, or inserts it when the table is empty.</summary>
    Private Sub SaveCompany(connectionString As String)
        ' The schema step runs before the statement that writes the tax-number and print-mode
        ' columns.
        CompanySettingsHelper.EnsureCompanySettingsSchema(connectionString)
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' One batch chooses between UPDATE and INSERT. The update targets the lowest-ID row,
            ' the same row Load reads, so extra Company rows are never touched.
            Using cmd As New SqlCommand(
                "IF EXISTS (SELECT 1 FROM dbo.Company) " &
                "UPDATE dbo.Company SET CompanyName=@Name, Address=@Address, ContactNo=@ContactNo, EmailID=@EmailID, Logo=@Logo, TIN=@TIN, STNo=@STNo, CIN=@CIN, SalesPrintMode=@SalesPrintMode, ElectronicReceiptMode=@ReceiptMode WHERE ID=(SELECT TOP 1 ID FROM dbo.Company ORDER BY ID) " &
                "ELSE INSERT INTO dbo.Company (CompanyName, Address, ContactNo, EmailID, Logo, TIN, STNo, CIN, SalesPrintMode, ElectronicReceiptMode) VALUES (@Name, @Address, @ContactNo, @EmailID, @Logo, @TIN, @STNo, @CIN, @SalesPrintMode, @ReceiptMode);", cn)
                cmd.Parameters.AddWithValue("@Name", txtCompanyName.Text.Trim())
                cmd.Parameters.AddWithValue("@Address", txtAddress.Text.Trim())
                cmd.Parameters.AddWithValue("@ContactNo", txtContactNo.Text.Trim())
                cmd.Parameters.AddWithValue("@EmailID", txtEmailID.Text.Trim())
                ' The parameter type is set explicitly instead of being inferred from the array;
                ' an empty array stores a zero-length value, not NULL.
                cmd.Parameters.Add("@Logo", SqlDbType.Image).Value = _logo
                cmd.Parameters.AddWithValue("@TIN", txtTIN.Text.Trim())
                cmd.Parameters.AddWithValue("@STNo", txtSTNo.Text.Trim())
                cmd.Parameters.AddWithValue("@CIN", txtCIN.Text.Trim())
                ' Math.Max turns "no selection" (-1) into mode 0.
                cmd.Parameters.AddWithValue("@SalesPrintMode", Math.Max(0, cmbSalesPrintMode.SelectedIndex))
                cmd.Parameters.AddWithValue("@ReceiptMode", Math.Max(0, cmbElectronicReceiptMode.SelectedIndex))
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>Rewrites the [PrintSettings] section of WhatsAppSettings.ini and keeps every other section.</summary>
    Private Sub SavePrintSettings()
        ' The ini file is read from and written to the application's base directory.
        Dim path As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "WhatsAppSettings.ini")
        Dim kept As New List(Of String)()
        If File.Exists(path) Then
            ' A header line switches inSection on or off. Every line of the PrintSettings section
            ' is dropped, including its header, comments and blank lines, and any repeated section
            ' of that name; all other lines keep their order. For example, the lines [A], x=1,
            ' [PrintSettings], y=2, [B] leave [A], x=1, [B].
            Dim inSection As Boolean = False
            For Each line As String In File.ReadAllLines(path, Encoding.UTF8)
                Dim trimmed As String = line.Trim()
                If trimmed.StartsWith("[") AndAlso trimmed.EndsWith("]") Then
                    ' The brackets are removed and the inner name is trimmed, so a header such as
                    ' [ printsettings ] also matches.
                    inSection = String.Equals(trimmed.Substring(1, trimmed.Length - 2).Trim(), PrintSettingsSection, StringComparison.OrdinalIgnoreCase)
                End If
                If Not inSection Then kept.Add(line)
            Next
        End If
        ' Trailing blank lines are removed and exactly one blank line is added before the new
        ' section, which is always appended at the end. Repeated saves therefore do not pile up
        ' blank lines.
        While kept.Count > 0 AndAlso kept(kept.Count - 1).Trim() = ""
            kept.RemoveAt(kept.Count - 1)
        End While
        If kept.Count > 0 Then kept.Add("")
        kept.Add("[" & PrintSettingsSection & "]")
        kept.Add("SalesPrintMode=" & Math.Max(0, cmbSalesPrintMode.SelectedIndex).ToString())
        kept.Add("ReportPrintMode=" & Math.Max(0, cmbReportPrintMode.SelectedIndex).ToString())
        kept.Add("BarcodePrintMode=" & Math.Max(0, cmbBarcodePrintMode.SelectedIndex).ToString())
        kept.Add("ElectronicReceiptMode=" & Math.Max(0, cmbElectronicReceiptMode.SelectedIndex).ToString())
        kept.Add("SalesPrinter=" & cmbSalesPrinter.Text.Trim())
        kept.Add("BarcodePrinter=" & cmbBarcodePrinter.Text.Trim())
        kept.Add("ReportPrinter=" & cmbReportPrinter.Text.Trim())
        kept.Add("EtaxPrinter=" & cmbEtaxPrinter.Text.Trim())
        kept.Add("ShiftClosePrinter=" & cmbShiftClosePrinter.Text.Trim())
        kept.Add("BarcodeLabelLayoutMode=" & Math.Max(0, cmbBarcodeLayout.SelectedIndex).ToString())
        ' Line breaks become spaces because an ini value must fit on one line; for example, the
        ' two lines "Thanks" and "Visit again" are saved as "Thanks Visit again".
        kept.Add("EndRecipt=" & txtReceiptEnding.Text.Replace(vbCr, " ").Replace(vbLf, " ").Trim())
        kept.Add("ReceiptPrintCustomerCode=" & If(chkReceiptCustomerCode.Checked, "1", "0"))
        ' Encoding.UTF8 writes a byte-order mark at the start of the file.
        File.WriteAllLines(path, kept, Encoding.UTF8)
    End Sub

End Class
