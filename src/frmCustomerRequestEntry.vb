' A Windows Forms dialog for entering or editing one customer's request for an item, and for
' saving several items under one order number. Prefill or LoadForEdit fills the fields. Customer
' and product lookups then resolve codes against the database, and RefreshPriceInfo rebuilds the
' unit list and the price shown. TrySave validates the input, links the customer to a registered
' record where it can, and asks about an open duplicate request before it calls the save helper.
' After a successful save it records an optional deposit. The fields _requestId, _orderNo and
' _savedCount carry state across Save and Next rounds, and the flags _fillingUnits and _filling
' stop event handlers from reacting to changes the code makes itself.
Imports System.Data.SqlClient

Public Class frmCustomerRequestEntry

    ''' <summary>
    ''' CheckDuplicateOpenRequest can switch this to an existing request, TrySave overwrites it with
    ''' the id the helper returns, and Save and Next resets it to 0 for the next item.
    ''' </summary>
    Private _requestId As Integer          ' 0 = جديد | أكبر من صفر = تعديل
    ''' <summary>
    ''' Nothing means the request is stored by product name only. That turns off unit and price
    ''' display and changes how duplicates are matched.
    ''' </summary>
    Private _productId As Integer?
    Private _warehouseId As Integer?
    ''' <summary>
    ''' Set from the OrderNo column in LoadForEdit, falling back to the request id, or from the
    ''' first saved id in Save and Next. It is passed into every save so the items group together.
    ''' </summary>
    Private _orderNo As Integer?           ' رقم الأوردر لما بنحفظ أكتر من صنف
    ''' <summary>
    ''' Incremented once per successful TrySave. FormClosing reads it to decide the dialog result.
    ''' </summary>
    Private _savedCount As Integer         ' عدد الأصناف اللي اتحفظت في الجلسة
    Public Property CurrentUserId As String = ""
    Public Property Source As String = "شاشة طلبات العملاء"

    ' وحدة العرض — زي شاشة العملاء (صنف كبير / صغير…) من بطاقة الصنف
    Private _unitInfo As ProductUnitHelper.ProductUnitInfo
    ''' <summary>
    ''' SellingPrice from the product card. CurrentUnitPrice treats it as the "Large" unit price
    ''' when converting to the selected level.
    ''' </summary>
    Private _largePrice As Decimal?
    ''' <summary>
    ''' True while RefreshPriceInfo rebuilds cmbUnit, so the SelectedIndexChanged handler does
    ''' nothing during the refill.
    ''' </summary>
    Private _fillingUnits As Boolean

    ''' <summary>
    ''' Returns _requestId as it stands, so after Save and Next it reads 0 until the next item is
    ''' saved.
    ''' </summary>
    Public ReadOnly Property SavedRequestId As Integer
        Get
            Return _requestId
        End Get
    End Property

    ''' <summary>
    ''' تجهيز الفورم ببيانات الشاشة الأصلية قبل العرض.
    ''' </summary>
    Public Sub Prefill(customerCode As String, customerName As String, phone As String,
                       productId As Integer?, productCode As String, productName As String,
                       baseQty As Decimal, warehouseId As Integer?)
        ' If(x, "") turns a Nothing argument into an empty string before Trim, so callers may pass
        ' Nothing for any text.
        txtCustomerCode.Text = If(customerCode, "").Trim()
        txtCustomerName.Text = If(customerName, "").Trim()
        txtPhone.Text = If(phone, "").Trim()
        _productId = productId
        txtProductCode.Text = If(productCode, "").Trim()
        txtProductName.Text = If(productName, "").Trim()
        _warehouseId = warehouseId
        ' The customer is looked up only when a code came in without a name, so a name the caller
        ' passed is never replaced.
        If txtCustomerName.Text = "" AndAlso txtCustomerCode.Text <> "" Then
            LoadCustomer()
        End If
        ' Passing the base quantity lets RefreshPriceInfo pick a unit level that divides it and
        ' show the quantity in that unit.
        RefreshPriceInfo(baseQty:=baseQty)
    End Sub

    ''' <summary>
    ''' تحميل طلب موجود للتعديل (لطلبات قبل التسليم/الإلغاء).
    ''' </summary>
    Public Sub LoadForEdit(requestId As Integer)
        ' These defaults are overwritten when the row is read. A level of 0 leaves the unit choice
        ' to RefreshPriceInfo.
        Dim savedQty = 1D
        Dim savedLevel = 0
        Using cn As New SqlConnection(cs)
            cn.Open()
            CustomerRequestHelper.EnsureCustomerRequestSchema(cn, Nothing)
            Using cmd As New SqlCommand("
SELECT r.CustomerCode, r.CustomerName, r.Phone, r.ProductID, RTRIM(ISNULL(p.ProductCode,N'')) AS ProductCode, r.ProductName,
       r.RequestedBaseQty, r.WarehouseID, r.Notes, r.Status, r.OrderNo, ISNULL(r.RequestUnitLevel, 0) AS UnitLevel
FROM dbo.CustomerRequest r LEFT JOIN dbo.Product p ON p.PID = r.ProductID WHERE r.ID=@ID", cn)
                cmd.Parameters.AddWithValue("@ID", requestId)
                Using rd = cmd.ExecuteReader()
                    If Not rd.Read() Then Throw New InvalidOperationException("الطلب غير موجود.")
                    ' Editing is refused for statuses above RequestNotified. The exception leaves
                    ' the Using blocks, so the connection is disposed before it reaches the
                    ' caller.
                    If Convert.ToInt32(rd("Status")) > CustomerRequestHelper.RequestNotified Then Throw New InvalidOperationException("لا يمكن تعديل طلب تم تسليمه أو إلغاؤه.")
                    _requestId = requestId
                    lblTitle.Text = "تعديل الطلب " & CustomerRequestHelper.FormatRequestNo(requestId)
                    txtCustomerCode.Text = Convert.ToString(rd("CustomerCode"))
                    txtCustomerName.Text = Convert.ToString(rd("CustomerName"))
                    txtPhone.Text = Convert.ToString(rd("Phone"))
                    ' The typed CType(Nothing, Integer?) makes If return a nullable. A bare
                    ' Nothing would give the expression type Integer, and a null ProductID would
                    ' become 0.
                    _productId = If(rd("ProductID") Is DBNull.Value, CType(Nothing, Integer?), CType(Convert.ToInt32(rd("ProductID")), Integer?))
                    txtProductCode.Text = Convert.ToString(rd("ProductCode"))
                    txtProductName.Text = Convert.ToString(rd("ProductName"))
                    savedQty = Convert.ToDecimal(rd("RequestedBaseQty"))
                    savedLevel = Convert.ToInt32(rd("UnitLevel"))
                    _warehouseId = If(rd("WarehouseID") Is DBNull.Value, CType(Nothing, Integer?), CType(Convert.ToInt32(rd("WarehouseID")), Integer?))
                    txtNotes.Text = Convert.ToString(rd("Notes"))
                    ' A request without OrderNo acts as its own order, so _orderNo always has a
                    ' value once the row is read.
                    _orderNo = If(rd("OrderNo") Is DBNull.Value, CType(requestId, Integer?), CType(Convert.ToInt32(rd("OrderNo")), Integer?))
                End Using
            End Using
        End Using
        ' Runs after the reader and connection are closed. It rebuilds the units with the saved
        ' level and divides the saved base quantity by that level's factor to show it.
        RefreshPriceInfo(savedLevel, savedQty)

        ' العربون بيتصرف في مكانه من زرار "عربون" — متعدلوش هنا.
        Dim held = CustomerRequestDepositHelper.GetHeldDepositsForOrder(cs, _orderNo.Value)
        Dim heldTotal = held.Sum(Function(d) d.Amount)
        If heldTotal > 0 Then
            ShowDepositTaken(heldTotal)
        Else
            ' With no deposit held, the box is disabled, so TrySave treats the deposit as 0 during
            ' an edit.
            numDeposit.Enabled = False
            lblDepositHint.Text = "العربون بيتسجل من زرار ""عربون"" في شاشة الطلبات"
        End If
    End Sub

    Private Sub LoadCustomer()
        Dim code = txtCustomerCode.Text.Trim()
        If code = "" Then Exit Sub
        Try
            Using cn As New SqlConnection(cs)
                cn.Open()
                ' RTRIM on CustomerID lets padded codes match the trimmed text, and TOP 1 takes
                ' one row if several match.
                Using cmd As New SqlCommand("SELECT TOP 1 RTRIM(ISNULL([Name],N'')), RTRIM(ISNULL(ContactNo,N'')) FROM Customer WHERE RTRIM(CustomerID)=@Code", cn)
                    cmd.Parameters.AddWithValue("@Code", code)
                    Using rd = cmd.ExecuteReader()
                        If rd.Read() Then
                            txtCustomerName.Text = rd.GetString(0)
                            ' The phone is replaced only when the customer record has one, so a
                            ' phone typed by hand survives an empty stored value.
                            If rd.GetString(1) <> "" Then txtPhone.Text = rd.GetString(1)
                            lblStatus.Text = ""
                        Else
                            lblStatus.Text = "كود العميل غير موجود — اكتب الاسم والموبايل يدويًا."
                        End If
                    End Using
                End Using
            End Using
        Catch ex As Exception
            ' Database errors are shown in the status label rather than raised.
            lblStatus.Text = ex.Message
        End Try
    End Sub

    Private Sub LoadProductByCode()
        Dim code = txtProductCode.Text.Trim()
        ' An empty code unlinks the product, and RefreshPriceInfo then shows the form in name-only
        ' mode.
        If code = "" Then
            _productId = Nothing
            RefreshPriceInfo()
            Exit Sub
        End If
        Try
            Using cn As New SqlConnection(cs)
                cn.Open()
                ' Matches product code, the Barcode column or the helper's barcode condition,
                ' limited by the helper's usability condition. The typed code only reaches SQL as
                ' the @Code parameter.
                Using cmd As New SqlCommand("SELECT TOP 1 PID, RTRIM(ISNULL(ProductName,N'')) FROM Product WHERE (RTRIM(ProductCode)=@Code OR RTRIM(ISNULL(Barcode,N''))=@Code OR " & ProductBarcodeHelper.ProductBarcodeEqualsSql("Product", "@Code") & ") AND " & ProductDealingHelper.ProductUsableSql("") & "", cn)
                    cmd.Parameters.AddWithValue("@Code", code)
                    Using rd = cmd.ExecuteReader()
                        If rd.Read() Then
                            _productId = rd.GetInt32(0)
                            txtProductName.Text = rd.GetString(1)
                            lblStatus.Text = ""
                        Else
                            ' When nothing is found the product becomes name-only, and whatever
                            ' name is already typed stays.
                            _productId = Nothing
                            lblStatus.Text = "الصنف مش موجود في الكارت — اكتب اسمه وهيتسجل كطلب بالاسم."
                        End If
                    End Using
                End Using
            End Using
        Catch ex As Exception
            lblStatus.Text = ex.Message
        End Try
        ' Runs after both success and failure so the unit list and price always match the current
        ' _productId.
        RefreshPriceInfo()
    End Sub

    ''' <summary>
    ''' يحمّل وحدات الصنف (زي شاشة العملاء) ويختار الوحدة + السعر.
    ''' </summary>
    Private Sub RefreshPriceInfo(Optional preferredLevel As Integer = 0, Optional baseQty As Decimal = 0D)
        ' Clears the unit info and price first, so a failed load leaves no values from the
        ' previous product.
        _unitInfo = Nothing
        _largePrice = Nothing
        _fillingUnits = True
        Try
            ' The DataSource is cleared before Items.Clear because WinForms does not allow
            ' clearing Items on a bound ComboBox.
            cmbUnit.DataSource = Nothing
            cmbUnit.Items.Clear()

            If _productId.HasValue Then
                Try
                    ' Any failure while loading units, price or the table lands in the inner
                    ' Catch. That sets _unitInfo to Nothing, which disables the combo and makes
                    ' CurrentFactor return 1.
                    _unitInfo = ProductUnitHelper.LoadProductUnitInfo(_productId.Value)
                    Using cn As New SqlConnection(cs)
                        cn.Open()
                        Using cmd As New SqlCommand("SELECT SellingPrice FROM dbo.Product WHERE PID=@ID", cn)
                            cmd.Parameters.AddWithValue("@ID", _productId.Value)
                            Dim v = cmd.ExecuteScalar()
                            If v IsNot Nothing AndAlso v IsNot DBNull.Value Then _largePrice = Convert.ToDecimal(v)
                        End Using
                    End Using

                    Dim dt = ProductUnitHelper.GetUnitsDataTable(_unitInfo)
                    cmbUnit.DisplayMember = "DisplayName"
                    cmbUnit.ValueMember = "UnitLevel"
                    cmbUnit.DataSource = dt

                    ' مستوى الوحدة — لو مش محدد ناخده من الكمية أو من وحدة البيع الافتراضية
                    Dim lvl = preferredLevel
                    ' The level is chosen in this order: the caller's level, then one derived from
                    ' the base quantity, then the default sales unit. If the choice is not in the
                    ' table, the first row is used.
                    If lvl <= 0 AndAlso baseQty > 0 Then lvl = ChooseLevelForBaseQty(baseQty)
                    If lvl <= 0 Then lvl = ProductUnitHelper.LevelStringToInt(_unitInfo.DefaultSalesUnit)
                    If dt.Select("UnitLevel = " & lvl.ToString()).Length = 0 AndAlso dt.Rows.Count > 0 Then lvl = CInt(dt.Rows(0)("UnitLevel"))
                    If dt.Rows.Count > 0 Then cmbUnit.SelectedValue = lvl

                    If baseQty > 0 Then
                        ' The shown quantity is the base quantity divided by the unit factor,
                        ' rounded to 2 places. For example, 24 with a factor of 12 shows 2.
                        Dim disp = Math.Round(baseQty / CurrentFactor(), 2)
                        ' Clamping to the control's Minimum and Maximum avoids the exception
                        ' NumericUpDown raises for out-of-range values.
                        numQty.Value = Math.Min(numQty.Maximum, Math.Max(numQty.Minimum, disp))
                    End If
                Catch
                    _unitInfo = Nothing
                End Try
            ElseIf baseQty > 0 Then
                ' Without a product there are no units, so the base quantity is shown unchanged.
                numQty.Value = Math.Min(numQty.Maximum, Math.Max(numQty.Minimum, Math.Round(baseQty, 2)))
            End If

            ' Picking a unit is only allowed when units loaded and there is more than one to
            ' choose from.
            cmbUnit.Enabled = (_unitInfo IsNot Nothing AndAlso cmbUnit.Items.Count > 1)
        Finally
            ' Clearing the flag in Finally keeps the combo's handler working even if an exception
            ' escapes the refill.
            _fillingUnits = False
        End Try
        ' Called once after the fill because the combo's change event was suppressed during it.
        UpdatePriceLabel()
    End Sub

    ''' <summary>
    ''' نختار مستوى الوحدة اللي مضروبها في الكمية بيساوي كمية الطلب بالكرتونة الصغيرة.
    ''' </summary>
    Private Function ChooseLevelForBaseQty(baseQty As Decimal) As Integer
        If _unitInfo Is Nothing Then Return 0
        ' Levels 1 to 3 are tried in turn, and the first one whose factor fits into baseQty a
        ' whole number of times wins. If level 1's factor is 12, a baseQty of 24 returns 1, but 30
        ' leaves 6 over and moves on to level 2.
        For lvl = 1 To 3
            Dim f = ProductUnitHelper.GetFactorToSmall(_unitInfo, lvl)
            If f > 0 AndAlso baseQty >= f AndAlso baseQty Mod f = 0 Then Return lvl
        Next
        ' Level 3 is returned when no factor divides the quantity exactly.
        Return 3
    End Function

    Private Function SelectedUnitLevel() As Integer?
        ' Nothing here makes CurrentFactor return 1 and CurrentUnitPrice return Nothing.
        If _unitInfo Is Nothing OrElse cmbUnit.SelectedValue Is Nothing Then Return Nothing
        Dim lvl As Integer
        ' SelectedValue is parsed through a string because its boxed type depends on the bound
        ' table. Only levels 1 to 3 are accepted.
        If Integer.TryParse(Convert.ToString(cmbUnit.SelectedValue), lvl) AndAlso lvl >= 1 AndAlso lvl <= 3 Then Return lvl
        Return Nothing
    End Function

    ''' <summary>
    ''' مضروب الوحدة = عدد الكرتونات الصغيرة في الكمية.
    ''' </summary>
    Private Function CurrentFactor() As Decimal
        Dim lvl = SelectedUnitLevel()
        ' With no level, numQty is taken as the base quantity itself.
        If Not lvl.HasValue Then Return 1D
        Dim f = ProductUnitHelper.GetFactorToSmall(_unitInfo, lvl.Value)
        ' A non-positive factor is replaced by 1, so the division in RefreshPriceInfo and the
        ' multiplication in TrySave stay meaningful.
        Return If(f > 0, f, 1D)
    End Function

    ''' <summary>
    ''' سعر الوحدة من بطاقة الصنف + إضافة وحدة البيع.
    ''' </summary>
    Private Function CurrentUnitPrice() As Decimal?
        Dim lvl = SelectedUnitLevel()
        ' A price needs both a selling price on the card and a selected level.
        If Not _largePrice.HasValue OrElse Not lvl.HasValue Then Return Nothing
        Dim p As Decimal = ProductUnitHelper.ConvertPriceFromDefaultUnitByLevel(_unitInfo, _largePrice.Value, "Large", lvl.Value)
        Try
            ' The per-unit extra is added when the pricing policy returns one. Any error there is
            ' ignored, and the converted price is shown without it.
            p = p + SalesPricingPolicy.GetSaleUnitExtra(cs, _productId.Value, lvl.Value)
        Catch
        End Try
        Return Math.Round(p, 2)
    End Function

    Private Sub UpdatePriceLabel()
        ' In name-only mode the hint appears only once a name is typed.
        If Not _productId.HasValue Then
            lblQtyUnit.ForeColor = Color.DimGray
            lblQtyUnit.Text = If(txtProductName.Text.Trim() = "", "", "صنف مش متسجل في الكارت — هيتسجل بالاسم")
            Exit Sub
        End If
        Dim up = CurrentUnitPrice()
        If Not up.HasValue Then
            lblQtyUnit.ForeColor = Color.DimGray
            lblQtyUnit.Text = "الصنف مالوش سعر بيع في الكارت"
            Exit Sub
        End If
        lblQtyUnit.ForeColor = Color.DarkSlateGray
        ' The value is quantity times unit price, so 3 at 12.5 shows "القيمة 37.50". The price
        ' drops trailing zeros but the value always shows two decimals.
        lblQtyUnit.Text = "السعر " & up.Value.ToString("0.##") & vbCrLf &
                  "القيمة " & Math.Round(Me.numQty.Value * up.Value, 2).ToString("0.00")
    End Sub

    Private Sub numQty_ValueChanged(sender As Object, e As EventArgs) Handles numQty.ValueChanged
        UpdatePriceLabel()
    End Sub

    Private Sub cmbUnit_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbUnit.SelectedIndexChanged
        ' Skipped while RefreshPriceInfo is filling the combo, because that method updates the
        ' label itself at the end.
        If _fillingUnits Then Exit Sub
        UpdatePriceLabel()
    End Sub

    Private Sub txtProductName_TextChanged(sender As Object, e As EventArgs) Handles txtProductName.TextChanged
        ' Only the name-only label depends on the product name text.
        If Not _productId.HasValue Then UpdatePriceLabel()
    End Sub

    ''' <summary>
    ''' زرار "+ تسجيل عميل جديد": بيسجل العميل في جدول العملاء بكود تلقائي (زي شاشة خدمة العملاء).
    ''' </summary>
    Private Sub btnNewCustomer_Click(sender As Object, e As EventArgs) Handles btnNewCustomer.Click
        lblStatus.ForeColor = Color.Firebrick
        ' Registration goes ahead only when the helper classifies the current code as a
        ' cash-customer code. Any other code is treated as a customer who is already registered.
        If Not CashCustomerHelper.IsCashCustomerCode(txtCustomerCode.Text) Then
            lblStatus.Text = "العميل ده متسجل بالفعل (له كود). امسح الكود لو عايز تسجل عميل تاني."
            Exit Sub
        End If
        If txtCustomerName.Text.Trim() = "" Then
            lblStatus.Text = "اكتب اسم العميل الجديد الأول."
            txtCustomerName.Focus()
            Exit Sub
        End If
        If Not WhatsAppHelper.IsValidWhatsAppNumber("20", txtPhone.Text.Trim()) Then
            lblStatus.Text = "اكتب موبايل العميل الجديد صح الأول."
            txtPhone.Focus()
            Exit Sub
        End If
        If MessageBox.Show("تسجيل عميل جديد في العملاء:" & Chr(13) & Chr(10) &
                           txtCustomerName.Text.Trim() & " — " & txtPhone.Text.Trim() & Chr(13) & Chr(10) & Chr(13) & Chr(10) &
                           "تكمل؟", "عميل جديد", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
            Exit Sub
        End If
        Try
            ' Item1 to Item3 are the code, name and phone applied to the form. Item4 chooses the
            ' message: True reports a new code, False reports linking to the customer who already
            ' has this phone.
            Dim res = CustomerRequestHelper.RegisterQuickCustomer(cs, txtCustomerName.Text.Trim(), txtPhone.Text.Trim(), CurrentUserId, "", False, "")
            ApplyCustomer(res.Item1, res.Item2, res.Item3)
            lblStatus.ForeColor = Color.SeaGreen
            If res.Item4 Then
                lblStatus.Text = "اتسجل العميل بكود " & res.Item1 & "."
            Else
                lblStatus.Text = "الموبايل ده متسجل للعميل " & res.Item2 & " (كود " & res.Item1 & ")، فاتربط بيه."
            End If
            txtProductCode.Focus()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "عميل جديد", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' بيتنادي من شاشة بحث الأصناف بعد اختيار الصنف.
    ''' </summary>
    Public Sub SetSelectedLookupProduct(productCode As String, productName As String, barcode As String)
        ' Falls back to the barcode when the lookup returns no product code.
        Dim code = If(productCode, "").Trim()
        If code = "" Then code = If(barcode, "").Trim()
        txtProductCode.Text = code
        ' Reloading by code takes the name and id from the product card, which replaces whatever
        ' name was on the form.
        LoadProductByCode()
    End Sub

    Private Sub btnProductPicker_Click(sender As Object, e As EventArgs) Handles btnProductPicker.Click
        ' The warehouse from Prefill or LoadForEdit is handed to the lookup as its filter before
        ' it opens modally over this form.
        frmProductAuditLookup.SetWarehouseFilterContext(_warehouseId, "")
        frmProductAuditLookup.ResetLookup(False)
        frmProductAuditLookup.Tag = Me
        frmProductAuditLookup.ShowDialog(Me)
    End Sub

    ''' <summary>
    ''' Enter على كود العميل: كود معروف بيتحمل من الداتا بيز، غير كده بيفتح البحث. F2 بيفتح البحث.
    ''' </summary>
    Private Sub txtCustomerCode_KeyDown(sender As Object, e As KeyEventArgs) Handles txtCustomerCode.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' SuppressKeyPress stops Enter from reaching the TextBox as a keystroke.
            e.SuppressKeyPress = True
            ' An unknown, non-empty code opens the lookup seeded with that text. Focus moves to
            ' the product code either way.
            If Not TryLoadCustomerByCode(txtCustomerCode.Text.Trim()) AndAlso txtCustomerCode.Text.Trim() <> "" Then
                OpenCustomerLookup(txtCustomerCode.Text.Trim())
            End If
            txtProductCode.Focus()
        ElseIf e.KeyCode = Keys.F2 Then
            e.SuppressKeyPress = True
            OpenCustomerLookup("")
        End If
    End Sub
    Private Sub txtCustomerCode_Leave(sender As Object, e As EventArgs) Handles txtCustomerCode.Leave
        ' Uses LoadCustomer, which, unlike TryLoadCustomerByCode, does not exclude cash-customer
        ' codes and reports a missing code in the status label.
        If txtCustomerName.Text.Trim() = "" Then LoadCustomer()
    End Sub

    ''' <summary>
    ''' لما الكود يتغير في الكتابة: لو دخل لعميل متسجل تتملى البيانات لوحدها،
    ''' غير كده نسيب البيانات زي ما هي.
    ''' </summary>
    Private _filling As Boolean

    Private Sub txtCustomerCode_TextChanged(sender As Object, e As EventArgs) Handles txtCustomerCode.TextChanged
        ' ApplyCustomer sets _filling, so writing the code there does not start another lookup
        ' from this handler.
        If _filling Then Exit Sub
        ' Runs on every keystroke. A partial code simply finds nothing and leaves the name and
        ' phone untouched.
        TryLoadCustomerByCode(txtCustomerCode.Text.Trim())
    End Sub

    ''' <summary>
    ''' يحمّل عميل متسجل بكود معين ويتملى الاسم والموبايل. بيرجع True لو لاقى العميل.
    ''' </summary>
    Private Function TryLoadCustomerByCode(code As String) As Boolean
        If code = "" Then Return False
        ' FindRegisteredCustomer skips cash-customer codes, so typing one of them never fills the
        ' name or phone.
        Dim res = FindRegisteredCustomer("RTRIM(CustomerID)=@V", code)
        If res Is Nothing Then Return False
        ApplyCustomer(res.Item1, res.Item2, res.Item3)
        lblStatus.Text = ""
        Return True
    End Function

    ''' <summary>
    ''' يتأكد من إزالة التكرار: كود/اسم/موبايل العميل.
    ''' بيرجع False لو المستخدم اختار يرجع يعدّل بنفسه.
    ''' </summary>
    Private Function ResolveCustomerDuplicates() As Boolean
        ' 1) كود العميل اتكتب: لازم يكون عميل متسجل بالكود ده.
        If txtCustomerCode.Text.Trim() <> "" Then
            ' A typed code must belong to a registered customer. Otherwise the save stops so the
            ' user can clear the code or pick one.
            Dim c = FindRegisteredCustomer("RTRIM(CustomerID)=@V", txtCustomerCode.Text.Trim())
            If c Is Nothing Then
                MessageBox.Show("كود العميل """ & txtCustomerCode.Text.Trim() & """ مش موجود. امسح الكود أو اختار العميل من البحث.", "طلب صنف لعميل", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If
            ' A typed phone is kept over the stored one. Only a blank phone takes the customer's
            ' saved number.
            ApplyCustomer(c.Item1, c.Item2, If(txtPhone.Text.Trim() <> "", txtPhone.Text.Trim(), c.Item3))
            Return True
        End If

        ' 2) مفيش كود — نلاقي العميل لو متسجل بالاسم أو الموبايل.
        Dim phoneDigits = PhoneKey(txtPhone.Text)

        ' موبايل مكرر لعميل متسجل ⇐ نربط بالعميل الصحيح تلقائيًا.
        If phoneDigits.Length >= 8 Then
            ' Both sides are compared on their last 10 characters. The SQL strips spaces, '-', '+'
            ' and '(' from the stored phone, and PhoneKey keeps only digits from the typed one, so
            ' "012 3456 7890" matches a stored "01234567890".
            Dim p = FindRegisteredCustomer(String.Format(PhoneDigitsSql, "ContactNo") & " = @V", phoneDigits)
            If p IsNot Nothing Then
                ApplyCustomer(p.Item1, p.Item2, txtPhone.Text.Trim())
                MessageBox.Show("الموبايل ده متسجل للعميل """ & p.Item2 & """ (كود " & p.Item1 & ")، فالطلب اتربط بيه.", "عميل متسجل", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return True
            End If
        End If

        ' اسم عميل متسجل ⇐ نسأل: نفس العميل ولا عميل تاني بنفس الاسم؟
        Dim byName = FindRegisteredCustomer("RTRIM([Name]) = @V", txtCustomerName.Text.Trim())
        ' Checked only when neither the code nor the phone found a customer. It compares the
        ' trimmed name exactly.
        If byName IsNot Nothing Then
            Dim ans = MessageBox.Show("فيه عميل متسجل بنفس الاسم:" & Chr(13) & Chr(10) &
                      byName.Item2 & " — كود " & byName.Item1 & " — موبايل " & byName.Item3 & Chr(13) & Chr(10) & Chr(13) & Chr(10) &
                      "هو نفس العميل؟" & Chr(13) & Chr(10) & "نعم: اربط الطلب بيه   لا: عميل تاني بنفس الاسم",
                      "اسم مكرر", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
            ' Cancel stops the save. No means a different customer with the same name, so the
            ' checks continue.
            If ans = DialogResult.Cancel Then Return False
            If ans = DialogResult.Yes Then
                ApplyCustomer(byName.Item1, byName.Item2, If(txtPhone.Text.Trim() <> "", txtPhone.Text.Trim(), byName.Item3))
                Return True
            End If
        End If

        ' موبايل اتكتب في طلبات قبل كده باسم تاني ⇐ نسأل نستخدم نفس الاسم؟
        If phoneDigits.Length >= 8 Then
            ' This check only offers a suggestion, so any database error is swallowed and saving
            ' continues.
            Try
                Using cn As New SqlConnection(cs)
                    cn.Open()
                    ' Finds the newest other request saved without a customer code under the same
                    ' phone digits. ID <> @ID keeps the request being edited out of the search.
                    Using cmd As New SqlCommand("SELECT TOP 1 CustomerName FROM dbo.CustomerRequest WHERE ISNULL(CustomerCode,N'')=N'' AND " & String.Format(PhoneDigitsSql, "Phone") & " = @V AND ID <> @ID ORDER BY ID DESC", cn)
                        cmd.Parameters.AddWithValue("@V", phoneDigits)
                        cmd.Parameters.AddWithValue("@ID", _requestId)
                        ' Convert.ToString turns a missing row (Nothing) or DBNull into "", which
                        ' skips the prompt.
                        Dim prevName = Convert.ToString(cmd.ExecuteScalar()).Trim()
                        ' The comparison ignores case under the current culture, so only a really
                        ' different name triggers the question.
                        If prevName <> "" AndAlso Not String.Equals(prevName, txtCustomerName.Text.Trim(), StringComparison.CurrentCultureIgnoreCase) Then
                            If MessageBox.Show("الموبايل ده متسجل في طلبات قبل كده باسم """ & prevName & """." & vbCrLf & "نستخدم نفس الاسم؟", "عميل مكرر", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then txtCustomerName.Text = prevName
                        End If
                    End Using
                End Using
            Catch
            End Try
        End If
        ' Returning True lets TrySave continue, possibly with a name or phone changed above.
        Return True
    End Function

    ''' <summary>
    ''' يحمّل بيانات عميل متسجل (بكود) ويثبّتها في الفورم.
    ''' </summary>
    Private Sub ApplyCustomer(code As String, name As String, phone As String)
        _filling = True
        Try
            txtCustomerCode.Text = code
            txtCustomerName.Text = name
            ' An empty phone leaves the current phone text as it is.
            If phone <> "" Then txtPhone.Text = phone
        Finally
            _filling = False
        End Try
    End Sub

    ''' <summary>
    ''' يبحث عن عميل متسجل (له كود) حسب شرط معيّن ويرجع (كود، اسم، موبايل) أو Nothing.
    ''' </summary>
    Private Function FindRegisteredCustomer(whereSql As String, value As String) As Tuple(Of String, String, String)
        Try
            Using cn As New SqlConnection(cs)
                cn.Open()
                ' Cash-customer codes from the helper's SQL list are always excluded, and ORDER BY
                ' ID returns the oldest match. The value goes in as @V, so the whereSql fragment
                ' is the only text joined into the query.
                Using cmd As New SqlCommand("SELECT TOP 1 RTRIM(CustomerID), RTRIM(ISNULL([Name],N'')), RTRIM(ISNULL(ContactNo,N'')) FROM Customer WHERE RTRIM(CustomerID) NOT IN (" & CashCustomerHelper.CashCustomerCodesSqlList() & ") AND " & whereSql & " ORDER BY ID", cn)
                    cmd.Parameters.AddWithValue("@V", value)
                    Using rd = cmd.ExecuteReader()
                        If rd.Read() Then Return Tuple.Create(rd.GetString(0), rd.GetString(1), rd.GetString(2))
                    End Using
                End Using
            End Using
        Catch
        End Try
        ' Reached when no row matches or any error occurs, so callers cannot tell the two apart.
        Return Nothing
    End Function

    ''' <summary>
    ''' آخر 10 أرقام بس — علشان الموبايل يتطابق حتى لو متكتب بمسافات أو شرط أو كود دولة.
    ''' </summary>
    Private Const PhoneDigitsSql As String =
        "RIGHT(REPLACE(REPLACE(REPLACE(REPLACE(ISNULL({0},N''),N' ',N''),N'-',N''),N'+',N''),N'(',N''),10)"

    Private Shared Function PhoneKey(phone As String) As String
        ' Keeps digits only, then the last 10. For example, "0 12-345 678 90" gives "01234567890",
        ' which becomes "1234567890".
        Dim d = New String((If(phone, "")).Where(Function(c) Char.IsDigit(c)).ToArray())
        Return If(d.Length > 10, d.Substring(d.Length - 10), d)
    End Function

    Private Sub OpenCustomerLookup(initialText As String)
        ' The Using block disposes the lookup dialog after it closes, whatever the result.
        Using dlg As New frmCustomerLookup()
            ' With no seed text, the search starts from the customer name typed so far.
            dlg.SetInitialSearch(If(initialText <> "", initialText, txtCustomerName.Text.Trim()))
            If dlg.ShowDialog(Me) = DialogResult.OK Then
                ApplyCustomer(dlg.SelectedCode, dlg.SelectedName, dlg.SelectedPhone)
                lblStatus.Text = ""
                txtProductCode.Focus()
            End If
        End Using
    End Sub

    Private Sub btnCustomerPicker_Click(sender As Object, e As EventArgs) Handles btnCustomerPicker.Click
        OpenCustomerLookup("")
    End Sub

    ''' <summary>
    ''' نتأكد قبل الحفظ إن الطلب مش بيتكرر لنفس العميل + الصنف.
    ''' </summary>
    Private Function CheckDuplicateOpenRequest() As Boolean
        Try
            Using cn As New SqlConnection(cs)
                cn.Open()
                CustomerRequestHelper.EnsureCustomerRequestSchema(cn, Nothing)
                ' Looks for the oldest other request with status 0, 1 or 2 for this customer and
                ' item. The customer matches by code or phone digits, and the item by ProductID
                ' or, for name-only requests, by exact name. An empty @Code or @Phone disables
                ' that branch.
                Using cmd As New SqlCommand("
SELECT TOP 1 ID, RequestedBaseQty, Status FROM dbo.CustomerRequest
WHERE Status IN (0,1,2) AND ID <> @ID
  AND ((@Code <> N'' AND RTRIM(ISNULL(CustomerCode,N'')) = @Code) OR (@Phone <> N'' AND " & String.Format(PhoneDigitsSql, "Phone") & " = @Phone))
  AND ((@ProductID IS NOT NULL AND ProductID = @ProductID) OR (@ProductID IS NULL AND ProductID IS NULL AND ProductName = @ProductName))
ORDER BY ID", cn)
                    cmd.Parameters.AddWithValue("@ID", _requestId)
                    cmd.Parameters.AddWithValue("@Code", txtCustomerCode.Text.Trim())
                    cmd.Parameters.AddWithValue("@Phone", PhoneKey(txtPhone.Text))
                    ' DBNull is passed for a name-only item so the @ProductID IS NULL branch of
                    ' the query applies.
                    cmd.Parameters.AddWithValue("@ProductID", If(_productId.HasValue, CType(_productId.Value, Object), DBNull.Value))
                    cmd.Parameters.AddWithValue("@ProductName", txtProductName.Text.Trim())
                    Using rd = cmd.ExecuteReader()
                        ' No matching request means the save may go ahead.
                        If Not rd.Read() Then Return True
                        Dim existingId = rd.GetInt32(0)
                        Dim existingQty = rd.GetDecimal(1)
                        Dim existingStatus = rd.GetInt32(2)
                        ' The reader is closed before the modal prompt so it is not left open
                        ' while waiting for the user.
                        rd.Close()
                        Dim ans = MessageBox.Show("العميل ده عنده طلب مفتوح بالفعل لنفس الصنف:" & vbCrLf &
                                                    CustomerRequestHelper.FormatRequestNo(existingId) & " — الكمية " & existingQty.ToString("0.##") &
                                                    " — " & CustomerRequestHelper.GetRequestStatusText(existingStatus) &
                                                    vbCrLf & vbCrLf & "نعم: تعديل الطلب الموجود بالكمية الجديدة   لا: رجوع",
                                                    "طلب مكرر", MessageBoxButtons.YesNo, MessageBoxIcon.Warning)
                        If ans <> DialogResult.Yes Then Return False
                        ' Yes redirects the save onto the existing request, which TrySave then
                        ' updates with the new quantity and details.
                        _requestId = existingId
                        Return True
                    End Using
                End Using
            End Using
        Catch
            ' Any error here lets the save go ahead without the duplicate check.
            Return True
        End Try
    End Function

    Private Sub txtProductCode_KeyDown(sender As Object, e As KeyEventArgs) Handles txtProductCode.KeyDown
        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            LoadProductByCode()
            numQty.Focus()
        End If
    End Sub

    Private Sub txtProductCode_Leave(sender As Object, e As EventArgs) Handles txtProductCode.Leave
        ' Only a code typed by the user reloads the product, so the loaded unit is kept otherwise.
        If Not txtProductCode.Modified Then Exit Sub
        ' Resetting Modified means leaving the field again without typing does not reload the
        ' product and reset the unit.
        txtProductCode.Modified = False
        LoadProductByCode()
    End Sub

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        ' The dialog closes with OK only when the save succeeded, so validation messages keep the
        ' form open.
        If TrySave() Then
            DialogResult = DialogResult.OK
            Close()
        End If
    End Sub

    ''' <summary>
    ''' حفظ الصنف ده وفتح فورم نضيف للصنف اللي بعده (نفس العميل دايمًا، كل صنف ملاحظاته بتاعته).
    ''' الريكوردات كلها بترتبط برقم الأوردر فتتعرض مرة واحدة كأوردر كامل.
    ''' </summary>
    Private Sub btnSaveAndNext_Click(sender As Object, e As EventArgs) Handles btnSaveAndNext.Click
        ' The first saved item fixes _orderNo. Later items are saved with it, so they appear
        ' together as one order.
        If Not TrySave() Then Exit Sub
        ' تثبيت رقم الأوردر من أول صنف اتحفظ
        If Not _orderNo.HasValue Then _orderNo = _requestId
        ' نفضّي حقول الصنف (العميل يفضل)
        _requestId = 0
        ' RefreshPriceInfo runs with no product, so the unit list and price are cleared before the
        ' item fields are emptied.
        _productId = Nothing
        RefreshPriceInfo()
        txtProductCode.Text = ""
        txtProductName.Text = ""
        numQty.Value = 1D
        txtNotes.Text = ""
        ' Shows the number the next item will get, which is one more than the items saved so far.
        lblTitle.Text = "أوردر " & CustomerRequestHelper.FormatRequestNo(_orderNo.Value) & " — صنف رقم " & (_savedCount + 1).ToString()
        lblStatus.ForeColor = Color.SeaGreen
        lblStatus.Text = "اتحفظ " & _savedCount.ToString() & " صنف. ضيف الصنف التالي أو اضغط حفظ/إلغاء."
        txtProductCode.Focus()
    End Sub

    ''' <summary>
    ''' Applies to any close, including Cancel or the window's close button after Save and Next.
    ''' </summary>
    Private Sub frmCustomerRequestEntry_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' لو اتحفظ أكتر من صنف نرجّع نتيجة نجاح عشان القايمة تتحدث
        If _savedCount > 0 AndAlso DialogResult <> DialogResult.OK Then DialogResult = DialogResult.OK
    End Sub

    ''' <summary>
    ''' The checks run in order: name, phone, item name, customer matching (which may rewrite
    ''' fields), the open-duplicate check (which may change _requestId) and the deposit check. Only
    ''' then does the save run, with the deposit taken last.
    ''' </summary>
    Private Function TrySave() As Boolean
        lblStatus.ForeColor = Color.Firebrick

        If txtCustomerName.Text.Trim() = "" Then
            lblStatus.Text = "اكتب اسم العميل."
            txtCustomerName.Focus()
            Return False
        End If

        If Not WhatsAppHelper.IsValidWhatsAppNumber("20", txtPhone.Text.Trim()) Then
            lblStatus.Text = "اكتب رقم موبايل صحيح علشان نبلّغ العميل."
            txtPhone.Focus()
            Return False
        End If

        If txtProductName.Text.Trim() = "" Then
            lblStatus.Text = "اختار الصنف أو اكتب اسمه."
            txtProductCode.Focus()
            Return False
        End If

        If Not ResolveCustomerDuplicates() Then Return False
        If Not CheckDuplicateOpenRequest() Then Return False

        ' العربون (يتوريد لنقطة البيع بعد حفظ الطلب) — لعملاء الكاش ممنوع
        Dim depositAmt = If(numDeposit.Enabled, numDeposit.Value, 0D)
        ' The deposit counts only while its box is enabled. It is disabled after a deposit is
        ' shown or when editing without one.
        If depositAmt > 0 Then
            ' An empty returned message means a deposit is allowed for this customer code.
            Dim depErr = CustomerRequestDepositHelper.ValidateDepositAllowed(cs, txtCustomerCode.Text.Trim())
            If depErr <> "" Then
                MessageBox.Show(depErr & vbCrLf & vbCrLf & "امسح مبلغ العربون لو عايز تحفظ الطلب من غيره.", "العربون", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                numDeposit.Focus()
                Return False
            End If
        End If

        Try
            ' Cash-customer codes are stored as an empty code. The base quantity is the shown
            ' quantity times the unit factor, rounded to 4 places, so 2 at a factor of 12 saves
            ' 24.
            _requestId = CustomerRequestHelper.SaveCustomerRequest(cs, New CustomerRequestHelper.CustomerRequestInput With {
                .OrderNo = _orderNo,
                .Source = Source,
                .ID = _requestId,
                .CustomerCode = If(CashCustomerHelper.IsCashCustomerCode(txtCustomerCode.Text), "", txtCustomerCode.Text.Trim()),
                .CustomerName = txtCustomerName.Text.Trim(),
                .Phone = txtPhone.Text.Trim(),
                .ProductID = _productId,
                .ProductName = txtProductName.Text.Trim(),
                .RequestedBaseQty = Math.Round(Me.numQty.Value * CurrentFactor(), 4),
                .UnitLevel = SelectedUnitLevel(),
                .WarehouseID = _warehouseId,
                .Notes = txtNotes.Text.Trim()
            }, CurrentUserId)
            ' A non-positive id from the helper counts as a failed save.
            If _requestId <= 0 Then
                lblStatus.Text = "تعذر حفظ الطلب (ممكن يكون اتسلّم أو اتلغى)."
                Return False
            End If
            ' Counted before the deposit is taken, so a deposit failure does not undo the saved
            ' item.
            _savedCount += 1
            If depositAmt > 0 Then TakeDeposit(depositAmt)
            Return True
        Catch ex As Exception
            lblStatus.Text = ""
            MessageBox.Show(ex.Message, "طلب صنف لعميل", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' بيقبض العربون كتوريد لنقطة البيع (بعد حفظ الطلب).
    ''' </summary>
    Private Sub TakeDeposit(amount As Decimal)
        ' Deposits belong to the order. On a first single save _orderNo is still empty, so the
        ' request id serves as the order number.
        Dim orderNo = If(_orderNo.HasValue, _orderNo.Value, _requestId)
        Try
            Dim receiptNo = CustomerRequestDepositHelper.AddDeposit(cs, orderNo, txtCustomerCode.Text.Trim(), txtCustomerName.Text.Trim(),
                                                                     amount, CurrentUserId, Source)
            ' Shows the total held for the whole order, not just the amount taken now.
            Dim held = CustomerRequestDepositHelper.GetHeldDepositsForOrder(cs, orderNo)
            ShowDepositTaken(held.Sum(Function(d) d.Amount), receiptNo)
        Catch ex As Exception
            ' The request stays saved, and TrySave still returns True after this warning.
            MessageBox.Show("الطلب اتحفظ، بس العربون ما اتسجلش:" & vbCrLf & ex.Message & vbCrLf & vbCrLf &
                            "تقدر تسجله بعدين من زرار ""عربون"" في شاشة طلبات العملاء.", "العربون", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub ShowDepositTaken(total As Decimal, Optional receiptNo As String = "")
        ' A zero or negative total leaves the deposit box unchanged.
        If total <= 0 Then Exit Sub
        ' Clamped to Maximum because setting a NumericUpDown above its range raises an exception.
        numDeposit.Value = Math.Min(numDeposit.Maximum, total)
        numDeposit.Enabled = False
        lblDepositHint.ForeColor = Color.SeaGreen
        lblDepositHint.Text = "اتقبض عربون " & total.ToString("0.00") & If(receiptNo <> "", " — توريد " & receiptNo, "") & " (للأوردر كله)"
    End Sub

    ''' <summary>
    ''' Focus goes to the first empty part of the form: customer, then item, then quantity.
    ''' </summary>
    Private Sub frmCustomerRequestEntry_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        If txtCustomerName.Text.Trim() = "" Then
            txtCustomerCode.Focus()
        ElseIf txtProductName.Text.Trim() = "" Then
            txtProductCode.Focus()
        Else
            numQty.Focus()
        End If
    End Sub
End Class
