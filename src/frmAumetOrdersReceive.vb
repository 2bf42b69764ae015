' Lets the user receive orders from the remote ordering platform into a local purchase invoice,
' all from one window. When the form is shown, LoadOrdersAsync loads the local suppliers and
' earlier receipts, logs in, and fills the orders grid. Selecting an order runs ShowOrderAsync,
' which fetches the order's details and then matches its distributor to a local supplier
' (ShowSupplierFor). It also builds editable line rows (FillLines and AddLine), each carrying a
' LineState in its Tag. ConvertToPurchase checks those rows, saves the supplier link and a receipt
' record, and then opens the purchase invoice with only the lines that have a quantity. The fields
' token, settings, currentOrder, currentDetails, currentSupplierKey and loadingDetails are shared
' state that ties these calls together.
Imports Newtonsoft.Json.Linq

''' <summary>
''' استلام أوردرات أوميت: جيت الخطوات الثلاث واحدة. هنا كل حاجة في شاشة واحدة — اختار
''' الأوردر، راجع سطوره، اكتب المستلم والصلاحية، ودوس "تحويل لفاتورة شراء" اللي بتفتح
''' شاشة فاتورة الشراء متعبية وجاهزة للحفظ.
''' </summary>
Public Class frmAumetOrdersReceive

    ''' <summary>
    ''' Assigned only inside EnsureLoginAsync, so it is Nothing until the first login attempt. The
    ''' remote service calls reuse it together with token.
    ''' </summary>
    Private settings As AumetOnlineOrderSettings
    ''' <summary>
    ''' An empty string means "not logged in". EnsureLoginAsync logs in only when this is empty, and
    ''' LoadOrdersAsync resets it to empty on a failed fetch so the next refresh logs in again.
    ''' </summary>
    Private token As String = ""
    Private suppliers As New List(Of PlatformSupplier)()
    ''' <summary>
    ''' Keyed by the order id formatted with the invariant culture and compared ordinally. Both
    ''' LoadOrdersAsync and ShowOrderAsync build their keys the same way, so lookups match exactly.
    ''' The whole dictionary is replaced after every load and every conversion.
    ''' </summary>
    Private receipts As New Dictionary(Of String, PlatformReceiptInfo)(StringComparer.Ordinal)
    ''' <summary>
    ''' currentOrder is set as soon as a row is picked. currentDetails stays Nothing while the
    ''' details load and after a failed load, which is why every action checks both fields before
    ''' doing anything.
    ''' </summary>
    Private currentOrder As AumetOrderSummaryInfo
    Private currentDetails As AumetOrderDetailsInfo
    ''' <summary>
    ''' Holds "id:" plus the distributor's platform id, or "name:" plus its trimmed name when no id
    ''' is found. SaveSupplierLink refuses to save while this is empty.
    ''' </summary>
    Private currentSupplierKey As String = ""
    ''' <summary>
    ''' True while ShowOrderAsync is awaiting the remote service. It blocks re-entry from further
    ''' SelectionChanged events until that load finishes.
    ''' </summary>
    Private loadingDetails As Boolean

    ''' <summary>
    ''' Per-row state kept in the Tag of each gridLines row. Product stays Nothing until the line is
    ''' matched to a local product, and ConvertToPurchase treats Nothing as "no product chosen".
    ''' </summary>
    Private Class LineState
        Public AumetProductId As String = ""
        Public Barcode As String = ""
        Public Product As CodnaPlatformReceiving.ProductRef
        Public Removed As Boolean
    End Class

    Public Sub New()
        Text = "استلام طلبات أوميت"
        Font = New Font("Tahoma", 9)
        Dim wa = Screen.PrimaryScreen.WorkingArea
        ' The size is capped at 1280×820 and kept 20 px inside the working area. For example, a
        ' 1366×728 working area gives 1280×708.
        Size = New Size(Math.Min(1280, wa.Width - 20), Math.Min(820, wa.Height - 20))
        MinimumSize = New Size(900, 560)
        StartPosition = FormStartPosition.CenterParent
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True

        Dim menuBar As New FlowLayoutPanel() With {.Dock = DockStyle.Top, .AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink,
            .WrapContents = True, .Padding = New Padding(6, 4, 6, 2), .BackColor = Color.WhiteSmoke}
        ' The refresh button runs the same LoadOrdersAsync as the initial load on Shown, so it
        ' reloads the suppliers and receipts as well as the orders.
        menuBar.Controls.Add(NewButton("تحديث", 80, Color.RoyalBlue, Async Sub() Await LoadOrdersAsync()))
        menuBar.Controls.Add(NewButton("تأكيد الكارت في أوميت", 160, Color.SeaGreen, Sub() OpenAumetPage("cart", "أكّد الكارت من صفحة أوميت، وبعدين ارجع هنا ودوس ""تحديث"".")))
        menuBar.Controls.Add(NewButton("أوردرات أوميت (Received Order)", 200, Color.Teal, Sub() OpenAumetPage("orders", "بعد ما تحفظ فاتورة الشراء: من صفحة أوردرات أوميت دوس Actions ثم ""Received Order"" على الأوردر.")))
        menuBar.Controls.Add(NewButton("ربط الموردين", 100, Color.SlateGray, Sub() OpenLinks()))
        menuBar.Controls.Add(NewButton("ربط الأصناف بأوميت", 140, Color.SlateGray, Sub() OpenProductLinks()))
        menuBar.Controls.Add(NewButton("حفظ رد الأوردر (للدعم الفني)", 190, Color.DimGray, Sub() SaveOrderJson()))
        menuBar.Controls.Add(NewButton("إغلاق", 70, Color.DimGray, Sub() Close()))

        StyleGrid(gridOrders)
        gridOrders.ReadOnly = True
        gridOrders.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        gridOrders.MultiSelect = False
        ' Each entry is {column name, header text, fill weight}. The third item is converted with
        ' CSng into the column's FillWeight, and the names are the keys that LoadOrdersAsync and
        ' ConvertToPurchase use to read and write cells.
        For Each col In New String()() {
            New String() {"colId", "رقم أوردر أوميت", "70"},
            New String() {"colDate", "التاريخ", "110"},
            New String() {"colSeller", "الموزع", "200"},
            New String() {"colWarehouse", "المخزن", "130"},
            New String() {"colStatus", "حالة أوميت", "120"},
            New String() {"colTotal", "الإجمالي", "80"},
            New String() {"colReceipt", "الاستلام عندنا", "160"}}
            gridOrders.Columns.Add(New DataGridViewTextBoxColumn() With {.Name = col(0), .HeaderText = col(1), .FillWeight = CSng(col(2)), .MinimumWidth = 55})
        Next

        ' شريط الموزع والربط بيه جنب الجريد نفسه فوق جدول الأصناف
        Dim supplierBar As New FlowLayoutPanel() With {.Dock = DockStyle.Top, .Height = 36, .Padding = New Padding(6, 4, 6, 0)}
        supplierBar.Controls.Add(lblDistributor)
        supplierBar.Controls.Add(New Label() With {.Text = "← المورد عندنا:", .AutoSize = True, .Margin = New Padding(6, 8, 2, 0)})
        supplierBar.Controls.Add(cboSupplier)
        supplierBar.Controls.Add(NewButton("حفظ الربط", 85, Color.SeaGreen, Sub() SaveSupplierLink(True)))
        supplierBar.Controls.Add(New Label() With {.Text = "(اكتب جزء من الاسم وهيقترح عليك)", .AutoSize = True, .ForeColor = Color.DimGray, .Margin = New Padding(6, 8, 2, 0)})

        StyleGrid(gridLines)
        gridLines.ReadOnly = False
        gridLines.SelectionMode = DataGridViewSelectionMode.CellSelect
        gridLines.EditMode = DataGridViewEditMode.EditOnEnter
        AddLineColumn("colProduct", "الصنف عندنا (دبل كليك للتغيير)", 230, True)
        AddLineColumn("colAumetName", "الصنف في أوميت", 200, True)
        AddLineColumn("colOrdered", "المطلوب", 60, True)
        AddLineColumn("colReceived", "المستلم", 65, False)
        AddLineColumn("colBonus", "بونص", 55, False)
        AddLineColumn("colPrice", "سعر الشراء", 70, False)
        AddLineColumn("colExpiry", "الصلاحية (MM/yyyy)", 85, False)
        AddLineColumn("colBatch", "التشغيلة", 80, False)
        ' The reason column is a combo whose items come from the discrepancy reason list. Values
        ' assigned in code that are not in that list would raise DataGridView data errors, and the
        ' DataError handler below suppresses those.
        Dim reasonCol As New DataGridViewComboBoxColumn() With {.Name = "colReason", .HeaderText = "سبب الفرق", .FillWeight = 110, .FlatStyle = FlatStyle.Flat}
        reasonCol.Items.AddRange(CodnaPlatformReceiving.DiscrepancyReasons.Cast(Of Object)().ToArray())
        gridLines.Columns.Add(reasonCol)
        ' Tints only the columns the user is expected to fill in. The same five columns are the
        ' ones created with ReadOnly False.
        For Each c As String In {"colReceived", "colBonus", "colPrice", "colExpiry", "colBatch"}
            gridLines.Columns(c).DefaultCellStyle.BackColor = Color.FromArgb(255, 252, 230)
        Next

        Dim statusBar As New TableLayoutPanel() With {.Dock = DockStyle.Bottom, .Height = 42, .ColumnCount = 2, .Padding = New Padding(6, 4, 6, 4)}
        statusBar.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        statusBar.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 210))
        statusBar.Controls.Add(lblStatus, 0, 0)
        Dim convertButton As Button = NewButton("تحويل لفاتورة شراء", 200, Color.DarkOrange, Sub() ConvertToPurchase())
        convertButton.Dock = DockStyle.Fill
        statusBar.Controls.Add(convertButton, 1, 0)

        split.Panel1.Controls.Add(gridOrders)
        Dim linesBox As New GroupBox() With {.Text = "استلام الأصناف", .Dock = DockStyle.Fill, .Padding = New Padding(4, 16, 4, 4)}
        linesBox.Controls.Add(gridLines)
        linesBox.Controls.Add(supplierBar)
        ' Bringing the grid to the front makes it lay out after the supplier bar docked at the
        ' top. The grid then fills only the space left below that bar instead of sliding under it.
        gridLines.BringToFront()
        split.Panel2.Controls.Add(linesBox)
        Controls.Add(split)
        Controls.Add(menuBar)
        Controls.Add(statusBar)
        ' Brings the split container to the front so its fill docking is applied last. It then
        ' takes only the area between the top menu bar and the bottom status bar.
        split.BringToFront()

        ' Each grid's column layout is stored under its own fixed key, so renaming a key loses the
        ' layout saved under the old one.
        GridLayoutStore.Attach(gridOrders, "frmAumetOrdersReceive.orders", Nothing)
        GridLayoutStore.Attach(gridLines, "frmAumetOrdersReceive.lines", Nothing)

        ' The splitter position is set on Shown rather than in the constructor, because it depends
        ' on the split's final height.
        AddHandler Shown, Sub() OnShownAsync()
        ' SelectionChanged can fire repeatedly, including during Rows.Clear and Rows.Add.
        ' ShowOrderAsync ignores these extra calls while a load is running or when the same order
        ' is already shown.
        AddHandler gridOrders.SelectionChanged, Async Sub() Await ShowOrderAsync()
        AddHandler gridLines.CellDoubleClick, AddressOf OnLineDoubleClick
        AddHandler gridLines.CellEndEdit, AddressOf OnLineEdited
        AddHandler gridLines.DataError, Sub(s, e) e.ThrowException = False
    End Sub

    ''' <summary>
    ''' Shared look and behavior for both grids. Row add and delete by the user are turned off, so
    ''' rows exist only through code and their Tags are always set by this form.
    ''' </summary>
    Private Shared Sub StyleGrid(g As DataGridView)
        g.Dock = DockStyle.Fill
        g.AllowUserToAddRows = False
        g.AllowUserToDeleteRows = False
        g.AllowUserToOrderColumns = True
        g.RowHeadersVisible = False
        g.BackgroundColor = Color.White
        g.EnableHeadersVisualStyles = False
        g.ColumnHeadersDefaultCellStyle.BackColor = Color.DarkSlateGray
        g.ColumnHeadersDefaultCellStyle.ForeColor = Color.White
        g.ColumnHeadersDefaultCellStyle.Font = New Font("Tahoma", 9, FontStyle.Bold)
        g.ColumnHeadersDefaultCellStyle.WrapMode = DataGridViewTriState.True
        g.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        g.ColumnHeadersHeight = 34
        g.RowTemplate.Height = 24
        g.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
    End Sub

    ''' <summary>
    ''' The two name columns keep their default alignment and every other line column is centered.
    ''' readOnlyColumn decides whether the user can edit the column.
    ''' </summary>
    Private Sub AddLineColumn(name As String, caption As String, weight As Integer, readOnlyColumn As Boolean)
        Dim col As New DataGridViewTextBoxColumn() With {.Name = name, .HeaderText = caption,
            .FillWeight = weight, .MinimumWidth = 50, .ReadOnly = readOnlyColumn}
        If name <> "colProduct" AndAlso name <> "colAumetName" Then col.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        gridLines.Columns.Add(col)
    End Sub

    ''' <summary>
    ''' Wraps the action in a Click handler. Lambdas that call async code become fire-and-forget, as
    ''' happens with the refresh button.
    ''' </summary>
    Private Shared Function NewButton(caption As String, width As Integer, back As Color, action As Action) As Button
        Dim b As New Button() With {.Text = caption, .Width = width, .Height = 28, .BackColor = back,
            .ForeColor = Color.White, .FlatStyle = FlatStyle.Flat, .Margin = New Padding(3, 2, 3, 2)}
        AddHandler b.Click, Sub() action()
        Return b
    End Function

    ''' <summary>
    ''' Tries each path in order and returns the first scalar value that converts to a non-empty
    ''' trimmed string using the invariant culture. Objects, arrays, nulls and paths that throw are
    ''' skipped, and "" is returned when nothing matches. For example, {"seller":{"id":12}} with
    ''' paths "seller.id","entity.id" returns "12".
    ''' </summary>
    Private Shared Function JText(root As JToken, ParamArray paths() As String) As String
        If root Is Nothing Then Return ""
        For Each p In paths
            Try
                Dim t = root.SelectToken(p)
                If t IsNot Nothing AndAlso t.Type <> JTokenType.Null AndAlso TypeOf t Is JValue Then
                    Dim s = Convert.ToString(DirectCast(t, JValue).Value, Globalization.CultureInfo.InvariantCulture).Trim()
                    If s <> "" Then Return s
                End If
            Catch
            End Try
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Wraps the number parser so callers get a Boolean result. On failure the result is 0, which
    ''' is why callers that ignore the return value still get 0 for blank or invalid cells.
    ''' </summary>
    Private Shared Function TryParseNumber(value As Object, ByRef result As Decimal) As Boolean
        Dim parsed = AumetMatchEngine.ParseNumber(Convert.ToString(value))
        result = If(parsed, 0D)
        Return parsed.HasValue
    End Function

    ''' <summary>
    ''' Converts the digits to ASCII first, then tries each listed format and always returns
    ''' MM/yyyy, or "" when nothing matches. Any day part is dropped. For example, "3/27" matches
    ''' M/yy and becomes "03/2027", and "2027-03-15" becomes "03/2027".
    ''' </summary>
    Private Shared Function NormalizeExpiry(value As Object) As String
        Dim s As String = AumetMatchEngine.ToAsciiDigits(Convert.ToString(value)).Trim()
        If s = "" Then Return ""
        Dim d As Date
        Dim formats As String() = {"MM/yyyy", "M/yyyy", "MM-yyyy", "M-yyyy", "yyyy-MM", "yyyy/MM", "yyyy-MM-dd", "dd/MM/yyyy", "MM/yy", "M/yy"}
        If Date.TryParseExact(s, formats, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, d) Then
            Return d.ToString("MM/yyyy", Globalization.CultureInfo.InvariantCulture)
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Works out which local supplier an order's distributor maps to. It uses the saved link for
    ''' currentSupplierKey if one exists, and otherwise a name-based suggestion. The combo's back
    ''' color shows one of three states: linked, suggested, or no match.
    ''' </summary>
    Private Sub ShowSupplierFor(order As AumetOrderSummaryInfo, details As AumetOrderDetailsInfo)
        Dim root As JToken = Nothing
        Try
            root = JToken.Parse(details.RawJson)
        Catch
        End Try
        ' The distributor fields are read from the payload's "data" object when it has one, and
        ' from the root otherwise. If the raw JSON failed to parse, data is Nothing, JText returns
        ' "", and the key falls back to the name.
        Dim data As JToken = If(root IsNot Nothing AndAlso root("data") IsNot Nothing AndAlso root("data").Type = JTokenType.Object, root("data"), root)
        Dim distributorName As String = If(details.SellerName <> "", details.SellerName, order.SellerName)
        Dim sellerId As String = JText(data, "seller.id", "entity.id", "distributor.id", "seller_id", "entity_id", "distributor_id")
        ' For example, a seller id of 57 gives "id:57". With no id and a distributor name of "
        ' Alpha ", the key is "name:Alpha".
        currentSupplierKey = If(sellerId <> "", "id:" & sellerId, "name:" & distributorName.Trim())
        lblDistributor.Text = "موزع أوميت: " & distributorName & If(order.WarehouseName <> "", " · " & order.WarehouseName, "")

        Dim linkedId As Integer = 0
        Try
            ' A lookup failure leaves linkedId at 0, so the order is handled as having no saved
            ' link.
            linkedId = CodnaPlatformReceiving.FindLinkedSupplier("aumet", currentSupplierKey)
        Catch
        End Try
        Dim match = suppliers.FirstOrDefault(Function(s) s.Id = linkedId)
        If match Is Nothing Then match = CodnaPlatformReceiving.SuggestSupplier(distributorName, suppliers)
        cboSupplier.SelectedItem = match
        ' A positive linkedId takes priority in choosing the color even though match may have come
        ' from the suggestion step. The no-match color is used only when both steps found nothing.
        cboSupplier.BackColor = If(linkedId > 0, Color.FromArgb(222, 244, 222), If(match Is Nothing, Color.FromArgb(251, 226, 226), Color.FromArgb(255, 241, 204)))
    End Sub

    ''' <summary>
    ''' Appends one row per order line, so callers must clear gridLines first, as ShowOrderAsync and
    ''' OpenProductLinks both do. Lines the distributor kept come first and lines it removed come
    ''' last, marked as removed.
    ''' </summary>
    Private Sub FillLines(details As AumetOrderDetailsInfo)
        Dim recent As List(Of FenvizoTrackedLine)
        Try
            ' Loads the tracked lines from the last 90 days, which ResolveProduct uses for name
            ' matching. If loading fails, the list is empty and name matching is simply skipped.
            recent = FenvizoAumetOrders.LoadLines(Date.Today.AddDays(-90), 0)
        Catch
            recent = New List(Of FenvizoTrackedLine)()
        End Try

        Dim root As JToken = Nothing
        Try
            root = JToken.Parse(details.RawJson)
        Catch
        End Try
        Dim data As JToken = If(root IsNot Nothing AndAlso TypeOf root("data") Is JObject, root("data"), root)
        Dim items As JArray = If(data Is Nothing, Nothing, TryCast(data("items"), JArray))
        Dim removed As JArray = If(data Is Nothing, Nothing, TryCast(data("removed_items"), JArray))

        ' When the payload has no "items" array, the rows are rebuilt from each parsed item's own
        ' raw JSON. Items whose JSON does not parse are dropped.
        If items Is Nothing Then
            items = New JArray()
            For Each item In details.Items
                Try
                    items.Add(JToken.Parse(item.RawJson))
                Catch
                End Try
            Next
        End If
        For Each it In items
            AddLine(it, False, recent)
        Next
        If removed IsNot Nothing Then
            For Each it In removed
                AddLine(it, True, recent)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Builds one editable row from a raw line. It reads the ids, names and numbers through several
    ''' alternative paths, resolves the local product, and then fills the cells. A missing or
    ''' invalid number reads as 0.
    ''' </summary>
    Private Sub AddLine(raw As JToken, removedByDistributor As Boolean, recent As List(Of FenvizoTrackedLine))
        Dim aumetId As String = JText(raw, "product_id", "product.id", "entity_product.product_id")
        Dim barcode As String = JText(raw, "product.bar_code", "bar_code", "barcode")
        Dim aumetName As String = JText(raw, "product_name", "product_name_ar", "product_name_en", "product.name")
        Dim qty As Decimal, freeQty As Decimal, total As Decimal, unitPrice As Decimal, discount As Decimal
        TryParseNumber(JText(raw, "quantity"), qty)
        TryParseNumber(JText(raw, "quantity_free"), freeQty)
        TryParseNumber(JText(raw, "total"), total)
        TryParseNumber(JText(raw, "unit_price"), unitPrice)
        TryParseNumber(JText(raw, "discount"), discount)
        ' A boolean JValue converts to "True" under the invariant culture, so both JSON true and
        ' the string "true" count as modified.
        Dim modified As Boolean = String.Equals(JText(raw, "is_modified"), "True", StringComparison.OrdinalIgnoreCase)

        ' Resolved before the row is added so the row's LineState can carry the product from the
        ' start. ShowProduct at the end renders it.
        Dim product As CodnaPlatformReceiving.ProductRef = ResolveProduct(aumetId, barcode, aumetName, recent)
        Dim r As Integer = gridLines.Rows.Add()
        Dim row As DataGridViewRow = gridLines.Rows(r)
        row.Tag = New LineState() With {.AumetProductId = aumetId, .Product = product, .Barcode = barcode, .Removed = removedByDistributor}

        ' The item code is appended to the displayed name. That combined text is what the product
        ' picker searches with, what the saved mapping and the receipt line record, and what
        ' problem messages show.
        row.Cells("colAumetName").Value = aumetName &
            If(JText(raw, "item_code") <> "", " · " & JText(raw, "item_code"), "")
        row.Cells("colOrdered").Value = FenvizoAumetOrders.FormatQty(qty)

        ' سعر الشراء الاسترشادي: سعر السطر بعد الخصم (الإجمالي ÷ الكمية). لو مفيش إجمالي نحسبه
        ' من سعر الجمهور × (1 - الخصم ÷ 100) على طريقة قد إيه الخصم نسبة.
        Dim netUnitPrice As Decimal
        ' For example, total 90 and quantity 10 give 9.000. With no total, a unit price of 12.5
        ' and a discount of 20 give 12.5 × 0.8 = 10.000.
        If qty > 0 AndAlso total > 0 Then
            netUnitPrice = Math.Round(total / qty, 3)
        Else
            netUnitPrice = Math.Round(unitPrice * (1 - discount / 100D), 3)
        End If
        ' The price is rounded to 3 places and displayed with 2. A zero or negative result leaves
        ' the cell blank, so ConvertToPurchase will ask for a price if the line is received.
        row.Cells("colPrice").Value = If(netUnitPrice > 0, netUnitPrice.ToString("0.00", Globalization.CultureInfo.InvariantCulture), "")
        row.Cells("colPrice").ToolTipText = String.Format("سعر الجمهور {0:0.00} · خصم {1:0.##}% · الإجمالي {2:0.00}", unitPrice, discount, total)

        row.Cells("colExpiry").Value = NormalizeExpiry(JText(raw, "expiry_date"))

        ' Removed lines start at zero received and zero bonus, so ConvertToPurchase skips the
        ' product, expiry and price checks for them but still records them in the receipt. The "✕
        ' " prefix becomes part of their recorded item name.
        If removedByDistributor Then
            ' اللي المورد شاله من الأوردر صفّره وخلّيهم يقولوا ليه
            row.Cells("colReceived").Value = "0"
            row.Cells("colBonus").Value = "0"
            row.Cells("colReason").Value = "ناقص من المورد"
            row.DefaultCellStyle.ForeColor = Color.Gray
            row.Cells("colAumetName").ToolTipText = "المورد شال الصنف ده من الأوردر"
            row.Cells("colAumetName").Value = "✕ " & Convert.ToString(row.Cells("colAumetName").Value)
        Else
            row.Cells("colReceived").Value = FenvizoAumetOrders.FormatQty(qty)
            row.Cells("colBonus").Value = FenvizoAumetOrders.FormatQty(freeQty)
            row.Cells("colReason").Value = ""
            ' A modified quantity only changes the look of the ordered cell. Received and bonus
            ' still start from the quantities in the payload.
            If modified Then
                row.Cells("colOrdered").Style.BackColor = Color.FromArgb(255, 241, 204)
                row.Cells("colOrdered").ToolTipText = "المورد عدّل الكمية"
            End If
        End If
        ShowProduct(row)
    End Sub

    ''' <summary>
    ''' Tries three sources in order: a stored mapping for the platform product id, then a barcode
    ''' match, then the best name similarity against recent tracked lines, comparing both of their
    ''' names. A name match counts only with a score of at least 0.85, and on a tie the first line
    ''' scanned wins. Any exception yields Nothing, and the row then shows as unresolved.
    ''' </summary>
    Private Shared Function ResolveProduct(aumetProductId As String, barcode As String, aumetName As String, recent As List(Of FenvizoTrackedLine)) As CodnaPlatformReceiving.ProductRef
        Try
            Dim known As Integer = CodnaPlatformReceiving.ProductIdForAumetProduct(aumetProductId)
            If known > 0 Then Return CodnaPlatformReceiving.LoadProduct(known)
            Dim byCode = CodnaPlatformReceiving.FindProductByBarcode(barcode)
            If byCode IsNot Nothing Then Return byCode
            Dim best As FenvizoTrackedLine = Nothing
            Dim bestScore As Double = 0
            For Each t In recent
                Dim score As Double = Math.Max(AumetMatchEngine.NameSimilarity(aumetName, t.AumetName),
                                               AumetMatchEngine.NameSimilarity(aumetName, t.ProductName))
                If score > bestScore Then bestScore = score : best = t
            Next
            If best IsNot Nothing AndAlso bestScore >= 0.85 Then Return CodnaPlatformReceiving.LoadProduct(best.ProductId)
        Catch
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Shows the product name with its code in parentheses when it has one. Rows with no product
    ''' get a placeholder and a highlighted back color as a prompt to pick one.
    ''' </summary>
    Private Sub ShowProduct(row As DataGridViewRow)
        Dim state As LineState = TryCast(row.Tag, LineState)
        Dim cell As DataGridViewCell = row.Cells("colProduct")
        If state IsNot Nothing AndAlso state.Product IsNot Nothing Then
            cell.Value = state.Product.Name & If(state.Product.Code <> "", " (" & state.Product.Code & ")", "")
            cell.Style.BackColor = Color.Empty
        Else
            cell.Value = "اختار الصنف…"
            cell.Style.BackColor = Color.FromArgb(251, 226, 226)
        End If
    End Sub

    ''' <summary>
    ''' Only a double-click on the product column opens the picker, seeded with the displayed
    ''' platform name. When the platform id is known, the choice is also saved as a confirmed
    ''' mapping so ResolveProduct's first step finds it next time. If that save fails, the row still
    ''' keeps the new choice.
    ''' </summary>
    Private Sub OnLineDoubleClick(sender As Object, e As DataGridViewCellEventArgs)
        If e.RowIndex < 0 OrElse gridLines.Columns(e.ColumnIndex).Name <> "colProduct" Then Return
        Dim row = gridLines.Rows(e.RowIndex)
        Dim state As LineState = TryCast(row.Tag, LineState)
        If state Is Nothing Then Return
        Using picker As New FenvizoProductPicker(Convert.ToString(row.Cells("colAumetName").Value))
            If picker.ShowDialog(Me) <> DialogResult.OK OrElse picker.Selected Is Nothing Then Return
            state.Product = picker.Selected
            ShowProduct(row)
            If state.AumetProductId <> "" Then
                Try
                    AumetProductMapStore.Save(picker.Selected.Id, New AumetMatchResult() With {
                        .State = "confirmed", .ProductId = state.AumetProductId,
                        .ProductName = Convert.ToString(row.Cells("colAumetName").Value), .Score = 1, .Method = "receive"})
                Catch
                End Try
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Runs after a cell edit is committed. Expiry text that cannot be parsed is left as typed, and
    ''' ConvertToPurchase will flag it later. A received quantity below the ordered one fills in the
    ''' shortage reason only when the reason is empty. It never overwrites a chosen reason, and it
    ''' never clears the reason if the quantity is raised again.
    ''' </summary>
    Private Sub OnLineEdited(sender As Object, e As DataGridViewCellEventArgs)
        If e.RowIndex < 0 Then Return
        Dim row = gridLines.Rows(e.RowIndex)
        Select Case gridLines.Columns(e.ColumnIndex).Name
            Case "colExpiry"
                Dim normalized As String = NormalizeExpiry(row.Cells("colExpiry").Value)
                If normalized <> "" Then row.Cells("colExpiry").Value = normalized
            Case "colReceived"
                Dim ordered As Decimal
                Dim received As Decimal
                If TryParseNumber(row.Cells("colOrdered").Value, ordered) AndAlso TryParseNumber(row.Cells("colReceived").Value, received) AndAlso received < ordered AndAlso String.IsNullOrEmpty(Convert.ToString(row.Cells("colReason").Value)) Then
                    row.Cells("colReason").Value = "ناقص من المورد"
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Checks the lines, records the receipt, and opens the purchase invoice. Nothing is saved if a
    ''' problem is found or the user declines the confirmation.
    ''' </summary>
    Private Sub ConvertToPurchase()
        If currentOrder Is Nothing OrElse currentDetails Is Nothing Then
            MessageBox.Show("اختار أوردر الأول.", Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        ' Commits any cell still being edited so its value, and the CellEndEdit normalization, are
        ' included in the values read below.
        gridLines.EndEdit()
        Dim supplier = SelectedSupplier()
        If supplier Is Nothing Then
            MessageBox.Show("اختار المورد المقابل لموزع أوميت ده عندك.", Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        Dim lines As New List(Of PlatformReceiptLine)()
        Dim problems As New List(Of String)()
        For Each row As DataGridViewRow In gridLines.Rows
            Dim state As LineState = TryCast(row.Tag, LineState)
            Dim aumetName As String = Convert.ToString(row.Cells("colAumetName").Value)
            Dim ordered As Decimal
            TryParseNumber(row.Cells("colOrdered").Value, ordered)
            Dim received As Decimal
            ' A row with a received quantity that is not a number or is negative is reported and
            ' left out of lines entirely. Because any problem stops the conversion, no receipt is
            ' ever saved with that row missing.
            If Not TryParseNumber(row.Cells("colReceived").Value, received) OrElse received < 0 Then
                problems.Add(aumetName & ": الكمية المستلمة مش رقم")
                Continue For
            End If
            Dim freeQty As Decimal
            TryParseNumber(row.Cells("colBonus").Value, freeQty)
            Dim unitPrice As Decimal
            TryParseNumber(row.Cells("colPrice").Value, unitPrice)
            Dim expiryText As String = NormalizeExpiry(row.Cells("colExpiry").Value)
            ' The product, expiry and price checks apply only to rows with a received or bonus
            ' quantity above zero. Zero rows pass with whatever those cells hold.
            If received > 0 OrElse freeQty > 0 Then
                If state Is Nothing OrElse state.Product Is Nothing Then problems.Add(aumetName & ": اختار الصنف عندنا")
                If expiryText = "" Then problems.Add(aumetName & ": اكتب الصلاحية (مثلاً 03/2027)")
                If unitPrice <= 0 Then problems.Add(aumetName & ": سعر الشراء")
            End If
            ' Every line with a valid received quantity is recorded, including zero-quantity and
            ' removed lines, so shortfalls and their reasons reach the receipt. Only
            ' receivedLines go to the invoice.
            lines.Add(New PlatformReceiptLine() With {
                .ProductId = If(state?.Product Is Nothing, 0, state.Product.Id),
                .ProductCode = If(state?.Product Is Nothing, "", state.Product.Code),
                .ProductName = If(state?.Product Is Nothing, "", state.Product.Name),
                .Barcode = If(state?.Product Is Nothing, "", state.Product.Barcode),
                .PlatformItemName = aumetName,
                .OrderedQty = ordered, .ReceivedQty = received, .BonusQty = freeQty,
                .UnitPrice = unitPrice, .Expiry = expiryText,
                .BatchNo = Convert.ToString(row.Cells("colBatch").Value).Trim(),
                .Reason = Convert.ToString(row.Cells("colReason").Value)})
        Next
        ' The supplier link is saved, silently, before the problem check, so the mapping persists
        ' even when the conversion stops below.
        SaveSupplierLink(False)

        If problems.Count > 0 Then
            ' Only the first 12 problems are listed. The user fixes those and tries again to see
            ' any others.
            MessageBox.Show("كمّل البيانات دي الأول:" & vbCrLf & String.Join(vbCrLf, problems.Take(12)), Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        Dim receivedLines = lines.Where(Function(l) l.ReceivedQty > 0 OrElse l.BonusQty > 0).ToList()
        If receivedLines.Count = 0 Then
            MessageBox.Show("مفيش ولا صنف اتاستلم.", Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        ' Counts every recorded line whose received quantity is below the ordered one, including
        ' removed lines, which always count as short.
        Dim shortCount As Integer = lines.Where(Function(l) l.ReceivedQty < l.OrderedQty).Count()
        Dim question As String = String.Format("هتتفتح فاتورة شراء على ""{0}"" فيها {1} صنف.", supplier.Name, receivedLines.Count)
        If shortCount > 0 Then question &= vbCrLf & String.Format("{0} صنف وصل أقل من المطلوب (هيفضلوا ناقص في المتابعة).", shortCount)
        ' Warns the user when another purchase entry screen is already active, because the new
        ' invoice opens in a fresh purchase entry.
        If PurchaseEntryManager.GetActivePurchaseEntry() IsNot Nothing Then
            question &= vbCrLf & vbCrLf & "تنبيه: فيه شاشة فاتورة شراء مفتوحة، وهتتفتح على فاتورة جديدة. احفظ أي فاتورة شغال عليها الأول."
        End If
        question &= vbCrLf & vbCrLf & "راجع الفاتورة واحفظها من شاشة فاتورة الشراء. متابعة؟"
        If MessageBox.Show(question, Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return

        Try
            ' The receipt is saved before the invoice is opened. If opening the invoice throws,
            ' the error is shown, but the receipt is already recorded and the order row is not
            ' updated.
            CodnaPlatformReceiving.SaveReceipt("aumet", currentOrder.OrderId.ToString(Globalization.CultureInfo.InvariantCulture),
                supplier.Id, "اتحول لفاتورة شراء", lines)
            CodnaPlatformReceiving.OpenPurchaseInvoice(supplier, receivedLines)
            lblStatus.Text = "بعد ما تحفظ فاتورة الشراء: دوس ""أوردرات أوميت (Received Order)"" وأكّد الاستلام في أوميت."
            lblStatus.ForeColor = Color.DarkOrange
            ' Reloads the receipts so that reselecting this order shows the "already received"
            ' warning in ShowOrderAsync.
            receipts = CodnaPlatformReceiving.LoadReceipts("aumet")
            ' Updates only the current order row's text and color, with no need to refetch the
            ' order list.
            If gridOrders.CurrentRow IsNot Nothing Then
                gridOrders.CurrentRow.Cells("colReceipt").Value = "اتحول لفاتورة شراء · " & Date.Now.ToString("dd/MM HH:mm", Globalization.CultureInfo.InvariantCulture)
                gridOrders.CurrentRow.DefaultCellStyle.BackColor = Color.FromArgb(234, 222, 247)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the platform page in the item and price form, opened on the tab named by key, and puts
    ''' hint in the status line. The form is docked into the main menu window when that window
    ''' exists and no modal form is open. Otherwise it is shown as a separate window.
    ''' </summary>
    Private Sub OpenAumetPage(key As String, hint As String)
        Try
            Dim newItemsForm As frmNewItemsAndPrices = My.Forms.frmNewItemsAndPrices
            Dim mdiParent As frmMainMenu = Application.OpenForms.OfType(Of frmMainMenu)().FirstOrDefault()
            Dim anyModal As Boolean = Application.OpenForms.Cast(Of Form)().Any(Function(f) f.Modal)
            If mdiParent IsNot Nothing AndAlso Not anyModal Then
                DockingHelper.ShowDockContent(newItemsForm, mdiParent.DockPanel1, WeifenLuo.WinFormsUI.Docking.DockState.Document)
            Else
                newItemsForm.Show()
            End If
            newItemsForm.ShowAumetTab(key)
            lblStatus.Text = hint
        Catch ex As Exception
            MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Async Sub OnShownAsync()
        Try
            ' Gives the orders grid 40% of the split's height; for example, a height of 700 gives
            ' 280. An out-of-range distance throws, and the exception is ignored.
            split.SplitterDistance = CInt(split.Height * 0.4)
        Catch
        End Try
        Await LoadOrdersAsync()
    End Sub

    ''' <summary>
    ''' Returns True straight away when a token is already held. Otherwise it reloads the settings,
    ''' requires both a mobile number and a password, and logs in. Each failure path writes the
    ''' reason to the status label and returns False without throwing.
    ''' </summary>
    Private Async Function EnsureLoginAsync() As Task(Of Boolean)
        If token <> "" Then Return True
        settings = AumetOnlineOrderService.LoadSettings()
        If String.IsNullOrWhiteSpace(settings.Mobile) OrElse String.IsNullOrWhiteSpace(settings.Password) Then
            lblStatus.Text = "اكتب موبايل وباسورد أوميت في إعدادات أوميت في البرنامج."
            Return False
        End If
        Try
            token = Await AumetOnlineOrderService.LoginAsync(settings)
            Return True
        Catch exLogin As Exception
            lblStatus.Text = "تعذر الدخول لأوميت: " & exLogin.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Loads the local suppliers and receipts first and stops if that fails, before any remote call
    ''' is made. The orders grid is cleared only after the remote fetch succeeds, so a failed
    ''' refresh keeps the previous list on screen.
    ''' </summary>
    Private Async Function LoadOrdersAsync() As Task
        lblStatus.Text = "جاري تحميل أوردرات أوميت…"
        Try
            suppliers = CodnaPlatformReceiving.LoadSuppliers()
            cboSupplier.Items.Clear()
            cboSupplier.Items.AddRange(suppliers.Cast(Of Object)().ToArray())
            receipts = CodnaPlatformReceiving.LoadReceipts("aumet")
        Catch exSupplier As Exception
            lblStatus.Text = "تعذر تحميل الموردين: " & exSupplier.Message
            Return
        End Try
        If Not Await EnsureLoginAsync() Then Return
        Try
            Dim data = Await AumetOnlineOrderService.GetPharmacyOrdersAsync(settings, token)
            gridOrders.Rows.Clear()
            For Each order In data
                Dim orderKey As String = order.OrderId.ToString(Globalization.CultureInfo.InvariantCulture)
                Dim receipt As PlatformReceiptInfo = Nothing
                Dim receiptText As String = ""
                ' Orders with a saved receipt show its status and time, and get a different row
                ' color.
                If receipts.TryGetValue(orderKey, receipt) Then
                    receiptText = receipt.Status & " · " & receipt.CreatedAt.ToString("dd/MM HH:mm", Globalization.CultureInfo.InvariantCulture)
                End If
                Dim statusText As String = order.StatusText
                Try
                    ' When the raw order has "status.name", that text replaces StatusText. Raw
                    ' JSON that does not parse keeps StatusText.
                    Dim r As JToken = JToken.Parse(order.RawJson)
                    Dim s As String = JText(r, "status.name")
                    If s <> "" Then statusText = s
                Catch
                End Try
                Dim row As Integer = gridOrders.Rows.Add(order.OrderId, order.CreatedAtText, order.SellerName, order.WarehouseName,
                    statusText, order.TotalAmount.ToString("N2", Globalization.CultureInfo.InvariantCulture), receiptText)
                ' The summary object is kept in the row's Tag. ShowOrderAsync reads it from there
                ' and compares it by reference.
                gridOrders.Rows(row).Tag = order
                If receiptText <> "" Then gridOrders.Rows(row).DefaultCellStyle.BackColor = Color.FromArgb(234, 222, 247)
            Next
            lblStatus.Text = String.Format("{0} أوردر من أوميت. اختار أوردر عشان تستلمه.", data.Count)
        Catch ex1 As Exception
            token = ""
            lblStatus.Text = "تعذر تحميل أوردرات أوميت: " & ex1.Message
        End Try
    End Function

    Private Async Function ShowOrderAsync() As Task
        If loadingDetails OrElse gridOrders.CurrentRow Is Nothing Then Return
        Dim order As AumetOrderSummaryInfo = TryCast(gridOrders.CurrentRow.Tag, AumetOrderSummaryInfo)
        ' Reselecting the order already shown with its details does nothing, so a repeated
        ' SelectionChanged for the same row keeps the user's edits. A selection made while a load
        ' is still awaiting is shown when that load finishes.
        If order Is Nothing OrElse (currentOrder IsNot Nothing AndAlso currentDetails IsNot Nothing AndAlso currentOrder.OrderId = order.OrderId) Then Return
        ' The current order is set and the old details and lines are cleared before the await.
        ' This way ConvertToPurchase and SaveOrderJson refuse to run while the new details load.
        loadingDetails = True
        currentOrder = order
        currentDetails = Nothing
        gridLines.Rows.Clear()
        lblStatus.Text = "جاري تحميل تفاصيل الأوردر…"
        Try
            ' Returning here still runs Finally, so loadingDetails is reset while currentDetails
            ' stays Nothing.
            If Not Await EnsureLoginAsync() Then Return
            currentDetails = Await AumetOnlineOrderService.GetPharmacyOrderDetailsInfoAsync(settings, order.OrderId, token)
            ShowSupplierFor(order, currentDetails)
            FillLines(currentDetails)
            Dim prev As PlatformReceiptInfo = Nothing
            If receipts.TryGetValue(order.OrderId.ToString(Globalization.CultureInfo.InvariantCulture), prev) Then
                lblStatus.Text = "الأوردر ده اتاستلم قبل كده (" & prev.Status & "). لو هتستلم تاني اتأكد إنك مش بتكرر الفاتورة."
                lblStatus.ForeColor = Color.Firebrick
            Else
                lblStatus.Text = "راجع الكميات واكتب الصلاحية، وبعدين ""تحويل لفاتورة شراء""."
                lblStatus.ForeColor = Color.DimGray
            End If
        Catch exT As Exception
            lblStatus.Text = "تعذر تحميل تفاصيل الأوردر: " & exT.Message
        Finally
            loadingDetails = False
            ' If the selection moved to another order while loading, a new load starts for it. The
            ' returned task is stored but not awaited.
            If gridOrders.CurrentRow IsNot Nothing AndAlso gridOrders.CurrentRow.Tag IsNot order Then
                Dim pending As Task = ShowOrderAsync()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Uses the selected item when there is one. Otherwise it looks for a supplier whose ToString
    ''' equals the typed text, ignoring case under the current culture, and returns Nothing when
    ''' neither finds a supplier.
    ''' </summary>
    Private Function SelectedSupplier() As PlatformSupplier
        Dim sup As PlatformSupplier = TryCast(cboSupplier.SelectedItem, PlatformSupplier)
        If sup Is Nothing AndAlso cboSupplier.Text.Trim() <> "" Then
            sup = suppliers.FirstOrDefault(Function(s) String.Equals(s.ToString(), cboSupplier.Text.Trim(), StringComparison.CurrentCultureIgnoreCase))
        End If
        Return sup
    End Function

    ''' <summary>
    ''' Saves the link between currentSupplierKey and the chosen supplier, storing the seller name
    ''' from the order summary. showMessage controls whether the user is told about a missing
    ''' supplier or a successful save. Save errors are always shown.
    ''' </summary>
    Private Function SaveSupplierLink(showMessage As Boolean) As Boolean
        If currentOrder Is Nothing OrElse currentSupplierKey = "" Then Return False
        Dim sup As PlatformSupplier = SelectedSupplier()
        If sup Is Nothing Then
            If showMessage Then MessageBox.Show("اختار المورد من القايمة.", Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If
        Try
            CodnaPlatformReceiving.SaveLink("aumet", currentSupplierKey, currentOrder.SellerName, sup.Id)
            cboSupplier.BackColor = Color.FromArgb(222, 244, 222)
            If showMessage Then lblStatus.Text = String.Format("اتحفظ: ""{0}"" على أوميت = ""{1}"" عندك.", currentOrder.SellerName, sup.Name)
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' After the product-links dialog closes, the lines are rebuilt from the stored details so new
    ''' mappings take effect. This also throws away any quantities, prices, expiries or reasons
    ''' typed into the grid.
    ''' </summary>
    Private Sub OpenProductLinks()
        Using dlg As New frmAumetProductLinks()
            dlg.ShowDialog(Me)
        End Using
        If currentDetails IsNot Nothing Then
            gridLines.Rows.Clear()
            FillLines(currentDetails)
        End If
    End Sub

    ''' <summary>
    ''' After the supplier-links dialog closes, the supplier matching is run again so any link
    ''' changed there is reflected in the combo and its color.
    ''' </summary>
    Private Sub OpenLinks()
        Using dlg As New frmSupplierPlatformLinks()
            dlg.ShowDialog(Me)
        End Using
        If currentOrder IsNot Nothing AndAlso currentDetails IsNot Nothing Then
            ShowSupplierFor(currentOrder, currentDetails)
        End If
    End Sub

    ''' <summary>
    ''' Writes the order's summary and details JSON to one UTF-8 file, named with the order id,
    ''' under the keys "summary" and "details".
    ''' </summary>
    Private Sub SaveOrderJson()
        If currentOrder Is Nothing OrElse currentDetails Is Nothing Then
            MessageBox.Show("اختار أوردر الأول.", Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        Using dlg As New SaveFileDialog()
            dlg.Filter = "JSON (*.json)|*.json"
            dlg.FileName = "aumet-order-" & currentOrder.OrderId.ToString(Globalization.CultureInfo.InvariantCulture) & ".json"
            If dlg.ShowDialog(Me) <> DialogResult.OK Then Return
            Dim bundle As New JObject() From {
                {"summary", ParseOrText(currentOrder.RawJson)},
                {"details", ParseOrText(currentDetails.RawJson)}}
            IO.File.WriteAllText(dlg.FileName, bundle.ToString(), System.Text.Encoding.UTF8)
            MessageBox.Show("اتحفظ في:" & vbCrLf & dlg.FileName, Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Using
    End Sub

    ''' <summary>
    ''' Text that fails to parse as JSON, including Nothing and empty text, is stored as a JSON
    ''' string value, so the bundle can always be written.
    ''' </summary>
    Private Shared Function ParseOrText(text As String) As JToken
        Try
            Return JToken.Parse(If(text, ""))
        Catch
            Return New JValue(If(text, ""))
        End Try
    End Function

End Class
