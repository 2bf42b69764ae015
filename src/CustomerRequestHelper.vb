' Tracks customer requests for products the shop lacks, through a status lifecycle: waiting (0),
' arrived (1), notified (2), delivered (3) and cancelled (4). A request is saved with
' SaveCustomerRequest and moves to arrived when MarkCustomerRequestsArrivedForPurchase gives it
' incoming stock, oldest request first. SendArrivalNotificationsAsync then claims the arrived
' rows, sends one WhatsApp message per order and phone, and records the outcome.
' CheckCustomerRepliesAsync reads the replies and stamps confirmations.
' RunCustomerRequestMaintenanceAsync expires old reservations, reminds and auto-sends. Most entry
' points first call EnsureCustomerRequestSchema, whose per-database cache and the two busy flags
' are the only state shared in memory.
Imports System.Data.SqlClient
Imports System.Text

Public Module CustomerRequestHelper

    ''' <summary>
    ''' Values stored in CustomerRequest.Status. The SQL in this module writes the same numbers as
    ''' literals, such as "Status IN (0,1,2)" for open requests, so changing a value here means
    ''' editing every query too.
    ''' </summary>
    Public Const RequestWaiting As Integer = 0
    Public Const RequestArrived As Integer = 1
    Public Const RequestNotified As Integer = 2
    Public Const RequestDelivered As Integer = 3
    Public Const RequestCancelled As Integer = 4
    Public Const CustomerRequestsScreenKey As String = "customer_requests"
    ''' <summary>
    ''' Minutes after which a 'sending' claim set by SendArrivalNotificationsAsync counts as
    ''' abandoned, so another run may claim that request again.
    ''' </summary>
    Private Const NotifyClaimStaleMinutes As Integer = 5
    Private Const DelayBetweenSendsMs As Integer = 2500

    ''' <summary>
    ''' Used whenever the stored Company template is blank. BuildArrivalMessage fills the
    ''' single-value placeholders, and BuildGroupMessage fills {items} afterwards.
    ''' </summary>
    Public Const DefaultArrivalTemplate As String =
        "أهلاً {customerName} 🌷" & vbCrLf &
        "{items}" & vbCrLf &
        "وصل *{shopName}* ✅  رقم الطلب: {requestNo}" & vbCrLf & vbCrLf &
        "تحب نبعتهولك توصيل يا فندم؟" & vbCrLf &
        "رد بكلمة *ابعت* وهنجهّزه ونبعتهولك على طول، أو عدّي علينا تستلمه في أي وقت." & vbCrLf &
        "لو عندك أي استفسار ابعتلنا هنا وهنرد عليك."
    ''' <summary>
    ''' Comma-separated. IsConfirmReply also splits on the Arabic comma and normalizes each entry,
    ''' so spelling variants that differ only in alef or taa marbuta forms collapse to the same
    ''' word.
    ''' </summary>
    Public Const DefaultConfirmWords As String = "ابعت,ابعته,ابعتها,ابعتهولي,ايوه,ايوة,أيوه,أيوة,ايوا,اه,آه,نعم,تمام,موافق,اوكي,اوك,ok,okay,yes"

    ''' <summary>
    ''' Display list of the placeholders that BuildArrivalMessage and BuildGroupMessage replace. It
    ''' is not parsed anywhere in this module.
    ''' </summary>
    Public Const ArrivalTemplateVariables As String =
        "{customerName}  {items}  {productName}  {qty}  {requestNo}  {shopName}"

    ''' <summary>
    ''' Labels stored in CreatedSource and in the Source column of CustomerRequestLog, so they show
    ''' up in a request's history.
    ''' </summary>
    Public Const SourceRequestsScreen As String = "شاشة طلبات العملاء"
    Public Const SourcePosShortage As String = "فاتورة البيع — نقص رصيد"
    Public Const SourcePosGridMenu As String = "فاتورة البيع — كليك يمين"
    Public Const SourcePurchase As String = "فاتورة الشراء"

    ' وضع الإبلاغ بالوصول: سؤال / تلقائي+حوار / تلقائي صامت / تلقائي بدون رسالة
    Public Const ArrivalModeAsk As Integer = 0
    ''' <summary>
    ''' Stored in Company.CustomerRequestArrivalMode and clamped to 0..3 when read and written.
    ''' ArrivalModeShowsMessage and ArrivalModeAutoSends decode the value into its two flags.
    ''' </summary>
    Public Const ArrivalModeAutoSend As Integer = 1
    Public Const ArrivalModeSilent As Integer = 2
    Public Const ArrivalModeAutoSendWithMessage As Integer = 3

    ' وضع المنتج الناقص: سؤال / فتح الكشكول / مقفول
    Public Const ShortageModeAsk As Integer = 0
    ''' <summary>
    ''' Stored in Company.CustomerRequestShortageMode and clamped to 0..2 by its getter and setter.
    ''' </summary>
    Public Const ShortageModeOpenDirect As Integer = 1
    Public Const ShortageModeOff As Integer = 2

    ''' <summary>
    ''' Fixed text, not editable through Company. SendArrivalNotificationsAsync uses it instead of
    ''' the arrival template when isReminder is set, and the placeholders are replaced the same way.
    ''' </summary>
    Public Const ReminderTemplate As String =
        "أهلاً {customerName} 🌷" & vbCrLf &
        "بنفكّرك إن {items} لسه محجوز ليك في *{shopName}* — رقم الطلب: {requestNo}" & vbCrLf & vbCrLf &
        "تحب نبعتهولك؟ رد بكلمة *ابعت*، أو عدّي علينا تستلمه."

    ''' <summary>
    ''' Re-entry guards. While a maintenance pass or reply check runs, another call returns an empty
    ''' result at once, and each flag is cleared in its method's Finally block.
    ''' </summary>
    Private _maintenanceBusy As Boolean
    Private _replyCheckBusy As Boolean

    ''' <summary>
    ''' Keys of the form "DataSource|Database" whose schema script has already run in this process.
    ''' Comparison ignores case, so "SRV|Shop" and "srv|shop" count as one database.
    ''' </summary>
    Private ReadOnly _schemaReadyFor As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Guards only the set. The schema script runs outside the lock, and every statement in it is
    ''' guarded by an existence check, so running it twice adds nothing.
    ''' </summary>
    Private ReadOnly _schemaLock As New Object

    ''' <summary>
    ''' Input for SaveCustomerRequest. An ID of 0 inserts a new request, and an ID above 0 updates
    ''' that request if it is still open.
    ''' </summary>
    Public Class CustomerRequestInput
        Public Property ID As Integer
        Public Property CustomerCode As String = ""
        Public Property CustomerName As String = ""
        Public Property Phone As String = ""
        ''' <summary>
        ''' A null or non-positive value is stored as NULL, which makes a free-text request. Such
        ''' rows never match stock movements or invoice lines, and they are kept out of the shortage
        ''' notebook.
        ''' </summary>
        Public Property ProductID As Integer?
        Public Property ProductName As String = ""
        ''' <summary>
        ''' Quantity in base units, stored as DECIMAL(18,4).
        ''' </summary>
        Public Property RequestedBaseQty As Decimal
        ' مستوى الوحدة الأصلي اللي طلبه العميل (1/2/3) عشان نعرف بعديها يطلب بأي وحدة تجيبه
        Public Property UnitLevel As Integer?
        ''' <summary>
        ''' Null or non-positive is stored as NULL, and the stock queries treat NULL as any
        ''' warehouse.
        ''' </summary>
        Public Property WarehouseID As Integer?
        Public Property Notes As String = ""
        ' رقم الأوردر (واحد للطلب والفاتورة) — لو موجود بنحفظه على طول عشان تظهر عند التسليم
        Public Property OrderNo As Integer?
        ' مصدر التسجيل (شاشة طلبات العملاء / فاتورة البيع / فاتورة الشراء) — للأوردر المتكرر والسجل
        Public Property Source As String = SourceRequestsScreen
        ' أثناء إضافة طلب من طلبات العموم لأوردر متكرر: مفيش إضافة لكشكول النواقص
        Public Property SkipShortageNotebook As Boolean
    End Class

    ''' <summary>
    ''' Sent, Failed and Deferred count message groups, which can each cover several requests.
    ''' Skipped counts request ids that could not be claimed.
    ''' </summary>
    Public Class NotifyResult
        Public Property Sent As Integer
        Public Property Failed As Integer
        Public Property Skipped As Integer
        Public Property Deferred As Integer
        ''' <summary>
        ''' One entry per failed group, prefixed with the customer name. A deferral reason is added
        ''' only once, however many groups it hit.
        ''' </summary>
        Public Property Errors As New List(Of String)
    End Class

    ''' <summary>
    ''' One claimed request row ready to be sent. Targets are grouped by OrderNo and phone, so
    ''' several of them can share one message.
    ''' </summary>
    Private Class NotifyTarget
        Public Property ID As Integer
        Public Property CustomerName As String
        Public Property Phone As String
        Public Property ProductName As String
        ''' <summary>
        ''' The quantity already formatted by FormatRequestQty. It is the arrived quantity when one
        ''' is set, otherwise the requested quantity.
        ''' </summary>
        Public Property QtyText As String
        ''' <summary>
        ''' The request's OrderNo, or its own ID when OrderNo is NULL.
        ''' </summary>
        Public Property OrderNo As Integer
    End Class

    ''' <summary>
    ''' Counts from one maintenance pass. Reminded and AutoSent count message groups actually sent,
    ''' not requests.
    ''' </summary>
    Public Class MaintenanceResult
        Public Property Expired As Integer
        Public Property Reminded As Integer
        Public Property AutoSent As Integer
        Public Property AddedToShortage As Integer
    End Class

    ''' <summary>
    ''' Ready-to-show lines of the form "name — order number: reply text". A reply goes into at most
    ''' one of the three lists.
    ''' </summary>
    Public Class ReplyCheckResult
        Public Property Confirmations As New List(Of String)
        Public Property Questions As New List(Of String)
        Public Property OptOuts As New List(Of String)
    End Class

    ''' <summary>
    ''' One line of a sales invoice built from a request. BaseQty is the requested quantity capped
    ''' at Balance.
    ''' </summary>
    Public Class RequestInvoiceItem
        Public Property RequestID As Integer
        Public Property ProductID As Integer
        Public Property ProductCode As String = ""
        Public Property ProductName As String = ""
        Public Property BaseQty As Decimal
        Public Property Balance As Decimal
    End Class

    ''' <summary>
    ''' Result of BuildRequestInvoiceDraft. Items is empty whenever the chosen requests belong to
    ''' more than one customer, and Problems explains each row that was skipped or cut short.
    ''' </summary>
    Public Class RequestInvoiceDraft
        Public Property CustomerCode As String = ""
        Public Property CustomerName As String = ""
        Public Property Phone As String = ""
        Public Property Items As New List(Of RequestInvoiceItem)
        Public Property Problems As New List(Of String)
    End Class

