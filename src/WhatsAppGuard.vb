Imports System.Data.SqlClient
Imports System.Threading

''' <summary>
''' مركز موحّد لضوابط إرسال رسائل الواتساب — مشترك بين كل الأجهزة اللي بتشغّل البرنامج
''' على نفس قاعدة البيانات:
''' <list type="bullet">
''' <item>إيقاف الرسائل (ممنوع منعاً باتاً): كلمات إيقاف أو طلب صريح من العميل — يحفظ في
'''   جدول <c>dbo.WhatsAppOptOut</c> ويُستثنى من أي إرسال.</item>
''' <item>مهلة بين كل رسالة وأختها (عشوائية داخل نطاق مضبوط).</item>
''' <item>ساعات هدوء: الإرسال التلقائي في ساعات الهدوء يتأجّل — رسائل الاختبار والرسائل
'''   اليدوية مسموح إنها تخرج في أي وقت.</item>
''' <item>سقف يومي على الرسائل (العدّ من <c>dbo.WhatsAppSendLog</c>).</item>
''' <item>سجل دائم لكل محاولة إرسال في <c>dbo.WhatsAppSendLog</c>.</item>
''' </list>
''' تفاصيل ضبط كل ده بتتخزن في <c>dbo.WhatsAppConfig</c> عن طريق
''' <see cref="EnsureGuardSchema(SqlConnection)"/>.
''' </summary>
Public Module WhatsAppGuard

    ' أنواع الرسائل اللي بيسجّلها السجل
    Public Const KindTest As String = "اختبار"
    ''' <summary>
    ''' These strings are written to the Kind column and compared against it. Renaming one separates
    ''' new rows from existing ones in the counts.
    ''' </summary>
    Public Const KindSale As String = "رسالة بيع"
    Public Const KindWelcome As String = "عميل جديد"
    Public Const KindRequestArrival As String = "وصول طلب"
    Public Const KindRequestReminder As String = "تذكير طلب"
    Public Const KindManual As String = "يدوي"

    ' كلمات الإيقاف الافتراضية (مفصولة بفاصلة)
    Public Const DefaultOptOutWords As String = "ايقاف,إيقاف,stop,unsubscribe,متبعتليش,متبعتوليش,ايقاف الرسائل,وقف الرسائل"

    ' البصمة اللي بتتحط في آخر الرسائل التلقائية عشان العميل يعرف يوقفها
    Public Const OptOutFooter As String = "لإيقاف الرسائل اكتب: إيقاف"

    Private ReadOnly Rnd As New Random()

    ' عشان لو مهمتين اتشغلوا مع بعض، مايحجزوش الدور في نفس اللحظة
    Private ReadOnly SlotGate As New SemaphoreSlim(1, 1)
    ' مسح ردود واتساب (لمّة) على الإيقاف — مايتشغلش أكتر من مهمة واحدة في نفس الوقت
    Private _optOutScanBusy As Boolean

    ' الجداول المتأكد منها في السكيما (قاعدة + خادم) عشان منكررش الفحص في كل عملية إرسال
    Private ReadOnly _guardSchemaReadyFor As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

    ' آخر يوم اتعملت فيه صيانة للسجل (مرة في اليوم بدل كل رسالة)
    Private _lastLogCleanupDay As Date = Date.MinValue

#Region "إعدادات الضوابط (مخزّنة في dbo.WhatsAppConfig)"

    ''' <summary>
    ''' بيأمّن إن الأعمدة اللي بتشغّل الضوابط موجودة في جدول WhatsAppConfig + جدول سجل
    ''' الإرسال + جدول قائمة إيقاف الرسائل. استدعاء آمن تُكرره.
    ''' </summary>
    Public Sub EnsureGuardSchema(cn As SqlConnection)
        ' جدول الإعدادات الأساسي
        LammaClient.EnsureWhatsAppConfigTable(cn)

        Using cmd As New SqlCommand("
IF COL_LENGTH('dbo.WhatsAppConfig','GuardEnabled') IS NULL ALTER TABLE dbo.WhatsAppConfig ADD GuardEnabled BIT NOT NULL CONSTRAINT DF_WhatsAppConfig_GuardEnabled DEFAULT(1);
IF COL_LENGTH('dbo.WhatsAppConfig','GuardDailyLimit') IS NULL ALTER TABLE dbo.WhatsAppConfig ADD GuardDailyLimit INT NOT NULL CONSTRAINT DF_WhatsAppConfig_GuardDailyLimit DEFAULT(150);
IF COL_LENGTH('dbo.WhatsAppConfig','GuardMinDelaySec') IS NULL ALTER TABLE dbo.WhatsAppConfig ADD GuardMinDelaySec INT NOT NULL CONSTRAINT DF_WhatsAppConfig_GuardMinDelay DEFAULT(4);
IF COL_LENGTH('dbo.WhatsAppConfig','GuardMaxDelaySec') IS NULL ALTER TABLE dbo.WhatsAppConfig ADD GuardMaxDelaySec INT NOT NULL CONSTRAINT DF_WhatsAppConfig_GuardMaxDelay DEFAULT(12);
IF COL_LENGTH('dbo.WhatsAppConfig','GuardQuietFrom') IS NULL ALTER TABLE dbo.WhatsAppConfig ADD GuardQuietFrom NVARCHAR(5) NOT NULL CONSTRAINT DF_WhatsAppConfig_GuardQuietFrom DEFAULT(N'22:00');
IF COL_LENGTH('dbo.WhatsAppConfig','GuardQuietTo') IS NULL ALTER TABLE dbo.WhatsAppConfig ADD GuardQuietTo NVARCHAR(5) NOT NULL CONSTRAINT DF_WhatsAppConfig_GuardQuietTo DEFAULT(N'09:00');
IF COL_LENGTH('dbo.WhatsAppConfig','GuardOptOutWords') IS NULL ALTER TABLE dbo.WhatsAppConfig ADD GuardOptOutWords NVARCHAR(500) NULL;
IF COL_LENGTH('dbo.WhatsAppConfig','GuardNextAllowedAt') IS NULL ALTER TABLE dbo.WhatsAppConfig ADD GuardNextAllowedAt DATETIME NULL;
IF OBJECT_ID('dbo.WhatsAppSendLog','U') IS NULL
CREATE TABLE dbo.WhatsAppSendLog (
    ID INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    SentAt DATETIME NOT NULL CONSTRAINT DF_WhatsAppSendLog_SentAt DEFAULT(GETDATE()),
    Phone NVARCHAR(30) NULL,
    Kind NVARCHAR(40) NULL,
    Method NVARCHAR(30) NULL,
    Result NVARCHAR(20) NOT NULL,
    Reason NVARCHAR(500) NULL,
    Preview NVARCHAR(200) NULL,
    UserName NVARCHAR(100) NULL,
    DeviceName NVARCHAR(100) NULL);
IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name = 'IX_WhatsAppSendLog_SentAt')
    CREATE INDEX IX_WhatsAppSendLog_SentAt ON dbo.WhatsAppSendLog(SentAt);
-- عدادات الإرسال بتتحسب من السجل (بدل أعمدة في InvoiceInfo و Customer)
IF COL_LENGTH('dbo.WhatsAppSendLog','InvoiceNo') IS NULL ALTER TABLE dbo.WhatsAppSendLog ADD InvoiceNo NVARCHAR(50) NULL;
IF COL_LENGTH('dbo.WhatsAppSendLog','CustomerCode') IS NULL ALTER TABLE dbo.WhatsAppSendLog ADD CustomerCode NVARCHAR(50) NULL;", cn)
            cmd.ExecuteNonQuery()
        End Using

        ' الفهارس وجدول قائمة الإيقاف في بلوك منفصل (يتجهزوا بعد إضافة الأعمدة فوق)
        Using cmd2 As New SqlCommand("
IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name = 'IX_WhatsAppSendLog_InvoiceNo')
    CREATE INDEX IX_WhatsAppSendLog_InvoiceNo ON dbo.WhatsAppSendLog(InvoiceNo) INCLUDE (Result, SentAt);
IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name = 'IX_WhatsAppSendLog_CustomerCode')
    CREATE INDEX IX_WhatsAppSendLog_CustomerCode ON dbo.WhatsAppSendLog(CustomerCode) INCLUDE (Result, Kind, SentAt);
IF OBJECT_ID('dbo.WhatsAppOptOut','U') IS NULL
CREATE TABLE dbo.WhatsAppOptOut (
    PhoneKey NVARCHAR(15) NOT NULL PRIMARY KEY,
    Phone NVARCHAR(30) NULL,
    CustomerName NVARCHAR(150) NULL,
    OptedOutAt DATETIME NOT NULL CONSTRAINT DF_WhatsAppOptOut_At DEFAULT(GETDATE()),
    Source NVARCHAR(100) NULL,
    MessageText NVARCHAR(500) NULL,
    ByUser NVARCHAR(100) NULL);", cn)
            ' The indexes use columns added by the first batch. SQL Server compiles a whole batch
            ' before running it, so they have to be created in a later batch.
            cmd2.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>يمسح الكاش اللي بيأكد إن السكيما اتجهزت (عشان لو اتغيّرت قاعدة البيانات نعيد الفحص)</summary>
    Public Sub ResetGuardSchemaCache()
        ' After clearing, the next OpenConnection reruns the schema check. The statements are
        ' guarded by IF checks, so objects that already exist are left alone.
        SyncLock _guardSchemaReadyFor
            _guardSchemaReadyFor.Clear()
        End SyncLock
    End Sub

    Private Function OpenConnection() As SqlConnection
        Dim cn As New SqlConnection(OfflineWebLink.SqlAppLogin.WithAppLogin(My.Settings.DBConnectionString))
        cn.Open()

        ' السكيما لازم تتجهز للخادم اللي بنكلمه بالذات، مرة لكل (خادم|قاعدة)
        Dim connKey As String = cn.DataSource & "|" & cn.Database
        Dim schemaReady As Boolean
        SyncLock _guardSchemaReadyFor
            schemaReady = _guardSchemaReadyFor.Contains(connKey)
        End SyncLock

        If Not schemaReady Then
            Try
                EnsureGuardSchema(cn)
            Catch
                cn.Dispose()
                Throw
            End Try
            SyncLock _guardSchemaReadyFor
                _guardSchemaReadyFor.Add(connKey)
            End SyncLock
        End If

        Return cn
    End Function

    ''' <summary>بيحمّل إعدادات الضوابط من الداتابيز</summary>
    Public Function LoadGuardSettings() As GuardSettings
        Dim s As New GuardSettings()
        ' Any failure, or a missing row with ID=1, returns the built-in defaults: enabled, 150 per
        ' day, 4–12 s, 22:00–09:00.
        Try
            Using cn = OpenConnection()
                Using cmd As New SqlCommand("SELECT GuardEnabled, GuardDailyLimit, GuardMinDelaySec, GuardMaxDelaySec, GuardQuietFrom, GuardQuietTo, GuardOptOutWords FROM dbo.WhatsAppConfig WHERE ID=1", cn)
                    Using r = cmd.ExecuteReader()
                        If r.Read Then
                            s.Enabled = r.GetBoolean(0)
                            s.DailyLimit = r.GetInt32(1)
                            s.MinDelaySec = r.GetInt32(2)
                            s.MaxDelaySec = r.GetInt32(3)
                            s.QuietFrom = r.GetString(4)
                            s.QuietTo = r.GetString(5)
                            s.OptOutWords = If(r.IsDBNull(6) OrElse r.GetString(6).Trim = "", DefaultOptOutWords, r.GetString(6))
                        End If
                    End Using
                End Using
            End Using
        Catch
        End Try
        Return s
    End Function

    ''' <summary>بيحفظ إعدادات الضوابط</summary>
    Public Sub SaveGuardSettings(s As GuardSettings)
        Using cn = OpenConnection()
            Using cmd As New SqlCommand("UPDATE dbo.WhatsAppConfig SET GuardEnabled=@E, GuardDailyLimit=@L, GuardMinDelaySec=@Min, GuardMaxDelaySec=@Max, GuardQuietFrom=@QF, GuardQuietTo=@QT, GuardOptOutWords=@W WHERE ID=1", cn)
                cmd.Parameters.AddWithValue("@E", s.Enabled)
                ' The limit is stored as at least 1, the minimum as at least 0, and the maximum as
                ' at least the minimum. For example, Min=10 and Max=5 are saved as 10 and 10.
                cmd.Parameters.AddWithValue("@L", Math.Max(1, s.DailyLimit))
                cmd.Parameters.AddWithValue("@Min", Math.Max(0, s.MinDelaySec))
                cmd.Parameters.AddWithValue("@Max", Math.Max(Math.Max(0, s.MinDelaySec), s.MaxDelaySec))
                cmd.Parameters.AddWithValue("@QF", NormalizeTime(s.QuietFrom, "22:00"))
                cmd.Parameters.AddWithValue("@QT", NormalizeTime(s.QuietTo, "09:00"))
                ' Blank words are stored as NULL, and loading turns NULL or blank back into
                ' DefaultOptOutWords.
                cmd.Parameters.AddWithValue("@W", If(String.IsNullOrWhiteSpace(s.OptOutWords), DirectCast(DBNull.Value, Object), s.OptOutWords.Trim()))
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Private Function NormalizeTime(value As String, fallback As String) As String
        Dim ts As TimeSpan
        If TimeSpan.TryParse(If(value, "").Trim(), ts) Then
            ' Output is always HH:mm, so "9:5" is stored as "09:05". Input that cannot be parsed
            ' gets the fallback.
            Return ts.Hours.ToString("00") & ":" & ts.Minutes.ToString("00")
        End If
        Return fallback
    End Function

#End Region

#Region "قائمة إيقاف الرسائل"

    ''' <summary>بيحوّل الرقم لمفتاح مطبّع (آخر 10 أرقام)</summary>
    Public Function PhoneKey(phone As String) As String
        ' Only digits are kept, and then the last 10. For example, "+20 100 123 4567" and
        ' "01001234567" both become "1001234567", so the two forms match one opt-out row.
        Dim digits = New String(If(phone, "").ToCharArray().Where(Function(c) Char.IsDigit(c)).ToArray())
        If digits.Length > 10 Then digits = digits.Substring(digits.Length - 10)
        Return digits
    End Function

    ''' <summary>هل الرقم اتعمله إيقاف رسائل؟</summary>
    Public Function IsOptedOut(phone As String) As Boolean
        Dim k = PhoneKey(phone)
        ' Keys shorter than 8 digits are never treated as opted out, and AddOptOut refuses them. A
        ' lookup error also counts as not opted out.
        If k.Length < 8 Then Return False
        Try
            Using cn = OpenConnection()
                Using cmd As New SqlCommand("SELECT COUNT(1) FROM dbo.WhatsAppOptOut WHERE PhoneKey=@K", cn)
                    cmd.Parameters.AddWithValue("@K", k)
                    Return Convert.ToInt32(cmd.ExecuteScalar()) > 0
                End Using
            End Using
        Catch
            Return False
        End Try
    End Function

    ''' <summary>بيضيف رقم لقائمة الإيقاف (لو مش موجود). بيرجع True لو اتضاف جديد.</summary>
    Public Function AddOptOut(phone As String, customerName As String, source As String, messageText As String, byUser As String) As Boolean
        Dim k = PhoneKey(phone)
        If k.Length < 8 Then Return False
        Using cn = OpenConnection()
            Using cmd As New SqlCommand("
IF NOT EXISTS (SELECT 1 FROM dbo.WhatsAppOptOut WHERE PhoneKey=@K)
BEGIN
    INSERT dbo.WhatsAppOptOut(PhoneKey, Phone, CustomerName, Source, MessageText, ByUser) VALUES (@K, @P, @N, @S, @T, @U);
    SELECT 1;
END
ELSE SELECT 0;", cn)
                cmd.Parameters.AddWithValue("@K", k)
                cmd.Parameters.AddWithValue("@P", If(phone, ""))
                cmd.Parameters.AddWithValue("@N", If(customerName, ""))
                cmd.Parameters.AddWithValue("@S", If(source, ""))
                cmd.Parameters.AddWithValue("@T", Left(If(messageText, ""), 500))
                cmd.Parameters.AddWithValue("@U", If(byUser, ""))
                ' Returns False when the key is already listed or too short, so only genuinely new
                ' entries are reported.
                Return Convert.ToInt32(cmd.ExecuteScalar()) = 1
            End Using
        End Using
    End Function

    ''' <summary>بيشيل رقم من قائمة الإيقاف (يخليه يستقبل الرسائل تاني)</summary>
    Public Sub RemoveOptOut(phoneKeyValue As String)
        Using cn = OpenConnection()
            Using cmd As New SqlCommand("DELETE FROM dbo.WhatsAppOptOut WHERE PhoneKey=@K", cn)
                ' Expects the stored normalised key, not a raw phone number.
                cmd.Parameters.AddWithValue("@K", phoneKeyValue)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>بيجيب قائمة الإيقاف للعرض في الشاشة</summary>
    Public Function LoadOptOuts() As DataTable
        Dim dt As New DataTable()
        Using cn = OpenConnection()
            Using cmd As New SqlCommand("SELECT PhoneKey, ISNULL(Phone,N'') AS Phone, ISNULL(CustomerName,N'') AS CustomerName, OptedOutAt, ISNULL(Source,N'') AS Source, ISNULL(MessageText,N'') AS MessageText, ISNULL(ByUser,N'') AS ByUser FROM dbo.WhatsAppOptOut ORDER BY OptedOutAt DESC", cn)
                Using r = cmd.ExecuteReader()
                    dt.Load(r)
                End Using
            End Using
        End Using
        Return dt
    End Function

    ''' <summary>
    ''' بيتأكد هل الرسالة اللي جاية من العميل تبقى طلب إيقاف. الرسالة لازم تكون كلمة/جملة
    ''' الإيقاف لوحدها تقريباً (قصيرة) عشان ماتلقطش أي كلام عادي فيه "إيقاف" جوه.
    ''' </summary>
    Public Function IsOptOutMessage(text As String, Optional words As String = Nothing) As Boolean
        Dim t = NormalizeWord(text)
        ' A match is whole-text equality with one word after normalising, never a substring. Text
        ' longer than 30 characters is never an opt-out.
        If t = "" OrElse t.Length > 30 Then Return False
        ' Both the Latin comma and the Arabic comma separate words.
        Dim list = (If(words, DefaultOptOutWords)).Split(New Char() {","c, "،"c}, StringSplitOptions.RemoveEmptyEntries)
        For Each w In list
            Dim nw = NormalizeWord(w)
            If nw <> "" AndAlso t = nw Then Return True
        Next
        Return False
    End Function

    Private Function NormalizeWord(text As String) As String
        Dim s = (If(text, "")).Trim().ToLowerInvariant()
        ' Alef forms, teh marbuta, alef maqsura and tatweel are folded, so "إيقاف" and "ايقاف"
        ' compare equal.
        s = s.Replace("أ", "ا").Replace("إ", "ا").Replace("آ", "ا").Replace("ة", "ه").Replace("ى", "ي").Replace("ـ", "")
        ' Punctuation and symbols are dropped, so "Stop!" normalises to "stop".
        s = New String(s.Where(Function(c) Char.IsLetterOrDigit(c) OrElse c = " "c).ToArray())
        ' مسافة واحدة بين الكلمات
        Return String.Join(" ", s.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries))
    End Function

#End Region

#Region "ساعات الهدوء والسقف اليومي"

    ''' <summary>هل الوقت الحالي داخل ساعات الهدوء؟ (بتقبل النطاق اللي بيعدي منتصف الليل)</summary>
    Public Function IsQuietNow(s As GuardSettings, Optional at As Date? = Nothing) As Boolean
        Dim timeNow = (If(at, Date.Now)).TimeOfDay
        Dim f, t As TimeSpan
        If Not TimeSpan.TryParse(s.QuietFrom, f) OrElse Not TimeSpan.TryParse(s.QuietTo, t) Then Return False
        ' Equal start and end times mean there are no quiet hours. A time that cannot be parsed
        ' also means not quiet.
        If f = t Then Return False
        If f < t Then
            Return timeNow >= f AndAlso timeNow < t
        Else
            ' This handles a range that crosses midnight. With 22:00–09:00, both 23:30 and 08:59
            ' are quiet and 09:00 is not.
            Return timeNow >= f OrElse timeNow < t
        End If
    End Function

    ''' <summary>عدد الرسايل (مش اختبارات) اللي اتبعتت النهاردة بنجاح.</summary>
    Public Function CountSentToday() As Integer
        Try
            Using cn = OpenConnection()
                ' The day boundary is the SQL Server clock's midnight, while quiet hours use this
                ' machine's local clock.
                Using cmd As New SqlCommand("SELECT COUNT(1) FROM dbo.WhatsAppSendLog WHERE Result=N'sent' AND Kind<>@Test AND SentAt >= CAST(GETDATE() AS DATE)", cn)
                    cmd.Parameters.AddWithValue("@Test", KindTest)
                    Return Convert.ToInt32(cmd.ExecuteScalar())
                End Using
            End Using
        Catch
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' بيبص هل مسموح نبعت الحين: بيتحقق من قائمة الإيقاف + ساعات الهدوء + السقف اليومي.
    ''' الرسائل اليدوية والاختبار معفاة من الهدوء والسقف (هم اللي بيبدأوا من المستخدم).
    ''' </summary>
    Public Function CheckAllowed(phone As String, kind As String) As GuardDecision
        Dim d As New GuardDecision()
        Dim s = LoadGuardSettings()

        If IsOptedOut(phone) Then
            d.Allowed = False
            d.Reason = "العميل طلب إيقاف الرسائل"
            Return d
        End If

        ' The opt-out check runs before this exemption, so an opted-out number is refused even for
        ' test and manual messages and even when the guard is disabled.
        If Not s.Enabled OrElse kind = KindTest OrElse kind = KindManual Then Return d

        If IsQuietNow(s) Then
            d.Allowed = False
            d.Deferred = True
            ' Deferred is set only for quiet hours and the cap. An opt-out refusal leaves it
            ' False.
            d.Reason = "ساعات الهدوء (" & s.QuietFrom & " — " & s.QuietTo & ")"
            Return d
        End If

        ' Manual messages skip this cap but still count toward it, because only test rows are left
        ' out of the count. When counting fails, the count is 0 and the cap does not hold anything
        ' back.
        If CountSentToday() >= s.DailyLimit Then
            d.Allowed = False
            d.Deferred = True
            d.Reason = "وصلنا للحد اليومي (" & s.DailyLimit.ToString() & " رسالة)"
            Return d
        End If

        Return d
    End Function

#End Region

#Region "مهلة بين الرسائل (على مستوى التطبيق كله مش شاشة واحدة)"

    ''' <summary>
    ''' بيستنى دوره بين الرسائل: بيحجز slot في الداتابيز بشكل ذرّي (Atomic) عشان لو
    ''' أكتر من شاشة/أكتر من جهاز بيبعتوا في نفس اللحظة، كل واحد يأخذ دوره التالي من غير تكرار.
    ''' المدى العشوائي (أقل .. أقصى) مأخوذ من الإعدادات.
    ''' رسائل الاختبار بتعدّي من غير مهلة.
    ''' </summary>
    Public Async Function WaitForSendSlotAsync(kind As String) As Task
        Dim s = LoadGuardSettings()
        If Not s.Enabled OrElse kind = KindTest Then Return

        Dim minMs = Math.Max(0, s.MinDelaySec) * 1000
        ' maxMs is kept at or above minMs so the Next call below never receives a lower bound
        ' greater than its upper bound.
        Dim maxMs = Math.Max(minMs, s.MaxDelaySec * 1000)

        ' The gate is held across the delay as well, so callers inside this process queue one
        ' behind another. Other machines are ordered only by the database pointer.
        Await SlotGate.WaitAsync()
        Try
            ' بنحجز دور الرسالة اللي بعد دي: بنقفز المؤشر بفترة عشوائية ونستنى الفرق بين
            ' دلوقتي وموعدها (لو موعدها جه أو عدّى بنمشي فوراً)
            Dim waitMs As Integer = 0
            Try
                Dim gap As Integer
                ' The shared Random is locked because concurrent Next calls on one instance are
                ' not thread-safe.
                SyncLock Rnd
                    ' Random.Next excludes its upper bound, so the +1 lets maxMs itself be drawn.
                    ' With the defaults, the gap is 4000..12000 ms inclusive.
                    gap = Rnd.Next(minMs, maxMs + 1)
                End SyncLock
                Using cn = OpenConnection()
                    ' The single-row UPDATE reads and advances GuardNextAllowedAt in one
                    ' statement, so two machines calling at the same moment get different slots.
                    ' If the stored time is in the past, @mine becomes now and the wait is 0. If
                    ' it is now+5s, this caller waits 5000 ms and the pointer moves to now+5s+gap.
                    Using cmd As New SqlCommand("
DECLARE @mine DATETIME;
UPDATE dbo.WhatsAppConfig
SET @mine = CASE WHEN GuardNextAllowedAt IS NULL OR GuardNextAllowedAt < GETDATE() THEN GETDATE() ELSE GuardNextAllowedAt END,
    GuardNextAllowedAt = DATEADD(millisecond, @Gap, CASE WHEN GuardNextAllowedAt IS NULL OR GuardNextAllowedAt < GETDATE() THEN GETDATE() ELSE GuardNextAllowedAt END)
WHERE ID = 1;
SELECT DATEDIFF(millisecond, GETDATE(), @mine);", cn)
                        cmd.Parameters.AddWithValue("@Gap", gap)
                        waitMs = Convert.ToInt32(cmd.ExecuteScalar())
                    End Using
                End Using
            Catch
                ' If the reservation fails, the message goes out without any delay.
                waitMs = 0
            End Try
            ' However far ahead the reserved slot is, one call never waits more than 2 minutes.
            If waitMs > 0 Then Await Task.Delay(Math.Min(waitMs, 120000))
        Finally
            SlotGate.Release()
        End Try
    End Function

#End Region

#Region "السجل الدائم"

    ''' <summary>
    ''' بيسجّل كل محاولة إرسال للرسالة في سجل الواتساب الدائم (لعرض التاريخ وعدّ اللي اتبعت).
    ''' لو اترفضت الرسالة (تكرار/سقف/هدوء/إيقاف) برضه بتتسجل عشان يفضل في السجل.
    ''' <c>InvoiceNo</c> و <c>CustomerCode</c> اختياريين وبيتسجلوا مع الرسالة لو اتبعتوا.
    ''' </summary>
    Public Sub RecordSend(phone As String, kind As String, method As String, result As String, reason As String, message As String, Optional invoiceNo As String = "", Optional customerCode As String = "")
        Try
            Using cn = OpenConnection()
                Using cmd As New SqlCommand("INSERT dbo.WhatsAppSendLog(Phone, Kind, Method, Result, Reason, Preview, UserName, DeviceName, InvoiceNo, CustomerCode) VALUES (@P,@K,@M,@R,@Why,@Pre,@U,@D,@Inv,@Cust)", cn)
                    ' Blank invoice and customer values are stored as NULL and trimmed to the
                    ' 50-character column size.
                    cmd.Parameters.Add("@Inv", SqlDbType.NVarChar, 50).Value = If(String.IsNullOrWhiteSpace(invoiceNo), DirectCast(DBNull.Value, Object), Left(invoiceNo.Trim(), 50))
                    cmd.Parameters.Add("@Cust", SqlDbType.NVarChar, 50).Value = If(String.IsNullOrWhiteSpace(customerCode), DirectCast(DBNull.Value, Object), Left(customerCode.Trim(), 50))
                    cmd.Parameters.AddWithValue("@P", If(phone, ""))
                    cmd.Parameters.AddWithValue("@K", If(kind, ""))
                    cmd.Parameters.AddWithValue("@M", If(method, ""))
                    cmd.Parameters.AddWithValue("@R", result)
                    cmd.Parameters.AddWithValue("@Why", Left(If(reason, ""), 500))
                    ' Line breaks become spaces, and the preview is cut to the 200-character
                    ' column.
                    cmd.Parameters.AddWithValue("@Pre", Left((If(message, "")).Replace(vbCr, " ").Replace(vbLf, " "), 200))
                    cmd.Parameters.AddWithValue("@U", Environment.UserName)
                    cmd.Parameters.AddWithValue("@D", Environment.MachineName)
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch
            ' السجل مايعطلش الإرسال لو مش قادر يكتب
        End Try
    End Sub

    ''' <summary>
    ''' بيمسح سجل الإرسال القديم (أقدم من 6 شهور) عشان ماييبقاش حجمه مبالغ فيه.
    ''' بيشتغل مرة في اليوم بس (بيقفز لو اتنده أكتر من مرة).
    ''' بيشيل فقط الرسايل اللي نتيجتها مش "اتبعت"، وبالنسبة للرسايل اللي "اتبعت" بيكتفي
    ''' بمسح نص الرسالة (Preview) مع الاحتفاظ بالتاريخ والنتيجة عشان العدادات والإحصائيات.
    ''' </summary>
    Public Sub CleanupOldSendLog()
        ' The day is marked before the work runs, so a failed cleanup is not retried until the
        ' next day in this process.
        If _lastLogCleanupDay = Date.Today Then Return
        _lastLogCleanupDay = Date.Today
        Try
            Using cn = OpenConnection()
                ' Each statement touches at most 5000 rows per run, so a large backlog is cleared
                ' over several days. Rows marked sent are never deleted because the counts are
                ' built from them.
                Using cmd As New SqlCommand("
DECLARE @cut DATETIME = DATEADD(month, -6, GETDATE());
DELETE TOP (5000) FROM dbo.WhatsAppSendLog WHERE SentAt < @cut AND Result <> N'sent';
UPDATE TOP (5000) dbo.WhatsAppSendLog SET Preview = NULL WHERE SentAt < @cut AND Preview IS NOT NULL;", cn)
                    cmd.CommandTimeout = 60
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch
        End Try
    End Sub

    ''' <summary>بيجيب سجل الإرسال في مدة معينة للعرض</summary>
    Public Function LoadSendLog(fromDate As Date, toDate As Date) As DataTable
        Dim dt As New DataTable()
        Using cn = OpenConnection()
            Using cmd As New SqlCommand("SELECT TOP 2000 SentAt, ISNULL(Phone,N'') AS Phone, ISNULL(Kind,N'') AS Kind, ISNULL(Method,N'') AS Method, Result, ISNULL(Reason,N'') AS Reason, ISNULL(Preview,N'') AS Preview, ISNULL(UserName,N'') AS UserName, ISNULL(DeviceName,N'') AS DeviceName FROM dbo.WhatsAppSendLog WHERE SentAt >= @F AND SentAt < DATEADD(day,1,@T) ORDER BY SentAt DESC", cn)
                ' The end date is inclusive of its whole day, and at most the 2000 newest rows are
                ' returned.
                cmd.Parameters.Add("@F", SqlDbType.DateTime).Value = fromDate.Date
                cmd.Parameters.Add("@T", SqlDbType.DateTime).Value = toDate.Date
                Using r = cmd.ExecuteReader()
                    dt.Load(r)
                End Using
            End Using
        End Using
        Return dt
    End Function

    ''' <summary>بيعرّب نتيجة الإرسال للعرض</summary>
    Public Function ResultText(result As String) As String
        Select Case result
            Case "sent" : Return "اتبعت"
            Case "failed" : Return "فشل"
            Case "blocked" : Return "ممنوع (إيقاف)"
            Case "deferred" : Return "اتأجل"
            Case Else : Return result
        End Select
    End Function

    Private Function Left(value As String, length As Integer) As String
        ' The value must not be Nothing, which is why callers pass If(x, "").
        Return If(value.Length > length, value.Substring(0, length), value)
    End Function

    ''' <summary>
    ''' ياخد نص الرسالة التلقائية وبيحطّ فيه بصمة الإيقاف في الآخر — عشان العميل نفسه يقدر
    ''' يوقف الرسائل. لو النص فاضي أو فيه البصمة أصلاً يرجع زي ما هو.
    ''' </summary>
    Public Function WithOptOutFooter(message As String) As String
        If String.IsNullOrWhiteSpace(message) Then Return message
        ' Already having the footer returns the text unchanged, so wrapping twice adds nothing.
        If message.Contains(OptOutFooter) Then Return message
        ' The underscores render the footer in italics on WhatsApp.
        Return message.TrimEnd() & vbCrLf & vbCrLf & "_" & OptOutFooter & "_"
    End Function

#End Region

#Region "مسح ردود واتساب (لمّة) على الإيقاف"

    ''' <summary>
    ''' بيمسح آخر شوية محادثات جاية من واتساب (لمّة) عشان يلاقي ردود "إيقاف" من العملاء
    ''' ويضيفهم لقائمة الإيقاف تلقائياً.
    ''' </summary>
    Public Async Function ScanLammaOptOutsAsync() As Task(Of List(Of String))
        Dim added As New List(Of String)()
        ' An overlapping call returns an empty list at once. The flag is cleared in Finally, even
        ' on error.
        If _optOutScanBusy Then Return added
        _optOutScanBusy = True
        Try
            Dim cfg = LammaClient.TryLoadConfig()
            If cfg Is Nothing OrElse Not cfg.Enabled OrElse Not cfg.HasKey Then Return added

            Dim words = LoadGuardSettings().OptOutWords
            Dim convs = Await LammaClient.GetConversationsAsync(cfg, 30)
            For Each conv In convs
                ' بنركّز على اللي فيهم رسالة إيقاف (معاينة الآخر) وإنها حديثة (آخر يومين)
                If conv.LastMessageAt < Date.Now.AddDays(-2) Then Continue For
                If Not IsOptOutMessage(conv.Preview, words) Then Continue For
                If IsOptedOut(conv.Phone) Then Continue For

                Dim msgs = Await LammaClient.GetConversationMessagesAsync(cfg, conv.Id, 5)
                ' The customer's own latest inbound message among the last 5 must also be an
                ' opt-out, because the preview alone is not enough.
                Dim lastInbound = msgs.Where(Function(m) m.Inbound).OrderBy(Function(m) m.Timestamp).LastOrDefault()
                If lastInbound IsNot Nothing AndAlso IsOptOutMessage(lastInbound.Text, words) Then
                    If AddOptOut(conv.Phone, conv.Name, "رد على واتساب (لمّة)", lastInbound.Text, "") Then
                        ' Any error ends the scan quietly and returns the numbers added so far.
                        added.Add(If(conv.Name <> "", conv.Name & " (" & conv.Phone & ")", conv.Phone))
                    End If
                End If
            Next
        Catch
        Finally
            _optOutScanBusy = False
        End Try
        Return added
    End Function

#End Region

    ''' <summary>
    ''' These defaults match the column defaults added in EnsureGuardSchema.
    ''' </summary>
    Public Class GuardSettings
        Public Property DailyLimit As Integer = 150
        Public Property MinDelaySec As Integer = 4
        Public Property MaxDelaySec As Integer = 12
        Public Property QuietFrom As String = "22:00"
        Public Property QuietTo As String = "09:00"
        Public Property OptOutWords As String = DefaultOptOutWords
        Public Property Enabled As Boolean = True
    End Class

    Public Class GuardDecision
        ''' <summary>
        ''' A new decision allows sending, so CheckAllowed returns it untouched to mean "go ahead".
        ''' </summary>
        Public Property Allowed As Boolean = True
        Public Property Reason As String = ""
        Public Property Deferred As Boolean
    End Class
End Module
