''' <summary>
''' فهرس الكتالوج لمحرّك المطابقة.
'''
''' بدل ما نمسح الكتالوج كله مع كل صنف، بنطلع لكل صنف بتاعنا "قائمة مختصرة"
''' من أصحاب الاحتمال للمطابقة (نفس الباركود، أو توكنات نادرة مشتركة في الاسم)،
''' فنطبّق الدرجة بس على القائمة المختصرة دي.
''' </summary>
Public NotInheritable Class AumetCatalogIndex

    ' فهرس باركود → أصناف. فهرس توكن → أصناف.
    Private ReadOnly byBarcode As New Dictionary(Of String, List(Of AumetCatalogProduct))(StringComparer.Ordinal)
    Private ReadOnly byToken As New Dictionary(Of String, List(Of AumetCatalogProduct))(StringComparer.Ordinal)
    ' فهرس بالـ Id للرجوع للصنف بعد الحل.
    Private ReadOnly byId As New Dictionary(Of String, AumetCatalogProduct)(StringComparer.Ordinal)

    Public ReadOnly Property Products As List(Of AumetCatalogProduct)

    Public Sub New(products As List(Of AumetCatalogProduct))
        Me.Products = products
        For Each p In products
            ' A later product with the same Id replaces the earlier one here, but both stay in the
            ' barcode and token lists.
            byId(p.Id) = p

            Dim bk As String = AumetMatchEngine.BarcodeKey(p.Barcode)
            If bk <> "" Then AddTo(byBarcode, bk, p)

            ' التوكنات من كل أسماء الصنف (إنجليزي + عربي).
            Dim seen As New HashSet(Of String)(StringComparer.Ordinal)
            ' seen stops a product from being listed twice under a token that appears in more than
            ' one of its names.
            For Each nm In p.Names
                For Each t In AumetMatchEngine.Tokens(nm)
                    If IsUsefulToken(t) AndAlso seen.Add(t) Then AddTo(byToken, t, p)
                Next
            Next
        Next
    End Sub

    Private Shared Sub AddTo(map As Dictionary(Of String, List(Of AumetCatalogProduct)),
                             key As String, p As AumetCatalogProduct)
        Dim lst As List(Of AumetCatalogProduct) = Nothing
        If Not map.TryGetValue(key, lst) Then
            lst = New List(Of AumetCatalogProduct)()
            map(key) = lst
        End If
        lst.Add(p)
    End Sub

    ' التوكن المفيد في البحث: 3 حروف أو أكتر ومش بيبدأ برقم.
    Private Shared Function IsUsefulToken(t As String) As Boolean
        ' The same filter runs when indexing and when querying, so a rejected token can never
        ' produce a hit.
        Return t.Length >= 3 AndAlso Not Char.IsDigit(t(0))
    End Function

    ' ---------------------------------------------------------------------
    ' توليد المرشحين لصنف (اسم إنجليزي/عربي + باركود).
    ' النتيجة مرشح لكل اسم من أسماء كل صنف في القائمة المختصرة.
    ' ---------------------------------------------------------------------
    Public Function Candidates(name As String, nameAr As String, barcode As String) As List(Of AumetCandidate)
        Dim pool As New List(Of AumetCatalogProduct)()

        ' 1) باركود تطابق تام.
        Dim bk As String = AumetMatchEngine.BarcodeKey(barcode)
        ' An empty barcode key skips the barcode step, and the pool then comes from name tokens
        ' only.
        If bk <> "" Then
            Dim l As List(Of AumetCatalogProduct) = Nothing
            If byBarcode.TryGetValue(bk, l) Then pool.AddRange(l)
        End If

        ' 2) أندر توكنين مفيدين في اسم كل لغة.
        For Each nm In {name, nameAr}
            Dim uniq = AumetMatchEngine.Tokens(nm).Where(AddressOf IsUsefulToken).Distinct().ToList()
            Dim hits = uniq.Select(Function(w)
                                       Dim l As List(Of AumetCatalogProduct) = Nothing
                                       byToken.TryGetValue(w, l)
                                       Return New With {.Word = w, .List = l}
                                   End Function)
            ' ناخد الأصغر عدد عشان القائمة ما تكبرش.
            Dim rarest = hits.Where(Function(x) x.List IsNot Nothing).OrderBy(Function(x) x.List.Count).Take(2)
            ' Only the two rarest known tokens per language count, each capped at 400 products, so
            ' a token on 1,500 products adds its first 400.
            For Each hit In rarest
                pool.AddRange(hit.List.Take(400))
            Next
        Next

        Dim result As New List(Of AumetCandidate)()
        ' Distinct drops products reached more than once, through the barcode or through several
        ' tokens.
        For Each p In pool.Distinct()
            Dim names As List(Of String)
            If p.Names.Count <> 0 Then
                names = p.Names
            Else
                ' A product with no names still yields one candidate with an empty name, so a
                ' barcode hit is kept.
                names = New List(Of String) From {""}
            End If
            For Each pn In names
                result.Add(New AumetCandidate With {.ProductId = p.Id, .Name = pn, .Barcode = p.Barcode, .Price = p.PublicPrice})
            Next
        Next
        Return result
    End Function

    Public Function Find(productId As String) As AumetCatalogProduct
        Dim r As AumetCatalogProduct = Nothing
        ' A Nothing Id returns Nothing, because a dictionary lookup with a null key would throw.
        If productId IsNot Nothing Then byId.TryGetValue(productId, r)
        Return r
    End Function

End Class
