' Links local products to entries in an external product catalog and shares those links between
' installations as files. LoadRows reads products together with their stored match; MatchLocal
' scores one row against a catalog index, and Apply writes a result to both the row object and
' AumetProductMapStore. ExportLinks writes gzip-compressed JSON lines keyed by barcode for rows
' already in state "auto" or "confirmed". ImportLinks reads such a file back and applies links to
' rows that are in none of those states and are not "excluded". Both directions pass barcodes
' through ShareableBarcode, so the same normalized keys are written and looked up.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO
Imports System.IO.Compression
Imports System.Text
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Public NotInheritable Class AumetProductLinking
    Private Sub New()
    End Sub

    ''' <summary>
    ''' With scope 2 every non-deleted, non-service product is returned; any other value keeps only
    ''' products with a stock purchase, and scope 1 also admits products that appear on an invoice.
    ''' </summary>
    Public Shared Function LoadRows(scope As Integer) As List(Of AumetLinkRow)
        Dim list As New List(Of AumetLinkRow)
        ' The reader below reads these columns by ordinal 0 to 14 in SELECT order, so adding or
        ' reordering a column means shifting every GetX index.
        Const sql As String =
"WITH Purch AS (
    SELECT sp.ProductID, MAX(st.[Date]) AS LastPurchase
    FROM dbo.Stock_Product sp INNER JOIN dbo.Stock st ON st.ST_ID = sp.StockID
    GROUP BY sp.ProductID
)
SELECT p.PID, RTRIM(ISNULL(p.ProductCode,'')), RTRIM(ISNULL(p.ProductName,'')),
       RTRIM(COALESCE(NULLIF(p.ProductNameAr,''), p.product_name_ar, '')), RTRIM(ISNULL(p.Barcode,'')),
       CAST(ISNULL(p.SellingPrice,0) AS DECIMAL(18,4)), pu.LastPurchase,
       m.MatchState, m.AumetProductID, m.AumetName, m.AumetBarcode, m.AumetPrice, m.Score, m.Alternatives, m.UpdatedAt
FROM dbo.Product p
LEFT JOIN Purch pu ON pu.ProductID = p.PID
LEFT JOIN dbo.FenvizoAumetProductMap m ON m.ProductID = p.PID
WHERE ISNULL(p.IsDeleted,0) = 0 AND ISNULL(p.IsServiceProduct,0) = 0
  AND (@scope = 2 OR pu.ProductID IS NOT NULL
       OR (@scope = 1 AND EXISTS (SELECT 1 FROM dbo.Invoice_Product ip WHERE ip.ProductID = p.PID)))
