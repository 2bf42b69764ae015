' Reads a folder of RX CSV exports and turns them into the product, opening-stock, warehouse and
' customer rows that the migration screen moves into the target database. The folder path lives in
' the source-server textbox, and each sheet is found by a name pattern, with the newest match
' taken. RxReadCsv parses a sheet into case-insensitive header-keyed rows, and RxText and RxNumber
' read cells from them. RxLoadItems builds the product rows once per master-file version and
' caches them, so products and opening stock share the same codes and unit factors.
' RxProductCodeMaxLength needs the target connection to be usable before items load, and
' RxTargetWarehouseName needs it before warehouses load.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports Microsoft.VisualBasic.FileIO

Partial Public Class frmDataMigrationCenter
    Inherits Form

    Private ReadOnly Property IsRxSelected() As Boolean
        Get
            ' The radio button may still be Nothing while the form initializes, so the property
            ' reports False until it exists.
            Return rdoProgram3 IsNot Nothing AndAlso rdoProgram3.Checked
        End Get
    End Property

    ''' <summary>
    ''' Only the UI thread may read the textbox, so it refreshes the cached path there, and any
    ''' other thread gets the last value cached on the UI thread. Surrounding quotes and spaces are
    ''' stripped, so a pasted "C:\RX" works.
    ''' </summary>
    Private Function RxFolder() As String
        If Not Me.InvokeRequired Then
            _rxFolderCache = If(txtSourceServer.Text, "").Trim().Trim(""""c)
        End If
        Return _rxFolderCache
    End Function

    ''' <summary>
    ''' Returns "" when the folder is unset or missing, or when nothing matches. Only the top folder
    ''' is searched, and when several files match, the most recently written one wins.
    ''' </summary>
    Private Function RxFindFile(pattern As String) As String
        Dim folder As String = RxFolder()
        If folder = "" OrElse Not Directory.Exists(folder) Then Return ""
        Dim files = Directory.GetFiles(folder, pattern, System.IO.SearchOption.TopDirectoryOnly)
        Return If(files.Length > 0, files.OrderByDescending(Function(f) File.GetLastWriteTime(f)).First(), "")
    End Function

    Private Function RxMasterFile() As String
        Return RxFindFile("*MASTER*.csv")
    End Function

    Private Function RxUnitsFile() As String
        Return RxFindFile("*UNITS*.csv")
    End Function

    Private Function RxCustomersFile() As String
        Return RxFindFile("*CUSTOMERS*.csv")
    End Function

    Private Function RxVendorsFile() As String
        Return RxFindFile("*VENDORS*.csv")
    End Function

    Private Function RxAddressesFile() As String
        Return RxFindFile("*ADDRESS*.csv")
    End Function

    ''' <summary>
    ''' Repurposes the SQL-source controls for a folder source. The server textbox becomes the
    ''' folder path and is refilled from saved settings, and the database and credential boxes are
    ''' cleared and disabled. Deselecting turns them back on and clears the textbox when it holds a
    ''' backslash path.
    ''' </summary>
    Private Sub RxApplySourceUi(selected As Boolean)
        If selected Then
            lblSourceServer.Text = "فولدر شيتات RX"
            btnTestConnection.Text = "اختيار الفولدر"
            btnLoadSchema.Text = "فحص الشيتات"
            txtSourceDatabase.Text = ""
            txtSourceUser.Text = ""
            txtSourcePassword.Text = ""
            txtSourceDatabase.Enabled = False
            txtSourceUser.Enabled = False
            txtSourcePassword.Enabled = False
            Dim st = LocalScreenSettings.Load(RxSettingsKey)
            Dim folder As String = st.GetText("folder", "")
            txtSourceServer.Text = folder
        Else
            lblSourceServer.Text = "السيرفر/المسار"
            If txtSourceServer.Text.Contains("\") Then txtSourceServer.Text = ""
            btnTestConnection.Text = "اختبار الاتصال"
            btnLoadSchema.Text = "تحميل الجداول"
            txtSourceDatabase.Enabled = True
            txtSourceUser.Enabled = True
            txtSourcePassword.Enabled = True
        End If
    End Sub

    Private Sub RxChooseFolder()
        Using fbd As New FolderBrowserDialog With {.Description = "اختار الفولدر اللي فيه شيتات RX (الأصناف والوحدات والعملاء والموردين)", .ShowNewFolderButton = False}
            ' Starts the dialog at the current folder when it still exists. Cancelling returns
            ' before anything is saved or logged.
            If Directory.Exists(RxFolder()) Then fbd.SelectedPath = RxFolder()
            If fbd.ShowDialog(Me) <> DialogResult.OK Then Return
            txtSourceServer.Text = fbd.SelectedPath
            ' Saves the choice under RxSettingsKey so RxApplySourceUi can restore it next time.
            LocalScreenSettings.Load(RxSettingsKey).SetValue("folder", fbd.SelectedPath)
        End Using
        RxDescribeSource()
    End Sub

    ''' <summary>
    ''' Requires the master and units sheets, because items and their unit names cannot be built
    ''' without both. Customer, vendor and address sheets are optional. The folder is saved only
    ''' after it passes.
    ''' </summary>
    Private Function RxValidateSource() As Boolean
        Dim folder As String = RxFolder()
        If folder = "" OrElse Not Directory.Exists(folder) Then
            MessageBox.Show("اختار فولدر شيتات RX الأول (زرار ""اختيار الفولدر"").",
                            "تحويل البيانات", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If
        If RxMasterFile() = "" OrElse RxUnitsFile() = "" Then
            MessageBox.Show("الفولدر لازم يكون فيه شيت الأصناف (اسمه فيه MASTER) وشيت الوحدات (اسمه فيه UNITS) بصيغة CSV.",
                            "تحويل البيانات", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If
        LocalScreenSettings.Load(RxSettingsKey).SetValue("folder", folder)
        Return True
    End Function

    Private Sub RxDescribeSource()
        AppendLog("مصدر RX: " & RxFolder(), True)
        AppendLog("- شيت الأصناف: " & SafePreviewText(Path.GetFileName(RxMasterFile())), False)
        AppendLog("- شيت الوحدات: " & SafePreviewText(Path.GetFileName(RxUnitsFile())), False)
        AppendLog("- شيت العملاء: " & SafePreviewText(Path.GetFileName(RxCustomersFile())), False)
        AppendLog("- شيت الموردين: " & SafePreviewText(Path.GetFileName(RxVendorsFile())), False)
        AppendLog("- شيت عناوين العملاء: " & SafePreviewText(Path.GetFileName(RxAddressesFile())), False)

        ' Ready means both the master and units sheets were found, which is the same rule
        ' RxValidateSource enforces.
        Dim hasMain As Boolean = (RxMasterFile() <> "" AndAlso RxUnitsFile() <> "")
        lblStatusValue.Text = If(hasMain, "شيتات RX جاهزة", "شيتات RX ناقصة")
        lblSchemaSummary.Text = If(hasMain, "مصدر RX: شيتات CSV من فولدر " & RxFolder(), "مصدر RX: اختار فولدر فيه شيت الأصناف وشيت الوحدات.")
    End Sub

    ''' <summary>
    ''' Every capability flag follows from which sheets exist. Item code, names and stock balance
    ''' all depend on the master sheet. Units and stores are reported absent because units are built
    ''' inside each product row and stock goes to one target warehouse.
    ''' </summary>
    Private Function RxSchemaInfo() As SourceSchemaInfo
        Dim hasMain As Boolean = (RxMasterFile() <> "")
        Return New SourceSchemaInfo With {
            .HasItemsTable = hasMain,
            .HasItemCode = hasMain,
            .HasDirectProductNameAr = hasMain,
            .HasDirectProductNameEn = hasMain,
            .HasUnitsTable = False,
            .HasCustomersTable = (RxCustomersFile() <> ""),
            .HasVendorsTable = (RxVendorsFile() <> ""),
            .HasStoresTable = False,
            .HasStockBalanceTable = hasMain
        }
    End Function

    ''' <summary>
    ''' A missing file or an empty file gives an empty list. Headers are trimmed and lose a leading
    ''' UTF-8 BOM, so the first column still matches by name. A row shorter than the header gets ""
    ''' for the missing cells, and extra fields are dropped. If a header repeats, the later column
    ''' overwrites the earlier one.
    ''' </summary>
    Private Shared Function RxReadCsv(file As String) As List(Of Dictionary(Of String, String))
        Dim rows As New List(Of Dictionary(Of String, String))()
        If String.IsNullOrEmpty(file) OrElse Not System.IO.File.Exists(file) Then Return rows
        Using parser As New TextFieldParser(file, System.Text.Encoding.UTF8)
            parser.TextFieldType = FieldType.Delimited
            parser.SetDelimiters(",")
            parser.HasFieldsEnclosedInQuotes = True
            parser.TrimWhiteSpace = False
            If parser.EndOfData Then Return rows
            Dim headers = parser.ReadFields().Select(Function(h) h.Trim().TrimStart(ChrW(&HFEFF))).ToArray()
            Do While Not parser.EndOfData
                Dim f = parser.ReadFields()
                If f Is Nothing Then Continue Do
                Dim row As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                For i As Integer = 0 To headers.Length - 1
                    row(headers(i)) = If(i < f.Length, f(i), "")
                Next
                rows.Add(row)
            Loop
        End Using
        Return rows
    End Function

    ''' <summary>
    ''' A missing column or row gives "". HTML entities are decoded and tabs become spaces, so "
    ''' Panadol&amp;amp;Co\t" reads as "Panadol&amp;Co".
    ''' </summary>
    Private Shared Function RxText(row As Dictionary(Of String, String), column As String) As String
        Dim value As String = Nothing
        If row Is Nothing OrElse Not row.TryGetValue(column, value) OrElse value Is Nothing Then Return ""
        Return WebUtility.HtmlDecode(value).Replace(vbTab, " ").Trim()
    End Function

    Private Shared Function RxHasColumn(row As Dictionary(Of String, String), column As String) As Boolean
        Return row IsNot Nothing AndAlso row.ContainsKey(column)
    End Function

    ''' <summary>
    ''' A leading apostrophe, as spreadsheets use to force text, is removed first. Parsing is
    ''' invariant with no thousands separators, so "'12.50" gives 12.50, while "1,234" or any blank
    ''' or bad value gives 0.
    ''' </summary>
    Private Shared Function RxNumber(row As Dictionary(Of String, String), column As String) As Decimal
        Dim t = RxText(row, column).TrimStart("'"c).Trim()
        Dim v As Decimal
        Return If(t = "" OrElse Not Decimal.TryParse(t, NumberStyles.Float, CultureInfo.InvariantCulture, v), 0D, v)
    End Function

    ''' <summary>
    ''' Formats in the machine's culture, so 7.7 can come out as "7,7" under a comma-decimal
    ''' culture.
    ''' </summary>
    Private Shared Function RxNumberText(value As Decimal) As String
        Return value.ToString(CultureInfo.CurrentCulture)
    End Function

    ''' <summary>
    ''' The cache key is the master path plus its last-write ticks. Replacing or re-saving the
    ''' master sheet forces a rebuild, while repeated calls reuse one list, so products and opening
    ''' stock see identical codes.
    ''' </summary>
    Private Function RxLoadItems() As List(Of RxItem)
        Dim master As String = RxMasterFile()
        Dim cacheKey As String = master & "|" & If(master = "", "", File.GetLastWriteTimeUtc(master).Ticks.ToString(CultureInfo.InvariantCulture))
        If _rxItems IsNot Nothing AndAlso _rxItemsFolder = cacheKey Then Return _rxItems

        ' Maps a unit ID to its display name. Rows without an ID are skipped.
        Dim unitNames As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each urow In RxReadCsv(RxUnitsFile())
            Dim id = RxText(urow, "UnitID")
            If id <> "" Then unitNames(id) = RxText(urow, "UnitName")
        Next

        ' Falls back to the raw ID when it has no name, so an unknown unit still shows something.
        ' An empty ID gives "".
        Dim asItem As Func(Of String, String) =
            Function(unitId As String)
                Dim nm As String = Nothing
                If unitNames.TryGetValue(unitId, nm) AndAlso nm <> "" Then Return nm
                Return unitId
            End Function

        ' Read before any code is checked, because an SKU longer than the target column must be
        ' replaced.
        Dim codeMax As Integer = RxProductCodeMaxLength()
        _rxCodeMax = codeMax
        Dim allRows = RxReadCsv(master)
        Dim list As New List(Of RxItem)()
        Dim usedCodes As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        ' Collects one "new ← old (name)" line for each product code that had to be replaced
        ' during this load.
        _rxCodeWarnings = New List(Of String)()

        For Each row In allRows
            Dim nameAr = RxText(row, "NameArabic")
            Dim nameEn = RxText(row, "NameEnglish")
            ' Rows without an Arabic or English name are not products and are skipped.
            If nameAr = "" AndAlso nameEn = "" Then Continue For

            ' Take the code as-is; only change it when there isn't one or it
            ' duplicates another row (or wouldn't fit the short column).
            Dim skuText = RxText(row, "SKU")
            Dim rxCode As String = skuText
            ' Codes are compared through NormalizeLookupKey, so SKUs that differ only in a way it
            ' normalizes count as duplicates. A replaced code uses the row's No, and an empty SKU
            ' shows as "-" in the warning.
            If skuText = "" OrElse skuText = "-" OrElse skuText.Length > codeMax OrElse usedCodes.Contains(NormalizeLookupKey(skuText)) Then
                rxCode = "RX-" & RxText(row, "No")
                _rxCodeWarnings.Add(String.Format("{0} ← {1} ({2})", rxCode, If(skuText = "", "-", skuText), If(nameEn <> "", nameEn, nameAr)))
            End If
            Dim suffix As Integer = 1
            ' Registers the code and adds a suffix until it is unique. If "RX-15" is already
            ' taken, this tries "RX-15-2", then "RX-15-3".
            Do While Not usedCodes.Add(NormalizeLookupKey(rxCode))
                suffix += 1
                rxCode = "RX-" & RxText(row, "No") & "-" & suffix.ToString(CultureInfo.InvariantCulture)
            Loop

            ' The pharmacy price wins, and the base sale price is used only when it is zero or
            ' unparseable.
            Dim sellPrice As Decimal = RxNumber(row, "PharmacySalePrice")
            If sellPrice <= 0 Then sellPrice = RxNumber(row, "BaseSalePrice")
            Dim pharmPrice As Decimal = RxNumber(row, "PurchasePrice")
            Dim estimatedCost As Boolean = False
            ' With no purchase price, cost is estimated from the sale price and the row is
            ' flagged. A sale price of 13.00 gives 13 × 0.77 = 10.01. If both prices are zero,
            ' both stay zero.
            If pharmPrice <= 0 AndAlso sellPrice > 0 Then
                pharmPrice = Math.Round(sellPrice * 0.77D, 2)
                estimatedCost = True
            End If

            ' Build the three-level unit chain: outer tier (packaging) >
            ' inner tier (sub-packaging) > smallest leaf (dosage form).
            Dim unit1 As String = FirstNonEmpty({asItem(RxText(row, "PackagingID")), "علبة"})
            ' An ID that is empty or has no name entry becomes "", and then no inner tier is used.
            Dim unit2 As String = asItem(RxText(row, "SubPackagingID"))
            ' Clamped to at least 1, so zero or blank counts mean no inner tier.
            Dim subCount As Decimal = Math.Max(1D, RxNumber(row, "SubPackagingCount"))
            Dim leafName As String = asItem(RxText(row, "DosageFormID"))
            Dim leafCount As Decimal = RxNumber(row, "DosageFormCount")

            Dim unit2Key As String = ""
            Dim unit3Key As String = ""
            Dim factor12 As Decimal = 1D     ' one outer = factor12 inner
            Dim factor13 As Decimal = 1D     ' one outer = factor13 leaves
            If subCount > 1D AndAlso unit2 <> "" Then
                unit2Key = unit2
                factor12 = subCount
            End If
            ' The leaf becomes the smallest unit only if it is in RxCountableUnits and its count
            ' per outer unit is above 1 and at least the inner count. A box of 3 strips holding 30
            ' tablets gives factor12 = 3 and factor13 = 30. A box with neither tier keeps empty
            ' keys and factors of 1.
            If leafName <> "" AndAlso RxCountableUnits.Contains(leafName.Trim()) AndAlso leafCount > 1D AndAlso leafCount >= factor12 Then
                unit3Key = leafName
                factor13 = leafCount
            ElseIf unit2Key <> "" Then
                ' No separate leaf: the inner tier is treated as the smallest unit.
                unit3Key = unit2Key
                factor13 = factor12
            End If

            Dim category As String = RxText(row, "Category")
            Dim preparedRow As New SourceProductMigrationRow With {
                .ProductCode = rxCode,
                .NameAr = nameAr,
                .NameEn = nameEn,
                .NotesText = If(estimatedCost, Trim(RxText(row, "Description") & " (تكلفة تقديرية من النقل)"), RxText(row, "Description")),
                .HasExpireText = If(RxNumber(row, "HasExpiry") <> 0D, "1", "0"),
                .IsMedicineText = If(String.Equals(category, "Pharmaceutical", StringComparison.OrdinalIgnoreCase), "1", "0"),
                .ReorderPointText = "",
                .SellPriceText = RxNumberText(sellPrice),
                .PharmPriceText = RxNumberText(pharmPrice),
                .TaxText = RxNumberText(RxNumber(row, "VATPercentage")),
                .SellTaxText = RxNumberText(RxNumber(row, "VATPercentage")),
                .ActiveText = "1",
                .ServiceText = "0",
                .OriginText = "",
                .Code2Text = If(rxCode = skuText OrElse skuText = "-", "", TrimToLength(skuText, 100)),
                .IntCodeText = "",
                .UserCodeText = "",
                .BarcodeText = RxText(row, "InternationalCode"),
                .ScientificGroupName = TrimToLength(category, 200),
                .ProductDescriptionName = TrimToLength(RxText(row, "ProductType"), 200),
                .UsageCauseName = "",
                .ProducerCompanyName = TrimToLength(FirstNonEmpty({RxText(row, "ManufacturerArabic"), RxText(row, "ManufacturerEnglish")}), 200),
                .ActiveIngredientName = TrimToLength(RxText(row, "GenericName"), 200),
                .Unit1Key = unit1,
                .Unit2Key = unit2Key,
                .Unit3Key = unit3Key,
                .Unit12FactorText = RxNumberText(factor12),
                .Unit13FactorText = RxNumberText(factor13),
                .IsColdText = If(RxNumber(row, "IsFridge") <> 0D, "1", "0")
            }
            ' Stock is kept in outer units, and RxLoadOpeningStockRows converts it to smallest
            ' units.
            list.Add(New RxItem With {
                    .Row = preparedRow,
                    .StockLarge = RxNumber(row, "Stock"),
                    .HasExpiry = RxNumber(row, "HasExpiry") <> 0D,
                    .EstimatedCost = estimatedCost
                })
        Next

        _rxItems = list
        _rxItemsFolder = cacheKey
        Return list
    End Function

    ''' <summary>
    ''' Reads the target ProductCode column length and caps it at 50. It falls back to 30 when the
    ''' query fails, returns NULL, or returns a non-positive length, such as -1 for a max-length
    ''' column.
    ''' </summary>
    Private Function RxProductCodeMaxLength() As Integer
        Try
            Using cn As New SqlClient.SqlConnection(GetTargetConnectionString())
                cn.Open()
                Using cmd As New SqlClient.SqlCommand("SELECT CHARACTER_MAXIMUM_LENGTH FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_SCHEMA='dbo' AND TABLE_NAME='Product' AND COLUMN_NAME='ProductCode'", cn)
                    Dim v = cmd.ExecuteScalar()
                    If v IsNot Nothing AndAlso v IsNot DBNull.Value Then
                        Dim len As Integer = Convert.ToInt32(v, CultureInfo.InvariantCulture)
                        If len > 0 Then Return Math.Min(len, 50)
                    End If
                End Using
            End Using
        Catch
        End Try
        Return 30
    End Function

    ''' <summary>
    ''' Shares the cached item list, so product codes match the opening-stock rows.
    ''' </summary>
    Private Function RxLoadProducts() As List(Of SourceProductMigrationRow)
        Return RxLoadItems().Select(Function(i) i.Row).ToList()
    End Function

    ''' <summary>
    ''' Makes sure the warehouse table and its default seed exist before querying. It picks an
    ''' active warehouse, preferring the default-purchase one, then the default-sale one, then the
    ''' lowest ID. It throws when no name comes back.
    ''' </summary>
    Private Function RxTargetWarehouseName() As String
        Dim cs As String = GetTargetConnectionString()
        WarehouseHelper.EnsureWarehouseSchema(cs)
        EnsureDefaultWarehouseSeed(cs)
        Using cn As New SqlClient.SqlConnection(cs)
            cn.Open()
            Using cmd As New SqlClient.SqlCommand("SELECT TOP 1 LTRIM(RTRIM(WarehouseName)) FROM dbo.Warehouses WHERE ISNULL(IsActive,1)=1 ORDER BY ISNULL(IsDefaultPurchase,0) DESC, ISNULL(IsDefaultSale,0) DESC, WarehouseID", cn)
                Dim v = cmd.ExecuteScalar()
                If v Is Nothing OrElse v Is DBNull.Value OrElse CStr(v) = "" Then
                    Throw New InvalidOperationException("مفيش مخزن في قاعدة الاستقبال لرصيد RX.")
                End If
                Return CStr(v)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' All RX stock goes to this one warehouse, so the list always has one entry.
    ''' </summary>
    Private Function RxLoadWarehouses() As List(Of SourceWarehouseMigrationRow)
        ' Receiving database has a single warehouse target.
        Return New List(Of SourceWarehouseMigrationRow) From {
            New SourceWarehouseMigrationRow With {.WarehouseName = RxTargetWarehouseName()}
        }
    End Function

    Private Function RxLoadOpeningStockRows(warehouseName As String) As List(Of SourceOpeningStockMigrationRow)
        Dim rows As New List(Of SourceOpeningStockMigrationRow)()
        ' Read once, so every opening row in a run gets the same movement date.
        Dim today As Date = Date.Now

        For Each item In RxLoadItems()
            ' Rows with zero or negative stock produce no opening movement.
            If item.StockLarge <= 0D Then Continue For
            ' Stock of 2 outer units with a SmallUnitQty of 30 gives 60, rounded to 4 decimal
            ' places.
            Dim unitQty As Decimal = BuildUnitInfo(item.Row).SmallUnitQty
            rows.Add(New SourceOpeningStockMigrationRow With {
                .ProductCode = item.Row.ProductCode,
                .WarehouseName = warehouseName,
                .Qty = Math.Round(item.StockLarge * unitQty, 4),
                .ExpiryDate = If(item.HasExpiry, CType(RxDefaultExpiry, Date?), Nothing),
                .MovementDate = today
            })
        Next

        Return rows
    End Function

    ''' <summary>
    ''' A positive value gets the credit label, and zero or negative gets the debit label. So -250
    ''' becomes (250, debit) and 0 becomes (0, debit).
    ''' </summary>
    Private Shared Function RxCustomerBalance(value As Decimal) As (Amount As Decimal, BalanceType As String)
        Return (Math.Abs(value), If(value > 0D, "دائن", "مدين"))
    End Function

    ''' <summary>
    ''' Rows missing a code or name are dropped. When codes repeat under NormalizeLookupKey, the
    ''' first row wins. Address stays empty here even when an address sheet exists.
    ''' </summary>
    Private Function RxLoadCustomers() As List(Of SourceCustomerMigrationRow)
        Dim customers As New List(Of SourceCustomerMigrationRow)()
        Dim seen As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

        For Each row In RxReadCsv(RxCustomersFile())
            Dim code = RxText(row, "CustomerCode")
            Dim name = RxText(row, "CustomerName")
            If code = "" OrElse name = "" Then Continue For
            If Not seen.Add(NormalizeLookupKey(code)) Then Continue For

            Dim balance = RxCustomerBalance(RxNumber(row, "Balance"))
            customers.Add(New SourceCustomerMigrationRow With {
                .CustomerCode = TrimToLength(code, 50),
                .CustomerName = TrimToLength(name, 200),
                .ContactNo = TrimToLength(FirstNonEmpty({RxText(row, "PhoneNumber"), RxText(row, "Phone")}), 50),
                .ContactNo2 = Nothing,
                .PaymentMethodCode = Nothing,
                .Address = "",
                .Remarks = "",
                .OpeningBalance = balance.Amount,
                .OpeningBalanceType = balance.BalanceType
            })
        Next

        Return customers
    End Function

    ''' <summary>
    ''' Calls RxLoadCustomers again and so re-reads the customer sheet. The dedup and balance sign
    ''' rules are therefore the same for both lists.
    ''' </summary>
    Private Function RxLoadCustomerCurrentBalances() As List(Of SourceCustomerCurrentBalanceRow)
        Return RxLoadCustomers().Select(Function(c) New SourceCustomerCurrentBalanceRow With {
            .CustomerCode = c.CustomerCode,
            .CustomerName = c.CustomerName,
            .OpeningBalance = c.OpeningBalance,
            .OpeningBalanceType = c.OpeningBalanceType
        }).ToList()
    End Function

End Class
