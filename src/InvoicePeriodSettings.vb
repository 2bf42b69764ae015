' Reads and stores the period defaults for invoice screens in the executable's appSettings, and
' turns a "Shift" period into the start time of the matching shift in the database. Each getter
' refreshes the appSettings section and reads the key under a shared lock. If the key is missing,
' the getter writes the default to the file. The raw text is then normalized to "Shift", "Day" or
' "All". The mode getters map those names to 1, 0 and 2, and the setters write the integer back.
' Writes and first-read additions share one lock, so this process never saves the config file from
' two threads at once.
Imports System.Configuration

''' <summary>Persistent defaults for invoice screens.</summary>
Public Module InvoicePeriodSettings
    ''' <summary>
    ''' Serializes the read-modify-save of the config file between GetOrAddInvoiceSetting and
    ''' SetInvoicePeriodModeSetting.
    ''' </summary>
    Private ReadOnly ConfigurationWriteLock As New Object()
    ''' <summary>
    ''' Set inside the lock so the write-failure warning appears at most once per process run.
    ''' </summary>
    Private ConfigurationWriteWarningShown As Boolean

    ''' <summary>
    ''' Returns the cached value when present. Otherwise it opens the exe config and either adds the
    ''' key with the default and saves, or adopts a value already in the file but missing from the
    ''' cached section. If the write fails, the default is returned without being persisted.
    ''' </summary>
    Public Function GetOrAddInvoiceSetting(key As String, defaultValue As String) As String
        SyncLock ConfigurationWriteLock
            Dim existingValue = ConfigurationManager.AppSettings(key)
            ' An empty string counts as present and is returned as is; normalization later maps it
            ' to the per-screen fallback.
            If existingValue IsNot Nothing Then Return existingValue

            Try
                Dim config = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
                Dim element = config.AppSettings.Settings(key)
                If element Is Nothing Then
                    config.AppSettings.Settings.Add(key, defaultValue)
                    config.Save(ConfigurationSaveMode.Modified)
                Else
                    defaultValue = element.Value
                End If
                ' Reloads the section so the next AppSettings read sees the key just saved.
                ConfigurationManager.RefreshSection("appSettings")
                Return defaultValue
            Catch ex As Exception
                ' Only the first failure shows the warning; later failures quietly return the
                ' default.
                If Not ConfigurationWriteWarningShown Then
                    ConfigurationWriteWarningShown = True
                    MessageBox.Show("تعذر إضافة الإعداد الجديد إلى ملف الكونفيج. سيتم استخدام الوضع الافتراضي مؤقتًا." & Environment.NewLine & "تأكد من صلاحية الكتابة على ملف الكونفيج." & Environment.NewLine & ex.Message, "إعدادات التقارير", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
                Return defaultValue
            End Try
        End SyncLock
    End Function

    ''' <summary>
    ''' Trims the input, ignores case, and accepts either the numeric code or the name. "All" is
    ''' allowed only when suspended is True. Unknown or null input gives Day for suspended screens
    ''' and Shift otherwise. Example: " ALL " with suspended False becomes "all", then "Shift".
    ''' </summary>
    Public Function NormalizeInvoiceDefaultPeriod(value As String, suspended As Boolean) As String
        Dim v = (If(value, "")).Trim().ToLowerInvariant()
        If v = "1" OrElse v = "shift" Then Return "Shift"
        If v = "0" OrElse v = "day" Then Return "Day"
        If v = "2" OrElse v = "all" Then
            Return If(suspended, "All", "Shift")
        End If
        Return If(suspended, "Day", "Shift")
    End Function

    Public Function GetInvoiceDefaultPeriod(suspended As Boolean) As String
        ConfigurationManager.RefreshSection("appSettings")
        ' The key and its stored default depend on suspended: the suspended key defaults to "0"
        ' (Day) and the sales key to "1" (Shift).
        Return NormalizeInvoiceDefaultPeriod(GetOrAddInvoiceSetting(If(suspended, "SuspendedInvoiceDefaultPeriod", "SalesInvoiceDefaultPeriod"), If(suspended, "0", "1")), suspended)
    End Function

    ''' <summary>
    ''' Maps names back to the integer codes the setter stores; Day and anything else give 0.
    ''' </summary>
    Public Function GetSuspendedInvoiceDefaultPeriodMode() As Integer
        Select Case GetInvoiceDefaultPeriod(True)
            Case "Shift" : Return 1
            Case "All" : Return 2
            Case Else : Return 0
        End Select
    End Function

    Public Sub SetSuspendedInvoiceDefaultPeriodMode(mode As Integer)
        SetInvoicePeriodModeSetting("SuspendedInvoiceDefaultPeriod", mode)
    End Sub

    Private Const SalesInvoiceListPeriodKey As String = "SalesInvoiceListDatePeriod"

    Public Function GetSalesInvoiceListPeriod() As String
        ConfigurationManager.RefreshSection("appSettings")
        ' Normalized as if suspended, so this list may use "All"; the default "0" gives Day.
        Return NormalizeInvoiceDefaultPeriod(GetOrAddInvoiceSetting(SalesInvoiceListPeriodKey, "0"), True)
    End Function

    Public Function GetSalesInvoiceListPeriodMode() As Integer
        Select Case GetSalesInvoiceListPeriod()
            Case "Shift" : Return 1
            Case "All" : Return 2
            Case Else : Return 0
        End Select
    End Function

    Public Sub SetSalesInvoiceListPeriodMode(mode As Integer)
        SetInvoicePeriodModeSetting(SalesInvoiceListPeriodKey, mode)
    End Sub

    Private Sub SetInvoicePeriodModeSetting(key As String, mode As Integer)
        ' An out-of-range mode is stored as 0 (Day). Unlike GetOrAddInvoiceSetting, this method
        ' lets save failures reach the caller.
        If mode < 0 OrElse mode > 2 Then mode = 0
        SyncLock ConfigurationWriteLock
            Dim config = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
            Dim element = config.AppSettings.Settings(key)
            Dim value = mode.ToString(Globalization.CultureInfo.InvariantCulture)
            If element Is Nothing Then config.AppSettings.Settings.Add(key, value) Else element.Value = value
            config.Save(ConfigurationSaveMode.Modified)
            ConfigurationManager.RefreshSection("appSettings")
        End SyncLock
    End Sub

    Public Function GetInvoiceInitialDateFrom(connectionString As String, period As String) As Date
        ' Day and All both start from today's midnight; only Shift looks up the shift start.
        If period <> "Shift" Then Return Date.Today
        Return ReadInvoiceShiftStart(connectionString, FinanceRuntimeContext.CurrentPosPointId, PosShiftHelper.GetCurrentTerminalName(), Date.Today)
    End Function

    Public Function ReadInvoiceShiftStart(connectionString As String, cashPointId As Integer, terminalName As String, fallback As Date) As Date
        Using cn As New SqlClient.SqlConnection(connectionString)
            cn.Open()
            ' Returns NULL when the PosShift table doesn't exist. A positive cash point id filters
            ' by CashPointID; otherwise the terminal name is used. Among Status 0 rows it takes
            ' the highest ShiftID.
            Using cmd As New SqlClient.SqlCommand("IF OBJECT_ID(N'dbo.PosShift',N'U') IS NULL SELECT CAST(NULL AS DATETIME); ELSE SELECT TOP 1 OpenedAt FROM dbo.PosShift WHERE Status=0 AND ((@Point>0 AND CashPointID=@Point) OR (@Point<=0 AND TerminalName=@Terminal)) ORDER BY ShiftID DESC;", cn)
                cmd.Parameters.AddWithValue("@Point", cashPointId)
                cmd.Parameters.AddWithValue("@Terminal", If(terminalName, ""))
                Dim result = cmd.ExecuteScalar()
                ' No row or a NULL value falls back to the caller's date.
                Return If(result Is Nothing OrElse result Is DBNull.Value, fallback, CDate(result))
            End Using
        End Using
    End Function

End Module
