' Matches invoice product lines against catalog candidates and plans purchases from supplier
' offers, using only deterministic normalization and scoring. Names pass through ToAsciiDigits,
' NormalizeName and Tokens, and NameSimilarity scores the resulting tokens. DecideMatch tries
' barcode keys first, then ranks by name score plus a price adjustment, and returns auto, review
' or an empty result. On the offer side, JSON offers are filtered by IsValidOffer, mapped by
' NormalizeOffer and sorted by UsableOffers. PlanPurchase then allocates a quantity across them,
' and Finish fills in costs and totals.
Imports System.Text.RegularExpressions

''' <summary>
''' AUMET-P1 — API قطعي لمطابقة منتجات الفاتورة مع منتجات أوميت والتسعير: الاسم
''' والباركود.
''' </summary>
Public NotInheritable Class AumetMatchEngine
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Minimum final score for an automatic name match; it also needs a margin or a clear price
    ''' win.
    ''' </summary>
    Public Const AutoScore As Double = 0.9
    ''' <summary>
    ''' Scores below this give no match at all. NameSimilarity also reuses it as the multiplier when
    ''' both names carry numbers but none are shared.
    ''' </summary>
    Public Const ReviewScore As Double = 0.55
    ''' <summary>
    ''' Minimum gap between the top and second ranked scores before a name-only match can be auto.
    ''' </summary>
    Public Const MinMargin As Double = 0.05

    ''' <summary>
    ''' Matches both Arabic-Indic digit ranges; ToAsciiDigits relies on the two range bases to
    ''' convert them.
    ''' </summary>
    Private Shared ReadOnly ArabicIndic As New Regex("[٠-٩۰-۹]", RegexOptions.Compiled)
    Private Shared ReadOnly Tashkeel As New Regex("[ً-ٰٟـ]", RegexOptions.Compiled)
    ''' <summary>
    ''' Rewrites a comma between digits as a decimal point ("2,5" becomes "2.5"). It must run before
    ''' NonWord, which would otherwise split the number at the comma.
    ''' </summary>
    Private Shared ReadOnly DecimalComma As New Regex("(\d),(\d)", RegexOptions.Compiled)
    ''' <summary>
    ''' This and LetterDigit split glued tokens such as "500mg" into "500 mg". They see only
    ''' lowercase Latin because NormalizeName lowercases first.
    ''' </summary>
    Private Shared ReadOnly DigitLetter As New Regex("(\d)([a-z\u0600-ۿ])", RegexOptions.Compiled)
    Private Shared ReadOnly LetterDigit As New Regex("([a-z\u0600-ۿ])(\d)", RegexOptions.Compiled)
    ''' <summary>
    ''' Keeps letters, digits, '.' and '%' so strengths like "2.5" and "5%" survive as single
    ''' tokens.
    ''' </summary>
    Private Shared ReadOnly NonWord As New Regex("[^\p{L}\p{N}.%]+", RegexOptions.Compiled)
    ''' <summary>
    ''' Removes a dot only at a token edge, so "2.5" stays intact while stray dots such as "tab."
    ''' are dropped.
    ''' </summary>
    Private Shared ReadOnly LooseDot As New Regex("(^|\s)\.|\.(\s|$)", RegexOptions.Compiled)
    ''' <summary>
    ''' Identifies strength tokens like "500", "2.5" or "5%" for the numeric penalties in
    ''' NameSimilarity.
    ''' </summary>
    Private Shared ReadOnly NumericToken As New Regex("^\d+(\.\d+)?%?$", RegexOptions.Compiled)

    ''' <summary>
    ''' Maps dosage-form and unit spellings to one canonical token. Lookup is ordinal and happens
    ''' after normalization, so keys must already be normalized, e.g. Arabic entries use the plain
    ''' final letter.
    ''' </summary>
    Private Shared ReadOnly Synonyms As New Dictionary(Of String, String)(StringComparer.Ordinal) From {
        {"tabs", "tab"}, {"tablet", "tab"}, {"tablets", "tab"}, {"tb", "tab"}, {"قرص", "tab"}, {"اقراص", "tab"},
        {"caps", "cap"}, {"capsule", "cap"}, {"capsules", "cap"}, {"كبسوله", "cap"}, {"كبسولات", "cap"}, {"كبسول", "cap"},
        {"amp", "amp"}, {"amps", "amp"}, {"ampoule", "amp"}, {"ampoules", "amp"}, {"امبول", "amp"}, {"حقن", "amp"},
        {"syrup", "syr"}, {"syr", "syr"}, {"شراب", "syr"},
        {"susp", "susp"}, {"suspension", "susp"}, {"معلق", "susp"},
        {"cream", "crm"}, {"crm", "crm"}, {"كريم", "crm"},
        {"oint", "oint"}, {"ointment", "oint"}, {"مرهم", "oint"},
        {"gm", "g"}, {"gram", "g"}, {"grams", "g"}, {"gr", "g"}, {"جم", "g"}, {"جرام", "g"},
        {"mgm", "mg"}, {"مجم", "mg"}, {"ملجم", "mg"},
        {"mls", "ml"}, {"مل", "ml"}, {"ملل", "ml"},
        {"sachets", "sachet"}, {"sach", "sachet"}, {"كيس", "sachet"}, {"اكياس", "sachet"},
        {"drops", "drop"}, {"drp", "drop"}, {"نقط", "drop"}, {"قطره", "drop"},
        {"shampoo", "shampoo"}, {"شامبو", "shampoo"}
    }

    ''' <summary>
    ''' Converts each digit by its offset from its range base. For example, U+0663 (1635) minus 1632
    ''' is 3, giving ChrW(51) = "3". Null input becomes an empty string.
    ''' </summary>
    Public Shared Function ToAsciiDigits(ByVal value As String) As String
        Return ArabicIndic.Replace(If(value, ""), Function(m) ChrW(48 + (AscW(m.Value(0)) - If(m.Value(0) >= ChrW(1776), 1776, 1632))).ToString())
    End Function

    ''' <summary>
    ''' The order of steps matters: digits and lowercase come first so the digit/letter regexes see
    ''' ASCII, and letter variants are unified before the synonym lookup. Example: "Panadol 500MG
    ''' Tablets" becomes "panadol 500 mg tab".
    ''' </summary>
    Public Shared Function NormalizeName(ByVal input As String) As String
        Dim v = ToAsciiDigits(input).ToLowerInvariant()
        v = Tashkeel.Replace(v, "")
        v = v.Replace("أ"c, "ا"c).Replace("إ"c, "ا"c).Replace("آ"c, "ا"c).Replace("ٱ"c, "ا"c)
        v = v.Replace("ة"c, "ه"c).Replace("ى"c, "ي"c).Replace("ؤ"c, "و"c).Replace("ئ"c, "ي"c)
        v = DecimalComma.Replace(v, "$1.$2")
        v = DigitLetter.Replace(v, "$1 $2")
        v = LetterDigit.Replace(v, "$1 $2")
        v = NonWord.Replace(v, " ")
        v = LooseDot.Replace(v, " ")
        Dim parts = v.Split(New Char() {" "c, ControlChars.Tab, ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
        Return String.Join(" ", parts.Select(Function(t)
                                                 Dim mapped As String = Nothing
                                                 Return If(Synonyms.TryGetValue(t, mapped), mapped, t)
                                             End Function))
    End Function

    ''' <summary>
    ''' Empty or null input gives an empty list rather than a list holding one empty token.
    ''' </summary>
    Public Shared Function Tokens(ByVal input As String) As List(Of String)
        Dim v = NormalizeName(input)
        If v = "" Then Return New List(Of String)()
        Return v.Split(" "c).ToList()
    End Function

    ''' <summary>
    ''' Values ending in an exponent, such as "6.2E+12" from a spreadsheet, return empty instead of
    ''' having their digits concatenated into a false barcode.
    ''' </summary>
    Public Shared Function NormalizeBarcode(ByVal value As String) As String
        Dim s = ToAsciiDigits(value).Trim()
        If Regex.IsMatch(s, "e\+?\d+$", RegexOptions.IgnoreCase) Then Return ""
        Return Regex.Replace(s, "\D", "")
    End Function

    ''' <summary>
    ''' Codes shorter than six digits are ignored, and leading zeros are dropped so padded forms
    ''' compare equal. An all-zero code yields an empty key, which callers treat as having no
    ''' barcode.
    ''' </summary>
    Public Shared Function BarcodeKey(ByVal value As String) As String
        Dim d = NormalizeBarcode(value)
        If d.Length < 6 Then Return ""
        Return d.TrimStart("0"c)
    End Function

    ''' <summary>
    ''' Accepts grouped thousands ("1,234.5" gives 1234.5) or a single decimal comma ("12,5" gives
    ''' 12.5). "1,234" matches the thousands form first and gives 1234. Anything else that is not a
    ''' plain signed decimal returns Nothing.
    ''' </summary>
    Public Shared Function ParseNumber(ByVal value As String) As Decimal?
        If value Is Nothing Then Return Nothing
        Dim v = ToAsciiDigits(value).Trim().Replace("٫"c, "."c)
        v = Regex.Replace(v, "[٬\s]", "")
        If v = "" Then Return Nothing
        If Regex.IsMatch(v, "^-?\d{1,3}(,\d{3})+(\.\d+)?$") Then
            v = v.Replace(",", "")
        ElseIf Regex.IsMatch(v, "^-?\d+,\d+$") Then
            v = v.Replace(",", ".")
        End If
        If Not Regex.IsMatch(v, "^-?\d+(\.\d+)?$") Then Return Nothing
        Dim d As Decimal
        If Decimal.TryParse(v, Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, d) Then Return d
        Return Nothing
    End Function

    ''' <summary>
    ''' Integers and floats convert directly, with overflow giving Nothing. Strings go through
    ''' ParseNumber, booleans become 1 or 0, and other token types give Nothing.
    ''' </summary>
    Public Shared Function NumOf(ByVal token As Newtonsoft.Json.Linq.JToken) As Decimal?
        If token Is Nothing OrElse token.Type = Newtonsoft.Json.Linq.JTokenType.Null OrElse token.Type = Newtonsoft.Json.Linq.JTokenType.Undefined Then Return Nothing
        Select Case token.Type
            Case Newtonsoft.Json.Linq.JTokenType.Integer, Newtonsoft.Json.Linq.JTokenType.Float
                Try
                    Return token.ToObject(Of Decimal)()
                Catch
                    Return Nothing
                End Try
            Case Newtonsoft.Json.Linq.JTokenType.String
                Return ParseNumber(token.ToObject(Of String)())
            Case Newtonsoft.Json.Linq.JTokenType.Boolean
                Return If(token.ToObject(Of Boolean)(), 1D, 0D)
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Pads with a space on each side so word edges form their own trigrams. "ab" becomes " ab "
    ''' and yields " ab" and "ab ". An empty string yields no trigrams.
    ''' </summary>
    Private Shared Function Trigrams(ByVal s As String) As Dictionary(Of String, Integer)
        Dim p = " " & s & " "
        Dim c As New Dictionary(Of String, Integer)(StringComparer.Ordinal)
        For i = 0 To p.Length - 3
            Dim g = p.Substring(i, 3)
            Dim existing As Integer = 0
            If c.TryGetValue(g, existing) Then
                c(g) = existing + 1
            Else
                c(g) = 1
            End If
        Next
        Return c
    End Function

    ''' <summary>
    ''' Multiset Dice coefficient: shared trigrams count up to the smaller of their two counts, so
    ''' repeated trigrams are not over-credited.
    ''' </summary>
    Private Shared Function DiceMulti(ByVal a As Dictionary(Of String, Integer), ByVal b As Dictionary(Of String, Integer)) As Double
        Dim am = a.Values.Sum()
        Dim bm = b.Values.Sum()
        If am + bm = 0 Then Return 0.0
        Dim inter As Integer = 0
        For Each kv In a
            Dim m As Integer = 0
            If b.TryGetValue(kv.Key, m) Then inter += Math.Min(kv.Value, m)
        Next
        Return (2.0 * inter) / (am + bm)
    End Function

    ''' <summary>
    ''' Blends token-set Dice (weight 0.6) with trigram Dice (weight 0.4), then penalizes strength
    ''' mismatches. Example: "panadol 500 mg tab" against "panadol 1000 mg tab" shares 3 of 4
    ''' tokens, so the token part is 0.75. The numbers share nothing, so the blended score is
    ''' multiplied by 0.55.
    ''' </summary>
    Public Shared Function NameSimilarity(ByVal a As String, ByVal b As String) As Double
        Dim ta = Tokens(a)
        Dim tb = Tokens(b)
        If ta.Count = 0 OrElse tb.Count = 0 Then Return 0.0
        Dim sa As New HashSet(Of String)(ta, StringComparer.Ordinal)
        Dim sb As New HashSet(Of String)(tb, StringComparer.Ordinal)
        Dim inter = sa.Where(Function(x) sb.Contains(x)).Count()
        Dim tok = (2.0 * inter) / (sa.Count + sb.Count)
        Dim tri = DiceMulti(Trigrams(String.Join(" ", ta)), Trigrams(String.Join(" ", tb)))
        Dim score = 0.6 * tok + 0.4 * tri
        Dim na = sa.Where(Function(x) NumericToken.IsMatch(x)).ToList()
        Dim nb = sb.Where(Function(x) NumericToken.IsMatch(x)).ToList()
        ' Both names carry numbers: no overlap multiplies the score by 0.55, and partial overlap
        ' multiplies it by 0.85.
        If na.Count > 0 AndAlso nb.Count > 0 Then
            Dim overlap = na.Where(Function(x) sb.Contains(x)).Count()
            If overlap = 0 Then
                score *= ReviewScore
            ElseIf overlap < Math.Max(na.Count, nb.Count) Then
                score *= 0.85
            End If
        ElseIf na.Count <> nb.Count Then
            score *= 0.92
        End If
        Return Math.Max(0.0, Math.Min(1.0, score))
    End Function

    ''' <summary>
    ''' Relative difference measured against the larger price: 100 against 98 gives 0.02. Missing,
    ''' zero or negative prices give Nothing, so no price adjustment applies.
    ''' </summary>
    Public Shared Function PriceDiff(ByVal itemPrice As Decimal?, ByVal candidatePrice As Decimal?) As Double?
        If itemPrice.HasValue AndAlso candidatePrice.HasValue AndAlso itemPrice.Value > 0D AndAlso candidatePrice.Value > 0D Then
            Dim a = Convert.ToDouble(itemPrice.Value)
            Dim c = Convert.ToDouble(candidatePrice.Value)
            Return Math.Abs(a - c) / Math.Max(a, c)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Price evidence is added to the name score: within 2% adds 0.15, within 10% adds 0.05, a gap
    ''' of 25% or more subtracts 0.08, and 40% or more subtracts 0.15. The band in between, and a
    ''' missing diff, add nothing.
    ''' </summary>
    Private Shared Function PriceAdjust(ByVal diff As Double?) As Double
        If Not diff.HasValue Then Return 0.0
        Dim d = diff.Value
        If d <= 0.02 Then Return 0.15
        If d <= 0.1 Then Return 0.05
        If d >= 0.4 Then Return -0.15
        If d >= 0.25 Then Return -0.08
        Return 0.0
    End Function

    ''' <summary>
    ''' Keeps one entry per ProductId, holding its best-scoring row, and remembers the order in
    ''' which each id first appeared. The result is sorted by score descending, with ties kept in
    ''' that first-appearance order. A non-empty input therefore always gives a non-empty result.
    ''' </summary>
    Private Shared Function Rank(ByVal itemName As String, ByVal itemPrice As Decimal?, ByVal list As IEnumerable(Of AumetCandidate)) As List(Of AumetScoredCandidate)
        Dim byId As New Dictionary(Of String, AumetScoredCandidate)(StringComparer.Ordinal)
        Dim order As New List(Of String)()
        For Each c In list
            Dim ns = NameSimilarity(itemName, c.Name)
            Dim pd = PriceDiff(itemPrice, c.Price)
            Dim finalScore = Math.Max(0.0, Math.Min(1.0, ns + PriceAdjust(pd)))
            Dim existing As AumetScoredCandidate = Nothing
            If Not byId.TryGetValue(c.ProductId, existing) Then
                order.Add(c.ProductId)
            ElseIf existing.Score >= finalScore Then
                Continue For
            End If
            byId(c.ProductId) = New AumetScoredCandidate() With {.ProductId = c.ProductId, .Name = c.Name, .Barcode = c.Barcode, .Price = c.Price, .Score = finalScore, .NameScore = ns, .PriceDiff = pd}
        Next
        Return order.Select(Function(id, i) New With {.Item = byId(id), .Index = i}).OrderByDescending(Function(x) x.Item.Score).ThenBy(Function(x) x.Index).Select(Function(x) x.Item).ToList()
    End Function

    ''' <summary>
    ''' The caller must pass a non-empty list. The top entry becomes the match, and the next four
    ''' ranked entries become alternatives.
    ''' </summary>
    Private Shared Function Pick(ByVal scored As List(Of AumetScoredCandidate), ByVal state As String, ByVal method As String) As AumetMatchResult
        Dim top = scored(0)
        Return New AumetMatchResult() With {.State = state, .ProductId = top.ProductId, .ProductName = top.Name, .ProductPrice = top.Price, .Score = top.Score, .Method = method, .Alternatives = scored.Skip(1).Take(4).ToList()}
    End Function

    ''' <summary>
    ''' Null candidates and candidates with an empty ProductId are dropped first, so later indexing
    ''' of the ranked list is safe. A barcode key that hits exactly one product decides outright
    ''' with score 1.0.
    ''' </summary>
    Public Shared Function DecideMatch(ByVal itemName As String, ByVal itemBarcode As String, ByVal itemPrice As Decimal?, ByVal candidates As IEnumerable(Of AumetCandidate)) As AumetMatchResult
        Dim list = If(candidates, Enumerable.Empty(Of AumetCandidate)()).Where(Function(c) c IsNot Nothing AndAlso c.ProductId <> "").ToList()
        If list.Count = 0 Then Return New AumetMatchResult()
        Dim bk = BarcodeKey(itemBarcode)
        If bk <> "" Then
            Dim exact = list.Where(Function(c) BarcodeKey(c.Barcode) = bk).ToList()
            Dim distinct = exact.Select(Function(c) c.ProductId).Distinct().Count()
            If distinct = 1 Then
                Dim c0 = exact(0)
                Return New AumetMatchResult() With {.State = "auto", .ProductId = c0.ProductId, .ProductName = c0.Name, .ProductPrice = c0.Price, .Score = 1.0, .Method = "barcode"}
            End If
            ' Several products share the barcode, so only those are ranked by name and price, and
            ' the result always goes to review.
            If distinct > 1 Then Return Pick(Rank(itemName, itemPrice, exact), "review", "barcode-ambiguous")
        End If
        Dim scored = Rank(itemName, itemPrice, list)
        Dim top = scored(0)
        ' No usable match: the default result carries the top five ranked entries as alternatives
        ' only.
        If top.Score < ReviewScore Then Return New AumetMatchResult() With {.Alternatives = scored.Take(5).ToList()}
        ' A clear winner has a price within 2% and a name score of at least 0.6. It is auto only
        ' when exactly one candidate qualifies, regardless of the AutoScore threshold.
        Dim clearWinner As Func(Of AumetScoredCandidate, Boolean) = Function(c) c.PriceDiff.HasValue AndAlso c.PriceDiff.Value <= 0.02 AndAlso c.NameScore >= 0.6
        If clearWinner.Invoke(top) AndAlso scored.Where(clearWinner).Count() = 1 Then Return Pick(scored, "auto", "name+price")
        ' With a single candidate the margin equals its own score, so that candidate needs only
        ' AutoScore to be auto.
        Dim margin = top.Score - (If(scored.Count > 1, scored(1).Score, 0.0))
        Dim sameProductRunnerUp = scored.Count > 1 AndAlso scored(1).ProductId = top.ProductId
        Dim state = If(top.Score >= AutoScore AndAlso (margin >= MinMargin OrElse sameProductRunnerUp), "auto", "review")
        Return Pick(scored, state, "name")
    End Function

    ''' <summary>
    ''' Builds search strings from the whole cleaned name and from its first three, two and one
    ''' words. For "Panadol Extra 500 mg tab" that gives the full name, "Panadol Extra 500",
    ''' "Panadol Extra" and "Panadol".
    ''' </summary>
    Public Shared Function NameQueries(ByVal name As String, Optional ByVal maxLen As Integer = 80) As List(Of String)
        Dim v = Regex.Replace(If(name, ""), "[()\[\]{}""'،,;]+", " ").Trim()
        Dim toks = Regex.Split(v, "\s+").Where(Function(t) t <> "").ToArray()
        Dim queries As New List(Of String)()
        ' Trims, truncates to maxLen, and skips queries shorter than three characters or already
        ' added. Truncation can make two queries equal, and the duplicate check then drops the
        ' second.
        Dim push As Action(Of String) = Sub(q)
                                            q = q.Trim()
                                            If q.Length > maxLen Then q = q.Substring(0, maxLen)
                                            If q.Length >= 3 AndAlso Not queries.Contains(q) Then queries.Add(q)
                                        End Sub
        push.Invoke(String.Join(" ", toks))
        For Each kw In {3, 2, 1}
            If toks.Length > kw Then push.Invoke(String.Join(" ", toks.Take(kw)))
        Next
        ' Single-word queries survive only if they contain four consecutive letters, which drops
        ' bare numbers and short fragments.
        Return queries.Where(Function(q) q.Contains(" ") OrElse Regex.IsMatch(q, "\p{L}{4,}")).ToList()
    End Function

    ''' <summary>
    ''' Stable identity for an invoice line: the barcode key when one exists, otherwise the
    ''' normalized name. The "b:" and "n:" prefixes keep the two kinds from colliding. An empty
    ''' string means the line cannot be keyed.
    ''' </summary>
    Public Shared Function ItemKey(ByVal name As String, ByVal barcode As String) As String
        Dim b = BarcodeKey(barcode)
        If b <> "" Then Return "b:" & b
        Dim n = NormalizeName(name)
        If n = "" Then Return ""
        Return "n:" & n
    End Function

    ''' <summary>
    ''' True only for boolean true, integer 1, or the exact strings "1" and "true"; string
    ''' comparison is case-sensitive.
    ''' </summary>
    Private Shared Function Truthy(ByVal token As Newtonsoft.Json.Linq.JToken) As Boolean
        If token Is Nothing Then Return False
        Select Case token.Type
            Case Newtonsoft.Json.Linq.JTokenType.Boolean : Return token.ToObject(Of Boolean)()
            Case Newtonsoft.Json.Linq.JTokenType.Integer : Return token.ToObject(Of Long)() = 1
            Case Newtonsoft.Json.Linq.JTokenType.String
                Dim s = token.ToObject(Of String)()
                Return s = "1" OrElse s = "true"
            Case Else : Return False
        End Select
    End Function

    ''' <summary>
    ''' An offer is usable only if its status is numerically 1, neither the offer nor its entity is
    ''' locked, it is not archived, and its stock is above zero. A missing stock counts as zero.
    ''' </summary>
    Public Shared Function IsValidOffer(ByVal raw As Newtonsoft.Json.Linq.JObject) As Boolean
        If raw Is Nothing Then Return False
        Dim status = NumOf(raw("status"))
        Dim ent = TryCast(raw("entity"), Newtonsoft.Json.Linq.JObject)
        Return status.HasValue AndAlso status.Value = 1D _
            AndAlso Not Truthy(raw("is_locked")) _
            AndAlso (ent Is Nothing OrElse Not Truthy(ent("is_locked"))) _
            AndAlso Not Truthy(raw("is_archived")) _
            AndAlso NumOf(raw("stock")).GetValueOrDefault() > 0D
    End Function

    ''' <summary>
    ''' Scalar values are formatted with the invariant culture; arrays and objects fall back to
    ''' their JSON text.
    ''' </summary>
    Private Shared Function JStr(ByVal token As Newtonsoft.Json.Linq.JToken) As String
        If token Is Nothing OrElse token.Type = Newtonsoft.Json.Linq.JTokenType.Null Then Return ""
        Dim v = TryCast(token, Newtonsoft.Json.Linq.JValue)
        If v Is Nothing Then Return token.ToString()
        Return Convert.ToString(v.Value, Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Only the first discount entry is read. The distributor falls back to "#" plus the entity id,
    ''' or "#?" when that is empty. Stock is floored to a whole number. Price comes from best_price
    ''' and PublicPrice from unit_price.
    ''' </summary>
    Public Shared Function NormalizeOffer(ByVal raw As Newtonsoft.Json.Linq.JObject) As AumetOffer
        Dim discountsArr = TryCast(raw("discounts"), Newtonsoft.Json.Linq.JArray)
        Dim firstDiscount As Newtonsoft.Json.Linq.JObject = Nothing
        Dim discount As Decimal? = Nothing
        If discountsArr IsNot Nothing AndAlso discountsArr.Count > 0 Then
            firstDiscount = TryCast(discountsArr(0), Newtonsoft.Json.Linq.JObject)
            If firstDiscount IsNot Nothing Then discount = NumOf(firstDiscount("discount"))
        End If
        Dim ent = TryCast(raw("entity"), Newtonsoft.Json.Linq.JObject)
        Dim dist = If(ent Is Nothing, "", JStr(ent("name")).Trim())
        Dim entityId = JStr(raw("entity_id"))
        Return New AumetOffer() With {.OfferId = JStr(raw("id")), .ProductId = JStr(raw("product_id")), .EntityId = entityId, .SellerId = JStr(raw("seller_id")), .Distributor = If(dist <> "", dist, "#" & If(entityId = "", "?", entityId)), .Stock = CInt(Math.Floor(NumOf(raw("stock")).GetValueOrDefault())), .PublicPrice = NumOf(raw("unit_price")), .Price = NumOf(raw("best_price")), .Discount = discount, .Expiry = JStr(raw("expiry_date"))}
    End Function

    ''' <summary>
    ''' Offers without a positive best price are dropped. The rest are sorted cheapest first, then
    ''' by larger discount, then by larger stock, and finally by distributor name using an Arabic
    ''' (Egypt) culture comparison.
    ''' </summary>
    Public Shared Function UsableOffers(ByVal rawOffers As IEnumerable(Of Newtonsoft.Json.Linq.JObject)) As List(Of AumetOffer)
        Return rawOffers.Where(AddressOf IsValidOffer).Select(AddressOf NormalizeOffer).Where(Function(o) o.Price.HasValue AndAlso o.Price.Value > 0D).OrderBy(Function(o) o.Price.Value).ThenByDescending(Function(o) o.Discount.GetValueOrDefault()).ThenByDescending(Function(o) o.Stock).ThenBy(Function(o) o.Distributor, StringComparer.Create(New Globalization.CultureInfo("ar-EG"), False)).ToList()
    End Function

    ''' <summary>
    ''' The quantity is floored, with a minimum of 1: 0.5 becomes 1 and 7.9 becomes 7. The plan
    ''' starts fully short and keeps every usable offer for display.
    ''' </summary>
    Public Shared Function PlanPurchase(ByVal rawOffers As IEnumerable(Of Newtonsoft.Json.Linq.JObject), ByVal qty As Decimal, Optional ByVal allowSplit As Boolean = True) As AumetPlan
        Dim need = Math.Max(1, CInt(Math.Floor(qty)))
        Dim usable = UsableOffers(rawOffers)
        Dim result As New AumetPlan() With {.Qty = need, .Shortfall = need, .Offers = usable}
        result.CheapestAny = usable.FirstOrDefault()
        If usable.Count = 0 Then
            result.Status = "no_offers"
            Return result
        End If
        ' The cheapest offer that can cover the whole need wins. The alternative is the next
        ' covering offer from a different entity.
        Dim [single] = usable.Where(Function(o) o.Stock >= need).ToList()
        If [single].Count > 0 Then
            result.Status = "single"
            result.Alternative = [single].FirstOrDefault(Function(o) o IsNot [single](0) AndAlso o.EntityId <> [single](0).EntityId)
            Return Finish(result, New List(Of AumetPlanLine)() From {New AumetPlanLine() With {.Offer = [single](0), .Qty = need}})
        End If
        ' First pass takes at most one offer per distributor key (entity id, or name when the id
        ' is empty). Since usable is price-sorted, that is each distributor's cheapest offer.
        Dim seen As New HashSet(Of String)(StringComparer.Ordinal)
        Dim uniq As New List(Of AumetOffer)()
        For Each o In usable
            Dim k = If(o.EntityId <> "", o.EntityId, o.Distributor)
            If seen.Add(k) Then uniq.Add(o)
        Next
        Dim lines As New List(Of AumetPlanLine)()
        Dim left = need
        For Each o In uniq
            If left <= 0 Then Exit For
            Dim take = Math.Min(o.Stock, left)
            lines.Add(New AumetPlanLine() With {.Offer = o, .Qty = take})
            left -= take
        Next
        ' Second pass fills any remaining need from offers not already used. Example: need 10,
        ' with A(stock 4), A(stock 6) and B(stock 3). The first pass takes 4 from A and 3 from B,
        ' and this pass takes 3 from A's second offer.
        If left > 0 Then
            For Each o In usable
                If left <= 0 Then Exit For
                If lines.Any(Function(l) l.Offer Is o) Then Continue For
                Dim take = Math.Min(o.Stock, left)
                lines.Add(New AumetPlanLine() With {.Offer = o, .Qty = take})
                left -= take
            Next
        End If
        If left > 0 Then
            result.Status = "insufficient"
            Return Finish(result, lines)
        End If
        ' Covering the need would require a split, but splitting is not allowed, so the plan is
        ' returned with no lines and the full shortfall.
        If Not allowSplit Then
            result.Status = "insufficient"
            Return Finish(result, New List(Of AumetPlanLine)())
        End If
        result.Status = "split"
        Return Finish(result, lines)
    End Function

    ''' <summary>
    ''' Fills in each line's cost, then the allocated sum, shortfall and total, all rounded to three
    ''' decimals away from zero. Example: 3 units at 1.2345 give 3.7035, which rounds to 3.704.
    ''' </summary>
    Private Shared Function Finish(ByVal plan As AumetPlan, ByVal lines As List(Of AumetPlanLine)) As AumetPlan
        For Each l In lines
            l.Cost = Math.Round(l.Qty * l.Offer.Price.GetValueOrDefault(), 3, MidpointRounding.AwayFromZero)
        Next
        plan.Lines = lines
        plan.Allocated = lines.Sum(Function(l) l.Qty)
        plan.Shortfall = Math.Max(0, plan.Qty - plan.Allocated)
        plan.Total = Math.Round(lines.Sum(Function(l) l.Cost), 3, MidpointRounding.AwayFromZero)
        Return plan
    End Function

    ''' <summary>
    ''' Unknown status codes are passed through unchanged.
    ''' </summary>
    Public Shared Function StatusLabel(ByVal status As String) As String
        Select Case status
            Case "single" : Return "موزع واحد"
            Case "split" : Return "موزّع على أكثر من موزع"
            Case "insufficient" : Return "الكمية غير كافية"
            Case "no_offers" : Return "لا توجد عروض"
            Case Else : Return status
        End Select
    End Function

    ''' <summary>
    ''' Any state not listed, including empty or null, gets the same fallback text.
    ''' </summary>
    Public Shared Function MatchLabel(ByVal state As String) As String
        Select Case state
            Case "auto" : Return "تلقائي"
            Case "confirmed" : Return "مؤكد"
            Case "review" : Return "يحتاج مراجعة"
            Case "excluded" : Return "مش على أوميت"
            Case Else : Return "غير معرّف على أوميت"
        End Select
    End Function
End Class
