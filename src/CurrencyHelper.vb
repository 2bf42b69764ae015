' Keeps the foreign-currency setup in SQL Server and does the arithmetic for pricing against the
' Egyptian pound. The Ensure functions create or extend the three tables, and they must run before
' the loaders, because the settings query reads every column they add. All edits reach the
' database through ApplyCurrencySetup inside one transaction. SaveCurrencySetup feeds it local
' edits, and ApplyCurrencySyncPayload feeds it JSON in the shape that CreateCurrencySyncPayload
' produces. Both callers validate the list first with ValidateCurrencies, and only changes to
' rate, markup or active state are written to the rate log.
Imports System.Data.SqlClient
Imports Newtonsoft.Json

''' <summary>دوال نظام العملات: تعريف العملات وأسعار الصرف بالجنيه، الزيادة على المختار،
''' التقريب لأقرب فئة، سجل تغيير الأسعار، ومزامنة الإعدادات مع الإدارة.</summary>
Public Module CurrencyHelper

    ' ── سكيمة لأول مرة (حارس) ──
    Public Function EnsureCurrencySchema(connectionString As String) As Boolean
        ' Every block is guarded by an existence check, so the script can run on each start
        ' without error. Seeding matches by code, so an existing USD, EUR or GBP row is never
        ' overwritten. Seeded rows take the defaults of rate 0 and inactive, which together
        ' satisfy CK_Currency_ActiveRate; a currency can only be activated once it has a positive
        ' rate.
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using cm As New SqlCommand(
                "
IF OBJECT_ID(N'dbo.Currency', N'U') IS NULL
BEGIN
    CREATE TABLE dbo.Currency(
        CurrencyID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_Currency PRIMARY KEY,
        CurrencyCode nvarchar(3) NOT NULL,
        NameAr nvarchar(50) NOT NULL,
        NameEn nvarchar(50) NOT NULL,
        Symbol nvarchar(10) NOT NULL CONSTRAINT DF_Currency_Symbol DEFAULT(N''),
        Rate decimal(18,6) NOT NULL CONSTRAINT DF_Currency_Rate DEFAULT(0),
        MarkupPercent decimal(9,4) NOT NULL CONSTRAINT DF_Currency_Markup DEFAULT(0),
        RoundingStep decimal(9,4) NOT NULL CONSTRAINT DF_Currency_Rounding DEFAULT(0.01),
        ReceiptLanguage tinyint NOT NULL CONSTRAINT DF_Currency_ReceiptLanguage DEFAULT(1),
        IsActive bit NOT NULL CONSTRAINT DF_Currency_IsActive DEFAULT(0),
        SortOrder int NOT NULL CONSTRAINT DF_Currency_SortOrder DEFAULT(0),
        UpdatedAt datetime NOT NULL CONSTRAINT DF_Currency_UpdatedAt DEFAULT(GETDATE()),
        CONSTRAINT CK_Currency_Rate CHECK (Rate >= 0),
        CONSTRAINT CK_Currency_Markup CHECK (MarkupPercent >= 0 AND MarkupPercent <= 100),
        CONSTRAINT CK_Currency_Rounding CHECK (RoundingStep > 0),
        CONSTRAINT CK_Currency_ActiveRate CHECK (IsActive = 0 OR Rate > 0));
    CREATE UNIQUE INDEX UX_Currency_Code ON dbo.Currency(CurrencyCode);
END;

IF OBJECT_ID(N'dbo.CurrencySettings', N'U') IS NULL
    CREATE TABLE dbo.CurrencySettings(
        ID int NOT NULL CONSTRAINT PK_CurrencySettings PRIMARY KEY CONSTRAINT CK_CurrencySettings_ID CHECK (ID = 1),
        ReturnRateMode tinyint NOT NULL CONSTRAINT DF_CurrencySettings_Return DEFAULT(0),
        ReceiptLanguageMode tinyint NOT NULL CONSTRAINT DF_CurrencySettings_Receipt DEFAULT(0),
        ExcludeFlaggedFromMarkup bit NOT NULL CONSTRAINT DF_CurrencySettings_Exclude DEFAULT(0),
        UpdatedAt datetime NOT NULL CONSTRAINT DF_CurrencySettings_UpdatedAt DEFAULT(GETDATE()));

IF OBJECT_ID(N'dbo.CurrencyRateLog', N'U') IS NULL
BEGIN
    CREATE TABLE dbo.CurrencyRateLog(
        ID bigint IDENTITY(1,1) NOT NULL CONSTRAINT PK_CurrencyRateLog PRIMARY KEY,
        CurrencyCode nvarchar(3) NOT NULL,
        OldRate decimal(18,6) NULL,
        NewRate decimal(18,6) NOT NULL,
        OldMarkupPercent decimal(9,4) NULL,
        NewMarkupPercent decimal(9,4) NOT NULL,
        OldIsActive bit NULL,
        NewIsActive bit NOT NULL,
        Source nvarchar(20) NOT NULL CONSTRAINT DF_CurrencyRateLog_Source DEFAULT(N'Local'),
        ChangedAt datetime NOT NULL CONSTRAINT DF_CurrencyRateLog_ChangedAt DEFAULT(GETDATE()),
        ByEmployeeID int NULL CONSTRAINT DF_CurrencyRateLog_ByEmployeeID DEFAULT(" & UserTrackingHelper.ByEmployeeDefaultSql & "));
    CREATE INDEX IX_CurrencyRateLog_Code ON dbo.CurrencyRateLog(CurrencyCode, ChangedAt DESC);
END;

IF NOT EXISTS (SELECT 1 FROM dbo.CurrencySettings WHERE ID = 1)
    INSERT dbo.CurrencySettings(ID) VALUES (1);

IF NOT EXISTS (SELECT 1 FROM dbo.Currency WHERE CurrencyCode = N'USD')
    INSERT dbo.Currency(CurrencyCode, NameAr, NameEn, Symbol, SortOrder) VALUES (N'USD', N'دولار أمريكي', N'US Dollar', N'$', 1);
IF NOT EXISTS (SELECT 1 FROM dbo.Currency WHERE CurrencyCode = N'EUR')
    INSERT dbo.Currency(CurrencyCode, NameAr, NameEn, Symbol, SortOrder) VALUES (N'EUR', N'يورو', N'Euro', N'€', 2);
IF NOT EXISTS (SELECT 1 FROM dbo.Currency WHERE CurrencyCode = N'GBP')
    INSERT dbo.Currency(CurrencyCode, NameAr, NameEn, Symbol, SortOrder) VALUES (N'GBP', N'جنيه إسترليني', N'British Pound', N'£', 3);", cn)
                ' The whole script runs as one batch on one command. Any SQL error surfaces as an
                ' exception, so reaching the True result means the batch succeeded.
                cm.ExecuteNonQuery()
            End Using
        End Using
        Return True
    End Function

    ''' <summary>إضافة إعدادات عرض العملات (الكاشير والوردية).</summary>
    Public Function EnsureCurrencyDisplaySettingsSchema(connectionString As String) As Boolean
        ' Each display flag is added only if its column is missing. Existing rows get 1 from the
        ' defaults, which matches the True defaults in CurrencySettingsInfo.
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using cm As New SqlCommand("
IF COL_LENGTH('dbo.CurrencySettings', 'ShowPosForeignTotals') IS NULL
    ALTER TABLE dbo.CurrencySettings ADD ShowPosForeignTotals bit NOT NULL CONSTRAINT DF_CurrencySettings_ShowPos DEFAULT(1);
IF COL_LENGTH('dbo.CurrencySettings', 'ShowShiftCurrencies') IS NULL
    ALTER TABLE dbo.CurrencySettings ADD ShowShiftCurrencies bit NOT NULL CONSTRAINT DF_CurrencySettings_ShowShift DEFAULT(1);", cn)
                cm.ExecuteNonQuery()
            End Using
        End Using
        Return True
    End Function

    ''' <summary>إضافة إعداد استرجاع المرتجع في عملة موقوفة.</summary>
    Public Function EnsureCurrencyRefundSettingSchema(connectionString As String) As Boolean
        ' This follows the same guarded pattern as above. Existing rows get 0 for the new flag,
        ' which matches the False default of RefundInStoppedCurrency.
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using cm As New SqlCommand("
IF COL_LENGTH('dbo.CurrencySettings', 'RefundInStoppedCurrency') IS NULL
    ALTER TABLE dbo.CurrencySettings ADD RefundInStoppedCurrency bit NOT NULL CONSTRAINT DF_CurrencySettings_RefundStopped DEFAULT(0);", cn)
                cm.ExecuteNonQuery()
            End Using
        End Using
        Return True
    End Function

    ''' <summary>
    ''' Stored in the tinyint column Currency.ReceiptLanguage. The column default 1 is English,
    ''' which is also the default in CurrencyInfo.
    ''' </summary>
    Public Enum CurrencyReceiptLanguage As Byte
        Arabic = 0
        English = 1
        Both = 2
    End Enum

    ''' <summary>
    ''' Stored in CurrencySettings.ReceiptLanguageMode. The column default 0 corresponds to
    ''' PerCurrency, the same default that CurrencySettingsInfo uses.
    ''' </summary>
    Public Enum CurrencyReceiptLanguageMode As Byte
        PerCurrency = 0
        AlwaysArabic = 1
        AlwaysEnglish = 2
        AlwaysBoth = 3
    End Enum

    ''' <summary>
    ''' Stored in CurrencySettings.ReturnRateMode, where the column default 0 is SaleRate.
    ''' </summary>
    Public Enum CurrencyReturnRateMode As Byte
        SaleRate = 0
        TodayRate = 1
    End Enum

    ' أقيام التقريب المتاحة = فئات الفكّة (جنيه فقط).
    Public ReadOnly RoundingSteps() As Decimal = New Decimal() {0.01D, 0.05D, 0.1D, 0.25D, 0.5D, 1D}

    ''' <summary>نوع الكيان في مزامنة العملات مع الإدارة.</summary>
    Public Const CurrencySyncEntityType As String = "CurrencySet"

    ''' <summary>
    ''' Holds one row of dbo.Currency as read by LoadCurrencies and written by ApplyCurrencySetup.
    ''' Rate and MarkupPercent are expected to stay within the ranges that ValidateCurrencies
    ''' enforces.
    ''' </summary>
    Public Class CurrencyInfo
        Public Property CurrencyID As Integer
        Public Property CurrencyCode As String = ""
        Public Property NameAr As String = ""
        Public Property NameEn As String = ""
        Public Property Symbol As String = ""
        Public Property Rate As Decimal
        Public Property MarkupPercent As Decimal
        ''' <summary>
        ''' The default 0.01 mirrors the column default and is one of the RoundingSteps, so a new
        ''' object passes the rounding check unchanged.
        ''' </summary>
        Public Property RoundingStep As Decimal = 0.01D
        Public Property ReceiptLanguage As CurrencyReceiptLanguage = CurrencyReceiptLanguage.English
        Public Property IsActive As Boolean
        Public Property SortOrder As Integer

        ''' <summary>
        ''' Returns the code, a dash, then the Arabic name; for the seeded dollar row this is USD
        ''' followed by its Arabic name.
        ''' </summary>
        Public ReadOnly Property DisplayName As String
            Get
                Return CurrencyCode & " - " & NameAr
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Mirrors the single CurrencySettings row. The property defaults equal the column defaults,
    ''' and LoadCurrencySettings returns them when the row is missing.
    ''' </summary>
    Public Class CurrencySettingsInfo
        Public Property ReturnRateMode As CurrencyReturnRateMode = CurrencyReturnRateMode.SaleRate
        Public Property ReceiptLanguageMode As CurrencyReceiptLanguageMode = CurrencyReceiptLanguageMode.PerCurrency
        Public Property ExcludeFlaggedFromMarkup As Boolean
        Public Property ShowPosForeignTotals As Boolean = True
        Public Property ShowShiftCurrencies As Boolean = True
        Public Property RefundInStoppedCurrency As Boolean
    End Class

    ''' <summary>
    ''' Defines the JSON shape exchanged by CreateCurrencySyncPayload and ApplyCurrencySyncPayload.
    ''' Property names become the JSON keys, so renaming one breaks the exchange between the two
    ''' sides.
    ''' </summary>
    Public Class CurrencySyncPayload
        Public Property Currencies As List(Of CurrencyInfo)
        Public Property Settings As CurrencySettingsInfo
    End Class

    ''' <summary>
    ''' Opens its own connection and delegates to the private overload with no transaction.
    ''' </summary>
    Public Function LoadCurrencies(connectionString As String, Optional activeOnly As Boolean = False) As List(Of CurrencyInfo)
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Return LoadCurrencies(cn, Nothing, activeOnly)
        End Using
    End Function

    ''' <summary>
    ''' Takes a connection and a transaction so that ApplyCurrencySetup can read the current rows
    ''' inside the same transaction it writes in. The optional filter is a fixed string, and results
    ''' are ordered by SortOrder, then by code.
    ''' </summary>
    Private Function LoadCurrencies(cn As SqlConnection, tr As SqlTransaction, activeOnly As Boolean) As List(Of CurrencyInfo)
        Dim result As New List(Of CurrencyInfo)()
        Using cm As New SqlCommand("SELECT CurrencyID, CurrencyCode, NameAr, NameEn, Symbol, Rate, MarkupPercent, RoundingStep, ReceiptLanguage, IsActive, SortOrder
FROM dbo.Currency" & (If(activeOnly, " WHERE IsActive = 1", "")) & " ORDER BY SortOrder, CurrencyCode", cn, tr)
            Using rd = cm.ExecuteReader()
                While rd.Read()
                    ' Columns are read by position, so the SELECT list order must match these
                    ' indexes. ReceiptLanguage is read as a byte because the column is tinyint.
                    result.Add(New CurrencyInfo With {
                        .CurrencyID = rd.GetInt32(0),
                        .CurrencyCode = rd.GetString(1),
                        .NameAr = rd.GetString(2),
                        .NameEn = rd.GetString(3),
                        .Symbol = rd.GetString(4),
                        .Rate = rd.GetDecimal(5),
                        .MarkupPercent = rd.GetDecimal(6),
                        .RoundingStep = rd.GetDecimal(7),
                        .ReceiptLanguage = CType(rd.GetByte(8), CurrencyReceiptLanguage),
                        .IsActive = rd.GetBoolean(9),
                        .SortOrder = rd.GetInt32(10)})
                End While
            End Using
        End Using
        Return result
    End Function

    Public Function LoadCurrencySettings(connectionString As String) As CurrencySettingsInfo
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Return LoadCurrencySettings(cn, Nothing)
        End Using
    End Function

    ''' <summary>
    ''' Reads the columns added by EnsureCurrencyDisplaySettingsSchema and
    ''' EnsureCurrencyRefundSettingSchema, so both must have run on this database first.
    ''' </summary>
    Private Function LoadCurrencySettings(cn As SqlConnection, tr As SqlTransaction) As CurrencySettingsInfo
        Using cm As New SqlCommand("SELECT ReturnRateMode, ReceiptLanguageMode, ExcludeFlaggedFromMarkup, ShowPosForeignTotals, ShowShiftCurrencies, RefundInStoppedCurrency FROM dbo.CurrencySettings WHERE ID = 1", cn, tr)
            Using rd = cm.ExecuteReader()
                ' A missing row yields the class defaults instead of an error.
                If Not rd.Read() Then Return New CurrencySettingsInfo()
                Return New CurrencySettingsInfo With {
                    .ReturnRateMode = CType(rd.GetByte(0), CurrencyReturnRateMode),
                    .ReceiptLanguageMode = CType(rd.GetByte(1), CurrencyReceiptLanguageMode),
                    .ExcludeFlaggedFromMarkup = rd.GetBoolean(2),
                    .ShowPosForeignTotals = rd.GetBoolean(3),
                    .ShowShiftCurrencies = rd.GetBoolean(4),
                    .RefundInStoppedCurrency = rd.GetBoolean(5)}
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Returns the newest log entries first, up to maxRows. It covers one currency, or all
    ''' currencies when currencyCode is empty or Nothing.
    ''' </summary>
    Public Function LoadCurrencyRateLog(connectionString As String, Optional currencyCode As String = "", Optional maxRows As Integer = 500) As DataTable
        Dim dt As New DataTable()
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' The LEFT JOIN keeps entries with no matching employee, such as synced rows with a
            ' NULL ByEmployeeID; their EmployeeName is DBNull. Ordering by ID DESC breaks ties
            ' between entries that share the same ChangedAt.
            Using cm As New SqlCommand("SELECT TOP (@Max) l.ChangedAt, l.CurrencyCode, l.OldRate, l.NewRate, l.OldMarkupPercent, l.NewMarkupPercent,
       l.OldIsActive, l.NewIsActive, l.Source, e.FullName AS EmployeeName
FROM dbo.CurrencyRateLog l
LEFT JOIN dbo.Employee e ON e.EmployeeID = l.ByEmployeeID
WHERE (@Code = N'' OR l.CurrencyCode = @Code)
ORDER BY l.ChangedAt DESC, l.ID DESC", cn)
                cm.Parameters.AddWithValue("@Max", maxRows)
                ' The filter is trimmed, so a blank value such as a single space becomes empty and
                ' matches every currency through the @Code = N'' branch.
                cm.Parameters.AddWithValue("@Code", If(currencyCode, "").Trim())
                Using da As New SqlDataAdapter(cm)
                    da.Fill(dt)
                End Using
            End Using
        End Using
        Return dt
    End Function

    ''' <summary>
    ''' Returns the first problem found as an Arabic message, or an empty string when every entry
    ''' passes; an empty list counts as valid. The checks mirror the table's CHECK constraints, so
    ''' bad input is reported before SQL rejects it.
    ''' </summary>
    Public Function ValidateCurrencies(currencies As IEnumerable(Of CurrencyInfo)) As String
        Dim seen As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each c In currencies
            ' Codes are trimmed and upper-cased before checking. So " usd" passes as USD, and
            ' duplicates are caught whatever their case.
            Dim code = (If(c.CurrencyCode, "")).Trim().ToUpperInvariant()
            ' Only ASCII A to Z is accepted, so digits or accented letters fail.
            If code.Length <> 3 OrElse code.Any(Function(ch) ch < "A"c OrElse ch > "Z"c) Then
                Return "كود العملة لازم يكون 3 حروف إنجليزي (زي USD): «" & c.CurrencyCode & "»."
            End If
            If Not seen.Add(code) Then Return "العملة " & code & " متكررة."
            If (If(c.NameAr, "")).Trim() = "" Then Return "اكتب الاسم العربي للعملة " & code & "."
            If (If(c.NameEn, "")).Trim() = "" Then Return "اكتب الاسم الإنجليزي للعملة " & code & " (بيطلع في الريسيت الإنجليزي)."
            If c.Rate < 0D Then Return "سعر صرف " & code & " مينفعش يبقى بالسالب."
            ' This matches CK_Currency_ActiveRate: an inactive currency may keep rate 0, but an
            ' active one may not.
            If c.IsActive AndAlso c.Rate <= 0D Then Return "اكتب سعر صرف " & code & " قبل ما تفعّلها."
            If c.MarkupPercent < 0D OrElse c.MarkupPercent > 100D Then Return "نسبة الزيادة لـ " & code & " لازم تكون من 0 لـ 100."
            ' RoundingStep must equal one of the listed steps by value, so a step of 0.02, for
            ' example, is rejected.
            If Not RoundingSteps.Contains(c.RoundingStep) Then Return "تقريب " & code & " غير مسموح."
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Validation runs before the connection opens, and all writes share one transaction. An
    ''' exception during the writes therefore leaves nothing committed.
    ''' </summary>
    Public Sub SaveCurrencySetup(connectionString As String, currencies As List(Of CurrencyInfo), settings As CurrencySettingsInfo)
        ' The editable-here check runs first, before validation or any database work.
        BranchReadOnlyHelper.EnsureMasterDataEditableHere(connectionString, "تعديل العملات وأسعار الصرف")

        Dim invalid = ValidateCurrencies(currencies)
        If invalid <> "" Then Throw New InvalidOperationException(invalid)

        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using tr = cn.BeginTransaction()
                ' The source value Local tags the log rows written by this path.
                ApplyCurrencySetup(cn, tr, currencies, settings, "Local")
                tr.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Upserts each listed currency, then the settings row. Currencies not in the list are neither
    ''' deleted nor deactivated. The caller owns the transaction and must commit it.
    ''' </summary>
    Private Sub ApplyCurrencySetup(cn As SqlConnection, tr As SqlTransaction, currencies As List(Of CurrencyInfo), settings As CurrencySettingsInfo, source As String)
        ' Takes a snapshot of the stored rows before any write, keyed without regard to case. It
        ' is used both to skip unchanged rows and to supply the old values for the log.
        Dim before = LoadCurrencies(cn, tr, False).ToDictionary(Function(c) c.CurrencyCode, StringComparer.OrdinalIgnoreCase)

        For Each c In currencies
            Dim code = c.CurrencyCode.Trim().ToUpperInvariant()
            Dim old As CurrencyInfo = Nothing
            before.TryGetValue(code, old)
            ' Compares the trimmed input with the stored values field by field. An unchanged
            ' currency is skipped entirely, so its UpdatedAt stays the same and no log row is
            ' written.
            Dim changed = old Is Nothing OrElse old.NameAr <> c.NameAr.Trim() OrElse old.NameEn <> c.NameEn.Trim() OrElse
                          old.Symbol <> (If(c.Symbol, "")).Trim() OrElse old.Rate <> c.Rate OrElse
                          old.MarkupPercent <> c.MarkupPercent OrElse old.RoundingStep <> c.RoundingStep OrElse
                          old.ReceiptLanguage <> c.ReceiptLanguage OrElse old.IsActive <> c.IsActive OrElse old.SortOrder <> c.SortOrder
            If Not changed Then
                Continue For
            End If

            ' Runs the UPDATE first, then the INSERT only when no row matched, so a currency
            ' missing from the table is created with the same values.
            Using ins As New SqlCommand("
UPDATE dbo.Currency SET NameAr=@NameAr, NameEn=@NameEn, Symbol=@Symbol, Rate=@Rate, MarkupPercent=@Markup,
       RoundingStep=@Rounding, ReceiptLanguage=@Lang, IsActive=@Active, SortOrder=@Sort, UpdatedAt=GETDATE()
WHERE CurrencyCode=@Code;
IF @@ROWCOUNT = 0
    INSERT dbo.Currency(CurrencyCode, NameAr, NameEn, Symbol, Rate, MarkupPercent, RoundingStep, ReceiptLanguage, IsActive, SortOrder)
    VALUES (@Code, @NameAr, @NameEn, @Symbol, @Rate, @Markup, @Rounding, @Lang, @Active, @Sort);", cn, tr)
                ins.Parameters.AddWithValue("@Code", code)
                ins.Parameters.AddWithValue("@NameAr", c.NameAr.Trim())
                ins.Parameters.AddWithValue("@NameEn", c.NameEn.Trim())
                ins.Parameters.AddWithValue("@Symbol", (If(c.Symbol, "")).Trim())
                ' Precision and scale are set to match the column types decimal(18,6) and
                ' decimal(9,4).
                ins.Parameters.Add("@Rate", SqlDbType.Decimal).Value = c.Rate : ins.Parameters("@Rate").Precision = 18 : ins.Parameters("@Rate").Scale = 6
                ins.Parameters.Add("@Markup", SqlDbType.Decimal).Value = c.MarkupPercent : ins.Parameters("@Markup").Precision = 9 : ins.Parameters("@Markup").Scale = 4
                ins.Parameters.Add("@Rounding", SqlDbType.Decimal).Value = c.RoundingStep : ins.Parameters("@Rounding").Precision = 9 : ins.Parameters("@Rounding").Scale = 4
                ins.Parameters.AddWithValue("@Lang", CByte(c.ReceiptLanguage))
                ins.Parameters.AddWithValue("@Active", c.IsActive)
                ins.Parameters.AddWithValue("@Sort", c.SortOrder)
                ins.ExecuteNonQuery()
            End Using
            ' Only changes to rate, markup or active state are logged, so a renamed or re-sorted
            ' currency is updated without a log row. A new currency logs NULL for its old values.
            If old Is Nothing OrElse old.Rate <> c.Rate OrElse old.MarkupPercent <> c.MarkupPercent OrElse old.IsActive <> c.IsActive Then
                ' For the Local source, ByEmployeeID is left out so that the column default
                ' applies. For any other source it is written as NULL explicitly.
                Using lg As New SqlCommand("INSERT dbo.CurrencyRateLog(CurrencyCode, OldRate, NewRate, OldMarkupPercent, NewMarkupPercent, OldIsActive, NewIsActive, Source" & (If(source = "Local", "", ", ByEmployeeID")) & ")
VALUES (@Code, @OldRate, @NewRate, @OldMarkup, @NewMarkup, @OldActive, @NewActive, @Source" & (If(source = "Local", "", ", NULL")) & ")", cn, tr)
                    lg.Parameters.AddWithValue("@Code", code)
                    lg.Parameters.AddWithValue("@OldRate", If(old Is Nothing, DBNull.Value, CObj(old.Rate)))
                    lg.Parameters.AddWithValue("@NewRate", c.Rate)
                    lg.Parameters.AddWithValue("@OldMarkup", If(old Is Nothing, DBNull.Value, CObj(old.MarkupPercent)))
                    lg.Parameters.AddWithValue("@NewMarkup", c.MarkupPercent)
                    lg.Parameters.AddWithValue("@OldActive", If(old Is Nothing, DBNull.Value, CObj(old.IsActive)))
                    lg.Parameters.AddWithValue("@NewActive", c.IsActive)
                    lg.Parameters.AddWithValue("@Source", source)
                    lg.ExecuteNonQuery()
                End Using
            End If
        Next

        ' When settings is Nothing, the settings row is not touched, so a payload without settings
        ' changes only the currencies.
        If settings IsNot Nothing Then
            ' The UPDATE matches only when at least one value differs, so UpdatedAt moves only on
            ' a real change. The INSERT runs only when the row is missing, creating it with the
            ' given values.
            Using sc As New SqlCommand("
UPDATE dbo.CurrencySettings SET ReturnRateMode=@Ret, ReceiptLanguageMode=@Lang, ExcludeFlaggedFromMarkup=@Excl,
    ShowPosForeignTotals=@ShowPos, ShowShiftCurrencies=@ShowShift, RefundInStoppedCurrency=@RefStop, UpdatedAt=GETDATE()
WHERE ID = 1 AND (ReturnRateMode <> @Ret OR ReceiptLanguageMode <> @Lang OR ExcludeFlaggedFromMarkup <> @Excl
    OR ShowPosForeignTotals <> @ShowPos OR ShowShiftCurrencies <> @ShowShift OR RefundInStoppedCurrency <> @RefStop);
IF NOT EXISTS (SELECT 1 FROM dbo.CurrencySettings WHERE ID = 1)
    INSERT dbo.CurrencySettings(ID, ReturnRateMode, ReceiptLanguageMode, ExcludeFlaggedFromMarkup, ShowPosForeignTotals, ShowShiftCurrencies, RefundInStoppedCurrency)
    VALUES (1, @Ret, @Lang, @Excl, @ShowPos, @ShowShift, @RefStop);", cn, tr)
                sc.Parameters.AddWithValue("@Ret", CByte(settings.ReturnRateMode))
                sc.Parameters.AddWithValue("@Lang", CByte(settings.ReceiptLanguageMode))
                sc.Parameters.AddWithValue("@Excl", settings.ExcludeFlaggedFromMarkup)
                sc.Parameters.AddWithValue("@ShowPos", settings.ShowPosForeignTotals)
                sc.Parameters.AddWithValue("@ShowShift", settings.ShowShiftCurrencies)
                sc.Parameters.AddWithValue("@RefStop", settings.RefundInStoppedCurrency)
                sc.ExecuteNonQuery()
            End Using
        End If
    End Sub

    ''' <summary>التقريب لأقرب مضاعف لفئة الفكّة.</summary>
    Public Function RoundToStep(amount As Decimal, roundingStep As Decimal) As Decimal
        ' A zero or negative step falls back to 0.01. Example: 12.37 with step 0.05 gives 247.4
        ' steps, which rounds to 247, so the result is 12.35. 12.375 is exactly 247.5 steps and
        ' rounds away from zero to 248, giving 12.40.
        If roundingStep <= 0D Then roundingStep = 0.01D
        Return Math.Round(amount / roundingStep, 0, MidpointRounding.AwayFromZero) * roundingStep
    End Function

    ''' <summary>تحويل مصري ← أجنبي. مينفعش من غير سعر صرف.</summary>
    Public Function EgpToForeign(amountEgp As Decimal, rate As Decimal) As Decimal
        ' A zero or negative rate throws instead of dividing. The result is not rounded; for
        ' example, 500 at rate 50 gives 10.
        If rate <= 0D Then Throw New InvalidOperationException("سعر الصرف مش متسجل.")
        Return amountEgp / rate
    End Function

    ''' <summary>تحويل أجنبي ← مصري (مقرّب لقرشين).</summary>
    Public Function ForeignToEgp(amountForeign As Decimal, rate As Decimal) As Decimal
        ' Multiplies and rounds to two decimals away from zero; for example, 10 at rate 48.755
        ' gives 487.55. No rate check is made here, so rate 0 returns 0.
        Return Math.Round(amountForeign * rate, 2, MidpointRounding.AwayFromZero)
    End Function

    ''' <summary>تطبيق زيادة العملة المختارة على السعر المصري (قبل التقريب).</summary>
    Public Function ApplyForeignMarkup(amountEgp As Decimal, markupPercent As Decimal) As Decimal
        ' Adds the percentage and rounds to two decimals away from zero; for example, 100 with 2.5
        ' percent gives 102.50. With 0 percent, it returns the amount rounded to two decimals.
        Return Math.Round(amountEgp * (1D + markupPercent / 100D), 2, MidpointRounding.AwayFromZero)
    End Function

    ''' <summary>
    ''' Loads every currency, active or not, plus the settings on one connection, and serialises
    ''' them with Json.NET, so the receiver gets the full set.
    ''' </summary>
    Public Function CreateCurrencySyncPayload(connectionString As String) As String
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Dim payload As New CurrencySyncPayload() With {
                .Currencies = LoadCurrencies(cn, Nothing, False),
                .Settings = LoadCurrencySettings(cn, Nothing)}
            Return JsonConvert.SerializeObject(payload)
        End Using
    End Function

    Public Function ApplyCurrencySyncPayload(connectionString As String, payloadJson As String) As Boolean
        ' A blank, unparseable or currency-less payload returns False. A payload that parses but
        ' fails validation throws instead.
        If String.IsNullOrWhiteSpace(payloadJson) Then Return False
        Dim payload As CurrencySyncPayload
        Try
            payload = JsonConvert.DeserializeObject(Of CurrencySyncPayload)(payloadJson)
        Catch
            Return False
        End Try
        If payload Is Nothing OrElse payload.Currencies Is Nothing Then Return False

        ' Creates the base tables if needed before validating and writing.
        EnsureCurrencySchema(connectionString)
        Dim invalid = ValidateCurrencies(payload.Currencies)
        If invalid <> "" Then Throw New InvalidOperationException("عملات الإدارة: " & invalid)

        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using tr = cn.BeginTransaction()
                ' The source value HQ marks these log rows, with ByEmployeeID set to NULL. Unlike
                ' SaveCurrencySetup, this path runs no editable-here check.
                ApplyCurrencySetup(cn, tr, payload.Currencies, payload.Settings, "HQ")
                tr.Commit()
            End Using
        End Using
        Return True
    End Function
End Module