#Region "رسالة الوصول — نص قابل للتعديل"

    ''' <summary>
    ''' GetCompanyTextSetting returns "" on any error, so a read failure also falls back to the
    ''' default template.
    ''' </summary>
    Public Function GetCustomerRequestArrivalTemplate(connectionString As String) As String
        Dim stored As String = GetCompanyTextSetting(connectionString, "CustomerRequestArrivalTemplate")
        Return If(String.IsNullOrWhiteSpace(stored), DefaultArrivalTemplate, stored)
    End Function

    Public Sub SetCustomerRequestArrivalTemplate(connectionString As String, value As String)
        ' A value equal to the default after trimming is stored as NULL, so companies that never
        ' changed the text keep following DefaultArrivalTemplate. A blank value is also stored as
        ' NULL.
        Dim custom As String = If(Not String.IsNullOrWhiteSpace(value) AndAlso value.Trim() <> DefaultArrivalTemplate.Trim(), value.Trim(), Nothing)
        SetCompanyTextSetting(connectionString, "CustomerRequestArrivalTemplate", custom)
    End Sub

    Public Function GetCustomerRequestConfirmWords(connectionString As String) As String
        Dim stored As String = GetCompanyTextSetting(connectionString, "CustomerRequestConfirmWords")
        Return If(String.IsNullOrWhiteSpace(stored), DefaultConfirmWords, stored)
    End Function

    Public Sub SetCustomerRequestConfirmWords(connectionString As String, value As String)
        ' Blank is stored as NULL, and GetCustomerRequestConfirmWords then returns
        ' DefaultConfirmWords.
        SetCompanyTextSetting(connectionString, "CustomerRequestConfirmWords", If(String.IsNullOrWhiteSpace(value), Nothing, value.Trim()))
    End Sub

    ''' <summary>
    ''' Reads the lowest-ID Company row. The column name is spliced into the SQL text, so only the
    ''' fixed names used in this module may be passed. NULL or no row gives "".
    ''' </summary>
    Private Function GetCompanyTextSetting(connectionString As String, column As String) As String
        Try
            Using cn As New SqlConnection(connectionString)
                cn.Open()
                EnsureCustomerRequestSchema(cn)
                Using cmd As New SqlCommand("SELECT TOP 1 " & column & " FROM dbo.Company ORDER BY ID", cn)
                    Dim o As Object = cmd.ExecuteScalar()
                    Return If(o Is Nothing OrElse o Is DBNull.Value, "", Convert.ToString(o))
                End Using
            End Using
        Catch
            ' Any failure, such as no connection or no Company table, reads as "", so the callers
            ' fall back to their defaults.
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' The UPDATE has no WHERE, so every Company row gets the value, while the readers take the
    ''' lowest-ID row. Unlike the getter, exceptions reach the caller.
    ''' </summary>
    Private Sub SetCompanyTextSetting(connectionString As String, column As String, value As String)
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            EnsureCustomerRequestSchema(cn)
            Using cmd As New SqlCommand("UPDATE dbo.Company SET " & column & "=@V", cn)
                cmd.Parameters.AddWithValue("@V", If(value Is Nothing, CObj(DBNull.Value), CObj(value)))
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>هل الرد ده تأكيد من العميل (ابعت/أيوه/…)؟ بيطبّع العربي ويقارن بالكلمات.</summary>
    Public Function IsConfirmReply(replyText As String, confirmWords As String) As Boolean
        ' Both the reply and every confirm word go through NormalizeArabic. For example, "أيوووه!"
        ' becomes "ايوووه!" and then "ايوه!", splits to the token "ايوه", and so matches the
        ' configured "أيوه".
        Dim reply As String = NormalizeArabic(replyText)
        If reply = "" Then Return False
        ' Splits on spaces, Latin and Arabic punctuation and line breaks, so "تمام، ابعته" yields
        ' the two tokens "تمام" and "ابعته".
        Dim tokens As String() = reply.Split({" "c, ","c, "."c, "!"c, "؟"c, "?"c, "،"c, ChrW(13), ChrW(10)}, StringSplitOptions.RemoveEmptyEntries)
        ' A null word list falls back to the defaults. An empty string does not fall back and
        ' produces no words, so the method returns False.
        Dim words As String() = If(confirmWords, DefaultConfirmWords).Split({","c, "،"c}, StringSplitOptions.RemoveEmptyEntries)
        For Each w In words
            Dim word As String = NormalizeArabic(w)
            If word = "" Then Continue For
            ' كلمة من كلمة واحدة لازم تكون مطابقة لتوكن كامل (عشان "ايه" ماتلخبطش مع "ايوه").
            If tokens.Contains(word) OrElse (word.Contains(" ") AndAlso reply.Contains(word)) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Trims, lowercases, maps أ إ آ to ا, ة to ه and ى to ي, and strips tatweel before collapsing
    ''' repeats. This lets spelling variants of the same word compare equal.
    ''' </summary>
    Private Function NormalizeArabic(text As String) As String
        Dim s As String = If(text, "").Trim().ToLowerInvariant()
        s = s.Replace("أ", "ا").Replace("إ", "ا").Replace("آ", "ا").Replace("ة", "ه").Replace("ى", "ي").Replace("ـ", "")
        ' فصّ الحروف المتكررة عشان "ايوه" و"ايووه" تتوحد
        Dim sb As New StringBuilder
        For Each ch As Char In s
            ' Only repeated letters collapse, so digits and punctuation keep their runs: "!!"
            ' stays "!!", while "okk" becomes "ok".
            If sb.Length > 0 AndAlso sb(sb.Length - 1) = ch AndAlso Char.IsLetter(ch) Then Continue For
            sb.Append(ch)
        Next
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Any value outside 0..4 comes back as its plain number, for example "7".
    ''' </summary>
    Public Function GetRequestStatusText(status As Integer) As String
        Select Case status
            Case RequestWaiting : Return "منتظر"
            Case RequestArrived : Return "وصل"
            Case RequestNotified : Return "تم الإبلاغ"
            Case RequestDelivered : Return "تم التسليم"
            Case RequestCancelled : Return "ملغي"
            Case Else : Return status.ToString()
        End Select
    End Function

#End Region

#Region "Schema"

    ''' <summary>
    ''' Forgets every database, so the next EnsureCustomerRequestSchema call on any connection runs
    ''' the full script again.
    ''' </summary>
    Public Sub ResetCustomerRequestSchemaCache()
        SyncLock _schemaLock
            _schemaReadyFor.Clear()
        End SyncLock
    End Sub

    ''' <summary>
    ''' The key combines the connection's server and database. The script runs outside the lock and
    ''' the key is added only after it succeeds, so a failing script is tried again on the next
    ''' call. Pass tr when the connection already has an open transaction, because SqlClient
    ''' requires commands on such a connection to be enlisted in it.
    ''' </summary>
    Public Sub EnsureCustomerRequestSchema(cn As SqlConnection, Optional tr As SqlTransaction = Nothing)
        Dim key As String = cn.DataSource & "|" & cn.Database
        SyncLock _schemaLock
            If _schemaReadyFor.Contains(key) Then Return
        End SyncLock
        EnsureCustomerRequestSchemaCore(cn, tr)
        SyncLock _schemaLock
            _schemaReadyFor.Add(key)
        End SyncLock
    End Sub

    ''' <summary>
    ''' One batch in which every statement is guarded by OBJECT_ID, sys.indexes or COL_LENGTH, so on
    ''' an up-to-date database it changes nothing. Company columns are added only when Company
    ''' exists. Their defaults are a 3-day reminder, a 7-day expiry, shortage adding on, and both
    ''' modes at 0.
    ''' </summary>
    Private Sub EnsureCustomerRequestSchemaCore(cn As SqlConnection, tr As SqlTransaction)
        Using cmd As New SqlCommand("
IF OBJECT_ID('dbo.CustomerRequest','U') IS NULL
CREATE TABLE dbo.CustomerRequest (
    ID INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    CustomerCode NVARCHAR(50) NULL,
    CustomerName NVARCHAR(150) NOT NULL,
    Phone NVARCHAR(30) NULL,
    ProductID INT NULL,
    ProductName NVARCHAR(250) NOT NULL,
    RequestedBaseQty DECIMAL(18,4) NOT NULL,
    WarehouseID INT NULL,
    RequestDate DATETIME NOT NULL CONSTRAINT DF_CustomerRequest_RequestDate DEFAULT(GETDATE()),
    CreatedBy NVARCHAR(100) NULL,
    Status INT NOT NULL CONSTRAINT DF_CustomerRequest_Status DEFAULT(0),
    ArrivedAt DATETIME NULL,
    ArrivedPurchaseID INT NULL,
    ArrivedBaseQty DECIMAL(18,4) NULL,
    NotifiedAt DATETIME NULL,
    NotifiedBy NVARCHAR(100) NULL,
    NotifyMethod NVARCHAR(30) NULL,
    NotifyCount INT NOT NULL CONSTRAINT DF_CustomerRequest_NotifyCount DEFAULT(0),
    NotifyState NVARCHAR(20) NULL,
    NotifyStateAt DATETIME NULL,
    DeliveredAt DATETIME NULL,
    DeliveredInvoiceID INT NULL,
    CancelledAt DATETIME NULL,
    CancelledBy NVARCHAR(100) NULL,
    CancelReason NVARCHAR(300) NULL,
    DepositAmount DECIMAL(18,2) NOT NULL CONSTRAINT DF_CustomerRequest_Deposit DEFAULT(0),
    Notes NVARCHAR(500) NULL);
IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name = 'IX_CustomerRequest_Product_Status')
    CREATE INDEX IX_CustomerRequest_Product_Status ON dbo.CustomerRequest(ProductID, Status);
IF OBJECT_ID('dbo.CustomerRequestNotification','U') IS NULL
CREATE TABLE dbo.CustomerRequestNotification (
    ID INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    RequestID INT NOT NULL,
    SentAt DATETIME NOT NULL CONSTRAINT DF_CustomerRequestNotification_SentAt DEFAULT(GETDATE()),
    Method NVARCHAR(30) NULL,
    Phone NVARCHAR(30) NULL,
    MessageText NVARCHAR(MAX) NULL,
    Success BIT NOT NULL,
    ErrorText NVARCHAR(1000) NULL,
    SentBy NVARCHAR(100) NULL,
    DeviceName NVARCHAR(100) NULL);
IF COL_LENGTH('dbo.CustomerRequest','OrderNo') IS NULL ALTER TABLE dbo.CustomerRequest ADD OrderNo INT NULL;
IF COL_LENGTH('dbo.CustomerRequest','CreatedDevice') IS NULL ALTER TABLE dbo.CustomerRequest ADD CreatedDevice NVARCHAR(100) NULL;
IF COL_LENGTH('dbo.CustomerRequest','CreatedSource') IS NULL ALTER TABLE dbo.CustomerRequest ADD CreatedSource NVARCHAR(100) NULL;
IF COL_LENGTH('dbo.CustomerRequest','NotifiedDevice') IS NULL ALTER TABLE dbo.CustomerRequest ADD NotifiedDevice NVARCHAR(100) NULL;
IF COL_LENGTH('dbo.CustomerRequest','DeliveredBy') IS NULL ALTER TABLE dbo.CustomerRequest ADD DeliveredBy NVARCHAR(100) NULL;
IF COL_LENGTH('dbo.CustomerRequest','TrkCancelledByEmployeeID') IS NULL ALTER TABLE dbo.CustomerRequest ADD TrkCancelledByEmployeeID INT NULL;
IF COL_LENGTH('dbo.CustomerRequest','TrkDeliveredByEmployeeID') IS NULL ALTER TABLE dbo.CustomerRequest ADD TrkDeliveredByEmployeeID INT NULL;
IF COL_LENGTH('dbo.CustomerRequest','TrkNotifiedByEmployeeID') IS NULL ALTER TABLE dbo.CustomerRequest ADD TrkNotifiedByEmployeeID INT NULL;
IF COL_LENGTH('dbo.CustomerRequest','LammaConversationId') IS NULL ALTER TABLE dbo.CustomerRequest ADD LammaConversationId NVARCHAR(60) NULL;
IF COL_LENGTH('dbo.CustomerRequest','CustomerReplyAt') IS NULL ALTER TABLE dbo.CustomerRequest ADD CustomerReplyAt DATETIME NULL;
IF COL_LENGTH('dbo.CustomerRequest','CustomerReplyText') IS NULL ALTER TABLE dbo.CustomerRequest ADD CustomerReplyText NVARCHAR(1000) NULL;
IF COL_LENGTH('dbo.CustomerRequest','CustomerConfirmedAt') IS NULL ALTER TABLE dbo.CustomerRequest ADD CustomerConfirmedAt DATETIME NULL;
IF COL_LENGTH('dbo.CustomerRequest','ReplyCheckedAt') IS NULL ALTER TABLE dbo.CustomerRequest ADD ReplyCheckedAt DATETIME NULL;
IF COL_LENGTH('dbo.CustomerRequest','ReminderSentAt') IS NULL ALTER TABLE dbo.CustomerRequest ADD ReminderSentAt DATETIME NULL;
IF COL_LENGTH('dbo.CustomerRequest','RequestUnitLevel') IS NULL ALTER TABLE dbo.CustomerRequest ADD RequestUnitLevel INT NULL;
IF COL_LENGTH('dbo.CustomerRequest','LammaOrderId') IS NULL ALTER TABLE dbo.CustomerRequest ADD LammaOrderId NVARCHAR(40) NULL;
IF COL_LENGTH('dbo.CustomerRequest','OutForDeliveryAt') IS NULL ALTER TABLE dbo.CustomerRequest ADD OutForDeliveryAt DATETIME NULL;
IF COL_LENGTH('dbo.CustomerRequest','OutInvoiceNo') IS NULL ALTER TABLE dbo.CustomerRequest ADD OutInvoiceNo NVARCHAR(50) NULL;
IF OBJECT_ID('dbo.LammaOrderStage','U') IS NULL
CREATE TABLE dbo.LammaOrderStage (
    LammaOrderId NVARCHAR(40) NOT NULL PRIMARY KEY,
    Stage NVARCHAR(30) NOT NULL,
    PushedAt DATETIME NOT NULL CONSTRAINT DF_LammaOrderStage_PushedAt DEFAULT(GETDATE()));
IF COL_LENGTH('dbo.CustomerRequest','ShortageNotebookAdded') IS NULL ALTER TABLE dbo.CustomerRequest ADD ShortageNotebookAdded BIT NOT NULL CONSTRAINT DF_CustomerRequest_ShortageAdded DEFAULT(0);
IF OBJECT_ID('dbo.Company','U') IS NOT NULL AND COL_LENGTH('dbo.Company','CustomerRequestReminderDays') IS NULL
    ALTER TABLE dbo.Company ADD CustomerRequestReminderDays INT NOT NULL CONSTRAINT DF_Company_CustomerRequestReminderDays DEFAULT(3);
IF OBJECT_ID('dbo.Company','U') IS NOT NULL AND COL_LENGTH('dbo.Company','CustomerRequestExpireDays') IS NULL
    ALTER TABLE dbo.Company ADD CustomerRequestExpireDays INT NOT NULL CONSTRAINT DF_Company_CustomerRequestExpireDays DEFAULT(7);
IF OBJECT_ID('dbo.Company','U') IS NOT NULL AND COL_LENGTH('dbo.Company','CustomerRequestAddToShortage') IS NULL
    ALTER TABLE dbo.Company ADD CustomerRequestAddToShortage BIT NOT NULL CONSTRAINT DF_Company_CustomerRequestAddToShortage DEFAULT(1);
IF OBJECT_ID('dbo.Company','U') IS NOT NULL AND COL_LENGTH('dbo.Company','CustomerRequestArrivalTemplate') IS NULL
    ALTER TABLE dbo.Company ADD CustomerRequestArrivalTemplate NVARCHAR(MAX) NULL;
IF OBJECT_ID('dbo.Company','U') IS NOT NULL AND COL_LENGTH('dbo.Company','CustomerRequestConfirmWords') IS NULL
    ALTER TABLE dbo.Company ADD CustomerRequestConfirmWords NVARCHAR(500) NULL;
IF OBJECT_ID('dbo.CustomerRequestLog','U') IS NULL
CREATE TABLE dbo.CustomerRequestLog (
    ID INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    RequestID INT NOT NULL,
    LoggedAt DATETIME NOT NULL CONSTRAINT DF_CustomerRequestLog_LoggedAt DEFAULT(GETDATE()),
    Action NVARCHAR(60) NOT NULL,
    UserName NVARCHAR(100) NULL,
    DeviceName NVARCHAR(100) NULL,
    Source NVARCHAR(100) NULL,
    Details NVARCHAR(1000) NULL);
IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name = 'IX_CustomerRequestLog_Request')
    CREATE INDEX IX_CustomerRequestLog_Request ON dbo.CustomerRequestLog(RequestID);
IF OBJECT_ID('dbo.Company','U') IS NOT NULL AND COL_LENGTH('dbo.Company','CustomerRequestArrivalMode') IS NULL
    ALTER TABLE dbo.Company ADD CustomerRequestArrivalMode INT NOT NULL CONSTRAINT DF_Company_CustomerRequestArrivalMode DEFAULT(0);
IF OBJECT_ID('dbo.Company','U') IS NOT NULL AND COL_LENGTH('dbo.Company','CustomerRequestShortageMode') IS NULL
    ALTER TABLE dbo.Company ADD CustomerRequestShortageMode INT NOT NULL CONSTRAINT DF_Company_CustomerRequestShortageMode DEFAULT(0);", cn, tr)
            cmd.ExecuteNonQuery()
        End Using
    End Sub
#End Region

#Region "سجل الإجراءات (من بدأها ومن أنهاها)"

    ''' <summary>يسجّل إجراء على طلب (تسجيل / إبلاغ / تسليم / إلغاء / واتساب…) في CustomerRequestLog.</summary>
    Public Sub LogCustomerRequest(cn As SqlConnection, tr As SqlTransaction, requestId As Integer,
                                  action As String, userName As String, source As String, Optional details As String = "")
        ' Runs on the caller's connection and transaction, so the log row commits or rolls back
        ' together with the change it describes. The schema is not ensured here, so callers must
        ' have done that. Blank user, source and details are stored as NULL, and the device is the
        ' local machine name.
        Using cmd As New SqlCommand("INSERT dbo.CustomerRequestLog(RequestID, Action, UserName, DeviceName, Source, Details) VALUES (@ID, @Action, @User, @Device, @Source, @Details)", cn, tr)
            cmd.Parameters.AddWithValue("@ID", requestId)
            cmd.Parameters.AddWithValue("@Action", action)
            cmd.Parameters.AddWithValue("@User", DbValue(userName))
            cmd.Parameters.AddWithValue("@Device", Environment.MachineName)
            cmd.Parameters.AddWithValue("@Source", DbValue(source))
            ' Details are cut to the 1000 characters the column holds.
            cmd.Parameters.AddWithValue("@Details", DbValue(If(details IsNot Nothing AndAlso details.Length > 1000, details.Substring(0, 1000), details)))
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>تسجيل إجراء بعيد زي إلغاء الفاتورة/صرف المرتجع (اختياري، في اتصال منفصل والأخطاء بتتجاهل).</summary>
    Public Sub LogCustomerRequest(connectionString As String, requestId As Integer, action As String, userName As String, source As String, Optional details As String = "")
        ' Opens its own connection and never calls EnsureCustomerRequestSchema, so on a database
        ' without the log table it quietly records nothing.
        Try
            Using cn As New SqlConnection(connectionString)
                cn.Open()
                LogCustomerRequest(cn, Nothing, requestId, action, userName, source, details)
            End Using
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Rows come back in time order, with ID breaking ties between equal timestamps. NULL text
    ''' columns come back as empty strings, and exceptions reach the caller.
    ''' </summary>
    Public Function LoadCustomerRequestHistory(connectionString As String, requestId As Integer) As DataTable
        Dim table As New DataTable
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            EnsureCustomerRequestSchema(cn)
            Using cmd As New SqlCommand("SELECT LoggedAt, Action, ISNULL(UserName,N'') AS UserName, ISNULL(DeviceName,N'') AS DeviceName, ISNULL(Source,N'') AS Source, ISNULL(Details,N'') AS Details FROM dbo.CustomerRequestLog WHERE RequestID=@ID ORDER BY LoggedAt, ID", cn)
                cmd.Parameters.AddWithValue("@ID", requestId)
                Using r As SqlDataReader = cmd.ExecuteReader()
                    table.Load(r)
                End Using
            End Using
        End Using
        Return table
    End Function

