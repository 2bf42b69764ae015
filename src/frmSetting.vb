' Settings window that moves the designer's controls into tabs at construction, then adds sales,
' pharmacy-discount, quick-item, payment-prompt and app-update sections, most of them built in
' code. Several Load handlers each fill their own section. Each one guards its values with a
' loading flag, so pushing stored values into controls does not fire the change handlers that
' save. General toggles, quick-item options and per-machine payment prompts save on every change
' through AppRuntimeSettings. The default customer, the pharmacy reserves and the update check run
' only on button clicks. Changes that affect the sales screen call frmPOS refresh methods, and
' alert-day changes refresh any open frmPeriodicInventory forms.
Imports System.Data.SqlClient

Public Class frmSetting
    ''' <summary>
    ''' Also acts as the marker AppUpdateSettings_Load checks before it appends its own tab.
    ''' </summary>
    Private _settingsTabs As TabControl
    Private _salesSettingsTab As TabPage
    Private _defaultSalesCustomerCombo As ComboBox
    Private _saveSalesSettingsButton As Button

    ''' <summary>
    ''' True until frmSetting_Load has filled the general controls, the designer's own values
    ''' included. Their change handlers save right away, so without this flag loading would write
    ''' every value straight back and trigger the live refresh of open inventory forms.
    ''' </summary>
    Private _isLoadingSettings As Boolean = True

    ''' <summary>
    ''' InitializeComponent has to run first, because InitializeSettingsTabs moves and repositions
    ''' the designer-created controls and its property assignments would otherwise hit unset fields.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.InitializeComponent()

        InitializeSettingsTabs()
    End Sub

    ''' <summary>
    ''' Replaces the form's designer layout with a right-to-left TabControl holding a general tab, a
    ''' sales tab and a pharmacy-discount tab, in that order; the update tab is appended later by
    ''' AppUpdateSettings_Load, so it ends up after these three.
    ''' </summary>
    Private Sub InitializeSettingsTabs()
        Me.ClientSize = New Size(560, 390)

        _settingsTabs = New TabControl() With {
            .Dock = DockStyle.Fill,
            .RightToLeft = RightToLeft.Yes,
            .RightToLeftLayout = True
        }

        Dim generalTab As New TabPage("إعدادات عامة") With {
            .RightToLeft = RightToLeft.Yes
        }
        _salesSettingsTab = New TabPage("إعدادات المبيعات") With {
            .RightToLeft = RightToLeft.Yes
        }
        ' Clearing first detaches every designer-placed control from the form so the TabControl is
        ' its only direct child; the listed general controls are then re-added to generalTab, and
        ' any designer control not listed stays off the form.
        Me.Controls.Clear()
        Me.Controls.Add(_settingsTabs)
        _settingsTabs.TabPages.Add(generalTab)
        _settingsTabs.TabPages.Add(_salesSettingsTab)

        Dim generalControls As Control() = {
            btnDeleteAllLogs,
            Label1,
            chkAllowServiceProductSalesReturn,
            lblPeriodicInventoryAlertDays,
            numPeriodicInventoryAlertDays,
            chkProductBarcodeScannerEnterSaves,
            btnZkSettings
        }
        For Each generalControl In generalControls
            generalTab.Controls.Add(generalControl)
        Next

        ' These coordinates are relative to generalTab and replace the designer positions, which
        ' were laid out against the form's client area.
        Label1.Location = New Point(18, 18)
        btnDeleteAllLogs.Location = New Point(180, 62)
        chkAllowServiceProductSalesReturn.Location = New Point(150, 140)
        lblPeriodicInventoryAlertDays.Location = New Point(160, 178)
        numPeriodicInventoryAlertDays.Location = New Point(150, 210)
        chkProductBarcodeScannerEnterSaves.Location = New Point(45, 250)
        btnZkSettings.Location = New Point(180, 292)

        Dim salesCustomerLabel As New Label() With {
            .AutoSize = True,
            .Font = New Font("Tajawal", 12, FontStyle.Bold),
            .Location = New Point(265, 35),
            .Text = "العميل الافتراضي في فواتير البيع",
            .RightToLeft = RightToLeft.Yes
        }
        ' LoadDefaultSalesCustomerList binds this combo to a table whose ID column becomes
        ' SelectedValue and whose DisplayText column is shown; DropDownList keeps the user to
        ' existing customers.
        _defaultSalesCustomerCombo = New ComboBox() With {
            .DropDownStyle = ComboBoxStyle.DropDownList,
            .Font = New Font("Tajawal", 12, FontStyle.Bold),
            .Location = New Point(70, 78),
            .Size = New Size(400, 32),
            .RightToLeft = RightToLeft.Yes,
            .DisplayMember = "DisplayText",
            .ValueMember = "ID"
        }
        _saveSalesSettingsButton = New Button() With {
            .BackColor = Color.FromArgb(35, 124, 192),
            .FlatStyle = FlatStyle.Flat,
            .Font = New Font("Tajawal", 12, FontStyle.Bold),
            .ForeColor = Color.White,
            .Location = New Point(185, 135),
            .Size = New Size(170, 45),
            .Text = "حفظ إعدادات المبيعات",
            .UseVisualStyleBackColor = False
        }
        ' The default customer is saved only by this button, unlike the general controls, which
        ' save on each change.
        AddHandler _saveSalesSettingsButton.Click, AddressOf SaveDefaultSalesCustomer

        _salesSettingsTab.Controls.Add(salesCustomerLabel)
        _salesSettingsTab.Controls.Add(_defaultSalesCustomerCombo)
        _salesSettingsTab.Controls.Add(_saveSalesSettingsButton)

        ' The pharmacy tab, its three reserve boxes and its save button are created here in code;
        ' the boxes show 0 until frmSetting_Load replaces them with the stored reserves.
        Me.tabPharmacyDiscount = New System.Windows.Forms.TabPage("الخصم الثابت للصيدلية")



        Me.tabPharmacyDiscount.Name = "tabPharmacyDiscount"

        '
        'txtLocalReserve
        '
        Me.txtLocalReserve = New System.Windows.Forms.TextBox()
        Me.txtLocalReserve.Name = "txtLocalReserve"

        '
        'txtImportedReserve
        '
        Me.txtImportedReserve = New System.Windows.Forms.TextBox()
        Me.txtImportedReserve.Name = "txtImportedReserve"

        '
        'txtOtherReserve
        '
        Me.txtOtherReserve = New System.Windows.Forms.TextBox()
        Me.txtOtherReserve.Name = "txtOtherReserve"

        '
        'btnSavePharmacyPolicy
        '
        Me.btnSavePharmacyPolicy = New System.Windows.Forms.Button()
        Me.btnSavePharmacyPolicy.Name = "btnSavePharmacyPolicy"


        Dim lbl1 As New System.Windows.Forms.Label() With {
            .Text = "محلي %",
            .Location = New System.Drawing.Point(355, 60),
            .Size = New System.Drawing.Size(150, 30)
        }

        Dim lbl2 As New System.Windows.Forms.Label() With {
            .Text = "مستورد %",
            .Location = New System.Drawing.Point(355, 115),
            .Size = New System.Drawing.Size(150, 30)
        }

        Dim lbl3 As New System.Windows.Forms.Label() With {
            .Text = "أخرى %",
            .Location = New System.Drawing.Point(355, 170),
            .Size = New System.Drawing.Size(150, 30)
        }

        Dim lbl4 As New System.Windows.Forms.Label() With {
            .Text = "تُطرح هذه النسبة من خصم كارت الصنف قبل منح خصم العميل.",
            .Location = New System.Drawing.Point(30, 15),
            .Size = New System.Drawing.Size(490, 35)
        }

        ' Each box sits beside its label: labels at x=355 and boxes at x=80 line up by row at
        ' y=60, 115 and 170.
        txtLocalReserve.SetBounds(80, 60, 230, 30)
        txtImportedReserve.SetBounds(80, 115, 230, 30)
        txtOtherReserve.SetBounds(80, 170, 230, 30)
        txtLocalReserve.Text = "0"
        txtImportedReserve.Text = "0"
        txtOtherReserve.Text = "0"

        btnSavePharmacyPolicy.SetBounds(170, 240, 220, 45)
        btnSavePharmacyPolicy.Text = "حفظ نسب الصيدلية"
        btnSavePharmacyPolicy.BackColor = Color.ForestGreen
        btnSavePharmacyPolicy.ForeColor = Color.White
        ' lbl4 sits at the top and explains that the reserve percentage is taken off the item
        ' card's discount before any customer discount is given.
        tabPharmacyDiscount.Controls.AddRange({lbl4, lbl1, lbl2, lbl3, txtLocalReserve, txtImportedReserve, txtOtherReserve, btnSavePharmacyPolicy})
        _settingsTabs.TabPages.Add(Me.tabPharmacyDiscount)
    End Sub

    ''' <summary>
    ''' Pushes stored general settings into the controls while the loading flag suppresses their
    ''' save handlers. The Finally clears the flag even if a read throws, so later user edits still
    ''' save. It also fills the customer list and the three pharmacy reserves.
    ''' </summary>
    Private Sub frmSetting_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        _isLoadingSettings = True
        Try
            chkAllowServiceProductSalesReturn.Checked = AppRuntimeSettings.IsServiceProductSalesReturnAllowed()
            numPeriodicInventoryAlertDays.Value =
                AppRuntimeSettings.GetPeriodicInventoryRecentAuditAlertDays()
            chkProductBarcodeScannerEnterSaves.Checked =
                AppRuntimeSettings.GetProductBarcodeScannerEnterSavesEnabled()
            LoadDefaultSalesCustomerList()

            '  تحميل نسب الصيدلية
            Dim res = SalesPricingPolicy.LoadPharmacyReserves(cs)
            txtLocalReserve.Text = res(0).ToString()
            txtImportedReserve.Text = res(1).ToString()
            txtOtherReserve.Text = res(2).ToString()
        Finally
            _isLoadingSettings = False
        End Try
    End Sub

    ''' <summary>
    ''' Builds an in-memory ID/DisplayText table from dbo.Customer, binds it and selects the stored
    ''' default customer. When none is stored, or the stored one is not in the list, it picks a
    ''' fallback and persists that as the new default.
    ''' </summary>
    Private Sub LoadDefaultSalesCustomerList()
        ' The combo only exists once InitializeSettingsTabs has run.
        If _defaultSalesCustomerCombo Is Nothing Then
            Return
        End If

        Dim dt As New DataTable()
        dt.Columns.Add("ID", GetType(Integer))
        dt.Columns.Add("DisplayText", GetType(String))

        Try
            Dim savedDefaultCustomerId As Integer
            Using conn As New SqlConnection(AppRuntimeSettings.GetConnectionStringSetting())
                conn.Open()
                ' Display text is the customer code, a dash, then the name, both trimmed with NULL
                ' turned into empty; e.g. code C-0001 and name X give "C-0001 - X". Rows are
                ' ordered by name, then ID, so row 0 is the alphabetically first customer.
                Using cmd As New SqlCommand(
                    "SELECT ID, LTRIM(RTRIM(ISNULL(CustomerID,N'')))" +
                    " + N' - ' +" +
                    " LTRIM(RTRIM(ISNULL([Name],N''))) FROM dbo.Customer ORDER BY [Name], ID",
                    conn)
                    Using reader As SqlDataReader = cmd.ExecuteReader()
                        Do While reader.Read()
                            dt.Rows.Add(
                                Convert.ToInt32(reader.GetValue(0)),
                                reader.GetValue(1).ToString())
                        Loop
                    End Using
                End Using
            End Using

            ' Binding must come before selecting, since SelectedValue can only find an ID once the
            ' DataSource is set.
            _defaultSalesCustomerCombo.DataSource = dt
            savedDefaultCustomerId = CompanySettingsHelper.GetDefaultCustomerId(AppRuntimeSettings.GetConnectionStringSetting())
            If savedDefaultCustomerId > 0 Then
                ' If the saved ID is not among the rows, the bound lookup finds no match and
                ' SelectedIndex becomes -1, which sends the code into the fallback below.
                _defaultSalesCustomerCombo.SelectedValue = savedDefaultCustomerId
            Else
                _defaultSalesCustomerCombo.SelectedIndex = -1
            End If

            ' Fallback picks the first row whose text starts with C-0001 or CASH, ignoring case,
            ' and otherwise row 0; with an empty table nothing is selected or saved. The text
            ' begins with the customer code, so the test is effectively on the code; a customer
            ' with an empty code gets text starting with a dash and cannot match.
            If _defaultSalesCustomerCombo.SelectedIndex < 0 Then
                Dim cashCustomerIndex As Integer = -1
                For i As Integer = 0 To dt.Rows.Count - 1
                    Dim itemText As String = dt.Rows(i)("DisplayText").ToString().TrimStart()
                    If itemText.StartsWith("C-0001", StringComparison.OrdinalIgnoreCase) OrElse
                        itemText.StartsWith("CASH", StringComparison.OrdinalIgnoreCase) Then
                        cashCustomerIndex = i
                        Exit For
                    End If
                Next

                If cashCustomerIndex < 0 AndAlso dt.Rows.Count > 0 Then
                    cashCustomerIndex = 0
                End If

                If cashCustomerIndex >= 0 Then
                    _defaultSalesCustomerCombo.SelectedIndex = cashCustomerIndex
                    ' Writing the fallback back means the next load finds a saved default and
                    ' skips this search.
                    CompanySettingsHelper.SetDefaultCustomerId(
                        AppRuntimeSettings.GetConnectionStringSetting(),
                        Convert.ToInt32(dt.Rows(cashCustomerIndex)("ID")))
                End If
            End If
        Catch ex As Exception
            ' Binds whatever rows were read before the failure, possibly none, so the combo still
            ' has a source, then warns instead of letting the exception escape Load.
            _defaultSalesCustomerCombo.DataSource = dt
            MessageBox.Show(
                "تعذر تحميل قائمة العملاء: " + ex.Message,
                "إعدادات المبيعات",
                MessageBoxButtons.OK,
                MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' With no selection it does nothing silently. Otherwise it stores the selected customer ID and
    ''' calls frmPOS so its cached default-customer selection is refreshed.
    ''' </summary>
    Private Sub SaveDefaultSalesCustomer(sender As Object, e As EventArgs)
        If _defaultSalesCustomerCombo Is Nothing OrElse _defaultSalesCustomerCombo.SelectedValue Is Nothing Then
            Return
        End If

        Try
            Dim selectedCustomerId As Integer =
                Convert.ToInt32(_defaultSalesCustomerCombo.SelectedValue)
            Dim connectionString As String =
                AppRuntimeSettings.GetConnectionStringSetting()
            CompanySettingsHelper.SetDefaultCustomerId(
                connectionString,
                selectedCustomerId)
            frmPOS.RefreshDefaultCustomerSelectionCache()
            MessageBox.Show(
                "تم حفظ العميل الافتراضي لفواتير البيع.",
                "إعدادات المبيعات",
                MessageBoxButtons.OK,
                MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show(
                "تعذر حفظ العميل الافتراضي: " + ex.Message,
                "إعدادات المبيعات",
                MessageBoxButtons.OK,
                MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnDeleteAllLogs_Click(sender As Object, e As EventArgs) Handles btnDeleteAllLogs.Click

    End Sub

    ''' <summary>
    ''' Saves on every toggle, except while frmSetting_Load is pushing the stored value in.
    ''' </summary>
    Private Sub chkAllowServiceProductSalesReturn_CheckedChanged(sender As Object, e As EventArgs) Handles chkAllowServiceProductSalesReturn.CheckedChanged
        If _isLoadingSettings Then
            Return
        End If

        AppRuntimeSettings.SetServiceProductSalesReturnAllowed(chkAllowServiceProductSalesReturn.Checked)
    End Sub

    Private Sub numPeriodicInventoryAlertDays_ValueChanged(sender As Object, e As EventArgs) Handles numPeriodicInventoryAlertDays.ValueChanged
        If _isLoadingSettings Then
            Return
        End If

        ' CInt turns the control's Decimal value into a whole number of days before it is saved.
        Dim alertDays As Integer = CInt(numPeriodicInventoryAlertDays.Value)
        AppRuntimeSettings.SetPeriodicInventoryRecentAuditAlertDays(alertDays)

        ' Live-update any open periodic inventory forms so the new alert threshold
        ' shows up in the red caption and row highlighting without requiring a restart.
        For Each frm As Form In Application.OpenForms
            ' TryCast skips every open form that is not a frmPeriodicInventory, so only those
            ' receive the refresh calls.
            Dim inventoryForm As frmPeriodicInventory = TryCast(frm, frmPeriodicInventory)
            If inventoryForm IsNot Nothing Then
                inventoryForm.RefreshRecentAuditAlertCaption()
                inventoryForm.RefreshRecentAuditHighlights()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Same pattern as the other general toggles: ignored during load, saved immediately otherwise.
    ''' </summary>
    Private Sub chkProductBarcodeScannerEnterSaves_CheckedChanged(sender As Object, e As EventArgs) Handles chkProductBarcodeScannerEnterSaves.CheckedChanged
        If _isLoadingSettings Then
            Return
        End If

        AppRuntimeSettings.SetProductBarcodeScannerEnterSavesEnabled(
            chkProductBarcodeScannerEnterSaves.Checked)
    End Sub

    Private Sub btnZkSettings_Click(sender As Object, e As EventArgs) Handles btnZkSettings.Click


        ' Shown modally with this form as owner; Using disposes the dialog once it closes.
        Using frm As New frmZkDeviceSettings()
            frm.ShowDialog(Me)
        End Using

    End Sub

    ''' <summary>
    ''' Parses the three reserve percentages with Decimal.TryParse under the current culture and
    ''' saves them together, so a single bad box means none of them is written.
    ''' </summary>
    Private Sub SavePharmacyPolicy() Handles btnSavePharmacyPolicy.Click

        Try
            Dim localPercent, importedPercent, otherPercent As Decimal

            If Not (Decimal.TryParse(txtLocalReserve.Text, localPercent) AndAlso
                 Decimal.TryParse(txtImportedReserve.Text, importedPercent)) OrElse
                 Not Decimal.TryParse(txtOtherReserve.Text, otherPercent) Then
                ' Thrown only to reach the Catch below, which shows this text in a message box.
                Throw New ArgumentException("اكتب نسبًا صحيحة من صفر إلى 100.")
            End If

            SalesPricingPolicy.SavePharmacyReserves(
                cs,
                localPercent,
                importedPercent,
                otherPercent)

            MessageBox.Show("تم حفظ نسب الصيدلية.")
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

    End Sub

    ' === Quick items visibility setting =====================================
    Private _quickItemsVisibleCheck As CheckBox
    Private _quickItemUnitCombo As ComboBox
    ''' <summary>
    ''' Guards QuickItemsSetting_Changed while QuickItemsSettings_Load writes stored values into the
    ''' two controls.
    ''' </summary>
    Private _quickItemsLoading As Boolean

    ''' <summary>
    ''' Another Load handler that builds the quick-item controls under the sales tab once. The
    ''' Nothing check stops a repeat run from adding duplicate controls and handlers. It then
    ''' reloads their values every time it runs.
    ''' </summary>
    Private Sub QuickItemsSettings_Load(sender As Object, e As EventArgs) Handles Me.Load
        If _salesSettingsTab Is Nothing Then Return
        If _quickItemsVisibleCheck Is Nothing Then
            Dim settingsSeparator As New Label() With {
                .BorderStyle = BorderStyle.Fixed3D,
                .AutoSize = False,
                .Location = New Point(30, 198),
                .Size = New Size(480, 2)
            }
            _quickItemsVisibleCheck = New CheckBox() With {
                .AutoSize = True,
                .Font = New Font("Tajawal", 12, FontStyle.Bold),
                .Location = New Point(150, 214),
                .RightToLeft = RightToLeft.Yes,
                .Text = "إظهار الأصناف السريعة في شاشة البيع"
            }
            Dim quickUnitLabel As New Label() With {
                .AutoSize = True,
                .Font = New Font("Tajawal", 12, FontStyle.Bold),
                .Location = New Point(300, 262),
                .RightToLeft = RightToLeft.Yes,
                .Text = "الوحدة عند الضغط على الصنف"
            }
            _quickItemUnitCombo = New ComboBox() With {
                .DropDownStyle = ComboBoxStyle.DropDownList,
                .Font = New Font("Tajawal", 12, FontStyle.Bold),
                .Location = New Point(70, 258),
                .Size = New Size(210, 32),
                .RightToLeft = RightToLeft.Yes
            }
            _quickItemUnitCombo.Items.AddRange(New Object() {"وحدة صغرى", "وحدة كبرى"})
            _salesSettingsTab.Controls.AddRange(New Control() {settingsSeparator, _quickItemsVisibleCheck, quickUnitLabel, _quickItemUnitCombo})
            AddHandler _quickItemsVisibleCheck.CheckedChanged, AddressOf QuickItemsSetting_Changed
            AddHandler _quickItemUnitCombo.SelectedIndexChanged, AddressOf QuickItemsSetting_Changed
        End If
        _quickItemsLoading = True
        Try
            _quickItemsVisibleCheck.Checked = AppRuntimeSettings.GetSalesQuickItemsEnabled()
            ' A stored level of 1 maps to the second item and any other level to the first; e.g. a
            ' stored 3 shows index 0.
            _quickItemUnitCombo.SelectedIndex = If(AppRuntimeSettings.GetSalesQuickItemUnitLevel() = 1, 1, 0)
            ' The unit choice only matters when quick items are shown, so it is disabled
            ' otherwise.
            _quickItemUnitCombo.Enabled = _quickItemsVisibleCheck.Checked
        Finally
            _quickItemsLoading = False
        End Try
    End Sub

    ''' <summary>
    ''' A change to either control rewrites both settings and notifies the sales screen.
    ''' </summary>
    Private Sub QuickItemsSetting_Changed(sender As Object, e As EventArgs)
        If _quickItemsLoading Then Return
        _quickItemUnitCombo.Enabled = _quickItemsVisibleCheck.Checked
        AppRuntimeSettings.SetSalesQuickItemsEnabled(_quickItemsVisibleCheck.Checked)
        ' Index 1 saves level 1 and anything else saves 3, so it round-trips with the load
        ' mapping: 3 gives index 0, which saves 3. A stored level other than 1 or 3 shows as index
        ' 0 and becomes 3 on the next change.
        AppRuntimeSettings.SetSalesQuickItemUnitLevel(If(_quickItemUnitCombo.SelectedIndex = 1, 1, 3))
        frmPOS.NotifyQuickItemsChanged()
    End Sub

    ' === App self-update =====================================================
    Private _appUpdateTab As TabPage
    Private _appUpdateStatus As Label
    Private _appUpdateButton As Button

    ''' <summary>
    ''' Appends the update tab once, returning early if the tab control was never built or the tab
    ''' already exists. The version label shows this executable's build time from
    ''' AppUpdateHelper.GetBuildUtc.
    ''' </summary>
    Private Sub AppUpdateSettings_Load(sender As Object, e As EventArgs) Handles Me.Load
        If _settingsTabs Is Nothing OrElse _appUpdateTab IsNot Nothing Then
            Return
        End If

        _appUpdateTab = New TabPage("تحديث البرنامج") With {
            .RightToLeft = RightToLeft.Yes
        }

        Dim versionLabel As New Label() With {
            .AutoSize = False,
            .Font = New Font("Tajawal", 11, FontStyle.Bold),
            .Location = New Point(20, 20),
            .Size = New Size(500, 30),
            .RightToLeft = RightToLeft.Yes,
            .Text = "نسخة الجهاز ده: " & FormatBuild(AppUpdateHelper.GetBuildUtc(Application.ExecutablePath))
        }
        Dim infoLabel As New Label() With {
            .AutoSize = False,
            .Font = New Font("Tajawal", 10),
            .Location = New Point(20, 55),
            .Size = New Size(500, 70),
            .RightToLeft = RightToLeft.Yes,
            .Text = "التحديث بيتنزل من سيرفر فيرانو. لو فيه تغيير في قاعدة البيانات لازم جهاز السيرفر يتحدث ويفتح الأول، وبعده باقي الأجهزة."
        }
        _appUpdateButton = New Button() With {
            .BackColor = Color.FromArgb(35, 124, 192),
            .FlatStyle = FlatStyle.Flat,
            .Font = New Font("Tajawal", 12, FontStyle.Bold),
            .ForeColor = Color.White,
            .Location = New Point(160, 135),
            .Size = New Size(230, 48),
            .Text = "البحث عن تحديث جديد",
            .UseVisualStyleBackColor = False
        }
        _appUpdateStatus = New Label() With {
            .AutoSize = False,
            .Font = New Font("Tajawal", 11, FontStyle.Bold),
            .ForeColor = Color.MidnightBlue,
            .Location = New Point(20, 195),
            .Size = New Size(500, 100),
            .RightToLeft = RightToLeft.Yes
        }
        AddHandler _appUpdateButton.Click, AddressOf CheckAppUpdate_Click

        _appUpdateTab.Controls.AddRange(New Control() {versionLabel, infoLabel, _appUpdateButton, _appUpdateStatus})
        _settingsTabs.TabPages.Add(_appUpdateTab)
    End Sub

    ''' <summary>
    ''' Converts a UTC build stamp to local time; the "/" in the pattern is the culture's date
    ''' separator, not a literal slash.
    ''' </summary>
    Private Shared Function FormatBuild(buildUtc As Date) As String
        Return buildUtc.ToLocalTime().ToString("yyyy/MM/dd HH:mm")
    End Function

    ''' <summary>
    ''' The check and the download run through Task.Run so the window stays responsive, and after
    ''' each Await the code continues on the UI thread that updates the labels. The button stays
    ''' disabled for the whole run, so the check cannot be started twice at once.
    ''' </summary>
    Private Async Sub CheckAppUpdate_Click(sender As Object, e As EventArgs)
        ' Read on the UI thread and captured by the lambda, so the background task only receives a
        ' plain string.
        Dim connectionString As String = AppRuntimeSettings.GetConnectionStringSetting()
        _appUpdateButton.Enabled = False
        _appUpdateStatus.Text = "بيدوّر على تحديث في سيرفر فيرانو…"

        Try
            Dim outcome As AppUpdateHelper.AppUpdateCheck =
                Await Task.Run(Function() AppUpdateHelper.CheckForUpdate(connectionString))
            ' Formatted up front because every message below includes the release date.
            Dim releaseDate As String = FormatBuild(outcome.Manifest.BuildUtc)

            ' States not listed here leave the searching text in the status label.
            Select Case outcome.State
                Case AppUpdateHelper.AppUpdateState.UpToDate
                    _appUpdateStatus.Text = "عندك آخر نسخة (" & releaseDate & ")."
                Case AppUpdateHelper.AppUpdateState.LocalIsNewer
                    _appUpdateStatus.Text = "نسخة الجهاز ده أحدث من آخر نسخة على سيرفر فيرانو (" & releaseDate & ")."
                Case AppUpdateHelper.AppUpdateState.ServerFirst
                    _appUpdateStatus.Text =
                        "فيه تحديث بتاريخ " & releaseDate & " بس فيه تغيير في قاعدة البيانات (نسخة " &
                        outcome.Manifest.SchemaVersion.ToString() & "، الحالية " & outcome.DatabaseVersion.ToString() &
                        "). حدّث جهاز السيرفر وافتح البرنامج عليه الأول، وبعدين حدّث الجهاز ده."
                Case AppUpdateHelper.AppUpdateState.UpdateAvailable
                    _appUpdateStatus.Text = "فيه تحديث جديد بتاريخ " & releaseDate & "."
                    ' On the server machine, the new build migrates the database on first launch, so
                    ' the client machines must wait until the server is updated and opened.
                    Dim serverFirstNote As String =
                        If(outcome.IsServerMachine AndAlso outcome.DatabaseVersion < outcome.Manifest.SchemaVersion,
                           "ده جهاز السيرفر: أول ما البرنامج يفتح بالنسخة الجديدة هيحدّث قاعدة البيانات، وبعدها حدّث باقي الأجهزة." & vbCrLf, "")
                    ' The server note is added only when this machine is the server and the
                    ' database schema is behind the manifest's; e.g. DatabaseVersion 4 with
                    ' SchemaVersion 5 adds it, while 5 and 5 does not.
                    Dim answer As DialogResult = MessageBox.Show(Me,
                        "فيه تحديث جديد بتاريخ " & releaseDate & "." & vbCrLf &
                        serverFirstNote &
                        "البرنامج هيتقفل ويتحدث ويفتح تاني لوحده. احفظ أي شغل مفتوح الأول." & vbCrLf & vbCrLf &
                        "تنزّل التحديث دلوقتي؟",
                        "تحديث البرنامج", MessageBoxButtons.YesNo, MessageBoxIcon.Question,
                        MessageBoxDefaultButton.Button1,
                        MessageBoxOptions.RightAlign Or MessageBoxOptions.RtlReading)
                    If answer = DialogResult.Yes Then
                        _appUpdateStatus.Text = "بينزّل التحديث من سيرفر فيرانو…"
                        Dim installerPath As String =
                            Await Task.Run(Function() AppUpdateHelper.DownloadUpdate(outcome.Manifest))
                        ' The installer is started before Application.Exit closes the program's
                        ' forms, matching the prompt's warning that the program closes and reopens
                        ' on its own.
                        AppUpdateHelper.StartInstaller(installerPath)
                        _appUpdateStatus.Text = "البرنامج هيتقفل ويفتح بالنسخة الجديدة…"
                        Application.Exit()
                    End If
            End Select
        Catch ex As Exception
            _appUpdateStatus.Text = "تعذر التحديث: " & ex.Message
        Finally
            ' After Application.Exit the form may already be disposed, so the button is re-enabled
            ' only while it still exists.
            If Not Me.IsDisposed Then
                _appUpdateButton.Enabled = True
            End If
        End Try
    End Sub

    ' === Payment-detail prompts and default salesman (per machine) ==========
    Private _visaDetailsCheck As CheckBox
    Private _walletDetailsCheck As CheckBox
    ''' <summary>
    ''' Shared loading guard for the three checkbox lambdas and DefaultSalesman_Changed.
    ''' </summary>
    Private _paymentDetailsLoading As Boolean
    Private _defaultSalesmanCombo As ComboBox
    Private _platformCreditDeliveryCheck As CheckBox

    ''' <summary>
    ''' Builds the payment-prompt checkboxes, the default-salesman combo and the delivery-picker
    ''' checkbox under the sales tab once, then reloads their values each time it runs. Each setting
    ''' is saved through AppRuntimeSettings as soon as it changes.
    ''' </summary>
    Private Sub PaymentDetailsSettings_Load(sender As Object, e As EventArgs) Handles Me.Load
        If _salesSettingsTab Is Nothing Then Return
        If _visaDetailsCheck Is Nothing Then
            Dim ptSeparator As New Label() With {
                .BorderStyle = BorderStyle.Fixed3D,
                .AutoSize = False,
                .Location = New Point(30, 306),
                .Size = New Size(480, 2)
            }
            _visaDetailsCheck = New CheckBox() With {
                .AutoSize = True,
                .Font = New Font("Tajawal", 12, FontStyle.Bold),
                .Location = New Point(60, 322),
                .RightToLeft = RightToLeft.Yes,
                .Text = "إظهار بيانات الفيزا بعد الحفظ (على الجهاز ده)"
            }
            _walletDetailsCheck = New CheckBox() With {
                .AutoSize = True,
                .Font = New Font("Tajawal", 12, FontStyle.Bold),
                .Location = New Point(60, 358),
                .RightToLeft = RightToLeft.Yes,
                .Text = "إظهار بيانات المحفظة بعد الحفظ (على الجهاز ده)"
            }
            Dim dsLabel As New Label() With {
                .AutoSize = True,
                .Font = New Font("Tajawal", 12, FontStyle.Bold),
                .Location = New Point(290, 400),
                .RightToLeft = RightToLeft.Yes,
                .Text = "المندوب الافتراضي (على الجهاز ده):"
            }
            _defaultSalesmanCombo = New ComboBox() With {
                .Font = New Font("Tajawal", 11),
                .Location = New Point(40, 397),
                .Size = New Size(240, 30),
                .RightToLeft = RightToLeft.Yes
            }
            _platformCreditDeliveryCheck = New CheckBox() With {
                .AutoSize = True,
                .Font = New Font("Tajawal", 12, FontStyle.Bold),
                .Location = New Point(60, 440),
                .RightToLeft = RightToLeft.Yes,
                .Text = "إظهار اختيار مندوب التوصيل لفواتير المنصات الآجل (على الجهاز ده)"
            }
            _salesSettingsTab.Controls.AddRange(New Control() {
                ptSeparator, _visaDetailsCheck, _walletDetailsCheck, dsLabel, _defaultSalesmanCombo,
                _platformCreditDeliveryCheck})
            ' These controls reach y=440, beyond the 390-pixel height set in
            ' InitializeSettingsTabs, so the tab is made scrollable and the form is grown to at
            ' least 540 pixels tall.
            _salesSettingsTab.AutoScroll = True
            If Me.ClientSize.Height < 540 Then
                Me.ClientSize = New Size(Me.ClientSize.Width, 540)
            End If
            ' Inline handlers save immediately unless values are being loaded.
            AddHandler _visaDetailsCheck.CheckedChanged, Sub() _
                If Not _paymentDetailsLoading Then _
                    AppRuntimeSettings.SetVisaPaymentDetailsPromptEnabled(_visaDetailsCheck.Checked)
            AddHandler _walletDetailsCheck.CheckedChanged, Sub() _
                If Not _paymentDetailsLoading Then _
                    AppRuntimeSettings.SetWalletPaymentDetailsPromptEnabled(_walletDetailsCheck.Checked)
            AddHandler _platformCreditDeliveryCheck.CheckedChanged, Sub() _
                If Not _paymentDetailsLoading Then _
                    AppRuntimeSettings.SetPlatformCreditDeliveryPickerEnabled(_platformCreditDeliveryCheck.Checked)
        End If
        _paymentDetailsLoading = True
        Try
            _visaDetailsCheck.Checked = AppRuntimeSettings.IsVisaPaymentDetailsPromptEnabled()
            _walletDetailsCheck.Checked = AppRuntimeSettings.IsWalletPaymentDetailsPromptEnabled()
            _platformCreditDeliveryCheck.Checked = AppRuntimeSettings.IsPlatformCreditDeliveryPickerEnabled()
            ' Detaching before the fill and reattaching after keeps the fill from saving a
            ' salesman, and leaves exactly one subscription however many times this runs;
            ' RemoveHandler does nothing when no handler is attached yet.
            RemoveHandler _defaultSalesmanCombo.SelectedIndexChanged, AddressOf DefaultSalesman_Changed
            DefaultSalesmanHelper.FillDefaultSalesmanCombo(_defaultSalesmanCombo, cs)
            AddHandler _defaultSalesmanCombo.SelectedIndexChanged, AddressOf DefaultSalesman_Changed
        Finally
            _paymentDetailsLoading = False
        End Try
    End Sub

    ''' <summary>
    ''' Stores the salesman selected in the combo, as read back by DefaultSalesmanHelper, as this
    ''' machine's default. It then asks frmPOS to refresh its cached default-salesman selection.
    ''' </summary>
    Private Sub DefaultSalesman_Changed(sender As Object, e As EventArgs)
        If _paymentDetailsLoading Then Return
        AppRuntimeSettings.SetDefaultSalesmanId(DefaultSalesmanHelper.SelectedDefaultSalesmanId(_defaultSalesmanCombo))
        frmPOS.RefreshDefaultSalesmanSelectionCache()
    End Sub
End Class
