Imports System.Data.SqlClient

' The program's first window. When shown it prepares the working database (creating it on the
' first run), which also checks the licence; only then can a user of dbo.Registration log in and
' reach the main menu.
Public Class frmLogin
    Friend NotInheritable Class LoginUser
        Public Property UserID As String = ""
        Public Property UserType As String = ""
        Public Property Name As String = ""
    End Class

    Private _mainMenu As frmMainMenu
    Private _openShift As PosShiftHelper.OpenPosShiftInfo
    Private _posPointLocked As Boolean

    Private Sub frmLogin_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        AppBranding.Apply(Me)
        SetLoginEnabled(False)
    End Sub

    Private Sub frmLogin_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        ReportProgress("", 0)
        Dim connectionString As String = cs
        If connectionString = "" Then
            ReportProgress("لم يتم ضبط الاتصال بقاعدة البيانات (AppSettings.ini).", 0)
            Return
        End If
        If Not EnsureDatabaseExists(connectionString) Then Return
        If Not StartupPreparation.PrepareStartup(Me, connectionString, AddressOf ReportProgress) Then
            If Not IsDisposed Then ReportProgress("تعذر تجهيز البرنامج للعمل.", 0)
            Return
        End If
        If Not SystemClockGuardHelper.EnsureSystemClockMatchesLatestAudit(Me, connectionString) Then
            Close()
            Return
        End If
        LoadPosPoints(connectionString)
        SetLoginEnabled(True)
        txtUserName.Focus()
        StartupPreparation.PrewarmSettingsSoon(Me)
    End Sub

    ''' <summary>
    ''' First run: when the configured database does not exist yet it is created, upgraded and
    ''' seeded on the same server.
    ''' </summary>
    Private Function EnsureDatabaseExists(connectionString As String) As Boolean
        Try
            ' Unpooled, so a refused first attempt does not stay cached for the pooled connection.
            Using cn As New SqlConnection(New SqlConnectionStringBuilder(connectionString) With {.Pooling = False}.ConnectionString)
                cn.Open()
            End Using
            Return True
        Catch ex As SqlException When ex.Number = 4060
        Catch ex As Exception
            ReportProgress("تعذر الاتصال بقاعدة البيانات.", 0)
            MessageBox.Show(Me, ex.Message, "الاتصال بقاعدة البيانات", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

        ReportProgress("إنشاء قاعدة البيانات لأول مرة…", 5)
        Dim databaseName As String = New SqlConnectionStringBuilder(connectionString).InitialCatalog
        Dim databaseConnectionString As String = ""
        Dim created As Boolean
        Dim errorMessage As String = ""
        If InitialDatabaseSetupHelper.EnsureInvDatabaseReady(connectionString, databaseConnectionString, created, errorMessage,
                                                             If(databaseName = "", InitialDatabaseSetupHelper.DefaultDatabaseName, databaseName)) Then
            Return True
        End If
        ReportProgress("تعذر إنشاء قاعدة البيانات.", 0)
        MessageBox.Show(Me, errorMessage, "إنشاء قاعدة البيانات", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Return False
    End Function

    Private Sub ReportProgress(text As String, percent As Integer)
        lblProgress.Text = text
        pbProgress.Value = Math.Max(pbProgress.Minimum, Math.Min(pbProgress.Maximum, percent))
        ' The preparation runs on this thread, so the window is painted between its steps.
        Application.DoEvents()
    End Sub

    Private Sub SetLoginEnabled(enabled As Boolean)
        txtUserName.Enabled = enabled
        txtPassword.Enabled = enabled
        cmbPosPoint.Enabled = enabled AndAlso cmbPosPoint.Items.Count > 1 AndAlso Not _posPointLocked
        btnLogin.Enabled = enabled
    End Sub

    Private Sub btnLogin_Click(sender As Object, e As EventArgs) Handles btnLogin.Click
        If Not StartupPreparation.IsStartupPreparedFor(cs) Then Return
        Login(txtUserName.Text, txtPassword.Text)
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Close()
    End Sub

    ''' <summary>
    ''' Checks the user against dbo.Registration, starts the session and opens the main menu. A
    ''' refused login is told to the user and leaves the window as it is.
    ''' </summary>
    Friend Function Login(userName As String, password As String) As Boolean
        If String.IsNullOrWhiteSpace(userName) OrElse String.IsNullOrWhiteSpace(password) Then
            MessageBox.Show(Me, "من فضلك أدخل اسم المستخدم وكلمة المرور.", "تسجيل الدخول", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
        Dim connectionString As String = cs
        Dim user As LoginUser = CheckCredentials(connectionString, userName, password)
        If user Is Nothing Then
            MessageBox.Show(Me, "اسم المستخدم أو كلمة المرور غير صحيحة.", "تسجيل الدخول", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtPassword.Clear()
            txtPassword.Focus()
            Return False
        End If
        If Not ConfirmPosPoint(connectionString, user) Then Return False
        StartSession(connectionString, user)
        OpenMainMenu(user)
        Return True
    End Function

    ''' <summary>
    ''' The active Registration row whose user id and password match, or Nothing. Passwords are
    ''' stored as ModFunc.Encrypt of the trimmed text.
    ''' </summary>
    Friend Shared Function CheckCredentials(connectionString As String, userName As String, password As String) As LoginUser
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlCommand("SELECT TOP 1 LTRIM(RTRIM(UserID)), LTRIM(RTRIM(ISNULL(UserType,N''))), LTRIM(RTRIM(ISNULL(Name,N''))) FROM dbo.Registration WHERE LTRIM(RTRIM(UserID))=@UserID AND [Password]=@Password AND LTRIM(RTRIM(ISNULL(Active,N'Yes')))<>N'No'", cn)
                cmd.Parameters.AddWithValue("@UserID", If(userName, "").Trim())
                cmd.Parameters.AddWithValue("@Password", ModFunc.Encrypt(If(password, "").Trim()))
                Using rd As SqlDataReader = cmd.ExecuteReader()
                    If Not rd.Read() Then Return Nothing
                    Return New LoginUser With {.UserID = rd.GetString(0), .UserType = rd.GetString(1), .Name = rd.GetString(2)}
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Lists the POS points and selects the one of a shift still open on this device, else the
    ''' configured default. While such a shift is open AppRuntimeSettings decides whether the choice
    ''' is locked to it, free, or asked about at login.
    ''' </summary>
    Private Sub LoadPosPoints(connectionString As String)
        Dim points As DataTable = FinanceAccountHelper.GetFinanceAccountsForCombo(connectionString, FinanceAccountType.PosPoint)
        _openShift = Nothing
        Dim terminalName As String = PosShiftHelper.GetCurrentTerminalName()
        For Each row As DataRow In points.Rows
            Dim info = PosShiftHelper.GetOpenShiftInfoForCashPoint(connectionString, CInt(row("AccountID")))
            If info IsNot Nothing AndAlso String.Equals(info.TerminalName, terminalName, StringComparison.OrdinalIgnoreCase) Then
                _openShift = info
                Exit For
            End If
        Next
        cmbPosPoint.DisplayMember = "AccountName"
        cmbPosPoint.ValueMember = "AccountID"
        cmbPosPoint.DataSource = points
        If points.Rows.Count = 0 Then Return
        cmbPosPoint.SelectedValue = If(_openShift IsNot Nothing, _openShift.CashPointID.GetValueOrDefault(), AppRuntimeSettings.GetDefaultPosPointId())
        If cmbPosPoint.SelectedIndex < 0 Then cmbPosPoint.SelectedIndex = 0
        _posPointLocked = _openShift IsNot Nothing AndAlso AppRuntimeSettings.GetLoginPosPointSelectionMode() = LoginPosPointSelectionMode.LockWhenShiftOpen
    End Sub

    Private Function ConfirmPosPoint(connectionString As String, user As LoginUser) As Boolean
        If cmbPosPoint.SelectedValue Is Nothing Then Return True
        Dim pointId As Integer = CInt(cmbPosPoint.SelectedValue)
        If Not EmployeeHelper.IsPosPointAllowedForProgramUser(connectionString, user.UserID, pointId) Then
            MessageBox.Show(Me, "غير مسموح لهذا المستخدم بالعمل على نقطة البيع «" & cmbPosPoint.Text & "».", "نقطة البيع", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
        If _openShift Is Nothing OrElse pointId = _openShift.CashPointID.GetValueOrDefault() OrElse
           AppRuntimeSettings.GetLoginPosPointSelectionMode() <> LoginPosPointSelectionMode.AskWhenShiftOpen Then Return True
        Return MessageBox.Show(Me, "يوجد شيفت مفتوح على هذا الجهاز لنقطة البيع «" & _openShift.CashPointName & "»." & vbCrLf &
                               "هل تريد الدخول على «" & cmbPosPoint.Text & "» بدلاً منها؟", "نقطة البيع",
                               MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes
    End Function

    Private Sub StartSession(connectionString As String, user As LoginUser)
        ' The working connection is saved as the active one: the WhatsApp jobs read it from
        ' My.Settings.DBConnectionString.
        AppRuntimeSettings.SaveActiveDatabaseConnection(ModCS.ReadCS())
        ModCS.SessionEmployeeId = UserTrackingHelper.ResolveEmployeeIdForUser(connectionString, user.UserID)
        My.Settings.user = user.UserID
        FinanceRuntimeContext.ResetFinanceRuntimeContext()
        If cmbPosPoint.SelectedValue IsNot Nothing Then
            FinanceRuntimeContext.CurrentPosPointId = CInt(cmbPosPoint.SelectedValue)
            FinanceRuntimeContext.CurrentPosPointName = cmbPosPoint.Text.Trim()
        End If
        EmployeeHelper.PreloadUserSecurity(cs, user.UserID)
        ' The sales screens record the employee's code as the serial of the invoices they save.
        Dim employee As EmployeeInfo = If(ModCS.SessionEmployeeId > 0, EmployeeHelper.GetEmployeeById(connectionString, ModCS.SessionEmployeeId), Nothing)
        frmPOS.lblUser1.Text = If(employee Is Nothing, "", employee.EmployeeCode)
    End Sub

    Private Sub OpenMainMenu(user As LoginUser)
        _mainMenu = New frmMainMenu()
        _mainMenu.lblUser.Text = user.UserID
        _mainMenu.lblUserType.Text = user.UserType
        _mainMenu.lblUserName.Text = user.Name
        ' Closing the main menu ends the program: the login window, hidden meanwhile, closes with it.
        AddHandler _mainMenu.FormClosed, Sub() Close()
        _mainMenu.Show()
        Hide()
    End Sub
End Class