ORDER BY p.ProductName"
        Using cn = AumetProductMapStore.Open()
            Using cmd As New SqlCommand(sql, cn)
                cmd.CommandTimeout = 120
                cmd.Parameters.AddWithValue("@scope", scope)
                Using reader = cmd.ExecuteReader()
                    Do While reader.Read()
                        Dim row As New AumetLinkRow With {
                            .ProductId = reader.GetInt32(0),
                            .Code = reader.GetString(1),
                            .Name = reader.GetString(2),
                            .NameAr = reader.GetString(3),
                            .Barcode = reader.GetString(4),
                            .SellingPrice = reader.GetDecimal(5),
                            .LastPurchase = If(reader.IsDBNull(6), CType(Nothing, Date?), reader.GetDateTime(6)),
                            .State = If(reader.IsDBNull(7), "", reader.GetString(7)),
                            .AumetProductId = If(reader.IsDBNull(8), "", reader.GetString(8)),
                            .AumetName = If(reader.IsDBNull(9), "", reader.GetString(9)),
                            .AumetBarcode = If(reader.IsDBNull(10), "", reader.GetString(10)),
                            .AumetPrice = If(reader.IsDBNull(11), CType(Nothing, Decimal?), reader.GetDecimal(11)),
                            .Score = If(reader.IsDBNull(12), 0.0, Convert.ToDouble(reader.GetDecimal(12))),
                            .UpdatedAt = If(reader.IsDBNull(14), CType(Nothing, Date?), reader.GetDateTime(14))}
                        ' Alternatives is parsed outside the initializer so that bad JSON can be
                        ' swallowed; the row then keeps whatever Alternatives it was created with,
                        ' and a JSON null becomes an empty list.
                        If Not reader.IsDBNull(13) Then
                            Try
                                row.Alternatives = If(JsonConvert.DeserializeObject(Of List(Of AumetScoredCandidate))(reader.GetString(13)), New List(Of AumetScoredCandidate)())
                            Catch
                            End Try
                        End If
                        list.Add(row)
                    Loop
                End Using
            End Using
        End Using
        Return list
    End Function

    ''' <summary>
    ''' Returns Nothing for a zero or negative price; otherwise converts the price from the default
    ''' sales unit to unit level 1, and falls back to the unconverted price if loading or conversion
    ''' throws.
    ''' </summary>
    Public Shared Function LargeUnitPrice(row As AumetLinkRow) As Decimal?
        If row.SellingPrice <= 0 Then Return Nothing
        Try
            Dim info = ProductUnitHelper.LoadProductUnitInfo(row.ProductId)
            Return ProductUnitHelper.ConvertPriceFromDefaultUnitByLevel(info, row.SellingPrice, info.DefaultSalesUnit, 1)
        Catch
            Return row.SellingPrice
        End Try
    End Function

    ''' <summary>
    ''' Candidates are gathered once from both names and the barcode; the primary name is the
    ''' English one, or the Arabic one when the English name is empty.
    ''' </summary>
    Public Shared Function MatchLocal(index As AumetCatalogIndex, row As AumetLinkRow, price As Decimal?) As AumetMatchResult
        Dim productName = If(row.Name <> "", row.Name, row.NameAr)
        Dim candidates = index.Candidates(row.Name, row.NameAr, row.Barcode)
        Dim decided = AumetMatchEngine.DecideMatch(productName, row.Barcode, price, candidates)
        ' A second attempt with the Arabic name runs only when the first found nothing and the
        ' Arabic name differs, and its result replaces the first only if it found something.
        If decided.State = "none" AndAlso row.NameAr <> "" AndAlso row.NameAr <> productName Then
            Dim byArabic = AumetMatchEngine.DecideMatch(row.NameAr, row.Barcode, price, candidates)
            If byArabic.State <> "none" Then decided = byArabic
        End If
        Return decided
    End Function

    ' Persist + update the row object + pin the match's product price.
    Public Shared Sub Apply(row As AumetLinkRow, match As AumetMatchResult, index As AumetCatalogIndex)
        ' The catalog entry is looked up only when an index is given and the match names a
        ' product; otherwise barcode and raw JSON stay empty.
        Dim catalogProduct = If(index Is Nothing OrElse match.ProductId = "", Nothing, index.Find(match.ProductId))
        row.State = match.State
        row.AumetProductId = If(match.ProductId, "")
        row.AumetName = If(match.ProductName, "")
        ' The price comes from the match if it has one, else from the catalog's public price, else
        ' stays Nothing.
        row.AumetPrice = If(match.ProductPrice, If(catalogProduct Is Nothing, CType(Nothing, Decimal?), catalogProduct.PublicPrice))
        row.AumetBarcode = If(catalogProduct Is Nothing, "", catalogProduct.Barcode)
        row.Score = match.Score
        row.Alternatives = If(match.Alternatives, New List(Of AumetScoredCandidate)())
        row.UpdatedAt = Date.Now

        ' Writing the resolved price back makes the saved match carry the same price as the row,
        ' even when it came from the catalog.
        match.ProductPrice = row.AumetPrice
        AumetProductMapStore.SaveFull(row.ProductId, match, row.AumetBarcode, If(catalogProduct Is Nothing, Nothing, catalogProduct.RawJson))
    End Sub

    ''' <summary>
    ''' Example: a normalized key of 7 characters returns Nothing, "12345678" is returned unchanged,
    ''' and a 13-character key starting with "2" returns Nothing.
    ''' </summary>
    Public Shared Function ShareableBarcode(raw As String) As String
        Dim key = AumetMatchEngine.BarcodeKey(raw)
        If key.Length < 8 Then Return Nothing
        If key.Length >= 12 AndAlso key(0) = "2"c Then Return Nothing
        Return key
    End Function

    Private Const LinksFormat As String = "fenvizo-aumet-links"

    ''' <summary>
    ''' Writes a header line, then one JSON object per link; returns the number of link lines
    ''' written, not counting the header.
    ''' </summary>
    Public Shared Function ExportLinks(file As String) As Integer
        Dim count = 0
        Dim seen As New HashSet(Of String)(StringComparer.Ordinal)
        ' UTF-8 is written without a byte order mark so the first line parses cleanly as JSON.
        Using stream As FileStream = System.IO.File.Create(file), gz As New GZipStream(stream, CompressionLevel.Optimal),
              writer As New StreamWriter(gz, New UTF8Encoding(False))
            writer.WriteLine(New JObject From {
                {"format", LinksFormat}, {"version", 1},
                {"exportedAt", DateTime.UtcNow.ToString("o", CultureInfo.InvariantCulture)}}.ToString(Formatting.None))
            For Each row In LoadRows(2)
                If row.AumetProductId = "" OrElse (row.State <> "auto" AndAlso row.State <> "confirmed") Then Continue For
                Dim barcode = ShareableBarcode(row.Barcode)
                ' Deduplication is on the barcode and catalog id pair, so one barcode linked to
                ' two ids is written twice, which ImportLinks then treats as a conflict.
                If barcode Is Nothing OrElse Not seen.Add(barcode & "|" & row.AumetProductId) Then Continue For
                writer.WriteLine(New JObject From {
                    {"barcode", barcode}, {"aumetId", row.AumetProductId},
                    {"aumetName", row.AumetName}, {"confirmed", row.State = "confirmed"}}.ToString(Formatting.None))
                count += 1
            Next
        End Using
        Return count
    End Function

    ''' <summary>
    ''' Returns a two-element array: rows updated, then the number of distinct barcodes read from
    ''' the file, including conflicted ones.
    ''' </summary>
    Public Shared Function ImportLinks(file As String, index As AumetCatalogIndex) As Integer()
        Dim toApply As New Dictionary(Of String, JObject)(StringComparer.Ordinal)
        Dim conflicted As New HashSet(Of String)(StringComparer.Ordinal)
        Using stream As FileStream = System.IO.File.OpenRead(file), gz As New GZipStream(stream, CompressionMode.Decompress),
              reader As New StreamReader(gz, Encoding.UTF8)
            ' The header must be the first line; a file whose format field differs is rejected
            ' before any link is read.
            Dim header = JObject.Parse(reader.ReadLine())
            If header.Value(Of String)("format") <> LinksFormat Then Throw New InvalidDataException("الملف ده مش ملف ربط أصناف أوميت من البرنامج.")
            Dim line As String = reader.ReadLine()
            Do While line IsNot Nothing
                If line.Trim() = "" Then
                    line = reader.ReadLine()
                    Continue Do
                End If
                Dim link = JObject.Parse(line)
                Dim barcode = ShareableBarcode(link.Value(Of String)("barcode"))
                Dim aumetId = link.Value(Of String)("aumetId")
                If barcode Is Nothing OrElse String.IsNullOrEmpty(aumetId) Then
                    line = reader.ReadLine()
                    Continue Do
                End If
                Dim existing As JObject = Nothing
                ' The first link seen for a barcode is kept; a later one with the same id is
                ' ignored, and one with a different id marks the barcode as conflicted.
                If toApply.TryGetValue(barcode, existing) Then
                    If existing.Value(Of String)("aumetId") <> aumetId Then conflicted.Add(barcode)
                Else
                    toApply(barcode) = link
                End If
                line = reader.ReadLine()
            Loop
        End Using

        Dim applied = 0
        For Each row In LoadRows(2)
            ' Rows already "auto" or "confirmed" are left alone, as are "excluded" rows, so an
            ' import never overwrites an existing link.
            If Not (row.State <> "auto" AndAlso row.State <> "confirmed") OrElse row.State = "excluded" Then Continue For
            Dim barcode = ShareableBarcode(row.Barcode)
            Dim link As JObject = Nothing
            ' Conflicted barcodes are skipped entirely, since the file offers no single answer for
            ' them.
            If barcode Is Nothing OrElse conflicted.Contains(barcode) OrElse Not toApply.TryGetValue(barcode, link) Then Continue For
            Dim aumetId = link.Value(Of String)("aumetId")
            Dim catalogProduct = If(index Is Nothing, Nothing, index.Find(aumetId))
            Apply(row, New AumetMatchResult With {
                .State = If(link.Value(Of Boolean?)("confirmed").GetValueOrDefault(), "confirmed", "auto"),
                .ProductId = aumetId,
                .ProductName = If(catalogProduct Is Nothing, If(link.Value(Of String)("aumetName"), ""), catalogProduct.DisplayName),
                .Score = 1.0, .Method = "file"}, index)
            applied += 1
        Next
        Return {applied, toApply.Count}
    End Function
End Class
