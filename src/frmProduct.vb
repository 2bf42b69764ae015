Imports System.Data.SqlClient

''' <summary>
''' The product card: code, names, barcode, sub-category, prices, reorder point, the three packing
''' units, expiry tracking and the stop-dealing flag. Enter in the code or barcode box opens the
''' product it names; LoadProductForEdit opens one by PID. lblUser / lblUserType carry the user
''' the caller hands on (the main menu's labels).
''' </summary>
Public Class frmProduct
    Inherits Form

    ''' <summary>
    ''' Hidden, but added to Controls in the constructor. The caller sets lblUser.Text.
    ''' CurrentEmployeeId resolves that text to an employee, and LogFunc and the price-change log
    ''' record it. When no employee is found, the product is saved with DBNull as its employee.
    ''' </summary>
    Public ReadOnly lblUser As New Label() With {.Visible = False}
    Public ReadOnly lblUserType As New Label() With {.Visible = False}

    ''' <summary>
    ''' txtProductCode and txtBarcode are also lookup boxes: pressing Enter in either one runs
    ''' FindProductId and may replace the whole card.
    ''' </summary>
    Private ReadOnly txtProductCode As New TextBox()
    Private ReadOnly txtProductName As New TextBox()
    Private ReadOnly txtProductNameAr As New TextBox()
    Private ReadOnly txtBarcode As New TextBox()
    ''' <summary>
    ''' DropDownList lets the user pick only listed rows. The list is bound once, in LoadLookups,
    ''' and SelectSubCategory positions it by row index.
    ''' </summary>
    Private ReadOnly cmbSubCategory As New ComboBox() With {.DropDownStyle = ComboBoxStyle.DropDownList}
    Private ReadOnly txtCostPrice As New TextBox()
    Private ReadOnly txtSellingPrice As New TextBox()
    Private ReadOnly txtDiscount As New TextBox()
    Private ReadOnly txtVAT As New TextBox()
    Private ReadOnly txtReorderPoint As New TextBox()
    Private ReadOnly txtDescription As New TextBox()
    ''' <summary>
    ''' The three unit combos are bound in LoadLookups to the unit definitions. Their SelectedValue
    ''' is a UnitID, and ReadUnits turns an empty selection into 0.
    ''' </summary>
    Private ReadOnly cmbLargeUnit As New ComboBox() With {.DropDownStyle = ComboBoxStyle.DropDownList}
    Private ReadOnly cmbMediumUnit As New ComboBox() With {.DropDownStyle = ComboBoxStyle.DropDownList}
    Private ReadOnly cmbSmallUnit As New ComboBox() With {.DropDownStyle = ComboBoxStyle.DropDownList}
    ''' <summary>
    ''' Factors are entered as counts per large unit. ReadUnits fixes the large factor at 1 and
    ''' parses these boxes with Val.
    ''' </summary>
    Private ReadOnly txtMediumQty As New TextBox()
    Private ReadOnly txtSmallQty As New TextBox()
    ''' <summary>
    ''' These two combos hold level keys ("Large", "Medium", "Small") set in the constructor, not
    ''' unit IDs.
    ''' </summary>
    Private ReadOnly cmbDefaultSalesUnit As New ComboBox() With {.DropDownStyle = ComboBoxStyle.DropDownList}
    Private ReadOnly cmbDefaultPurchaseUnit As New ComboBox() With {.DropDownStyle = ComboBoxStyle.DropDownList}
    Private ReadOnly chkHasExpiry As New CheckBox() With {.Text = "صنف له تاريخ صلاحية", .AutoSize = True}
    Private ReadOnly chkStopped As New CheckBox() With {.Text = "إيقاف التعامل مع الصنف", .AutoSize = True}
    Private ReadOnly btnNew As New Button() With {.Text = "جديد", .Size = New Size(95, 34)}
    Private ReadOnly btnSave As New Button() With {.Text = "حفظ", .Size = New Size(95, 34), .BackColor = Color.SeaGreen, .ForeColor = Color.White}
    Private ReadOnly btnDelete As New Button() With {.Text = "حذف", .Size = New Size(95, 34), .BackColor = Color.Firebrick, .ForeColor = Color.White}
    Private ReadOnly btnBarcodes As New Button() With {.Text = "أكواد الصنف", .Size = New Size(110, 34)}
    ''' <summary>
    ''' Together with CancelButton = btnClose, Esc closes the form with DialogResult.Cancel.
    ''' </summary>
    Private ReadOnly btnClose As New Button() With {.Text = "إغلاق", .Size = New Size(95, 34), .DialogResult = DialogResult.Cancel}

    ''' <summary>
    ''' 0 means a new, unsaved card; anything above 0 is the PID on show. SaveProduct assigns a
    ''' fresh PID here inside its transaction before inserting, and ClearCard resets it to 0.
    ''' </summary>
    Private _productId As Integer
    ''' <summary>
    ''' Unit info as read by the last ShowProduct, compared with ReadUnits on save to detect changed
    ''' factors. It is Nothing on a new card, which makes UnitFactorsChanged return False.
    ''' </summary>
    Private _loadedUnits As ProductUnitHelper.ProductUnitInfo
    ''' <summary>
    ''' The prices as loaded, passed as the "before" values to LogProductPriceChange when an
    ''' existing product is saved.
    ''' </summary>
    Private _loadedSellingPrice As Decimal
    Private _loadedCostPrice As Decimal
    ''' <summary>
    ''' Set in frmProduct_Load before any UpdateButtons call. It disables Save and Delete but not
    ''' the barcodes button.
    ''' </summary>
    Private _readOnlyBranch As Boolean

    Public Sub New()
        Text = "كارت الصنف"
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        StartPosition = FormStartPosition.CenterParent
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        Font = New Font("Tahoma", 9.5!)
        ClientSize = New Size(720, 560)
        KeyPreview = True

        ' y is passed ByRef, and AddRow advances it by 42 per row. After nine rows from 14 it is
        ' 14 + 9*42 = 392, the row the two check boxes take.
        Dim y As Integer = 14
        AddRow("كود الصنف :", txtProductCode, y, "الباركود :", txtBarcode)
        AddRow("اسم الصنف :", txtProductName, y, "الاسم العربي :", txtProductNameAr)
        AddRow("الفئة الفرعية :", cmbSubCategory, y, "حد الطلب :", txtReorderPoint)
        AddRow("سعر التكلفة :", txtCostPrice, y, "سعر البيع :", txtSellingPrice)
        AddRow("الخصم % :", txtDiscount, y, "الضريبة % :", txtVAT)
        AddRow("الوحدة الكبرى :", cmbLargeUnit, y, "الوصف :", txtDescription)
        AddRow("الوحدة المتوسطة :", cmbMediumUnit, y, "عددها في الكبرى :", txtMediumQty)
        AddRow("الوحدة الصغرى :", cmbSmallUnit, y, "عددها في الكبرى :", txtSmallQty)
        AddRow("وحدة البيع :", cmbDefaultSalesUnit, y, "وحدة الشراء :", cmbDefaultPurchaseUnit)
        chkHasExpiry.Location = New Point(420, y)
        chkStopped.Location = New Point(60, y)
        Controls.AddRange(New Control() {chkHasExpiry, chkStopped, lblUser, lblUserType})

        ' Buttons are laid out from the right edge, each width plus a 12-pixel gap: btnNew at x
        ' 605, btnSave 498, btnDelete 391, btnBarcodes 269, btnClose 162, all at y 508.
        Dim x As Integer = ClientSize.Width - 20
        For Each b In {btnNew, btnSave, btnDelete, btnBarcodes, btnClose}
            x -= b.Width
            b.Location = New Point(x, ClientSize.Height - 52)
            x -= 12
            Controls.Add(b)
        Next
        CancelButton = btnClose

        ' Each combo gets its own list instance. Two combos bound to one list would share a
        ' currency position, so picking a sales unit would also move the purchase unit.
        For Each levelCombo In {cmbDefaultSalesUnit, cmbDefaultPurchaseUnit}
            levelCombo.DisplayMember = "Value"
            levelCombo.ValueMember = "Key"
            levelCombo.DataSource = New List(Of KeyValuePair(Of String, String)) From {
                New KeyValuePair(Of String, String)("Large", "الكبرى"),
                New KeyValuePair(Of String, String)("Medium", "المتوسطة"),
                New KeyValuePair(Of String, String)("Small", "الصغرى")}
        Next

        ' Lookups and the product are read on Load, once the handle exists. This is why
        ' LoadProductForEdit only stores the ID when called before the form is shown.
        AddHandler Load, AddressOf frmProduct_Load
        AddHandler btnNew.Click, Sub() ClearCard()
        AddHandler btnSave.Click, Sub() SaveProduct()
        AddHandler btnDelete.Click, Sub() DeleteProduct()
        AddHandler btnBarcodes.Click, Sub() OpenBarcodes()
        AddHandler txtProductCode.KeyDown, AddressOf LookupBox_KeyDown
        AddHandler txtBarcode.KeyDown, AddressOf LookupBox_KeyDown
    End Sub

    ''' <summary>
    ''' Lays out one row of two caption/box pairs. The first caption is at x 600 with its box at
    ''' 380, and the second caption is at 240 with its box at 20; each box is 210x24. Captions sit 4
    ''' pixels lower so they line up with the box text.
    ''' </summary>
    Private Sub AddRow(caption As String, box As Control, ByRef y As Integer, caption2 As String, box2 As Control)
        Controls.Add(New Label() With {.Text = caption, .AutoSize = True, .Location = New Point(600, y + 4)})
        box.Location = New Point(380, y)
        box.Size = New Size(210, 24)
        Controls.Add(New Label() With {.Text = caption2, .AutoSize = True, .Location = New Point(240, y + 4)})
        box2.Location = New Point(20, y)
        box2.Size = New Size(210, 24)
        Controls.Add(box)
        Controls.Add(box2)
        y += 42
    End Sub

    ''' <summary>
    ''' The order matters. The unit schema is ensured before any unit read. LoadLookups must run
    ''' before ShowProduct or ClearCard, because SelectSubCategory casts cmbSubCategory.DataSource
    ''' to a DataTable and would fail while it is Nothing. _readOnlyBranch must be set before
    ''' UpdateButtons reads it.
    ''' </summary>
    Private Sub frmProduct_Load(sender As Object, e As EventArgs)
        ProductUnitHelper.EnsureProductUnitSchema()
        LoadLookups()
        _readOnlyBranch = BranchReadOnlyHelper.IsBranchMasterDataReadOnly(cs)
        If _readOnlyBranch Then Text &= "  (عرض فقط - التعديل من الإدارة)"
        If _productId > 0 Then ShowProduct(_productId) Else ClearCard()
    End Sub

    Private Sub LoadLookups()
        ' DataSource is assigned only after the query succeeds. A failed load therefore leaves the
        ' combo unbound and a later call retries, while a repeated call after success does
        ' nothing.
        If cmbSubCategory.DataSource IsNot Nothing Then Return
        Dim subCategories As New DataTable()
        Using cn As New SqlConnection(cs)
            cn.Open()
            ' No empty entry, and the default sub-category first: the product lookups list only
            ' products that have a sub-category.
            Using da As New SqlDataAdapter("SELECT ID, RTRIM(SubCategoryName) AS SubCategoryName FROM dbo.SubCategory ORDER BY CASE WHEN LTRIM(RTRIM(SubCategoryName))=@default THEN 0 ELSE 1 END, SubCategoryName", cn)
                ' The default name is compared against the trimmed column, so padding in the
                ' stored name does not stop that row from sorting first.
                da.SelectCommand.Parameters.AddWithValue("@default", InitialDatabaseSetupHelper.DefaultSubCategoryName)
                da.Fill(subCategories)
            End Using
        End Using
        ' DisplayMember and ValueMember are set before DataSource so the list binds once with the
        ' right columns.
        cmbSubCategory.DisplayMember = "SubCategoryName"
        cmbSubCategory.ValueMember = "ID"
        cmbSubCategory.DataSource = subCategories

        For Each unitCombo In {cmbLargeUnit, cmbMediumUnit, cmbSmallUnit}
            unitCombo.DisplayMember = "ArabicName"
            unitCombo.ValueMember = "UnitID"
            unitCombo.DataSource = ProductUnitHelper.GetAllUnitDefinitions()
        Next
    End Sub

    ''' <summary>
    ''' Opens the card on an existing product. Called before the card is shown, so the product is
    ''' read when the form loads.
    ''' </summary>
    Public Sub LoadProductForEdit(productId As Integer)
        ' Before the form is shown, only the ID is kept and frmProduct_Load reads it. Once the
        ' handle exists, the product is read at once, and a missing PID raises ShowProduct's
        ' exception to the caller.
        _productId = productId
        If IsHandleCreated Then ShowProduct(productId)
    End Sub

    ''' <summary>
    ''' Reads one non-deleted product into the boxes, then its unit info, then refreshes the
    ''' buttons. A PID that is missing or marked deleted throws InvalidOperationException. ISNULL
    ''' and RTRIM in the query keep DBNull and padding out of the text boxes.
    ''' </summary>
    Private Sub ShowProduct(productId As Integer)
        Using cn As New SqlConnection(cs)
            cn.Open()
            Using cmd As New SqlCommand("SELECT PID, RTRIM(ISNULL(ProductCode,'')) AS ProductCode, RTRIM(ProductName) AS ProductName, ISNULL(product_name_ar,'') AS NameAr, RTRIM(ISNULL(Barcode,'')) AS Barcode, ISNULL(SubCategoryID,0) AS SubCategoryID, CostPrice, SellingPrice, Discount, VAT, ReorderPoint, ISNULL(Description,'') AS Description, ISNULL(product_has_expire,0) AS HasExpiry, ISNULL(IsStopped,0) AS IsStopped FROM dbo.Product WHERE PID=@id AND ISNULL(IsDeleted,0)=0", cn)
                cmd.Parameters.AddWithValue("@id", productId)
                Using rd = cmd.ExecuteReader()
                    If Not rd.Read() Then Throw New InvalidOperationException("الصنف غير موجود.")
                    ' _productId is taken from the row, so a lookup by code or barcode switches
                    ' the card to that product for every later save or delete.
                    _productId = CInt(rd("PID"))
                    txtProductCode.Text = rd("ProductCode").ToString()
                    txtProductName.Text = rd("ProductName").ToString()
                    txtProductNameAr.Text = rd("NameAr").ToString()
                    txtBarcode.Text = rd("Barcode").ToString()
                    ' A product without a sub-category reads as 0, which SelectSubCategory maps to
                    ' the first, default row.
                    SelectSubCategory(CInt(rd("SubCategoryID")))
                    ' These become the "before" prices for the price-change log on the next save.
                    ' The boxes show them with two decimals, for example 12.5 as "12.50".
                    _loadedCostPrice = CDec(rd("CostPrice"))
                    _loadedSellingPrice = CDec(rd("SellingPrice"))
                    txtCostPrice.Text = _loadedCostPrice.ToString("0.00")
                    txtSellingPrice.Text = _loadedSellingPrice.ToString("0.00")
                    txtDiscount.Text = CDec(rd("Discount")).ToString("0.00")
                    txtVAT.Text = CDec(rd("VAT")).ToString("0.00")
                    txtReorderPoint.Text = rd("ReorderPoint").ToString()
                    txtDescription.Text = rd("Description").ToString()
                    ' Expiry counts only when the stored value is exactly 1, whereas
                    ' Convert.ToBoolean treats any non-zero stop flag as stopped.
                    chkHasExpiry.Checked = CInt(rd("HasExpiry")) = 1
                    chkStopped.Checked = Convert.ToBoolean(rd("IsStopped"))
                End Using
            End Using
        End Using
        ' Called after the reader closes and before LoadProductUnitInfo, the same order
        ' SaveProduct uses after writing.
        ProductUnitHelper.InvalidateProductUnitCaches(_productId)
        _loadedUnits = ProductUnitHelper.LoadProductUnitInfo(_productId)
        ShowUnits(_loadedUnits)
        UpdateButtons()
    End Sub

    ''' <summary>The sub-category of the given ID, else the first listed, the default one.</summary>
    Private Sub SelectSubCategory(subCategoryId As Integer)
        ' Builds the IDs in row order. IndexOf returns -1 for an unknown ID, and Math.Max turns
        ' that into row 0. With IDs {7, 3, 9}, ID 3 selects index 1, while ID 0 or 5 selects index
        ' 0. An empty table leaves the selection as it is.
        Dim ids = DirectCast(cmbSubCategory.DataSource, DataTable).Rows.Cast(Of DataRow)().Select(Function(r) CInt(r("ID"))).ToList()
        If ids.Count > 0 Then cmbSubCategory.SelectedIndex = Math.Max(0, ids.IndexOf(subCategoryId))
    End Sub

    Private Sub ShowUnits(info As ProductUnitHelper.ProductUnitInfo)
        SelectUnit(cmbLargeUnit, info.LargeUnitID, info.LargeUnitName)
        SelectUnit(cmbMediumUnit, info.MediumUnitID, info.MediumUnitName)
        SelectUnit(cmbSmallUnit, info.SmallUnitID, info.SmallUnitName)
        ' "0.####" drops trailing zeros and keeps up to four decimals: 12 shows as "12" and 2.5 as
        ' "2.5".
        txtMediumQty.Text = info.MediumUnitQty.ToString("0.####")
        txtSmallQty.Text = info.SmallUnitQty.ToString("0.####")
        ' The level is normalised first because the combo values are exactly "Large", "Medium" and
        ' "Small".
        cmbDefaultSalesUnit.SelectedValue = ProductUnitHelper.NormalizeLevel(info.DefaultSalesUnit)
        cmbDefaultPurchaseUnit.SelectedValue = ProductUnitHelper.NormalizeLevel(info.DefaultPurchaseUnit)
    End Sub

    Private Sub SelectUnit(combo As ComboBox, unitId As Integer, unitName As String)
        ' The unit is matched by ID first and falls back to the stored Arabic name when the ID
        ' lookup returns Nothing. When neither matches, the first listed unit is selected.
        Dim unit = If(ProductUnitHelper.GetUnitDefinitionById(unitId), ProductUnitHelper.GetUnitDefinitionByArabicName(unitName))
        If unit IsNot Nothing Then
            combo.SelectedValue = unit.UnitID
        ElseIf combo.Items.Count > 0 Then
            combo.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' Puts the card in new-product mode. Clearing _loadedUnits means no unit-adjustment check can
    ''' run on the next save. Numeric boxes get "0" rather than "", so ValidateCard's number check
    ''' passes. Expiry tracking starts checked.
    ''' </summary>
    Private Sub ClearCard()
        _productId = 0
        _loadedUnits = Nothing
        _loadedCostPrice = 0D
        _loadedSellingPrice = 0D
        For Each box In {txtProductCode, txtProductName, txtProductNameAr, txtBarcode, txtDescription}
            box.Text = ""
        Next
        For Each box In {txtCostPrice, txtSellingPrice, txtDiscount, txtVAT, txtReorderPoint}
            box.Text = "0"
        Next
        SelectSubCategory(0)
        ' A fresh ProductUnitInfo shows whatever defaults that type gives; SelectUnit falls back
        ' to the first unit when they match nothing.
        ShowUnits(New ProductUnitHelper.ProductUnitInfo())
        chkHasExpiry.Checked = True
        chkStopped.Checked = False
        UpdateButtons()
        txtProductCode.Focus()
    End Sub

    Private Sub UpdateButtons()
        btnSave.Enabled = Not _readOnlyBranch
        ' Delete needs a saved product and a writable branch. The barcodes dialog needs only a
        ' saved product and is not blocked on a read-only branch.
        btnDelete.Enabled = Not _readOnlyBranch AndAlso _productId > 0
        btnBarcodes.Enabled = _productId > 0
    End Sub

    Private Sub LookupBox_KeyDown(sender As Object, e As KeyEventArgs)
        If e.KeyCode <> Keys.Enter Then Return
        ' SuppressKeyPress stops the Enter key press from reaching the text box.
        e.SuppressKeyPress = True
        Dim productId = FindProductId(DirectCast(sender, TextBox).Text)
        ' Nothing happens when no product matches or the match is already on show. The typed text
        ' then stays in the box without reloading.
        If productId > 0 AndAlso productId <> _productId Then ShowProduct(productId)
    End Sub

    ''' <summary>The PID whose code, card barcode or extra barcode is the text; 0 when none.</summary>
    Friend Function FindProductId(codeOrBarcode As String) As Integer
        ' A Nothing argument is treated as "". Blank or whitespace-only input returns 0 without
        ' querying.
        Dim value = (If(codeOrBarcode, "")).Trim()
        If value = "" Then Return 0
        Using cn As New SqlConnection(cs)
            cn.Open()
            ' Matches the exact trimmed code, the trimmed card barcode, or an extra barcode
            ' through the helper's SQL fragment. The ORDER BY puts code matches first and then the
            ' lowest PID. So if "1001" is one product's code and another's barcode, the code's
            ' product wins.
            Using cmd As New SqlCommand("SELECT TOP 1 p.PID FROM dbo.Product p WHERE ISNULL(p.IsDeleted,0)=0 AND (RTRIM(p.ProductCode)=@v OR LTRIM(RTRIM(p.Barcode))=@bc OR " & ProductBarcodeHelper.ProductBarcodeEqualsSql("p", "@bc") & ") ORDER BY CASE WHEN RTRIM(p.ProductCode)=@v THEN 0 ELSE 1 END, p.PID", cn)
                cmd.Parameters.AddWithValue("@v", value)
                ' The barcode parameter is normalised the same way SaveProduct normalises the
                ' stored barcode, so lookups compare like with like.
                cmd.Parameters.AddWithValue("@bc", ProductBarcodeHelper.NormalizeProductBarcode(value))
                ' ExecuteScalar returns Nothing when no row matches, and that becomes 0.
                Return CInt(If(cmd.ExecuteScalar(), 0))
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Builds unit info from the combos. An empty selection gives unit ID 0, and an unselected
    ''' level falls back to "Large". Val reads the leading number, so "12abc" gives 12 and "" gives
    ''' 0. The large factor is always 1. The result is passed through NormalizeUnitInfo before being
    ''' returned.
    ''' </summary>
    Private Function ReadUnits() As ProductUnitHelper.ProductUnitInfo
        Dim info As New ProductUnitHelper.ProductUnitInfo With {
            .LargeUnitID = CInt(If(cmbLargeUnit.SelectedValue, 0)),
            .MediumUnitID = CInt(If(cmbMediumUnit.SelectedValue, 0)),
            .SmallUnitID = CInt(If(cmbSmallUnit.SelectedValue, 0)),
            .LargeUnitName = cmbLargeUnit.Text,
            .MediumUnitName = cmbMediumUnit.Text,
            .SmallUnitName = cmbSmallUnit.Text,
            .LargeUnitQty = 1D,
            .MediumUnitQty = CDec(Val(txtMediumQty.Text)),
            .SmallUnitQty = CDec(Val(txtSmallQty.Text)),
            .DefaultSalesUnit = CStr(If(cmbDefaultSalesUnit.SelectedValue, "Large")),
            .DefaultPurchaseUnit = CStr(If(cmbDefaultPurchaseUnit.SelectedValue, "Large"))}
        ProductUnitHelper.NormalizeUnitInfo(info)
        Return info
    End Function

    Private Function CurrentEmployeeId() As Integer?
        Dim value = PosShiftHelper.GetUserEmployeeId(cs, lblUser.Text)
        ' Both Nothing and DBNull mean "no employee". Callers then write DBNull, or 0 through
        ' If(..., 0).
        If value Is Nothing OrElse value Is DBNull.Value Then Return Nothing
        Return CInt(value)
    End Function

    ''' <summary>Returns the reason the card cannot be saved, or "" when it can.</summary>
    Friend Function ValidateCard() As String
        ' Checks run in order and the first failure is returned, so the user sees one problem at a
        ' time.
        Dim code = txtProductCode.Text.Trim()
        If code = "" Then Return "أدخل كود الصنف."
        If txtProductName.Text.Trim() = "" Then Return "أدخل اسم الصنف."
        ' Decimal.TryParse uses the current culture. Zero passes, and a negative or unparsable
        ' value in any of the seven boxes fails. This is what lets SaveProduct convert the same
        ' boxes with CDec afterwards.
        For Each box In {txtCostPrice, txtSellingPrice, txtDiscount, txtVAT, txtReorderPoint, txtMediumQty, txtSmallQty}
            Dim value As Decimal
            If Not Decimal.TryParse(box.Text.Trim(), value) OrElse value < 0D Then Return "أدخل رقمًا صحيحًا غير سالب."
        Next
        Using cn As New SqlConnection(cs)
            cn.Open()
            ' The card's own PID is excluded. On a new card _productId is 0, so every non-deleted
            ' product with the same trimmed code counts.
            Using cmd As New SqlCommand("SELECT COUNT(*) FROM dbo.Product WHERE RTRIM(ProductCode)=@c AND PID<>@id AND ISNULL(IsDeleted,0)=0", cn)
                cmd.Parameters.AddWithValue("@c", code)
                cmd.Parameters.AddWithValue("@id", _productId)
                If CInt(cmd.ExecuteScalar()) > 0 Then Return "كود الصنف «" & code & "» مستخدم لصنف آخر."
            End Using
        End Using
        ' The current product is excluded from the owner search. An empty owner name means the
        ' barcode is free.
        Dim owner = ProductBarcodeHelper.GetBarcodeOwnerName(cs, txtBarcode.Text, _productId)
        If owner <> "" Then Return "الباركود متسجل على الصنف: " & owner
        Return ""
    End Function

    Private Sub SaveProduct()
        Try
            ' Validation runs inside the Try, so a database error during the duplicate checks is
            ' shown like any save error.
            Dim problem = ValidateCard()
            If problem <> "" Then
                MessageBox.Show(Me, problem, Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If
            ' isNew is fixed before the transaction assigns a PID to _productId. Later branches
            ' rely on it, not on _productId.
            Dim isNew = _productId <= 0
            Dim newUnits = ReadUnits()
            Dim employeeId = CurrentEmployeeId()

            ' Changed unit factors re-settle the stock held in the old factors; asked before
            ' anything is written.
            Dim adjustmentRows As List(Of ProductUnitAdjustmentPreviewRow) = Nothing
            ' The preview and its question come before any write. Declining returns with the
            ' database untouched. When the preview has no rows there is no question, and the units
            ' are saved directly in the transaction below.
            If Not isNew AndAlso UnitFactorsChanged(_loadedUnits, newUnits) Then
                adjustmentRows = ProductUnitAdjustmentHelper.LoadProductUnitAdjustmentPreview(cs, _productId, _loadedUnits, newUnits)
                If adjustmentRows.Count > 0 AndAlso MessageBox.Show(Me, "تغيير معاملات الوحدات سيعيد تسوية رصيد الصنف في " & adjustmentRows.Count.ToString() & " مجموعة رصيد. متابعة؟", Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return
            End If

            Dim sellingPrice = CDec(txtSellingPrice.Text.Trim())
            Dim costPrice = CDec(txtCostPrice.Text.Trim())
            Using cn As New SqlConnection(cs)
                cn.Open()
                Using tr = cn.BeginTransaction()
                    If isNew Then
                        ' The next PID is MAX + 1 read under UPDLOCK and HOLDLOCK inside the
                        ' transaction. A concurrent save therefore waits for this commit instead
                        ' of reading the same maximum. With 41 as the maximum the new PID is 42,
                        ' and an empty table gives 1.
                        Using idCmd As New SqlCommand("SELECT ISNULL(MAX(PID),0)+1 FROM dbo.Product WITH(UPDLOCK,HOLDLOCK)", cn, tr)
                            _productId = CInt(idCmd.ExecuteScalar())
                        End Using
                    End If
                    ' The insert sets OpeningStock to 0 and writes @emp as both creator and last
                    ' modifier. The update leaves OpeningStock, EmployeeId, CreatedAt and the stop
                    ' flag untouched, because the stop flag is written by its own helper below.
                    Dim sql = If(isNew,
                        "INSERT INTO dbo.Product (PID, ProductCode, ProductName, product_name_ar, SubCategoryID, Description, CostPrice, SellingPrice, Discount, VAT, ReorderPoint, OpeningStock, Barcode, product_has_expire, EmployeeId, CreatedAt, LastModifiedAt, LastModifiedByEmployeeId) VALUES (@id, @code, @name, @nameAr, @sub, @desc, @cost, @sell, @disc, @vat, @reorder, 0, @barcode, @expiry, @emp, GETDATE(), GETDATE(), @emp)",
                        "UPDATE dbo.Product SET ProductCode=@code, ProductName=@name, product_name_ar=@nameAr, SubCategoryID=@sub, Description=@desc, CostPrice=@cost, SellingPrice=@sell, Discount=@disc, VAT=@vat, ReorderPoint=@reorder, Barcode=@barcode, product_has_expire=@expiry, LastModifiedAt=GETDATE(), LastModifiedByEmployeeId=@emp WHERE PID=@id")
                    Using cmd As New SqlCommand(sql, cn, tr)
                        cmd.Parameters.AddWithValue("@id", _productId)
                        cmd.Parameters.AddWithValue("@code", txtProductCode.Text.Trim())
                        cmd.Parameters.AddWithValue("@name", txtProductName.Text.Trim())
                        cmd.Parameters.AddWithValue("@nameAr", txtProductNameAr.Text.Trim())
                        ' A missing selection or an ID of 0 is stored as NULL rather than 0.
                        cmd.Parameters.AddWithValue("@sub", If(CInt(If(cmbSubCategory.SelectedValue, 0)) > 0, cmbSubCategory.SelectedValue, DBNull.Value))
                        cmd.Parameters.AddWithValue("@desc", txtDescription.Text.Trim())
                        cmd.Parameters.AddWithValue("@cost", costPrice)
                        cmd.Parameters.AddWithValue("@sell", sellingPrice)
                        cmd.Parameters.AddWithValue("@disc", CDec(txtDiscount.Text.Trim()))
                        cmd.Parameters.AddWithValue("@vat", CDec(txtVAT.Text.Trim()))
                        ' Math.Round on a Decimal rounds halves to even, so a reorder point of 2.5
                        ' is stored as 2 and 3.5 as 4.
                        cmd.Parameters.AddWithValue("@reorder", CInt(Math.Round(CDec(txtReorderPoint.Text.Trim()))))
                        cmd.Parameters.AddWithValue("@barcode", ProductBarcodeHelper.NormalizeProductBarcode(txtBarcode.Text))
                        cmd.Parameters.AddWithValue("@expiry", If(chkHasExpiry.Checked, 1, 0))
                        cmd.Parameters.AddWithValue("@emp", If(employeeId.HasValue, CType(employeeId.Value, Object), DBNull.Value))
                        cmd.ExecuteNonQuery()
                    End Using
                    ' The helpers from here to the commit are given this connection and
                    ' transaction, so a later exception before Commit undoes them along with the
                    ' product row.
                    ProductBarcodeHelper.EnsureCardBarcodeInList(cn, tr, _productId, txtBarcode.Text)
                    ProductDealingHelper.SaveProductStoppedFlag(cn, tr, _productId, chkStopped.Checked, If(employeeId, 0))
                    ' Units are written here only when no stock adjustment is pending. Otherwise
                    ' this transaction does not write them, and ApplyProductUnitAdjustment runs
                    ' after commit with the old and new unit info.
                    If adjustmentRows Is Nothing OrElse adjustmentRows.Count = 0 Then ProductUnitHelper.SaveProductUnitInfo(cs, _productId, newUnits, cn, tr)
                    If Not isNew Then
                        ' Only edits are logged, with the prices captured at load time as the
                        ' "before" values.
                        ProductPriceChangeHelper.LogProductPriceChange(cs, _productId, "كارت الصنف", lblUser.Text.Trim(), _loadedSellingPrice, sellingPrice, _loadedCostPrice, costPrice, "", employeeId, "", Nothing, "", cn, tr)
                    End If
                    ' If anything above throws, the transaction is disposed uncommitted, which
                    ' rolls it back, and the Catch shows the message.
                    tr.Commit()
                End Using
            End Using
            If adjustmentRows IsNot Nothing AndAlso adjustmentRows.Count > 0 Then
                ' This runs after the commit. An exception here reaches the Catch with the product
                ' row already saved.
                ProductUnitAdjustmentHelper.ApplyProductUnitAdjustment(cs, _productId, _loadedUnits, newUnits, lblUser.Text.Trim(), employeeId, adjustmentRows)
            End If
            ProductUnitHelper.InvalidateProductUnitCaches(_productId)
            LogFunc(lblUser.Text, If(isNew, "أضاف الصنف ", "عدّل الصنف ") & txtProductCode.Text.Trim())
            ' Reloading from the database shows the stored values and resets _loadedUnits and the
            ' loaded prices for the next save.
            ShowProduct(_productId)
            MessageBox.Show(Me, "تم حفظ الصنف.", Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Only the medium and small factors count; unit IDs, names and default levels do not. For
    ''' example, a medium factor changing from 12 to 10 returns True. Nothing on either side returns
    ''' False.
    ''' </summary>
    Friend Shared Function UnitFactorsChanged(before As ProductUnitHelper.ProductUnitInfo, after As ProductUnitHelper.ProductUnitInfo) As Boolean
        If before Is Nothing OrElse after Is Nothing Then Return False
        Return before.MediumUnitQty <> after.MediumUnitQty OrElse before.SmallUnitQty <> after.SmallUnitQty
    End Function

    ''' <summary>
    ''' A product that was ever dealt with is only hidden after the user sees where it is used, so
    ''' its documents keep their lines; the card offers to stop dealing with it instead.
    ''' </summary>
    Private Sub DeleteProduct()
        ' With usages, the only choice offered is to set the stop flag, written without a
        ' transaction and followed by a reload. Without usages, the delete question defaults to
        ' No, and a confirmed delete hides the product, logs it and clears the card.
        If _productId <= 0 Then Return
        Try
            Dim usages = ProductDealingHelper.GetProductUsage(cs, _productId)
            If usages.Count > 0 Then
                If MessageBox.Show(Me, "لا يمكن حذف الصنف لأن له حركات:" & vbCrLf & String.Join(vbCrLf, usages) & vbCrLf & vbCrLf & "هل تريد إيقاف التعامل معه بدلًا من الحذف؟", Text, MessageBoxButtons.YesNo, MessageBoxIcon.Warning) <> DialogResult.Yes Then Return
                Using cn As New SqlConnection(cs)
                    cn.Open()
                    ProductDealingHelper.SaveProductStoppedFlag(cn, Nothing, _productId, True, If(CurrentEmployeeId(), 0))
                End Using
                ShowProduct(_productId)
                Return
            End If
            If MessageBox.Show(Me, "حذف الصنف «" & txtProductName.Text.Trim() & "»؟", Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then Return
            ProductDealingHelper.HideUnusedProduct(cs, _productId, If(CurrentEmployeeId(), 0))
            LogFunc(lblUser.Text, "حذف الصنف " & txtProductCode.Text.Trim())
            ClearCard()
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub OpenBarcodes()
        If _productId <= 0 Then Return
        ' The dialog is titled "code - name", shown modally and disposed on return.
        Using frm As New frmProductBarcodes(cs, _productId, txtProductCode.Text.Trim() & " - " & txtProductName.Text.Trim())
            frm.ShowDialog(Me)
        End Using
    End Sub

End Class
