Imports System.Data.SqlClient
Imports System.Text.RegularExpressions

''' <summary>
''' Form that lists stock balances per product and expiry from the StockMovement ledger. The user
''' can edit the new quantity, unit, expiry and selling price of each row, and the form saves the
''' differences as one stock adjustment inside a single transaction. In the "Billing" and "Billing1"
''' modes, set through lblSet, it also acts as a product picker for a sales screen. Each row keeps
''' its quantities twice. A base figure in the small unit (level 3) drives saving, and a display
''' figure in the row's chosen unit is derived from it.
''' </summary>
Public Class frmCurrentStock
    ''' <summary>
    ''' The three unit captions are both the items of cmbUnit and the values
    ''' GetSelectedStockUnitLevel matches. Small maps to level 3 and medium to level 2. Anything
    ''' else, including the large caption or empty text, maps to level 1.
    ''' </summary>
    Private Const UnitSmall As String = "صغرى"
    Private Const UnitMedium As String = "متوسطة"
    Private Const UnitLarge As String = "كبرى"
    ''' <summary>
    ''' Prefix for lblCount. LoadCurrentStockData appends the number of rows actually added after
    ''' client-side filtering, and Reset appends zero.
    ''' </summary>
    Private Const ItemsCountPrefix As String = "عدد الأصناف: "
    ''' <summary>
    ''' Header note for the StockAdjustment record. BuildStockAdjustmentNotes appends the price
    ''' change reason to it when one was entered.
    ''' </summary>
    Private Const AdjustmentNoteTitle As String = "تسوية جرد"
    ''' <summary>
    ''' The two expiry notes tag the pair of movements written when a row's expiry changes: the
    ''' removal under the old expiry and the re-add under the new one. AdjustmentNoteQty tags plain
    ''' quantity differences.
    ''' </summary>
    Private Const AdjustmentNoteExpiryRemove As String = "تسوية جرد - إزالة لتعديل الصلاحية"
    Private Const AdjustmentNoteExpiryAdd As String = "تسوية جرد - إضافة بصلاحية جديدة"
    Private Const AdjustmentNoteQty As String = "تسوية جرد - تعديل كمية"
    Private Const PriceChangeReasonPromptTitle As String = "سبب تغيير سعر البيع"
    ''' <summary>
    ''' Permission key looked up in the user's PermissionKeys when employee security applies. It
    ''' gates both saving an adjustment and zeroing balances.
    ''' </summary>
    Private Const InventoryAdjustPermissionKey As String = "inventory_adjust"
    ''' <summary>
    ''' Cache for ProductHasAliasColumn, so the schema is queried at most once per form instance.
    ''' _productHasAliasChecked marks the cached answer as valid even when that answer is False.
    ''' </summary>
    Private _productHasAlias As Boolean = False
    Private _productHasAliasChecked As Boolean = False
    ''' <summary>
    ''' Raised while the warehouse combo is being refilled, so cmbWarehouse_SelectedIndexChanged
    ''' does not reload the grid for each intermediate selection.
    ''' </summary>
    Private warehouseFilterLoading As Boolean = False
    ''' <summary>
    ''' Set while code itself rewrites the unit cells of a row. dgw_CellValueChanged returns early
    ''' while it is True, which stops ApplyStockRowUnitChange from re-entering itself through the
    ''' values it writes.
    ''' </summary>
    Private _isChangingStockUnit As Boolean = False
    ''' <summary>
    ''' Supplied by the opener. When empty, GetCurrentAdjustmentUserId and
    ''' GetCurrentAdjustmentUserType fall back to the open main menu's labels and then further
    ''' defaults.
    ''' </summary>
    Public Property CurrentUserId As String = ""
    Public Property CurrentUserType As String = ""

    ''' <summary>
    ''' Returns the first open form of type frmMainMenu, or Nothing when none is open. It is used
    ''' only as a fallback source for the user's identity.
    ''' </summary>
    Private Function GetOpenMainMenu() As frmMainMenu
        For Each openForm As Form In Application.OpenForms
            Dim mainMenu = TryCast(openForm, frmMainMenu)
            If mainMenu IsNot Nothing Then
                Return mainMenu
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Builds the balance range boxes and their labels in code and places them in Panel1 at fixed
    ''' coordinates. txtBalanceFrom and txtBalanceTo appear in Handles clauses below, so they are
    ''' WithEvents fields. Assigning new TextBox instances to them therefore attaches the KeyDown
    ''' and KeyPress handlers to the new boxes. BringToFront keeps the new controls above anything
    ''' else in Panel1 at the same spot.
    ''' </summary>
    Private Sub InitializeBalanceFilterControls()
        txtBalanceFrom = New TextBox()
        txtBalanceTo = New TextBox()
        lblBalanceFrom = New Label()
        lblBalanceTo = New Label()

        txtBalanceFrom.Name = "txtBalanceFrom"
        txtBalanceFrom.Font = New Font("Times New Roman", 12, FontStyle.Bold)
        txtBalanceFrom.Location = New Point(936, 168)
        txtBalanceFrom.Size = New Size(98, 30)
        txtBalanceFrom.TextAlign = HorizontalAlignment.Center
        ' Left-to-right layout keeps a leading minus sign and the decimal separator in their usual
        ' order, whatever the parent's layout is.
        txtBalanceFrom.RightToLeft = RightToLeft.No

        txtBalanceTo.Name = "txtBalanceTo"
        txtBalanceTo.Font = New Font("Times New Roman", 12, FontStyle.Bold)
        txtBalanceTo.Location = New Point(790, 168)
        txtBalanceTo.Size = New Size(98, 30)
        txtBalanceTo.TextAlign = HorizontalAlignment.Center
        txtBalanceTo.RightToLeft = RightToLeft.No

        lblBalanceFrom.AutoSize = True
        lblBalanceFrom.Font = New Font("Tahoma", 7.8!, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))
        lblBalanceFrom.Location = New Point(1040, 176)
        lblBalanceFrom.Name = "lblBalanceFrom"
        lblBalanceFrom.Text = "الرصيد من"
        lblBalanceFrom.TextAlign = ContentAlignment.MiddleCenter

        lblBalanceTo.AutoSize = True
        lblBalanceTo.Font = New Font("Tahoma", 7.8!, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))
        lblBalanceTo.Location = New Point(894, 176)
        lblBalanceTo.Name = "lblBalanceTo"
        lblBalanceTo.Text = "إلى"
        lblBalanceTo.TextAlign = ContentAlignment.MiddleCenter

        Panel1.Controls.Add(txtBalanceFrom)
        Panel1.Controls.Add(txtBalanceTo)
        Panel1.Controls.Add(lblBalanceFrom)
        Panel1.Controls.Add(lblBalanceTo)
        txtBalanceFrom.BringToFront()
        txtBalanceTo.BringToFront()
        lblBalanceFrom.BringToFront()
        lblBalanceTo.BringToFront()
    End Sub

    ''' <summary>
    ''' Parses one optional balance bound. Empty or whitespace text is valid and leaves value as
    ''' Nothing, which switches that side of the filter off. It returns False only for text that
    ''' neither the invariant nor the current culture can parse.
    ''' </summary>
    Private Function TryParseOptionalBalanceFilter(ByVal text As String, ByRef value As Nullable(Of Decimal)) As Boolean
        Dim normalized As String = (If(text, "")).Trim()
        value = Nothing

        If normalized = "" Then Return True

        ' The Arabic decimal separator and the comma are both turned into a dot before parsing.
        normalized = normalized.Replace("٫", ".").Replace(","c, "."c)
        ' Maps every Unicode decimal digit to its ASCII counterpart through its numeric value, so
        ' Arabic-Indic digits typed by the user can be parsed. For example, ١٢٫٥ becomes 12.5
        ' after this line and the previous one.
        normalized = New String(normalized.Select(Function(ch) If(Char.IsDigit(ch), ChrW(AscW("0"c) + CInt(Char.GetNumericValue(ch))), ch)).ToArray())

        Dim parsedValue As Decimal
        ' The invariant culture is tried first because the text now uses a dot as separator. The
        ' current culture is a second chance for other notations.
        If Decimal.TryParse(normalized, System.Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, parsedValue) Then
            value = parsedValue
            Return True
        End If

        If Decimal.TryParse(normalized, System.Globalization.NumberStyles.Number, Globalization.CultureInfo.CurrentCulture, parsedValue) Then
            value = parsedValue
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Reads both balance boxes and reports the first problem found, focusing and selecting the
    ''' offending box. It returns True when both boxes are empty, when only one is set, or when From
    ''' does not exceed To; equal bounds are allowed. When it returns False, LoadCurrentStockData
    ''' stops without touching the grid.
    ''' </summary>
    Private Function TryGetBalanceFilterRange(ByRef balanceFrom As Nullable(Of Decimal), ByRef balanceTo As Nullable(Of Decimal)) As Boolean
        If Not TryParseOptionalBalanceFilter(txtBalanceFrom.Text, balanceFrom) Then
            MessageBox.Show("الرجاء إدخال قيمة صحيحة في الرصيد من", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtBalanceFrom.Focus()
            txtBalanceFrom.SelectAll()
            Return False
        End If

        If Not TryParseOptionalBalanceFilter(txtBalanceTo.Text, balanceTo) Then
            MessageBox.Show("الرجاء إدخال قيمة صحيحة في الرصيد إلى", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtBalanceTo.Focus()
            txtBalanceTo.SelectAll()
            Return False
        End If

        If balanceFrom.HasValue AndAlso balanceTo.HasValue AndAlso balanceFrom.Value > balanceTo.Value Then
            MessageBox.Show("الرصيد من يجب ألا يكون أكبر من الرصيد إلى", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtBalanceFrom.Focus()
            txtBalanceFrom.SelectAll()
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' The expiry filter is a whole number of months ahead. Empty means no filter, and zero is
    ''' allowed. The trimmed text is written back to the box, and a missing txtExpiryFilter control
    ''' also counts as no filter.
    ''' </summary>
    Private Function TryGetExpiryMonthsFilter(ByRef expiryMonths As Nullable(Of Integer)) As Boolean
        expiryMonths = Nothing

        If txtExpiryFilter Is Nothing Then Return True

        Dim normalized As String = (If(txtExpiryFilter.Text, "")).Trim()
        txtExpiryFilter.Text = normalized

        If normalized = "" Then Return True

        Dim parsedValue As Integer
        If Integer.TryParse(normalized, parsedValue) AndAlso parsedValue >= 0 Then
            expiryMonths = parsedValue
            Return True
        End If

        MessageBox.Show("الرجاء إدخال عدد شهور صحيح", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        txtExpiryFilter.Focus()
        txtExpiryFilter.SelectAll()
        Return False
    End Function

    ''' <summary>
    ''' With no month filter, every row passes. With a filter, a row passes only when its expiry
    ''' parses and falls on or before today plus that many months. Already expired stock is
    ''' therefore included, and stock without an expiry date is excluded. With 0 months, the cutoff
    ''' is today.
    ''' </summary>
    Private Function IsExpiryWithinMonths(ByVal expiryValue As Object, ByVal expiryMonths As Nullable(Of Integer)) As Boolean
        If Not expiryMonths.HasValue Then Return True
        If expiryValue Is Nothing OrElse expiryValue Is DBNull.Value Then Return False

        Dim parsedDate As Date
        If TypeOf expiryValue Is Date Then
            parsedDate = DirectCast(expiryValue, Date)
        ElseIf Not Date.TryParse(expiryValue.ToString(), parsedDate) Then
            Return False
        End If

        ' Only dates are compared: .Date and Date.Today drop the time parts on both sides.
        Return parsedDate.Date <= Date.Today.AddMonths(expiryMonths.Value)
    End Function

    ''' <summary>
    ''' Turns typed expiry text into the grid's MM/yyyy form. Dashes and dots are first treated as
    ''' slashes, then month/year and full-date patterns are tried under the invariant culture. Text
    ''' that fits none of them is returned with only the separator change. Empty input yields an
    ''' empty string, which later code treats as no expiry.
    ''' </summary>
    Private Function NormalizeExpiryForGrid(ByVal value As String) As String
        Dim normalized As String = (If(value, "")).Trim()
        If normalized = "" Then Return ""

        normalized = normalized.Replace("-", "/").Replace(".", "/")

        Dim dateValue As Date
        If Date.TryParseExact(normalized,
                              New String() {"M/yyyy", "MM/yyyy", "M/yy", "MM/yy", "dd/MM/yyyy", "d/M/yyyy"},
                              Globalization.CultureInfo.InvariantCulture,
                              Globalization.DateTimeStyles.None,
                              dateValue) Then
            Return dateValue.ToString("MM/yyyy")
        End If

        ' Fallback for compact entries: exactly four digits are read as MMyy, so 0326 gives month
        ' 03 and a year written as 20 followed by 26. A month outside 1 to 12 falls through to
        ' returning the text.
        Dim digitsOnly As String = New String(normalized.Where(Function(ch) Char.IsDigit(ch)).ToArray())

        If digitsOnly.Length = 4 Then
            Dim monthPart As Integer
            Dim yearPart As Integer

            If Integer.TryParse(digitsOnly.Substring(0, 2), monthPart) AndAlso
               Integer.TryParse(digitsOnly.Substring(2, 2), yearPart) AndAlso
               monthPart >= 1 AndAlso monthPart <= 12 Then
                Return monthPart.ToString("00") & "/20" & yearPart.ToString("00")
            End If
        End If

        Return normalized
    End Function

    ''' <summary>
    ''' Produces the comparison key for an expiry cell. Real dates format straight to MM/yyyy, other
    ''' values go through NormalizeExpiryForGrid, and Nothing or DBNull become empty. BtnSave
    ''' compares these keys, so two expiries in the same month count as unchanged even when their
    ''' days differ.
    ''' </summary>
    Private Function GetExpiryDisplayKey(ByVal value As Object) As String
        If value Is Nothing OrElse value Is DBNull.Value Then Return ""

        If TypeOf value Is Date OrElse TypeOf value Is DateTime Then
            Return CType(value, DateTime).ToString("MM/yyyy")
        End If

        Return NormalizeExpiryForGrid(value.ToString())
    End Function

    ''' <summary>
    ''' Converts an expiry cell into the value stored and matched in the database: DBNull for none,
    ''' otherwise a Date. With preserveExactDate, a real Date keeps its day. BtnSave needs this for
    ''' the old expiry because GetLiveQtyBaseForAdjustment matches ExpiryDate by equality against
    ''' the loaded value. Without the flag, month/year text resolves to day 1 of that month.
    ''' </summary>
    Private Function ParseExpiryValueForAdjustment(ByVal value As Object, Optional ByVal preserveExactDate As Boolean = False) As Object
        If value Is Nothing OrElse value Is DBNull.Value Then Return DBNull.Value

        If preserveExactDate AndAlso (TypeOf value Is Date OrElse TypeOf value Is DateTime) Then
            Return DirectCast(value, DateTime).Date
        End If

        Dim normalizedExpiry As String = GetExpiryDisplayKey(value)
        If String.IsNullOrWhiteSpace(normalizedExpiry) Then Return DBNull.Value

        Dim parsedDate As Date
        ' Prefixing day 01 lets the MM/yyyy key parse as a full date, giving the first day of the
        ' month.
        If Date.TryParseExact("01/" & normalizedExpiry,
                              "dd/MM/yyyy",
                              Globalization.CultureInfo.InvariantCulture,
                              Globalization.DateTimeStyles.None,
                              parsedDate) Then
            Return parsedDate.Date
        End If

        ' Last resort for values the key path could not parse: a general parse under the current
        ' culture, cut to the month start unless the exact date was requested.
        If Date.TryParse(value.ToString(), parsedDate) Then
            If preserveExactDate Then
                Return parsedDate.Date
            End If

            Return New Date(parsedDate.Year, parsedDate.Month, 1)
        End If

        Return DBNull.Value
    End Function

    ''' <summary>
    ''' Resolves the user identity recorded on adjustments and movements. It tries, in order, the
    ''' CurrentUserId property, the main menu's lblUser text, My.Settings.user and finally the
    ''' Windows account name, trimming each candidate. The result is empty only when every source is
    ''' empty.
    ''' </summary>
    Private Function GetCurrentAdjustmentUserId() As String
        Dim userId As String = ""

        Try
            userId = (If(CurrentUserId, "")).Trim()
        Catch
            userId = ""
        End Try

        If String.IsNullOrWhiteSpace(userId) Then
            Try
                Dim mainMenu = GetOpenMainMenu()
                If mainMenu IsNot Nothing AndAlso mainMenu.lblUser IsNot Nothing Then
                    userId = (If(mainMenu.lblUser.Text, "")).Trim()
                End If
            Catch
                userId = ""
            End Try
        End If

        If String.IsNullOrWhiteSpace(userId) Then
            userId = (If(My.Settings.user, "")).Trim()
        End If

        If String.IsNullOrWhiteSpace(userId) Then
            userId = Environment.UserName
        End If

        Return userId
    End Function

    ''' <summary>
    ''' Same lookup for the user type, but with only two sources. It may return an empty string,
    ''' which CurrentUserCanAdjustInventory treats as not Admin.
    ''' </summary>
    Private Function GetCurrentAdjustmentUserType() As String
        Dim userType As String = ""

        Try
            userType = (If(CurrentUserType, "")).Trim()
        Catch
            userType = ""
        End Try

        If String.IsNullOrWhiteSpace(userType) Then
            Try
                Dim mainMenu = GetOpenMainMenu()
                If mainMenu IsNot Nothing AndAlso mainMenu.lblUserType IsNot Nothing Then
                    userType = (If(mainMenu.lblUserType.Text, "")).Trim()
                End If
            Catch
                userType = ""
            End Try
        End If

        Return userType
    End Function

    ''' <summary>
    ''' Decides whether the user may save adjustments or zero balances. An Admin type (compared
    ''' case-insensitively) may, and an empty id may not. A user outside employee security may.
    ''' Otherwise the answer is whether the user's PermissionKeys contain the inventory adjust key,
    ''' and any failure during that lookup counts as no.
    ''' </summary>
    Private Function CurrentUserCanAdjustInventory() As Boolean
        Dim adjustUserId As String = GetCurrentAdjustmentUserId()
        Dim adjustUserType As String = GetCurrentAdjustmentUserType()

        If adjustUserType.Equals("Admin", StringComparison.OrdinalIgnoreCase) Then
            Return True
        End If

        If adjustUserId = "" Then
            Return False
        End If

        If Not EmployeeHelper.CurrentUserUsesEmployeeSecurity(cs, adjustUserId) Then
            Return True
        End If

        Try
            Return EmployeeHelper.GetUserSecurity(cs, adjustUserId).PermissionKeys.Contains(InventoryAdjustPermissionKey)
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Hides the zero-balances button from users without adjust rights. For users with rights, it
    ''' enables the button only when the grid has rows. It is re-run after each load, reset and zero
    ''' action.
    ''' </summary>
    Private Sub UpdateZeroBalancesButtonState()
        If btnZeroBalances Is Nothing Then Return

        Dim canAdjust As Boolean = CurrentUserCanAdjustInventory()
        btnZeroBalances.Visible = canAdjust
        btnZeroBalances.Enabled = canAdjust AndAlso dgw IsNot Nothing AndAlso dgw.Rows.Count > 0
    End Sub

    ''' <summary>
    ''' Checks INFORMATION_SCHEMA for a column by table name and column name only. Any connection or
    ''' query failure answers False, so features that depend on the column are switched off instead
    ''' of raising.
    ''' </summary>
    Private Function TableHasColumn(ByVal tableName As String, ByVal columnName As String) As Boolean
        Try
            Using conn As New SqlConnection(cs)
                conn.Open()
                Using cmd As New SqlCommand("SELECT COUNT(1) FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME=@t AND COLUMN_NAME=@c", conn)
                    cmd.Parameters.AddWithValue("@t", tableName)
                    cmd.Parameters.AddWithValue("@c", columnName)
                    Return Val(cmd.ExecuteScalar()) > 0
                End Using
            End Using
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Within the caller's transaction, switches on product_has_expire for the product when it is 0
    ''' or NULL. The COL_LENGTH guard makes this a no-op on a database without that column. A
    ''' non-positive product id or a missing connection returns without running any query.
    ''' </summary>
    Private Sub EnsureProductExpiryTrackingEnabled(ByVal productId As Integer, ByVal connection As SqlConnection, ByVal transaction As SqlTransaction)
        If productId <= 0 OrElse connection Is Nothing Then Return

        Using enableExpiryCmd As New SqlCommand("IF COL_LENGTH('dbo.Product','product_has_expire') IS NOT NULL BEGIN " &
            "    UPDATE dbo.Product " &
            "    SET product_has_expire = 1 " &
            "    WHERE PID=@ProductID AND ISNULL(product_has_expire, 0) = 0; " &
            "END", connection, transaction)
            enableExpiryCmd.Parameters.AddWithValue("@ProductID", productId)
            enableExpiryCmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Writes one StockMovement row directly through the caller's transaction, with no expiry and
    ''' no batch. The quantity is the absolute value rounded to 4 places away from zero, and a
    ''' result of zero writes nothing. The three decrease change types store a negative SignedQty
    ''' and any other type a positive one, so the ledger sums read elsewhere move the intended way.
    ''' BtnSave uses this method for decreases from the no-expiry bucket.
    ''' </summary>
    Private Sub ApplyLegacyNoExpiryStockAdjustment(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction, ByVal changeType As StockMovementHelper.UnifiedStockChangeType, ByVal productId As Integer, ByVal qtyBase As Decimal, ByVal movementDate As Date, ByVal warehouseName As String, ByVal adjustmentReason As String, ByVal referenceNo As String, ByVal referenceId As Nullable(Of Integer), ByVal warehouseId As Nullable(Of Integer))
        If connection Is Nothing OrElse productId <= 0 Then Return

        ' For example, -2.50005 becomes 2.5001.
        Dim movementQty As Decimal = Math.Round(Math.Abs(qtyBase), 4, MidpointRounding.AwayFromZero)
        If movementQty <= 0 Then Return

        Dim signedQty As Decimal = movementQty
        Select Case changeType
            Case StockMovementHelper.UnifiedStockChangeType.StockSettlementDecrease,
                 StockMovementHelper.UnifiedStockChangeType.PosSoldFromTransferPurchase,
                 StockMovementHelper.UnifiedStockChangeType.BatchUsed
                signedQty = -movementQty
        End Select

        Dim userId As String = GetCurrentAdjustmentUserId()
        ' Whatever PosShiftHelper returns is bound as-is to EmployeeID.
        Dim employeeId As Object = PosShiftHelper.GetUserEmployeeId(cs, userId)

        Using insertCmd As New SqlCommand("INSERT INTO dbo.StockMovement" & vbCrLf &
            "(WarehouseID, WarehouseName, ProductID, Barcode, Qty, SignedQty, ExpiryDate, BatchNo, MovementType, AdjustmentReason, MovementDate, ReferenceNo, ReferenceID, UserID, EmployeeID)" & vbCrLf &
            "VALUES" & vbCrLf &
            "(@WarehouseID, @WarehouseName, @ProductID, @Barcode, @Qty, @SignedQty, @ExpiryDate, @BatchNo, @MovementType, @AdjustmentReason, @MovementDate, @ReferenceNo, @ReferenceID, @UserID, @EmployeeID)", connection, transaction)
            insertCmd.Parameters.AddWithValue("@WarehouseID", If(warehouseId.HasValue, CType(warehouseId.Value, Object), DBNull.Value))
            insertCmd.Parameters.AddWithValue("@WarehouseName", If(String.IsNullOrWhiteSpace(warehouseName), CType(DBNull.Value, Object), warehouseName.Trim()))
            insertCmd.Parameters.AddWithValue("@ProductID", productId)
            insertCmd.Parameters.AddWithValue("@Barcode", "")
            insertCmd.Parameters.AddWithValue("@Qty", movementQty)
            insertCmd.Parameters.AddWithValue("@SignedQty", signedQty)
            insertCmd.Parameters.AddWithValue("@ExpiryDate", DBNull.Value)
            insertCmd.Parameters.AddWithValue("@BatchNo", DBNull.Value)
            ' MovementType is fixed at 5 for these rows, and Barcode is stored as an empty string
            ' rather than NULL.
            insertCmd.Parameters.AddWithValue("@MovementType", 5)
            insertCmd.Parameters.AddWithValue("@AdjustmentReason", adjustmentReason)
            insertCmd.Parameters.AddWithValue("@MovementDate", movementDate)
            insertCmd.Parameters.AddWithValue("@ReferenceNo", If(String.IsNullOrWhiteSpace(referenceNo), CType(DBNull.Value, Object), referenceNo.Trim()))
            insertCmd.Parameters.AddWithValue("@ReferenceID", If(referenceId.HasValue, CType(referenceId.Value, Object), DBNull.Value))
            insertCmd.Parameters.AddWithValue("@UserID", If(String.IsNullOrWhiteSpace(userId), CType(DBNull.Value, Object), userId.Trim()))
            insertCmd.Parameters.AddWithValue("@EmployeeID", employeeId)
            insertCmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Reads the current ledger balance, in base units, for one product, warehouse and expiry
    ''' bucket inside the caller's transaction. UPDLOCK with HOLDLOCK keeps the matched range locked
    ''' until the transaction ends. Concurrent writers to the same bucket therefore wait, and the
    ''' difference computed from this figure still holds at commit. A null expiry matches only rows
    ''' whose ExpiryDate is NULL; otherwise the match is exact, day and time included.
    ''' </summary>
    Private Function GetLiveQtyBaseForAdjustment(ByVal connection As SqlConnection,
                                                 ByVal transaction As SqlTransaction,
                                                 ByVal productId As Integer,
                                                 ByVal warehouseId As Integer,
                                                 ByVal expiryDate As Object) As Decimal
        Using qtyCmd As New SqlCommand("SELECT ISNULL(SUM(SignedQty),0) FROM dbo.StockMovement WITH(UPDLOCK,HOLDLOCK) " &
                                       "WHERE ProductID=@ProductID AND WarehouseID=@WarehouseID" &
                                       " AND ((@ExpiryDate IS NULL AND ExpiryDate IS NULL)" &
                                       " OR ExpiryDate=@ExpiryDate)", connection, transaction)
            Dim expiryValue As Object = DBNull.Value
            If expiryDate IsNot Nothing AndAlso expiryDate IsNot DBNull.Value Then
                expiryValue = Convert.ToDateTime(expiryDate)
            End If

            qtyCmd.Parameters.AddWithValue("@ProductID", productId)
            qtyCmd.Parameters.AddWithValue("@WarehouseID", warehouseId)
            ' The parameter is given an explicit DateTime type, so it is typed the same way
            ' whether it carries a date or DBNull.
            qtyCmd.Parameters.Add("@ExpiryDate", SqlDbType.DateTime).Value = expiryValue
            ' Rounded to 4 places to match the precision used for base quantities throughout the
            ' form.
            Return Math.Round(Convert.ToDecimal(qtyCmd.ExecuteScalar()), 4, MidpointRounding.AwayFromZero)
        End Using
    End Function


    ''' <summary>
    ''' Nothing means all warehouses are selected.
    ''' </summary>
    Private Function GetSelectedWarehouseFilterId() As Nullable(Of Integer)
        Return WarehouseHelper.GetSelectedWarehouseId(cmbWarehouse)
    End Function

    Private Function ProductHasAliasColumn() As Boolean
        If Not _productHasAliasChecked Then
            _productHasAlias = TableHasColumn("Product", "Alias")
            _productHasAliasChecked = True
        End If
        Return _productHasAlias
    End Function

    ''' <summary>
    ''' Maps cmbUnit text to a unit level: medium gives 2, small gives 3, anything else gives 1.
    ''' Matching uses the literal caption, so the default UnitLarge and any unexpected text both
    ''' give level 1.
    ''' </summary>
    Private Function GetSelectedStockUnitLevel() As Integer
        Dim selectedUnit As String = (If(cmbUnit.Text, "")).Trim()
        If String.Equals(selectedUnit, UnitMedium, StringComparison.OrdinalIgnoreCase) Then
            Return 2
        ElseIf String.Equals(selectedUnit, UnitSmall, StringComparison.OrdinalIgnoreCase) Then
            Return 3
        Else
            Return 1
        End If
    End Function

    ''' <summary>
    ''' These conversions use the unit picked in cmbUnit, not the row's own unit.
    ''' LoadCurrentStockData uses this one to compare balances with the range filter.
    ''' </summary>
    Private Function ConvertSmallQtyToSelectedStockUnit(ByVal info As ProductUnitHelper.ProductUnitInfo, ByVal qtyInSmall As Decimal) As Decimal
        Return ProductUnitHelper.ConvertSmallQtyToUnitByLevel(info, qtyInSmall, GetSelectedStockUnitLevel())
    End Function

    Private Function ConvertSelectedStockQtyToSmall(ByVal info As ProductUnitHelper.ProductUnitInfo, ByVal qtyInSelectedUnit As Decimal) As Decimal
        Return ProductUnitHelper.ConvertUnitQtyToSmallByLevel(info, qtyInSelectedUnit, GetSelectedStockUnitLevel())
    End Function

    ''' <summary>
    ''' Falls back to the level 1 name when the product has no name for the chosen level. BtnSave
    ''' uses it only when the row itself yields no unit name.
    ''' </summary>
    Private Function GetSelectedStockUnitName(ByVal info As ProductUnitHelper.ProductUnitInfo) As String
        Dim unitName As String = ProductUnitHelper.GetUnitNameByLevel(info, GetSelectedStockUnitLevel()).Trim()
        If unitName = "" Then
            unitName = ProductUnitHelper.GetUnitNameByLevel(info, 1).Trim()
        End If
        Return unitName
    End Function

    ''' <summary>
    ''' Converts a price held for the product's default unit to the target level, rounded to 4
    ''' places.
    ''' </summary>
    Private Function ConvertStockPriceFromBaseUnit(ByVal info As ProductUnitHelper.ProductUnitInfo,
                                                   ByVal basePrice As Decimal,
                                                   ByVal defaultLevel As String,
                                                   ByVal targetLevel As Integer) As Decimal
        Return Math.Round(ProductUnitHelper.ConvertPriceFromDefaultUnitByLevel(info, basePrice, defaultLevel, targetLevel),
                          4,
                          MidpointRounding.AwayFromZero)
    End Function

    ''' <summary>
    ''' The inverse direction: turns a price shown for currentLevel into the price for the product's
    ''' default level by scaling with each level's factor to the small unit. Non-positive levels and
    ''' factors are replaced by 1. For example, 5 shown per medium unit, with 10 small per medium
    ''' and 100 small per default unit, gives 5 × 100 / 10 = 50.
    ''' </summary>
    Private Function ConvertStockDisplayedPriceToBase(ByVal info As ProductUnitHelper.ProductUnitInfo,
                                                      ByVal displayedPrice As Decimal,
                                                      ByVal defaultLevel As String,
                                                      ByVal currentLevel As Integer) As Decimal
        Dim canonicalLevel As Integer = ProductUnitHelper.LevelStringToInt(defaultLevel)
        If canonicalLevel <= 0 Then canonicalLevel = 1
        If currentLevel <= 0 Then currentLevel = 1

        Dim canonicalFactor As Decimal = ProductUnitHelper.GetFactorToSmall(info, canonicalLevel)
        Dim currentFactor As Decimal = ProductUnitHelper.GetFactorToSmall(info, currentLevel)
        If canonicalFactor <= 0 Then canonicalFactor = 1D
        If currentFactor <= 0 Then currentFactor = 1D

        Return Math.Round((displayedPrice * canonicalFactor) / currentFactor, 4, MidpointRounding.AwayFromZero)
    End Function

    ''' <summary>
    ''' Expresses a small-unit quantity in the product's default purchase or sales unit, so it can
    ''' be multiplied by a price held for that unit. With 24 small per default unit, 240 small gives
    ''' 10.
    ''' </summary>
    Private Function ConvertBaseQtyToPriceUnit(ByVal info As ProductUnitHelper.ProductUnitInfo,
                                               ByVal qtyInSmall As Decimal,
                                               ByVal defaultLevel As String) As Decimal
        Dim targetLevel As Integer = ProductUnitHelper.LevelStringToInt(defaultLevel)
        If targetLevel <= 0 Then targetLevel = 1

        Return Math.Round(ProductUnitHelper.ConvertSmallQtyToUnitByLevel(info, qtyInSmall, targetLevel), 4, MidpointRounding.AwayFromZero)
    End Function

    ''' <summary>
    ''' With an empty or Nothing reason, the note is just the title.
    ''' </summary>
    Private Function BuildStockAdjustmentNotes(ByVal priceChangeReason As String) As String
        Dim notes As String = AdjustmentNoteTitle
        priceChangeReason = (If(priceChangeReason, "")).Trim()

        If priceChangeReason <> "" Then
            notes += " - سبب تغيير سعر البيع: " & priceChangeReason
        End If

        Return notes
    End Function

    ''' <summary>
    ''' Asks for a mandatory reason until one is typed. An empty or cancelled InputBox leads to a
    ''' Yes/No question whose default button is No, so pressing Enter returns to the prompt. Only
    ''' Yes returns Nothing, which BtnSave treats as abandoning the save before any database work.
    ''' </summary>
    Private Function PromptForPriceChangeReason() As String
        Do
            Dim reason As String = InputBox("اكتب سبب تغيير سعر البيع قبل الحفظ.", PriceChangeReasonPromptTitle)
            reason = (If(reason, "")).Trim()

            If reason <> "" Then
                Return reason
            End If

            If MessageBox.Show("لازم تكتب سبب لتغيير سعر البيع. هل تريد إلغاء الحفظ؟",
                               PriceChangeReasonPromptTitle,
                               MessageBoxButtons.YesNo,
                               MessageBoxIcon.Question,
                               MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                Return Nothing
            End If
        Loop
    End Function

    ''' <summary>
    ''' Reads a cell as Decimal through Val, so Nothing and DBNull give 0 and non-numeric text gives
    ''' 0. Callers that must tell an empty cell from a real zero also check GetCellTextValue.
    ''' </summary>
    Private Function GetCellDecimalValue(row As DataGridViewRow, columnName As String) As Decimal
        If row Is Nothing OrElse row.Cells(columnName).Value Is Nothing OrElse row.Cells(columnName).Value Is DBNull.Value Then Return 0D
        Return Val(row.Cells(columnName).Value)
    End Function

    Private Function GetCellTextValue(row As DataGridViewRow, columnName As String) As String
        If row Is Nothing OrElse row.Cells(columnName).Value Is Nothing OrElse row.Cells(columnName).Value Is DBNull.Value Then Return ""
        Return row.Cells(columnName).Value.ToString().Trim()
    End Function

    ''' <summary>
    ''' Works out which unit level a row is shown in. It tries, in turn, colUnitLevel, then the
    ''' combo cell value (which holds the level number once RefreshStockRowUnitCell has bound it),
    ''' then a lookup of the unit name text, then the cmbUnit level, and finally 1. A row without a
    ''' product id uses the cmbUnit level, and the new-row placeholder gives 0.
    ''' </summary>
    Private Function GetStockRowUnitLevel(row As DataGridViewRow, Optional info As ProductUnitHelper.ProductUnitInfo = Nothing) As Integer
        If row Is Nothing OrElse row.IsNewRow Then Return 0

        Dim rowLevel As Integer = Val(row.Cells("colUnitLevel").Value)
        If rowLevel > 0 Then Return rowLevel

        If row.Cells("colUnitName").Value IsNot Nothing AndAlso Integer.TryParse(row.Cells("colUnitName").Value.ToString(), rowLevel) Then
            Return rowLevel
        End If

        Dim productId As Integer = Val(row.Cells("Column9").Value)
        If productId <= 0 Then Return GetSelectedStockUnitLevel()

        If info Is Nothing Then
            ' Callers that already hold the unit info pass it in, so it is not loaded again for
            ' the same row.
            info = ProductUnitHelper.LoadProductUnitInfo(productId)
        End If

        rowLevel = ProductUnitHelper.GetLevelByUnitName(info, GetCellTextValue(row, "colUnitName"))
        If rowLevel <= 0 Then rowLevel = GetSelectedStockUnitLevel()
        If rowLevel <= 0 Then rowLevel = 1
        Return rowLevel
    End Function

    Private Function GetStockRowUnitName(row As DataGridViewRow, Optional info As ProductUnitHelper.ProductUnitInfo = Nothing) As String
        If row Is Nothing OrElse row.IsNewRow Then Return ""

        Dim productId As Integer = Val(row.Cells("Column9").Value)
        If productId <= 0 Then Return ""

        If info Is Nothing Then
            info = ProductUnitHelper.LoadProductUnitInfo(productId)
        End If

        Return ProductUnitHelper.GetUnitNameByLevel(info, GetStockRowUnitLevel(row, info))
    End Function

    ''' <summary>
    ''' Binds the row's unit combo to the product's own units, shown by DisplayName and valued by
    ''' UnitLevel, and then selects a level. If the product lacks the requested level, the first
    ''' unit in its table is used. A product with no units leaves the cell untouched. The guard flag
    ''' stops the value assignments from reaching ApplyStockRowUnitChange through
    ''' dgw_CellValueChanged.
    ''' </summary>
    Private Sub RefreshStockRowUnitCell(row As DataGridViewRow, Optional info As ProductUnitHelper.ProductUnitInfo = Nothing, Optional desiredLevel As Integer = 0)
        If row Is Nothing OrElse row.IsNewRow Then Return

        Dim productId As Integer = Val(row.Cells("Column9").Value)
        If productId <= 0 Then Return

        Dim unitCell = TryCast(row.Cells("colUnitName"), DataGridViewComboBoxCell)
        If unitCell Is Nothing Then Return

        If info Is Nothing Then info = ProductUnitHelper.LoadProductUnitInfo(productId)

        Dim unitsTable As DataTable = ProductUnitHelper.GetUnitsDataTable(info)
        If unitsTable.Rows.Count = 0 Then Return

        Dim targetLevel As Integer = desiredLevel
        If targetLevel <= 0 Then targetLevel = GetStockRowUnitLevel(row, info)

        Dim hasTargetLevel As Boolean = False
        For Each unitRow As DataRow In unitsTable.Rows
            If CInt(unitRow("UnitLevel")) = targetLevel Then
                hasTargetLevel = True
                Exit For
            End If
        Next

        If Not hasTargetLevel Then
            targetLevel = CInt(unitsTable.Rows(0)("UnitLevel"))
        End If

        Try
            _isChangingStockUnit = True
            ' Clearing DataSource first lets DisplayMember and ValueMember be set again before the
            ' new table is attached.
            unitCell.DataSource = Nothing
            unitCell.DisplayMember = "DisplayName"
            unitCell.ValueMember = "UnitLevel"
            unitCell.DataSource = unitsTable
            ' colUnitLevel and the combo value are kept equal, and GetStockRowUnitLevel reads
            ' colUnitLevel first.
            row.Cells("colUnitLevel").Value = targetLevel
            row.Cells("colUnitName").Value = targetLevel
        Finally
            _isChangingStockUnit = False
        End Try
    End Sub

    ''' <summary>
    ''' Returns the row's current base quantity from colCurrentQtyBase. A stored zero is kept when
    ''' the cell holds text; only an empty cell triggers the fallback. The fallback converts the
    ''' displayed Column7 quantity from the given level, or from the row's own level when the given
    ''' one is outside 1 to 3, and caches the result in the cell.
    ''' </summary>
    Private Function GetStockRowCurrentQtyBase(row As DataGridViewRow, info As ProductUnitHelper.ProductUnitInfo, Optional unitLevel As Integer = 0) As Decimal
        Dim qtyBase As Decimal = GetCellDecimalValue(row, "colCurrentQtyBase")
        If qtyBase <> 0 OrElse GetCellTextValue(row, "colCurrentQtyBase") <> "" Then
            Return Math.Round(qtyBase, 4, MidpointRounding.AwayFromZero)
        End If

        If unitLevel < 1 OrElse unitLevel > 3 Then
            unitLevel = GetStockRowUnitLevel(row, info)
        End If

        Dim fallbackBase As Decimal = ProductUnitHelper.ConvertUnitQtyToSmallByLevel(info, GetCellDecimalValue(row, "Column7"), unitLevel)
        row.Cells("colCurrentQtyBase").Value = Math.Round(fallbackBase, 4, MidpointRounding.AwayFromZero)
        Return Math.Round(fallbackBase, 4, MidpointRounding.AwayFromZero)
    End Function

    ''' <summary>
    ''' Same rule as GetStockRowCurrentQtyBase, applied to the new quantity, with colNewQty as the
    ''' fallback source.
    ''' </summary>
    Private Function GetStockRowNewQtyBase(row As DataGridViewRow, info As ProductUnitHelper.ProductUnitInfo, Optional unitLevel As Integer = 0) As Decimal
        Dim qtyBase As Decimal = GetCellDecimalValue(row, "colNewQtyBase")
        If qtyBase <> 0 OrElse GetCellTextValue(row, "colNewQtyBase") <> "" Then
            Return Math.Round(qtyBase, 4, MidpointRounding.AwayFromZero)
        End If

        If unitLevel < 1 OrElse unitLevel > 3 Then
            unitLevel = GetStockRowUnitLevel(row, info)
        End If

        Dim fallbackBase As Decimal = ProductUnitHelper.ConvertUnitQtyToSmallByLevel(info, GetCellDecimalValue(row, "colNewQty"), unitLevel)
        row.Cells("colNewQtyBase").Value = Math.Round(fallbackBase, 4, MidpointRounding.AwayFromZero)
        Return Math.Round(fallbackBase, 4, MidpointRounding.AwayFromZero)
    End Function

    ''' <summary>
    ''' Recomputes colNewQtyBase from the typed colNewQty in the row's unit. It must run after every
    ''' change to colNewQty, because saving and unit switching read the base cell first. Without a
    ''' product id, the typed figure is stored as the base unchanged. For example, 3 entered in a
    ''' medium unit with 12 small per medium stores 36.
    ''' </summary>
    Private Sub SyncStockRowNewQtyBase(row As DataGridViewRow)
        If row Is Nothing OrElse row.IsNewRow Then Return

        Dim productId As Integer = Val(row.Cells("Column9").Value)
        If productId <= 0 Then
            row.Cells("colNewQtyBase").Value = Math.Round(GetCellDecimalValue(row, "colNewQty"), 4, MidpointRounding.AwayFromZero)
            Return
        End If

        Dim info As ProductUnitHelper.ProductUnitInfo = ProductUnitHelper.LoadProductUnitInfo(productId)
        Dim unitLevel As Integer = GetStockRowUnitLevel(row, info)
        If unitLevel <= 0 Then unitLevel = GetSelectedStockUnitLevel()
        Dim newQtyBase As Decimal = ProductUnitHelper.ConvertUnitQtyToSmallByLevel(info, GetCellDecimalValue(row, "colNewQty"), unitLevel)
        row.Cells("colNewQtyBase").Value = Math.Round(newQtyBase, 4, MidpointRounding.AwayFromZero)
    End Sub

    ''' <summary>
    ''' The base price cells are filled at load from Product.CostPrice and Product.SellingPrice,
    ''' without any unit conversion.
    ''' </summary>
    Private Function GetStockRowBaseCostPrice(row As DataGridViewRow) As Decimal
        Return Math.Round(GetCellDecimalValue(row, "colCostPriceBase"), 4, MidpointRounding.AwayFromZero)
    End Function

    Private Function GetStockRowBaseSellingPrice(row As DataGridViewRow) As Decimal
        Return Math.Round(GetCellDecimalValue(row, "colSellingPriceBase"), 4, MidpointRounding.AwayFromZero)
    End Function

    ''' <summary>
    ''' When no new cost was recorded, the old base cost is used and written back, so the row's
    ''' closing value uses the old cost.
    ''' </summary>
    Private Function GetStockRowBaseNewCostPrice(row As DataGridViewRow) As Decimal
        Dim newCostPriceBase As Decimal = GetCellDecimalValue(row, "colNewCostPriceBase")
        If newCostPriceBase = 0D AndAlso GetCellTextValue(row, "colNewCostPriceBase") = "" Then
            newCostPriceBase = GetStockRowBaseCostPrice(row)
            row.Cells("colNewCostPriceBase").Value = Math.Round(newCostPriceBase, 4, MidpointRounding.AwayFromZero)
        End If

        Return Math.Round(newCostPriceBase, 4, MidpointRounding.AwayFromZero)
    End Function

    ''' <summary>
    ''' Converts colNewPrice, read in the row's unit level, to the product's default purchase unit
    ''' and stores it in colNewCostPriceBase. A row without a product id copies the typed figure
    ''' instead.
    ''' </summary>
    Private Sub SyncStockRowNewCostPriceBase(row As DataGridViewRow)
        If row Is Nothing OrElse row.IsNewRow Then Return

        Dim productId As Integer = Val(row.Cells("Column9").Value)
        If productId <= 0 Then
            row.Cells("colNewCostPriceBase").Value = Math.Round(GetCellDecimalValue(row, "colNewPrice"), 4, MidpointRounding.AwayFromZero)
            Return
        End If

        Dim info As ProductUnitHelper.ProductUnitInfo = ProductUnitHelper.LoadProductUnitInfo(productId)
        Dim unitLevel As Integer = GetStockRowUnitLevel(row, info)
        Dim newPriceBase As Decimal = ConvertStockDisplayedPriceToBase(info, GetCellDecimalValue(row, "colNewPrice"), info.DefaultPurchaseUnit, unitLevel)
        row.Cells("colNewCostPriceBase").Value = newPriceBase
    End Sub

    ''' <summary>
    ''' Switches a row to another unit without changing the stock it represents. The base quantities
    ''' are read first, using the previous level for any fallback, and only then are the level and
    ''' display cells rewritten from them. In the other order, an old display figure would be read
    ''' in the new unit. For example, a base of 36 with 12 small per medium shows 3 in medium and 36
    ''' in small, and the base stays 36 throughout.
    ''' </summary>
    Private Sub ApplyStockRowUnitChange(row As DataGridViewRow, newLevel As Integer)
        If row Is Nothing OrElse row.IsNewRow Then Return

        Dim productId As Integer = Val(row.Cells("Column9").Value)
        If productId <= 0 Then Return

        Dim info As ProductUnitHelper.ProductUnitInfo = ProductUnitHelper.LoadProductUnitInfo(productId)
        Dim previousLevel As Integer = Val(row.Cells("colUnitLevel").Value)
        If previousLevel <= 0 Then previousLevel = GetStockRowUnitLevel(row, info)
        If previousLevel <= 0 Then previousLevel = 1
        If newLevel <= 0 Then newLevel = GetSelectedStockUnitLevel()
        If newLevel <= 0 Then newLevel = 1

        Dim previousUnitName As String = ProductUnitHelper.GetUnitNameByLevel(info, previousLevel)
        If previousUnitName = "" Then previousUnitName = ProductUnitHelper.GetUnitNameByLevel(info, 1)

        Dim newUnitName As String = ProductUnitHelper.GetUnitNameByLevel(info, newLevel)
        If newUnitName = "" Then newUnitName = ProductUnitHelper.GetUnitNameByLevel(info, 1)

        Dim currentQtyBase As Decimal = GetStockRowCurrentQtyBase(row, info, previousLevel)
        Dim newQtyBase As Decimal = GetStockRowNewQtyBase(row, info, previousLevel)

        Try
            _isChangingStockUnit = True
            row.Cells("colUnitLevel").Value = newLevel
            row.Cells("colUnitName").Value = newLevel
            row.Cells("Column7").Value = Math.Round(ProductUnitHelper.ConvertSmallQtyToUnitByLevel(info, currentQtyBase, newLevel), 4, MidpointRounding.AwayFromZero)
            row.Cells("colNewQty").Value = Math.Round(ProductUnitHelper.ConvertSmallQtyToUnitByLevel(info, newQtyBase, newLevel), 4, MidpointRounding.AwayFromZero)
            row.Cells("colCurrentQtyBase").Value = Math.Round(currentQtyBase, 4, MidpointRounding.AwayFromZero)
            row.Cells("colNewQtyBase").Value = Math.Round(newQtyBase, 4, MidpointRounding.AwayFromZero)
        Finally
            _isChangingStockUnit = False
        End Try
    End Sub

    ''' <summary>
    ''' True only when the amount, rounded to 4 places, is above zero; negative balances count as
    ''' not visible.
    ''' </summary>
    Private Function HasVisibleDisplayedBalance(ByVal qtyInSelectedUnit As Decimal) As Boolean
        Return Math.Round(qtyInSelectedUnit, 4, MidpointRounding.AwayFromZero) > 0
    End Function

    ''' <summary>
    ''' Refills cmbWarehouse after confirming that the warehouse, stock movement and stock
    ''' adjustment schemas exist. If any of these checks fails, the combo is left as it was. Outside
    ''' Billing mode, the purchase default warehouse is selected; in Billing mode, the Load handler
    ''' copies the sales form's warehouse instead. Finally clears the loading flag even on the early
    ''' returns.
    ''' </summary>
    Private Sub LoadWarehouseFilter()
        warehouseFilterLoading = True

        Try
            If Not WarehouseHelper.EnsureWarehouseSchema(cs) Then Return
            If Not StockMovementHelper.EnsureStockMovementSchema(cs) Then Return
            If Not StockMovementHelper.EnsureStockAdjustmentSchema(cs) Then Return

            WarehouseHelper.LoadWarehousesIntoCombo(cmbWarehouse, cs, "", Nothing, False)
            If lblSet.Text <> "Billing" Then
                WarehouseHelper.SelectDefaultWarehouseInCombo(cmbWarehouse, cs, "Purchase")
            End If
        Finally
            warehouseFilterLoading = False
        End Try
    End Sub

    ''' <summary>
    ''' Makes exactly four columns editable (colUnitName, colNewQty, colNewExpiry and colNewPrice)
    ''' and every other column read-only. The negated part of the condition is True when the name is
    ''' one of the first three.
    ''' </summary>
    Private Sub EnsureExtraColumns()
        For Each col As DataGridViewColumn In dgw.Columns
            If Not (col.Name <> "colUnitName" AndAlso col.Name <> "colNewQty" AndAlso col.Name <> "colNewExpiry") OrElse col.Name = "colNewPrice" Then
                col.ReadOnly = False
            Else
                col.ReadOnly = True
            End If
        Next
    End Sub

    ''' <summary>
    ''' Column3, the old cost, is hidden. Prices and quantities display two decimals while the cells
    ''' keep their full values.
    ''' </summary>
    Private Sub ApplyGridFormatting()
        If dgw.Columns.Count = 0 Then Return

        If dgw.Columns.Contains("Column3") Then
            dgw.Columns("Column3").HeaderText = "التكلفة القديمة"
            dgw.Columns("Column3").Visible = False
        End If
        If dgw.Columns.Contains("Column4") Then
            dgw.Columns("Column4").HeaderText = "سعر البيع الحالي"
        End If
        If dgw.Columns.Contains("colNewPrice") Then
            dgw.Columns("colNewPrice").HeaderText = "سعر البيع الجديد"
            dgw.Columns("colNewPrice").Visible = True
        End If
        If dgw.Columns.Contains("colUnitName") Then
            dgw.Columns("colUnitName").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            dgw.Columns("colUnitName").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        End If
        If dgw.Columns.Contains("Column3") Then
            dgw.Columns("Column3").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
            dgw.Columns("Column3").DefaultCellStyle.Format = "0.00"
            dgw.Columns("Column3").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        End If
        If dgw.Columns.Contains("Column4") Then
            dgw.Columns("Column4").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
            dgw.Columns("Column4").DefaultCellStyle.Format = "0.00"
            dgw.Columns("Column4").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        End If
        If dgw.Columns.Contains("Column11") Then
            dgw.Columns("Column11").DefaultCellStyle.Format = "MM/yyyy"
            dgw.Columns("Column11").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
        End If
        If dgw.Columns.Contains("Column7") Then
            dgw.Columns("Column7").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
            dgw.Columns("Column7").DefaultCellStyle.Format = "0.00"
            dgw.Columns("Column7").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        End If
        If dgw.Columns.Contains("colNewQty") Then
            dgw.Columns("colNewQty").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
            dgw.Columns("colNewQty").DefaultCellStyle.Format = "0.00"
            dgw.Columns("colNewQty").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        End If
        If dgw.Columns.Contains("colNewExpiry") Then
            dgw.Columns("colNewExpiry").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
        End If
        If dgw.Columns.Contains("colNewPrice") Then
            dgw.Columns("colNewPrice").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
            dgw.Columns("colNewPrice").DefaultCellStyle.Format = "0.00"
            dgw.Columns("colNewPrice").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the grid from the StockMovement ledger. The filters are validated first. A locked
    ''' selected warehouse empties the grid, and with no warehouse selected, locked warehouses are
    ''' excluded in SQL. The server groups movements into one row per product and expiry, summing
    ''' SignedQty into a base quantity. Name and barcode filters run in SQL, while the zero check,
    ''' balance range and expiry window run per row in the loop. Each added row gets its base
    ''' figures first; its display cells are then derived through RefreshStockRowUnitCell and
    ''' ApplyStockRowUnitChange.
    ''' </summary>
    Private Sub LoadCurrentStockData()
        ' Returns while the form is still loading, so events fired during setup, such as selecting
        ' the default unit, do not query the database.
        If isFormLoading Then Return
        Try
            EnsureExtraColumns()
            Dim balanceFrom As Nullable(Of Decimal) = Nothing
            Dim balanceTo As Nullable(Of Decimal) = Nothing
            Dim expiryMonths As Nullable(Of Integer) = Nothing
            If Not TryGetBalanceFilterRange(balanceFrom, balanceTo) Then Return
            If Not TryGetExpiryMonthsFilter(expiryMonths) Then Return
            ' In Billing mode, the lock check receives the active sales form; otherwise it
            ' receives Nothing.
            Dim targetSalesForm As Form = If(lblSet.Text = "Billing", frmPOS.GetActiveSalesForm(), Nothing)
            Dim selectedWarehouseId As Nullable(Of Integer) = GetSelectedWarehouseFilterId()
            If selectedWarehouseId.HasValue AndAlso
               Not WarehouseLockHelper.EnsureWarehouseUnlocked(Me, selectedWarehouseId, targetSalesForm) Then
                dgw.Rows.Clear()
                UpdateZeroBalancesButtonState()
                Return
            End If
            ' Locked ids matter only when all warehouses are listed, because a selected warehouse
            ' was already checked above. Movements with a NULL WarehouseID count as warehouse 0
            ' for this exclusion.
            Dim lockedWarehouseIds As List(Of Integer) = If(selectedWarehouseId.HasValue,
                                                            New List(Of Integer)(),
                                                            WarehouseLockHelper.GetLockedWarehouseIdsHiddenFromForm(cs, Me, Nothing))
            Using conn As New SqlConnection(cs)
                conn.Open()
                Dim warehouseId As Nullable(Of Integer) = GetSelectedWarehouseFilterId()
                Dim includeOutOfStock As Boolean = checkboxoutofstocck IsNot Nothing AndAlso checkboxoutofstocck.Checked
                Dim havingClause As String = ""

                ' Without the out-of-stock option, groups whose exact sum is zero are dropped on
                ' the server.
                If Not includeOutOfStock Then
                    havingClause = " HAVING SUM(ISNULL(SignedQty,0)) <> 0 "
                End If

                Dim stockSourceSql As String
                If warehouseId.HasValue Then
                    ' One row per product and expiry, with NULL expiries forming their own group.
                    ' MAX picks a single barcode when a group's movements carry different ones.
                    stockSourceSql = "(SELECT ProductID, " &
                                     "MAX(RTRIM(ISNULL(Barcode, ''))) AS Barcode, " &
                                     "ExpiryDate, " &
                                     "SUM(ISNULL(SignedQty,0)) AS QtyBase " &
                                     "FROM dbo.StockMovement " &
                                     "WHERE WarehouseID = @WarehouseID " &
                                     "GROUP BY ProductID, ExpiryDate " & havingClause & ") StockData "
                Else
                    stockSourceSql = "(SELECT ProductID, " &
                                     "MAX(RTRIM(ISNULL(Barcode, ''))) AS Barcode, " &
                                     "ExpiryDate, " &
                                     "SUM(ISNULL(SignedQty,0)) AS QtyBase " &
                                     "FROM dbo.StockMovement " &
                                     If(lockedWarehouseIds.Count > 0, "WHERE ISNULL(WarehouseID,0) NOT IN (" & String.Join(",", lockedWarehouseIds) & ") ", "") &
                                     "GROUP BY ProductID, ExpiryDate " & havingClause & ") StockData "
                End If

                Dim sql As String =
                    "SELECT Product.PID, RTRIM(Product.ProductCode), " & AppRuntimeSettings.ProductDisplayNameSql("Product") & ", Product.CostPrice, Product.SellingPrice, Product.Discount, Product.VAT, CAST(StockData.QtyBase AS DECIMAL(18,4)) AS QtyBase, " &
                    "RTRIM(Product.SellingPrice2), StockData.ExpiryDate, StockData.Barcode " &
                    "FROM Product " &
                    "INNER JOIN " & stockSourceSql &
                    "ON Product.PID = StockData.ProductID " &
                    "WHERE 1=1 "

                ' The search pattern from ProductSearchHelper is matched against ProductName,
                ' product_name_ar and, when that column exists, Alias.
                If txtProductName.Text.Trim <> "" Then
                    sql &= " AND (Product.ProductName LIKE @ProductName OR ISNULL(Product.product_name_ar, N'') LIKE @ProductName "
                    If ProductHasAliasColumn() Then
                        sql &= " OR Product.Alias LIKE @ProductName "
                    End If
                    sql &= ") "
                End If

                If txtBarcode.Text.Trim <> "" Then
                    ' The barcode text must equal the group's barcode, the product barcode or the
                    ' product code.
                    sql &= " AND (StockData.Barcode = @Barcode OR Product.Barcode = @Barcode OR Product.ProductCode = @Barcode) "
                End If
                sql &= " ORDER BY Product.ProductCode "

                Using cmd As New SqlCommand(sql, conn)
                    If warehouseId.HasValue Then
                        cmd.Parameters.AddWithValue("@WarehouseID", warehouseId.Value)
                    End If
                    If txtProductName.Text.Trim <> "" Then
                        cmd.Parameters.AddWithValue("@ProductName", ProductSearchHelper.BuildProductSearchPattern(txtProductName.Text.Trim(), True))
                    End If
                    If txtBarcode.Text.Trim <> "" Then
                        cmd.Parameters.AddWithValue("@Barcode", txtBarcode.Text.Trim)
                    End If
                    ' CloseConnection closes the connection when the reader is disposed.
                    Using ar As SqlDataReader = cmd.ExecuteReader(CommandBehavior.CloseConnection)
                        dgw.Rows.Clear()
                        If dgw.Columns.Contains("Column2") Then
                            dgw.Columns("Column2").HeaderText = AppRuntimeSettings.ProductDisplayNameHeader(AppRuntimeSettings.GetItemNameDisplayLanguage())
                        End If
                        Dim itemCount As Integer = 0
                        While ar.Read
                            Dim productId As Integer = Val(ar.Item(0))
                            Dim info = ProductUnitHelper.LoadProductUnitInfo(productId)
                            Dim qtyBase As Decimal = CDec(Val(ar.Item(7)))
                            Dim qtyInSelectedUnit As Decimal = ConvertSmallQtyToSelectedStockUnit(info, qtyBase)
                            Dim qtyInSelectedUnitRounded As Decimal = Math.Round(qtyInSelectedUnit, 4, MidpointRounding.AwayFromZero)
                            ' Sums that only round to zero at 4 places, such as a leftover of
                            ' 0.00001, are dropped here even though the server's HAVING kept them.
                            If Not includeOutOfStock AndAlso Math.Round(qtyBase, 4, MidpointRounding.AwayFromZero) = 0D Then
                                Continue While
                            End If

                            ' The balance limits are compared with the quantity in the cmbUnit
                            ' unit, not with the base figure. With medium selected and 12 small
                            ' per medium, a base of 36 is 3, so a From of 5 skips the row.
                            If balanceFrom.HasValue AndAlso qtyInSelectedUnitRounded < balanceFrom.Value Then
                                Continue While
                            End If

                            If balanceTo.HasValue AndAlso qtyInSelectedUnitRounded > balanceTo.Value Then
                                Continue While
                            End If

                            If Not IsExpiryWithinMonths(ar.Item(9), expiryMonths) Then
                                Continue While
                            End If

                            Dim rowIndex As Integer = dgw.Rows.Add()
                            Dim row = dgw.Rows(rowIndex)
                            row.Cells("Column9").Value = productId
                            row.Cells("Column1").Value = ar.Item(1)
                            row.Cells("Column2").Value = ar.Item(2)
                            ' The base price cells keep 4 decimals for saving, while Column3 and
                            ' Column4 hold 2-decimal copies for display and for
                            ' SelectCurrentStockRow. colNewPrice starts at the current selling
                            ' price, so an untouched row shows no price change.
                            row.Cells("colCostPriceBase").Value = Math.Round(CDec(ar.Item(3)), 4, MidpointRounding.AwayFromZero)
                            row.Cells("colSellingPriceBase").Value = Math.Round(CDec(ar.Item(4)), 4, MidpointRounding.AwayFromZero)
                            row.Cells("colNewCostPriceBase").Value = Math.Round(CDec(ar.Item(3)), 4, MidpointRounding.AwayFromZero)
                            row.Cells("Column3").Value = Math.Round(CDec(ar.Item(3)), 2, MidpointRounding.AwayFromZero)
                            row.Cells("Column4").Value = Math.Round(CDec(ar.Item(4)), 2, MidpointRounding.AwayFromZero)
                            row.Cells("colNewPrice").Value = Math.Round(CDec(ar.Item(4)), 4, MidpointRounding.AwayFromZero)
                            ' The current and new base quantities start equal, so a row counts as
                            ' changed only after an edit.
                            row.Cells("colCurrentQtyBase").Value = Math.Round(qtyBase, 4, MidpointRounding.AwayFromZero)
                            row.Cells("colNewQtyBase").Value = Math.Round(qtyBase, 4, MidpointRounding.AwayFromZero)
                            row.Cells("DiscountHidden").Value = If(ar.IsDBNull(5), 0D, Math.Round(CDec(ar.Item(5)), 2))
                            row.Cells("VATHidden").Value = If(ar.IsDBNull(6), 0D, Math.Round(CDec(ar.Item(6)), 2))
                            row.Cells("SellingPrice2Hidden").Value = If(ar.IsDBNull(8), 0D, Math.Round(CDec(Val(ar.Item(8))), 2))
                            ' Column11 keeps the exact DateTime from the ledger, which BtnSave
                            ' needs to find the same bucket again. colNewExpiry gets the editable
                            ' MM/yyyy text. A row without an expiry gets empty strings in both
                            ' cells.
                            If Not ar.IsDBNull(9) Then
                                Dim expiry As DateTime = Convert.ToDateTime(ar.Item(9))
                                row.Cells("Column11").Value = expiry
                                row.Cells("colNewExpiry").Value = expiry.ToString("MM/yyyy")
                            Else
                                row.Cells("Column11").Value = ""
                                row.Cells("colNewExpiry").Value = ""
                            End If
                            ' The group's barcode travels on row.Tag and is handed to the sales
                            ' screens when a row is selected.
                            row.Tag = If(ar.IsDBNull(10), "", ar.Item(10).ToString().Trim())

                            ' The combo is bound asking for the cmbUnit level.
                            ' ApplyStockRowUnitChange then fills Column7 and colNewQty from the
                            ' base cells in whichever level the binding settled on.
                            RefreshStockRowUnitCell(row, info, GetSelectedStockUnitLevel())
                            ApplyStockRowUnitChange(row, GetStockRowUnitLevel(row, info))
                            itemCount += 1
                        End While
                        lblCount.Text = ItemsCountPrefix & itemCount.ToString("N0")
                    End Using
                End Using
            End Using
            ApplyGridFormatting()
            UpdateZeroBalancesButtonState()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Public entry point for reloading the grid with the current filters.
    ''' </summary>
    Public Sub ReloadCurrentStockData()
        LoadCurrentStockData()
    End Sub
    ''' <summary>
    ''' True from construction until the Load handler finishes. LoadCurrentStockData and
    ''' cmbUnit_SelectedIndexChanged do nothing while it is set.
    ''' </summary>
    Dim isFormLoading As Boolean = True
    ''' <summary>
    ''' Set by Reset when it runs before the form has a window handle, so the next Load does not
    ''' refill the warehouses again. Load clears it.
    ''' </summary>
    Private _warehousesLoadedByReset As Boolean = False

    ''' <summary>
    ''' Prepares the form without loading stock itself. It fills warehouses unless Reset just did,
    ''' fills cmbUnit and selects the large unit, and in Billing mode selects the active sales
    ''' form's warehouse. isFormLoading covers these steps, so the change events they raise do not
    ''' query the database. The perf timer is disposed at the end.
    ''' </summary>
    Private Sub frmLogs_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim loadTimer As IDisposable = OpenPerfTrace.StepTimer("StockAdjust", "Load")
        isFormLoading = True
        If Not _warehousesLoadedByReset Then
            LoadWarehouseFilter()
        End If
        _warehousesLoadedByReset = False
        cmbUnit.Items.Clear()
        cmbUnit.Items.AddRange(New Object() {UnitSmall, UnitMedium, UnitLarge})
        cmbUnit.SelectedItem = UnitLarge
        If lblSet.Text = "Billing" Then
            Dim targetSalesForm As frmPOS = frmPOS.GetActiveSalesForm()
            WarehouseHelper.SelectWarehouseInCombo(
                cmbWarehouse,
                WarehouseHelper.GetSelectedWarehouseId(If(targetSalesForm Is Nothing, Nothing, targetSalesForm.cmbstore)),
                WarehouseHelper.GetSelectedWarehouseName(If(targetSalesForm Is Nothing, Nothing, targetSalesForm.cmbstore)))
        End If
        dgw.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        dgw.MultiSelect = False
        dgw.ReadOnly = False
        EnsureExtraColumns()
        ApplyGridFormatting()
        isFormLoading = False
        UpdateZeroBalancesButtonState()
        loadTimer.Dispose()
    End Sub

    Private Sub dgw_MouseClick(sender As Object, e As MouseEventArgs)
    End Sub

    ''' <summary>
    ''' After an edit, four digits in colNewExpiry are read as MMyy and rewritten as a day-01 date
    ''' string with a year starting with 20. GetExpiryDisplayKey later reduces that string back to
    ''' MM/yyyy. Quantity and price entries are rounded to 2 decimals, and a quantity edit also
    ''' refreshes colNewQtyBase.
    ''' </summary>
    Private Sub dgw_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles dgw.CellEndEdit

        If e.RowIndex < 0 Then Return

        If dgw.Columns(e.ColumnIndex).Name = "colNewExpiry" Then
            Dim val = dgw.Rows(e.RowIndex).Cells(e.ColumnIndex).Value

            If val IsNot Nothing Then
                Dim txt As String = val.ToString().Trim()

                If txt.Length = 4 AndAlso IsNumeric(txt) Then

                    Dim monthPart As String = txt.Substring(0, 2)
                    Dim yearPart As String = "20" & txt.Substring(2, 2)

                    dgw.Rows(e.RowIndex).Cells(e.ColumnIndex).Value =
                        "01/" & monthPart & "/" & yearPart
                End If
            End If
        ElseIf dgw.Columns(e.ColumnIndex).Name = "colNewQty" OrElse
               dgw.Columns(e.ColumnIndex).Name = "colNewPrice" Then
            Dim valDec = dgw.Rows(e.RowIndex).Cells(e.ColumnIndex).Value
            If valDec IsNot Nothing AndAlso IsNumeric(valDec) Then
                dgw.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = Math.Round(CDec(valDec), 2)
            End If
            If dgw.Columns(e.ColumnIndex).Name = "colNewQty" Then
                SyncStockRowNewQtyBase(dgw.Rows(e.RowIndex))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Checks a typed new quantity in the row's unit. It must not be negative and must be whole.
    ''' For a non-zero amount, the row's unit must also hold a whole number of small units. For
    ''' example, with 2.5 small per medium, 3 medium would be 7.5 small, so the entry is refused and
    ''' the message points to the small unit. Returns False with a message describing the first
    ''' failure.
    ''' </summary>
    Private Function ValidateNewQtyEntry(ByVal row As DataGridViewRow, ByVal qty As Decimal, ByRef message As String) As Boolean
        message = ""

        If qty < 0 Then
            message = "الكمية الجديدة مينفعش تكون بالسالب."
            Return False
        End If

        If qty <> Math.Truncate(qty) Then
            message = "الكمية الجديدة لازم تكون رقم صحيح." & vbCrLf &
                      "لو عايز جزء من العلبة، غيّر الوحدة في السطر للوحدة المتوسطة أو الصغرى واكتب العدد."
            Return False
        End If

        Dim productId As Integer = Val(row.Cells("Column9").Value)
        If productId > 0 AndAlso qty <> 0 Then
            Dim info = ProductUnitHelper.LoadProductUnitInfo(productId)
            Dim unitLevel As Integer = GetStockRowUnitLevel(row, info)
            Dim factor As Decimal = ProductUnitHelper.GetFactorToSmall(info, unitLevel)
            If factor <> Math.Truncate(factor) Then
                message = "الوحدة «" & ProductUnitHelper.GetUnitNameByLevel(info, unitLevel) &
                          "» في الصنف ده مش بتساوي عدد صحيح من «" & ProductUnitHelper.GetUnitNameByLevel(info, 3) &
                          "» (" & factor.ToString("0.####") & ")." & vbCrLf &
                          "عشان الرصيد ميبقاش فيه كسور، اختار الوحدة «" & ProductUnitHelper.GetUnitNameByLevel(info, 3) &
                          "» في السطر واكتب العدد بيها."
                Return False
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Runs only while the user is editing colNewQty, and an empty entry passes. Parsing tries the
    ''' current culture, then the invariant one. Setting e.Cancel keeps the user in the cell until
    ''' the value is acceptable.
    ''' </summary>
    Private Sub dgw_CellValidating(sender As Object, e As DataGridViewCellValidatingEventArgs) Handles dgw.CellValidating
        If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return
        If dgw.Columns(e.ColumnIndex).Name <> "colNewQty" Then Return

        Dim row As DataGridViewRow = dgw.Rows(e.RowIndex)
        If row Is Nothing OrElse row.IsNewRow OrElse Not dgw.IsCurrentCellInEditMode Then Return

        Dim text As String = (If(e.FormattedValue, "")).ToString().Trim()
        If text = "" Then Return

        Dim qty As Decimal
        If Not Decimal.TryParse(text, System.Globalization.NumberStyles.Number, Globalization.CultureInfo.CurrentCulture, qty) AndAlso
           Not Decimal.TryParse(text, System.Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, qty) Then
            MessageBox.Show("اكتب رقم صحيح.", "الكمية الجديدة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            e.Cancel = True
            Return
        End If

        Dim warnMessage As String = ""
        If Not ValidateNewQtyEntry(row, qty, warnMessage) Then
            MessageBox.Show(warnMessage, "الكمية الجديدة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            e.Cancel = True
        End If
    End Sub
    ''' <summary>
    ''' Reacts only to user edits, since the guard flag filters out values written by code. A unit
    ''' combo change carries the level number as its value and is applied to the row. A quantity
    ''' change refreshes the base cell.
    ''' </summary>
    Private Sub dgw_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles dgw.CellValueChanged
        If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return

        Dim row As DataGridViewRow = dgw.Rows(e.RowIndex)
        If row Is Nothing OrElse row.IsNewRow Then Return
        If _isChangingStockUnit Then Return

        Dim columnName As String = dgw.Columns(e.ColumnIndex).Name
        If columnName = "colUnitName" Then
            Dim newLevel As Integer = 0
            If row.Cells("colUnitName").Value IsNot Nothing Then Integer.TryParse(row.Cells("colUnitName").Value.ToString(), newLevel)
            ApplyStockRowUnitChange(row, newLevel)
        ElseIf columnName = "colNewQty" Then
            SyncStockRowNewQtyBase(row)
        End If
    End Sub


    ''' <summary>
    ''' Combo edits are committed as soon as the selection changes, so CellValueChanged fires at
    ''' once rather than when the cell is left.
    ''' </summary>
    Private Sub dgw_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs) Handles dgw.CurrentCellDirtyStateChanged
        If dgw.IsCurrentCellDirty AndAlso TypeOf dgw.CurrentCell Is DataGridViewComboBoxCell Then
            dgw.CommitEdit(DataGridViewDataErrorContexts.Commit)
        End If
    End Sub

    ''' <summary>
    ''' Data errors raised by the grid, for example a combo value briefly missing from its list
    ''' while it is being rebound, are not thrown.
    ''' </summary>
    Private Sub dgw_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles dgw.DataError
        e.ThrowException = False
    End Sub

    ''' <summary>
    ''' Paints the row number near the right edge of each row in the window colour, widening the row
    ''' header whenever the number needs more room.
    ''' </summary>
    Private Sub dgw_RowPostPaint(sender As Object, e As DataGridViewRowPostPaintEventArgs) Handles dgw.RowPostPaint
        Dim strRowNumber As String = (e.RowIndex + 1).ToString()
        Dim size As SizeF = e.Graphics.MeasureString(strRowNumber, Font)
        If dgw.RowHeadersWidth < Convert.ToInt32((size.Width + 20)) Then
            dgw.RowHeadersWidth = Convert.ToInt32((size.Width + 20))
        End If
        Dim b As Brush = SystemBrushes.Window
        e.Graphics.DrawString(strRowNumber, Font, b, e.RowBounds.Location.X + dgw.Width - 43, e.RowBounds.Location.Y + ((e.RowBounds.Height - size.Height) / 2))
    End Sub

    ''' <summary>
    ''' Clears every filter and the grid, then refills the warehouses. When called before the window
    ''' exists, it records that warehouses are already loaded so the Load handler does not refill
    ''' them.
    ''' </summary>
    Public Sub Reset()
        txtProductName.Text = ""
        txtBarcode.Text = ""
        txtBalanceFrom.Text = ""
        txtBalanceTo.Text = ""
        If txtExpiryFilter IsNot Nothing Then txtExpiryFilter.Text = ""
        Using OpenPerfTrace.StepTimer("StockAdjust", "Reset: LoadWarehouseFilter")
            LoadWarehouseFilter()
        End Using
        _warehousesLoadedByReset = Not Me.IsHandleCreated
        dgw.Rows.Clear()
        lblCount.Text = ItemsCountPrefix & "0"
        UpdateZeroBalancesButtonState()
    End Sub

    Private Sub btnReset_Click(sender As Object, e As EventArgs) Handles btnReset.Click
        Reset()
    End Sub

    Private Sub btnExportExcel_Click(sender As Object, e As EventArgs) Handles btnExportExcel.Click
        ExportExcel(dgw)
    End Sub

    Private Sub txtProductName_KeyDown(sender As Object, e As KeyEventArgs) Handles txtProductName.KeyDown
        Try
            If e.KeyCode = Keys.Enter Then
                LoadCurrentStockData()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub txtBarcode_KeyDown(sender As Object, e As KeyEventArgs) Handles txtBarcode.KeyDown
        Try
            If e.KeyCode = Keys.Enter Then
                LoadCurrentStockData()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub txtBalanceFrom_KeyDown(sender As Object, e As KeyEventArgs) Handles txtBalanceFrom.KeyDown
        If e.KeyCode = Keys.Enter Then
            LoadCurrentStockData()
        End If
    End Sub

    Private Sub txtBalanceTo_KeyDown(sender As Object, e As KeyEventArgs) Handles txtBalanceTo.KeyDown
        If e.KeyCode = Keys.Enter Then
            LoadCurrentStockData()
        End If
    End Sub

    ''' <summary>
    ''' Filters keys for the balance boxes. Digits and control keys pass. One dot or comma is
    ''' allowed in total, and a minus only at position 0 when none exists yet. Everything else is
    ''' blocked. Char.IsDigit also admits Arabic-Indic digits, which TryParseOptionalBalanceFilter
    ''' converts.
    ''' </summary>
    Private Sub txtBalanceFilter_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtBalanceFrom.KeyPress, txtBalanceTo.KeyPress
        Dim targetTextBox As TextBox = DirectCast(sender, TextBox)

        If Char.IsControl(e.KeyChar) Then Return
        If Char.IsDigit(e.KeyChar) Then Return

        If e.KeyChar = "."c OrElse e.KeyChar = ","c Then
            If targetTextBox.Text.Contains(".") OrElse targetTextBox.Text.Contains(",") Then
                e.Handled = True
            End If
            Return
        End If

        If e.KeyChar = "-"c Then
            If targetTextBox.SelectionStart <> 0 OrElse targetTextBox.Text.Contains("-") Then
                e.Handled = True
            End If
            Return
        End If

        e.Handled = True
    End Sub

    Private Sub txtExpiryFilter_KeyDown(sender As Object, e As KeyEventArgs) Handles txtExpiryFilter.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' SuppressKeyPress keeps the Enter key from reaching the box once the reload starts.
            e.SuppressKeyPress = True
            LoadCurrentStockData()
        End If
    End Sub

    ''' <summary>
    ''' Only digits and control keys can be typed, matching the whole-number months rule checked by
    ''' TryGetExpiryMonthsFilter.
    ''' </summary>
    Private Sub txtExpiryFilter_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtExpiryFilter.KeyPress
        If Char.IsControl(e.KeyChar) OrElse Char.IsDigit(e.KeyChar) Then Return
        e.Handled = True
    End Sub

    Private Sub txtExpiryFilter_Leave(sender As Object, e As EventArgs) Handles txtExpiryFilter.Leave
        txtExpiryFilter.Text = (If(txtExpiryFilter.Text, "")).Trim()
    End Sub

    Private Sub dgw_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles dgw.MouseDoubleClick
        SelectCurrentStockRow()
    End Sub

    ''' <summary>
    ''' Any change to the barcode text reloads the grid, including changes made from code.
    ''' </summary>
    Private Sub txtBarcode_TextChanged(sender As Object, e As EventArgs) Handles txtBarcode.TextChanged
        Try
            LoadCurrentStockData()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Changing the unit reloads the grid, since both displayed quantities and the balance range
    ''' depend on it. The reload is skipped during setup and before the window exists.
    ''' </summary>
    Private Sub cmbUnit_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbUnit.SelectedIndexChanged
        If isFormLoading Then Exit Sub
        If Not Me.IsHandleCreated Then Return
        LoadCurrentStockData()
    End Sub


    Private Sub cmbWarehouse_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbWarehouse.SelectedIndexChanged
        If warehouseFilterLoading Then Return
        If Not Me.IsHandleCreated Then Return
        LoadCurrentStockData()
    End Sub

    ''' <summary>
    ''' Hands the selected row to a sales screen when the form was opened as a picker. In Billing
    ''' mode the row goes to the active frmPOS through LoadSelectedSaleProduct, using the 2-decimal
    ''' cost and price. In Billing1 mode the frmServiceBilling fields are filled directly, including
    ''' a margin of selling price minus cost rounded to 2 places. Any other lblSet value does
    ''' nothing. In both modes lblSet is cleared, this form closes, and the quantity box is focused
    ''' through BeginInvoke, which queues the focus step.
    ''' </summary>
    Private Sub SelectCurrentStockRow()
        Try
            If dgw.Rows.Count = 0 OrElse dgw.SelectedRows.Count = 0 Then Exit Sub

            Dim row As DataGridViewRow = dgw.SelectedRows(0)

            If lblSet.Text = "Billing" Then
                Dim targetSalesForm As frmPOS = frmPOS.GetActiveSalesForm()
                If targetSalesForm Is Nothing Then
                    MessageBox.Show("لا توجد شاشة بيع نشطة لاستقبال الصنف.", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If

                targetSalesForm.Show()
                targetSalesForm.LoadSelectedSaleProduct(
                    Val(row.Cells("Column9").Value),
                    row.Cells("Column1").Value.ToString(),
                    row.Cells("Column2").Value.ToString(),
                    TryCast(row.Tag, String) & "",
                    CDec(Val(row.Cells("Column3").Value)),
                    CDec(Val(row.Cells("Column4").Value)),
                    CDec(Val(If(row.Cells("SellingPrice2Hidden").Value IsNot Nothing AndAlso row.Cells("SellingPrice2Hidden").Value IsNot DBNull.Value, row.Cells("SellingPrice2Hidden").Value, 0))),
                    "")

                targetSalesForm.dgw.Visible = False
                lblSet.Text = ""
                Me.Close()
                targetSalesForm.BeginInvoke(New Action(
                    Sub()
                        targetSalesForm.txtQty.Text = "1"
                        targetSalesForm.txtQty.Focus()
                        targetSalesForm.txtQty.SelectAll()
                    End Sub))
            ElseIf lblSet.Text = "Billing1" Then
                frmServiceBilling.Show()
                frmServiceBilling.txtProductID.Text = row.Cells("Column9").Value.ToString()
                frmServiceBilling.txtProductCode.Text = row.Cells("Column1").Value.ToString()
                frmServiceBilling.txtProductName.Text = row.Cells("Column2").Value.ToString()
                frmServiceBilling.txtBarcode.Text = TryCast(row.Tag, String) & ""
                frmServiceBilling.txtCostPrice.Text = row.Cells("Column3").Value.ToString()
                frmServiceBilling.txtSellingPrice.Text = row.Cells("Column4").Value.ToString()
                Dim margin As Double = Val(row.Cells("Column4").Value) - Val(row.Cells("Column3").Value)
                frmServiceBilling.txtMargin.Text = (Math.Round(margin, 2).ToString())
                frmServiceBilling.txtDiscountPer.Text = row.Cells("DiscountHidden").Value.ToString()
                frmServiceBilling.txtVAT.Text = row.Cells("VATHidden").Value.ToString()
                lblSet.Text = ""
                Me.Close()

                frmServiceBilling.BeginInvoke(New Action(
                    Sub()
                        frmServiceBilling.txtQty.Text = "1"
                        frmServiceBilling.txtQty.Focus()
                        frmServiceBilling.txtQty.SelectAll()
                    End Sub))
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub dgw_KeyDown(sender As Object, e As KeyEventArgs) Handles dgw.KeyDown
        If e.KeyCode = Keys.Enter Then
            e.Handled = True
            SelectCurrentStockRow()
        End If
    End Sub

    Private Sub btnSearch_Click(sender As Object, e As EventArgs) Handles btnSearch.Click
        LoadCurrentStockData()
    End Sub

    ''' <summary>
    ''' After a save, a barcode filter is kept if one was set, the name filter is cleared, and the
    ''' grid reloads so it shows the ledger after the adjustment.
    ''' </summary>
    Private Sub RefreshCurrentStockDataAfterSave()
        Dim selectedBarcode As String = (If(txtBarcode.Text, "")).Trim()

        If selectedBarcode <> "" Then
            txtProductName.Text = ""
            txtBarcode.Text = selectedBarcode
        Else
            txtBarcode.Text = ""
            txtProductName.Text = ""
        End If

        LoadCurrentStockData()
    End Sub

    ''' <summary>
    ''' Applies one expiry and/or one quantity to every grid row in memory; nothing is written until
    ''' Save. The quantity must be a whole, non-negative number. When expiry updating is chosen, an
    ''' empty dialog text clears the new expiry of every row. The reported count is the number of
    ''' rows visited.
    ''' </summary>
    Private Sub btnBulkUpdate_Click(sender As Object, e As EventArgs) Handles btnBulkUpdate.Click
        If dgw.Rows.Count = 0 Then
            MessageBox.Show("لا توجد أصناف ظاهرة في الجريد لتعديلها.", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        Using dlg As New frmStockBulkUpdateDialog()
            If dlg.ShowDialog(Me) <> DialogResult.OK Then Return

            If dlg.UpdateQty Then
                If dlg.QtyTo.HasValue AndAlso (dlg.QtyTo.Value < 0D OrElse dlg.QtyTo.Value <> Math.Truncate(dlg.QtyTo.Value)) Then
                    MessageBox.Show("الكمية في التعديل الجماعي لازم تكون رقم صحيح مش بالسالب.",
                                    "تعديل جماعي", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return
                End If
            End If

            Dim normalizedExpiry As String = NormalizeExpiryForGrid(dlg.ToExpiryText)
            Dim n As Integer = 0

            For Each row As DataGridViewRow In dgw.Rows
                If row.IsNewRow Then Continue For
                If dlg.UpdateExpiry Then
                    row.Cells("colNewExpiry").Value = normalizedExpiry
                End If
                If dlg.UpdateQty AndAlso dlg.QtyTo.HasValue Then
                    row.Cells("colNewQty").Value = Math.Round(dlg.QtyTo.Value, 2)
                    SyncStockRowNewQtyBase(row)
                End If
                n += 1
            Next

            If n = 0 Then
                MessageBox.Show("لا توجد صفوف ظاهرة لتعديلها.", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                MessageBox.Show("تم تحديث " & n.ToString() & " صنف في الجريد. اضغط حفظ لتسجيل التعديل في قاعدة البيانات.",
                                "نجاح", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Sets the new quantity of every listed row to zero in the grid only. It first rechecks the
    ''' permission, requires a selected warehouse and asks for a confirmation whose default button
    ''' is No. The display and base cells are both written, so no resync is needed, and the actual
    ''' movements come from Save.
    ''' </summary>
    Private Sub btnZeroBalances_Click(sender As Object, e As EventArgs) Handles btnZeroBalances.Click
        If Not CurrentUserCanAdjustInventory() Then
            MessageBox.Show("ليست لديك صلاحية تصفير الأرصدة.",
                            "صلاحيات",
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Warning)
            UpdateZeroBalancesButtonState()
            Return
        End If

        If Not GetSelectedWarehouseFilterId().HasValue Then
            MessageBox.Show("يرجى تحديد المخزن أولاً قبل تصفير الأرصدة.",
                            "تنبيه",
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Warning)
            Return
        End If

        If dgw.Rows.Count = 0 Then
            MessageBox.Show("لا توجد أصناف ظاهرة لتصفيرها.", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        Dim confirm As DialogResult = MessageBox.Show(
            "سيتم تعيين الرصيد الجديد إلى صفر لكل الأصناف الظاهرة بالمخزن المحدد فقط." & vbCrLf &
            "لن يتم تسجيل أي حركة في قاعدة البيانات إلا بعد الضغط على حفظ." & vbCrLf &
            "هل تريد المتابعة؟",
            "تصفير الأرصدة الظاهرة",
            MessageBoxButtons.YesNo,
            MessageBoxIcon.Warning,
            MessageBoxDefaultButton.Button2)

        If confirm <> DialogResult.Yes Then Return

        Dim zeroedCount As Integer = 0
        For Each gridRow As DataGridViewRow In dgw.Rows
            If gridRow Is Nothing OrElse gridRow.IsNewRow Then Continue For
            gridRow.Cells("colNewQty").Value = 0D
            gridRow.Cells("colNewQtyBase").Value = 0D
            zeroedCount += 1
        Next

        MessageBox.Show("تم تصفير الرصيد الجديد لعدد " & zeroedCount.ToString() &
                        " صنف ظاهر." & vbCrLf & "اضغط حفظ لتسجيل تسوية الجرد.",
                        "تم", MessageBoxButtons.OK, MessageBoxIcon.Information)
        UpdateZeroBalancesButtonState()
    End Sub

    ''' <summary>
    ''' Saves all edited rows as one adjustment. A first pass over the grid validates quantities and
    ''' sums opening and closing values at purchase and sales prices, without touching the database.
    ''' After confirmation, and a reason when any selling price changed, a single transaction
    ''' inserts the StockAdjustment header. For each changed row it then writes a details record,
    ''' any price update, the ledger movements and a temp stock rebuild. An exception leaves the
    ''' transaction uncommitted, and disposing it rolls everything back.
    ''' </summary>
    Private Sub BtnSave_Click(sender As Object, e As EventArgs) Handles BtnSave.Click
        If dgw.Rows.Count = 0 Then Exit Sub
        If Not CurrentUserCanAdjustInventory() Then
            MessageBox.Show("ليست لديك صلاحية جرد وتعديل الرصيد.", "صلاحيات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        Dim selectedWarehouseId As Nullable(Of Integer) = GetSelectedWarehouseFilterId()


        If Not selectedWarehouseId.HasValue Then
            MessageBox.Show("يرجى تحديد المخزن لعمل التسوية", "خطأ", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If

        ' The lock check runs before any row is examined, so a locked warehouse is never adjusted.
        If Not WarehouseLockHelper.EnsureWarehouseUnlocked(Me, selectedWarehouseId, Nothing) Then Return

        Dim selectedWarehouseName As String = If(cmbWarehouse Is Nothing, "", (If(cmbWarehouse.Text, "")).Trim())

        Dim changesExist As Boolean = False
        Dim priceChangeReason As String = ""
        Dim priceChangesExist As Boolean = False
        Dim totalOpeningPurchaseValue As Decimal = 0D
        Dim totalOpeningSaleValue As Decimal = 0D
        Dim totalClosingPurchaseValue As Decimal = 0D
        Dim totalClosingSaleValue As Decimal = 0D
        Dim invalidQtyMessages As New List(Of String)

        For Each row As DataGridViewRow In dgw.Rows
            If row.IsNewRow Then Continue For

            Dim productId As Integer = Val(row.Cells("Column9").Value)
            Dim info = ProductUnitHelper.LoadProductUnitInfo(productId)

            Dim unitName As String = GetStockRowUnitName(row, info)
            If unitName = "" Then unitName = GetSelectedStockUnitName(info)

            Dim currentQtyBase As Decimal = Math.Round(GetStockRowCurrentQtyBase(row, info), 4, MidpointRounding.AwayFromZero)
            Dim newQtyBase As Decimal = Math.Round(GetStockRowNewQtyBase(row, info), 4, MidpointRounding.AwayFromZero)
            Dim oldPurchasePriceBase As Decimal = GetStockRowBaseCostPrice(row)
            Dim newPurchasePriceBase As Decimal = GetStockRowBaseNewCostPrice(row)
            Dim oldSalesPriceBase As Decimal = GetStockRowBaseSellingPrice(row)
            Dim newSalesPriceBase As Decimal = Math.Round(GetCellDecimalValue(row, "colNewPrice"), 4, MidpointRounding.AwayFromZero)
            Dim beforeExpiryKey As String = GetExpiryDisplayKey(row.Cells("Column11").Value)
            Dim afterExpiryKey As String = GetExpiryDisplayKey(row.Cells("colNewExpiry").Value)
            ' A row counts as changed when its base quantity, base selling price or expiry month
            ' key differs from what was loaded. A unit switch alone does not count, because it
            ' leaves the base cells untouched.
            Dim qtyChanged As Boolean = currentQtyBase <> newQtyBase
            Dim salesPriceChanged As Boolean = oldSalesPriceBase <> newSalesPriceBase
            Dim expiryChanged As Boolean = beforeExpiryKey <> afterExpiryKey

            If qtyChanged Then
                Dim qtyEntryWarning As String = ""
                Dim newQtyDisplay As Decimal = Math.Round(GetCellDecimalValue(row, "colNewQty"), 4, MidpointRounding.AwayFromZero)

                ' Each bad row adds its name, entered figure, unit and the first line of the
                ' validation message. The second test catches a base quantity that is not whole in
                ' small units even though the typed entry passed.
                If Not ValidateNewQtyEntry(row, newQtyDisplay, qtyEntryWarning) Then
                    invalidQtyMessages.Add(Convert.ToString(row.Cells("Column2").Value).Trim() & " (" &
                        newQtyDisplay.ToString("0.####") & " " & unitName & "): " &
                        qtyEntryWarning.Split(vbLf)(0).Trim())
                ElseIf newQtyBase <> Math.Truncate(newQtyBase) Then
                    invalidQtyMessages.Add(Convert.ToString(row.Cells("Column2").Value).Trim() & ": " &
                        "الكمية = " & newQtyBase.ToString("0.####") & " " &
                        ProductUnitHelper.GetUnitNameByLevel(info, 3) &
                        " (مش عدد صحيح)")
                End If
            End If

            If qtyChanged OrElse salesPriceChanged OrElse expiryChanged Then
                changesExist = True
                priceChangesExist = priceChangesExist OrElse salesPriceChanged
                ' Values are summed only for changed rows. Each quantity is converted to the
                ' product's default purchase or sales unit before being multiplied by the price
                ' held for that unit. For example, 240 small with 24 small per purchase unit at a
                ' cost of 3 adds 30.
                totalOpeningPurchaseValue += ConvertBaseQtyToPriceUnit(info, currentQtyBase, info.DefaultPurchaseUnit) * oldPurchasePriceBase
                totalOpeningSaleValue += ConvertBaseQtyToPriceUnit(info, currentQtyBase, info.DefaultSalesUnit) * oldSalesPriceBase
                totalClosingPurchaseValue += ConvertBaseQtyToPriceUnit(info, newQtyBase, info.DefaultPurchaseUnit) * newPurchasePriceBase
                totalClosingSaleValue += ConvertBaseQtyToPriceUnit(info, newQtyBase, info.DefaultSalesUnit) * newSalesPriceBase
            End If
        Next

        ' At most 15 problems are listed. With 18, the message shows 15 plus a note of 3 more, and
        ' nothing is saved.
        If invalidQtyMessages.Count > 0 Then
            MessageBox.Show(
                "الكميات دي لازم تتعدل قبل الحفظ (رقم صحيح بوحدة بتتقسم صح):" & vbCrLf & vbCrLf &
                String.Join(vbCrLf, invalidQtyMessages.Take(15)) &
                If(invalidQtyMessages.Count > 15,
                   vbCrLf & "... و" & (invalidQtyMessages.Count - 15).ToString() & " صنف تاني",
                   ""),
                "تسوية الكميات",
                MessageBoxButtons.OK,
                MessageBoxIcon.Warning)
            Return
        End If

        If Not changesExist Then
            MessageBox.Show("ليس هناك تغييرات تمت", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            If MessageBox.Show("هل أنت متأكد من حفظ التسوية المخزنية؟", "تأكيد", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                Try
                    If priceChangesExist Then
                        priceChangeReason = PromptForPriceChangeReason()
                        ' Abandoning the reason prompt returns before any connection is opened.
                        If priceChangeReason Is Nothing Then Return
                    End If

                    Using con As New SqlConnection(cs)
                        con.Open()
                        Using tr As SqlTransaction = con.BeginTransaction()

                            ' The header is inserted first, so its identity can tie every detail
                            ' and movement together; SCOPE_IDENTITY returns the id from this
                            ' insert.
                            Dim com As New SqlCommand("INSERT INTO StockAdjustment(WarehouseID, UserID, DeviceName, ValueBefore_Purchase, ValueBefore_Sale, ValueAfter_Purchase, ValueAfter_Sale, AdjustmentDate, Notes) VALUES (@WarehouseID, @UserID, @DeviceName, @ValueBefore_Purchase, @ValueBefore_Sale, @ValueAfter_Purchase, @ValueAfter_Sale, @AdjustmentDate, @Notes); SELECT SCOPE_IDENTITY();", con, tr)
                            com.Parameters.AddWithValue("@WarehouseID", selectedWarehouseId.Value)
                            com.Parameters.AddWithValue("@UserID", GetCurrentAdjustmentUserId())
                            com.Parameters.AddWithValue("@DeviceName", Environment.MachineName)
                            com.Parameters.AddWithValue("@ValueBefore_Purchase", totalOpeningPurchaseValue)
                            com.Parameters.AddWithValue("@ValueBefore_Sale", totalOpeningSaleValue)
                            com.Parameters.AddWithValue("@ValueAfter_Purchase", totalClosingPurchaseValue)
                            com.Parameters.AddWithValue("@ValueAfter_Sale", totalClosingSaleValue)
                            com.Parameters.AddWithValue("@AdjustmentDate", Date.Now)
                            com.Parameters.AddWithValue("@Notes", BuildStockAdjustmentNotes(priceChangeReason))

                            Dim adjId As Integer = Convert.ToInt32(com.ExecuteScalar())
                            ' "ADJ-" plus the header id is the reference number written to the
                            ' movements and price logs.
                            Dim qtyRef As String = "ADJ-" & adjId.ToString()

                            ' The second pass recomputes the same per-row figures as the first, so
                            ' the header and details describe the same rows. Unchanged rows are
                            ' skipped.
                            For Each row As DataGridViewRow In dgw.Rows
                                If row.IsNewRow Then Continue For

                                Dim productId As Integer = Val(row.Cells("Column9").Value)
                                Dim info = ProductUnitHelper.LoadProductUnitInfo(productId)
                                Dim unitLevel As Integer = GetStockRowUnitLevel(row, info)
                                Dim unitName As String = GetStockRowUnitName(row, info)
                                If unitName = "" Then unitName = GetSelectedStockUnitName(info)

                                Dim currentQty As Decimal = Math.Round(GetCellDecimalValue(row, "Column7"), 4, MidpointRounding.AwayFromZero)
                                Dim newQty As Decimal = Math.Round(GetCellDecimalValue(row, "colNewQty"), 4, MidpointRounding.AwayFromZero)
                                Dim currentQtyBase As Decimal = Math.Round(GetStockRowCurrentQtyBase(row, info), 4, MidpointRounding.AwayFromZero)
                                Dim newQtyBase As Decimal = Math.Round(GetStockRowNewQtyBase(row, info), 4, MidpointRounding.AwayFromZero)
                                Dim oldPurchasePriceBase As Decimal = GetStockRowBaseCostPrice(row)
                                Dim newPurchasePriceBase As Decimal = GetStockRowBaseNewCostPrice(row)
                                Dim oldSalesPriceBase As Decimal = GetStockRowBaseSellingPrice(row)
                                Dim newSalesPriceBase As Decimal = Math.Round(GetCellDecimalValue(row, "colNewPrice"), 4, MidpointRounding.AwayFromZero)
                                Dim beforeExpiryKey As String = GetExpiryDisplayKey(row.Cells("Column11").Value)
                                Dim afterExpiryKey As String = GetExpiryDisplayKey(row.Cells("colNewExpiry").Value)
                                Dim qtyChanged As Boolean = currentQtyBase <> newQtyBase
                                Dim salesPriceChanged As Boolean = oldSalesPriceBase <> newSalesPriceBase
                                Dim expiryChanged As Boolean = beforeExpiryKey <> afterExpiryKey
                                If Not qtyChanged AndAlso Not salesPriceChanged AndAlso Not expiryChanged Then Continue For
                                ' The old expiry keeps its exact loaded date, so the ledger lookup
                                ' hits the bucket the row came from. The new expiry is normalised
                                ' to the first of its month.
                                Dim beforeExpiryValue As Object = ParseExpiryValueForAdjustment(row.Cells("Column11").Value, preserveExactDate:=True)
                                Dim afterExpiryValue As Object = ParseExpiryValueForAdjustment(row.Cells("colNewExpiry").Value)
                                ' The live quantity is read from the ledger under lock rather than
                                ' taken from the grid, so movements since the grid was loaded are
                                ' respected. If the user set 8 on a row that loaded as 10 and 1
                                ' was sold meanwhile, live is 9, the difference is -1, and the
                                ' result is 8.
                                Dim liveQtyBeforeBase As Decimal = GetLiveQtyBaseForAdjustment(con, tr, productId, selectedWarehouseId.Value, beforeExpiryValue)

                                ' When only the price or expiry changed, the target is the live
                                ' quantity, so the whole bucket keeps its size.
                                If Not qtyChanged Then newQtyBase = liveQtyBeforeBase
                                Dim qtyDeltaBase As Decimal = newQtyBase - liveQtyBeforeBase
                                ' Any dated bucket, before or after the change, requires the
                                ' product to be flagged for expiry tracking first.
                                If beforeExpiryValue IsNot DBNull.Value OrElse afterExpiryValue IsNot DBNull.Value Then
                                    EnsureProductExpiryTrackingEnabled(productId, con, tr)
                                End If

                                ' The details record stores the display quantities in the row's
                                ' unit and the base quantities. QtyBeforeBase is the live figure,
                                ' not the loaded one.
                                Dim insPro As New SqlCommand("INSERT INTO StockAdjustmentDetails(AdjustmentID, ProductID, QtyBefore, QtyAfter, ExpiryBefore, ExpiryAfter, CostPriceBefore, CostPriceAfter, QtyBeforeBase, QtyAfterBase, UnitLevel, UnitName) VALUES (@AdjustmentID, @ProductID, @QtyBefore, @QtyAfter, @ExpiryBefore, @ExpiryAfter, @CostPriceBefore, @CostPriceAfter, @QtyBeforeBase, @QtyAfterBase, @UnitLevel, @UnitName)", con, tr)
                                insPro.Parameters.AddWithValue("@AdjustmentID", adjId)
                                insPro.Parameters.AddWithValue("@ProductID", productId)
                                insPro.Parameters.AddWithValue("@QtyBefore", currentQty)
                                insPro.Parameters.AddWithValue("@QtyAfter", newQty)
                                insPro.Parameters.AddWithValue("@ExpiryBefore", If(beforeExpiryValue IsNot DBNull.Value, beforeExpiryValue, DBNull.Value))
                                insPro.Parameters.AddWithValue("@ExpiryAfter", If(afterExpiryValue IsNot DBNull.Value, afterExpiryValue, DBNull.Value))
                                insPro.Parameters.AddWithValue("@CostPriceBefore", oldPurchasePriceBase)
                                insPro.Parameters.AddWithValue("@CostPriceAfter", newPurchasePriceBase)
                                insPro.Parameters.AddWithValue("@QtyBeforeBase", liveQtyBeforeBase)
                                insPro.Parameters.AddWithValue("@QtyAfterBase", newQtyBase)
                                insPro.Parameters.AddWithValue("@UnitLevel", unitLevel)
                                insPro.Parameters.AddWithValue("@UnitName", If(Not String.IsNullOrWhiteSpace(unitName), CType(unitName, Object), DBNull.Value))
                                insPro.ExecuteNonQuery()

                                ' The selling price is updated with the colNewPrice value as
                                ' entered. A snapshot taken before the update supplies the old
                                ' prices for the change log, and the cost is logged as unchanged.
                                ' No log entry is written when no snapshot is returned.
                                If salesPriceChanged Then
                                    Dim snap As ProductPriceSnapshotInfo = ProductPriceChangeHelper.GetProductPriceSnapshot(cs, productId, con, tr)
                                    Using updSp As New SqlCommand("UPDATE Product SET SellingPrice=@sp WHERE PID=@pid", con, tr)
                                        updSp.Parameters.AddWithValue("@sp", newSalesPriceBase)
                                        updSp.Parameters.AddWithValue("@pid", productId)
                                        updSp.ExecuteNonQuery()
                                    End Using
                                    If snap IsNot Nothing Then
                                        ProductPriceChangeHelper.LogProductPriceChange(cs, productId, "تسوية كميات", GetCurrentAdjustmentUserId(),
                                                                                       snap.SellingPrice, newSalesPriceBase, snap.CostPrice, snap.CostPrice,
                                                                                       "", Nothing, selectedWarehouseName, selectedWarehouseId, qtyRef, con, tr, Nothing, priceChangeReason)
                                    End If
                                End If

                                ' An expiry change empties the old bucket and refills the new one.
                                ' All live stock under the old expiry is removed, through the
                                ' direct insert when the old bucket has no date. Then newQtyBase
                                ' is added under the new expiry, flagged as dated only when a new
                                ' date exists. Each step runs only when its quantity is above
                                ' zero.
                                If expiryChanged Then
                                    If liveQtyBeforeBase > 0 Then
                                        If beforeExpiryValue Is DBNull.Value Then
                                            ApplyLegacyNoExpiryStockAdjustment(con, tr,
                                                                               StockMovementHelper.UnifiedStockChangeType.StockSettlementDecrease,
                                                                               productId, liveQtyBeforeBase, Date.Now, selectedWarehouseName,
                                                                               AdjustmentNoteExpiryRemove, qtyRef, adjId, selectedWarehouseId)
                                        Else
                                            StockMovementHelper.ApplyStockChange(cs, StockMovementHelper.UnifiedStockChangeType.StockSettlementDecrease,
                                                                                 productId, liveQtyBeforeBase, Date.Now, selectedWarehouseName, "",
                                                                                 beforeExpiryValue, "", AdjustmentNoteExpiryRemove, qtyRef, adjId, selectedWarehouseId, "", Nothing,
                                                                                 con, tr, False, True, False, False)
                                        End If
                                    End If

                                    If newQtyBase > 0 Then
                                        StockMovementHelper.ApplyStockChange(cs, StockMovementHelper.UnifiedStockChangeType.StockSettlementIncrease,
                                                                             productId, newQtyBase, Date.Now, selectedWarehouseName, "",
                                                                             afterExpiryValue, "", AdjustmentNoteExpiryAdd, qtyRef, adjId, selectedWarehouseId, "", Nothing,
                                                                             con, tr, False, afterExpiryValue IsNot DBNull.Value, False, False)
                                    End If
                                ElseIf qtyDeltaBase <> 0 Then
                                    ' Without an expiry change, only the difference is posted. A
                                    ' decrease from the no-expiry bucket goes through
                                    ' ApplyLegacyNoExpiryStockAdjustment; every other difference
                                    ' goes through ApplyStockChange as a surplus or deficit under
                                    ' the old expiry.
                                    If beforeExpiryValue Is DBNull.Value AndAlso qtyDeltaBase < 0 Then
                                        ApplyLegacyNoExpiryStockAdjustment(con, tr, StockMovementHelper.UnifiedStockChangeType.StockSettlementDecrease,
                                                                           productId, Math.Abs(qtyDeltaBase), Date.Now, selectedWarehouseName,
                                                                           AdjustmentNoteQty, qtyRef, adjId, selectedWarehouseId)
                                    Else
                                        StockMovementHelper.ApplyStockChange(cs, If(qtyDeltaBase > 0, StockMovementHelper.UnifiedStockChangeType.AdjustmentSurplus, StockMovementHelper.UnifiedStockChangeType.AdjustmentDeficit),
                                                                             productId, Math.Abs(qtyDeltaBase), Date.Now, selectedWarehouseName, "",
                                                                             beforeExpiryValue, "", AdjustmentNoteQty, qtyRef, adjId, selectedWarehouseId, "", Nothing,
                                                                             con, tr, False, beforeExpiryValue IsNot DBNull.Value, False, False)
                                    End If
                                End If
                                ' The product's temp stock is rebuilt inside the same transaction
                                ' after its movements, including for rows whose only change was
                                ' the price.
                                StockMovementHelper.RebuildTempStockForProduct(cs, productId, con, tr)
                            Next

                            ' The commit happens only after every row has succeeded; the success
                            ' message and reload follow it.
                            tr.Commit()
                            MessageBox.Show("تم الحفظ بنجاح", "نجاح", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            RefreshCurrentStockDataAfterSave()
                        End Using
                    End Using
                Catch ex As Exception
                    MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns SmallUnitQty, or MediumUnitQty when unitType is "Medium", for a product within the
    ''' given transaction. A NULL column or a missing product gives 1. The column name is one of two
    ''' fixed literals and never comes from the argument text.
    ''' </summary>
    Private Function GetUnitFactor(ByVal pid As Integer, ByVal unitType As String, ByVal connection As SqlConnection, ByVal transaction As SqlTransaction) As Decimal
        Dim col As String = "SmallUnitQty"
        If unitType = "Medium" Then col = "MediumUnitQty"

        Dim query As String = "SELECT ISNULL(" & col & ", 1) FROM Product WHERE PID=@pid"
        Using cmd As New SqlCommand(query, connection, transaction)
            cmd.Parameters.AddWithValue("@pid", pid)
            Dim result = cmd.ExecuteScalar()
            If result IsNot Nothing AndAlso result IsNot DBNull.Value Then
                Return CDec(result)
            End If
        End Using
        Return 1 ' Default
    End Function

End Class
