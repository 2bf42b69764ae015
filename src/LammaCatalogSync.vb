' Pushes the product catalog and customer list from the local SQL Server database to a remote
' service through LammaClient, sending only rows whose content changed. For each product and
' customer, SQL computes a SHA-256 hash of the synced fields and compares it with the hash saved
' in a local state table at the last successful push. New or changed rows are pushed in batches
' and their hashes saved, while rows that vanished or became ineligible are pushed as removals and
' dropped from state. SyncAsync guards against concurrent runs, ensures the schema, then
' RunSyncAsync handles products first and customers second. An empty product state table or a
' changed API key clears the remote side and forces a full resend.
Imports System.Data.SqlClient
Imports Newtonsoft.Json.Linq

''' <summary>
''' مزامنة الكتالوج لـ «لمّة»: أول مزامنة = إرسال الكتالوج كله، وبعدها إرسال اللي اتغيّر بس،
''' وشيل المنتجات اللي اتحذفت أو وقفت. التغيير بيتكشف بـ hash بيتسجل لكل منتج.
''' </summary>
Public Module LammaCatalogSync
    ''' <summary>
    ''' Rows per remote push and per state write. It keeps each parameterised state command well
    ''' under SQL Server's 2,100-parameter limit: one parameter per product row, or two per customer
    ''' row (1,000 at most).
    ''' </summary>
    Private Const BatchSize As Integer = 500
    ''' <summary>
    ''' Resource name for sp_getapplock, so only one database session at a time can sync against the
    ''' same database.
    ''' </summary>
    Private Const LockName As String = "TorreVel.LammaCatalogSync"
    ''' <summary>
    ''' In-process guard flag, 0 idle and 1 running, flipped atomically in SyncAsync.
    ''' </summary>
    Private _running As Integer = 0

    ''' <summary>
    ''' Product snapshot query: stock is the sum of SignedQty per product, and text fields are
    ''' trimmed with NULL mapped to empty so NULL and blank hash the same. Price is rounded to 2
    ''' decimals, so sub-cent edits do not change the hash. IsLive is 1 only for active, not
    ''' deleted, not stopped, non-service products with a non-blank name. Qty is part of the hash,
    ''' so any stock movement makes the product resend.
    ''' </summary>
    Private Const SnapshotSql As String =
"
WITH st AS (SELECT ProductID, SUM(ISNULL(SignedQty,0)) AS Qty FROM dbo.StockMovement GROUP BY ProductID),
snap AS (
    SELECT p.PID,
           RTRIM(ISNULL(p.ProductCode,N'')) AS Code, RTRIM(ISNULL(p.Barcode,N'')) AS Barcode,
           RTRIM(ISNULL(p.ProductName,N'')) AS Name, RTRIM(ISNULL(p.ScientificName,N'')) AS Sci,
           RTRIM(ISNULL(p.Category,N'')) AS Cat, RTRIM(ISNULL(p.ProductOrigin,N'')) AS Origin,
           CAST(ROUND(ISNULL(p.SellingPrice,0), 2) AS DECIMAL(14,2)) AS Price,
           RTRIM(ISNULL(p.LargeUnitName,N'')) AS LName, RTRIM(ISNULL(p.MediumUnitName,N'')) AS MName, RTRIM(ISNULL(p.SmallUnitName,N'')) AS SName,
           ISNULL(p.LargeUnitQty,1) AS LQty, ISNULL(p.MediumUnitQty,1) AS MQty, ISNULL(p.SmallUnitQty,1) AS SQty,
           ISNULL(p.MediumUnitSaleExtra,0) AS MExtra, ISNULL(p.SmallUnitSaleExtra,0) AS SExtra,
           CAST(ISNULL(st.Qty,0) AS DECIMAL(18,4)) AS Qty,
           CASE WHEN ISNULL(p.IsActive,1)=1 AND ISNULL(p.IsDeleted,0)=0 AND ISNULL(p.IsStopped,0)=0 AND ISNULL(p.IsServiceProduct,0)=0
                     AND LEN(RTRIM(ISNULL(p.ProductName,N''))) > 0 THEN 1 ELSE 0 END AS IsLive
    FROM dbo.Product p LEFT JOIN st ON st.ProductID = p.PID),
hashed AS (
    SELECT snap.*, HASHBYTES('SHA2_256', CONCAT(Code,N'|',Barcode,N'|',Name,N'|',Sci,N'|',Cat,N'|',Origin,N'|',Price,N'|',
           LName,N'|',MName,N'|',SName,N'|',LQty,N'|',MQty,N'|',SQty,N'|',MExtra,N'|',SExtra,N'|',Qty)) AS H
    FROM snap)
"

    ''' <summary>
    ''' Customer snapshot query: the phone is ContactNo, or ContactNo2 when ContactNo is blank.
    ''' Balance is ledger debits minus credits matched on the trimmed code. Address joins address,
    ''' state and city with a separator and is capped at 300 characters. Codes C-0001 and CASH are
    ''' excluded, and only rows with a name and a phone of at least 8 characters reach live.
    ''' </summary>
    Private Const CustomerSnapshotSql As String =
"
WITH bal AS (SELECT RTRIM(PartyID) AS Code, SUM(ISNULL(Debit,0)) - SUM(ISNULL(Credit,0)) AS Balance
             FROM dbo.LedgerBook WHERE ISNULL(PartyID,N'') <> N'' GROUP BY RTRIM(PartyID)),
snap AS (
    SELECT RTRIM(c.CustomerID) AS Code, RTRIM(ISNULL(c.[Name],N'')) AS Name,
           RTRIM(ISNULL(NULLIF(RTRIM(ISNULL(c.ContactNo,N'')),N''), ISNULL(c.ContactNo2,N''))) AS Phone,
           CAST(ROUND(ISNULL(bal.Balance,0), 2) AS DECIMAL(14,2)) AS Balance,
           -- العنوان المحفوظ (العنوان، المنطقة، المدينة) عشان الـ AI يعرضه على العميل للتوصيل
           LEFT(CONCAT(RTRIM(ISNULL(c.Address,N'')),
                CASE WHEN LEN(RTRIM(ISNULL(c.State,N''))) > 0 THEN N'، ' + RTRIM(c.State) ELSE N'' END,
                CASE WHEN LEN(RTRIM(ISNULL(c.City,N''))) > 0 THEN N'، ' + RTRIM(c.City) ELSE N'' END), 300) AS Address
    FROM dbo.Customer c LEFT JOIN bal ON bal.Code = RTRIM(c.CustomerID)
    WHERE ISNULL(RTRIM(c.CustomerID),N'') <> N'' AND RTRIM(c.CustomerID) NOT IN (N'C-0001', N'CASH')),
live AS (
    SELECT snap.*, HASHBYTES('SHA2_256', CONCAT(Name,N'|',Phone,N'|',Balance,N'|',Address)) AS H
    FROM snap WHERE LEN(Name) > 0 AND LEN(Phone) >= 8)
"

    ''' <summary>
    ''' Idempotent schema setup run on every sync after the lock is taken. It creates both state
    ''' tables keyed by product ID or customer code with a 32-byte hash, and adds the key-hash and
    ''' synced-at columns only when the config table exists and lacks them.
    ''' </summary>
    Private Sub EnsureSchema(cn As SqlConnection)
        Using cmd As New SqlCommand(
"
IF OBJECT_ID('dbo.LammaCatalogSyncState','U') IS NULL
CREATE TABLE dbo.LammaCatalogSyncState (
    ProductID INT NOT NULL PRIMARY KEY,
    RowHash VARBINARY(32) NOT NULL,
    SentAt DATETIME NOT NULL CONSTRAINT DF_LammaCatalogSyncState_SentAt DEFAULT(GETDATE()));
IF OBJECT_ID('dbo.LammaCustomerSyncState','U') IS NULL
CREATE TABLE dbo.LammaCustomerSyncState (
    CustomerCode NVARCHAR(50) NOT NULL PRIMARY KEY,
    RowHash VARBINARY(32) NOT NULL,
    SentAt DATETIME NOT NULL CONSTRAINT DF_LammaCustomerSyncState_SentAt DEFAULT(GETDATE()));
IF OBJECT_ID('dbo.WhatsAppConfig','U') IS NOT NULL AND COL_LENGTH('dbo.WhatsAppConfig','LammaCatalogKeyHash') IS NULL
    ALTER TABLE dbo.WhatsAppConfig ADD LammaCatalogKeyHash NVARCHAR(64) NULL;
IF OBJECT_ID('dbo.WhatsAppConfig','U') IS NOT NULL AND COL_LENGTH('dbo.WhatsAppConfig','LammaCatalogSyncedAt') IS NULL
    ALTER TABLE dbo.WhatsAppConfig ADD LammaCatalogSyncedAt DATETIME NULL;", cn)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Fingerprints the API key so a key change can be detected without storing the key. It hashes
    ''' "catalog|" plus the trimmed key (null treated as empty) and keeps the first 16 bytes as 32
    ''' uppercase hex characters.
    ''' </summary>
    Private Function KeyFingerprint(apiKey As String) As String
        Using sha As System.Security.Cryptography.SHA256 = System.Security.Cryptography.SHA256.Create()
            Dim bytes As Byte() = sha.ComputeHash(System.Text.Encoding.UTF8.GetBytes("catalog|" & If(apiKey, "").Trim()))
            Return BitConverter.ToString(bytes, 0, 16).Replace("-", "")
        End Using
    End Function

    ''' <summary>
    ''' Upserts the saved hash for a batch of products already pushed. The delete-then-insert runs
    ''' in one transaction so a failure leaves the old state intact. IDs are inlined as integers
    ''' after Convert.ToInt32, and hashes go in as parameters. An empty batch returns early because
    ''' "IN ()" would be invalid SQL.
    ''' </summary>
    Private Sub SaveState(cn As SqlConnection, rows As List(Of DataRow))
        If rows.Count = 0 Then Return
        Using tx As SqlTransaction = cn.BeginTransaction()
            Using cmd As New SqlCommand()
                cmd.Connection = cn
                cmd.Transaction = tx
                Dim ids As New List(Of String)
                Dim values As New List(Of String)
                For i As Integer = 0 To rows.Count - 1
                    ids.Add(Convert.ToInt32(rows(i)("PID")).ToString())
                    values.Add("(" & ids(i) & ", @h" & i.ToString() & ", GETDATE())")
                    cmd.Parameters.Add("@h" & i.ToString(), SqlDbType.VarBinary, 32).Value = rows(i)("H")
                Next
                cmd.CommandText = "DELETE FROM dbo.LammaCatalogSyncState WHERE ProductID IN (" & String.Join(",", ids) &
                                  ");INSERT INTO dbo.LammaCatalogSyncState(ProductID, RowHash, SentAt) VALUES " & String.Join(",", values) & ";"
                cmd.ExecuteNonQuery()
            End Using
            tx.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Builds the JSON item for one product row. Each unit's factor is how many small units it
    ''' holds: with LQty 1, MQty 3 and SQty 30, the factors are {30, 10, 1}. Unit prices scale the
    ''' base price, which is treated as the large-unit price, by factor / large factor plus the
    ''' unit's extra. With base 90 this gives large 90, medium 30 + MExtra and small 3 + SExtra,
    ''' each rounded to 2 decimals.
    ''' </summary>
    Private Function BuildItem(r As DataRow) As JObject
        ' Quantities below 1 (including 0) are raised to 1 to avoid division by zero and negative
        ' factors.
        Dim f1 As Decimal = Math.Max(1D, Convert.ToDecimal(r("LQty")))
        Dim f2 As Decimal = Math.Max(1D, Convert.ToDecimal(r("MQty")))
        Dim f3 As Decimal = Math.Max(1D, Convert.ToDecimal(r("SQty")))
        Dim factors As Decimal() = {Math.Round(f3 / f1, 4), Math.Round(f3 / f2, 4), 1D}
        Dim names As String() = {Convert.ToString(r("LName")), Convert.ToString(r("MName")), Convert.ToString(r("SName"))}
        Dim extras As Decimal() = {0D, Convert.ToDecimal(r("MExtra")), Convert.ToDecimal(r("SExtra"))}
        Dim base As Decimal = Convert.ToDecimal(r("Price"))
        ' Divisor for the per-unit price. It falls back to 1 if the large factor rounds to 0.
        Dim smallFactor As Decimal = If(factors(0) > 0D, factors(0), 1D)
        Dim units As New JArray()
        Dim seen As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For u As Integer = 1 To 3
            Dim name As String = names(u - 1).Trim()
            ' Units with a blank name are left out of the units array, and the level number keeps
            ' its position (1 large, 2 medium, 3 small).
            If name = "" Then Continue For
            Dim factor As Decimal = If(factors(u - 1) > 0D, factors(u - 1), 1D)
            ' Skips a unit when a case-insensitive name with the same factor was already added.
            ' For example, medium and small both named the same with factor 1 yield a single
            ' entry.
            If Not seen.Add(name & "|" & factor.ToString("0.####")) Then Continue For
            units.Add(New JObject() From {
                {"level", u},
                {"name", name},
                {"factor", factor},
                {"price", Math.Round(base * factor / smallFactor + extras(u - 1), 2)}})
        Next
        Dim stockQty As Decimal = Convert.ToDecimal(r("Qty"))
        Dim item As New JObject() From {
            {"id", Convert.ToInt32(r("PID")).ToString()},
            {"name", Convert.ToString(r("Name"))},
            {"price", base},
            {"units", units},
            {"stock", stockQty},
            {"stockText", FormatStock(stockQty, names, factors)}}
        ' Optional text fields are added only when non-blank, so the item carries no empty keys.
        AddIfAny(item, "code", r("Code"))
        AddIfAny(item, "barcode", r("Barcode"))
        AddIfAny(item, "scientificName", r("Sci"))
        AddIfAny(item, "category", r("Cat"))
        AddIfAny(item, "origin", r("Origin"))
        Return item
    End Function

    ''' <summary>
    ''' Writes the key only for a non-empty trimmed value. Convert.ToString turns DBNull into an
    ''' empty string, so nulls are skipped too.
    ''' </summary>
    Private Sub AddIfAny(item As JObject, key As String, value As Object)
        Dim s As String = Convert.ToString(value).Trim()
        If s <> "" Then item(key) = s
    End Sub

    ''' <summary>تحويل صافي الكمية لعرض بالوحدات (كبرى + صغرى) عشان يبقى واضح لـ لمّة.</summary>
    Private Function FormatStock(qty As Decimal, names As String(), factors As Decimal()) As String
        ' Zero or negative stock shows a fixed not-available text instead of a number.
        If qty <= 0D Then Return "مش متوفر"
        Dim largeName As String = names(0).Trim()
        Dim smallName As String = names(2).Trim()
        Dim largeFactor As Decimal = factors(0)
        ' Without a real large unit (factor 1 or less, no name, or the same name as the small
        ' unit), it shows the raw quantity plus the large name if present. For example, 12 with no
        ' large name gives "12".
        If largeFactor <= 1D OrElse largeName = "" OrElse String.Equals(largeName, smallName, StringComparison.OrdinalIgnoreCase) Then
            Return qty.ToString("0.##") & If(largeName <> "", " " & largeName, "")
        End If
        ' The quantity is counted in small units. With 75 and a large factor of 30, this gives 2
        ' large and 15 small, shown as "2 <large> + 15 <small>". With 60 only "2 <large>" is
        ' shown, because zero parts are omitted.
        Dim large As Decimal = Math.Floor(qty / largeFactor)
        Dim small As Decimal = qty - (large * largeFactor)
        Dim parts As New List(Of String)
        If large > 0D Then parts.Add(large.ToString("0.##") & " " & largeName)
        ' A missing small-unit name falls back to a fixed generic label.
        If small > 0D Then parts.Add(small.ToString("0.##") & " " & If(smallName <> "", smallName, "صغرى"))
        Return String.Join(" + ", parts)
    End Function

    ''' <summary>
    ''' Empties both state tables if they exist. The next sync then sees a product state count of 0
    ''' and clears and resends everything. The stored key fingerprint is left as is.
    ''' </summary>
    Public Sub ResetForNewPharmacy(cn As SqlConnection)
        Using cmd As New SqlCommand("IF OBJECT_ID('dbo.LammaCatalogSyncState','U') IS NOT NULL DELETE FROM dbo.LammaCatalogSyncState;" &
                                    "IF OBJECT_ID('dbo.LammaCustomerSyncState','U') IS NOT NULL DELETE FROM dbo.LammaCustomerSyncState;", cn)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Outcome of one sync call: counts of pushed and removed products and customers, and whether a
    ''' full resend happened. Skipped stays empty when the sync actually ran and otherwise holds the
    ''' reason it returned early.
    ''' </summary>
    Public Class CatalogSyncResult
        Public Property Sent As Integer
        Public Property Removed As Integer
        Public Property FullResend As Boolean
        Public Property CustomersSent As Integer   ' اتبعتوا أو اتحدثوا (تغيير أو إضافة)
        Public Property CustomersRemoved As Integer ' اتشالوا من لمّة
        Public Property Skipped As String = ""
    End Class

    ''' <summary>
    ''' مزامنة العملاء لـ«لمّة». أول مرة (جدول الـstate فاضي) = دفعة واحدة للكل، وبعدها بيتبعت بس
    ''' اللي اتغيّر (اسم/موبايل/رصيد/عنوان) أو اتضاف جديد. موبايل ناقص/اسم ناقص = ما ينفعش لواتساب، فما يتبعتش
    ''' (ولو كان متبعت قبل كده بيتشال).
    ''' </summary>
    Private Async Function SyncCustomersAsync(cn As SqlConnection, cfg As LammaClient.LammaConfig, result As CatalogSyncResult) As Task
        ' An empty customer state table means nothing is recorded as sent, so this run is treated
        ' as a first full push.
        Dim customersCount As Integer
        Using cmd As New SqlCommand("SELECT COUNT(*) FROM dbo.LammaCustomerSyncState", cn)
            customersCount = Convert.ToInt32(cmd.ExecuteScalar())
        End Using
        ' After a product full resend, RunSyncAsync has already emptied the customer state. The
        ' remote customer list is cleared before local state, so the remote side never keeps
        ' entries the state no longer tracks.
        If result.FullResend OrElse customersCount = 0 Then
            Await LammaClient.ClearCustomersAsync(cfg)
            Using cmd As New SqlCommand("DELETE FROM dbo.LammaCustomerSyncState", cn)
                cmd.ExecuteNonQuery()
            End Using
        End If

        Dim lcRemoved As New List(Of String)
        ' Finds customers recorded as sent that are no longer in live: deleted, renamed to blank,
        ' phone under 8 characters, or now one of the excluded codes.
        Using cmd As New SqlCommand("
WITH bal AS (SELECT RTRIM(PartyID) AS Code, SUM(ISNULL(Debit,0)) - SUM(ISNULL(Credit,0)) AS Balance
             FROM dbo.LedgerBook WHERE ISNULL(PartyID,N'') <> N'' GROUP BY RTRIM(PartyID)),
snap AS (
    SELECT RTRIM(c.CustomerID) AS Code, RTRIM(ISNULL(c.[Name],N'')) AS Name,
           RTRIM(ISNULL(NULLIF(RTRIM(ISNULL(c.ContactNo,N'')),N''), ISNULL(c.ContactNo2,N''))) AS Phone,
           CAST(ROUND(ISNULL(bal.Balance,0), 2) AS DECIMAL(14,2)) AS Balance,
           -- العنوان المحفوظ (العنوان، المنطقة، المدينة) عشان الـ AI يعرضه على العميل للتوصيل
           LEFT(CONCAT(RTRIM(ISNULL(c.Address,N'')),
                CASE WHEN LEN(RTRIM(ISNULL(c.State,N''))) > 0 THEN N'، ' + RTRIM(c.State) ELSE N'' END,
                CASE WHEN LEN(RTRIM(ISNULL(c.City,N''))) > 0 THEN N'، ' + RTRIM(c.City) ELSE N'' END), 300) AS Address
    FROM dbo.Customer c LEFT JOIN bal ON bal.Code = RTRIM(c.CustomerID)
    WHERE ISNULL(RTRIM(c.CustomerID),N'') <> N'' AND RTRIM(c.CustomerID) NOT IN (N'C-0001', N'CASH')),
live AS (
    SELECT snap.*, HASHBYTES('SHA2_256', CONCAT(Name,N'|',Phone,N'|',Balance,N'|',Address)) AS H
    FROM snap WHERE LEN(Name) > 0 AND LEN(Phone) >= 8)

SELECT s.CustomerCode FROM dbo.LammaCustomerSyncState s LEFT JOIN live l ON l.Code = s.CustomerCode WHERE l.Code IS NULL", cn)
            Using r As SqlDataReader = cmd.ExecuteReader()
                While r.Read()
                    lcRemoved.Add(r.GetString(0))
                End While
            End Using
        End Using
        ' Each batch is pushed as removals before its state rows are deleted. If the push throws,
        ' those codes stay in state and are retried next run. An empty list skips the loop, since
        ' 0 To -1 does not iterate.
        For start As Integer = 0 To lcRemoved.Count - 1 Step BatchSize
            Dim chunk As List(Of String) = lcRemoved.Skip(start).Take(BatchSize).ToList()
            Await LammaClient.PushCustomersAsync(cfg, New JArray(), New JArray(chunk))
            Using cmd As New SqlCommand()
                cmd.Connection = cn
                Dim ph As New List(Of String)
                For i As Integer = 0 To chunk.Count - 1
                    ph.Add("@c" & i.ToString())
                    cmd.Parameters.AddWithValue("@c" & i.ToString(), chunk(i))
                Next
                ' Codes are strings, so each one goes in as its own parameter rather than inlined.
                cmd.CommandText = "DELETE FROM dbo.LammaCustomerSyncState WHERE CustomerCode IN (" & String.Join(",", ph) & ")"
                cmd.ExecuteNonQuery()
            End Using
            result.CustomersRemoved += chunk.Count
        Next

        Dim lc As New DataTable()
        ' Selects live customers never sent (no state row, so RowHash is NULL) or whose hash
        ' changed. ORDER BY gives stable batches across runs.
        Using cmd As New SqlCommand("
WITH bal AS (SELECT RTRIM(PartyID) AS Code, SUM(ISNULL(Debit,0)) - SUM(ISNULL(Credit,0)) AS Balance
             FROM dbo.LedgerBook WHERE ISNULL(PartyID,N'') <> N'' GROUP BY RTRIM(PartyID)),
snap AS (
    SELECT RTRIM(c.CustomerID) AS Code, RTRIM(ISNULL(c.[Name],N'')) AS Name,
           RTRIM(ISNULL(NULLIF(RTRIM(ISNULL(c.ContactNo,N'')),N''), ISNULL(c.ContactNo2,N''))) AS Phone,
           CAST(ROUND(ISNULL(bal.Balance,0), 2) AS DECIMAL(14,2)) AS Balance,
           -- العنوان المحفوظ (العنوان، المنطقة، المدينة) عشان الـ AI يعرضه على العميل للتوصيل
           LEFT(CONCAT(RTRIM(ISNULL(c.Address,N'')),
                CASE WHEN LEN(RTRIM(ISNULL(c.State,N''))) > 0 THEN N'، ' + RTRIM(c.State) ELSE N'' END,
                CASE WHEN LEN(RTRIM(ISNULL(c.City,N''))) > 0 THEN N'، ' + RTRIM(c.City) ELSE N'' END), 300) AS Address
    FROM dbo.Customer c LEFT JOIN bal ON bal.Code = RTRIM(c.CustomerID)
    WHERE ISNULL(RTRIM(c.CustomerID),N'') <> N'' AND RTRIM(c.CustomerID) NOT IN (N'C-0001', N'CASH')),
live AS (
    SELECT snap.*, HASHBYTES('SHA2_256', CONCAT(Name,N'|',Phone,N'|',Balance,N'|',Address)) AS H
    FROM snap WHERE LEN(Name) > 0 AND LEN(Phone) >= 8)

SELECT l.* FROM live l LEFT JOIN dbo.LammaCustomerSyncState s ON s.CustomerCode = l.Code
WHERE s.RowHash IS NULL OR s.RowHash <> l.H ORDER BY l.Code", cn)
            Using r As SqlDataReader = cmd.ExecuteReader()
                lc.Load(r)
            End Using
        End Using
        ' Batches step by BatchSize. For example, 1,203 rows produce batches of 500, 500 and 203.
        For start As Integer = 0 To lc.Rows.Count - 1 Step BatchSize
            Dim batchRows As List(Of DataRow) = lc.Rows.Cast(Of DataRow)().Skip(start).Take(BatchSize).ToList()
            Dim arr As New JArray()
            For Each r As DataRow In batchRows
                arr.Add(New JObject() From {
                    {"id", Convert.ToString(r("Code"))},
                    {"name", Convert.ToString(r("Name"))},
                    {"phone", Convert.ToString(r("Phone"))},
                    {"balance", Convert.ToDecimal(r("Balance"))},
                    {"address", Convert.ToString(r("Address")).Trim().TrimStart("،"c, " "c)}})
            Next
            ' State is saved only after this push returns. If it throws, the batch keeps its old
            ' or missing hash and is resent next run.
            Await LammaClient.PushCustomersAsync(cfg, arr, Nothing)
            ' Transactional delete-then-insert upsert of code and hash, with two parameters per
            ' row.
            Using tx As SqlTransaction = cn.BeginTransaction()
                Using cmd As New SqlCommand()
                    cmd.Connection = cn
                    cmd.Transaction = tx
                    Dim ph As New List(Of String)
                    Dim vals As New List(Of String)
                    For i As Integer = 0 To batchRows.Count - 1
                        ph.Add("@k" & i.ToString())
                        vals.Add("(@k" & i.ToString() & ", @h" & i.ToString() & ", GETDATE())")
                        cmd.Parameters.AddWithValue("@k" & i.ToString(), Convert.ToString(batchRows(i)("Code")))
                        cmd.Parameters.Add("@h" & i.ToString(), SqlDbType.VarBinary, 32).Value = batchRows(i)("H")
                    Next
                    cmd.CommandText = "DELETE FROM dbo.LammaCustomerSyncState WHERE CustomerCode IN (" & String.Join(",", ph) &
                                      ");INSERT INTO dbo.LammaCustomerSyncState(CustomerCode, RowHash, SentAt) VALUES " & String.Join(",", vals) & ";"
                    cmd.ExecuteNonQuery()
                End Using
                tx.Commit()
            End Using
            result.CustomersSent += batchRows.Count
        Next
    End Function

    ''' <summary>
    ''' Entry point. It returns a result with Skipped set when another sync runs in this process,
    ''' the configuration is missing, disabled or keyless, or another session holds the database
    ''' lock. Otherwise it runs the full sync while holding the lock.
    ''' </summary>
    Public Async Function SyncAsync(connectionString As String) As Task(Of CatalogSyncResult)
        Dim result As New CatalogSyncResult()
        ' Exchange returns the previous value, so only the caller that moves the flag from 0 to 1
        ' continues. The outer Finally resets it even on early returns.
        If Threading.Interlocked.Exchange(_running, 1) = 1 Then
            result.Skipped = "شغالة بالفعل"
            Return result
        End If
        Try
            Dim cfg As LammaClient.LammaConfig = LammaClient.TryLoadConfig()
            If cfg Is Nothing OrElse Not cfg.Enabled OrElse Not cfg.HasKey Then
                result.Skipped = "لمّة مش متفعلة"
                Return result
            End If
            Using cn As New SqlConnection(connectionString)
                cn.Open()
                ' Session-owned app lock with timeout 0: sp_getapplock returns a negative code at
                ' once if another session holds it. Session ownership keeps the lock across the
                ' several commands and transactions that follow.
                Using getLock As New SqlCommand("DECLARE @r INT; EXEC @r = sp_getapplock @Resource=@Res, @LockMode='Exclusive', @LockOwner='Session', @LockTimeout=0; SELECT @r", cn)
                    getLock.Parameters.AddWithValue("@Res", LockName)
                    If Convert.ToInt32(getLock.ExecuteScalar()) < 0 Then
                        result.Skipped = "جهاز تاني بيزامن دلوقتي"
                        Return result
                    End If
                End Using
                Try
                    EnsureSchema(cn)
                    Await RunSyncAsync(cn, cfg, result)
                Finally
                    ' Release errors are swallowed so a failure here does not hide the result or
                    ' an exception from the sync itself. Closing the connection also ends the
                    ' session's lock.
                    Using release As New SqlCommand("EXEC sp_releaseapplock @Resource=@Res, @LockOwner='Session'", cn)
                        release.Parameters.AddWithValue("@Res", LockName)
                        Try
                            release.ExecuteNonQuery()
                        Catch
                        End Try
                    End Using
                End Try
            End Using
            Return result
        Finally
            Threading.Interlocked.Exchange(_running, 0)
        End Try
    End Function

    ''' <summary>
    ''' Product sync followed by customer sync on the caller's open, locked connection. It decides
    ''' between a full resend and an incremental one, pushes removals before changes, then records
    ''' the sync time.
    ''' </summary>
    Private Async Function RunSyncAsync(cn As SqlConnection, cfg As LammaClient.LammaConfig, result As CatalogSyncResult) As Task
        Dim keyHash As String = KeyFingerprint(cfg.ApiKey)
        Dim stored As String = ""
        Dim stateCount As Integer = 0
        ' Reads the stored key fingerprint from config row ID=1 and the product state count in one
        ' round trip. With no such row, stored stays empty, so the fingerprint never matches.
        Using cmd As New SqlCommand("SELECT TOP 1 ISNULL(LammaCatalogKeyHash,N'') FROM dbo.WhatsAppConfig WHERE ID=1; SELECT COUNT(*) FROM dbo.LammaCatalogSyncState;", cn)
            Using r As SqlDataReader = cmd.ExecuteReader()
                If r.Read() Then stored = r.GetString(0)
                ' The COUNT(*) result set always has exactly one row, so the second Read needs no
                ' check.
                r.NextResult()
                r.Read()
                stateCount = r.GetInt32(0)
            End Using
        End Using

        ' A full resend happens when nothing is recorded as sent or the API key changed. The
        ' remote catalog is cleared, both state tables are wiped, and the new fingerprint is
        ' stored. The customer wipe makes SyncCustomersAsync do its own full push as well.
        If stateCount = 0 OrElse Not String.Equals(stored, keyHash, StringComparison.OrdinalIgnoreCase) Then
            Await LammaClient.ClearCatalogAsync(cfg)
            Using cmd As New SqlCommand("DELETE FROM dbo.LammaCatalogSyncState; DELETE FROM dbo.LammaCustomerSyncState; UPDATE dbo.WhatsAppConfig SET LammaCatalogKeyHash=@K WHERE ID=1;", cn)
                cmd.Parameters.AddWithValue("@K", keyHash)
                cmd.ExecuteNonQuery()
            End Using
            result.FullResend = True
        End If

        Dim removed As New List(Of Integer)
        ' Lists products recorded as sent that no longer exist or are no longer live.
        Using cmd As New SqlCommand("
WITH st AS (SELECT ProductID, SUM(ISNULL(SignedQty,0)) AS Qty FROM dbo.StockMovement GROUP BY ProductID),
snap AS (
    SELECT p.PID,
           RTRIM(ISNULL(p.ProductCode,N'')) AS Code, RTRIM(ISNULL(p.Barcode,N'')) AS Barcode,
           RTRIM(ISNULL(p.ProductName,N'')) AS Name, RTRIM(ISNULL(p.ScientificName,N'')) AS Sci,
           RTRIM(ISNULL(p.Category,N'')) AS Cat, RTRIM(ISNULL(p.ProductOrigin,N'')) AS Origin,
           CAST(ROUND(ISNULL(p.SellingPrice,0), 2) AS DECIMAL(14,2)) AS Price,
           RTRIM(ISNULL(p.LargeUnitName,N'')) AS LName, RTRIM(ISNULL(p.MediumUnitName,N'')) AS MName, RTRIM(ISNULL(p.SmallUnitName,N'')) AS SName,
           ISNULL(p.LargeUnitQty,1) AS LQty, ISNULL(p.MediumUnitQty,1) AS MQty, ISNULL(p.SmallUnitQty,1) AS SQty,
           ISNULL(p.MediumUnitSaleExtra,0) AS MExtra, ISNULL(p.SmallUnitSaleExtra,0) AS SExtra,
           CAST(ISNULL(st.Qty,0) AS DECIMAL(18,4)) AS Qty,
           CASE WHEN ISNULL(p.IsActive,1)=1 AND ISNULL(p.IsDeleted,0)=0 AND ISNULL(p.IsStopped,0)=0 AND ISNULL(p.IsServiceProduct,0)=0
                     AND LEN(RTRIM(ISNULL(p.ProductName,N''))) > 0 THEN 1 ELSE 0 END AS IsLive
    FROM dbo.Product p LEFT JOIN st ON st.ProductID = p.PID),
hashed AS (
    SELECT snap.*, HASHBYTES('SHA2_256', CONCAT(Code,N'|',Barcode,N'|',Name,N'|',Sci,N'|',Cat,N'|',Origin,N'|',Price,N'|',
           LName,N'|',MName,N'|',SName,N'|',LQty,N'|',MQty,N'|',SQty,N'|',MExtra,N'|',SExtra,N'|',Qty)) AS H
    FROM snap)

SELECT s.ProductID FROM dbo.LammaCatalogSyncState s LEFT JOIN hashed h ON h.PID = s.ProductID
WHERE h.PID IS NULL OR h.IsLive = 0", cn)
            ' Raised from the default 30 seconds because the query aggregates all stock movements
            ' and hashes every product.
            cmd.CommandTimeout = 120
            Using r As SqlDataReader = cmd.ExecuteReader()
                While r.Read()
                    removed.Add(r.GetInt32(0))
                End While
            End Using
        End Using
        For start As Integer = 0 To removed.Count - 1 Step BatchSize
            Dim chunk As List(Of Integer) = removed.Skip(start).Take(BatchSize).ToList()
            ' Removals are pushed as string IDs with an empty items array. State rows are deleted
            ' only after the push succeeds.
            Await LammaClient.PushCatalogAsync(cfg, New JArray(), New JArray(chunk.Select(Function(id) id.ToString())))
            ' IDs are integers read from the database, so they are inlined directly into the IN
            ' list.
            Using cmd As New SqlCommand("DELETE FROM dbo.LammaCatalogSyncState WHERE ProductID IN (" & String.Join(",", chunk) & ")", cn)
                cmd.ExecuteNonQuery()
            End Using
            result.Removed += chunk.Count
        Next

        Dim rows As New DataTable()
        ' Selects live products that are new or whose hash differs from the saved one, ordered by
        ' PID.
        Using cmd As New SqlCommand("
WITH st AS (SELECT ProductID, SUM(ISNULL(SignedQty,0)) AS Qty FROM dbo.StockMovement GROUP BY ProductID),
snap AS (
    SELECT p.PID,
           RTRIM(ISNULL(p.ProductCode,N'')) AS Code, RTRIM(ISNULL(p.Barcode,N'')) AS Barcode,
           RTRIM(ISNULL(p.ProductName,N'')) AS Name, RTRIM(ISNULL(p.ScientificName,N'')) AS Sci,
           RTRIM(ISNULL(p.Category,N'')) AS Cat, RTRIM(ISNULL(p.ProductOrigin,N'')) AS Origin,
           CAST(ROUND(ISNULL(p.SellingPrice,0), 2) AS DECIMAL(14,2)) AS Price,
           RTRIM(ISNULL(p.LargeUnitName,N'')) AS LName, RTRIM(ISNULL(p.MediumUnitName,N'')) AS MName, RTRIM(ISNULL(p.SmallUnitName,N'')) AS SName,
           ISNULL(p.LargeUnitQty,1) AS LQty, ISNULL(p.MediumUnitQty,1) AS MQty, ISNULL(p.SmallUnitQty,1) AS SQty,
           ISNULL(p.MediumUnitSaleExtra,0) AS MExtra, ISNULL(p.SmallUnitSaleExtra,0) AS SExtra,
           CAST(ISNULL(st.Qty,0) AS DECIMAL(18,4)) AS Qty,
           CASE WHEN ISNULL(p.IsActive,1)=1 AND ISNULL(p.IsDeleted,0)=0 AND ISNULL(p.IsStopped,0)=0 AND ISNULL(p.IsServiceProduct,0)=0
                     AND LEN(RTRIM(ISNULL(p.ProductName,N''))) > 0 THEN 1 ELSE 0 END AS IsLive
    FROM dbo.Product p LEFT JOIN st ON st.ProductID = p.PID),
hashed AS (
    SELECT snap.*, HASHBYTES('SHA2_256', CONCAT(Code,N'|',Barcode,N'|',Name,N'|',Sci,N'|',Cat,N'|',Origin,N'|',Price,N'|',
           LName,N'|',MName,N'|',SName,N'|',LQty,N'|',MQty,N'|',SQty,N'|',MExtra,N'|',SExtra,N'|',Qty)) AS H
    FROM snap)

SELECT h.* FROM hashed h LEFT JOIN dbo.LammaCatalogSyncState s ON s.ProductID = h.PID
WHERE h.IsLive = 1 AND (s.RowHash IS NULL OR s.RowHash <> h.H)
ORDER BY h.PID", cn)
            cmd.CommandTimeout = 120
            Using r As SqlDataReader = cmd.ExecuteReader()
                rows.Load(r)
            End Using
        End Using

        For start As Integer = 0 To rows.Rows.Count - 1 Step BatchSize
            Dim batchRows As List(Of DataRow) = rows.Rows.Cast(Of DataRow)().Skip(start).Take(BatchSize).ToList()
            Dim arr As New JArray()
            For Each r As DataRow In batchRows
                arr.Add(BuildItem(r))
            Next
            ' Push first, then save the hashes. A failed push leaves this batch and any later ones
            ' unsaved, so they are resent on the next run.
            Await LammaClient.PushCatalogAsync(cfg, arr, Nothing)
            SaveState(cn, batchRows)
            result.Sent += batchRows.Count
        Next

        ' Customers sync after products, so they see FullResend and the state wipe done above.
        Await SyncCustomersAsync(cn, cfg, result)

        ' Recorded only when every step above completed without throwing.
        Using cmd As New SqlCommand("UPDATE dbo.WhatsAppConfig SET LammaCatalogSyncedAt=GETDATE() WHERE ID=1", cn)
            cmd.ExecuteNonQuery()
        End Using
    End Function
End Module
