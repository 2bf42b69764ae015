' Keeps one catalogue API key and database id in SQL Server, calls the remote catalogue over HTTP
' with them, and runs the join-request flow that obtains a key in the first place. SubmitRequest
' validates the form and calls SubmitJoin, which posts the request and records the returned token
' in a one-row join table. CheckJoin later polls with that token and, once the request is active,
' passes the issued key to Save. Read, Save and TryCreate manage the one-row key table,
' CreateSyncPayload and ApplySyncPayload copy that row between databases as JSON, and an instance
' from Read or TryCreate supplies the headers for Fetch and FetchChanges.
Imports System.Data.SqlClient
Imports System.Net.Http
Imports System.Text
Imports Newtonsoft.Json.Linq

Public Class FenvizoCatalogAccess
    Public Const BaseUrl As String = "https://drugs.catalog.example"
    ''' <summary>
    ''' DatabaseId and ApiKey are filled from the stored row by Read and sent as request headers on
    ''' every Fetch call made through this instance.
    ''' </summary>
    Public Property DatabaseId As String
    Public Property ApiKey As String

    Public Const SyncEntityType As String = "FenvizoCatalogAccess"
    ''' <summary>
    ''' CHECK(Id=1) pins the primary key to 1, so the table holds at most one settings row; Save
    ''' runs the same DDL inline inside its locked transaction.
    ''' </summary>
    Public Const TableSql As String = "IF OBJECT_ID('dbo.FenvizoCatalogAccess','U') IS NULL " &
           "CREATE TABLE dbo.FenvizoCatalogAccess (Id INT NOT NULL PRIMARY KEY CHECK(Id=1),DatabaseId VARCHAR(36) NOT NULL,ApiKey NVARCHAR(250) NOT NULL);"
    Private Const JoinTableSql As String = "IF OBJECT_ID('dbo.FenvizoJoinRequest','U') IS NULL " &
        "CREATE TABLE dbo.FenvizoJoinRequest (Id INT NOT NULL PRIMARY KEY CHECK(Id=1),DatabaseId VARCHAR(36) NOT NULL,Token VARCHAR(64) NOT NULL,RequestId INT NOT NULL,Status NVARCHAR(20) NOT NULL,CreatedAt DATETIME NOT NULL DEFAULT GETDATE());"

    Public Class PharmacyProfile
        Public Property PharmacyName As String = ""
        Public Property Address As String = ""
        Public Property Phone As String = ""
        Public Property Email As String = ""
        Public Property TaxId As String = ""
    End Class

    ''' <summary>
    ''' In-memory copy of the single join-request row. SubmitJoin stores Status as "pending", and
    ''' CheckJoin later overwrites it with whatever status the service reports; CreatedAt is set by
    ''' the database.
    ''' </summary>
    Public Class JoinState
        Public Property DatabaseId As String
        Public Property Token As String
        Public Property RequestId As Integer
        Public Property Status As String
        Public Property CreatedAt As Date

        Public Shared Function Load(connectionString As String) As JoinState
            Return ReadJoin(connectionString)
        End Function
    End Class

    ''' <summary>
    ''' Nothing when no key is stored or the row cannot be read, so callers treat the catalogue as
    ''' not linked.
    ''' </summary>
    Public Shared Function TryCreate(connectionString As String) As FenvizoCatalogAccess
        Try
            Dim access = Read(connectionString)
            If access IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(access.ApiKey) Then Return access
        Catch
        End Try
        Return Nothing
    End Function

    Public Shared Function Read(connectionString As String) As FenvizoCatalogAccess
        Using c As New SqlConnection(connectionString)
            c.Open()
            ' When the table does not exist, the IF skips the SELECT, so the reader yields no row
            ' and Read returns Nothing instead of failing.
            Using cmd As New SqlCommand("IF OBJECT_ID('dbo.FenvizoCatalogAccess','U') IS NOT NULL " &
                                        "SELECT DatabaseId,ApiKey FROM dbo.FenvizoCatalogAccess WHERE Id=1", c)
                Using r = cmd.ExecuteReader()
                    If r.Read() Then Return New FenvizoCatalogAccess With {.DatabaseId = Convert.ToString(r(0)), .ApiKey = Convert.ToString(r(1))}
                End Using
            End Using
        End Using
        Return Nothing
    End Function

    Public Shared Function Save(connectionString As String, key As String, Optional databaseId As String = Nothing) As FenvizoCatalogAccess
        ' The key must be non-blank, at most 250 characters before trimming, and free of CR and
        ' LF, because it is later sent as a single HTTP header value.
        If Not (Not String.IsNullOrWhiteSpace(key) AndAlso key.Length <= 250 AndAlso Not key.Contains(vbCr) AndAlso Not key.Contains(vbLf)) Then Throw New ArgumentException("مفتاح API غير صالح.")
        ' A supplied id is trimmed and lower-cased. When none is given, a fresh GUID is generated,
        ' but it is stored only if no row exists yet (see @force).
        Dim finalId As String = If(String.IsNullOrWhiteSpace(databaseId), Guid.NewGuid().ToString("D"), databaseId.Trim().ToLowerInvariant())
        Using c As New SqlConnection(connectionString)
            c.Open()
            ' The serializable transaction and the transaction-owned exclusive app lock make
            ' concurrent Save calls queue one behind another. That way two first-time callers
            ' cannot both try to insert the Id=1 row.
            Using t = c.BeginTransaction(IsolationLevel.Serializable)
                Using cmd As New SqlCommand("DECLARE @lockResult INT; EXEC @lockResult=sp_getapplock @Resource='FenvizoCatalogAccessSetup',@LockMode='Exclusive',@LockOwner='Transaction'; IF @lockResult<0 RAISERROR('Catalog settings locked',16,1); IF OBJECT_ID('dbo.FenvizoCatalogAccess','U') IS NULL CREATE TABLE dbo.FenvizoCatalogAccess (Id INT NOT NULL PRIMARY KEY CHECK(Id=1),DatabaseId VARCHAR(36) NOT NULL,ApiKey NVARCHAR(250) NOT NULL); IF EXISTS(SELECT 1 FROM dbo.FenvizoCatalogAccess WITH(UPDLOCK,HOLDLOCK) WHERE Id=1) UPDATE dbo.FenvizoCatalogAccess SET ApiKey=@key, DatabaseId=CASE WHEN @force=1 THEN @id ELSE DatabaseId END WHERE Id=1 ELSE INSERT INTO dbo.FenvizoCatalogAccess(Id,DatabaseId,ApiKey) VALUES(1,@id,@key);", c, t)
                    cmd.Parameters.Add("@key", SqlDbType.NVarChar, 250).Value = key.Trim()
                    cmd.Parameters.Add("@id", SqlDbType.VarChar, 36).Value = finalId
                    ' @force is 1 only when the caller passed an id. For example, Save(cs, "k") on
                    ' an existing row replaces ApiKey but keeps its DatabaseId, while Save(cs,
                    ' "k", "ABC") also sets DatabaseId to "abc".
                    cmd.Parameters.Add("@force", SqlDbType.Bit).Value = Not String.IsNullOrWhiteSpace(databaseId)
                    cmd.ExecuteNonQuery()
                End Using
                t.Commit()
            End Using
        End Using
        ' The saved values are re-read so the caller gets exactly what the table now holds,
        ' including an existing DatabaseId that was kept.
        Return Read(connectionString)
    End Function

    Public Shared Function CreateSyncPayload(connectionString As String) As String
        Dim v = Read(connectionString)
        ' An empty string, not JSON, means there is nothing to sync when no row or no key exists.
        If v Is Nothing OrElse String.IsNullOrWhiteSpace(v.ApiKey) Then Return ""
        ' Compact JSON whose property names match the ones ApplySyncPayload reads, so the output
        ' of one round-trips into the other.
        Return New JObject From {{"DatabaseId", v.DatabaseId}, {"ApiKey", v.ApiKey}}.ToString(Newtonsoft.Json.Formatting.None)
    End Function

    Public Shared Function ApplySyncPayload(connectionString As String, payloadJson As String) As Boolean
        ' Invalid JSON throws here. Every path that gets past parsing returns True.
        Dim p = JObject.Parse(payloadJson)
        Dim key = Convert.ToString(p("ApiKey"))
        Dim id = Convert.ToString(p("DatabaseId"))
        ' A payload missing either the key or the id leaves the local row untouched.
        If String.IsNullOrWhiteSpace(key) OrElse String.IsNullOrWhiteSpace(id) Then Return True
        Dim current = Read(connectionString)
        ' Save stores the key trimmed and the id lower-cased, so comparing against the trimmed key
        ' and ignoring case on the id skips a rewrite when nothing really changed.
        If current IsNot Nothing AndAlso current.ApiKey = key.Trim() AndAlso
           String.Equals(current.DatabaseId, id.Trim(), StringComparison.OrdinalIgnoreCase) Then Return True
        ' Because an id is passed, @force is 1 and the local DatabaseId is overwritten with the
        ' payload's id.
        Save(connectionString, key, id)
        Return True
    End Function

    Public Shared Function ReadPharmacyProfile(connectionString As String) As PharmacyProfile
        Dim profile As New PharmacyProfile()
        Try
            Using c As New SqlConnection(connectionString)
                c.Open()
                ' Reads the first Company row by ID. ISNULL and RTRIM turn missing values into
                ' empty strings, and the Trim below also strips leading spaces.
                Using cmd As New SqlCommand("IF OBJECT_ID('dbo.Company','U') IS NOT NULL " &
                                            "SELECT TOP 1 RTRIM(ISNULL(CompanyName,'')),RTRIM(ISNULL(Address,'')),RTRIM(ISNULL(ContactNo,'')),RTRIM(ISNULL(EmailID,'')),RTRIM(ISNULL(TIN,'')) FROM dbo.Company ORDER BY ID", c)
                    Using r = cmd.ExecuteReader()
                        If r.Read() Then
                            profile.PharmacyName = Convert.ToString(r(0)).Trim()
                            profile.Address = Convert.ToString(r(1)).Trim()
                            profile.Phone = Convert.ToString(r(2)).Trim()
                            profile.Email = Convert.ToString(r(3)).Trim()
                            profile.TaxId = Convert.ToString(r(4)).Trim()
                        End If
                    End Using
                End Using
            End Using
        Catch
        End Try
        Return profile
    End Function

    Public Shared Function ReadJoin(connectionString As String) As JoinState
        Using c As New SqlConnection(connectionString)
            c.Open()
            ' As in Read, a missing table yields no row and Nothing is returned.
            Using cmd As New SqlCommand("IF OBJECT_ID('dbo.FenvizoJoinRequest','U') IS NOT NULL " &
                                        "SELECT DatabaseId,Token,RequestId,Status,CreatedAt FROM dbo.FenvizoJoinRequest WHERE Id=1", c)
                Using r = cmd.ExecuteReader()
                    If r.Read() Then Return New JoinState With {.DatabaseId = Convert.ToString(r(0)), .Token = Convert.ToString(r(1)), .RequestId = Convert.ToInt32(r(2)), .Status = Convert.ToString(r(3)), .CreatedAt = Convert.ToDateTime(r(4))}
                End Using
            End Using
        End Using
        Return Nothing
    End Function

    Private Shared Sub SaveJoin(connectionString As String, state As JoinState)
        Using c As New SqlConnection(connectionString)
            c.Open()
            ' Creates the table on first use, then upserts the single Id=1 row; each save resets
            ' CreatedAt to the server's current time.
            Using cmd As New SqlCommand("IF OBJECT_ID('dbo.FenvizoJoinRequest','U') IS NULL " &
                                        "CREATE TABLE dbo.FenvizoJoinRequest (Id INT NOT NULL PRIMARY KEY CHECK(Id=1),DatabaseId VARCHAR(36) NOT NULL,Token VARCHAR(64) NOT NULL,RequestId INT NOT NULL,Status NVARCHAR(20) NOT NULL,CreatedAt DATETIME NOT NULL DEFAULT GETDATE()); " &
                                        "IF EXISTS(SELECT 1 FROM dbo.FenvizoJoinRequest WHERE Id=1) " &
                                        "UPDATE dbo.FenvizoJoinRequest SET DatabaseId=@db,Token=@t,RequestId=@r,Status=@s,CreatedAt=GETDATE() WHERE Id=1 " &
                                        "ELSE INSERT INTO dbo.FenvizoJoinRequest(Id,DatabaseId,Token,RequestId,Status) VALUES(1,@db,@t,@r,@s);", c)
                cmd.Parameters.Add("@db", SqlDbType.VarChar, 36).Value = state.DatabaseId
                cmd.Parameters.Add("@t", SqlDbType.VarChar, 64).Value = state.Token
                cmd.Parameters.Add("@r", SqlDbType.Int).Value = state.RequestId
                cmd.Parameters.Add("@s", SqlDbType.NVarChar, 20).Value = state.Status
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Private Shared Sub SetJoinStatus(connectionString As String, status As String)
        Using c As New SqlConnection(connectionString)
            c.Open()
            ' Changes the status only; it does nothing when the table or the row is absent.
            Using cmd As New SqlCommand("IF OBJECT_ID('dbo.FenvizoJoinRequest','U') IS NOT NULL UPDATE dbo.FenvizoJoinRequest SET Status=@s WHERE Id=1", c)
                cmd.Parameters.Add("@s", SqlDbType.NVarChar, 20).Value = status
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Private Shared Function ErrorMessage(body As String, fallback As String) As String
        Try
            ' Takes the service's error.message text from a JSON error body; a non-JSON body or a
            ' missing field falls back to the supplied text.
            Dim e = JObject.Parse(body)
            Dim m = e.SelectToken("error.message")
            If m IsNot Nothing Then Return m.ToString()
        Catch
        End Try
        Return fallback
    End Function

    Public Async Function Fetch(kind As String, search As String, page As Integer, productId As String, distributorId As String, Optional category As String = "") As Task(Of JObject)
        ' The page number is formatted with the invariant culture so the query string never picks
        ' up locale-specific digits.
        Dim p = page.ToString(Globalization.CultureInfo.InvariantCulture), url As String
        Select Case kind
            Case "products"
                ' Uri.EscapeDataString throws on Nothing, so search (and productId and
                ' distributorId for offers and distributors) must be non-null; category alone is
                ' null-guarded.
                url = BaseUrl & "/api/v1/catalog?per_page=100&page=" & p & "&q=" & Uri.EscapeDataString(search) & "&cat=" & Uri.EscapeDataString(If(category, ""))
            Case "offers", "distributors"
                url = BaseUrl & "/api/v1/fenvizo/" & kind & "?country_id=32&per_page=100&page=" & p & "&q=" & Uri.EscapeDataString(search) & "&product_id=" & Uri.EscapeDataString(productId) & "&distributor_id=" & Uri.EscapeDataString(distributorId)
            Case "changes"
                url = BaseUrl & "/api/v1/price-history?per_page=100&page=" & p & "&date=" & Uri.EscapeDataString(search) & "&cat=" & Uri.EscapeDataString(If(category, ""))
            Case "categories"
                url = BaseUrl & "/api/v1/catalog/categories"
            Case Else
                Throw New ArgumentException("نوع غير صالح")
        End Select
        ' Redirects are not followed, so any 3xx reply counts as unsuccessful and reaches the
        ' generic HTTP error below.
        Using h As New HttpClientHandler() With {.AllowAutoRedirect = False}
            Using c As New HttpClient(h) With {.Timeout = TimeSpan.FromSeconds(60)}
                c.DefaultRequestHeaders.Add("X-API-Key", ApiKey)
                c.DefaultRequestHeaders.Add("X-Fenvizo-Database-Id", DatabaseId)
                Using res = Await c.GetAsync(url)
                    If Not res.IsSuccessStatusCode Then
                        ' A 401 raises the dedicated FenvizoUnauthorizedException so callers can
                        ' tell a revoked or expired key apart from other failures. Every other
                        ' status becomes an InvalidOperationException.
                        Select Case CInt(res.StatusCode)
                            Case 401
                                Throw New FenvizoUnauthorizedException("اشتراك كودنا درج انتهى أو المفتاح اتلغى.")
                            Case 403, 409
                                Throw New InvalidOperationException("المفتاح غير مصرح لهذه القاعدة أو مرتبط بقاعدة أخرى. كلّم كودنا: sales@catalog-vendor.example")
                            Case 429
                                Throw New InvalidOperationException("تم تجاوز معدل الطلبات. انتظر دقيقة وأعد المحاولة.")
                            Case Else
                                Throw New InvalidOperationException("تعذر الاتصال بكودنا. HTTP " & CInt(res.StatusCode).ToString())
                        End Select
                    End If
                    Dim b = Await res.Content.ReadAsStringAsync()
                    ' A successful body that is not a JSON object makes JObject.Parse throw.
                    Return JObject.Parse(b)
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Collects price-change rows per day, walking backwards from toDay to fromDay inclusive. Each
    ''' row is paired with its day, so the list runs newest day first; if fromDay is after toDay the
    ''' list is empty.
    ''' </summary>
    Public Async Function FetchChanges(fromDay As Date, toDay As Date, Optional maxPagesPerDay As Integer = 50) As Task(Of List(Of KeyValuePair(Of Date, JObject)))

        Dim r As New List(Of KeyValuePair(Of Date, JObject))

        Dim d As Date = toDay.Date
        Do While d >= fromDay.Date

            ' The date is sent as an invariant yyyy-MM-dd string in the search slot of Fetch.
            Dim ds = d.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)

            Dim p As Integer = 1

            Do

                Dim j = Await Fetch("changes", ds, p, "", "", "")

                Dim rows As JArray = CType(j("data"), JArray)

                For Each x In rows
                    r.Add(New KeyValuePair(Of Date, JObject)(d, CType(x, JObject)))
                Next

                ' Paging stops on an empty page, when 100 rows per page cover total, or at the
                ' page cap. For example, with total=250, pages 1 and 2 continue (100 and 200 <
                ' 250) and page 3 stops (300 >= 250). The Long multiply avoids overflow.
                If rows.Count = 0 OrElse p * 100L >= CLng(j("total")) OrElse p >= maxPagesPerDay Then Exit Do

                p += 1
            Loop

            d = d.AddDays(-1)
        Loop

        Return r

    End Function

    Public Shared Async Function SubmitJoin(connectionString As String, ownerName As String, profile As PharmacyProfile, mobile As String, email As String, password As String) As Task(Of String)
        ' Database reads run on the thread pool so the calling UI thread is not blocked.
        Dim saved = Await Task.Run(Function() Read(connectionString))
        Dim local = Await Task.Run(Function() ReadJoin(connectionString))
        ' The id is chosen in this order: the stored key row's DatabaseId, then the pending join
        ' row's id, then a new GUID. Lower-casing matches how Save stores ids, so repeat
        ' submissions reuse one id.
        Dim finalId = If(saved IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(saved.DatabaseId), saved.DatabaseId, If(local IsNot Nothing, local.DatabaseId, Guid.NewGuid().ToString("D"))).ToLowerInvariant()
        Dim payload As New JObject From {
            {"owner_name", ownerName}, {"pharmacy_name", profile.PharmacyName}, {"address", profile.Address},
            {"tax_id", profile.TaxId}, {"mobile", mobile}, {"email", email}, {"password", password},
            {"database_id", finalId}, {"app_version", Application.ProductVersion}}
        Using h As New HttpClientHandler() With {.AllowAutoRedirect = False}
            Using c As New HttpClient(h) With {.Timeout = TimeSpan.FromSeconds(60)}
                Using con As New StringContent(payload.ToString(Newtonsoft.Json.Formatting.None), Encoding.UTF8, "application/json")
                    Using res = Await c.PostAsync(BaseUrl & "/api/v1/join", con)
                        Dim b = Await res.Content.ReadAsStringAsync()
                        ' On failure, the service's own error message is shown if the body carries
                        ' one; otherwise a message with the HTTP status code is used.
                        If Not res.IsSuccessStatusCode Then Throw New InvalidOperationException(ErrorMessage(b, "تعذر إرسال الطلب. HTTP " & CInt(res.StatusCode).ToString()))
                        Dim r = JObject.Parse(b)
                        ' The join state is recorded only after a successful reply; its token is
                        ' what CheckJoin later sends to poll the request.
                        Await Task.Run(Sub() SaveJoin(connectionString, New JoinState With {.DatabaseId = finalId, .Token = r.Value(Of String)("token"), .RequestId = r.Value(Of Integer)("request_id"), .Status = "pending"}))
                        ' The service's message is returned when present; otherwise a fixed
                        ' acknowledgement text is used.
                        Return If(r.Value(Of String)("message"), "وصلنا طلبك.")
                    End Using
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Checks the join dialog's fields, sends the request and closes the dialog with OK once the
    ''' service accepted it; any refusal keeps the dialog open with the reason shown.
    ''' </summary>
    Public Shared Async Sub SubmitRequest(connectionString As String, dialog As Form, pharmacyName As String, ownerName As String, mobile As String,
                                          email As String, address As String, taxId As String, password As String, confirmPassword As String)
        ' Checks run in order and only the first problem is reported. Email, address and tax id
        ' may be blank, and the password needs at least 10 characters.
        Dim problem As String = ""
        If String.IsNullOrWhiteSpace(pharmacyName) OrElse String.IsNullOrWhiteSpace(ownerName) OrElse String.IsNullOrWhiteSpace(mobile) Then
            problem = "اكتب اسم الصيدلية واسم صاحبها ورقم الموبايل."
        ElseIf If(password, "").Length < 10 Then
            problem = "كلمة المرور لازم تكون 10 حروف أو أكتر."
        ElseIf password <> confirmPassword Then
            problem = "كلمة المرور وتأكيدها مش متطابقين."
        End If
        If problem <> "" Then
            MessageBox.Show(dialog, problem, "Codna Drug", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        Dim profile As New PharmacyProfile With {.PharmacyName = pharmacyName.Trim(), .Address = If(address, "").Trim(), .Phone = mobile.Trim(), .Email = If(email, "").Trim(), .TaxId = If(taxId, "").Trim()}
        ' The dialog stays disabled while the request is in flight, which blocks a second
        ' submission.
        dialog.Enabled = False
        Try
            Dim message = Await SubmitJoin(connectionString, ownerName.Trim(), profile, profile.Phone, profile.Email, password)
            MessageBox.Show(dialog, message, "Codna Drug", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' Setting DialogResult to OK closes a modally shown dialog. On failure it stays open
            ' for another attempt.
            dialog.DialogResult = DialogResult.OK
        Catch ex As Exception
            MessageBox.Show(dialog, ex.Message, "Codna Drug", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Finally
            ' The IsDisposed check prevents touching a dialog that was disposed while the request
            ' was pending.
            If Not dialog.IsDisposed Then dialog.Enabled = True
        End Try
    End Sub

    Public Shared Async Function CheckJoin(connectionString As String) As Task(Of Tuple(Of String, String))
        Dim state = Await Task.Run(Function() ReadJoin(connectionString))
        ' Without a stored join token there is nothing to poll, so the result is ("none", "").
        If state Is Nothing OrElse String.IsNullOrWhiteSpace(state.Token) Then Return Tuple.Create("none", "")
        Using h As New HttpClientHandler() With {.AllowAutoRedirect = False}
            Using c As New HttpClient(h) With {.Timeout = TimeSpan.FromSeconds(30)}
                c.DefaultRequestHeaders.Add("X-Join-Token", state.Token)
                Using res = Await c.GetAsync(BaseUrl & "/api/v1/join/status")
                    Dim b = Await res.Content.ReadAsStringAsync()
                    ' A 404 maps to "none", meaning the service no longer knows the request. Any
                    ' other failure keeps it "pending" and returns the error message without
                    ' changing the local status.
                    If Not res.IsSuccessStatusCode Then Return Tuple.Create(If(res.StatusCode = System.Net.HttpStatusCode.NotFound, "none", "pending"), ErrorMessage(b, "تعذر التحقق من الطلب."))
                    Dim r = JObject.Parse(b)
                    ' A reply without a status is treated as still pending.
                    Dim status = If(r.Value(Of String)("status"), "pending")
                    Dim apiKey = r.Value(Of String)("api_key")
                    If status = "active" AndAlso Not String.IsNullOrWhiteSpace(apiKey) Then
                        ' The service's database_id is preferred, then the id the join was
                        ' submitted with. Because an id is passed, Save overwrites the stored
                        ' DatabaseId.
                        Await Task.Run(Sub() Save(connectionString, apiKey, If(r.Value(Of String)("database_id"), state.DatabaseId)))
                    End If
                    ' The key is saved before the status is updated, so an "active" status is
                    ' never recorded locally while the key save has failed.
                    Await Task.Run(Sub() SetJoinStatus(connectionString, status))
                    ' An active status produces a message built from the reply's "until" value.
                    ' Any other status relays the service's message, or an empty string.
                    Dim msg = If(status = "active", "اشتراك كودنا درج شغال لحد " & r.Value(Of String)("until") & ".", If(r.Value(Of String)("message"), ""))
                    Return Tuple.Create(status, msg)
                End Using
            End Using
        End Using
    End Function
End Class

''' <summary>The catalogue refused the stored key (HTTP 401): the subscription ended or was revoked.</summary>
Public Class FenvizoUnauthorizedException
    Inherits Exception

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub
End Class
