' Lets the user build a price promotion for a whole category or chosen products, preview its
' effect, save it and switch saved offers on or off. On load the schema check and category list
' come first, then the product catalogue and the saved offers are fetched. Searching refills the
' shared catalogue table, and every change to the offer kind or amounts recomputes its two preview
' columns in place. Saving gathers the ticked products and reloads the offers grid.
Imports System.Data.SqlClient

Partial Public Class frmPromotions
    ''' <summary>
    ''' Last search result bound to the products grid; Nothing until the first load, which the
    ''' preview and save paths check for.
    ''' </summary>
    Dim catalog As DataTable

    Private Async Sub FormLoaded(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Await PromotionService.EnsureAsync(cs)
            Dim cats = Await PromotionService.TableAsync(cs, "SELECT CategoryID, RTRIM(CategoryName) CategoryName FROM dbo.Category ORDER BY CategoryName")
            category.DataSource = cats
            category.DisplayMember = "CategoryName"
            category.ValueMember = "CategoryID"
            scope.SelectedIndex = 0
            kind.SelectedIndex = 0
            Await LoadCatalogAsync()
            Await LoadOffersAsync()
        Catch ex As Exception
            message.Text = "تعذر تحميل العروض: " & ex.Message
        End Try
    End Sub

    Private Async Function LoadCatalogAsync() As Task
        ' Cost is the final cost when it is nonzero, else the purchase cost. For example, price 20
        ' and cost 15 give profit 5 and margin 25.00; a non-positive price gives margin 0.
        Dim sql = "SELECT TOP(1000) CAST(0 AS bit) [اختيار],p.PID, RTRIM(p.ProductCode) [الكود], COALESCE(NULLIF(RTRIM(p.product_name_ar),N''),RTRIM(p.ProductName)) [الصنف], CAST(p.SellingPrice AS decimal(18,2)) [السعر], CAST(COALESCE(NULLIF(p.CostFinalPrice,0),p.CostPrice) AS decimal(18,4)) [التكلفة], CAST(p.SellingPrice-COALESCE(NULLIF(p.CostFinalPrice,0),p.CostPrice) AS decimal(18,4)) [الربح], CAST(CASE WHEN p.SellingPrice>0 THEN 100*(p.SellingPrice-COALESCE(NULLIF(p.CostFinalPrice,0),p.CostPrice))/p.SellingPrice ELSE 0 END AS decimal(18,2)) [هامش الربح %] FROM dbo.Product p LEFT JOIN dbo.SubCategory sc ON sc.ID=p.SubCategoryID WHERE ISNULL(p.IsDeleted,0)=0 AND (@cat=0 OR sc.CategoryID=@cat) AND (@q=N'' OR p.ProductName LIKE @like OR p.product_name_ar LIKE @like OR p.ProductCode=@q) ORDER BY [الربح] DESC,p.PID"
        ' A value of 0 matches the @cat=0 branch in the SQL, so every category is searched unless
        ' the second scope option is chosen.
        Dim categoryId = If(scope.SelectedIndex = 1 AndAlso category.SelectedValue IsNot Nothing, Convert.ToInt32(category.SelectedValue), 0)
        ' The LIKE pattern escapes [ first, then % and _, so typed text matches literally.
        ' Reversing the order would re-escape the brackets the later replacements add.
        catalog = Await PromotionService.TableAsync(cs, sql,
         New SqlParameter("@cat", categoryId),
         New SqlParameter("@q", query.Text.Trim()),
         New SqlParameter("@like", "%" & query.Text.Trim().Replace("[", "[[]").Replace("%", "[%]").Replace("_", "[_]") & "%"))
        ' Preview columns are not in the query, so they are added here before PreviewOffer fills
        ' them.
        catalog.Columns.Add("بعد العرض", GetType(Decimal))
        catalog.Columns.Add("الربح بعد العرض", GetType(Decimal))
        products.DataSource = catalog
        products.Columns("PID").Visible = False
        ' Only the selection checkbox stays editable.
        For Each column As DataGridViewColumn In products.Columns : column.ReadOnly = column.Name <> "اختيار" : Next
        PreviewOffer()
        message.Text = "أول 1000 نتيجة مرتبة بالربح للعلبة. التكلفة النهائية المسجلة أو تكلفة الشراء عند غيابها؛ قبل المصروفات والضرائب. اختيار الأصناف يعاد عند البحث."
    End Function

    Private Async Sub SearchClick(sender As Object, e As EventArgs) Handles search.Click
        search.Enabled = False
        Try
            Await LoadCatalogAsync()
        Catch ex As Exception
            message.Text = ex.Message
        Finally
            search.Enabled = True
        End Try
    End Sub

    Private Sub PreviewOffer()
        If catalog Is Nothing Then Return
        For Each row As DataRow In catalog.Rows
            Dim price = CDec(row("السعر")), cost = CDec(row("التكلفة"))
            Dim after = price
            ' Percent: price 50 at 20 gives 40. Amount: price 10 minus 15 is floored at 0.
            If kind.SelectedIndex = 0 Then after = price * (1 - value.Value / 100D)
            If kind.SelectedIndex = 1 Then after = Math.Max(0D, price - value.Value)
            ' Buy/gift spreads the price over all units taken. For example, price 30, buy 2, gift
            ' 1 gives 30*2/3 = 20.
            If kind.SelectedIndex = 2 Then after = price * buy.Value / (buy.Value + gift.Value)
            row("بعد العرض") = Math.Round(after, 2)
            row("الربح بعد العرض") = Math.Round(after - cost, 4)
        Next
    End Sub

    Private Sub ValuesChanged(sender As Object, e As EventArgs) Handles kind.SelectedIndexChanged, value.ValueChanged, buy.ValueChanged, gift.ValueChanged
        ' Percent offers are capped at 100.
        value.Maximum = If(kind.SelectedIndex = 0, 100D, 1000000D)
        value.Enabled = kind.SelectedIndex <> 2
        buy.Enabled = kind.SelectedIndex = 2
        gift.Enabled = kind.SelectedIndex = 2
        PreviewOffer()
    End Sub

    Private Async Sub SaveClick(sender As Object, e As EventArgs) Handles save.Click
        save.Enabled = False
        Try
            ' Commits a pending checkbox edit so the latest tick reaches its DataRow before rows
            ' are read.
            products.EndEdit()
            Dim ids As New List(Of Integer)
            If catalog IsNot Nothing Then
                For Each row As DataRow In catalog.Rows
                    If CBool(row("اختيار")) Then ids.Add(CInt(row("PID")))
                Next
            End If
            Dim category As Integer? = Nothing
            If scope.SelectedIndex = 1 Then
                If Me.category.SelectedValue Is Nothing Then Throw New Exception("اختر الفئة.")
                category = Convert.ToInt32(Me.category.SelectedValue)
            End If
            ' Kind index 0, 1 or 2 picks the stored kind name. Ticked product ids are passed
            ' whatever the scope.
            Await PromotionService.SaveAsync(cs, offerTitle.Text, starts.Value, ends.Value, category, {"Percent", "Amount", "Gift"}(kind.SelectedIndex), value.Value, CInt(buy.Value), CInt(gift.Value), ids)
            Await LoadOffersAsync()
            message.Text = "تم حفظ العرض لشريط الأسعار. الخصومات لا تطبق تلقائيًا على الفاتورة في هذه المرحلة."
        Catch ex As Exception
            message.Text = "تعذر الحفظ: " & ex.Message
        Finally
            save.Enabled = True
        End Try
    End Sub

    Private Async Function LoadOffersAsync() As Task
        ' Newest offers first.
        Dim grid = offers : grid.DataSource = Await PromotionService.TableAsync(cs, "SELECT PromotionID [رقم],Title [العرض],StartsOn [من],EndsOn [إلى],IsActive [نشط],Scope [النطاق],Kind [النوع],Discount [الخصم],BuyQty [شراء],GiftQty [هدية] FROM dbo.FenvizoPromotion ORDER BY PromotionID DESC")
    End Function

    Private Async Sub ToggleClick(sender As Object, e As EventArgs) Handles toggle.Click
        If offers.CurrentRow Is Nothing Then Return
        Try
            ' Flips 1 to 0 and any other value to 1. The trailing SELECT returns a result set for
            ' the table-reading helper.
            Await PromotionService.TableAsync(cs, "UPDATE dbo.FenvizoPromotion SET IsActive=CASE WHEN IsActive=1 THEN 0 ELSE 1 END WHERE PromotionID=@id; SELECT @id", New SqlParameter("@id", Convert.ToInt32(offers.CurrentRow.Cells("رقم").Value)))
            Await LoadOffersAsync()
        Catch ex As Exception
            message.Text = ex.Message
        End Try
    End Sub
End Class
