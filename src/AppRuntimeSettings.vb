' Stores the application's runtime options in an INI file beside the executable, with typed
' getters and setters for single options plus SQL Server connection-string building and login
' setup. Option reads go through GetSettingValue, which parses the whole file again on each call.
' Option writes go through SetSettingValue, which re-reads the file, changes one key and rewrites
' it under _settingsLock. Before any parse, EnsureAppSettingsFile creates the file from
' BuildDefaultSettingsContent or merges in missing template keys, seeding the connection string
' from SQLSettings.dat or My.Settings. Getters map bad values to defaults, and the Normalized and
' Persisted helpers also write the default back; only the live-lookup flag is cached in memory.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO
Imports System.Text

Friend Module AppRuntimeSettings
    ''' <summary>
    ''' Default login name that EnsureDatabaseLogin uses when the caller passes none; the constant
    ''' below is the matching default password parameter.
    ''' </summary>
    Public Const DefaultDatabaseLoginName As String = "appsql"
    Public Const DefaultDatabaseLoginPassword As String = "<database-password>"

    ''' <summary>
    ''' Cache for GetLiveLookupSearchEnabled: Nothing until the first read, then kept for the
    ''' process lifetime, so hand edits to the INI file are not seen until restart.
    ''' SetLiveLookupSearchEnabled updates it together with the file. It is read and written outside
    ''' _settingsLock.
    ''' </summary>
    Private _liveLookupSearchEnabled As Boolean? = Nothing
    ''' <summary>
    ''' Guards creating and merging the settings file and each read-modify-write in SetSettingValue.
    ''' Monitor locks are re-entrant, so the nested path SetSettingValue to EnsureAppSettingsFile to
    ''' ReadSettingsFile to EnsureAppSettingsFile on one thread does not deadlock. Plain reads in
    ''' GetSettingValue parse the file outside this lock.
    ''' </summary>
    Private ReadOnly _settingsLock As New Object()
    Private ReadOnly _settingsFileName As String = "AppSettings.ini"

    ''' <summary>
    ''' Two separate [Sales] keys hold the copy count: InvoiceListReceiptCopies when printing from
    ''' the invoice list, PosReceiptCopies otherwise. A stored value outside 1..99 yields 1 without
    ''' rewriting the file, so 0 and 150 both print one copy; unparseable text also yields 1 through
    ''' the parse default.
    ''' </summary>
    Public Function GetSalesReceiptCopies(Optional ByVal fromInvoiceList As Boolean = False) As Integer
        Dim value As Integer = GetIntegerSetting("Sales", If(fromInvoiceList, "InvoiceListReceiptCopies", "PosReceiptCopies"), 1)
        If value < 1 OrElse value > 99 Then Return 1
        Return value
    End Function

    ''' <summary>
    ''' Rejects counts outside 1..99 by throwing before anything is written. That is the same range
    ''' the getter accepts, so a value saved here is read back unchanged.
    ''' </summary>
    Public Sub SetSalesReceiptCopies(ByVal copies As Integer, Optional ByVal fromInvoiceList As Boolean = False)
        If copies < 1 OrElse copies > 99 Then Throw New ArgumentOutOfRangeException(NameOf(copies))
        SetIntegerSetting("Sales", If(fromInvoiceList, "InvoiceListReceiptCopies", "PosReceiptCopies"), copies)
    End Sub

    ''' <summary>
    ''' Only the integer 1 enables this flag. 0, any other number, and text such as "true" that does
    ''' not parse as an integer all read as False.
    ''' </summary>
    Public Function GetDeliveryReceiptPrintDefault() As Boolean
        Return GetIntegerSetting("Sales", "DeliveryReceiptPrintDefault", 0) = 1
    End Function

    Public Sub SetDeliveryReceiptPrintDefault(ByVal enabled As Boolean)
        SetIntegerSetting("Sales", "DeliveryReceiptPrintDefault", If(enabled, 1, 0))
    End Sub

    Public Function GetCashSaveDialogEnabled() As Boolean
        Return GetIntegerSetting("Sales", "CashSaveDialog", 0) = 1
    End Function

    Public Sub SetCashSaveDialogEnabled(ByVal enabled As Boolean)
        SetIntegerSetting("Sales", "CashSaveDialog", If(enabled, 1, 0))
    End Sub

    ''' <summary>
    ''' Tri-state read: 0 and 1 come back as stored, while a missing key, any other number or
    ''' unparseable text returns -1, so callers can tell "never chosen" from an explicit choice. The
    ''' setter below writes only 0 or 1, so once a choice is saved, -1 cannot come back through this
    ''' module.
    ''' </summary>
    Public Function GetDeliveryWhatsAppDefaultSetting() As Integer
        Dim normalized As Integer = GetIntegerSetting("Sales", "DeliveryWhatsAppDefault", -1)
        Select Case normalized
            Case 0, 1
                Return normalized
            Case Else
                Return -1
        End Select
    End Function

    Public Sub SetDeliveryWhatsAppDefault(ByVal enabled As Boolean)
        SetIntegerSetting("Sales", "DeliveryWhatsAppDefault", If(enabled, 1, 0))
    End Sub

    ''' <summary>
    ''' Any stored value other than 0 maps to 1, including 5, and so does text that fails to parse,
    ''' which first falls back to the default 1. The setter rejects anything but 0 and 1.
    ''' </summary>
    Public Function GetProductLookupSearchMode() As Integer
        Dim value As Integer = GetIntegerSetting("Sales", "ProductLookupSearchMode", 1)
        Return If(value = 0, 0, 1)
    End Function

    Public Sub SetProductLookupSearchMode(ByVal mode As Integer)
        If mode < 0 OrElse mode > 1 Then Throw New ArgumentOutOfRangeException(NameOf(mode))
        SetIntegerSetting("Sales", "ProductLookupSearchMode", mode)
    End Sub

    ''' <summary>
    ''' Loads the flag on the first call only; later calls return the cached value without touching
    ''' the file. The template has no [Search] section, so on first use GetPersistedBooleanSetting
    ''' writes WhileTyping=0 when the key is blank or missing.
    ''' </summary>
    Public Function GetLiveLookupSearchEnabled() As Boolean
        If Not _liveLookupSearchEnabled.HasValue Then
            EnsureAppSettingsFile()
            _liveLookupSearchEnabled = GetPersistedBooleanSetting("Search", "WhileTyping", False)
        End If
        Return _liveLookupSearchEnabled.Value
    End Function

    ''' <summary>
    ''' The file is written first and the cache is updated only if that write succeeds, so an I/O
    ''' exception leaves the cache matching the file.
    ''' </summary>
    Public Sub SetLiveLookupSearchEnabled(ByVal enabled As Boolean)
        SetBooleanSetting("Search", "WhileTyping", enabled)
        _liveLookupSearchEnabled = enabled
    End Sub

    ''' <summary>
    ''' Only the text "0", after trimming, turns the warning off. Any other stored text, including
    ''' empty, "false" or "no", keeps it on, and a missing key uses the default "1". Nothing is
    ''' written back.
    ''' </summary>
    Public Function GetWarnOnZeroSalesPrice() As Boolean
        EnsureAppSettingsFile()
        Return GetSettingValue("Sales", "WarnOnZeroSellingPrice", "1").Trim() <> "0"
    End Function

    ''' <summary>
    ''' Accepts only integers 0..2. Any other number or text reads as 0, the cost-floor branch (Case
    ''' Else) of NormalizeSalesPrice, and the bad value is not rewritten.
    ''' </summary>
    Public Function GetSalesMinimumPriceMode() As Integer
        EnsureAppSettingsFile()
        Dim value As Integer
        If Integer.TryParse(GetSettingValue("Sales", "MinimumSellingPriceMode", "0"), value) AndAlso
           value >= 0 AndAlso value <= 2 Then
            Return value
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Validates 0..2 before writing and stores the digits with the invariant culture. The getter's
    ''' Integer.TryParse reads plain digits back to the same value.
    ''' </summary>
    Public Sub SetSalesMinimumPriceMode(ByVal mode As Integer)
        If mode < 0 OrElse mode > 2 Then Throw New ArgumentOutOfRangeException(NameOf(mode))
        SetSettingValue("Sales", "MinimumSellingPriceMode", mode.ToString(CultureInfo.InvariantCulture))
    End Sub

    ''' <summary>
    ''' Raises a price to the minimum its mode allows and never lowers it. Mode 1 floors at 1, so
    ''' 0.40 becomes 1. Mode 2 floors at 0, so -3 becomes 0. Any other mode, 0 included, floors at
    ''' the larger of 0.01 and unitCost: price 5 with cost 7 becomes 7, and price 0 with a zero or
    ''' negative cost becomes 0.01. The result always passes IsSalesPriceAllowed for the same mode.
    ''' </summary>
    Public Function NormalizeSalesPrice(ByVal price As Decimal, ByVal unitCost As Decimal, ByVal mode As Integer) As Decimal
        Select Case mode
            Case 1
                Return Math.Max(CDec(1), price)
            Case 2
                Return Math.Max(CDec(0), price)
            Case Else
                Return Math.Max(Math.Max(0.01D, unitCost), price)
        End Select
    End Function

    ''' <summary>
    ''' Checks a price without changing it, using the same mode split as NormalizeSalesPrice. In the
    ''' default branch the price must be strictly positive and not below unitCost, with a negative
    ''' cost treated as 0. Cost 7 rejects 6.99 and accepts 7; cost -2 accepts 0.01 but rejects 0.
    ''' </summary>
    Public Function IsSalesPriceAllowed(ByVal price As Decimal, ByVal unitCost As Decimal, ByVal mode As Integer) As Boolean
        Select Case mode
            Case 1
                Return price >= CDec(1)
            Case 2
                Return price >= CDec(0)
            Case Else
                Return price > CDec(0) AndAlso price >= Math.Max(CDec(0), unitCost)
        End Select
    End Function

    ''' <summary>
    ''' Recomputed on each access from Application.StartupPath, so the INI file is always read from
    ''' and written to the executable's folder.
    ''' </summary>
    Public ReadOnly Property SettingsFilePath() As String
        Get
            Return Path.Combine(Application.StartupPath, _settingsFileName)
        End Get
    End Property

    ''' <summary>
    ''' Runs before option reads and writes, and again inside ReadSettingsFile, so it runs several
    ''' times per option access. The legacy connection string is looked up on every call, even when
    ''' the file exists, because the template uses it as the [Database] ConnectionString value in
    ''' both the create path and the merge path.
    ''' </summary>
    Public Sub EnsureAppSettingsFile()
        SyncLock _settingsLock
            Dim legacyConnection As String = GetLegacyConnectionString()

            ' The existence check and the create both happen inside the lock, so two threads of
            ' this process cannot both create the file; the lock does not coordinate other
            ' processes.
            If File.Exists(SettingsFilePath) Then
                EnsureDefaultSettingsEntries(legacyConnection)
                Return
            End If

            ' The template embeds the legacy connection string, so the first run carries it into
            ' the new INI file.
            Dim content As String = BuildDefaultSettingsContent(legacyConnection)

            File.WriteAllText(SettingsFilePath, content, Encoding.UTF8)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Only delegates to EnsureAppSettingsFile; the [Screen] keys come from the template like the
    ''' rest of the file.
    ''' </summary>
    Public Sub EnsureScreenSettingsDefaults()
        EnsureAppSettingsFile()
    End Sub

    ''' <summary>
    ''' The INI value wins when it normalizes to non-blank text. Otherwise the legacy source is
    ''' used: SQLSettings.dat, then My.Settings.DBConnectionString. Whichever string is chosen
    ''' passes through OfflineWebLink.SqlAppLogin.WithAppLogin and then
    ''' ChangeWarehouseHelper.ApplyLocationOverride, in that order.
    ''' </summary>
    Public Function GetConnectionStringSetting() As String
        EnsureAppSettingsFile()

        Dim connectionString As String = NormalizeConnectionStringSetting(GetSettingValue("Database", "ConnectionString", ""))

        If connectionString <> "" Then
            Return ChangeWarehouseHelper.ApplyLocationOverride(OfflineWebLink.SqlAppLogin.WithAppLogin(connectionString))
        End If

        Return ChangeWarehouseHelper.ApplyLocationOverride(OfflineWebLink.SqlAppLogin.WithAppLogin(NormalizeConnectionStringSetting(GetLegacyConnectionString())))
    End Function

    ''' <summary>
    ''' Accepts the numeric codes the template writes (1, 2, 3) or word aliases, compared after
    ''' trimming and lowercasing, so "Auto-Update" and "3" both select AutoUpdate. Anything
    ''' unrecognised, including blank, falls back to Ask and is not rewritten.
    ''' </summary>
    Public Function GetPurchaseProductCardUpdateMode() As ProductCardUpdateMode
        EnsureAppSettingsFile()

        Dim rawValue As String = GetSettingValue("Purchase", "ProductCardUpdateMode", "ask").Trim().ToLowerInvariant()

        Select Case rawValue
            Case "1", "ask"
                Return ProductCardUpdateMode.Ask
            Case "2", "invoiceonly", "invoice_only", "invoice-only", "localonly", "local_only", "local-only"
                Return ProductCardUpdateMode.InvoiceOnly
            Case "3", "autoupdate", "auto_update", "auto-update", "auto"
                Return ProductCardUpdateMode.AutoUpdate
            Case Else
                Return ProductCardUpdateMode.Ask
        End Select
    End Function

    ''' <summary>
    ''' Prefers AutoFillInvoiceNo. When that value is blank it migrates RequireManualInvoiceNo,
    ''' whose meaning is inverted: RequireManualInvoiceNo=1 stores AutoFillInvoiceNo=0 and returns
    ''' False. With neither key holding a value it stores and returns True. Once a value is saved it
    ''' is read directly, so later edits to the old key have no effect.
    ''' </summary>
    Public Function GetPurchaseAutoFillInvoiceNo() As Boolean
        EnsureAppSettingsFile()

        Dim rawValue As String = GetSettingValue("Purchase", "AutoFillInvoiceNo", "").Trim()
        If rawValue = "" Then
            Dim legacyValue As String = GetSettingValue("Purchase", "RequireManualInvoiceNo", "").Trim()
            If legacyValue <> "" Then
                ' GetBooleanSetting is used rather than the raw legacy text, so yes/no/on/off are
                ' honoured. Unrecognised text counts as False and therefore migrates to True.
                Dim migratedValue As Boolean = Not GetBooleanSetting("Purchase", "RequireManualInvoiceNo", False)
                SetBooleanSetting("Purchase", "AutoFillInvoiceNo", migratedValue)
                Return migratedValue
            End If

            SetBooleanSetting("Purchase", "AutoFillInvoiceNo", True)
            Return True
        End If

        Return GetBooleanSetting("Purchase", "AutoFillInvoiceNo", True)
    End Function

    ''' <summary>
    ''' Range-checked read: a blank value or one outside 0..3650 is stored back and returned as 30.
    ''' </summary>
    Public Function GetPurchaseMaxBackDateDays() As Integer
        EnsureAppSettingsFile()
        Return GetNormalizedIntegerSetting("Purchase", "MaxBackDateDays", 30, 0, 3650)
    End Function

    ''' <summary>
    ''' Limited to 0..1440. A blank or out-of-range value is replaced in the file by 60.
    ''' </summary>
    Public Function GetPurchaseFutureDateToleranceMinutes() As Integer
        EnsureAppSettingsFile()
        Return GetNormalizedIntegerSetting("Purchase", "FutureDateToleranceMinutes", 60, 0, 1440)
    End Function

    ''' <summary>
    ''' Stored as an integer flag limited to 0..1, not as a word-tolerant boolean. "true" does not
    ''' parse, so GetIntegerSetting falls back to the default 1 and the flag stays enabled with the
    ''' text left in place. A stored 2 is out of range and is overwritten with 1.
    ''' </summary>
    Public Function IsPurchaseGridNameSearchEnabled() As Boolean
        EnsureAppSettingsFile()
        Return GetNormalizedIntegerSetting("Purchase", "EnableGridNameSearch", 1, 0, 1) = 1
    End Function

    Public Function IsPurchaseSellingPriceEditEnabled() As Boolean
        EnsureAppSettingsFile()
        Return GetNormalizedIntegerSetting("Purchase", "EnableSellingPriceEdit", 1, 0, 1) = 1
    End Function

    ''' <summary>
    ''' Persisted boolean: a blank or missing key is written back as 1 (the default True),
    ''' recognised words such as no or off are read normally, and unrecognised text returns True
    ''' without being rewritten.
    ''' </summary>
    Public Function GetPurchaseCurrentExpiryModeEnabled() As Boolean
        EnsureAppSettingsFile()
        Return GetPersistedBooleanSetting("Purchase", "UseCurrentMonthExpiryForNewItem", True)
    End Function

    Public Function GetPurchaseDefaultExpiryMonthsEnabled() As Boolean
        EnsureAppSettingsFile()
        Return GetPersistedBooleanSetting("Purchase", "ApplyDefaultExpiryMonthsOnFinalize", True)
    End Function

    Public Function GetSuspendedInvoicesAutoSearchEnabled() As Boolean
        EnsureAppSettingsFile()
        Return GetPersistedBooleanSetting("SuspendedSalesInvoices", "AutoSearch", True)
    End Function

    ''' <summary>
    ''' Accepts 1..2147483 seconds. Blank, unparseable or out-of-range text is replaced in the file
    ''' by 5, and 5 is returned. The key is not in the template, so the first call writes it.
    ''' </summary>
    Public Function GetSuspendedInvoicesAutoSearchIntervalSeconds() As Integer
        EnsureAppSettingsFile()
        Dim rawValue As String = GetSettingValue("SuspendedSalesInvoices", "AutoSearchIntervalSeconds", "")
        Dim value As Integer
        If Not Integer.TryParse(rawValue, value) OrElse value < 1 OrElse value > 2147483 Then
            value = 5
            SetIntegerSetting("SuspendedSalesInvoices", "AutoSearchIntervalSeconds", value)
        End If
        Return value
    End Function

    Public Sub SetSuspendedInvoicesAutoSearchEnabled(ByVal value As Boolean)
        SetBooleanSetting("SuspendedSalesInvoices", "AutoSearch", value)
    End Sub

    Public Function IsSalesGridNameSearchEnabled() As Boolean
        EnsureAppSettingsFile()
        Return GetNormalizedIntegerSetting("Sales", "EnableGridNameSearch", 1, 0, 1) = 1
    End Function

    Public Function IsSalesSellingPriceEditEnabled() As Boolean
        EnsureAppSettingsFile()
        Return GetNormalizedIntegerSetting("Sales", "EnableSellingPriceEdit", 1, 0, 1) = 1
    End Function

    ''' <summary>
    ''' ShowQuickItems is not in the template, so the first read adds it to [Sales] as 1.
    ''' </summary>
    Public Function GetSalesQuickItemsEnabled() As Boolean
        EnsureAppSettingsFile()
        Return GetPersistedBooleanSetting("Sales", "ShowQuickItems", True)
    End Function

    Public Sub SetSalesQuickItemsEnabled(ByVal value As Boolean)
        EnsureAppSettingsFile()
        SetBooleanSetting("Sales", "ShowQuickItems", value)
    End Sub

    Public Function IsVisaPaymentDetailsPromptEnabled() As Boolean
        EnsureAppSettingsFile()
        Return GetPersistedBooleanSetting("Sales", "ShowVisaPaymentDetails", True)
    End Function

    Public Sub SetVisaPaymentDetailsPromptEnabled(ByVal value As Boolean)
        EnsureAppSettingsFile()
        SetBooleanSetting("Sales", "ShowVisaPaymentDetails", value)
    End Sub

    ''' <summary>
    ''' No range check: any parsed integer is returned. 0 is the fallback for blank or unparseable
    ''' text and is also what SetDefaultSalesmanId stores for negative input.
    ''' </summary>
    Public Function GetDefaultSalesmanId() As Integer
        EnsureAppSettingsFile()
        Return GetIntegerSetting("Sales", "DefaultSalesmanId", 0)
    End Function

    Public Sub SetDefaultSalesmanId(ByVal value As Integer)
        EnsureAppSettingsFile()
        SetIntegerSetting("Sales", "DefaultSalesmanId", Math.Max(0, value))
    End Sub

    Public Function IsPlatformCreditDeliveryPickerEnabled() As Boolean
        EnsureAppSettingsFile()
        Return GetPersistedBooleanSetting("Sales", "PlatformCreditDeliveryPicker", True)
    End Function

    Public Sub SetPlatformCreditDeliveryPickerEnabled(ByVal value As Boolean)
        EnsureAppSettingsFile()
        SetBooleanSetting("Sales", "PlatformCreditDeliveryPicker", value)
    End Sub

    Public Function IsWalletPaymentDetailsPromptEnabled() As Boolean
        EnsureAppSettingsFile()
        Return GetPersistedBooleanSetting("Sales", "ShowWalletPaymentDetails", True)
    End Function

    Public Sub SetWalletPaymentDetailsPromptEnabled(ByVal value As Boolean)
        EnsureAppSettingsFile()
        SetBooleanSetting("Sales", "ShowWalletPaymentDetails", value)
    End Sub

    Public Function GetExpiryTickerEnabled() As Boolean
        EnsureAppSettingsFile()
        Return GetPersistedBooleanSetting("ExpiryTicker", "Show", True)
    End Function

    ''' <summary>
    ''' Days outside 1..3650 read as 90, but unlike GetNormalizedIntegerSetting the bad value stays
    ''' in the file.
    ''' </summary>
    Public Function GetExpiryTickerDays() As Integer
        EnsureAppSettingsFile()
        Dim value As Integer = GetIntegerSetting("ExpiryTicker", "Days", 90)
        If value < 1 OrElse value > 3650 Then Return 90
        Return value
    End Function

    ''' <summary>
    ''' Only 1 selects the alternate position; every other value, including unparseable text, reads
    ''' as 0.
    ''' </summary>
    Public Function GetExpiryTickerPosition() As Integer
        EnsureAppSettingsFile()
        Return If(GetIntegerSetting("ExpiryTicker", "Position", 0) = 1, 1, 0)
    End Function

    ''' <summary>
    ''' Days are validated before the first write, so an invalid call changes nothing. The three
    ''' values are then saved by three separate rewrites of the whole file, and a failure partway
    ''' leaves the earlier ones saved. Position is reduced to 0 or 1 the same way the getter reads
    ''' it.
    ''' </summary>
    Public Sub SetExpiryTickerSettings(ByVal show As Boolean, ByVal days As Integer, ByVal position As Integer)
        If days < 1 OrElse days > 3650 Then Throw New ArgumentOutOfRangeException(NameOf(days))
        EnsureAppSettingsFile()
        SetBooleanSetting("ExpiryTicker", "Show", show)
        SetIntegerSetting("ExpiryTicker", "Days", days)
        SetIntegerSetting("ExpiryTicker", "Position", If(position = 1, 1, 0))
    End Sub

    Public Function GetSalesLegacyInvoicesEnabled() As Boolean
        EnsureAppSettingsFile()
        Return GetPersistedBooleanSetting("Sales", "ShowLegacyInvoices", False)
    End Function

    Public Sub SetSalesLegacyInvoicesEnabled(ByVal value As Boolean)
        EnsureAppSettingsFile()
        SetBooleanSetting("Sales", "ShowLegacyInvoices", value)
    End Sub

    ''' <summary>
    ''' The key is "Show" followed by fieldKey, so fieldKey "Price" reads BarcodeLabel/ShowPrice,
    ''' and "price" hits the same entry because keys compare case-insensitively. A field not yet in
    ''' the file is written as visible (1) on first read.
    ''' </summary>
    Public Function GetBarcodeLabelFieldVisible(ByVal fieldKey As String) As Boolean
        EnsureAppSettingsFile()
        Return GetPersistedBooleanSetting("BarcodeLabel", "Show" & fieldKey, True)
    End Function

    Public Sub SetBarcodeLabelFieldVisible(ByVal fieldKey As String, ByVal value As Boolean)
        EnsureAppSettingsFile()
        SetBooleanSetting("BarcodeLabel", "Show" & fieldKey, value)
    End Sub

    ''' <summary>
    ''' Only levels 1 and 3 are ever returned. A stored 2 passes the 1..3 range check, so it stays
    ''' in the file, but it maps to 3 here. Values outside 1..3 are rewritten as 3.
    ''' </summary>
    Public Function GetSalesQuickItemUnitLevel() As Integer
        EnsureAppSettingsFile()
        Dim value As Integer = GetNormalizedIntegerSetting("Sales", "QuickItemUnitLevel", 3, 1, 3)
        Return If(value = 1, 1, 3)
    End Function

    ''' <summary>
    ''' Mirrors the getter's mapping, so any level other than 1, including 2, is saved as 3.
    ''' </summary>
    Public Sub SetSalesQuickItemUnitLevel(ByVal level As Integer)
        EnsureAppSettingsFile()
        SetIntegerSetting("Sales", "QuickItemUnitLevel", If(level = 1, 1, 3))
    End Sub

    ''' <summary>
    ''' A negative stored amount reads as 0; GetDecimalSetting handles the text parsing.
    ''' </summary>
    Public Function GetDefaultHomeDeliveryCharge() As Decimal
        EnsureAppSettingsFile()
        Return Math.Max(CDec(0), GetDecimalSetting("Sales", "DefaultHomeDeliveryCharge", CDec(0)))
    End Function

    Public Function GetUseCustomerAreaDeliveryCharge() As Boolean
        EnsureAppSettingsFile()
        Return GetPersistedBooleanSetting("Sales", "UseCustomerAreaDeliveryCharge", False)
    End Function

    ''' <summary>
    ''' The stored integer is limited to 0..2 before the cast, so only those three values reach the
    ''' enum. Out-of-range values are reset to 0 in the file.
    ''' </summary>
    Public Function GetShiftCloseSuspendedInvoiceMode() As ShiftClosePendingInvoiceMode
        EnsureAppSettingsFile()
        Return CType(GetNormalizedIntegerSetting("ShiftClose", "SuspendedInvoicesMode", 0, 0, 2), ShiftClosePendingInvoiceMode)
    End Function

    ''' <summary>
    ''' Casts the enum to its integer without a range check. A value outside 0..2 is saved, then
    ''' replaced by 0 on the next read.
    ''' </summary>
    Public Sub SetShiftCloseSuspendedInvoiceMode(ByVal value As ShiftClosePendingInvoiceMode)
        EnsureAppSettingsFile()
        SetIntegerSetting("ShiftClose", "SuspendedInvoicesMode", CInt(value))
    End Sub

    Public Function GetShiftCloseDraftInvoiceMode() As ShiftClosePendingInvoiceMode
        EnsureAppSettingsFile()
        Return CType(GetNormalizedIntegerSetting("ShiftClose", "DraftInvoicesMode", 0, 0, 2), ShiftClosePendingInvoiceMode)
    End Function

    Public Sub SetShiftCloseDraftInvoiceMode(ByVal value As ShiftClosePendingInvoiceMode)
        EnsureAppSettingsFile()
        SetIntegerSetting("ShiftClose", "DraftInvoicesMode", CInt(value))
    End Sub

    Public Function GetShiftCloseDeletedInvoiceMode() As ShiftClosePendingInvoiceMode
        EnsureAppSettingsFile()
        Return CType(GetNormalizedIntegerSetting("ShiftClose", "DeletedInvoicesMode", 0, 0, 2), ShiftClosePendingInvoiceMode)
    End Function

    Public Sub SetShiftCloseDeletedInvoiceMode(ByVal value As ShiftClosePendingInvoiceMode)
        EnsureAppSettingsFile()
        SetIntegerSetting("ShiftClose", "DeletedInvoicesMode", CInt(value))
    End Sub

    ''' <summary>
    ''' Language code 0..2, default 2. HandleProductSearchKey returns at once for 2, and
    ''' TranslateProductSearchKey handles only 0 and 1.
    ''' </summary>
    Public Function GetProductSearchLanguage() As Integer
        EnsureAppSettingsFile()
        Return GetNormalizedIntegerSetting("ProductLookup", "SearchLanguage", 2, 0, 2)
    End Function

    ''' <summary>
    ''' Out-of-range input is stored as 2 rather than rejected.
    ''' </summary>
    Public Sub SetProductSearchLanguage(ByVal value As Integer)
        EnsureAppSettingsFile()
        SetIntegerSetting("ProductLookup", "SearchLanguage", If(value < 0 OrElse value > 2, 2, value))
    End Sub

    ''' <summary>
    ''' Limited to 0..1 with default 0. ProductDisplayNameSql and PickProductDisplayName switch to
    ''' the Arabic name only when this is 1.
    ''' </summary>
    Public Function GetItemNameDisplayLanguage() As Integer
        EnsureAppSettingsFile()
        Return GetNormalizedIntegerSetting("ProductLookup", "ItemNameDisplayLanguage", 0, 0, 1)
    End Function

    Public Sub SetItemNameDisplayLanguage(ByVal value As Integer)
        EnsureAppSettingsFile()
        SetIntegerSetting("ProductLookup", "ItemNameDisplayLanguage", If(value = 1, 1, 0))
    End Sub

    ''' <summary>
    ''' Returns a SQL expression for use inside a SELECT, not a value; the alias is concatenated as
    ''' given. With alias "p" and display language 1 it yields
    ''' RTRIM(COALESCE(NULLIF(LTRIM(RTRIM(p.product_name_ar)), N''), p.ProductName)), which falls
    ''' back to the English name when the Arabic one is NULL or only whitespace. Otherwise it yields
    ''' RTRIM(p.ProductName). The setting is read from the file on each call.
    ''' </summary>
    Public Function ProductDisplayNameSql(ByVal tableAlias As String) As String
        Dim alias_ As String = If(tableAlias Is Nothing, "", tableAlias) & "."
        If GetItemNameDisplayLanguage() = 1 Then
            Return "RTRIM(COALESCE(NULLIF(LTRIM(RTRIM(" & alias_ & "product_name_ar)), N''), " & alias_ & "ProductName))"
        End If
        Return "RTRIM(" & alias_ & "ProductName)"
    End Function

    ''' <summary>
    ''' In-memory counterpart of ProductDisplayNameSql. Null inputs become empty and both names are
    ''' trimmed. The Arabic name is used only when language 1 is set and the name is non-blank, so
    ''' ("Milk ", "") returns "Milk".
    ''' </summary>
    Public Function PickProductDisplayName(ByVal nameEn As String, ByVal nameAr As String) As String
        Dim en As String = If(nameEn, "").Trim()
        Dim ar As String = If(nameAr, "").Trim()
        If GetItemNameDisplayLanguage() = 1 AndAlso ar <> "" Then Return ar
        Return en
    End Function

    ''' <summary>
    ''' Column header text for the given code: 1 gets the Arabic-name header and any other value the
    ''' English-name header. Unlike the two methods above, it takes the language from the argument
    ''' rather than from the file.
    ''' </summary>
    Public Function ProductDisplayNameHeader(ByVal language As Integer) As String
        Return If(language = 1, "اسم الصنف العربي", "اسم الصنف الإنجليزي")
    End Function

    ''' <summary>
    ''' Win32 import that fills a 256-byte array with the calling thread's key states.
    ''' HandleProductSearchKey passes that array on, so ToUnicodeEx sees modifier states such as
    ''' Shift.
    ''' </summary>
    <Runtime.InteropServices.DllImport("user32.dll")>
    Private Function GetKeyboardState(ByVal keyState As Byte()) As Boolean
    End Function

    ''' <summary>
    ''' Unicode variant, so the StringBuilder receives UTF-16 characters. The return value is the
    ''' number of characters written, zero when the key produces none, and negative for a dead key.
    ''' </summary>
    <Runtime.InteropServices.DllImport("user32.dll", CharSet:=Runtime.InteropServices.CharSet.Unicode)>
    Private Function ToUnicodeEx(ByVal virtualKey As UInteger, ByVal scanCode As UInteger, ByVal keyState As Byte(), ByVal buffer As Text.StringBuilder, ByVal bufferSize As Integer, ByVal flags As UInteger, ByVal keyboardLayout As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' Converts a keypress (any keyboard layout) to its character in the search language,
    ''' independent of the active Windows input language. The physical key is translated via
    ''' the Windows-installed layout for the search language, so layout switching during typing
    ''' cannot break matching.
    ''' </summary>
    Public Function TranslateProductSearchKey(ByVal virtualKey As Integer, ByVal keyState As Byte(), ByVal mode As Integer) As String
        ' Mode 2 and any other value return Nothing, which the caller takes as "leave the key
        ' untouched".
        If mode <> 0 AndAlso mode <> 1 Then Return Nothing

        Dim targetCulture As String = If(mode = 0, "en", "ar")
        ' Uses the first installed input language whose two-letter ISO code matches and returns
        ' from inside the loop whatever the outcome, so later matching layouts are never tried. If
        ' no layout for the language is installed, the method ends with Nothing.
        For Each lang As InputLanguage In InputLanguage.InstalledInputLanguages
            If lang.Culture.TwoLetterISOLanguageName <> targetCulture Then Continue For

            Dim buffer As New Text.StringBuilder(16)
            ' Scan code 0 leaves the virtual key and keyState as the inputs that decide the
            ' translation in the chosen layout.
            Dim count As Integer = ToUnicodeEx(CUInt(virtualKey), 0UI, keyState, buffer, buffer.Capacity, 4UI, lang.Handle)
            ' A zero or negative count, meaning no text or a dead key, returns Nothing so the
            ' caller lets the key through.
            If count <= 0 Then Return Nothing

            ' Math.Min keeps the substring within what the builder holds. A result containing any
            ' control character is rejected as a whole rather than inserted.
            Dim result As String = buffer.ToString(0, Math.Min(count, buffer.Length))
            For Each ch As Char In result
                If Char.IsControl(ch) Then Return Nothing
            Next
            Return result
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Meant for a KeyDown handler: when it inserts text it sets SuppressKeyPress, so the original
    ''' character never reaches the box. It does nothing for mode 2, for events already handled or
    ''' suppressed, for Ctrl or Alt chords, and for read-only boxes, so default handling runs.
    ''' </summary>
    Public Sub HandleProductSearchKey(ByVal textBox As TextBox, ByVal e As KeyEventArgs, ByVal mode As Integer)
        If mode = 2 OrElse e.Handled OrElse e.SuppressKeyPress OrElse e.Control OrElse e.Alt OrElse textBox.ReadOnly Then Exit Sub

        Dim key As Integer = e.KeyValue
        ' Only key codes from '0' to 'Z', the two listed numeric ranges and Space count as
        ' printable. Any other key returns before the keyboard state is read.
        Dim isPrintable As Boolean = (key >= AscW("0"c) AndAlso key <= AscW("Z"c)) OrElse
                                     (key >= 96 AndAlso key <= 111) OrElse
                                     (key >= 186 AndAlso key <= 226) OrElse key = AscW(" "c)
        If Not isPrintable Then Exit Sub

        Dim keyState As Byte() = New Byte(255) {}
        ' If the keyboard state cannot be read, the key is left to default handling rather than
        ' inserted untranslated.
        If Not GetKeyboardState(keyState) Then Exit Sub

        Dim translatedCharacter As String = TranslateProductSearchKey(key, keyState, mode)
        If String.IsNullOrEmpty(translatedCharacter) Then Exit Sub

        ' Both flags are set before insertion, so the original keypress is swallowed even when
        ' MaxLength leaves no room and nothing is inserted.
        e.SuppressKeyPress = True
        e.Handled = True

        If textBox.MaxLength > 0 Then
            ' The current selection counts as free room because SelectedText replaces it.
            ' MaxLength 10, TextLength 10 and 2 selected characters leave room for 2; a full box
            ' with no selection leaves 0. A MaxLength of 0 skips the check.
            Dim remainingCharacters As Integer = Math.Max(0, textBox.MaxLength - textBox.TextLength + textBox.SelectionLength)
            If translatedCharacter.Length > remainingCharacters Then
                translatedCharacter = translatedCharacter.Substring(0, remainingCharacters)
            End If
        End If

        If translatedCharacter.Length > 0 Then textBox.SelectedText = translatedCharacter
    End Sub

    ''' <summary>
    ''' Filter code 0..2 cast to the enum. Purchase, sales and product-screen lookups each keep
    ''' their own key; sales defaults to 1 and the other two to 0.
    ''' </summary>
    Public Function GetPurchaseLookupDefaultStockFilter() As ProductLookupDefaultStockFilterOption
        EnsureAppSettingsFile()
        Return CType(GetNormalizedIntegerSetting("ProductLookup", "PurchaseStockFilter", 0, 0, 2), ProductLookupDefaultStockFilterOption)
    End Function

    ''' <summary>
    ''' These three flags do not call EnsureAppSettingsFile themselves; GetSettingValue reaches it
    ''' through ReadSettingsFile, so the file is still created or merged first. None of the keys is
    ''' in the template, so the first read writes its default.
    ''' </summary>
    Public Function GetPurchaseLookupShowHasStock() As Boolean
        Return GetPersistedBooleanSetting("ProductLookup", "PurchaseShowHasStock", True)
    End Function

    Public Function GetPurchaseLookupShowZeroStock() As Boolean
        Return GetPersistedBooleanSetting("ProductLookup", "PurchaseShowZeroStock", True)
    End Function

    Public Function GetPurchaseLookupShowNoMovement() As Boolean
        Return GetPersistedBooleanSetting("ProductLookup", "PurchaseShowNoMovement", False)
    End Function

    ''' <summary>
    ''' Three independent writes, each re-reading and rewriting the whole file.
    ''' </summary>
    Public Sub SetPurchaseLookupStockFilters(ByVal showHasStock As Boolean, ByVal showZeroStock As Boolean, ByVal showNoMovement As Boolean)
        SetBooleanSetting("ProductLookup", "PurchaseShowHasStock", showHasStock)
        SetBooleanSetting("ProductLookup", "PurchaseShowZeroStock", showZeroStock)
        SetBooleanSetting("ProductLookup", "PurchaseShowNoMovement", showNoMovement)
    End Sub

    Public Function GetSalesLookupDefaultStockFilter() As ProductLookupDefaultStockFilterOption
        EnsureAppSettingsFile()
        Return CType(GetNormalizedIntegerSetting("ProductLookup", "SalesStockFilter", 1, 0, 2), ProductLookupDefaultStockFilterOption)
    End Function

    Public Function GetSalesLookupKeepOpenAfterSelection() As Boolean
        EnsureAppSettingsFile()
        Return GetNormalizedIntegerSetting("ProductLookup", "SalesKeepOpenAfterSelection", 0, 0, 1) = 1
    End Function

    Public Function GetPurchaseLookupKeepOpenAfterSelection() As Boolean
        EnsureAppSettingsFile()
        Return GetNormalizedIntegerSetting("ProductLookup", "PurchaseKeepOpenAfterSelection", 0, 0, 1) = 1
    End Function

    Public Function GetProductScreenLookupDefaultStockFilter() As ProductLookupDefaultStockFilterOption
        EnsureAppSettingsFile()
        Return CType(GetNormalizedIntegerSetting("ProductLookup", "ProductScreenStockFilter", 0, 0, 2), ProductLookupDefaultStockFilterOption)
    End Function

    Public Function GetProductDefaultExpiryTrackingEnabled() As Boolean
        EnsureAppSettingsFile()
        Return GetPersistedBooleanSetting("Product", "DefaultHasExpiryTracking", True)
    End Function

    Public Function GetProductAutoGenerateInternationalBarcodeEnabled() As Boolean
        EnsureAppSettingsFile()
        Return GetPersistedBooleanSetting("Product", "AutoGenerateInternationalBarcode", True)
    End Function

    Public Function GetProductBarcodeScannerEnterSavesEnabled() As Boolean
        EnsureAppSettingsFile()
        Return GetPersistedBooleanSetting("Product", "BarcodeScannerEnterSaves", False)
    End Function

    ''' <summary>
    ''' Finance ids are read without range checks; 0 is both the template value and the fallback for
    ''' unparseable text.
    ''' </summary>
    Public Function GetDefaultPosPointId() As Integer
        EnsureAppSettingsFile()
        Return GetIntegerSetting("Finance", "DefaultPosPointId", 0)
    End Function

    Public Function GetDefaultSafeId() As Integer
        EnsureAppSettingsFile()
        Return GetIntegerSetting("Finance", "DefaultSafeId", 0)
    End Function

    Public Function GetDefaultBankId() As Integer
        EnsureAppSettingsFile()
        Return GetIntegerSetting("Finance", "DefaultBankId", 0)
    End Function

    ''' <summary>
    ''' Values outside 0..2 read as 0 and are left in the file; SetShiftClosePrintMode clamps the
    ''' same way before writing.
    ''' </summary>
    Public Function GetShiftClosePrintMode() As Integer
        EnsureAppSettingsFile()
        Dim rawValue As Integer = GetIntegerSetting("Shift", "ShiftClosePrintMode", 0)
        If rawValue < 0 OrElse rawValue > 2 Then Return 0
        Return rawValue
    End Function

    Public Function GetShiftClosePrinterName() As String
        EnsureAppSettingsFile()
        Return GetSettingValue("Shift", "ShiftClosePrinterName", "").Trim()
    End Function

    Public Function GetLoginPosPointSelectionMode() As LoginPosPointSelectionMode
        EnsureAppSettingsFile()
        ' Clamped to 0..2 before the enum cast, with the bad value left in the file.
        Dim rawValue As Integer = GetIntegerSetting("Shift", "LoginPosPointSelectionMode", 0)
        If rawValue < 0 OrElse rawValue > 2 Then rawValue = 0
        Return CType(rawValue, LoginPosPointSelectionMode)
    End Function

    ''' <summary>
    ''' Reads the HighlightNoStockV3 key with default False. The template seeds HighlightNoStock, a
    ''' different key, so on a fresh file this read writes HighlightNoStockV3=0.
    ''' </summary>
    Public Function GetShortageNotebookHighlightNoStockEnabled() As Boolean
        EnsureAppSettingsFile()
        Return GetPersistedBooleanSetting("ShortageNotebook", "HighlightNoStockV3", False)
    End Function

    Public Function GetShortageNotebookHighlightReorderEnabled() As Boolean
        EnsureAppSettingsFile()
        Return GetPersistedBooleanSetting("ShortageNotebook", "HighlightReorder", True)
    End Function

    Public Function GetShortageNotebookHighlightManualEnabled() As Boolean
        EnsureAppSettingsFile()
        Return GetPersistedBooleanSetting("ShortageNotebook", "HighlightManual", True)
    End Function

    Public Function GetShortageNotebookHighlightCombinedEnabled() As Boolean
        EnsureAppSettingsFile()
        Return GetPersistedBooleanSetting("ShortageNotebook", "HighlightCombined", True)
    End Function

    Public Function IsServiceProductSalesReturnAllowed() As Boolean
        EnsureAppSettingsFile()
        Return GetPersistedBooleanSetting("SalesReturn", "AllowServiceProductReturn", False)
    End Function

    Public Function GetPeriodicInventoryRecentAuditAlertDays() As Integer
        EnsureAppSettingsFile()
        Return GetNormalizedIntegerSetting("PeriodicInventory", "RecentAuditAlertDays", 30, 1, 365)
    End Function

    ''' <summary>
    ''' Returns True without reading the file; the [License] CheckOnStartup key that the template
    ''' writes is not consulted here.
    ''' </summary>
    Public Function IsLicenseStartupCheckEnabled() As Boolean
        Return True
    End Function

    Public Function GetPurchaseRecordShowSerialEnabled() As Boolean
        EnsureAppSettingsFile()
        Return GetPersistedBooleanSetting("ModernScreen", "PurchaseRecordShowSerial", False)
    End Function

    Public Function GetPurchaseRecordShowRemarksEnabled() As Boolean
        EnsureAppSettingsFile()
        Return GetPersistedBooleanSetting("ModernScreen", "PurchaseRecordShowRemarks", False)
    End Function

    Public Function GetAutoBackupEnabled() As Boolean
        EnsureAppSettingsFile()
        Return GetPersistedBooleanSetting("AutoBackup", "Enabled", False)
    End Function

    ''' <summary>
    ''' Schedule code 0..1. CalculateAutoBackupNextRun treats AutoBackupScheduleMode.DailyTime
    ''' specially and any other value as interval mode.
    ''' </summary>
    Public Function GetAutoBackupScheduleMode() As AutoBackupScheduleMode
        EnsureAppSettingsFile()
        Return CType(GetNormalizedIntegerSetting("AutoBackup", "ScheduleMode", 0, 0, 1), AutoBackupScheduleMode)
    End Function

    ''' <summary>
    ''' Interval limited to 1..720 hours with default 6; invalid values are replaced in the file.
    ''' </summary>
    Public Function GetAutoBackupIntervalHours() As Integer
        EnsureAppSettingsFile()
        Return GetNormalizedIntegerSetting("AutoBackup", "IntervalHours", 6, 1, 720)
    End Function

    ''' <summary>
    ''' Normalizes the stored text and writes it back on each call, even when unchanged, so each
    ''' call rewrites the file. "7:05" or "7:05 AM" is stored as "07:05", and unparseable text
    ''' becomes "02:00". If the final exact parse still fails, 02:00 is returned.
    ''' </summary>
    Public Function GetAutoBackupDailyTime() As TimeSpan
        EnsureAppSettingsFile()
        Dim normalizedText As String = NormalizeAutoBackupDailyTimeText(GetSettingValue("AutoBackup", "DailyTime", "02:00"))
        If normalizedText = "" Then normalizedText = "02:00"
        SetSettingValue("AutoBackup", "DailyTime", normalizedText)

        Dim parsedTime As Date
        If Date.TryParseExact(normalizedText, {"HH:mm", "H:mm"}, CultureInfo.InvariantCulture, DateTimeStyles.None, parsedTime) Then
            Return parsedTime.TimeOfDay
        End If

        Return New TimeSpan(2, 0, 0)
    End Function

    ''' <summary>
    ''' A blank folder is replaced by Backups under the user's Documents folder (the same path the
    ''' template writes) and saved, so the returned path is never blank. The folder itself is not
    ''' created here.
    ''' </summary>
    Public Function GetAutoBackupFolder() As String
        EnsureAppSettingsFile()
        Dim rawValue As String = GetSettingValue("AutoBackup", "FolderPath", "").Trim()
        If rawValue <> "" Then Return rawValue

        Dim defaultFolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "TorreVel", "Backups")
        SetSettingValue("AutoBackup", "FolderPath", defaultFolder)
        Return defaultFolder
    End Function

    Public Function GetAutoBackupLastRunAt() As Date?
        EnsureAppSettingsFile()
        Return GetNullableDateTimeSetting("AutoBackup", "LastRunAt")
    End Function

    Public Function GetAutoBackupNextRunAt() As Date?
        EnsureAppSettingsFile()
        Return GetNullableDateTimeSetting("AutoBackup", "NextRunAt")
    End Function

    Public Function GetAutoBackupLastFilePath() As String
        EnsureAppSettingsFile()
        Return GetSettingValue("AutoBackup", "LastFilePath", "").Trim()
    End Function

    ''' <summary>
    ''' Daily mode uses the configured time on the reference day with seconds dropped, or the next
    ''' day when that moment is not after referenceTime. With DailyTime 02:00, reference 01:30 gives
    ''' 02:00 the same day, while 02:00 or 03:00 give 02:00 the next day. Interval mode adds
    ''' IntervalHours, so 6 hours after 03:15 is 09:15. Both branches return a value despite the
    ''' nullable type, and daily mode also rewrites DailyTime.
    ''' </summary>
    Public Function CalculateAutoBackupNextRun(ByVal referenceTime As Date) As Date?
        EnsureAppSettingsFile()

        Select Case GetAutoBackupScheduleMode()
            Case AutoBackupScheduleMode.DailyTime
                Dim dailyTime As TimeSpan = GetAutoBackupDailyTime()
                Dim nextDailyRun As New Date(referenceTime.Year, referenceTime.Month, referenceTime.Day, dailyTime.Hours, dailyTime.Minutes, 0)
                If nextDailyRun <= referenceTime Then nextDailyRun = nextDailyRun.AddDays(1)
                Return nextDailyRun
            Case Else
                Dim intervalHours As Integer = GetAutoBackupIntervalHours()
                If intervalHours <= 0 Then intervalHours = 6
                Return referenceTime.AddHours(intervalHours)
        End Select
    End Function

    ''' <summary>
    ''' No range check here: any id, negatives included, is stored.
    ''' </summary>
    Public Sub SetDefaultPosPointId(ByVal value As Integer)
        EnsureAppSettingsFile()
        SetIntegerSetting("Finance", "DefaultPosPointId", value)
    End Sub

    Public Sub SetDefaultSafeId(ByVal value As Integer)
        EnsureAppSettingsFile()
        SetIntegerSetting("Finance", "DefaultSafeId", value)
    End Sub

    Public Sub SetDefaultBankId(ByVal value As Integer)
        EnsureAppSettingsFile()
        SetIntegerSetting("Finance", "DefaultBankId", value)
    End Sub

    ''' <summary>
    ''' A negative charge is stored as 0, written with the invariant culture so the decimal
    ''' separator is '.'.
    ''' </summary>
    Public Sub SetDefaultHomeDeliveryCharge(ByVal value As Decimal)
        EnsureAppSettingsFile()
        SetDecimalSetting("Sales", "DefaultHomeDeliveryCharge", Math.Max(CDec(0), value))
    End Sub

    Public Sub SetUseCustomerAreaDeliveryCharge(ByVal value As Boolean)
        EnsureAppSettingsFile()
        SetBooleanSetting("Sales", "UseCustomerAreaDeliveryCharge", value)
    End Sub

    ''' <summary>
    ''' Out-of-range values are saved as 0 rather than rejected, matching how the getter reads them.
    ''' </summary>
    Public Sub SetShiftClosePrintMode(ByVal value As Integer)
        EnsureAppSettingsFile()
        If value < 0 OrElse value > 2 Then value = 0
        SetIntegerSetting("Shift", "ShiftClosePrintMode", value)
    End Sub

    Public Sub SetShiftClosePrinterName(ByVal value As String)
        EnsureAppSettingsFile()
        SetSettingValue("Shift", "ShiftClosePrinterName", If(value, "").Trim())
    End Sub

    Public Sub SetLoginPosPointSelectionMode(ByVal value As Integer)
        EnsureAppSettingsFile()
        If value < 0 OrElse value > 2 Then value = 0
        SetIntegerSetting("Shift", "LoginPosPointSelectionMode", value)
    End Sub

    Public Sub SetShortageNotebookHighlightNoStockEnabled(ByVal value As Boolean)
        EnsureAppSettingsFile()
        SetBooleanSetting("ShortageNotebook", "HighlightNoStockV3", value)
    End Sub

    Public Sub SetShortageNotebookHighlightReorderEnabled(ByVal value As Boolean)
        EnsureAppSettingsFile()
        SetBooleanSetting("ShortageNotebook", "HighlightReorder", value)
    End Sub

    Public Sub SetShortageNotebookHighlightManualEnabled(ByVal value As Boolean)
        EnsureAppSettingsFile()
        SetBooleanSetting("ShortageNotebook", "HighlightManual", value)
    End Sub

    Public Sub SetShortageNotebookHighlightCombinedEnabled(ByVal value As Boolean)
        EnsureAppSettingsFile()
        SetBooleanSetting("ShortageNotebook", "HighlightCombined", value)
    End Sub

    Public Sub SetServiceProductSalesReturnAllowed(ByVal value As Boolean)
        EnsureAppSettingsFile()
        SetBooleanSetting("SalesReturn", "AllowServiceProductReturn", value)
    End Sub

    ''' <summary>
    ''' Clamps to 1..365 instead of resetting to the default, so 0 saves 1 and 400 saves 365. The
    ''' getter would otherwise have replaced such values with 30.
    ''' </summary>
    Public Sub SetPeriodicInventoryRecentAuditAlertDays(ByVal value As Integer)
        EnsureAppSettingsFile()
        If value < 1 Then
            value = 1
        ElseIf value > 365 Then
            value = 365
        End If
        SetIntegerSetting("PeriodicInventory", "RecentAuditAlertDays", value)
    End Sub

    Public Sub SetProductBarcodeScannerEnterSavesEnabled(ByVal value As Boolean)
        EnsureAppSettingsFile()
        SetBooleanSetting("Product", "BarcodeScannerEnterSaves", value)
    End Sub

    Public Sub SetPurchaseRecordShowSerialEnabled(ByVal value As Boolean)
        EnsureAppSettingsFile()
        SetBooleanSetting("ModernScreen", "PurchaseRecordShowSerial", value)
    End Sub

    Public Sub SetPurchaseRecordShowRemarksEnabled(ByVal value As Boolean)
        EnsureAppSettingsFile()
        SetBooleanSetting("ModernScreen", "PurchaseRecordShowRemarks", value)
    End Sub

    Public Sub SetPurchaseCurrentExpiryModeEnabled(ByVal value As Boolean)
        EnsureAppSettingsFile()
        SetBooleanSetting("Purchase", "UseCurrentMonthExpiryForNewItem", value)
    End Sub

    Public Sub SetPurchaseDefaultExpiryMonthsEnabled(ByVal value As Boolean)
        EnsureAppSettingsFile()
        SetBooleanSetting("Purchase", "ApplyDefaultExpiryMonthsOnFinalize", value)
    End Sub

    Public Sub SetAutoBackupEnabled(ByVal value As Boolean)
        EnsureAppSettingsFile()
        SetBooleanSetting("AutoBackup", "Enabled", value)
    End Sub

    Public Sub SetAutoBackupScheduleMode(ByVal value As AutoBackupScheduleMode)
        EnsureAppSettingsFile()
        SetIntegerSetting("AutoBackup", "ScheduleMode", CInt(value))
    End Sub

    ''' <summary>
    ''' Clamped to 1..720 before saving, so a value saved here is never replaced by the getter's
    ''' default 6.
    ''' </summary>
    Public Sub SetAutoBackupIntervalHours(ByVal value As Integer)
        EnsureAppSettingsFile()
        If value < 1 Then
            value = 1
        ElseIf value > 720 Then
            value = 720
        End If
        SetIntegerSetting("AutoBackup", "IntervalHours", value)
    End Sub

    ''' <summary>
    ''' Keeps only the hour and minute in 24-hour invariant form, so 14:30:59 on any day saves
    ''' "14:30".
    ''' </summary>
    Public Sub SetAutoBackupDailyTime(ByVal value As Date)
        EnsureAppSettingsFile()
        SetSettingValue("AutoBackup", "DailyTime", value.ToString("HH:mm", CultureInfo.InvariantCulture))
    End Sub

    Public Function GetAutoBackupKeepCount() As Integer
        EnsureAppSettingsFile()
        Return GetNormalizedIntegerSetting("AutoBackup", "KeepCount", 0, 0, 999)
    End Function

    ''' <summary>
    ''' Clamped to 0..999, the same range the getter enforces.
    ''' </summary>
    Public Sub SetAutoBackupKeepCount(ByVal value As Integer)
        EnsureAppSettingsFile()
        SetIntegerSetting("AutoBackup", "KeepCount", Math.Max(0, Math.Min(999, value)))
    End Sub

    Public Sub SetAutoBackupFolder(ByVal value As String)
        EnsureAppSettingsFile()
        SetSettingValue("AutoBackup", "FolderPath", If(value, "").Trim())
    End Sub

    ''' <summary>
    ''' Nothing is saved as an empty value, which GetNullableDateTimeSetting reads back as Nothing.
    ''' </summary>
    Public Sub SetAutoBackupLastRunAt(ByVal value As Date?)
        EnsureAppSettingsFile()
        SetNullableDateTimeSetting("AutoBackup", "LastRunAt", value)
    End Sub

    Public Sub SetAutoBackupNextRunAt(ByVal value As Date?)
        EnsureAppSettingsFile()
        SetNullableDateTimeSetting("AutoBackup", "NextRunAt", value)
    End Sub

    Public Sub SetAutoBackupLastFilePath(ByVal value As String)
        EnsureAppSettingsFile()
        SetSettingValue("AutoBackup", "LastFilePath", If(value, "").Trim())
    End Sub

    ''' <summary>
    ''' Trims the section and key names, re-parses the whole file and returns the value as stored;
    ''' ParseSettingsLines has already trimmed it. Both names are matched case-insensitively. Any
    ''' exception, such as a locked or unreadable file, is swallowed and the default returned, so
    ''' callers cannot tell a read failure from a missing key.
    ''' </summary>
    Public Function GetSettingValue(ByVal sectionName As String, ByVal keyName As String, ByVal defaultValue As String) As String
        Try
            Dim settings As Dictionary(Of String, Dictionary(Of String, String)) = ReadSettingsFile()
            Dim normalizedSectionName As String = If(sectionName, "").Trim()
            Dim normalizedKeyName As String = If(keyName, "").Trim()
            If settings.ContainsKey(normalizedSectionName) AndAlso settings(normalizedSectionName).ContainsKey(normalizedKeyName) Then
                Return settings(normalizedSectionName)(normalizedKeyName)
            End If
        Catch
        End Try

        Return defaultValue
    End Function

    ''' <summary>
    ''' Accepts 1/true/yes/y/on and 0/false/no/n/off in any case after trimming; anything else,
    ''' including blank, returns defaultValue. For a missing key GetSettingValue returns "True" or
    ''' "False", which the same table maps back to defaultValue.
    ''' </summary>
    Public Function GetBooleanSetting(ByVal sectionName As String, ByVal keyName As String, ByVal defaultValue As Boolean) As Boolean
        Dim rawValue As String = GetSettingValue(sectionName, keyName, If(defaultValue, "True", "False")).Trim().ToLowerInvariant()

        Select Case rawValue
            Case "1", "true", "yes", "y", "on"
                Return True
            Case "0", "false", "no", "n", "off"
                Return False
            Case Else
                Return defaultValue
        End Select
    End Function

    ''' <summary>
    ''' Parses with the current culture's integer rules. For a missing key the default's own text is
    ''' parsed back; unparseable text returns the default. Nothing is written back.
    ''' </summary>
    Public Function GetIntegerSetting(ByVal sectionName As String, ByVal keyName As String, ByVal defaultValue As Integer) As Integer
        Dim rawValue As String = GetSettingValue(sectionName, keyName, defaultValue.ToString()).Trim()
        Dim result As Integer
        If Integer.TryParse(rawValue, result) Then Return result
        Return defaultValue
    End Function

    ''' <summary>
    ''' Tries the invariant culture with NumberStyles.Any first, so "12.50" reads as 12.5 under any
    ''' UI culture, then the current culture. The setters write invariant text. Unparseable text
    ''' returns the default without rewriting.
    ''' </summary>
    Public Function GetDecimalSetting(ByVal sectionName As String, ByVal keyName As String, ByVal defaultValue As Decimal) As Decimal
        Dim rawValue As String = GetSettingValue(sectionName, keyName, defaultValue.ToString(CultureInfo.InvariantCulture)).Trim()
        Dim result As Decimal
        If Decimal.TryParse(rawValue, NumberStyles.Any, CultureInfo.InvariantCulture, result) Then
            Return result
        End If
        If Decimal.TryParse(rawValue, result) Then Return result
        Return defaultValue
    End Function

    ''' <summary>
    ''' Same two-step parse as GetDecimalSetting, for Double.
    ''' </summary>
    Public Function GetDoubleSetting(ByVal sectionName As String, ByVal keyName As String, ByVal defaultValue As Double) As Double
        Dim rawValue As String = GetSettingValue(sectionName, keyName, defaultValue.ToString(CultureInfo.InvariantCulture)).Trim()
        Dim result As Double
        If Double.TryParse(rawValue, NumberStyles.Any, CultureInfo.InvariantCulture, result) Then
            Return result
        End If
        If Double.TryParse(rawValue, result) Then Return result
        Return defaultValue
    End Function

    ''' <summary>
    ''' Tries five exact formats in the invariant culture, then a free-form current-culture parse.
    ''' SetDateSetting writes yyyy-MM-dd, the first format tried. Because dd/MM/yyyy is tried before
    ''' MM/dd/yyyy, a slash date valid in both orders is read day first.
    ''' </summary>
    Public Function GetDateSetting(ByVal sectionName As String, ByVal keyName As String, ByVal defaultValue As DateTime) As DateTime
        Dim rawValue As String = GetSettingValue(sectionName, keyName, defaultValue.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)).Trim()
        Dim result As DateTime
        If DateTime.TryParseExact(rawValue,
                                  New String() {"yyyy-MM-dd", "yyyy/MM/dd", "dd/MM/yyyy", "MM/dd/yyyy", "yyyy-MM-dd HH:mm:ss"},
                                  CultureInfo.InvariantCulture,
                                  DateTimeStyles.None,
                                  result) Then
            Return result
        End If
        If DateTime.TryParse(rawValue, result) Then Return result
        Return defaultValue
    End Function

    ''' <summary>
    ''' Returns 24-hour "HH:mm" text or an empty string. Exact invariant patterns are tried first,
    ''' so "7:05 PM" becomes "19:05"; then comes a current-culture free parse. The date part of any
    ''' parsed value is dropped. Blank or unparseable input returns empty, which
    ''' GetAutoBackupDailyTime replaces with 02:00.
    ''' </summary>
    Private Function NormalizeAutoBackupDailyTimeText(ByVal value As String) As String
        Dim rawValue As String = If(value, "").Trim()
        If rawValue = "" Then Return ""

        Dim parsedTime As Date
        If Date.TryParseExact(rawValue, {"HH:mm", "H:mm", "hh:mm tt", "h:mm tt"}, CultureInfo.InvariantCulture, DateTimeStyles.None, parsedTime) Then
            Return parsedTime.ToString("HH:mm", CultureInfo.InvariantCulture)
        End If
        If Date.TryParse(rawValue, CultureInfo.CurrentCulture, DateTimeStyles.None, parsedTime) Then
            Return parsedTime.ToString("HH:mm", CultureInfo.InvariantCulture)
        End If

        Return ""
    End Function

    ''' <summary>
    ''' Blank means no value and returns Nothing. Exact invariant formats come first: the
    ''' space-separated form SetNullableDateTimeSetting writes, a T-separated form and round-trip
    ''' forms, with values lacking an offset taken as local time. A current-culture parse follows.
    ''' Unparseable text also returns Nothing and stays in the file.
    ''' </summary>
    Private Function GetNullableDateTimeSetting(ByVal sectionName As String, ByVal keyName As String) As Date?
        Dim rawValue As String = GetSettingValue(sectionName, keyName, "").Trim()
        If rawValue = "" Then Return Nothing

        Dim parsedValue As Date
        If Date.TryParseExact(rawValue,
                              {"yyyy-MM-dd HH:mm:ss", "yyyy-MM-ddTHH:mm:ss", "yyyy-MM-ddTHH:mm:ss.FFFFFFFK", "o"},
                              CultureInfo.InvariantCulture,
                              DateTimeStyles.AllowLeadingWhite Or DateTimeStyles.AllowTrailingWhite Or DateTimeStyles.AllowInnerWhite Or DateTimeStyles.AssumeLocal,
                              parsedValue) Then
            Return parsedValue
        End If

        If Date.TryParse(rawValue, CultureInfo.CurrentCulture, DateTimeStyles.AllowWhiteSpaces, parsedValue) Then
            Return parsedValue
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Reads an integer limited to minValue..maxValue and repairs the file: a blank or missing key,
    ''' or a parsed value outside the range, is overwritten with defaultValue. Unparseable text is
    ''' not repaired, because GetIntegerSetting returns defaultValue, which passes the check. So
    ''' "abc" with default 30 and range 0..3650 returns 30 and stays in the file. defaultValue
    ''' itself is not range-checked.
    ''' </summary>
    Private Function GetNormalizedIntegerSetting(ByVal sectionName As String,
                                                 ByVal keyName As String,
                                                 ByVal defaultValue As Integer,
                                                 ByVal minValue As Integer,
                                                 ByVal maxValue As Integer) As Integer
        Dim rawValue As String = GetSettingValue(sectionName, keyName, "").Trim()
        If rawValue = "" Then
            SetIntegerSetting(sectionName, keyName, defaultValue)
            Return defaultValue
        End If

        Dim value As Integer = GetIntegerSetting(sectionName, keyName, defaultValue)
        If value < minValue OrElse value > maxValue Then
            SetIntegerSetting(sectionName, keyName, defaultValue)
            Return defaultValue
        End If

        Return value
    End Function

    ''' <summary>
    ''' Writes defaultValue as 1 or 0 when the key is blank or missing, then parses through
    ''' GetBooleanSetting. Unrecognised text returns defaultValue but stays in the file.
    ''' </summary>
    Private Function GetPersistedBooleanSetting(ByVal sectionName As String,
                                                ByVal keyName As String,
                                                ByVal defaultValue As Boolean) As Boolean
        Dim rawValue As String = GetSettingValue(sectionName, keyName, "").Trim()
        If rawValue = "" Then
            SetBooleanSetting(sectionName, keyName, defaultValue)
            Return defaultValue
        End If

        Return GetBooleanSetting(sectionName, keyName, defaultValue)
    End Function

    ''' <summary>
    ''' Read-modify-write of one key. EnsureAppSettingsFile runs first; then, inside the lock, the
    ''' file is re-read, the key is set (a null value becomes empty) and the whole file is
    ''' rewritten. Comment lines are not carried over because WriteSettingsFile rebuilds the text
    ''' from the parsed dictionaries. Unlike reads, exceptions here are not caught.
    ''' </summary>
    Public Sub SetSettingValue(ByVal sectionName As String, ByVal keyName As String, ByVal value As String)
        EnsureAppSettingsFile()

        SyncLock _settingsLock
            Dim normalizedSectionName As String = If(sectionName, "").Trim()
            Dim normalizedKeyName As String = If(keyName, "").Trim()
            Dim settings As Dictionary(Of String, Dictionary(Of String, String)) = ReadSettingsFile()

            If Not settings.ContainsKey(normalizedSectionName) Then
                ' A new section gets the same case-insensitive key comparer as parsed ones.
                settings(normalizedSectionName) = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            End If

            settings(normalizedSectionName)(normalizedKeyName) = If(value, "")
            WriteSettingsFile(settings)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Booleans are always written as 1 or 0, which both GetBooleanSetting and the integer-based
    ''' flag readers understand.
    ''' </summary>
    Public Sub SetBooleanSetting(ByVal sectionName As String, ByVal keyName As String, ByVal value As Boolean)
        SetSettingValue(sectionName, keyName, If(value, "1", "0"))
    End Sub

    ''' <summary>
    ''' Uses the current culture's integer format, which GetIntegerSetting parses back with the same
    ''' culture.
    ''' </summary>
    Public Sub SetIntegerSetting(ByVal sectionName As String, ByVal keyName As String, ByVal value As Integer)
        SetSettingValue(sectionName, keyName, value.ToString())
    End Sub

    Public Sub SetDecimalSetting(ByVal sectionName As String, ByVal keyName As String, ByVal value As Decimal)
        SetSettingValue(sectionName, keyName, value.ToString(CultureInfo.InvariantCulture))
    End Sub

    Public Sub SetDoubleSetting(ByVal sectionName As String, ByVal keyName As String, ByVal value As Double)
        SetSettingValue(sectionName, keyName, value.ToString(CultureInfo.InvariantCulture))
    End Sub

    ''' <summary>
    ''' Stores only the date part; any time of day is lost.
    ''' </summary>
    Public Sub SetDateSetting(ByVal sectionName As String, ByVal keyName As String, ByVal value As Date)
        SetSettingValue(sectionName, keyName, value.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture))
    End Sub

    ''' <summary>
    ''' Stores seconds-precision invariant text or an empty value; fractions of a second are
    ''' dropped.
    ''' </summary>
    Private Sub SetNullableDateTimeSetting(ByVal sectionName As String, ByVal keyName As String, ByVal value As Date?)
        If value.HasValue Then
            SetSettingValue(sectionName, keyName, value.Value.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture))
            Return
        End If

        SetSettingValue(sectionName, keyName, "")
    End Sub

    ''' <summary>
    ''' Calls EnsureAppSettingsFile itself, so the file is created or merged before it is read. The
    ''' file is read whole on each call with no caching.
    ''' </summary>
    Private Function ReadSettingsFile() As Dictionary(Of String, Dictionary(Of String, String))
        EnsureAppSettingsFile()
        Return ParseSettingsLines(File.ReadAllLines(SettingsFilePath, Encoding.UTF8))
    End Function

    ''' <summary>
    ''' Lines are trimmed, and blank lines or lines starting with ; or # are skipped. [name] opens a
    ''' section. Other lines split at the first '=' into a trimmed key and value, so "Path = a=b"
    ''' gives key Path and value "a=b". Lines with no '=' or starting with it are ignored. Keys
    ''' before any header go into a section named "", a repeated key keeps its last value, and
    ''' repeated headers merge into one section.
    ''' </summary>
    Private Function ParseSettingsLines(ByVal lines As IEnumerable(Of String)) As Dictionary(Of String, Dictionary(Of String, String))
        Dim result As New Dictionary(Of String, Dictionary(Of String, String))(StringComparer.OrdinalIgnoreCase)
        Dim currentSection As String = ""

        For Each sourceLine As String In lines
            Dim line As String = sourceLine.Trim()

            If line = "" OrElse line.StartsWith(";") OrElse line.StartsWith("#") Then
                Continue For
            End If

            If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                currentSection = line.Substring(1, line.Length - 2).Trim()
                If Not result.ContainsKey(currentSection) Then
                    result(currentSection) = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                End If
                Continue For
            End If

            Dim separatorIndex As Integer = line.IndexOf("="c)
            If separatorIndex <= 0 Then Continue For

            Dim keyName As String = line.Substring(0, separatorIndex).Trim()
            Dim value As String = line.Substring(separatorIndex + 1).Trim()

            If Not result.ContainsKey(currentSection) Then
                result(currentSection) = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            End If

            result(currentSection)(keyName) = value
        Next

        Return result
    End Function

    ''' <summary>
    ''' Converts CRLF and lone CR to LF before splitting, so template text built with
    ''' StringBuilder.AppendLine parses the same way as lines read from disk.
    ''' </summary>
    Private Function ParseSettingsContent(ByVal content As String) As Dictionary(Of String, Dictionary(Of String, String))
        Dim normalized As String = If(content, "").Replace(vbCrLf, vbLf).Replace(vbCr, vbLf)
        Return ParseSettingsLines(normalized.Split(New String() {vbLf}, StringSplitOptions.None))
    End Function

    ''' <summary>
    ''' Adds template sections and keys missing from the file, with the template's values, and never
    ''' overwrites an existing value, even a blank one. The file is rewritten only when something
    ''' was added, which is also when its comment lines are dropped. Runs under _settingsLock,
    ''' called from EnsureAppSettingsFile.
    ''' </summary>
    Private Sub EnsureDefaultSettingsEntries(ByVal defaultConnectionString As String)
        Dim currentSettings As Dictionary(Of String, Dictionary(Of String, String)) = ParseSettingsLines(File.ReadAllLines(SettingsFilePath, Encoding.UTF8))
        Dim templateSettings As Dictionary(Of String, Dictionary(Of String, String)) = ParseSettingsContent(BuildDefaultSettingsContent(defaultConnectionString))
        Dim shouldWrite As Boolean = False

        For Each sectionPair As KeyValuePair(Of String, Dictionary(Of String, String)) In templateSettings
            If Not currentSettings.ContainsKey(sectionPair.Key) Then
                currentSettings(sectionPair.Key) = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                shouldWrite = True
            End If

            For Each itemPair As KeyValuePair(Of String, String) In sectionPair.Value
                If Not currentSettings(sectionPair.Key).ContainsKey(itemPair.Key) Then
                    currentSettings(sectionPair.Key)(itemPair.Key) = itemPair.Value
                    shouldWrite = True
                End If
            Next
        Next

        If shouldWrite Then WriteSettingsFile(currentSettings)
    End Sub

    ''' <summary>
    ''' Writes each section as a [name] header, its key=value lines and a blank line. The unnamed
    ''' section gets no header, so its keys are read back as top-level only if it is written first.
    ''' No comments are written.
    ''' </summary>
    Private Sub WriteSettingsFile(ByVal settings As Dictionary(Of String, Dictionary(Of String, String)))
        Dim builder As New StringBuilder()

        For Each sectionPair As KeyValuePair(Of String, Dictionary(Of String, String)) In settings
            If sectionPair.Key <> "" Then
                builder.AppendLine("[" & sectionPair.Key & "]")
            End If

            For Each itemPair As KeyValuePair(Of String, String) In sectionPair.Value
                builder.AppendLine(itemPair.Key & "=" & itemPair.Value)
            Next

            builder.AppendLine()
        Next

        File.WriteAllText(SettingsFilePath, builder.ToString(), Encoding.UTF8)
    End Sub

    ''' <summary>
    ''' Used both to create a new file and, through EnsureDefaultSettingsEntries, as the list of
    ''' keys merged into existing files, so a key added here appears in existing files on their next
    ''' access with the value given here. Its comment lines survive only in a newly created file.
    ''' defaultConnectionString is empty when no legacy source was found.
    ''' </summary>
    Private Function BuildDefaultSettingsContent(ByVal defaultConnectionString As String) As String
        Dim builder As New StringBuilder()
        ' Same backup folder as the fallback in GetAutoBackupFolder, built from the current user's
        ' Documents folder.
        Dim defaultBackupFolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "TorreVel", "Backups")

        builder.AppendLine("; App settings beside EXE")
        builder.AppendLine("; Edit only the value after =")
        builder.AppendLine()
        builder.AppendLine("[Database]")
        builder.AppendLine("ConnectionString=" & defaultConnectionString)
        builder.AppendLine()
        builder.AppendLine("[Purchase]")
        builder.AppendLine("; 1 = ask before updating product card")
        builder.AppendLine("; 2 = update invoice only without changing product card")
        builder.AppendLine("; 3 = update product card automatically without prompt")
        builder.AppendLine("ProductCardUpdateMode=1")
        builder.AppendLine("; 0 = do not auto-fill purchase invoice number")
        builder.AppendLine("; 1 = auto-fill purchase invoice number from the internal purchase id")
        builder.AppendLine("AutoFillInvoiceNo=1")
        builder.AppendLine("; 0 = disable searching by product name inside the purchase grid and make the name cell read-only")
        builder.AppendLine("; 1 = allow searching by product name inside the purchase grid")
        builder.AppendLine("EnableGridNameSearch=1")
        builder.AppendLine("; 0 = prevent editing selling price in the purchase screen")
        builder.AppendLine("; 1 = allow editing selling price in the purchase screen")
        builder.AppendLine("EnableSellingPriceEdit=1")
        builder.AppendLine("; 0 = new purchase item expiry defaults to 00/0000 for tracked-expiry items")
        builder.AppendLine("; 1 = new purchase item expiry defaults to the current month for tracked-expiry items")
        builder.AppendLine("UseCurrentMonthExpiryForNewItem=1")
        builder.AppendLine("; 0 = do not auto-apply the default expiry months value on final purchase save")
        builder.AppendLine("; 1 = auto-apply the default expiry months value on final purchase save")
        builder.AppendLine("ApplyDefaultExpiryMonthsOnFinalize=1")
        builder.AppendLine()
        builder.AppendLine("[Sales]")
        builder.AppendLine("; Product lookup in sales and purchases: 0 = starts with, 1 = contains")
        builder.AppendLine("ProductLookupSearchMode=1")
        builder.AppendLine("PosReceiptCopies=1")
        builder.AppendLine("InvoiceListReceiptCopies=1")
        builder.AppendLine("; 0 = cost floor (positive price), 1 = minimum 1, 2 = allow zero; negative prices are never allowed")
        builder.AppendLine("MinimumSellingPriceMode=0")
        builder.AppendLine("; 0 = no warning, 1 = confirm saving items with zero selling price")
        builder.AppendLine("WarnOnZeroSellingPrice=1")
        builder.AppendLine("; reserved for sales screen settings")
        builder.AppendLine("ProductCardUpdateMode=1")
        builder.AppendLine("; 0 = disable searching by product name inside the sales grid and make the name cell read-only")
        builder.AppendLine("; 1 = allow searching by product name inside the sales grid")
        builder.AppendLine("EnableGridNameSearch=1")
        builder.AppendLine("; 0 = prevent editing selling price in the sales screen")
        builder.AppendLine("; 1 = allow editing selling price in the sales screen")
        builder.AppendLine("EnableSellingPriceEdit=1")
        builder.AppendLine("; fallback delivery charge used when not reading from customer area")
        builder.AppendLine("DefaultHomeDeliveryCharge=0")
        builder.AppendLine("; 0 = use the fixed default delivery charge")
        builder.AppendLine("; 1 = use the linked customer area delivery charge when available")
        builder.AppendLine("UseCustomerAreaDeliveryCharge=0")
        builder.AppendLine()
        builder.AppendLine("[SalesReturn]")
        builder.AppendLine("; 0 = prevent returning service products in sales return")
        builder.AppendLine("; 1 = allow returning service products in sales return")
        builder.AppendLine("AllowServiceProductReturn=0")
        builder.AppendLine()
        builder.AppendLine("[PeriodicInventory]")
        builder.AppendLine("; number of days shown in the periodic inventory recent-audit alert")
        builder.AppendLine("RecentAuditAlertDays=30")
        builder.AppendLine()
        builder.AppendLine("[AutoBackup]")
        builder.AppendLine("; 0 = disable automatic backup")
        builder.AppendLine("; 1 = enable automatic backup while the program is running")
        builder.AppendLine("Enabled=0")
        builder.AppendLine("; 0 = run backup every number of hours")
        builder.AppendLine("; 1 = run backup once every day at a fixed time")
        builder.AppendLine("ScheduleMode=0")
        builder.AppendLine("IntervalHours=6")
        builder.AppendLine("DailyTime=02:00")
        builder.AppendLine("FolderPath=" & defaultBackupFolder)
        builder.AppendLine("LastRunAt=")
        builder.AppendLine("NextRunAt=")
        builder.AppendLine("LastFilePath=")
        builder.AppendLine()
        builder.AppendLine("[License]")
        builder.AppendLine("; Licensing checks are mandatory; this legacy setting cannot disable them.")
        builder.AppendLine("CheckOnStartup=1")
        builder.AppendLine()
        builder.AppendLine("[ProductLookup]")
        builder.AppendLine("; SearchLanguage: 0 = English, 1 = Arabic, 2 = current Windows language")
        builder.AppendLine("SearchLanguage=2")
        builder.AppendLine("; 0 = close after selecting an item; 1 = keep open until Esc or Cancel")
        builder.AppendLine("SalesKeepOpenAfterSelection=0")
        builder.AppendLine("PurchaseKeepOpenAfterSelection=0")
        builder.AppendLine("; 0 = show all products")
        builder.AppendLine("; 1 = show only products with stock")
        builder.AppendLine("; 2 = show only products without stock")
        builder.AppendLine("; default filter when product lookup opens from purchase")
        builder.AppendLine("PurchaseStockFilter=0")
        builder.AppendLine("; default filter when product lookup opens from sales")
        builder.AppendLine("SalesStockFilter=1")
        builder.AppendLine("; default filter when product lookup opens from the product screen")
        builder.AppendLine("ProductScreenStockFilter=0")
        builder.AppendLine()
        builder.AppendLine("[Product]")
        builder.AppendLine("; 0 = new product defaults to no expiry tracking")
        builder.AppendLine("; 1 = new product defaults to has expiry tracking")
        builder.AppendLine("DefaultHasExpiryTracking=1")
        builder.AppendLine("; 0 = do not auto-generate an international barcode when barcode is empty")
        builder.AppendLine("; 1 = auto-generate an EAN-13 international barcode when barcode is empty")
        builder.AppendLine("AutoGenerateInternationalBarcode=1")
        builder.AppendLine("; 0 = scanner Enter in the product barcode field moves to the next field without saving")
        builder.AppendLine("; 1 = scanner Enter in the product barcode field saves the product screen directly")
        builder.AppendLine("BarcodeScannerEnterSaves=0")
        builder.AppendLine()
        builder.AppendLine("[Screen]")
        builder.AppendLine("; reserved for general screen settings")
        builder.AppendLine("StartMaximized=0")
        builder.AppendLine("SecondScreenEnabled=0")
        builder.AppendLine()
        builder.AppendLine("[ModernScreen]")
        builder.AppendLine("; 0 = hide purchase invoice internal serial in purchase record grid")
        builder.AppendLine("; 1 = show purchase invoice internal serial in purchase record grid")
        builder.AppendLine("PurchaseRecordShowSerial=0")
        builder.AppendLine("; 0 = hide purchase invoice remarks in purchase record grid")
        builder.AppendLine("; 1 = show purchase invoice remarks in purchase record grid")
        builder.AppendLine("PurchaseRecordShowRemarks=0")
        builder.AppendLine()
        builder.AppendLine("[Finance]")
        builder.AppendLine("DefaultPosPointId=0")
        builder.AppendLine("DefaultSafeId=0")
        builder.AppendLine("DefaultBankId=0")
        builder.AppendLine()
        builder.AppendLine("[Shift]")
        builder.AppendLine("ShiftClosePrintMode=0")
        builder.AppendLine("ShiftClosePrinterName=")
        builder.AppendLine("; 0 = lock POS point selection in login when a related shift is open")
        builder.AppendLine("; 1 = always allow editing POS point selection in login")
        builder.AppendLine("; 2 = ask in login when a related shift is open")
        builder.AppendLine("LoginPosPointSelectionMode=0")
        builder.AppendLine()
        builder.AppendLine("[ShortageNotebook]")
        builder.AppendLine("; 0 = disable row color for items without stock")
        builder.AppendLine("; 1 = enable row color for items without stock")
        builder.AppendLine("HighlightNoStock=1")
        builder.AppendLine("; 0 = disable row color for items that reached reorder point")
        builder.AppendLine("; 1 = enable row color for items that reached reorder point")
        builder.AppendLine("HighlightReorder=1")
        builder.AppendLine("; 0 = disable row color for manually added notebook items")
        builder.AppendLine("; 1 = enable row color for manually added notebook items")
        builder.AppendLine("HighlightManual=1")
        builder.AppendLine("; 0 = disable row color for items with multiple reasons")
        builder.AppendLine("; 1 = enable row color for items with multiple reasons")
        builder.AppendLine("HighlightCombined=1")

        Return builder.ToString()
    End Function

    ''' <summary>
    ''' Legacy sources in priority order: SQLSettings.dat beside the executable, then
    ''' My.Settings.DBConnectionString; each is normalized and skipped when blank. Any exception
    ''' while reading either source ends the search and returns an empty string.
    ''' </summary>
    Private Function GetLegacyConnectionString() As String
        Try
            Dim legacySqlFilePath As String = Path.Combine(Application.StartupPath, "SQLSettings.dat")

            If File.Exists(legacySqlFilePath) Then
                Dim normalizedConnectionString As String = NormalizeConnectionStringSetting(File.ReadAllText(legacySqlFilePath))
                If normalizedConnectionString <> "" Then
                    Return normalizedConnectionString
                End If
            End If

            Dim settingsConnectionString As String = NormalizeConnectionStringSetting(If(My.Settings.DBConnectionString, ""))
            If settingsConnectionString <> "" Then
                Return settingsConnectionString
            End If
        Catch
        End Try

        Return ""
    End Function

    ''' <summary>
    ''' Returns "" for blank input. Otherwise the text is round-tripped through
    ''' SqlConnectionStringBuilder, which rewrites it with the builder's canonical keywords. Only if
    ''' that parse throws is a doubled "Data Source=" or "Server=" prefix removed and the parse
    ''' retried; if it fails again, the de-duplicated text is returned as is instead of throwing.
    ''' </summary>
    Public Function NormalizeConnectionStringSetting(ByVal rawConnectionString As String) As String
        Dim connectionString As String = If(rawConnectionString, "").Trim()
        If connectionString = "" Then Return ""

        Try
            Return New SqlConnectionStringBuilder(connectionString).ConnectionString
        Catch
        End Try

        connectionString = RemoveDuplicateConnectionStringPrefix(connectionString, "Data Source=")
        connectionString = RemoveDuplicateConnectionStringPrefix(connectionString, "Server=")

        Try
            Return New SqlConnectionStringBuilder(connectionString).ConnectionString
        Catch
            Return connectionString
        End Try
    End Function

    ''' <summary>
    ''' Removes one repeated copy of prefix at the start, matched case-insensitively.
    ''' "server=Server=host" becomes "Server=host", using the casing of the prefix argument, while
    ''' "Server=Server=Server=host" becomes "Server=Server=host". Blank input or a blank prefix
    ''' comes back unchanged, with Nothing turned into an empty string.
    ''' </summary>
    Private Function RemoveDuplicateConnectionStringPrefix(ByVal connectionString As String, ByVal prefix As String) As String
        If String.IsNullOrWhiteSpace(connectionString) OrElse String.IsNullOrWhiteSpace(prefix) Then
            Return If(connectionString, "")
        End If

        If connectionString.StartsWith(prefix & prefix, StringComparison.OrdinalIgnoreCase) Then
            Return prefix & connectionString.Substring((prefix & prefix).Length)
        End If

        If connectionString.StartsWith(prefix, StringComparison.OrdinalIgnoreCase) Then
            Dim remainder As String = connectionString.Substring(prefix.Length)
            If remainder.StartsWith(prefix, StringComparison.OrdinalIgnoreCase) Then
                Return prefix & remainder.Substring(prefix.Length)
            End If
        End If

        Return connectionString
    End Function

    ''' <summary>
    ''' Builds a connection to the server, by default to master. The first source is
    ''' My.Settings.ServerCn. If it is blank or building from it throws, a string is built from
    ''' Server_Name, using Name_SA/Pas_SA as SQL credentials or integrated security when Name_SA is
    ''' blank. Returns "" when neither source names a server; both built strings pass through
    ''' OfflineWebLink.SqlAppLogin.WithAppLogin.
    ''' </summary>
    Public Function BuildServerConnectionString(Optional ByVal initialCatalog As String = "master") As String
        Dim baseConnectionString As String = NormalizeConnectionStringSetting(If(My.Settings.ServerCn, ""))
        If baseConnectionString <> "" Then
            Try
                Dim builder As New SqlConnectionStringBuilder(baseConnectionString)
                ' A blank initialCatalog keeps whatever catalog ServerCn already names.
                If Not String.IsNullOrWhiteSpace(initialCatalog) Then
                    builder.InitialCatalog = initialCatalog.Trim()
                End If
                Return OfflineWebLink.SqlAppLogin.WithAppLogin(builder.ConnectionString)
            Catch
            End Try
        End If

        Dim serverName As String = If(My.Settings.Server_Name, "").Trim()
        If serverName = "" Then Return ""

        Dim fallbackBuilder As New SqlConnectionStringBuilder() With {
            .DataSource = serverName
        }
        If Not String.IsNullOrWhiteSpace(initialCatalog) Then
            fallbackBuilder.InitialCatalog = initialCatalog.Trim()
        End If

        If String.IsNullOrWhiteSpace(My.Settings.Name_SA) Then
            fallbackBuilder.IntegratedSecurity = True
        Else
            fallbackBuilder.UserID = My.Settings.Name_SA.Trim()
            fallbackBuilder.Password = If(My.Settings.Pas_SA, "")
            fallbackBuilder.IntegratedSecurity = False
        End If

        Return OfflineWebLink.SqlAppLogin.WithAppLogin(fallbackBuilder.ConnectionString)
    End Function

    ''' <summary>
    ''' Blank names return "". Otherwise the server connection is built with this database as its
    ''' catalog, the catalog is set again, and MultipleActiveResultSets is enabled so one connection
    ''' can hold several open readers.
    ''' </summary>
    Public Function BuildDatabaseConnectionString(ByVal databaseName As String) As String
        databaseName = If(databaseName, "").Trim()
        If databaseName = "" Then Return ""

        Dim builder As New SqlConnectionStringBuilder(BuildServerConnectionString(databaseName))
        builder.InitialCatalog = databaseName
        builder.MultipleActiveResultSets = True
        Return builder.ConnectionString
    End Function

    ''' <summary>
    ''' Saves a runtime-chosen connection to three stores: My.Settings (the full string, the
    ''' database name, a master-catalog server string, the server name and credentials), the INI
    ''' [Database] key, and SQLSettings.dat. These are the stores GetConnectionStringSetting,
    ''' GetLegacyConnectionString and BuildServerConnectionString read. Blank input is ignored;
    ''' non-blank text that still fails to parse throws at the builder below.
    ''' </summary>
    Public Sub SaveActiveDatabaseConnection(ByVal connectionString As String)
        connectionString = NormalizeConnectionStringSetting(connectionString)
        If String.IsNullOrWhiteSpace(connectionString) Then Exit Sub

        ' When the active session is a warehouse-switched location, the
        ' user's home base credentials, app settings and SQL bootstrap file
        ' must not be overwritten.
        If ChangeWarehouseHelper.IsSwitchedLocation Then Exit Sub

        ' Every store below receives the string returned by
        ' OfflineWebLink.SqlAppLogin.WithoutAppPassword, not the caller's original text.
        connectionString = OfflineWebLink.SqlAppLogin.WithoutAppPassword(connectionString)

        Dim builder As New SqlConnectionStringBuilder(connectionString)
        My.Settings.DBConnectionString = connectionString
        My.Settings.DATABASE = If(builder.InitialCatalog, "").Trim()

        ' A second builder parsed from the same string lets its catalog be switched to master
        ' without altering builder, whose catalog, data source and credentials are read below.
        Dim serverBuilder As New SqlConnectionStringBuilder(connectionString)
        serverBuilder.InitialCatalog = "master"
        My.Settings.ServerCn = serverBuilder.ConnectionString
        My.Settings.Server_Name = If(builder.DataSource, "").Trim()

        ' With integrated security the stored SQL name and password are cleared, which makes
        ' BuildServerConnectionString's fallback choose integrated security again.
        If builder.IntegratedSecurity Then
            My.Settings.Name_SA = ""
            My.Settings.Pas_SA = ""
        Else
            My.Settings.Name_SA = If(builder.UserID, "").Trim()
            My.Settings.Pas_SA = If(builder.Password, "")
        End If

        ' My.Settings is saved before the INI and SQLSettings.dat writes, so an exception from
        ' either file write leaves My.Settings already updated.
        My.Settings.Save()
        SetSettingValue("Database", "ConnectionString", connectionString)
        File.WriteAllText(Path.Combine(Application.StartupPath, "SQLSettings.dat"), connectionString)
    End Sub

    ''' <summary>
    ''' Creates or updates a SQL login and a matching user in databaseName over the connection from
    ''' BuildServerConnectionString. The login gets the given password with policy and expiration
    ''' checks off, is enabled, and is added to sysadmin; the user is mapped to it and added to
    ''' db_owner. Existing principals and memberships are kept, so a repeated call resets the
    ''' password and re-enables the login. Blank names throw InvalidOperationException, and SQL
    ''' errors propagate.
    ''' </summary>
    Public Sub EnsureDatabaseLogin(ByVal databaseName As String, Optional ByVal loginName As String = DefaultDatabaseLoginName, Optional ByVal loginPassword As String = DefaultDatabaseLoginPassword)
        databaseName = If(databaseName, "").Trim()
        loginName = If(loginName, "").Trim()

        If databaseName = "" Then Throw New InvalidOperationException("اسم قاعدة البيانات غير صالح.")
        If loginName = "" Then Throw New InvalidOperationException("اسم المستخدم غير صالح.")

        Dim serverConnectionString As String = BuildServerConnectionString("master")
        If String.IsNullOrWhiteSpace(serverConnectionString) Then Throw New InvalidOperationException("تعذر تحديد اتصال السيرفر المطلوب لإنشاء المستخدم.")
        ' Mixed mode is enabled before the login is created, because a SQL-authenticated login
        ' cannot sign in while the server accepts only Windows authentication.
        EnsureMixedAuthenticationEnabled(serverConnectionString)

        ' The bracket form doubles ] so the name can sit inside [...] identifiers, and the literal
        ' form doubles ' for N'...' strings. The password appears only inside N'...' literals, so
        ' only its quotes are doubled.
        Dim safeLoginName As String = loginName.Replace("]", "]]")
        Dim safeLoginNameLiteral As String = loginName.Replace("'", "''")
        Dim safePassword As String = If(loginPassword, "").Replace("'", "''")

        Dim createOrUpdateLoginSql As String =
            "IF NOT EXISTS (SELECT 1 FROM sys.server_principals WHERE name = N'" & safeLoginNameLiteral & "') " &
            "BEGIN " &
            "    CREATE LOGIN [" & safeLoginName & "] WITH PASSWORD = N'" & safePassword & "', CHECK_POLICY = OFF, CHECK_EXPIRATION = OFF; " &
            "END ELSE BEGIN " &
            "    ALTER LOGIN [" & safeLoginName & "] WITH PASSWORD = N'" & safePassword & "'; " &
            "    ALTER LOGIN [" & safeLoginName & "] ENABLE; " &
            "END; " &
            "IF NOT EXISTS (" &
            "    SELECT 1 " &
            "    FROM sys.server_role_members srm " &
            "    INNER JOIN sys.server_principals roles ON srm.role_principal_id = roles.principal_id " &
            "    INNER JOIN sys.server_principals members ON srm.member_principal_id = members.principal_id " &
            "    WHERE roles.name = N'sysadmin' AND members.name = N'" & safeLoginNameLiteral & "'" &
            ") " &
            "BEGIN " &
            "    ALTER SERVER ROLE [sysadmin] ADD MEMBER [" & safeLoginName & "]; " &
            "END"

        ' The login batch runs against master; the user batch must run in the target database
        ' because CREATE USER and ALTER ROLE act on the current database.
        Using serverConnection As New SqlConnection(serverConnectionString)
            serverConnection.Open()
            Using command As New SqlCommand(createOrUpdateLoginSql, serverConnection)
                command.ExecuteNonQuery()
            End Using
        End Using

        ' BuildServerConnectionString sets the catalog to databaseName here, so this connection
        ' opens in the target database; it still uses the stored server settings, not the new
        ' login.
        Dim databaseConnectionString As String = BuildServerConnectionString(databaseName)
        Dim createOrUpdateUserSql As String =
            "IF NOT EXISTS (SELECT 1 FROM sys.database_principals WHERE name = N'" & safeLoginNameLiteral & "') " &
            "BEGIN " &
            "    CREATE USER [" & safeLoginName & "] FOR LOGIN [" & safeLoginName & "]; " &
            "END; " &
            "IF NOT EXISTS (" &
            "    SELECT 1 " &
            "    FROM sys.database_role_members drm " &
            "    INNER JOIN sys.database_principals roles ON drm.role_principal_id = roles.principal_id " &
            "    INNER JOIN sys.database_principals members ON drm.member_principal_id = members.principal_id " &
            "    WHERE roles.name = N'db_owner' AND members.name = N'" & safeLoginNameLiteral & "'" &
            ") " &
            "BEGIN " &
            "    ALTER ROLE [db_owner] ADD MEMBER [" & safeLoginName & "]; " &
            "END"

        Using userConnection As New SqlConnection(databaseConnectionString)
            userConnection.Open()
            Using command As New SqlCommand(createOrUpdateUserSql, userConnection)
                command.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Uses SMO over the already open connection and sends Alter only when the login mode is not
    ''' already Mixed, so a mixed-mode server is left unchanged. SQL Server applies a login-mode
    ''' change only after its service restarts, and this method does not restart it.
    ''' </summary>
    Private Sub EnsureMixedAuthenticationEnabled(ByVal masterConnectionString As String)
        Using connection As New SqlConnection(masterConnectionString)
            connection.Open()
            Dim server As New Microsoft.SqlServer.Management.Smo.Server(New Microsoft.SqlServer.Management.Common.ServerConnection(connection))
            If server.Settings.LoginMode <> Microsoft.SqlServer.Management.Smo.ServerLoginMode.Mixed Then
                server.Settings.LoginMode = Microsoft.SqlServer.Management.Smo.ServerLoginMode.Mixed
                server.Alter()
            End If
        End Using
    End Sub

End Module
