' Keeps a per-country SQLite catalogue of marketplace JSON, opened through P/Invoke calls into
' winsqlite3, with every SQL statement going through Query as text parameters. SavePage and
' ImportFile upsert products, distributors and offers, writing the old and new JSON to
' ChangeHistory whenever a stored record changes. SavePublicPrices keeps one public price per
' product and logs price moves. PreparePriceHistory later rebuilds FenvizoPriceChanges from
' ChangeHistory and from older offers, and the read methods page through the stored rows as
' JObjects or typed items. Transactions start with BEGIN IMMEDIATE and cannot nest, and the shared
' activeFolder and walOn values are set once per process and used by every instance.
Imports System.IO
Imports System.IO.Compression
Imports System.Runtime.InteropServices
Imports System.Text
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

''' <summary>
''' This class wraps one SQLite connection through winsqlite3. It stores raw marketplace JSON per
''' country, keeps a ChangeHistory of every stored change, and tracks public prices in the Fenvizo
''' tables.
''' </summary>
Public NotInheritable Class AumetCatalogStore
    Implements IDisposable

    ''' <summary>
    ''' Cached result of CatalogFolder, shared by all instances; once set it is returned as is for
    ''' the rest of the process.
    ''' </summary>
    Private Shared activeFolder As String
    ''' <summary>
    ''' Shared by every connection in the process: once any store sees or sets WAL mode,
    ''' UseWriteAheadLog returns at once for all later stores, whatever file they opened.
    ''' </summary>
    Private Shared walOn As Boolean

    ''' <summary>
    ''' Picks the catalogue folder once. A writable "aumet" folder beside the executable is
    ''' preferred, after moving in anything left in the per-user folder. The per-user folder is used
    ''' when the probe write fails, or when its database could not be moved out. The chosen database
    ''' is then opened once to switch it to WAL.
    ''' </summary>
    Shared Function CatalogFolder() As String
        SyncLock folderLock
            If activeFolder IsNot Nothing Then Return activeFolder
            Dim defaultFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
                "SalesAndInventory", "AumetCatalog")
            Dim portableFolder = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "aumet")
            Try
                Directory.CreateDirectory(portableFolder)
                ' Writing and deleting an empty probe file is the writability test; creating the
                ' directory alone does not show that files can be written there.
                Dim probe = Path.Combine(portableFolder, ".write-test")
                System.IO.File.WriteAllText(probe, "")
                System.IO.File.Delete(probe)
            Catch
                activeFolder = defaultFolder
                Return activeFolder
            End Try
            ' MoveFolderContents never overwrites and ignores per-file errors, so a database held
            ' open elsewhere simply stays in the per-user folder.
            If Directory.Exists(defaultFolder) Then MoveFolderContents(defaultFolder, portableFolder)
            Dim guarded = Path.Combine(defaultFolder, "aumet-catalog.sqlite")
            Dim portableDb = Path.Combine(portableFolder, "aumet-catalog.sqlite")
            ' Example: the per-user database was locked and not moved, so it exists there while
            ' the portable folder has none, and the per-user folder stays active so the data is
            ' not split. When both files exist, the portable one wins.
            activeFolder = If(System.IO.File.Exists(guarded) AndAlso Not System.IO.File.Exists(portableDb), defaultFolder, portableFolder)
            Dim live = Path.Combine(activeFolder, "aumet-catalog.sqlite")
            If System.IO.File.Exists(live) Then
                Try
                    ' The constructor also creates and migrates the schema. Any failure here is
                    ' swallowed so that resolving the folder never throws once the folder is
                    ' chosen.
                    Using opened As New AumetCatalogStore(live)
                        opened.UseWriteAheadLog()
                    End Using
                Catch
                End Try
            End If
            Return activeFolder
        End SyncLock
    End Function

    ''' <summary>
    ''' The first call runs the whole folder choice and migration in CatalogFolder; later calls only
    ''' combine the cached path.
    ''' </summary>
    Shared Function DefaultDatabasePath() As String
        Return Path.Combine(CatalogFolder(), "aumet-catalog.sqlite")
    End Function

    ''' <summary>
    ''' Opens the store for use beside other open connections: the file is switched to WAL when it
    ''' can be, and a locked database is waited on for up to the given seconds instead of five.
    ''' </summary>
    Shared Function OpenShared(file As String, busySeconds As Integer) As AumetCatalogStore
        ' The constructor has already applied the schema and the 5-second busy timeout at this
        ' point.
        Dim store As New AumetCatalogStore(file)
        Try
            ' This must run before the busy_timeout line, because UseWriteAheadLog resets the
            ' timeout to 5000 ms in its Finally and would otherwise overwrite the caller's value.
            store.UseWriteAheadLog()
            store.Query("PRAGMA busy_timeout=" & (Math.Max(0, busySeconds) * 1000).ToString(Globalization.CultureInfo.InvariantCulture))
        Catch
            ' The caller never receives the store on failure, so the native handle has to be
            ' closed here or it would stay open.
            store.Dispose()
            Throw
        End Try
        Return store
    End Function

    ''' <summary>
    ''' Moves every file under source to the same relative path under target, then removes the
    ''' folders that are left empty. Each file and folder is wrapped in its own Try, so one locked
    ''' or failing entry does not stop the rest.
    ''' </summary>
    Private Shared Sub MoveFolderContents(source As String, target As String)
        For Each oldFile In Directory.GetFiles(source, "*", SearchOption.AllDirectories)
            ' The relative part is the path after the source prefix with its leading separator
            ' trimmed, so "<source>\sub\a.db" lands at "<target>\sub\a.db".
            Dim newFile = Path.Combine(target, oldFile.Substring(source.Length).TrimStart(Path.DirectorySeparatorChar))
            Try
                ' A file already present at the target is left untouched in both places; the
                ' target copy is never replaced.
                If System.IO.File.Exists(newFile) Then Continue For
                Directory.CreateDirectory(Path.GetDirectoryName(newFile))
                System.IO.File.Move(oldFile, newFile)
            Catch
            End Try
        Next
        ' A nested path is always longer than its parent's, so sorting by descending length
        ' deletes children before their parent is checked for emptiness.
        For Each oldFolder In Directory.GetDirectories(source, "*", SearchOption.AllDirectories).OrderByDescending(Function(f) f.Length)
            Try
                If Not Directory.EnumerateFileSystemEntries(oldFolder).Any() Then Directory.Delete(oldFolder)
            Catch
            End Try
        Next
        Try
            If Not Directory.EnumerateFileSystemEntries(source).Any() Then Directory.Delete(source)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Header marker that ExportPackage writes and ImportPackage requires before reading any line.
    ''' </summary>
    Const PackageFormat = "fenvizo-aumet-catalog"
    ''' <summary>
    ''' Guards the one-time folder choice in CatalogFolder.
    ''' </summary>
    Private Shared ReadOnly folderLock As New Object
    ''' <summary>
    ''' Shared across instances, so PreparePriceHistory runs one at a time in the process even for
    ''' stores on different files.
    ''' </summary>
    Private Shared ReadOnly prepLock As New Object

    ''' <summary>
    ''' Builds one AumetCatalogProduct per product row of the country. Rows whose RawJson does not
    ''' parse are dropped. Names come from several JSON paths, details come from FillDetails, and
    ''' the price comes from a lookup filled from offers and the stored public prices.
    ''' </summary>
    Function ReadProductsForLinking(countryId As Integer) As List(Of AumetCatalogProduct)
        Dim country = countryId.ToString(Globalization.CultureInfo.InvariantCulture)
        Dim livePrices As New Dictionary(Of String, Decimal)(StringComparer.Ordinal)
        EnsureFenvizoTables()
        Dim priced As Integer
        ' The number of stored public prices decides whether offer prices fill the gaps. With 250
        ' stored prices the cheapest offer price per product is loaded first; with 1500 the offers
        ' are skipped, and products with no public price get no price at all.
        Integer.TryParse(Query("SELECT COUNT(*) FROM FenvizoProductPrices WHERE CountryId=?", country)(0)(0), priced)
        If priced < 1000 Then
            ' MIN over CAST(... AS REAL) picks the cheapest numeric offer price per product;
            ' SQLite returns it as text, which TryNumber parses back with the invariant culture.
            For Each row In Query("SELECT ProductId, MIN(CAST(UnitPrice AS REAL)) FROM Offers WHERE CountryId=? AND UnitPrice IS NOT NULL GROUP BY ProductId", country)
                Dim amount As Decimal
                If row(1) IsNot Nothing AndAlso TryNumber(row(1), amount) AndAlso amount > 0 Then livePrices(row(0)) = amount
            Next
        End If
        ' Loaded after the offer prices, so the stored public price overwrites the dictionary
        ' entry: an offer minimum of 9.5 and a public price of 10 give 10.
        For Each row In Query("SELECT ProductId, PublicPrice FROM FenvizoProductPrices WHERE CountryId=?", country)
            Dim amount As Decimal
            If row(1) IsNot Nothing AndAlso TryNumber(row(1), amount) AndAlso amount > 0 Then livePrices(row(0)) = amount
        Next
        Dim products As New List(Of AumetCatalogProduct)
        For Each row In Query("SELECT Id, RawJson, FirstSeenAt FROM Products WHERE CountryId=?", country)
            Dim data As JObject
            Try
                ' A row with malformed JSON is skipped rather than failing the whole read.
                data = JObject.Parse(row(1))
            Catch
                Continue For
            End Try
            Dim item As New AumetCatalogProduct With {.Id = row(0), .RawJson = row(1)}
            ' SelectToken treats "label.name" as a nested path. The order here fixes the order of
            ' Names, and AddName drops blanks and exact duplicates.
            For Each path In {"label.name", "name", "name_en", "name_ar", "product_name"}
                AddName(item.Names, Value(data, path))
            Next
            Dim labels = TryCast(data("labels"), JArray)
            If labels IsNot Nothing Then
                For Each label In labels
                    If TypeOf label Is JObject Then AddName(item.Names, Value(label, "name"))
                Next
            End If
            ' A missing barcode becomes "" rather than Nothing, so callers can compare against ""
            ' safely.
            item.Barcode = If(Value(data, "bar_code"), "")
            FillDetails(item, data)
            Dim livePrice As Decimal
            ' Keys are compared ordinally, so a product id must match the Offers or price row text
            ' exactly to get a price.
            If livePrices.TryGetValue(row(0), livePrice) Then item.PublicPrice = livePrice
            Dim seen As DateTimeOffset
            ' Stamps without an offset are read as UTC and then shown in local time; an unparsable
            ' stamp leaves FirstSeen unset.
            If DateTimeOffset.TryParse(row(2), Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.AssumeUniversal, seen) Then
                item.FirstSeen = seen.LocalDateTime
            End If
            products.Add(item)
        Next
        Return products
    End Function

    ''' <summary>
    ''' Fills the display fields of a catalogue item from the product JSON. Every field is taken
    ''' from a fixed JSON key, and missing keys become "".
    ''' </summary>
    Private Shared Sub FillDetails(item As AumetCatalogProduct, product As JObject)
        Dim labels = TryCast(product("labels"), JArray)
        For Each label In If(labels, New JArray())
            Dim labelName = If(TypeOf label Is JObject, If(Value(label, "name"), ""), "").Trim
            If labelName = "" Then Continue For
            ' The first Arabic-script label becomes NameAr and the first other non-blank label
            ' becomes NameEn; later labels never replace either. VB string "=" treats Nothing as
            ' "", so this works whether the properties start as Nothing or "".
            If ContainsArabic(labelName) Then
                If item.NameAr = "" Then item.NameAr = labelName
            ElseIf item.NameEn = "" Then
                item.NameEn = labelName
            End If
        Next
        Dim categories = TryCast(product("categories"), JArray)
        If categories IsNot Nothing Then
            ' The Arabic category name is preferred, then the plain one, and blanks are dropped:
            ' [{category_name_ar:"A"},{category_name:"B"},{}] gives "A › B".
            item.Category = String.Join(" › ",
                categories.OfType(Of JObject)().Select(Function(c) If(Value(c, "category_name_ar"), If(Value(c, "category_name"), ""))).Where(Function(x) x <> ""))
        End If
        item.Manufacturer = If(Value(product, "manufacturer_name"), "")
        item.ScientificName = If(Value(product, "scientific_name"), "")
        Dim active = TryCast(product("active_ingredient"), JArray)
        ' Used only when scientific_name is missing or blank. Ingredients may be objects (name,
        ' then name_en) or plain values, so ["x","y"] gives "x + y".
        If item.ScientificName = "" AndAlso active IsNot Nothing AndAlso active.Count > 0 Then
            item.ScientificName = String.Join(" + ",
                active.Select(Function(a) If(TypeOf a Is JObject, If(Value(a, "name"), If(Value(a, "name_en"), "")), a.ToString)).Where(Function(x) x <> ""))
        End If
        item.Strength = If(Value(product, "strength"), "")
        item.DosageForm = If(Value(product, "dosage"), "")
        Dim country = TryCast(product("made_in_country"), JObject)
        If country IsNot Nothing Then item.MadeIn = If(Value(country, "country_name"), "")
        ' Value turns a JSON true into "True" and compares ignoring case, so true and "true" both
        ' count, while 1 or "yes" do not.
        item.IsMedicine = String.Equals(Value(product, "is_medicine"), "True", StringComparison.OrdinalIgnoreCase)
        item.IsCold = String.Equals(Value(product, "is_cold"), "True", StringComparison.OrdinalIgnoreCase)
    End Sub

    ''' <summary>
    ''' Tests only the basic Arabic block U+0600 to U+06FF; characters from other Arabic blocks do
    ''' not count as Arabic here.
    ''' </summary>
    Private Shared Function ContainsArabic(text As String) As Boolean
        For Each character In text
            If character >= ChrW(&H600) AndAlso character <= ChrW(&H6FF) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Creates the price tables if they are missing and upgrades older layouts. It is cheap to
    ''' repeat, so every public price method calls it first, before opening its own transaction.
    ''' </summary>
    Private Sub EnsureFenvizoTables()
        Query("CREATE TABLE IF NOT EXISTS FenvizoProductPrices (CountryId TEXT NOT NULL, ProductId TEXT NOT NULL, PublicPrice TEXT NOT NULL, ObservedAt TEXT NOT NULL, PRIMARY KEY(CountryId,ProductId))")
        Query("CREATE TABLE IF NOT EXISTS FenvizoPriceChanges (Id INTEGER PRIMARY KEY, CountryId TEXT NOT NULL, ProductId TEXT NOT NULL, OldPrice TEXT NOT NULL, NewPrice TEXT NOT NULL, ObservedAt TEXT NOT NULL)")
        Query("CREATE INDEX IF NOT EXISTS IX_FenvizoPriceChanges_Time ON FenvizoPriceChanges(CountryId,ObservedAt)")
        Query("CREATE TABLE IF NOT EXISTS FenvizoMeta (Key TEXT PRIMARY KEY, Value TEXT)")
        ' Both columns are added in one transaction, so checking PharmacyPrice alone shows whether
        ' the pair exists.
        If Not HasColumn("FenvizoProductPrices", "PharmacyPrice") Then
            InTransaction(Sub()
                Query("ALTER TABLE FenvizoProductPrices ADD COLUMN PharmacyPrice TEXT")
                Query("ALTER TABLE FenvizoProductPrices ADD COLUMN Distributor TEXT")
            End Sub)
        End If
        ' When the change table gains its pharmacy and distributor columns, the existing change
        ' rows are deleted and every "PriceBackfill." marker is removed. That includes the
        ' "PriceBackfill.LastId." cursors, so BackfillPriceHistory rebuilds the whole history with
        ' the new columns.
        If Not HasColumn("FenvizoPriceChanges", "OldPharmacyPrice") Then
            InTransaction(Sub()
                Query("ALTER TABLE FenvizoPriceChanges ADD COLUMN OldPharmacyPrice TEXT")
                Query("ALTER TABLE FenvizoPriceChanges ADD COLUMN NewPharmacyPrice TEXT")
                Query("ALTER TABLE FenvizoPriceChanges ADD COLUMN Distributor TEXT")
                Query("DELETE FROM FenvizoPriceChanges")
                Query("DELETE FROM FenvizoMeta WHERE Key LIKE 'PriceBackfill.%'")
            End Sub)
        End If
    End Sub

    Private Function HasColumn(table As String, column As String) As Boolean
        Return Query("PRAGMA table_info(" & table & ")").Any(Function(r) String.Equals(r(1), column, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>
    ''' Returns the invariant text of a positive number, or Nothing, so zero, negative or
    ''' non-numeric prices are stored as NULL.
    ''' </summary>
    Private Shared Function PriceText(item As JToken, path As String) As String
        Dim amount As Decimal
        If item IsNot Nothing AndAlso TryNumber(Value(item, path), amount) AndAlso amount > 0 Then Return amount.ToString(Globalization.CultureInfo.InvariantCulture)
        Return Nothing
    End Function

    ''' <summary>
    ''' Switches the connection's file to WAL once per process. A file already in WAL only sets the
    ''' flag. Errors are swallowed and leave walOn False, so a later call tries again.
    ''' </summary>
    Private Sub UseWriteAheadLog()
        If walOn Then Return
        Try
            Dim current = Query("PRAGMA journal_mode")
            If current.Count > 0 AndAlso String.Equals(current(0)(0), "wal", StringComparison.OrdinalIgnoreCase) Then
                walOn = True
                Return
            End If
            ' With a zero timeout a database that is locked elsewhere fails at once instead of
            ' waiting five seconds; the Catch then ignores that failure.
            Query("PRAGMA busy_timeout=0")
            Try
                Dim changed = Query("PRAGMA journal_mode=WAL")
                walOn = changed.Count > 0 AndAlso String.Equals(changed(0)(0), "wal", StringComparison.OrdinalIgnoreCase)
            Finally
                ' Restores the constructor's 5000 ms, not any value a caller set earlier;
                ' OpenShared therefore sets its own value after calling this.
                Query("PRAGMA busy_timeout=5000")
            End Try
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Stores one public price per product from a page's data array inside one transaction and logs
    ''' each move to FenvizoPriceChanges. It returns the number of change rows written.
    ''' EnsureFenvizoTables runs first because it opens its own transactions, which cannot start
    ''' once BEGIN IMMEDIATE is active.
    ''' </summary>
    Function SavePublicPrices(countryId As Integer, root As JObject) As Integer
        EnsureFenvizoTables()
        Dim country = countryId.ToString(Globalization.CultureInfo.InvariantCulture)
        ' The collection time is stored as UTC "o" text when it parses. ObservedAt values are
        ' compared as text elsewhere, so they order correctly only in the UTC "o" format.
        Dim observedText = Value(root, "fenvizo_collected_at")
        ' With no collection time the current UTC time is used; text that will not parse is stored
        ' exactly as given.
        If observedText Is Nothing Then observedText = DateTime.UtcNow.ToString("o", Globalization.CultureInfo.InvariantCulture)
        Dim parsedAt As DateTimeOffset
        Dim observed = If(DateTimeOffset.TryParse(observedText, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.AssumeUniversal, parsedAt),
                          parsedAt.UtcDateTime.ToString("o", Globalization.CultureInfo.InvariantCulture), observedText)
        Dim data = TryCast(root("data"), JArray)
        ' A page without a data array writes nothing and opens no transaction.
        If data Is Nothing Then Return 0
        Dim changed = 0
        Query("BEGIN IMMEDIATE")
        Try
            For Each item In data
                Dim product = Value(item, "product_id")
                Dim price As Decimal
                ' Items with no product id or a non-positive or non-numeric unit_price are
                ' skipped. "12.50" is kept as the text "12.50", because Decimal keeps its scale,
                ' while comparisons below are numeric.
                If String.IsNullOrEmpty(product) OrElse Not TryNumber(Value(item, "unit_price"), price) OrElse price <= 0 Then Continue For
                Dim priceText = price.ToString(Globalization.CultureInfo.InvariantCulture)
                Dim pharmacy = Me.PriceText(item, "best_price")
                Dim dist = Value(item, "entity.name")
                Dim old = Query("SELECT PublicPrice, PharmacyPrice FROM FenvizoProductPrices WHERE CountryId=? AND ProductId=?", country, product)
                ' A product seen for the first time has no stored price, so its baseline is the
                ' newest Offers row last seen before this collection time.
                If old.Count = 0 Then
                    Query("INSERT INTO FenvizoProductPrices (CountryId,ProductId,PublicPrice,ObservedAt,PharmacyPrice,Distributor) VALUES (?,?,?,?,?,?)",
                          country, product, priceText, observed, pharmacy, dist)
                    Dim previous = LastOfferPrice(country, product, observed)
                    Dim before As Decimal
                    ' Example: an offer priced 10 was seen earlier and the public price is now 12,
                    ' so a 10 → 12 change is logged with that offer's BestPrice as the old
                    ' pharmacy price.
                    If previous IsNot Nothing AndAlso TryNumber(previous(0), before) AndAlso before > 0 AndAlso before <> price Then
                        Query("INSERT INTO FenvizoPriceChanges (CountryId,ProductId,OldPrice,NewPrice,ObservedAt,OldPharmacyPrice,NewPharmacyPrice,Distributor) VALUES (?,?,?,?,?,?,?,?)",
                              country, product, before.ToString(Globalization.CultureInfo.InvariantCulture), priceText, observed,
                              previous(1), pharmacy, dist)
                        changed += 1
                    End If
                Else
                    Dim before As Decimal
                    ' Numeric comparison, so a stored "12.5" against a new "12.50" logs nothing;
                    ' an unparsable stored price also logs nothing but is still overwritten.
                    If TryNumber(old(0)(0), before) AndAlso before <> price Then
                        Query("INSERT INTO FenvizoPriceChanges (CountryId,ProductId,OldPrice,NewPrice,ObservedAt,OldPharmacyPrice,NewPharmacyPrice,Distributor) VALUES (?,?,?,?,?,?,?,?)",
                              country, product, old(0)(0), priceText, observed, old(0)(1), pharmacy, dist)
                        changed += 1
                    End If
                    ' The row is rewritten even when the price did not move, so ObservedAt always
                    ' carries the latest page's time.
                    Query("UPDATE FenvizoProductPrices SET PublicPrice=?, PharmacyPrice=?, Distributor=?, ObservedAt=? WHERE CountryId=? AND ProductId=?",
                          priceText, pharmacy, dist, observed, country, product)
                End If
            Next
            Query("COMMIT")
        Catch
            ' Rolling back discards the whole page, the change rows included, and the exception
            ' reaches the caller.
            Query("ROLLBACK")
            Throw
        End Try
        Return changed
    End Function

    ''' <summary>
    ''' Rebuilds FenvizoPriceChanges once per country from the Offers entries in ChangeHistory, in
    ''' windows of 20000 HistoryIds. Each window's rows commit together with the cursor, so an
    ''' interrupted run resumes after the last committed window. The done key written at the end
    ''' stops any later rerun.
    ''' </summary>
    Private Sub BackfillPriceHistory(country As String)
        Dim doneKey = "PriceBackfill." & country
        Dim cursorKey = "PriceBackfill.LastId." & country
        ' Created here as well, so the backfill can run even on a file where FenvizoMeta does not
        ' exist yet.
        Query("CREATE TABLE IF NOT EXISTS FenvizoMeta (Key TEXT PRIMARY KEY, Value TEXT)")
        If Query("SELECT Value FROM FenvizoMeta WHERE Key=?", doneKey).Count > 0 Then Return
        Dim cursor As Long = 0
        Dim savedCursor = Query("SELECT Value FROM FenvizoMeta WHERE Key=?", cursorKey)
        If savedCursor.Count > 0 AndAlso savedCursor(0)(0) IsNot Nothing Then Long.TryParse(savedCursor(0)(0), cursor)
        Dim ceiling As Long = 0
        ' The ceiling is fixed when the scan starts, so history added during the scan is not read.
        ' On an empty table MAX gives NULL, so "0" is used and only the done key is written.
        Long.TryParse(If(Query("SELECT MAX(HistoryId) FROM ChangeHistory")(0)(0), "0"), ceiling)
        Dim seen As New HashSet(Of String)(StringComparer.Ordinal)
        Dim structured = SupportsJson()
        While cursor < ceiling
            ' Example: a cursor of 0 and a ceiling of 45000 scan (0,20000], (20000,40000] and
            ' (40000,45000].
            Dim stopId = Math.Min(ceiling, cursor + 20000L)
            ' Both paths return the same seven columns: product, old and new unit price, time, old
            ' and new best price, and distributor. Only the SQL path filters prices beforehand,
            ' which is why the checks below repeat the filter.
            Dim rows = If(structured, ScanWindowSql(country, cursor, stopId), ScanWindowParsed(country, cursor, stopId))
            Dim staged As New List(Of String())
            For Each row In rows
                Dim before As Decimal, after As Decimal
                If Not (TryNumber(row(1), before) AndAlso TryNumber(row(2), after)) Then Continue For
                If before <= 0 OrElse after <= 0 OrElse before = after OrElse String.IsNullOrEmpty(row(0)) Then Continue For
                Dim priceText = before.ToString(Globalization.CultureInfo.InvariantCulture)
                Dim newPriceText = after.ToString(Globalization.CultureInfo.InvariantCulture)
                ' The key holds the product, both prices and the first ten characters of the time,
                ' the date part of "o" text. One move reported by several offers on the same day
                ' is therefore stored once. The set lasts for one run only.
                If seen.Add(row(0) & "|" & priceText & "|" & newPriceText & "|" & Clip10(row(3))) Then
                    ' Pharmacy prices are normalised to positive invariant text or NULL, the same
                    ' way PriceText does it.
                    staged.Add({row(0), priceText, newPriceText, row(3), NumberText(row(4)), NumberText(row(5)), row(6)})
                End If
            Next
            Dim scannedUpTo = stopId.ToString(Globalization.CultureInfo.InvariantCulture)
            InTransaction(Sub()
                              For Each change In staged
                                  Query("INSERT INTO FenvizoPriceChanges (CountryId,ProductId,OldPrice,NewPrice,ObservedAt,OldPharmacyPrice,NewPharmacyPrice,Distributor) VALUES (?,?,?,?,?,?,?,?)",
                                        country, change(0), change(1), change(2), change(3), change(4), change(5), change(6))
                              Next
                              Query("INSERT OR REPLACE INTO FenvizoMeta (Key, Value) VALUES (?,?)", cursorKey, scannedUpTo)
                          End Sub)
            cursor = stopId
            ' No transaction is open between windows, so the short pause leaves a gap in which
            ' other connections can take the write lock.
            Threading.Thread.Sleep(15)
        End While
        InTransaction(Sub() Query("INSERT OR REPLACE INTO FenvizoMeta (Key, Value) VALUES (?,?)",
                                  doneKey, DateTime.UtcNow.ToString("o", Globalization.CultureInfo.InvariantCulture)))
    End Sub

    ''' <summary>
    ''' Probes for the json_extract function; an error such as a missing function means the scan has
    ''' to parse the JSON in .NET instead.
    ''' </summary>
    Private Function SupportsJson() As Boolean
        Try
            Return Query("SELECT json_extract('{""a"":1}', '$.a')")(0)(0) = "1"
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The window is HistoryId &gt; afterId and HistoryId &lt;= upTo. Non-numeric prices cast to 0
    ''' and fail the "&gt; 0" test, and the CAST comparison drops rows whose price did not change.
    ''' </summary>
    Private Function ScanWindowSql(country As String, afterId As Long, upTo As Long) As List(Of String())
        Return Query("SELECT ProductId, OldP, NewP, ObservedAt, OldB, NewB, Dist FROM " &
                     "(SELECT json_extract(NewJson,'$.product_id') AS ProductId, " &
                     "json_extract(OldJson,'$.unit_price') AS OldP, json_extract(NewJson,'$.unit_price') AS NewP, " &
                     "ObservedAt, json_extract(OldJson,'$.best_price') AS OldB, json_extract(NewJson,'$.best_price') AS NewB, " &
                     "json_extract(NewJson,'$.entity.name') AS Dist " &
                     "FROM ChangeHistory WHERE HistoryId>? AND HistoryId<=? AND CountryId=? AND RecordType='Offers') " &
                     "WHERE CAST(OldP AS REAL)>0 AND CAST(NewP AS REAL)>0 AND CAST(OldP AS REAL)<>CAST(NewP AS REAL)",
                     afterId.ToString(Globalization.CultureInfo.InvariantCulture), upTo.ToString(Globalization.CultureInfo.InvariantCulture), country)
    End Function

    ''' <summary>
    ''' Same output as ScanWindowSql but unfiltered; a row whose JSON fails to parse is skipped
    ''' without stopping the window.
    ''' </summary>
    Private Function ScanWindowParsed(country As String, afterId As Long, upTo As Long) As List(Of String())
        Dim staged As New List(Of String())
        For Each history In Query("SELECT OldJson, NewJson, ObservedAt FROM ChangeHistory WHERE HistoryId>? AND HistoryId<=? AND CountryId=? AND RecordType='Offers'",
                                  afterId.ToString(Globalization.CultureInfo.InvariantCulture), upTo.ToString(Globalization.CultureInfo.InvariantCulture), country)
            Try
                Dim oldData = JObject.Parse(history(0))
                Dim newData = JObject.Parse(history(1))
                staged.Add({Value(newData, "product_id"), Value(oldData, "unit_price"), Value(newData, "unit_price"), history(2),
                            Value(oldData, "best_price"), Value(newData, "best_price"), Value(newData, "entity.name")})
            Catch
            End Try
        Next
        Return staged
    End Function

    ''' <summary>
    ''' Returns the invariant text of a positive number, or Nothing for blank, zero, negative or
    ''' non-numeric text.
    ''' </summary>
    Private Shared Function NumberText(raw As String) As String
        Dim amount As Decimal
        If TryNumber(raw, amount) AndAlso amount > 0 Then Return amount.ToString(Globalization.CultureInfo.InvariantCulture)
        Return Nothing
    End Function

    Private Sub InTransaction(work As Action)
        ' SQLite cannot start a transaction inside an open one. Never call this, or
        ' EnsureFenvizoTables, which uses it, while a BEGIN is already active.
        Query("BEGIN IMMEDIATE")
        Try
            ' Any exception from work rolls back everything done in the transaction and is then
            ' rethrown to the caller.
            work()
            Query("COMMIT")
        Catch
            Query("ROLLBACK")
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Logs a change for each stored public price that has no change row yet but differs from the
    ''' newest offer price seen before it. Example: a public price of 15 observed at some time, with
    ''' the last earlier offer at 14, gives a 14 → 15 row at that time.
    ''' </summary>
    Private Sub ComparePricesWithOldOffers(country As String)
        ' The (CountryId, ProductId) index supports the NOT EXISTS test below, which runs once per
        ' stored price.
        InTransaction(Sub() Query("CREATE INDEX IF NOT EXISTS IX_FenvizoPriceChanges_Product ON FenvizoPriceChanges(CountryId,ProductId)"))
        ' Products with any change row at all are left out, so this adds at most one row per
        ' product. The select runs before the transaction and its rows are inserted afterwards in
        ' one batch.
        Dim pending = Query("SELECT pr.ProductId, o.UnitPrice, pr.PublicPrice, pr.ObservedAt, o.BestPrice, pr.PharmacyPrice, pr.Distributor " &
            "FROM FenvizoProductPrices pr JOIN Offers o ON o.CountryId=pr.CountryId AND o.Id=" &
            "(SELECT o2.Id FROM Offers o2 WHERE o2.CountryId=pr.CountryId AND o2.ProductId=pr.ProductId AND o2.UnitPrice IS NOT NULL AND o2.LastSeenAt<pr.ObservedAt ORDER BY o2.LastSeenAt DESC LIMIT 1) " &
            "WHERE pr.CountryId=? AND NOT EXISTS (SELECT 1 FROM FenvizoPriceChanges c WHERE c.CountryId=pr.CountryId AND c.ProductId=pr.ProductId) " &
            "AND CAST(o.UnitPrice AS REAL)>0 AND CAST(o.UnitPrice AS REAL)<>CAST(pr.PublicPrice AS REAL)", country)
        If pending.Count = 0 Then Return
        InTransaction(Sub()
                          For Each change In pending
                              Query("INSERT INTO FenvizoPriceChanges (CountryId,ProductId,OldPrice,NewPrice,ObservedAt,OldPharmacyPrice,NewPharmacyPrice,Distributor) VALUES (?,?,?,?,?,?,?,?)",
                                    country, change(0), change(1), change(2), change(3), change(4), change(5), change(6))
                          Next
                      End Sub)
    End Sub

    ''' <summary>
    ''' Summarises the stored price count, the latest price time and the change span as one Arabic
    ''' text; missing or unparsable times show as a dash through LocalDay.
    ''' </summary>
    Function PriceTrackingInfo(countryId As Integer) As String
        EnsureFenvizoTables()
        Dim country = countryId.ToString(Globalization.CultureInfo.InvariantCulture)
        Dim snapshot = Query("SELECT COUNT(*), MAX(ObservedAt) FROM FenvizoProductPrices WHERE CountryId=?", country)(0)
        Dim changes = Query("SELECT COUNT(*), MIN(ObservedAt), MAX(ObservedAt) FROM FenvizoPriceChanges WHERE CountryId=?", country)(0)
        Return $"أسعار متسجلة: {snapshot(0)} صنف (آخر تحديث {LocalDay(snapshot(1))}) · تغييرات متسجلة: {changes(0)} (من {LocalDay(changes(1))} لـ {LocalDay(changes(2))})"
    End Function

    ''' <summary>
    ''' Reads stored UTC text, with a missing offset taken as UTC, and formats it in local time as
    ''' dd/MM/yyyy HH:mm with the invariant culture.
    ''' </summary>
    Private Shared Function LocalDay(utc As String) As String
        Dim stamp As DateTimeOffset
        If utc IsNot Nothing AndAlso DateTimeOffset.TryParse(utc, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.AssumeUniversal, stamp) Then
            Return stamp.LocalDateTime.ToString("dd/MM/yyyy HH:mm", Globalization.CultureInfo.InvariantCulture)
        End If
        Return "—"
    End Function

    ''' <summary>
    ''' Takes at most the first ten characters; for "o" text that is the yyyy-MM-dd part, and
    ''' Nothing gives "".
    ''' </summary>
    Private Shared Function Clip10(text As String) As String
        Return If(text Is Nothing, "", If(text.Length > 10, text.Substring(0, 10), text))
    End Function

    ''' <summary>
    ''' Returns {UnitPrice, BestPrice} of the newest priced offer last seen strictly before the
    ''' given time, or Nothing. The time comparison is on text, so both sides must be UTC "o"
    ''' strings.
    ''' </summary>
    Private Function LastOfferPrice(country As String, productId As String, beforeUtc As String) As String()
        Dim rows = Query("SELECT UnitPrice, BestPrice FROM Offers WHERE CountryId=? AND ProductId=? AND UnitPrice IS NOT NULL AND LastSeenAt<? ORDER BY LastSeenAt DESC LIMIT 1",
                         country, productId, beforeUtc)
        Return If(rows.Count = 0, Nothing, rows(0))
    End Function

    ''' <summary>
    ''' Serialises the work on prepLock and runs it at lower thread priority; the Finally restores
    ''' the priority even when the work throws.
    ''' </summary>
    Function PreparePriceHistory(countryId As Integer) As Integer
        SyncLock prepLock
            Dim thread = Threading.Thread.CurrentThread, normal = thread.Priority
            thread.Priority = Threading.ThreadPriority.BelowNormal
            Try
                Return PreparePriceHistoryCore(countryId)
            Finally
                thread.Priority = normal
            End Try
        End SyncLock
    End Function

    ''' <summary>
    ''' Runs the one-time backfill, then compares prices with old offers only when the price table
    ''' has changed since the last comparison. It returns how many change rows were added.
    ''' </summary>
    Private Function PreparePriceHistoryCore(countryId As Integer) As Integer
        EnsureFenvizoTables()
        Dim country = countryId.ToString(Globalization.CultureInfo.InvariantCulture)
        Dim before = CountChanges(country)
        BackfillPriceHistory(country)
        Dim snapshot = Query("SELECT COUNT(*), MAX(ObservedAt) FROM FenvizoProductPrices WHERE CountryId=?", country)(0)
        ' The stamp is the price count and the latest ObservedAt, such as "812|" followed by that
        ' time. Nothing concatenates as "", so an empty table gives "0|".
        Dim stamp = snapshot(0) & "|" & snapshot(1)
        Dim doneKey = "PriceCompare." & country
        Dim current = Query("SELECT Value FROM FenvizoMeta WHERE Key=?", doneKey)
        ' The stamp is written only after the comparison succeeds, so a failed comparison is
        ' repeated on the next call.
        If current.Count = 0 OrElse current(0)(0) <> stamp Then
            ComparePricesWithOldOffers(country)
            InTransaction(Sub() Query("INSERT OR REPLACE INTO FenvizoMeta (Key, Value) VALUES (?,?)", doneKey, stamp))
        End If
        ' The result is the difference of two counts, so every row added by either step is
        ' included.
        Return CountChanges(country) - before
    End Function

    Private Function CountChanges(country As String) As Integer
        Dim total As Integer
        Integer.TryParse(Query("SELECT COUNT(*) FROM FenvizoPriceChanges WHERE CountryId=?", country)(0)(0), total)
        Return total
    End Function

    ''' <summary>
    ''' True until BackfillPriceHistory has written the country's done key; clearing the markers in
    ''' EnsureFenvizoTables makes it True again.
    ''' </summary>
    Function PriceHistoryNeedsFirstScan(countryId As Integer) As Boolean
        EnsureFenvizoTables()
        Return Query("SELECT Value FROM FenvizoMeta WHERE Key=?", "PriceBackfill." & countryId.ToString(Globalization.CultureInfo.InvariantCulture)).Count = 0
    End Function

    ''' <summary>
    ''' Lists logged price changes between two local times, newest first, with product names,
    ''' barcode, pharmacy prices and distributor.
    ''' </summary>
    Function PriceChanges(countryId As Integer, fromLocal As DateTime, toLocal As DateTime) As List(Of AumetPriceChange)
        EnsureFenvizoTables()
        Dim result As New List(Of AumetPriceChange)
        ' Local bounds are converted to UTC "o" text so they compare as text with the stored
        ' ObservedAt; a DateTime of Unspecified kind is treated as local by ToUniversalTime.
        Dim fromText = fromLocal.ToUniversalTime.ToString("o", Globalization.CultureInfo.InvariantCulture)
        Dim toText = toLocal.ToUniversalTime.ToString("o", Globalization.CultureInfo.InvariantCulture)
        ' The range is half-open, from inclusive and to exclusive, and is capped at 20000 rows.
        ' When a change row has no new pharmacy price or distributor, the current price row
        ' supplies them.
        Dim rows = Query("SELECT c.ProductId, c.OldPrice, c.NewPrice, c.ObservedAt, p.RawJson, c.OldPharmacyPrice, " &
                         "COALESCE(c.NewPharmacyPrice, pr.PharmacyPrice), COALESCE(c.Distributor, pr.Distributor) " &
                         "FROM FenvizoPriceChanges c " &
                         "LEFT JOIN Products p ON p.CountryId=c.CountryId AND p.Id=c.ProductId " &
                         "LEFT JOIN FenvizoProductPrices pr ON pr.CountryId=c.CountryId AND pr.ProductId=c.ProductId " &
                         "WHERE c.CountryId=? AND c.ObservedAt>=? AND c.ObservedAt<? ORDER BY c.ObservedAt DESC LIMIT 20000",
                         countryId.ToString(Globalization.CultureInfo.InvariantCulture), fromText, toText)
        For Each row In rows
            Dim change As New AumetPriceChange With {.ProductId = row(0)}
            TryNumber(row(1), change.OldPrice)
            TryNumber(row(2), change.NewPrice)
            Dim amount As Decimal
            ' Only positive pharmacy prices are set, so zero or unparsable text leaves these
            ' properties as they were.
            If TryNumber(row(5), amount) AndAlso amount > 0 Then change.OldPharmacyPrice = amount
            If TryNumber(row(6), amount) AndAlso amount > 0 Then change.NewPharmacyPrice = amount
            change.Distributor = If(row(7), "")
            Dim moment As DateTimeOffset
            If DateTimeOffset.TryParse(row(3), Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.AssumeUniversal, moment) Then
                change.ObservedAt = moment.LocalDateTime
            End If
            ' FillDetails is reused so the names follow the same label rules as
            ' ReadProductsForLinking; broken product JSON just leaves the names and barcode empty.
            If row(4) IsNot Nothing Then
                Try
                    Dim catalogItem As New AumetCatalogProduct
                    Dim data = JObject.Parse(row(4))
                    FillDetails(catalogItem, data)
                    change.NameAr = catalogItem.NameAr
                    change.NameEn = catalogItem.NameEn
                    change.Barcode = If(Value(data, "bar_code"), "")
                Catch
                End Try
            End If
            result.Add(change)
        Next
        Return result
    End Function

    ''' <summary>
    ''' Writes a gzip file of UTF-8 JSON lines without a byte order mark: a header, one line per
    ''' product with its stored price, then one "change" line per price change. Only product lines
    ''' are counted. The Using block disposes writer, gzip and file in reverse order, which flushes
    ''' the compressed data.
    ''' </summary>
    Function ExportPackage(countryId As Integer, file As String) As Integer
        EnsureFenvizoTables()
        Dim country = countryId.ToString(Globalization.CultureInfo.InvariantCulture)
        Dim count = 0
        Using stream = System.IO.File.Create(file), zip As New GZipStream(stream, CompressionLevel.Optimal),
                writer As New StreamWriter(zip, New UTF8Encoding(False))
            writer.WriteLine((New JObject From {{"format", PackageFormat}, {"version", 2}, {"country", countryId},
                                               {"exportedAt", DateTime.UtcNow.ToString("o", Globalization.CultureInfo.InvariantCulture)}}).ToString(Formatting.None))
            For Each row In Query("SELECT p.Id, p.RawJson, p.FirstSeenAt, p.LastSeenAt, pr.PublicPrice, pr.ObservedAt, " &
                                  "pr.PharmacyPrice, pr.Distributor " &
                                  "FROM Products p LEFT JOIN FenvizoProductPrices pr ON pr.CountryId=p.CountryId AND pr.ProductId=p.Id WHERE p.CountryId=?", country)
                Dim line As New JObject From {{"id", row(0)}, {"raw", row(1)}, {"first", row(2)}, {"last", row(3)}}
                ' The price fields appear only when the product has a stored price; pharmacy price
                ' and distributor are added only when they are not NULL.
                If row(4) IsNot Nothing Then
                    line("price") = row(4)
                    line("priceAt") = row(5)
                    If row(6) IsNot Nothing Then line("pharmacy") = row(6)
                    If row(7) IsNot Nothing Then line("dist") = row(7)
                End If
                writer.WriteLine(line.ToString(Formatting.None))
                count += 1
            Next
            For Each row In Query("SELECT ProductId, OldPrice, NewPrice, ObservedAt, OldPharmacyPrice, NewPharmacyPrice, Distributor " &
                                  "FROM FenvizoPriceChanges WHERE CountryId=?", country)
                Dim line As New JObject From {{"type", "change"}, {"id", row(0)}, {"old", row(1)}, {"new", row(2)}, {"at", row(3)}}
                If row(4) IsNot Nothing Then line("oldPharmacy") = row(4)
                If row(5) IsNot Nothing Then line("newPharmacy") = row(5)
                If row(6) IsNot Nothing Then line("dist") = row(6)
                writer.WriteLine(line.ToString(Formatting.None))
            Next
        End Using
        Return count
    End Function

    ''' <summary>
    ''' Merges an exported package into this store for the same country in one transaction; one
    ''' malformed line rolls back the whole import. Products and prices are replaced only by
    ''' strictly newer timestamps, and change lines go through ImportChange. The result counts
    ''' product lines that had the required fields.
    ''' </summary>
    Function ImportPackage(countryId As Integer, file As String) As Integer
        EnsureFenvizoTables()
        Dim country = countryId.ToString(Globalization.CultureInfo.InvariantCulture)
        Dim count = 0
        Using stream = System.IO.File.OpenRead(file), zip As New GZipStream(stream, CompressionMode.Decompress),
                reader As New StreamReader(zip, Encoding.UTF8)
            ' Only the format marker and the country are checked; the version number in the header
            ' is not read.
            Dim header = JObject.Parse(reader.ReadLine())
            If Value(header, "format") <> PackageFormat Then Throw New InvalidDataException("الملف ده مش ملف كتالوج أوميت من البرنامج.")
            ' Value returns the JSON number as text, so a header country of 7 matches countryId 7
            ' through the invariant string "7".
            If Value(header, "country") <> country Then Throw New InvalidDataException("الملف ده لدولة تانية.")
            Query("BEGIN IMMEDIATE")
            Try
                Do
                    Dim rawLine = reader.ReadLine()
                    If rawLine Is Nothing Then Exit Do
                    If rawLine.Trim = "" Then Continue Do
                    Dim line = JObject.Parse(rawLine)
                    If Value(line, "type") = "change" Then
                        ImportChange(country, line)
                        Continue Do
                    End If
                    Dim id = Value(line, "id"), raw = Value(line, "raw")
                    Dim firstSeen = Value(line, "first"), lastSeen = Value(line, "last")
                    ' Product lines without an id, raw JSON or last-seen time are skipped and not
                    ' counted.
                    If String.IsNullOrEmpty(id) OrElse
                       String.IsNullOrEmpty(raw) OrElse
                       String.IsNullOrEmpty(lastSeen) Then Continue Do
                    Dim existing = Query("SELECT LastSeenAt FROM Products WHERE CountryId=? AND Id=?", country, id)
                    If existing.Count = 0 Then
                        ' A missing first-seen time falls back to the last-seen time, so
                        ' FirstSeenAt is never NULL.
                        Query("INSERT INTO Products (CountryId,Id,RawJson,FirstSeenAt,LastSeenAt) VALUES (?,?,?,?,?)",
                              country, id, raw, If(firstSeen, lastSeen), lastSeen)
                    ElseIf String.CompareOrdinal(lastSeen, existing(0)(0)) > 0 Then
                        Query("UPDATE Products SET RawJson=?, LastSeenAt=? WHERE CountryId=? AND Id=?",
                              raw, lastSeen, country, id)
                    End If
                    Dim price = Value(line, "price")
                    Dim priceAt = Value(line, "priceAt")
                    ' The price needs both a value and a time. An import overwrites the price
                    ' without writing a FenvizoPriceChanges row; price history arrives only
                    ' through the change lines.
                    If Not String.IsNullOrEmpty(price) AndAlso Not String.IsNullOrEmpty(priceAt) Then
                        Dim stamped = Query("SELECT ObservedAt FROM FenvizoProductPrices WHERE CountryId=? AND ProductId=?", country, id)
                        If stamped.Count = 0 Then
                            Query("INSERT INTO FenvizoProductPrices (CountryId,ProductId,PublicPrice,ObservedAt,PharmacyPrice,Distributor) VALUES (?,?,?,?,?,?)",
                                  country, id, price, priceAt, Value(line, "pharmacy"), Value(line, "dist"))
                        ElseIf String.CompareOrdinal(priceAt, stamped(0)(0)) > 0 Then
                            Query("UPDATE FenvizoProductPrices SET PublicPrice=?, PharmacyPrice=?, Distributor=?, ObservedAt=? WHERE CountryId=? AND ProductId=?",
                                  price, Value(line, "pharmacy"), Value(line, "dist"), priceAt, country, id)
                        End If
                    End If
                    ' Counted even when the stored rows were already newer and nothing changed.
                    count += 1
                Loop
                Query("COMMIT")
            Catch
                Query("ROLLBACK")
                Throw
            End Try
        End Using
        Return count
    End Function

    ''' <summary>
    ''' Adds one price change from a package line unless the same product, time and new price text
    ''' is already stored. Old prices are not compared, and the text match means "12.5" and "12.50"
    ''' count as different.
    ''' </summary>
    Private Sub ImportChange(country As String, line As JObject)
        Dim id = Value(line, "id"), old = Value(line, "old"), newPrice = Value(line, "new"), stamp = Value(line, "at")
        If String.IsNullOrEmpty(id) OrElse String.IsNullOrEmpty(old) OrElse String.IsNullOrEmpty(newPrice) OrElse String.IsNullOrEmpty(stamp) Then Return
        If Query("SELECT 1 FROM FenvizoPriceChanges WHERE CountryId=? AND ProductId=? AND ObservedAt=? AND NewPrice=? LIMIT 1",
                 country, id, stamp, newPrice).Count > 0 Then Return
        Query("INSERT INTO FenvizoPriceChanges (CountryId,ProductId,OldPrice,NewPrice,ObservedAt,OldPharmacyPrice,NewPharmacyPrice,Distributor) VALUES (?,?,?,?,?,?,?,?)",
              country, id, old, newPrice, stamp, Value(line, "oldPharmacy"), Value(line, "newPharmacy"), Value(line, "dist"))
    End Sub

    ''' <summary>
    ''' Counts, for the country's readable products, how many have each display field filled or flag
    ''' set. The labelled total comes first, then the fields in array order. The dictionary keys are
    ''' the same literals as the array, so changing one label means changing both places.
    ''' </summary>
    Function FieldCoverage(countryId As Integer) As List(Of KeyValuePair(Of String, Integer))
        Dim counts As New Dictionary(Of String, Integer)
        Dim total = 0
        Dim fields = {"الاسم العربي", "الاسم الإنجليزي", "الباركود", "التصنيف", "دواء", "مبرد", "بلد الصنع", "المادة الفعالة / الاسم العلمي", "الشركة المنتجة", "التركيز", "الشكل الدوائي"}
        For Each field In fields
            counts(field) = 0
        Next
        ' Reuses ReadProductsForLinking, so products with malformed JSON are left out of the total
        ' and every count.
        For Each item In ReadProductsForLinking(countryId)
            total += 1
            If item.NameAr <> "" Then counts("الاسم العربي") += 1
            If item.NameEn <> "" Then counts("الاسم الإنجليزي") += 1
            If item.Barcode <> "" Then counts("الباركود") += 1
            If item.Category <> "" Then counts("التصنيف") += 1
            If item.IsMedicine Then counts("دواء") += 1
            If item.IsCold Then counts("مبرد") += 1
            If item.MadeIn <> "" Then counts("بلد الصنع") += 1
            If item.ScientificName <> "" Then counts("المادة الفعالة / الاسم العلمي") += 1
            If item.Manufacturer <> "" Then counts("الشركة المنتجة") += 1
            If item.Strength <> "" Then counts("التركيز") += 1
            If item.DosageForm <> "" Then counts("الشكل الدوائي") += 1
        Next
        Dim result As New List(Of KeyValuePair(Of String, Integer)) From {New KeyValuePair(Of String, Integer)("الإجمالي", total)}
        For Each field In fields
            result.Add(New KeyValuePair(Of String, Integer)(field, counts(field)))
        Next
        Return result
    End Function

    ''' <summary>
    ''' Returns the number of stored products and sets lastSeen to the newest public price time.
    ''' When no price exists it falls back to the newest product LastSeenAt, shown in local time,
    ''' and gives Nothing when neither parses.
    ''' </summary>
    Function CatalogStats(countryId As Integer, ByRef lastSeen As DateTime?) As Integer
        Dim country = countryId.ToString(Globalization.CultureInfo.InvariantCulture)
        EnsureFenvizoTables()
        Dim products As Integer
        Integer.TryParse(Query("SELECT COUNT(*) FROM Products WHERE CountryId=?", country)(0)(0), products)
        lastSeen = Nothing
        Dim raw = Query("SELECT MAX(ObservedAt) FROM FenvizoProductPrices WHERE CountryId=?", country)(0)(0)
        If raw Is Nothing AndAlso products > 0 Then raw = Query("SELECT MAX(LastSeenAt) FROM Products WHERE CountryId=?", country)(0)(0)
        Dim parsed As DateTimeOffset
        If raw IsNot Nothing AndAlso DateTimeOffset.TryParse(raw, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.AssumeUniversal, parsed) Then
            lastSeen = parsed.LocalDateTime
        End If
        Return products
    End Function

    ''' <summary>
    ''' Adds a trimmed, non-blank name unless an identical one is already in the list; the
    ''' comparison is case-sensitive.
    ''' </summary>
    Private Shared Sub AddName(names As List(Of String), candidate As String)
        If candidate Is Nothing Then Return
        Dim item = candidate.Trim
        If item <> "" AndAlso Not names.Contains(item) Then names.Add(item)
    End Sub

#Region "SQLite P/Invoke"
    ''' <summary>
    ''' winsqlite3.dll is the SQLite library that ships with Windows; every import below declares
    ''' StdCall.
    ''' </summary>
    Const Native = "winsqlite3.dll"
    ''' <summary>
    ''' Takes a UTF-16 file name and creates the file when it does not exist; the handle comes back
    ''' through the ByRef argument.
    ''' </summary>
    <DllImport(Native, EntryPoint:="sqlite3_open16", CallingConvention:=CallingConvention.StdCall)>
    Private Shared Function sqlite3_open16(<MarshalAs(UnmanagedType.LPWStr)> file As String, ByRef handle As IntPtr) As Integer
    End Function

    <DllImport(Native, EntryPoint:="sqlite3_close", CallingConvention:=CallingConvention.StdCall)>
    Private Shared Function sqlite3_close(handle As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' A length of -1 reads the SQL up to its terminator, and the tail is ignored, so only the
    ''' first statement of each string is compiled.
    ''' </summary>
    <DllImport(Native, EntryPoint:="sqlite3_prepare16_v2", CallingConvention:=CallingConvention.StdCall)>
    Private Shared Function sqlite3_prepare16_v2(handle As IntPtr, <MarshalAs(UnmanagedType.LPWStr)> sql As String,
        length As Integer, ByRef statement As IntPtr, tail As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' The length is in bytes, not characters, and the destructor argument controls whether SQLite
    ''' copies the text.
    ''' </summary>
    <DllImport(Native, EntryPoint:="sqlite3_bind_text16", CallingConvention:=CallingConvention.StdCall)>
    Private Shared Function sqlite3_bind_text16(statement As IntPtr, index As Integer, <MarshalAs(UnmanagedType.LPWStr)> text As String,
        length As Integer, destructor As IntPtr) As Integer
    End Function

    <DllImport(Native, EntryPoint:="sqlite3_bind_null", CallingConvention:=CallingConvention.StdCall)>
    Private Shared Function sqlite3_bind_null(statement As IntPtr, index As Integer) As Integer
    End Function

    <DllImport(Native, EntryPoint:="sqlite3_step", CallingConvention:=CallingConvention.StdCall)>
    Private Shared Function sqlite3_step(statement As IntPtr) As Integer
    End Function

    <DllImport(Native, EntryPoint:="sqlite3_finalize", CallingConvention:=CallingConvention.StdCall)>
    Private Shared Function sqlite3_finalize(statement As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' Returns a null pointer for SQL NULL; other values, numbers included, are converted to text
    ''' by SQLite.
    ''' </summary>
    <DllImport(Native, EntryPoint:="sqlite3_column_text16", CallingConvention:=CallingConvention.StdCall)>
    Private Shared Function sqlite3_column_text16(statement As IntPtr, index As Integer) As IntPtr
    End Function

    <DllImport(Native, EntryPoint:="sqlite3_column_count", CallingConvention:=CallingConvention.StdCall)>
    Private Shared Function sqlite3_column_count(statement As IntPtr) As Integer
    End Function

    <DllImport(Native, EntryPoint:="sqlite3_errmsg16", CallingConvention:=CallingConvention.StdCall)>
    Private Shared Function sqlite3_errmsg16(handle As IntPtr) As IntPtr
    End Function
#End Region

    ''' <summary>
    ''' Native connection handle, zero once disposed.
    ''' </summary>
    Private db As IntPtr

    ''' <summary>
    ''' Opens or creates the database file and sets a 5-second busy timeout and foreign keys on. It
    ''' accepts user_version 0, 1 or 2, creates any missing tables, and upgrades the file to version
    ''' 2 in one transaction. Any failure closes the handle and rethrows.
    ''' </summary>
    Sub New(file As String)
        Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(file)))
        Try
            Check(sqlite3_open16(file, db))
            Query("PRAGMA busy_timeout=5000")
            Query("PRAGMA foreign_keys=ON")
            Dim version = Query("PRAGMA user_version")(0)(0)
            ' A version above 2 means the file was written by a newer schema, and it is rejected
            ' before anything is changed.
            If version <> "0" AndAlso version <> "1" AndAlso version <> "2" Then Throw New InvalidDataException("إصدار قاعدة أوميت أحدث من البرنامج.")
            Query("BEGIN IMMEDIATE")
            Try
                For Each tableName In {"Products", "Distributors"}
                    Query("CREATE TABLE IF NOT EXISTS " & tableName &
                          " (CountryId TEXT NOT NULL, Id TEXT NOT NULL, RawJson TEXT NOT NULL, FirstSeenAt TEXT NOT NULL, LastSeenAt TEXT NOT NULL, PRIMARY KEY(CountryId,Id))")
                Next
                ' Offers is created without ApiUpdatedAt on purpose, because the branch below adds
                ' it for version 0 and version 1 files alike, so new and old files end with the
                ' same columns.
                Query("CREATE TABLE IF NOT EXISTS Offers (CountryId TEXT NOT NULL, Id TEXT NOT NULL, ProductId TEXT NOT NULL, EntityId TEXT NOT NULL, ItemCode TEXT, UnitPrice TEXT, " &
                      "BestPrice TEXT, Stock TEXT, RawJson TEXT NOT NULL, FirstSeenAt TEXT NOT NULL, LastSeenAt TEXT NOT NULL, PRIMARY KEY(CountryId,Id), " &
                      "FOREIGN KEY(CountryId,ProductId) REFERENCES Products(CountryId,Id), FOREIGN KEY(CountryId,EntityId) REFERENCES Distributors(CountryId,Id))")
                Query("CREATE INDEX IF NOT EXISTS IX_Offers_Product ON Offers(CountryId,ProductId)")
                Query("CREATE INDEX IF NOT EXISTS IX_Offers_Entity ON Offers(CountryId,EntityId)")
                Query("CREATE TABLE IF NOT EXISTS ChangeHistory (HistoryId INTEGER PRIMARY KEY, CountryId TEXT NOT NULL, RecordType TEXT NOT NULL, RecordId TEXT NOT NULL, " &
                      "OldJson TEXT NOT NULL, NewJson TEXT NOT NULL, ObservedAt TEXT NOT NULL)")
                Query("CREATE INDEX IF NOT EXISTS IX_History_Record ON ChangeHistory(CountryId,RecordType,RecordId,ObservedAt)")
                Query("CREATE TABLE IF NOT EXISTS ImportedFiles (CountryId TEXT NOT NULL, Fingerprint TEXT NOT NULL, ImportedAt TEXT NOT NULL, PRIMARY KEY(CountryId,Fingerprint))")
                If version <> "2" Then
                    ' On a new file this runs just after the CREATE, and the loop finds no rows.
                    Query("ALTER TABLE Offers ADD COLUMN ApiUpdatedAt TEXT")
                    For Each row In Query("SELECT CountryId,Id,RawJson FROM Offers")
                        ' Each existing offer gets its updated_at normalised to UTC "o" text. A
                        ' row whose RawJson does not parse throws, which rolls back the upgrade
                        ' and fails the constructor.
                        Query("UPDATE Offers SET ApiUpdatedAt=? WHERE CountryId=? AND Id=?", NormalizeUpdatedAt(Value(JObject.Parse(row(2)), "updated_at")), row(0), row(1))
                    Next
                    Query("CREATE INDEX IF NOT EXISTS IX_Offers_Updated ON Offers(CountryId,ApiUpdatedAt DESC,Id)")
                End If
                Query("PRAGMA user_version=2")
                Query("COMMIT")
            Catch
                Query("ROLLBACK")
                Throw
            End Try
        Catch
            Dispose()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Turns any non-zero SQLite result into an IOException carrying the connection's last error
    ''' message.
    ''' </summary>
    Private Sub Check(code As Integer)
        If code <> 0 Then Throw New IOException("SQLite: " & Marshal.PtrToStringUni(sqlite3_errmsg16(db)))
    End Sub

    ''' <summary>
    ''' Runs one SQL statement with positional "?" parameters and returns every result row as an
    ''' array of strings. Every value is bound as text or NULL, so comparisons in SQL are text
    ''' comparisons unless the query uses CAST. The statement is always finalised, even when a step
    ''' throws.
    ''' </summary>
    Private Function Query(sql As String, ParamArray values() As String) As List(Of String())
        Dim statement As IntPtr
        Try
            Check(sqlite3_prepare16_v2(db, sql, -1, statement, IntPtr.Zero))
            For index = 0 To values.Length - 1
                If values(index) Is Nothing Then
                    Check(sqlite3_bind_null(statement, index + 1))
                Else
                    ' The byte length is the character count times two. The -1 destructor is
                    ' SQLite's transient flag, which makes SQLite copy the marshalled text before
                    ' the call returns.
                    Check(sqlite3_bind_text16(statement, index + 1, values(index), values(index).Length * 2, New IntPtr(-1)))
                End If
            Next
            Dim rows As New List(Of String())
            Do
                Dim stepResult = sqlite3_step(statement)
                ' 101 is SQLITE_DONE and 100 is SQLITE_ROW; any other step result goes to Check,
                ' which throws.
                If stepResult = 101 Then Exit Do
                If stepResult <> 100 Then Check(stepResult)
                Dim row(sqlite3_column_count(statement) - 1) As String
                For column = 0 To row.Length - 1
                    ' A null pointer, meaning SQL NULL, becomes Nothing, which is why callers test
                    ' cells for Nothing.
                    row(column) = Marshal.PtrToStringUni(sqlite3_column_text16(statement, column))
                Next
                rows.Add(row)
            Loop
            Return rows
        Finally
            If statement <> IntPtr.Zero Then sqlite3_finalize(statement)
        End Try
    End Function

    ''' <summary>
    ''' Reads a dotted path with SelectToken. Missing or null values return Nothing, objects and
    ''' arrays return compact JSON text, and scalars use the string conversion, so 12.5 gives "12.5"
    ''' and true gives "True".
    ''' </summary>
    Private Shared Function Value(item As JToken, path As String) As String
        Dim selected = item.SelectToken(path)
        If selected Is Nothing OrElse selected.Type = JTokenType.Null Then Return Nothing
        If TypeOf selected Is JContainer Then Return selected.ToString(Formatting.None)
        Return CStr(selected)
    End Function

    ''' <summary>
    ''' Parses with the invariant culture and Float style, so signs, decimals, exponents and
    ''' surrounding spaces are accepted: "1e3" gives 1000, while "1,234" fails. Blank text is
    ''' rejected before parsing.
    ''' </summary>
    Shared Function TryNumber(raw As String, ByRef amount As Decimal) As Boolean
        Return Not String.IsNullOrWhiteSpace(raw) AndAlso Decimal.TryParse(raw, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, amount)
    End Function

    ''' <summary>
    ''' Normalises a JSON number to invariant text, so " 7.0 " gives "7.0"; non-numeric values
    ''' become NULL in the Offers price columns.
    ''' </summary>
    Private Shared Function NumericValue(item As JToken, path As String) As String
        Dim number As Decimal
        If TryNumber(Value(item, path), number) Then Return number.ToString(Globalization.CultureInfo.InvariantCulture)
        Return Nothing
    End Function

    ''' <summary>
    ''' Turns the API's updated_at into UTC "o" text so that ApiUpdatedAt sorts and range-compares
    ''' correctly as text. Values without an offset are taken as UTC, and unrecognised shapes give
    ''' Nothing, which keeps the offer out of PeriodOffers.
    ''' </summary>
    Private Shared Function NormalizeUpdatedAt(raw As String) As String
        If String.IsNullOrWhiteSpace(raw) Then Return Nothing
        Dim updated As DateTimeOffset
        Dim formats = {"yyyy-MM-dd'T'HH:mm:ss.FFFFFFFK", "yyyy-MM-dd'T'HH:mm:ssK", "yyyy-MM-dd HH:mm:ss",
                       "yyyy-MM-dd", "dd-MM-yyyy HH:mm:ss", "dd-MM-yyyy"}
        If DateTimeOffset.TryParseExact(raw, formats, Globalization.CultureInfo.InvariantCulture,
                Globalization.DateTimeStyles.AssumeUniversal, updated) Then Return updated.UtcDateTime.ToString("o")
        Return Nothing
    End Function

    ''' <summary>
    ''' Inserts or refreshes one record and logs any content change to ChangeHistory under the table
    ''' name as RecordType. That "Offers" value is what the backfill and PriceReport read. For
    ''' offers it also fills the typed columns.
    ''' </summary>
    Private Sub Upsert(table As String, country As String, id As String, data As JObject, observed As String, Optional offer As JObject = Nothing)
        Dim current = Query("SELECT RawJson,LastSeenAt FROM " & table & " WHERE CountryId=? AND Id=?", country, id)
        ' An older page never overwrites newer data: a stored LastSeenAt later than observed
        ' returns at once, while an equal one carries on.
        If current.Count > 0 AndAlso String.CompareOrdinal(current(0)(1), observed) > 0 Then Return
        Dim raw = data.ToString(Formatting.None)
        ' Only existing rows whose JSON differs in structure are logged, so the first sighting and
        ' pure formatting differences write no history.
        If current.Count > 0 AndAlso Not JToken.DeepEquals(JObject.Parse(current(0)(0)), data) Then
            Query("INSERT INTO ChangeHistory(CountryId,RecordType,RecordId,OldJson,NewJson,ObservedAt) VALUES(?,?,?,?,?,?)", country, table, id, current(0)(0), raw, observed)
        End If
        ' INSERT OR IGNORE makes sure a row exists for the UPDATE below and sets FirstSeenAt only
        ' once. Offers need ProductId and EntityId on insert because those columns are NOT NULL
        ' and foreign keys are enforced.
        Query("INSERT OR IGNORE INTO " & table & " (CountryId,Id,RawJson,FirstSeenAt,LastSeenAt" & If(offer Is Nothing, "", ",ProductId,EntityId") & ") VALUES(?,?,?,?,?" & If(offer Is Nothing, "", ",?,?") & ")",
            If(offer Is Nothing, {country, id, raw, observed, observed}, {country, id, raw, observed, observed, Value(offer, "product_id"), Value(offer, "entity_id")}))
        Query("UPDATE " & table & " SET RawJson=?,LastSeenAt=? WHERE CountryId=? AND Id=?", raw, observed, country, id)
        If offer IsNot Nothing Then
            Query("UPDATE Offers SET ApiUpdatedAt=? WHERE CountryId=? AND Id=?", NormalizeUpdatedAt(Value(offer, "updated_at")), country, id)
        End If
        If offer IsNot Nothing Then
            ' Prices and stock go through NumericValue, so non-numeric values are stored as NULL
            ' and drop out of the price queries that test UnitPrice IS NOT NULL.
            Query("UPDATE Offers SET ProductId=?,EntityId=?,ItemCode=?,UnitPrice=?,BestPrice=?,Stock=? WHERE CountryId=? AND Id=?",
                  Value(offer, "product_id"), Value(offer, "entity_id"), Value(offer, "item_code"), NumericValue(offer, "unit_price"), NumericValue(offer, "best_price"), NumericValue(offer, "stock"), country, id)
        End If
    End Sub

    ''' <summary>
    ''' Saves a batch of distributors in one transaction and returns how many distinct ids it
    ''' accepted. A non-positive id aborts and rolls back the batch. Rows tagged with another
    ''' country are skipped, and a repeated id keeps its first entry.
    ''' </summary>
    Function SaveDistributors(countryId As Integer, items As List(Of AumetDistributorInfo)) As Integer
        Dim country = countryId.ToString(Globalization.CultureInfo.InvariantCulture)
        Dim observed = DateTime.UtcNow.ToString("o")
        Dim seen As New HashSet(Of String)(StringComparer.Ordinal)
        Query("BEGIN IMMEDIATE")
        Try
            For Each item In items
                If item.DistributorId <= 0 Then Throw New InvalidDataException("معرف موزع غير صالح.")
                Dim data = JObject.Parse(item.RawJson)
                Dim rowCountry = Value(data, "country.id")
                If rowCountry Is Nothing Then rowCountry = Value(data, "country_id")
                If rowCountry IsNot Nothing AndAlso rowCountry <> country Then Continue For
                Dim id = item.DistributorId.ToString(Globalization.CultureInfo.InvariantCulture)
                If Not seen.Add(id) Then Continue For
                Dim old = Query("SELECT RawJson FROM Distributors WHERE CountryId=? AND Id=?", country, id)
                ' New properties are merged over the stored JSON, so stored keys missing from the
                ' new data survive: {name:A, phone:1} plus {phone:2} gives {name:A, phone:2}.
                Dim saved = If(old.Count = 0, New JObject, JObject.Parse(old(0)(0)))
                For Each prop In data.Properties
                    saved(prop.Name) = prop.Value.DeepClone
                Next
                ' The indexer returns Nothing only for a missing key; a name that is present but
                ' null is kept as it is.
                If saved("name") Is Nothing AndAlso item.DistributorName <> "" Then saved("name") = item.DistributorName
                Upsert("Distributors", country, id, saved, observed)
            Next
            Query("COMMIT")
            Return seen.Count
        Catch
            Query("ROLLBACK")
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Stores one marketplace page of offers in one transaction. The collection time is required, a
    ''' page whose fingerprint was already imported is skipped, and a missing id or detail object
    ''' aborts the whole page.
    ''' </summary>
    Sub SavePage(countryId As Integer, root As JObject, Optional fingerprint As String = Nothing, Optional requireCountry As Boolean = False, Optional productsOnly As Boolean = False)
        Dim country = countryId.ToString(Globalization.CultureInfo.InvariantCulture)
        Dim data = TryCast(root("data"), JArray)
        If data Is Nothing Then Throw New InvalidDataException("استجابة بدون عروض.")
        Dim observed As DateTimeOffset
        If Not DateTimeOffset.TryParse(Value(root, "fenvizo_collected_at"), Globalization.CultureInfo.InvariantCulture,
                Globalization.DateTimeStyles.AssumeUniversal, observed) Then Throw New InvalidDataException("وقت الرصد غير صالح.")
        Dim observedText = observed.UtcDateTime.ToString("o", Globalization.CultureInfo.InvariantCulture)
        Query("BEGIN IMMEDIATE")
        Try
            ' Checked inside the transaction, so two callers importing the same file cannot both
            ' save it.
            If fingerprint IsNot Nothing AndAlso Query("SELECT Fingerprint FROM ImportedFiles WHERE CountryId=? AND Fingerprint=?", country, fingerprint).Count > 0 Then
                Query("COMMIT")
                Return
            End If
            For Each offer In data
                If Not TypeOf offer Is JObject Then Throw New InvalidDataException("عرض غير صالح.")
                Dim offerCountry = Value(offer, "entity.country.id")
                ' AndAlso binds tighter than OrElse: the offer is skipped when its country
                ' differs, or when requireCountry is set and the offer has no country.
                If offerCountry IsNot Nothing AndAlso offerCountry <> country OrElse (requireCountry AndAlso offerCountry Is Nothing) Then Continue For
                For Each key In {"id", "product_id", "entity_id"}
                    If String.IsNullOrEmpty(Value(offer, key)) Then Throw New InvalidDataException("معرف عرض أو صنف أو موزع مفقود.")
                Next
                If Not TypeOf offer("product") Is JObject OrElse Not TypeOf offer("entity") Is JObject Then
                    Throw New InvalidDataException("تفاصيل الصنف أو الموزع مفقودة.")
                End If
                ' Products, then distributors, then offers: with foreign keys on, an offer row can
                ' only be inserted once both referenced rows exist.
                Upsert("Products", country, Value(offer, "product_id"), offer("product"), observedText)
                If Not productsOnly Then
                    Upsert("Distributors", country, Value(offer, "entity_id"), offer("entity"), observedText)
                    Upsert("Offers", country, Value(offer, "id"), offer, observedText, offer)
                End If
            Next
            ' The fingerprint is written in the same transaction as the offers, so it is recorded
            ' only when the whole page commits.
            If fingerprint IsNot Nothing Then Query("INSERT INTO ImportedFiles VALUES(?,?,?)", country, fingerprint, DateTime.UtcNow.ToString("o"))
            Query("COMMIT")
        Catch
            Query("ROLLBACK")
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Pages products for a report on UTC times from first inclusive to last exclusive, up to 100
    ''' per call after skipping offset matching products. Each record carries all its offers and
    ''' distributors, plus a summary of the newest price change when there is one.
    ''' </summary>
    Function PriceReport(countryId As Integer, firstUtc As Date, lastUtc As Date, search As String, offset As Integer, changedOnly As Boolean) As JObject
        Dim country = countryId.ToString(Globalization.CultureInfo.InvariantCulture)
        ' The bounds are compared as text with stored UTC "o" values, so the arguments must
        ' already be UTC.
        Dim first = firstUtc.ToString("o")
        Dim last = lastUtc.ToString("o")
        Dim changes As New Dictionary(Of String, JObject)(StringComparer.Ordinal)
        ' Newest first, so the first price-changing row kept for a product is its latest; count
        ' keeps counting all of them.
        For Each line In Query("SELECT OldJson,NewJson,ObservedAt FROM ChangeHistory WHERE CountryId=? AND RecordType='Offers' AND ObservedAt>=? AND ObservedAt<? ORDER BY ObservedAt DESC,HistoryId DESC", country, first, last)
            Dim oldOffer = JObject.Parse(line(0)), newOffer = JObject.Parse(line(1))
            Dim fields As New JArray
            For Each key In {"unit_price", "best_price", "retail_selling_price"}
                Dim oldPrice As Decimal, newPrice As Decimal
                ' A field counts only when both sides parse and differ numerically, so "10"
                ' against "10.0" is not a change.
                If TryNumber(Value(oldOffer, key), oldPrice) AndAlso TryNumber(Value(newOffer, key), newPrice) AndAlso oldPrice <> newPrice Then fields.Add(key)
            Next
            If fields.Count = 0 Then Continue For
            Dim productId = Value(newOffer, "product_id")
            If String.IsNullOrEmpty(productId) Then Continue For
            If Not changes.ContainsKey(productId) Then
                changes(productId) = New JObject From {{"before", oldOffer}, {"after", newOffer}, {"at", line(2)}, {"fields", fields}, {"count", 0}}
            End If
            changes(productId)("count") = CInt(changes(productId)("count")) + 1
        Next
        Dim records As New JArray
        Dim skipped = 0
        ' An empty search matches everything. Otherwise it matches a substring of the raw JSON,
        ' with SQLite's lower() folding only ASCII letters, or a substring of the Id.
        For Each product In Query("SELECT Id,RawJson FROM Products WHERE CountryId=? AND (?='' OR instr(lower(RawJson),lower(?))>0 OR instr(Id,?)>0) ORDER BY Id", country, search, search, search)
            Dim productId = product(0)
            If changedOnly AndAlso Not changes.ContainsKey(productId) Then Continue For
            ' Without changedOnly a product still needs a change or an offer seen inside the
            ' window; that check costs one query per product.
            If Not changedOnly AndAlso Not changes.ContainsKey(productId) AndAlso
                    Query("SELECT Id FROM Offers WHERE CountryId=? AND ProductId=? AND LastSeenAt>=? AND LastSeenAt<? LIMIT 1",
                          country, productId, first, last).Count = 0 Then Continue For
            If skipped < offset Then
                skipped += 1
                Continue For
            End If
            ' hasMore is True only when a 101st qualifying product is actually found.
            If records.Count = 100 Then Return New JObject From {{"records", records}, {"hasMore", True}}
            Dim offers As New JArray
            ' The inner join leaves out offers whose distributor row is missing.
            For Each offer In Query("SELECT o.RawJson,o.LastSeenAt,d.RawJson FROM Offers o JOIN Distributors d ON d.CountryId=o.CountryId AND d.Id=o.EntityId WHERE o.CountryId=? AND o.ProductId=? ORDER BY o.LastSeenAt DESC,o.Id", country, productId)
                offers.Add(New JObject From {{"offer", JObject.Parse(offer(0))}, {"updated", offer(1)}, {"distributor", JObject.Parse(offer(2))}})
            Next
            Dim result As New JObject From {{"id", productId}, {"product", JObject.Parse(product(1))}, {"offers", offers}}
            If changes.ContainsKey(productId) Then result("change") = changes(productId)
            records.Add(result)
        Next
        Return New JObject From {{"records", records}, {"hasMore", False}}
    End Function

    ''' <summary>
    ''' Lists products having at least one offer with ApiUpdatedAt in the half-open UTC range, each
    ''' with only those offers. Fetching 101 rows shows whether another page exists; offers with a
    ''' NULL ApiUpdatedAt never match.
    ''' </summary>
    Function PeriodOffers(countryId As Integer, fromUtc As DateTime, untilUtc As DateTime, search As String, offset As Integer) As JObject
        Dim country = countryId.ToString(Globalization.CultureInfo.InvariantCulture)
        Dim first = fromUtc.ToString("o"), last = untilUtc.ToString("o")
        Dim rows = Query("SELECT p.Id,p.RawJson FROM Products p " &
                         "WHERE p.CountryId=? AND (?='' OR instr(lower(p.RawJson),lower(?))>0 OR instr(p.Id,?)>0) " &
                         "AND EXISTS(SELECT 1 FROM Offers o WHERE o.CountryId=p.CountryId AND o.ProductId=p.Id AND o.ApiUpdatedAt>=? AND o.ApiUpdatedAt<?) " &
                         "ORDER BY p.Id LIMIT 101 OFFSET ?",
                         country, search, search, search, first, last, offset.ToString(Globalization.CultureInfo.InvariantCulture))
        Dim records As New JArray
        For Each product In rows.Take(100)
            Dim offers As New JArray
            For Each offer In Query("SELECT o.RawJson,o.ApiUpdatedAt,d.RawJson FROM Offers o JOIN Distributors d ON d.CountryId=o.CountryId AND d.Id=o.EntityId WHERE o.CountryId=? AND o.ProductId=? AND o.ApiUpdatedAt>=? AND o.ApiUpdatedAt<? ORDER BY o.ApiUpdatedAt DESC,o.Id", country, product(0), first, last)
                offers.Add(New JObject From {{"offer", JObject.Parse(offer(0))}, {"updated", offer(1)}, {"distributor", JObject.Parse(offer(2))}})
            Next
            records.Add(New JObject From {{"id", product(0)}, {"product", JObject.Parse(product(1))}, {"offers", offers}})
        Next
        Return New JObject From {{"records", records}, {"hasMore", rows.Count > 100}}
    End Function

    ''' <summary>
    ''' Pages raw rows of one table: kind 0 is products, 1 is offers, and any other value is
    ''' distributors. Offers come newest ApiUpdatedAt first and the others come by Id, with the same
    ''' search rule as PriceReport.
    ''' </summary>
    Function Browse(countryId As Integer, kind As Integer, search As String, offset As Integer) As JObject
        Dim table = If(kind = 0, "Products", If(kind = 1, "Offers", "Distributors"))
        Dim orderBy = If(kind = 1, "ApiUpdatedAt DESC,Id", "Id")
        Dim rows = Query("SELECT Id,RawJson,LastSeenAt FROM " & table & " WHERE CountryId=? AND (?='' OR instr(lower(RawJson),lower(?))>0 OR instr(Id,?)>0) ORDER BY " & orderBy & " LIMIT 101 OFFSET ?",
                         countryId.ToString(Globalization.CultureInfo.InvariantCulture), search, search, search, offset.ToString(Globalization.CultureInfo.InvariantCulture))
        Dim records As New JArray
        For Each row In rows.Take(100)
            Dim record As New JObject From {{"id", row(0)}, {"data", JObject.Parse(row(1))}, {"observed", row(2)}}
            If kind = 0 Then
                ' Shows the best live offer beside the catalogue entry.
                Dim bestPrice As Decimal? = Nothing, bestBuy As JObject = Nothing
                For Each row2 In Query("SELECT RawJson FROM Offers WHERE CountryId=? AND ProductId=? ORDER BY Id",
                                       countryId.ToString(Globalization.CultureInfo.InvariantCulture), row(0))
                    Dim offer = JObject.Parse(row2(0))
                    Dim stock As Decimal, price As Decimal
                    ' Only offers in stock and with a positive price compete, and a tie keeps the
                    ' lower Id. Offers A (10, stock 0), B (12, stock 5) and C (12, stock 3) give
                    ' B.
                    If TryNumber(Value(offer, "stock"), stock) AndAlso stock > 0 AndAlso
                            TryNumber(Value(offer, "unit_price"), price) AndAlso price > 0 AndAlso
                            (bestPrice Is Nothing OrElse price < bestPrice) Then bestPrice = price : bestBuy = offer
                Next
                If bestBuy IsNot Nothing Then record("priceOffer") = bestBuy
            End If
            records.Add(record)
        Next
        Return New JObject From {{"records", records}, {"hasMore", rows.Count > 100}}
    End Function

    ''' <summary>
    ''' Counts how many page rows are new and how many differ from what is stored, comparing offers
    ''' by offer id or, with productsOnly, products by product id, then saves the page through
    ''' SavePage. Counting reads the database before anything is saved, so a row repeated in the
    ''' page is counted each time. The array holds the added count, then the changed count.
    ''' </summary>
    Function SaveComparedPage(countryId As Integer, root As JObject, Optional productsOnly As Boolean = False) As Integer()
        Dim addedRows = 0, changedRows = 0
        For Each row In DirectCast(root("data"), JArray)
            Dim rowCountry = Value(row, "entity.country.id")
            If rowCountry IsNot Nothing AndAlso rowCountry <> countryId.ToString(Globalization.CultureInfo.InvariantCulture) Then Continue For
            Dim old = Query("SELECT RawJson FROM " & If(productsOnly, "Products", "Offers") & " WHERE CountryId=? AND Id=?",
                            countryId.ToString(Globalization.CultureInfo.InvariantCulture), Value(row, If(productsOnly, "product_id", "id")))
            If old.Count = 0 Then
                addedRows += 1
            ElseIf Not JToken.DeepEquals(JObject.Parse(old(0)(0)), If(productsOnly, row("product"), row)) Then
                changedRows += 1
            End If
        Next
        SavePage(countryId, root, Nothing, False, productsOnly)
        Return {addedRows, changedRows}
    End Function

    ''' <summary>
    ''' Returns up to 250 offers with their product and distributor, ordered by Id as text, starting
    ''' after afterId. Pass "" for the first page and the last Id for the next. Ids compare as text,
    ''' so "10" sorts before "9", and Nothing binds NULL and returns no rows.
    ''' </summary>
    Function ReadPage(countryId As Integer, afterId As String) As JObject
        Dim records As New JArray
        For Each row In Query("SELECT o.RawJson,o.LastSeenAt,p.RawJson,d.RawJson FROM Offers o JOIN Products p ON p.CountryId=o.CountryId AND p.Id=o.ProductId JOIN Distributors d ON d.CountryId=o.CountryId AND d.Id=o.EntityId WHERE o.CountryId=? AND o.Id>? ORDER BY o.Id LIMIT 250", countryId.ToString(Globalization.CultureInfo.InvariantCulture), afterId)
            Dim offer = JObject.Parse(row(0))
            records.Add(New JObject From {{"offer", offer}, {"observed", row(1)}, {"product", JObject.Parse(row(2))}, {"entity", JObject.Parse(row(3))}})
        Next
        Return New JObject From {{"records", records}}
    End Function

    ''' <summary>
    ''' Imports one saved page file at most once per country, using a Base64 SHA-256 hash of its
    ''' bytes as the fingerprint. This early check avoids parsing a known file, and SavePage checks
    ''' again inside its transaction before recording the fingerprint.
    ''' </summary>
    Sub ImportFile(countryId As Integer, file As String, requireCountry As Boolean)
        Dim bytes = System.IO.File.ReadAllBytes(file)
        Dim fingerprint As String
        Using sha = Security.Cryptography.SHA256.Create()
            fingerprint = Convert.ToBase64String(sha.ComputeHash(bytes))
        End Using
        If Query("SELECT Fingerprint FROM ImportedFiles WHERE CountryId=? AND Fingerprint=?",
                 countryId.ToString(Globalization.CultureInfo.InvariantCulture), fingerprint).Count > 0 Then Return
        ' Encoding.UTF8.GetString keeps a leading byte order mark as U+FEFF, which has to be
        ' trimmed before JObject.Parse.
        Dim root = JObject.Parse(Encoding.UTF8.GetString(bytes).TrimStart(ChrW(&HFEFF)))
        SavePage(countryId, root, fingerprint, requireCountry)
    End Sub

    ''' <summary>
    ''' Calling Dispose twice is harmless because the handle is zeroed after closing; the close
    ''' result is not checked.
    ''' </summary>
    Sub Dispose() Implements IDisposable.Dispose
        If db <> IntPtr.Zero Then sqlite3_close(db) : db = IntPtr.Zero
    End Sub
End Class