#End Region

#Region "أوضاع التشغيل (إعدادات)"

    ''' <summary>
    ''' True for mode 0 and mode 3.
    ''' </summary>
    Public Function ArrivalModeShowsMessage(mode As Integer) As Boolean
        Return mode = ArrivalModeAsk OrElse mode = ArrivalModeAutoSendWithMessage
    End Function

    ''' <summary>
    ''' True for mode 1 and mode 3. RunCustomerRequestMaintenanceAsync uses this to decide on
    ''' automatic arrival messages.
    ''' </summary>
    Public Function ArrivalModeAutoSends(mode As Integer) As Boolean
        Return mode = ArrivalModeAutoSend OrElse mode = ArrivalModeAutoSendWithMessage
    End Function

    ''' <summary>بيحوّل خيارين (يبيّن الرسالة؟ / يبعت تلقائي؟) لرقم الوضع المخزّن.</summary>
    Public Function ArrivalModeFromOptions(showMessage As Boolean, autoSend As Boolean) As Integer
        ' show+auto gives 3, auto only gives 1, show only gives 0, and neither gives 2. This is
        ' the reverse of the two functions above.
        If autoSend Then Return If(showMessage, ArrivalModeAutoSendWithMessage, ArrivalModeAutoSend)
        Return If(showMessage, ArrivalModeAsk, ArrivalModeSilent)
    End Function

    ''' <summary>
    ''' NULL and every failure read as 0. A read error therefore turns off expiry and reminders (0
    ''' days) and makes GetCustomerRequestAddToShortage return False.
    ''' </summary>
    Private Function GetCompanyIntSetting(connectionString As String, column As String) As Integer
        Try
            Using cn As New SqlConnection(connectionString)
                cn.Open()
                EnsureCustomerRequestSchema(cn)
                Using cmd As New SqlCommand("SELECT TOP 1 ISNULL(" & column & ",0) FROM dbo.Company ORDER BY ID", cn)
                    Dim o As Object = cmd.ExecuteScalar()
                    Return If(o Is Nothing OrElse o Is DBNull.Value, 0, Convert.ToInt32(o))
                End Using
            End Using
        Catch
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Like the text setter, this updates every Company row and lets exceptions through.
    ''' </summary>
    Private Sub SetCompanyIntSetting(connectionString As String, column As String, value As Integer)
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            EnsureCustomerRequestSchema(cn)
            Using cmd As New SqlCommand("UPDATE dbo.Company SET " & column & "=@V", cn)
                cmd.Parameters.AddWithValue("@V", value)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Public Function GetCustomerRequestArrivalMode(connectionString As String) As Integer
        ' Clamped so that a stored 7 reads as 3 and a stored -1 reads as 0.
        Return Math.Max(0, Math.Min(3, GetCompanyIntSetting(connectionString, "CustomerRequestArrivalMode")))
    End Function

    Public Sub SetCustomerRequestArrivalMode(connectionString As String, value As Integer)
        SetCompanyIntSetting(connectionString, "CustomerRequestArrivalMode", Math.Max(0, Math.Min(3, value)))
    End Sub

    Public Function GetCustomerRequestShortageMode(connectionString As String) As Integer
        Return Math.Max(0, Math.Min(2, GetCompanyIntSetting(connectionString, "CustomerRequestShortageMode")))
    End Function

    Public Sub SetCustomerRequestShortageMode(connectionString As String, value As Integer)
        SetCompanyIntSetting(connectionString, "CustomerRequestShortageMode", Math.Max(0, Math.Min(2, value)))
    End Sub

    ''' <summary>بيأكد جداول طلبات العملاء. بترجع False لو مقدرتش (الشاشة تبان فاضية بدل ما تقع).</summary>
    Public Function EnsureCustomerRequestSchema(connectionString As String) As Boolean
        Try
            Using cn As New SqlConnection(connectionString)
                cn.Open()
                EnsureCustomerRequestSchema(cn)
            End Using
            Return True
        Catch ex As Exception
            MessageBox.Show("تعذر تجهيز جداول طلبات العملاء." & vbCrLf & ex.Message, "طلبات العملاء", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

#End Region

#Region "هيلبر"

    ''' <summary>
    ''' Zero-pads to five digits, so 42 becomes "R-00042". Larger ids print in full, so 123456
    ''' becomes "R-123456".
    ''' </summary>
    Public Function FormatRequestNo(id As Integer) As String
        Return "R-" & id.ToString("00000")
    End Function

    ''' <summary>
    ''' Nothing and whitespace-only strings become DBNull. Every other value, including untrimmed
    ''' strings and zero, passes through unchanged.
    ''' </summary>
    Private Function DbValue(value As Object) As Object
        If value Is Nothing Then Return DBNull.Value
        Dim s As String = TryCast(value, String)
        If s IsNot Nothing AndAlso s.Trim() = "" Then Return DBNull.Value
        Return value
    End Function

#End Region

#Region "خرج للتوصيل (من فاتورة البيع)"

    ''' <summary>بيعلّم الطلبات المرتبطة بالفاتورة لما العميل يستلم/يدفع الفاتورة إن كلها خرجت للتوصيل.</summary>
    Public Sub MarkCustomerRequestsOutForDelivery(connectionString As String,
                                                  requestIds As IEnumerable(Of Integer),
                                                  customerCode As String,
                                                  productIds As IEnumerable(Of Integer),
                                                  invoiceNo As String,
                                                  actor As String)
        ' Non-positive and duplicate ids are dropped. The lists are joined straight into the SQL,
        ' which only ever holds integer text.
        Dim ids As List(Of Integer) = (If(requestIds, Enumerable.Empty(Of Integer)())).Where(Function(x) x > 0).Distinct().ToList()
        Dim prodIds As List(Of Integer) = (If(productIds, Enumerable.Empty(Of Integer)())).Where(Function(x) x > 0).Distinct().ToList()
        Dim code As String = (If(customerCode, "")).Trim()
        Dim conds As New List(Of String)
        If ids.Count > 0 Then conds.Add("ID IN (" & String.Join(",", ids) & ")")
        ' أوردر الكاشير مفيش فيه تعرّف أوتوماتيكي (العميل مجهول) — ما نقلبهوش أبدًا.
        If Not CashCustomerHelper.IsCashCustomerCode(code) AndAlso prodIds.Count > 0 Then
            conds.Add("(LammaOrderId IS NOT NULL AND RTRIM(ISNULL(CustomerCode,N''))=@Code AND ProductID IN (" & String.Join(",", prodIds) & "))")
        End If
        ' With nothing to match, the method returns without opening a connection.
        If conds.Count = 0 Then Return
        ' Every error is swallowed, so a failure leaves no marks and never disturbs the invoice
        ' flow that called in.
        Try
            Using cn As New SqlConnection(connectionString)
                cn.Open()
                EnsureCustomerRequestSchema(cn)
                Dim marked As New List(Of Integer)
                ' Only open requests (0–2) that are not yet marked are touched. Calling again with
                ' the same invoice therefore marks nothing and logs nothing twice, and OUTPUT
                ' returns exactly the rows to log.
                Using cmd As New SqlCommand("UPDATE dbo.CustomerRequest SET OutForDeliveryAt=GETDATE(), OutInvoiceNo=@Inv OUTPUT inserted.ID WHERE Status IN (0,1,2) AND OutForDeliveryAt IS NULL AND (" & String.Join(" OR ", conds) & ")", cn)
                    ' A null invoice number is stored as an empty string.
                    cmd.Parameters.AddWithValue("@Inv", If(invoiceNo, ""))
                    cmd.Parameters.AddWithValue("@Code", code)
                    Using r As SqlDataReader = cmd.ExecuteReader()
                        While r.Read()
                            marked.Add(r.GetInt32(0))
                        End While
                    End Using
                End Using
                For Each reqId As Integer In marked
                    LogCustomerRequest(cn, Nothing, reqId, "خرج للتوصيل", actor, "فاتورة البيع", "فاتورة " & invoiceNo)
                Next
            End Using
        Catch
        End Try
    End Sub

#End Region

#Region "تسجيل عميل جديد من الطلبات (سريع)"

    ''' <summary>بيسجّل عميل جديد بالاسم والتليفون — أو بيرجّع الموجود لو الرقم متسجل قبل كده.</summary>
    Public Function RegisterQuickCustomer(connectionString As String, name As String, phone As String, actor As String, Optional remarks As String = "", Optional homeDelivery As Boolean = False, Optional ByVal address As String = "") As Tuple(Of String, String, String, Boolean)
        ' Tuple: كود العميل، الاسم، التليفون، هل اتسجل عميل جديد
        name = (If(name, "")).Trim()
        ' Returns (customer code, name, phone, created). created is False when an existing
        ' customer with the same phone is found.
        phone = (If(phone, "")).Trim()
        If name = "" Then Throw New InvalidOperationException("اكتب اسم العميل.")
        ' Keeps only the digits, then the last 10. For example, "+20 100-123-4567" gives
        ' "201001234567" and then the key "1001234567".
        Dim digits As String = New String((phone).Where(Function(c) Char.IsDigit(c)).ToArray())
        Dim phoneKey As String = If(digits.Length > 10, digits.Substring(digits.Length - 10), digits)
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' An exclusive application lock owned by the transaction, waiting at most 10 seconds.
            ' It is released at commit or rollback, so only one machine at a time can
            ' find-or-create a customer.
            Using tr As SqlTransaction = cn.BeginTransaction(IsolationLevel.ReadCommitted)
                Try
                    Using lockCmd As New SqlCommand("DECLARE @r INT; EXEC @r = sp_getapplock @Resource=N'TorreVel.CustomerCreate', @LockMode='Exclusive', @LockOwner='Transaction', @LockTimeout=10000; SELECT @r", cn, tr)
                        ' sp_getapplock returns a negative code when it cannot get the lock, and
                        ' that is turned into a TimeoutException with a retry message.
                        If Convert.ToInt32(lockCmd.ExecuteScalar()) < 0 Then Throw New TimeoutException("جهاز تاني بيسجل عميل دلوقتي — حاول تاني.")
                    End Using
                    ' The lookup runs only when the key has at least 8 digits, so a short or empty
                    ' phone always creates a new customer.
                    If phoneKey.Length >= 8 Then
                        ' Strips spaces, hyphens and plus signs from the stored ContactNo and
                        ' compares its last 10 characters with the key. Cash-customer codes are
                        ' excluded, and the lowest ID wins when several rows match.
                        Using findCmd As New SqlCommand("SELECT TOP 1 RTRIM(CustomerID), RTRIM(ISNULL([Name],N'')), RTRIM(ISNULL(ContactNo,N'')) FROM dbo.Customer WHERE RTRIM(CustomerID) NOT IN (" & CashCustomerHelper.CashCustomerCodesSqlList() & ") AND RIGHT(REPLACE(REPLACE(REPLACE(ISNULL(ContactNo,N''),N' ',N''),N'-',N''),N'+',N''),10) = @Key ORDER BY ID", cn, tr)
                            findCmd.Parameters.AddWithValue("@Key", phoneKey)
                            Using r As SqlDataReader = findCmd.ExecuteReader()
                                If r.Read() Then
                                    Dim existing As Tuple(Of String, String, String, Boolean) = Tuple.Create(r.GetString(0), r.GetString(1), r.GetString(2), False)
                                    ' The reader is closed before committing, because the
                                    ' connection cannot commit while a reader is still open on it.
                                    r.Close()
                                    tr.Commit()
                                    Return existing
                                End If
                            End Using
                        End Using
                    End If
                    ' Runs only after the phone lookup missed, so an existing customer is returned
                    ' without this check.
                    BranchReadOnlyHelper.EnsureMasterDataEditableHere(connectionString, "تسجيل عميل جديد")
                    Dim id As Integer
                    ' UPDLOCK and HOLDLOCK keep the range locked until commit, so the next ID
                    ' cannot be taken twice. An empty table gives 1.
                    Using maxCmd As New SqlCommand("SELECT ISNULL(MAX(ID),0) + 1 FROM dbo.Customer WITH (UPDLOCK, HOLDLOCK)", cn, tr)
                        id = Convert.ToInt32(maxCmd.ExecuteScalar())
                    End Using
                    ' The visible customer code comes from CodeNumberingHelper and is separate
                    ' from the numeric ID.
                    Dim invCode As String = CodeNumberingHelper.NextNumericCode(cn, tr, "Customer", "CustomerID", "CustomerSearchCode")
                    Using insCmd As New SqlCommand("INSERT INTO dbo.Customer(ID, CustomerID, [Name], Gender, Address, City, State, ZipCode, ContactNo, EmailID, Remarks, CustomerType, PaymentMethodCode) VALUES (@ID, @Code, @Name, N'', @Address, N'', N'', N'', @Phone, N'', @Remarks, N'Regular', @Pay)", cn, tr)
                        insCmd.Parameters.AddWithValue("@Address", (If(address, "")).Trim())
                        insCmd.Parameters.AddWithValue("@Pay", If(homeDelivery, 2, 1))
                        insCmd.Parameters.AddWithValue("@ID", id)
                        insCmd.Parameters.AddWithValue("@Code", invCode)
                        insCmd.Parameters.AddWithValue("@Name", name)
                        insCmd.Parameters.AddWithValue("@Phone", phone)
                        ' The default remark is used when none is given, and " — " plus the actor
                        ' is appended when an actor is known.
                        insCmd.Parameters.AddWithValue("@Remarks", If(String.IsNullOrWhiteSpace(remarks), "اتسجل من طلبات العملاء", remarks.Trim()) & If(String.IsNullOrWhiteSpace(actor), "", " — " & actor.Trim()))
                        insCmd.ExecuteNonQuery()
                    End Using
                    tr.Commit()
                    ' Returns the trimmed name and phone as typed, not the digit key.
                    Return Tuple.Create(invCode, name, phone, True)
                Catch
                    ' The rollback is wrapped so that its own failure cannot hide the original
                    ' exception, which is rethrown.
                    Try : tr.Rollback() : Catch : End Try
                    Throw
                End Try
            End Using
        End Using
    End Function

#End Region

#Region "تسجيل / تعديل / إلغاء الطلبات"

    Public Function SaveCustomerRequest(connectionString As String, input As CustomerRequestInput, actor As String) As Integer
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            EnsureCustomerRequestSchema(cn)
            Dim sql As String
            ' An update only applies to open requests. The trailing SELECT returns @ID when
            ' exactly one row changed and 0 otherwise, so a closed or missing request saves
            ' nothing and logs nothing. OrderNo and CreatedSource are not changed by an update.
            If input.ID > 0 Then
                sql = "UPDATE dbo.CustomerRequest SET CustomerCode=@Code, CustomerName=@Name, Phone=@Phone, " &
                      "ProductID=@ProductID, ProductName=@ProductName, RequestedBaseQty=@Qty, RequestUnitLevel=@UnitLevel, WarehouseID=@WarehouseID, Notes=@Notes " &
                      "WHERE ID=@ID AND Status IN (0,1,2); SELECT CASE WHEN @@ROWCOUNT = 1 THEN @ID ELSE 0 END;"
            Else
                ' When no order number is given, the new row's OrderNo is set to its own ID, so a
                ' single request is its own order.
                sql = "INSERT dbo.CustomerRequest(CustomerCode, CustomerName, Phone, ProductID, ProductName, RequestedBaseQty, RequestUnitLevel, " &
                      "WarehouseID, CreatedBy, Notes, OrderNo, CreatedDevice, CreatedSource) " &
                      "VALUES (@Code, @Name, @Phone, @ProductID, @ProductName, @Qty, @UnitLevel, @WarehouseID, @By, @Notes, @OrderNo, @Device, @Source); " &
                      "DECLARE @NewID INT = CAST(SCOPE_IDENTITY() AS INT); " &
                      "UPDATE dbo.CustomerRequest SET OrderNo = @NewID WHERE ID = @NewID AND OrderNo IS NULL; " &
                      "SELECT @NewID;"
            End If
            Dim id As Integer
            Using tr As SqlTransaction = cn.BeginTransaction()
                Using cmd As New SqlCommand(sql, cn, tr)
                    ' An OrderNo of 0 or less is stored as NULL, and the batch then replaces it
                    ' with the new ID.
                    cmd.Parameters.AddWithValue("@OrderNo", If(input.OrderNo.HasValue AndAlso input.OrderNo.Value > 0, CObj(input.OrderNo.Value), DBNull.Value))
                    cmd.Parameters.AddWithValue("@Device", Environment.MachineName)
                    cmd.Parameters.AddWithValue("@Source", DbValue(input.Source))
                    cmd.Parameters.AddWithValue("@ID", input.ID)
                    cmd.Parameters.AddWithValue("@Code", DbValue(input.CustomerCode))
                    cmd.Parameters.AddWithValue("@Name", If(input.CustomerName, "").Trim())
                    cmd.Parameters.AddWithValue("@Phone", DbValue(input.Phone))
                    cmd.Parameters.AddWithValue("@ProductID", If(input.ProductID.HasValue AndAlso input.ProductID.Value > 0, CObj(input.ProductID.Value), DBNull.Value))
                    cmd.Parameters.AddWithValue("@ProductName", If(input.ProductName, "").Trim())
                    ' Precision and scale are set explicitly to match the DECIMAL(18,4) column.
                    cmd.Parameters.Add("@Qty", SqlDbType.Decimal).Value = input.RequestedBaseQty
                    cmd.Parameters("@Qty").Precision = 18
                    cmd.Parameters("@Qty").Scale = 4
                    ' Only unit levels 1 to 3 are kept, and anything else is stored as NULL.
                    cmd.Parameters.AddWithValue("@UnitLevel", If(input.UnitLevel.HasValue AndAlso input.UnitLevel.Value >= 1 AndAlso input.UnitLevel.Value <= 3, CObj(input.UnitLevel.Value), DBNull.Value))
                    cmd.Parameters.AddWithValue("@WarehouseID", If(input.WarehouseID.HasValue AndAlso input.WarehouseID.Value > 0, CObj(input.WarehouseID.Value), DBNull.Value))
                    cmd.Parameters.AddWithValue("@By", DbValue(actor))
                    cmd.Parameters.AddWithValue("@Notes", DbValue(input.Notes))
                    Dim scalar As Object = cmd.ExecuteScalar()
                    id = If(scalar Is Nothing OrElse scalar Is DBNull.Value, 0, Convert.ToInt32(scalar))
                End Using
                If id > 0 Then
                    ' Details read "name | phone | product × qty", with the quantity trimmed to
                    ' two decimals, so 2.5000 shows as "2.5".
                    LogCustomerRequest(cn, tr, id, If(input.ID > 0, "تعديل الطلب", "تسجيل الطلب"),
                                       actor, input.Source,
                                       input.CustomerName & " | " & input.Phone & " | " & input.ProductName & " × " & input.RequestedBaseQty.ToString("0.##"))
                End If
                tr.Commit()
                ' الإضافة للكشكول بعد السيف (مش جوه الترانزاكشن) عشان مشاكل الإعدادات ماتعطلش حفظ الطلب
                If id > 0 AndAlso input.ID = 0 AndAlso input.ProductID.HasValue AndAlso input.ProductID.Value > 0 AndAlso Not input.SkipShortageNotebook AndAlso GetCustomerRequestAddToShortage(connectionString) Then
                    AddRequestToShortageNotebook(connectionString, id, input.ProductID.Value, input.WarehouseID, input.CustomerName, If(input.OrderNo.HasValue, input.OrderNo.Value, id), actor)
                End If
            End Using
            Return id
        End Using
    End Function

    ''' <summary>
    ''' Only open requests (0–2) change. The reason is stored on the row and also logged with a
    ''' prefix.
    ''' </summary>
    Public Sub CancelCustomerRequests(connectionString As String, ids As IEnumerable(Of Integer), reason As String, actor As String)
        SetStatusForIds(connectionString, ids,
                        "UPDATE dbo.CustomerRequest SET Status=4, CancelledAt=GETDATE(), CancelledBy=@By, TrkCancelledByEmployeeID=" & UserTrackingHelper.TrackActorSql("@By") & ", CancelReason=@Reason " &
                        "WHERE ID=@ID AND Status IN (0,1,2)",
                        actor, reason,
                        "إلغاء الطلب",
                        If(String.IsNullOrWhiteSpace(reason), "", "السبب: " & reason))
    End Sub

    ''' <summary>
    ''' Sets status 3 without any invoice link, so DeliveredInvoiceID stays NULL.
    ''' </summary>
    Public Sub MarkCustomerRequestsDeliveredManually(connectionString As String, ids As IEnumerable(Of Integer), actor As String)
        SetStatusForIds(connectionString, ids,
                        "UPDATE dbo.CustomerRequest SET Status=3, DeliveredAt=GETDATE(), DeliveredBy=@By, TrkDeliveredByEmployeeID=" & UserTrackingHelper.TrackActorSql("@By") & " WHERE ID=@ID AND Status IN (0,1,2)",
                        actor, "",
                        "تم التسليم (يدوي)", "")
    End Sub

    ''' <summary>
    ''' Raising NotifyCount above 0 keeps these requests out of the automatic arrival send, which
    ''' only picks NotifyCount=0.
    ''' </summary>
    Public Sub MarkCustomerRequestsNotifiedManually(connectionString As String, ids As IEnumerable(Of Integer), actor As String)
        SetStatusForIds(connectionString, ids,
                        "UPDATE dbo.CustomerRequest SET Status=2, NotifiedAt=GETDATE(), NotifiedBy=@By, TrkNotifiedByEmployeeID=" & UserTrackingHelper.TrackActorSql("@By") & ", NotifiedDevice=HOST_NAME(), NotifyMethod=N'يدوي', NotifyCount=NotifyCount+1 " &
                        "WHERE ID=@ID AND Status IN (0,1,2)",
                        actor, "",
                        "تم الإبلاغ يدويًا", "تليفون / يدوي")
    End Sub

    Private Sub SetStatusForIds(connectionString As String, ids As IEnumerable(Of Integer), sql As String,
                                actor As String, reason As String, logAction As String, logDetails As String)
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            EnsureCustomerRequestSchema(cn)
            Using tr As SqlTransaction = cn.BeginTransaction()
                For Each id As Integer In ids
                    Using cmd As New SqlCommand(sql, cn, tr)
                        cmd.Parameters.AddWithValue("@ID", id)
                        cmd.Parameters.AddWithValue("@By", DbValue(actor))
                        cmd.Parameters.AddWithValue("@Reason", DbValue(reason))
                        If cmd.ExecuteNonQuery() = 1 Then
                            LogCustomerRequest(cn, tr, id, logAction, actor, SourceRequestsScreen, logDetails)
                        End If
                    End Using
                Next
                tr.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>بيسلّم طلبات مرتبطة باليد مع رقم فاتورة البيع (الفاتورة بتقدر تحتوي أكتر من منتج/طلب).</summary>
    Public Function MarkCustomerRequestsDeliveredByIds(connectionString As String, ids As IEnumerable(Of Integer), invoiceNo As String, actor As String) As Integer
        Dim count As Integer = 0
        Try
            Using cn As New SqlConnection(connectionString)
                cn.Open()
                EnsureCustomerRequestSchema(cn)
                Using tr As SqlTransaction = cn.BeginTransaction()
                    For Each id As Integer In ids
                        Using cmd As New SqlCommand("
UPDATE r SET Status=3, DeliveredAt=GETDATE(), DeliveredInvoiceID=ii.Inv_ID, DeliveredBy=@By, TrkDeliveredByEmployeeID=" & UserTrackingHelper.TrackActorSql("@By") & "
FROM dbo.CustomerRequest r JOIN dbo.InvoiceInfo ii ON RTRIM(ii.InvoiceNo) = @InvoiceNo
WHERE r.ID=@ID AND r.Status IN (0,1,2)
  AND (r.ProductID IS NULL OR EXISTS (SELECT 1 FROM dbo.Invoice_Product ip WHERE ip.InvoiceID = ii.Inv_ID AND ip.ProductID = r.ProductID));", cn, tr)
                            cmd.Parameters.AddWithValue("@ID", id)
                            cmd.Parameters.AddWithValue("@InvoiceNo", If(invoiceNo, "").Trim())
                            cmd.Parameters.AddWithValue("@By", DbValue(actor))
                            If cmd.ExecuteNonQuery() = 1 Then
                                count += 1
                                LogCustomerRequest(cn, tr, id, "تم التسليم بفاتورة بيع", actor, "فاتورة البيع", "فاتورة " & invoiceNo)
                            End If
                        End Using
                    Next
                    tr.Commit()
                End Using
            End Using
        Catch
            count = 0
        End Try
        Return count
    End Function

    ''' <summary>
    ''' Result of an arrival run. ProductCount and CustomerCount are distinct counts over the
    ''' requests that actually moved to arrived.
    ''' </summary>
    Public Class ArrivedRequestsSummary
        Public Property RequestIds As New List(Of Integer)
        Public Property ProductCount As Integer
        Public Property CustomerCount As Integer
    End Class

    ''' <summary>لما فاتورة الشراء تتحفظ: بنعتبر طلبات العملاء اللي على الأصناف دي وصلت (لحد الكمية اللي اتشحنت).</summary>
    Public Function MarkCustomerRequestsArrivedForPurchase(connectionString As String, purchaseId As Integer, Optional actor As String = "") As ArrivedRequestsSummary
        Dim result As New ArrivedRequestsSummary
        ' A non-positive purchase id returns an empty summary without touching the database. Any
        ' other error propagates and rolls back the whole allocation.
        If purchaseId <= 0 Then Return result
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            EnsureCustomerRequestSchema(cn)
            Using tr As SqlTransaction = cn.BeginTransaction()
                Dim items As New DataTable
                ' Picks the product and warehouse pairs that this purchase's MovementType 3
                ' movements add to, counting only pairs with a positive net quantity and a waiting
                ' request that is not tied to another warehouse.
                Using cmd As New SqlCommand("
SELECT m.ProductID, m.WarehouseID
FROM dbo.StockMovement m
WHERE m.ReferenceID = @ID AND m.MovementType = 3
  AND EXISTS (SELECT 1 FROM dbo.CustomerRequest r WHERE r.ProductID = m.ProductID AND r.Status = 0
              AND (r.WarehouseID IS NULL OR r.WarehouseID = m.WarehouseID))
GROUP BY m.ProductID, m.WarehouseID
HAVING SUM(m.SignedQty) > 0;", cn, tr)
                    cmd.Parameters.AddWithValue("@ID", purchaseId)
                    Using r As SqlDataReader = cmd.ExecuteReader()
                        items.Load(r)
                    End Using
                End Using

                Dim productIds As New HashSet(Of Integer)
                Dim customerKeys As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
                For Each row As DataRow In items.Rows
                    Dim productId As Integer = Convert.ToInt32(row("ProductID"))
                    Dim warehouseValue As Object = row("WarehouseID")
                    Dim remaining As Decimal
                    ' الحالة المنطقية (1/2) متعلمة "وصل" بس السحب الفعلي بيحصل عند "تم التسليم" (3).
                    Using remCmd As New SqlCommand("
SELECT ISNULL((SELECT SUM(SignedQty) FROM dbo.StockMovement WHERE ProductID=@P AND (@W IS NULL OR WarehouseID=@W)), 0)
     - ISNULL((SELECT SUM(ISNULL(ArrivedBaseQty, RequestedBaseQty)) FROM dbo.CustomerRequest
               WHERE ProductID=@P AND Status IN (1,2) AND (WarehouseID IS NULL OR @W IS NULL OR WarehouseID=@W)), 0);", cn, tr)
                        remCmd.Parameters.AddWithValue("@P", productId)
                        remCmd.Parameters.AddWithValue("@W", warehouseValue)
                        remaining = Convert.ToDecimal(remCmd.ExecuteScalar())
                    End Using
                    ' Nothing free means this product's waiting requests stay waiting.
                    If remaining <= 0 Then Continue For

                    Dim waiting As New DataTable
                    ' Oldest requests come first. UPDLOCK holds these rows until commit, so two
                    ' purchases saved at the same time cannot hand out the same requests.
                    Using cmd As New SqlCommand("
SELECT ID, RequestedBaseQty, ISNULL(CustomerCode, N'') + N'|' + ISNULL(Phone, N'') + N'|' + CustomerName AS CustomerKey
FROM dbo.CustomerRequest WITH (UPDLOCK)
WHERE ProductID=@P AND Status=0 AND (WarehouseID IS NULL OR WarehouseID=@W)
ORDER BY RequestDate, ID;", cn, tr)
                        cmd.Parameters.AddWithValue("@P", productId)
                        cmd.Parameters.AddWithValue("@W", warehouseValue)
                        Using r As SqlDataReader = cmd.ExecuteReader()
                            waiting.Load(r)
                        End Using
                    End Using

                    For Each reqRow As DataRow In waiting.Rows
                        If remaining <= 0 Then Exit For
                        Dim requiredQty As Decimal = Convert.ToDecimal(reqRow("RequestedBaseQty"))
                        ' Requests are filled in order until stock runs out. With 6 free and
                        ' waiting requests of 4 and 5, the first gets 4, the second is marked
                        ' arrived with only 2, and the loop stops.
                        Dim arrivedQty As Decimal = Math.Min(requiredQty, remaining)
                        ' Status=0 is checked again, so a row changed since the read is not
                        ' counted and does not consume quantity.
                        Using upd As New SqlCommand("UPDATE dbo.CustomerRequest SET Status=1, ArrivedAt=GETDATE(), ArrivedPurchaseID=@Purchase, ArrivedBaseQty=@Qty WHERE ID=@ID AND Status=0", cn, tr)
                            upd.Parameters.AddWithValue("@Purchase", purchaseId)
                            upd.Parameters.Add("@Qty", SqlDbType.Decimal).Value = arrivedQty
                            upd.Parameters("@Qty").Precision = 18
                            upd.Parameters("@Qty").Scale = 4
                            upd.Parameters.AddWithValue("@ID", reqRow("ID"))
                            If upd.ExecuteNonQuery() = 1 Then
                                remaining -= arrivedQty
                                LogCustomerRequest(cn, tr, Convert.ToInt32(reqRow("ID")), "وصل الصنف", actor, SourcePurchase,
                                                   "فاتورة شراء رقم " & purchaseId.ToString() &
                                                   " — الكمية المحجوزة " & arrivedQty.ToString("0.##") & " من " & requiredQty.ToString("0.##"))
                                result.RequestIds.Add(Convert.ToInt32(reqRow("ID")))
                                productIds.Add(productId)
                                ' The key joins code, phone and name, so one customer with several
                                ' requests counts once.
                                customerKeys.Add(Convert.ToString(reqRow("CustomerKey")))
                            End If
                        End Using
                    Next
                Next

                tr.Commit()
                result.ProductCount = productIds.Count
                result.CustomerCount = customerKeys.Count
            End Using
        End Using
        Return result
    End Function

    ''' <summary>فاتورة بيع عادية لعميل (مش طلبات العملاء): لو العميل ده عنده طلبات نشطة للفاتورة دي، بنسلّمها أوتوماتيك.</summary>
    Public Function MarkCustomerRequestsDeliveredForInvoice(connectionString As String, customerCode As String, invoiceNo As String, Optional actor As String = "") As Integer
        ' Blank customer code or invoice number returns 0 without a connection.
        If String.IsNullOrWhiteSpace(customerCode) OrElse String.IsNullOrWhiteSpace(invoiceNo) Then Return 0
        Try
            Using cn As New SqlConnection(connectionString)
                cn.Open()
                ' لو جدول طلبات العملاء لسه متعملش على قاعدة البيانات دي
                '   مافيش أي طلبات — نتجاهل ونكمل الفاتورة عادي.
                Using ck As New SqlCommand("SELECT CASE WHEN OBJECT_ID('dbo.CustomerRequest','U') IS NULL THEN 0 ELSE 1 END", cn)
                    If Convert.ToInt32(ck.ExecuteScalar()) = 0 Then Return 0
                End Using
                ' The schema is ensured only when the table already exists, so a normal sale never
                ' creates the request tables.
                EnsureCustomerRequestSchema(cn)
                Dim ids As New List(Of Integer)
                ' Delivers every open request of this customer whose product is on the invoice.
                ' Free-text requests never match, because comparing with a NULL ProductID is never
                ' true.
                Using cmd As New SqlCommand("
UPDATE r SET Status=3, DeliveredAt=GETDATE(), DeliveredInvoiceID=ii.Inv_ID, DeliveredBy=@By, TrkDeliveredByEmployeeID=" & UserTrackingHelper.TrackActorSql("@By") & "
OUTPUT inserted.ID
FROM dbo.CustomerRequest r
JOIN dbo.InvoiceInfo ii ON RTRIM(ii.InvoiceNo) = @InvoiceNo
WHERE r.Status IN (0,1,2) AND RTRIM(ISNULL(r.CustomerCode,N'')) = @Code
  AND EXISTS (SELECT 1 FROM dbo.Invoice_Product ip WHERE ip.InvoiceID = ii.Inv_ID AND ip.ProductID = r.ProductID);", cn)
                    cmd.Parameters.AddWithValue("@InvoiceNo", (invoiceNo).Trim())
                    cmd.Parameters.AddWithValue("@Code", (customerCode).Trim())
                    cmd.Parameters.AddWithValue("@By", DbValue(actor))
                    Using r As SqlDataReader = cmd.ExecuteReader()
                        While r.Read()
                            ids.Add(r.GetInt32(0))
                        End While
                    End Using
                End Using
                For Each reqId As Integer In ids
                    LogCustomerRequest(cn, Nothing, reqId, "تم التسليم بفاتورة بيع", actor, "فاتورة البيع", "فاتورة " & invoiceNo.Trim() & " — نفس العميل")
                Next
                Return ids.Count
            End Using
        Catch
            ' Any error reads as no deliveries, so the sale itself goes on.
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' ReservedBaseQty is the total held by other customers. CustomerNames holds up to three names
    ''' for display.
    ''' </summary>
    Public Class ReservedQtyInfo
        Public Property ReservedBaseQty As Decimal
        Public Property CustomerNames As String = ""
    End Class

    ''' <summary>كمية محجوزة للـ طلبات تانية (مش للعميل الحالي) على نفس المنتج في المخزن.</summary>
    Public Function GetReservedQtyForOthers(connectionString As String, productId As Integer, warehouseId As Integer?, currentCustomerCode As String) As ReservedQtyInfo
        Dim result As New ReservedQtyInfo
        Try
            Using cn As New SqlConnection(connectionString)
                cn.Open()
                Using cmd As New SqlCommand("
IF OBJECT_ID('dbo.CustomerRequest','U') IS NOT NULL
SELECT ISNULL(ArrivedBaseQty, RequestedBaseQty) AS Qty, CustomerName FROM dbo.CustomerRequest
WHERE ProductID=@P AND Status IN (1,2) AND (WarehouseID IS NULL OR @W IS NULL OR WarehouseID=@W)
  AND RTRIM(ISNULL(CustomerCode,N'')) <> @Code
ORDER BY ArrivedAt;", cn)
                    cmd.Parameters.AddWithValue("@P", productId)
                    cmd.Parameters.AddWithValue("@W", If(warehouseId.HasValue, CObj(warehouseId.Value), DBNull.Value))
                    cmd.Parameters.AddWithValue("@Code", If(currentCustomerCode, "").Trim())
                    Dim names As New List(Of String)
                    Using r As SqlDataReader = cmd.ExecuteReader()
                        While r.Read()
                            result.ReservedBaseQty += Convert.ToDecimal(r("Qty"))
                            Dim n As String = Convert.ToString(r("CustomerName")).Trim()
                            If n <> "" AndAlso Not names.Contains(n) Then names.Add(n)
                        End While
                    End Using
                    ' Keeps the first three distinct names in arrival order, joined with an Arabic
                    ' comma, and adds a "and others" suffix only when there are more than three.
                    result.CustomerNames = String.Join("، ", names.Take(3)) & If(names.Count > 3, " وغيرهم", "")
                End Using
            End Using
        Catch
        End Try
        Return result
    End Function

#End Region

#Region "إبلاغ العميل بالوصول عبر واتساب"

    ''' <summary>مفتاح قروب الرسايل: رقم التليفون نفسه (من غير تفرقة بين عميل مسجل وأوردر كاشير) — آخر 10 أرقام عشان الصيغ المختلفة للرقم تتجمع.</summary>
    Private Function PhoneGroupKey(phone As String) As String
        ' "01001234567" and "+201001234567" both reduce to "1001234567", so the two forms group
        ' together.
        Dim digits As String = New String((If(phone, "")).Where(Function(c) Char.IsDigit(c)).ToArray())
        Return If(digits.Length > 10, digits.Substring(digits.Length - 10), digits)
    End Function

    ''' <summary>رسالة قروب: رسالة واحدة للأوردر بكل الأصناف؛ ترجع النص.</summary>
    Private Function BuildGroupMessage(group As List(Of NotifyTarget), shopName As String, template As String) As String
        ' {customerName}, {requestNo}, {productName} and {qty} come from the first target. Only
        ' {items} lists the whole group: a single item gets one sentence, and two or more get a
        ' bulleted list.
        Dim first As NotifyTarget = group(0)
        Dim itemsText As String
        If group.Count = 1 Then
            itemsText = "الصنف اللي طلبته *" & first.ProductName.Trim() & "* (الكمية " & first.QtyText & ")"
        Else
            Dim sb As New StringBuilder
            sb.AppendLine("الأصناف اللي طلبتها:")
            For Each t In group
                sb.AppendLine("• *" & t.ProductName.Trim() & "* — " & t.QtyText)
            Next
            itemsText = sb.ToString().TrimEnd()
        End If
        ' {items} is replaced after BuildArrivalMessage has done the other placeholders and
        ' trimmed the text.
        Return BuildArrivalMessage(template, first.CustomerName, first.ProductName, first.QtyText, FormatRequestNo(first.OrderNo), shopName).Replace("{items}", itemsText)
    End Function

    ''' <summary>عرض معاينة لنص رسالة الوصول (باستخدام بيانات وهمية) — لشاشة إعدادات النص.</summary>
    Public Function PreviewArrivalMessage(template As String, shopName As String) As String
        ' Two sample items on the same order, so the preview shows the multi-item list.
        Dim sample As New List(Of NotifyTarget) From {
            New NotifyTarget With {.CustomerName = "أ/ محمد", .ProductName = "Panadol Extra 24 Tab", .QtyText = "2", .OrderNo = 15},
            New NotifyTarget With {.CustomerName = "أ/ محمد", .ProductName = "Vitamin C 1000", .QtyText = "1", .OrderNo = 15}
        }
        Return BuildGroupMessage(sample, shopName, template)
    End Function

    ''' <summary>
    ''' Lowest-ID Company row. No row comes back as "", and any error also gives "".
    ''' </summary>
    Private Function GetShopName(cn As SqlConnection) As String
        Try
            Using cmd As New SqlCommand("SELECT TOP 1 RTRIM(ISNULL(CompanyName,N'')) FROM Company ORDER BY ID", cn)
                Return Convert.ToString(cmd.ExecuteScalar())
            End Using
        Catch
            Return ""
        End Try
    End Function

    Public Function BuildArrivalMessage(template As String, customerName As String, productName As String, qtyText As String, requestNo As String, shopName As String) As String
        ' Every occurrence of each placeholder is replaced. {items} is left as is, so a direct
        ' call with a template that contains it keeps the literal text.
        Dim tpl As String = If(String.IsNullOrWhiteSpace(template), DefaultArrivalTemplate, template)
        Return tpl.Replace("{customerName}", If(customerName, "").Trim()) _
                  .Replace("{productName}", If(productName, "").Trim()) _
                  .Replace("{qty}", If(qtyText, "").Trim()) _
                  .Replace("{requestNo}", If(requestNo, "").Trim()) _
                  .Replace("{shopName}", If(shopName, "").Trim()) _
                  .Trim()
    End Function

    ''' <summary>
    ''' Uses its own connection and one batch: it inserts the notification row, always clears the
    ''' 'sending' claim, applies the status change only on success, and writes the log row.
    ''' </summary>
    Private Sub RecordNotification(connectionString As String, target As NotifyTarget, method As String,
                                   message As String, ok As Boolean, errorText As String, actor As String,
                                   Optional conversationId As String = "", Optional isReminder As Boolean = False, Optional deferred As Boolean = False)
        ' Errors are swallowed. If this batch fails, the claim stays 'sending' until the stale
        ' window passes.
        Try
            Using cn As New SqlConnection(connectionString)
                cn.Open()
                Dim stateSql As String
                ' A failed reminder leaves ReminderSentAt NULL, so the next maintenance pass tries
                ' it again.
                If isReminder Then
                    ' التذكير مبيغيرش الحالة — بس بيسجّل ReminderSentAt عشان التذكير يبعت مرة واحدة بس لكل طلب.
                    stateSql = ", ReminderSentAt=GETDATE(), LammaConversationId=COALESCE(@Conv, LammaConversationId)"
                Else
                    ' A successful arrival message moves the request to notified and clears any
                    ' earlier reply and confirmation, so reply checking starts fresh. COALESCE
                    ' keeps the old conversation id when the send returned none, because DbValue
                    ' turns "" into NULL.
                    stateSql = ", Status=2, NotifiedAt=GETDATE(), NotifiedBy=@By, TrkNotifiedByEmployeeID=" & UserTrackingHelper.TrackActorSql("@By") & ", NotifiedDevice=@Device, NotifyMethod=@Method, NotifyCount=NotifyCount+1, " &
                               "LammaConversationId=COALESCE(@Conv, LammaConversationId), " &
                               "CustomerReplyAt=NULL, CustomerReplyText=NULL, CustomerConfirmedAt=NULL"
                End If
                Using cmd As New SqlCommand("
INSERT dbo.CustomerRequestNotification(RequestID, Method, Phone, MessageText, Success, ErrorText, SentBy, DeviceName)
VALUES (@ID, @Method, @Phone, @Text, @Ok, @Err, @By, @Device);
UPDATE dbo.CustomerRequest SET NotifyState=NULL, NotifyStateAt=NULL" & If(ok, stateSql, "") & " WHERE ID=@ID; INSERT dbo.CustomerRequestLog(RequestID, Action, UserName, DeviceName, Source, Details) VALUES (@ID, @Action, @By, @Device, @Method, @LogDetails);", cn)
                    cmd.Parameters.AddWithValue("@Conv", DbValue(conversationId))
                    ' Six log actions: success, deferral and failure, each in an arrival and a
                    ' reminder variant.
                    cmd.Parameters.AddWithValue("@Action",
                        If(ok, If(isReminder, "تذكير العميل", "إبلاغ العميل بالوصول"),
                           If(deferred, If(isReminder, "تأجيل التذكير", "تأجيل الإبلاغ"), If(isReminder, "فشل التذكير", "فشل إبلاغ العميل"))))
                    cmd.Parameters.AddWithValue("@LogDetails", DbValue(If(ok, "اتبعت على " & target.Phone, errorText)))
                    cmd.Parameters.AddWithValue("@ID", target.ID)
                    cmd.Parameters.AddWithValue("@Method", method)
                    cmd.Parameters.AddWithValue("@Phone", DbValue(target.Phone))
                    cmd.Parameters.AddWithValue("@Text", message)
                    cmd.Parameters.AddWithValue("@Ok", ok)
                    ' Cut to the 1000 characters ErrorText holds.
                    cmd.Parameters.AddWithValue("@Err", DbValue(If(errorText.Length > 1000, errorText.Substring(0, 1000), errorText)))
                    cmd.Parameters.AddWithValue("@By", DbValue(actor))
                    cmd.Parameters.AddWithValue("@Device", Environment.MachineName)
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch
        End Try
    End Sub

    ''' <summary>بيبعت للعملاء رسالة الوصول (أو التذكير) على واتساب — رسالة واحدة لكل أوردر/رقم — وبيسجّل النتيجة لكل طلب.</summary>
    Public Async Function SendArrivalNotificationsAsync(connectionString As String, ids As IEnumerable(Of Integer), actor As String,
                                                        Optional progress As Action(Of String) = Nothing, Optional isReminder As Boolean = False) As Task(Of NotifyResult)
        Dim result As New NotifyResult
        Dim targets As New List(Of NotifyTarget)
        Dim shopName As String = ""
        Dim method As String = "واتساب"
        ' Reminders use the fixed ReminderTemplate, while arrival messages read the company
        ' template once for the whole batch.
        Dim template As String = If(isReminder, ReminderTemplate, GetCustomerRequestArrivalTemplate(connectionString))
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            EnsureCustomerRequestSchema(cn)
            shopName = GetShopName(cn)
            ' Each UPDATE with OUTPUT both claims the row and reads it. Only arrived or notified
            ' rows that are free, or whose claim is older than NotifyClaimStaleMinutes, come back.
            ' The rest are counted as Skipped.
            For Each id As Integer In ids
                ' بنحجز الطلب للإرسال (sending) عشان جهازين مايبعتوش نفس الرسالة، إلا لو الحجز قديم.
                Using cmd As New SqlCommand("
UPDATE dbo.CustomerRequest SET NotifyState=N'sending', NotifyStateAt=GETDATE()
OUTPUT inserted.ID, inserted.CustomerName, ISNULL(inserted.Phone, N'') AS Phone, inserted.ProductName,
       ISNULL(inserted.ArrivedBaseQty, inserted.RequestedBaseQty) AS Qty, inserted.ProductID, ISNULL(inserted.OrderNo, inserted.ID) AS OrderNo
WHERE ID=@ID AND Status IN (1,2)
  AND (ISNULL(NotifyState,N'') <> N'sending' OR NotifyStateAt < DATEADD(MINUTE,-@Stale,GETDATE()));", cn)
                    cmd.Parameters.AddWithValue("@ID", id)
                    cmd.Parameters.AddWithValue("@Stale", NotifyClaimStaleMinutes)
                    Using r As SqlDataReader = cmd.ExecuteReader()
                        If r.Read() Then
                            targets.Add(New NotifyTarget With {
                                .ID = Convert.ToInt32(r("ID")),
                                .CustomerName = Convert.ToString(r("CustomerName")),
                                .Phone = Convert.ToString(r("Phone")),
                                .ProductName = Convert.ToString(r("ProductName")),
                                .QtyText = FormatRequestQty(r("ProductID"), Convert.ToDecimal(r("Qty"))),
                                .OrderNo = Convert.ToInt32(r("OrderNo"))})
                        Else
                            result.Skipped += 1
                        End If
                    End Using
                End Using
            Next
        End Using

        ' The label only names the channel in the records. If loading the settings fails, it stays
        ' at the plain WhatsApp label.
        Try
            Dim settings As WhatsAppHelper.WhatsAppSettings = WhatsAppHelper.LoadWhatsAppSettingsFromIni()
            Dim sendMethod As WhatsAppHelper.WhatsAppSendMethod = WhatsAppHelper.GetConfiguredSendMethod(settings)
            Select Case sendMethod
                Case WhatsAppHelper.WhatsAppSendMethod.Lamma : method = "لمّة"
                Case WhatsAppHelper.WhatsAppSendMethod.Web : method = "واتساب ويب"
                Case WhatsAppHelper.WhatsAppSendMethod.DirectLink : method = "واتساب ديسكتوب"
                Case Else : method = "واتساب API"
            End Select
        Catch
        End Try

        ' Key is OrderNo plus the phone key. Two requests on order 15 with "0100 123 4567" and
        ' "+20100-123-4567" both key to "15|1001234567" and share one message.
        Dim groups As List(Of List(Of NotifyTarget)) = targets.GroupBy(Function(t) t.OrderNo.ToString() & "|" & PhoneGroupKey(t.Phone)).Select(Function(g) g.ToList()).ToList()
        Dim index As Integer = 0
        For Each group As List(Of NotifyTarget) In groups
            index += 1
            Dim first As NotifyTarget = group(0)
            If progress IsNot Nothing Then progress("جاري الإرسال " & index.ToString() & " من " & groups.Count.ToString() & " — " & first.CustomerName)
            Dim message As String = BuildGroupMessage(group, shopName, template)
            Dim ok As Boolean = False
            Dim errorText As String = ""
            Dim conversationId As String = ""
            Dim deferred As Boolean = False
            ' An invalid number fails the group without any send attempt, and the failure is still
            ' recorded on each request.
            If Not WhatsAppHelper.IsValidWhatsAppNumber("20", first.Phone) Then
                errorText = "رقم الموبايل غير صالح"
            Else
                Try
                    ' The callback saves the conversation id the sender reports, and
                    ' RecordNotification stores it for CheckCustomerRepliesAsync.
                    ok = Await WhatsAppHelper.SendGuardedAsync(WhatsAppHelper.NormalizeNumber("20", first.Phone), message, If(isReminder, "تذكير طلب", "وصول طلب"), Sub(conv) conversationId = conv, "", "")
                    If Not ok Then errorText = "تعذر الإرسال"
                Catch guardEx As WhatsAppHelper.WhatsAppGuardException
                    errorText = guardEx.Message
                    deferred = guardEx.Deferred
                Catch ex As Exception
                    errorText = ex.Message
                End Try
            End If
            ' Every request in the group gets the same message, outcome and conversation id.
            For Each target As NotifyTarget In group
                RecordNotification(connectionString, target, method, message, ok, errorText, actor, conversationId, isReminder, deferred)
            Next
            If ok Then
                result.Sent += 1
            ElseIf deferred Then
                result.Deferred += 1
                If Not result.Errors.Contains("اتأجل: " & errorText) Then result.Errors.Add("اتأجل: " & errorText)
            Else
                result.Failed += 1
                result.Errors.Add(first.CustomerName & ": " & errorText)
            End If
        Next
        Return result
    End Function

    ''' <summary>المنتجات الجاهزة (وصلت) للعميل ده.</summary>
    Public Function GetReadyRequestsForCustomer(connectionString As String, customerCode As String) As DataTable
        ' Returns open, product-linked requests (arrived or notified) for the code, oldest arrival
        ' first. CustomerConfirmedAt comes with them so callers can tell which ones the customer
        ' confirmed.
        Dim table As New DataTable
        ' الكاشير (عميل نقدي/إنترنت) من غير كود حقيقي — نرجع جدول فاضي عشان ما يقطعش طلبات عملاء بالغلط.
        If CashCustomerHelper.IsCashCustomerCode(customerCode) Then Return table
        Try
            Using cn As New SqlConnection(connectionString)
                cn.Open()
                ' A missing table means nothing to deliver, and the schema is not created from
                ' here. Errors are swallowed and the table is returned as it stands.
                Using c As New SqlCommand("SELECT CASE WHEN OBJECT_ID('dbo.CustomerRequest','U') IS NULL THEN 0 ELSE 1 END", cn)
                    If Convert.ToInt32(c.ExecuteScalar()) = 0 Then Return table
                End Using
                Using cmd As New SqlCommand("
SELECT ID, ProductName, ISNULL(ArrivedBaseQty, RequestedBaseQty) AS Qty, CustomerConfirmedAt
FROM dbo.CustomerRequest
WHERE Status IN (1,2) AND ProductID IS NOT NULL AND RTRIM(ISNULL(CustomerCode,N'')) = @Code
ORDER BY ArrivedAt, ID", cn)
                    cmd.Parameters.AddWithValue("@Code", (customerCode).Trim())
                    Using r As SqlDataReader = cmd.ExecuteReader()
                        table.Load(r)
                    End Using
                End Using
            End Using
        Catch
        End Try
        Return table
    End Function

#End Region

#Region "صيانة دورية (إلغاء المنتهي + تذكير العميل)"

    Public Function GetCustomerRequestReminderDays(connectionString As String) As Integer
        ' Negative values read as 0, and 0 turns reminders off in the maintenance pass.
        Return Math.Max(0, GetCompanyIntSetting(connectionString, "CustomerRequestReminderDays"))
    End Function

    Public Sub SetCustomerRequestReminderDays(connectionString As String, value As Integer)
        SetCompanyIntSetting(connectionString, "CustomerRequestReminderDays", Math.Max(0, value))
    End Sub

    Public Function GetCustomerRequestExpireDays(connectionString As String) As Integer
        ' Negative values read as 0, and 0 turns automatic expiry off.
        Return Math.Max(0, GetCompanyIntSetting(connectionString, "CustomerRequestExpireDays"))
    End Function

    Public Sub SetCustomerRequestExpireDays(connectionString As String, value As Integer)
        SetCompanyIntSetting(connectionString, "CustomerRequestExpireDays", Math.Max(0, value))
    End Sub

    Public Function GetCustomerRequestAddToShortage(connectionString As String) As Boolean
        ' Any non-zero value counts as on. A read failure gives 0, which means off.
        Return GetCompanyIntSetting(connectionString, "CustomerRequestAddToShortage") <> 0
    End Function

    Public Sub SetCustomerRequestAddToShortage(connectionString As String, value As Boolean)
        SetCompanyIntSetting(connectionString, "CustomerRequestAddToShortage", If(value, 1, 0))
    End Sub

    Private Function SelectIds(connectionString As String, sql As String, days As Integer) As List(Of Integer)
        Dim ids As New List(Of Integer)
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlCommand(sql, cn)
                cmd.Parameters.AddWithValue("@Days", days)
                Using r As SqlDataReader = cmd.ExecuteReader()
                    While r.Read()
                        ids.Add(r.GetInt32(0))
                    End While
                End Using
            End Using
        End Using
        Return ids
    End Function

    ''' <summary>بيضيف منتج طلب عميل ناقص لكشكول النواقص (one-shot لكل طلب) وبيرجّع إن الإضافة نجحت.</summary>
    Public Function AddRequestToShortageNotebook(connectionString As String, requestId As Integer, productId As Integer,
                                                 warehouseId As Integer?, customerName As String, orderNo As Integer, actor As String) As Boolean
        Try
            ' The notebook entry carries the formatted order number and the customer's name.
            Dim entryId As Integer = ShortageNotebookHelper.AddProductToShortageNotebook(connectionString, productId, warehouseId, "", If(actor, ""), "طلبات العملاء", FormatRequestNo(orderNo), "مطلوب لعميل: " & customerName)
            Using cn As New SqlConnection(connectionString)
                cn.Open()
                ' The flag is set even when the helper returns no entry id, so such a request is
                ' not retried. An exception before this point leaves the flag at 0, and the next
                ' maintenance pass tries again.
                Using cmd As New SqlCommand("UPDATE dbo.CustomerRequest SET ShortageNotebookAdded=1 WHERE ID=@ID", cn)
                    cmd.Parameters.AddWithValue("@ID", requestId)
                    cmd.ExecuteNonQuery()
                End Using
                ' The log row is written only when the notebook reported an entry.
                If entryId > 0 Then
                    LogCustomerRequest(cn, Nothing, requestId, "اتضاف لكشكول النواقص", actor, "طلبات العملاء", "")
                End If
            End Using
            Return entryId > 0
        Catch
            Return False
        End Try
    End Function

    ''' <summary>بيصيغ محتوى فاتورة بيع من طلبات العملاء المحددة (لازم تكون لعميل واحد، وكلها لسه ماتمش).</summary>
    Public Function BuildRequestInvoiceDraft(connectionString As String, ids As IEnumerable(Of Integer)) As RequestInvoiceDraft
        Dim result As New RequestInvoiceDraft
        Dim codes As New HashSet(Of String)
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            EnsureCustomerRequestSchema(cn)
            ' Ids that no longer exist are skipped without a problem line.
            For Each id As Integer In ids
                Using cmd As New SqlCommand("
SELECT r.ID, ISNULL(r.CustomerCode,N'') AS CustomerCode, r.CustomerName, ISNULL(r.Phone,N'') AS Phone, r.ProductID,
       RTRIM(ISNULL(p.ProductCode,N'')) AS ProductCode, r.ProductName, r.RequestedBaseQty, r.Status,
       CASE WHEN r.ProductID IS NULL THEN 0 ELSE (SELECT ISNULL(SUM(m.SignedQty),0) FROM dbo.StockMovement m
             WHERE m.ProductID = r.ProductID AND (r.WarehouseID IS NULL OR m.WarehouseID = r.WarehouseID)) END AS Balance
FROM dbo.CustomerRequest r LEFT JOIN dbo.Product p ON p.PID = r.ProductID WHERE r.ID=@ID", cn)
                    cmd.Parameters.AddWithValue("@ID", id)
                    Using r As SqlDataReader = cmd.ExecuteReader()
                        If Not r.Read() Then Continue For
                        Dim status As Integer = Convert.ToInt32(r("Status"))
                        Dim productName As String = Convert.ToString(r("ProductName"))
                        ' Delivered and cancelled requests become problem lines instead of items.
                        If status > RequestNotified Then
                            result.Problems.Add(productName & ": الطلب " & GetRequestStatusText(status))
                            Continue For
                        End If
                        ' The customer key is the upper-cased code plus the phone key. It is
                        ' recorded before the product and balance checks, so even a request that
                        ' is skipped still counts toward the one-customer rule.
                        Dim codeKey As String = Convert.ToString(r("CustomerCode")).Trim().ToUpperInvariant() & "|" & PhoneGroupKey(Convert.ToString(r("Phone")))
                        codes.Add(codeKey)
                        ' The header comes from the first open row read.
                        If result.CustomerName = "" Then
                            result.CustomerCode = Convert.ToString(r("CustomerCode")).Trim()
                            result.CustomerName = Convert.ToString(r("CustomerName")).Trim()
                            result.Phone = Convert.ToString(r("Phone")).Trim()
                        End If
                        If r("ProductID") Is DBNull.Value Then
                            result.Problems.Add(productName & ": مش متسجل في كارت الأصناف")
                            Continue For
                        End If
                        Dim reqQty As Decimal = Convert.ToDecimal(r("RequestedBaseQty"))
                        Dim balance As Decimal = Convert.ToDecimal(r("Balance"))
                        ' No stock means no invoice line, only a problem note.
                        If balance <= 0 Then
                            result.Problems.Add(productName & ": مفيش رصيد")
                            Continue For
                        End If
                        result.Items.Add(New RequestInvoiceItem With {
                            .RequestID = Convert.ToInt32(r("ID")), .ProductID = Convert.ToInt32(r("ProductID")),
                            .ProductCode = Convert.ToString(r("ProductCode")),
                            .ProductName = productName,
                            .BaseQty = Math.Min(reqQty, balance), .Balance = balance})
                        ' A shortfall still makes a line, capped at the balance. Requested 5 with
                        ' a balance of 3 gives a line of 3 and a note that only 3 of 5 are
                        ' available.
                        If balance < reqQty Then
                            result.Problems.Add(productName & ": الرصيد " & balance.ToString("0.##") & " بس من " & reqQty.ToString("0.##"))
                        End If
                    End Using
                End Using
            Next
        End Using
        ' Mixed customers empty the draft, and the explanation goes first in the problems.
        If codes.Count > 1 Then
            result.Items.Clear()
            result.Problems.Insert(0, "الطلبات المحددة لأكتر من عميل — اختار طلبات عميل واحد.")
        End If
        Return result
    End Function

    ''' <summary>بيحوّل كمية أساسية (وحدة صغيرة) لنص.</summary>
    Public Function FormatRequestQty(productIdValue As Object, baseQty As Decimal) As String
        ' Trims to at most two decimals, so 2.5000 shows as "2.5" and 3.0000 as "3".
        Return baseQty.ToString("0.##")
    End Function


    ''' <summary>
    ''' Each pass runs in order: expire old reservations, back-fill the shortage notebook, send due
    ''' reminders, then send automatic arrival messages. Reminders and arrival messages each go in
    ''' batches of at most 30.
    ''' </summary>
    Public Async Function RunCustomerRequestMaintenanceAsync(connectionString As String) As Task(Of MaintenanceResult)
        Dim result As New MaintenanceResult
        ' Returns an empty result at once while another pass is running.
        If _maintenanceBusy Then Return result
        _maintenanceBusy = True
        Try
            ' Both settings read as 0 on failure, which skips the steps that depend on them.
            Dim expDays As Integer = GetCustomerRequestExpireDays(connectionString)
            Dim remDays As Integer = GetCustomerRequestReminderDays(connectionString)

            Using cn As New SqlConnection(connectionString)
                cn.Open()
                EnsureCustomerRequestSchema(cn)

                ' إلغاء آلي للطلبات الواصلة/المبلّغ عنها اللي الفترة اتخطتها بدون تسليم
                If expDays > 0 Then
                    Dim expiredIds As New List(Of Integer)
                    ' الطلبات اللي عليها عربون (DepositAmount > 0) مش بتتلغي آلي — العربون اتاخد
                    ' والوضع بين العميل والمحل.
                    Using cmd As New SqlCommand("
UPDATE dbo.CustomerRequest SET Status=4, CancelledAt=GETDATE(), CancelledBy=@By, TrkCancelledByEmployeeID=" & UserTrackingHelper.TrackActorSql("@By") & ", CancelReason=@Reason
OUTPUT inserted.ID
WHERE Status IN (1,2) AND ArrivedAt IS NOT NULL AND ArrivedAt < DATEADD(day, -@Days, GETDATE())
  AND ISNULL(DepositAmount, 0) = 0;", cn)
                        cmd.Parameters.AddWithValue("@By", "النظام")
                        cmd.Parameters.AddWithValue("@Reason", "انتهت مدة الحجز (" & expDays.ToString() & " يوم)")
                        cmd.Parameters.AddWithValue("@Days", expDays)
                        Using r As SqlDataReader = cmd.ExecuteReader()
                            While r.Read()
                                expiredIds.Add(r.GetInt32(0))
                            End While
                        End Using
                    End Using
                    For Each id As Integer In expiredIds
                        ' Cancelled requests leave statuses 1 and 2, so their quantity drops out
                        ' of the reservation sums used for allocation and for
                        ' GetReservedQtyForOthers.
                        LogCustomerRequest(cn, Nothing, id, "إلغاء تلقائي — انتهت مدة الحجز", "النظام", "النظام", expDays.ToString() & " يوم من الوصول، والكمية رجعت للبيع")
                    Next
                    result.Expired = expiredIds.Count
                End If

                If GetCustomerRequestAddToShortage(connectionString) Then
                    Dim pending As New DataTable
                    ' Catches waiting, product-linked requests whose notebook add failed or never
                    ' ran, at most 50 per pass.
                    Using pendCmd As New SqlCommand("SELECT TOP 50 ID, ProductID, WarehouseID, CustomerName, ISNULL(OrderNo, ID) AS OrderNo FROM dbo.CustomerRequest WHERE Status=0 AND ProductID IS NOT NULL AND ShortageNotebookAdded=0", cn)
                        Using pr As SqlDataReader = pendCmd.ExecuteReader()
                            pending.Load(pr)
                        End Using
                    End Using
                    For Each row As DataRow In pending.Rows
                        Dim reqId As Integer = Convert.ToInt32(row("ID"))
                        Dim warehouseId As Integer? = If(row("WarehouseID") Is DBNull.Value, CType(Nothing, Integer?), CType(Convert.ToInt32(row("WarehouseID")), Integer?))
                        If AddRequestToShortageNotebook(connectionString, reqId, Convert.ToInt32(row("ProductID")), warehouseId, Convert.ToString(row("CustomerName")), Convert.ToInt32(row("OrderNo")), "النظام") Then
                            result.AddedToShortage += 1
                        End If
                    Next
                End If
            End Using

            ' تذكير العميل بالطلبات المبلّغ عنها اللي لسه مفتوحة بعد كام يوم بدون تأكيد.
            ' بيشتغل حتى لو مفيش "إلغاء بعد" — ولو فيه، التذكير لازم يكون قبل مدة الإلغاء.
            If remDays > 0 AndAlso (expDays = 0 OrElse remDays < expDays) Then
                ' Only notified requests the customer has not confirmed and that have had no
                ' reminder yet. Each one gets a single reminder at most, because
                ' RecordNotification stamps ReminderSentAt on success.
                Dim toRemind As List(Of Integer) = SelectIds(connectionString,
                    "SELECT TOP 30 ID FROM dbo.CustomerRequest " &
                    "WHERE Status=2 AND ReminderSentAt IS NULL AND CustomerConfirmedAt IS NULL AND NotifiedAt < DATEADD(day, -@Days, GETDATE())",
                    remDays)
                If toRemind.Count > 0 Then
                    Dim remindResult As NotifyResult = Await SendArrivalNotificationsAsync(connectionString, toRemind, "النظام", Nothing, isReminder:=True)
                    result.Reminded = remindResult.Sent
                End If
            End If

            ' الإبلاغ التلقائي بالوصول (للوضعين 1 و3 — كل الطلبات لما تنعلم واصلة)
            If ArrivalModeAutoSends(GetCustomerRequestArrivalMode(connectionString)) Then
                ' Arrived requests never notified. A failed send leaves NotifyCount at 0 and the
                ' status at arrived, so the request is tried again on every pass.
                Dim toSend As List(Of Integer) = SelectIds(connectionString,
                    "SELECT TOP 30 ID FROM dbo.CustomerRequest WHERE Status=1 AND NotifyCount=0 AND ArrivedAt IS NOT NULL AND @Days = @Days", 0)
                If toSend.Count > 0 Then
                    Dim sendResult As NotifyResult = Await SendArrivalNotificationsAsync(connectionString, toSend, "النظام", Nothing, False)
                    result.AutoSent = sendResult.Sent
                End If
            End If
        Catch
        Finally
            _maintenanceBusy = False
        End Try
        Return result
    End Function

    ''' <summary>بيقرا الردود الجديدة على رسايل الوصول/التذكير من لمّة، ويلقط تأكيد العميل (أيوه ابعته) أو استفسار أو طلب إيقاف الرسائل.</summary>
    Public Async Function CheckCustomerRepliesAsync(connectionString As String) As Task(Of ReplyCheckResult)
        Dim result As New ReplyCheckResult
        If _replyCheckBusy Then Return result
        _replyCheckBusy = True
        Try
            Dim cfg As LammaClient.LammaConfig = LammaClient.TryLoadConfig()
            ' Missing or disabled LammaClient configuration, or one without a key, returns an
            ' empty result.
            If cfg Is Nothing OrElse Not cfg.Enabled OrElse Not cfg.HasKey Then Return result
            Dim replyWords As String = GetCustomerRequestConfirmWords(connectionString)

            Dim convs As New DataTable
            Using cn As New SqlConnection(connectionString)
                cn.Open()
                EnsureCustomerRequestSchema(cn)
                ' Gives one row per conversation that still has open, unconfirmed requests
                ' notified in the last 7 days, at most 20. Conversations checked least recently
                ' come first, with never-checked ones first of all, so successive calls rotate
                ' through them. A missing reply reads as 1900-01-01.
                Using cmd As New SqlCommand("
SELECT TOP 20 LammaConversationId, MIN(NotifiedAt) AS NotifiedAt, MAX(ISNULL(CustomerReplyAt, '19000101')) AS LastReplyAt,
       MAX(CustomerName) AS CustomerName, MIN(ISNULL(OrderNo, ID)) AS OrderNo, MAX(ISNULL(Phone, N'')) AS Phone
FROM dbo.CustomerRequest
WHERE Status IN (1,2) AND LammaConversationId IS NOT NULL AND CustomerConfirmedAt IS NULL
  AND NotifiedAt > DATEADD(day, -7, GETDATE())
GROUP BY LammaConversationId
ORDER BY MIN(ISNULL(ReplyCheckedAt, '19000101'));", cn)
                    Using r As SqlDataReader = cmd.ExecuteReader()
                        convs.Load(r)
                    End Using
                End Using
            End Using

            For Each row As DataRow In convs.Rows
                Dim convId As String = Convert.ToString(row("LammaConversationId"))
                Dim notifiedAt As DateTime = Convert.ToDateTime(row("NotifiedAt"))
                Dim lastReplyAt As DateTime = Convert.ToDateTime(row("LastReplyAt"))
                Dim messages As List(Of LammaClient.LammaMessage)
                Try
                    ' A fetch failure skips the conversation without stamping ReplyCheckedAt, so
                    ' it stays near the front for the next call.
                    messages = Await LammaClient.GetConversationMessagesAsync(cfg, convId, 20)
                Catch
                    Continue For
                End Try
                ' ردود العميل (الوارد) بعد الإرسال وبعد آخر رد اتسجل.
                Dim newReplies As List(Of LammaClient.LammaMessage) = messages.Where(Function(m) m.Inbound AndAlso m.Text.Trim() <> "" AndAlso m.Timestamp > notifiedAt.AddSeconds(-5) AndAlso m.Timestamp > lastReplyAt).ToList()
                Using cn As New SqlConnection(connectionString)
                    cn.Open()
                    If newReplies.Count > 0 Then
                        Dim optOutWords As String
                        Dim replyAt As DateTime = newReplies.Max(Function(m) m.Timestamp)
                        ' All new replies are joined with " | " and cut to the 1000 characters
                        ' CustomerReplyText holds.
                        Dim replyText As String = String.Join(" | ", newReplies.Select(Function(m) m.Text.Trim()))
                        If replyText.Length > 1000 Then replyText = replyText.Substring(0, 1000)
                        optOutWords = WhatsAppGuard.LoadGuardSettings().OptOutWords
                        Dim isOptOut As Boolean = newReplies.Any(Function(m) WhatsAppGuard.IsOptOutMessage(m.Text, optOutWords))
                        ' Opt-out wins: when any reply asks to stop, confirmation is not checked
                        ' at all.
                        Dim isConfirm As Boolean = If(Not isOptOut, newReplies.Any(Function(m) IsConfirmReply(m.Text, replyWords)), False)

                        If isOptOut Then
                            Try
                                ' The phone and name come from the grouped row. Opt-out errors are
                                ' ignored so the reply is still stored.
                                If WhatsAppGuard.AddOptOut(Convert.ToString(row("Phone")), Convert.ToString(row("CustomerName")), "رد على رسالة طلب", replyText, "") Then
                                    result.OptOuts.Add(Convert.ToString(row("CustomerName")) & " (" & Convert.ToString(row("Phone")) & ")")
                                End If
                            Catch
                            End Try
                        End If

                        Dim replyIds As New List(Of Integer)
                        ' Stores the reply on every open, unconfirmed request in the conversation
                        ' whose saved reply is older. A confirmation sets CustomerConfirmedAt,
                        ' which takes those rows out of later reply checks and reminders.
                        Using cmd As New SqlCommand("
UPDATE dbo.CustomerRequest SET CustomerReplyAt=@At, CustomerReplyText=@Text,
       CustomerConfirmedAt = CASE WHEN @Confirmed = 1 THEN @At ELSE CustomerConfirmedAt END
OUTPUT inserted.ID
WHERE LammaConversationId=@Conv AND Status IN (1,2) AND CustomerConfirmedAt IS NULL
  AND (CustomerReplyAt IS NULL OR CustomerReplyAt < @At);", cn)
                            cmd.Parameters.AddWithValue("@At", replyAt)
                            cmd.Parameters.AddWithValue("@Text", replyText)
                            cmd.Parameters.AddWithValue("@Confirmed", If(isConfirm, 1, 0))
                            cmd.Parameters.AddWithValue("@Conv", convId)
                            Using rd As SqlDataReader = cmd.ExecuteReader()
                                While rd.Read()
                                    replyIds.Add(rd.GetInt32(0))
                                End While
                            End Using
                        End Using
                        For Each rid As Integer In replyIds
                            ' Logs one of three actions, for opt-out, confirmation or a plain
                            ' reply, with no user name.
                            LogCustomerRequest(cn, Nothing, rid, If(isOptOut, "العميل طلب إيقاف الرسائل", If(isConfirm, "العميل أكّد — جهّز الأوردر", "رد العميل")), "", "لمّة", replyText)
                        Next
                        ' The result lists grow only when a row actually changed, and an opt-out
                        ' is never also reported as a question.
                        If replyIds.Count > 0 Then
                            Dim targetText As String = Convert.ToString(row("CustomerName")) & " — أوردر " & FormatRequestNo(Convert.ToInt32(row("OrderNo"))) & ": " & replyText
                            If isConfirm Then
                                result.Confirmations.Add(targetText)
                            ElseIf Not isOptOut Then
                                result.Questions.Add(targetText)
                            End If
                        End If
                    End If
                    ' Stamped whether or not any reply came in, which moves the conversation to
                    ' the back of the rotation.
                    Using cmd As New SqlCommand("UPDATE dbo.CustomerRequest SET ReplyCheckedAt=GETDATE() WHERE LammaConversationId=@Conv AND Status IN (1,2)", cn)
                        cmd.Parameters.AddWithValue("@Conv", convId)
                        cmd.ExecuteNonQuery()
                    End Using
                End Using
            Next
        Catch
        Finally
            _replyCheckBusy = False
        End Try
        Return result
    End Function

#End Region

End Module
